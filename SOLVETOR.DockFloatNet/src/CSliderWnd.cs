/*
 * Drives a splitter bar that resizes docked sections, or the two blocks that share one row, by
 * dragging. A left press goes to the frame's ProcessSliderMouseDown when the static base frame has
 * a user control; otherwise it goes to ProcessMouseDown, which sets the drag limits and captures
 * the mouse. Each move then clamps m_rcCurrentTrack and redraws the focus rectangle. Release calls
 * EndDrag, whose Float measures how far the track moved, shifts the bar by that much and resizes
 * blocks and sections. m_bMinor picks the block-within-row case over the section-in-stack case,
 * and m_iSecIndex is refreshed by GetDSFromSlider before it is used.
 */
using System.Windows.Forms;
using System.Drawing;

namespace SOLVETOR.DockFloatNet
{
    internal class CSliderWnd : CBaseSliderWnd
    { 
        public CDockBlock m_pDockBlock;
        public int m_iSecIndex;
        
        public CSliderWnd()
        {
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {     
            // Right and middle presses never start a drag.
            if(e.Button!=MouseButtons.Left)
                return;
            if(DockFrame.baseFrame!=null&&DockFrame.baseFrame.m_UserControl!=null)
                ((DockFrame)DockFrame.baseFrame.m_UserControl).ProcessSliderMouseDown(e, this);
            else
                this.ProcessMouseDown(e);
        }

        /// <summary>
        /// Starts a drag of the slider. It may move until the blocks or sections on either side
        /// keep DOCKMINHW: within its block for a slider between two blocks, else between the
        /// section's docked edge and the far side of the leftover area.
        /// </summary>
        internal void ProcessMouseDown(MouseEventArgs e)
        {
            Rectangle rc = new Rectangle();
            CBaseFrame.GetWindowRect(this, ref rc);
            // The bar's screen rectangle becomes client coordinates of the user control, the space
            // that m_rcLeftOver, the block rects and the drag limits all use.
            m_rcCurrentTrack = m_pDockFrame.m_UserControl.RectangleToClient(rc);
            Rectangle rcLimit = m_pDockFrame.m_rcLeftOver;
            // For a bar inside a block, the block's own rectangle replaces the leftover area as
            // the range.
            if(m_bMinor)
                m_pDockBlock.GetBlockRect(m_pDockFrame, ref rcLimit);
            else
            {
                bool bSide = true;
                DOCKSECTION pSideSec;
                // Besides finding the section, this sets m_iSecIndex; a bar owned by no visible
                // section gets no drag.
                DOCKSECTION pSec = GetDSFromSlider(ref bSide, out pSideSec);
                if(pSec == null)
                    return;
                // The range runs from the section's docked edge to the far side of the leftover
                // area. For a left dock with section Left 0 and leftover Right 800, the limits
                // become 0+DOCKMINHW and 800−DOCKMINHW.
                if(m_btDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT || m_btDockStyle == DockFloatControl.IDW_DOCKBAR_TOP)
                    rcLimit = Rectangle.FromLTRB(pSec.m_rc.Left, pSec.m_rc.Top, rcLimit.Right, rcLimit.Bottom);
                else
                    rcLimit = Rectangle.FromLTRB(rcLimit.Left, rcLimit.Top, pSec.m_rc.Right, pSec.m_rc.Bottom);
            }
            // Left and right bars move horizontally, so their limits are X values; top and bottom
            // bars use Y.
            if(m_btDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT || m_btDockStyle == DockFloatControl.IDW_DOCKBAR_RIGHT)
            {
                m_iLimitLT = rcLimit.Left + Window32AndCst.DOCKMINHW;
                m_iLimitRB = rcLimit.Right - Window32AndCst.DOCKMINHW;
            }
            else
            {
                m_iLimitLT = rcLimit.Top + Window32AndCst.DOCKMINHW;
                m_iLimitRB = rcLimit.Bottom - Window32AndCst.DOCKMINHW;
            }
            // The drag flag gates MyMove and OnMouseUp, and capture keeps mouse events arriving
            // when the pointer leaves the thin bar.
            m_bLBDown = true;
            this.Capture = true;
            DrawFocusRect(false);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            // e is relative to the bar, so adding it to the bar's screen position gives the screen
            // point that MyMove expects.
            Point pt = Location;
            pt=Parent.PointToScreen(pt);
            pt.X += e.X;
            pt.Y += e.Y;
            MyMove(pt);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        { 
            
            if(!Visible)
                return;

            if(!m_bLBDown)
                return;

            // Float runs while the drag flag is still set and capture is still held; both are
            // released afterwards.
            EndDrag();
            this.Capture=false;
		    m_bLBDown = false;
        }
        public void MyMove(Point pt)
        {
            // The cursor is set on every move, even when no drag is in progress.
            if(m_btDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT
                || m_btDockStyle == DockFloatControl.IDW_DOCKBAR_RIGHT)
                    this.Cursor=Cursors.VSplit;
            else  
                this.Cursor=Cursors.HSplit;        

            if(!m_bLBDown)
               return;

            // The track and limits are in user-control client coordinates, so the screen point is
            // converted first.
            pt=m_pDockFrame.m_UserControl.PointToClient(pt);
            Rectangle rc = m_rcCurrentTrack;
			int iW = rc.Width;
			int iH = rc.Height;

            if(m_btDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT
                || m_btDockStyle == DockFloatControl.IDW_DOCKBAR_RIGHT)
            {
                // The track sits 2 px before the pointer. With limits 50 and 400, pointer X 200
                // gives 198, X 30 gives 50 and X 420 gives 400.
                rc.X = pt.X-2;
                m_rcCurrentTrack=rc;
                if(m_iLimitLT > pt.X )
			    {
				    rc.X = m_iLimitLT;
                    m_rcCurrentTrack=rc;
			    }
			
			    if(m_iLimitRB < pt.X )
			    {
				    rc.X= m_iLimitRB;
			    }
            }
            else
            {
			    rc.Y = pt.Y - 2;
			    if(m_iLimitLT > pt.Y)
			    {
				    rc.Y = m_iLimitLT;
			    }
                    
			    if(m_iLimitRB < pt.Y )
			    {
				    rc.Y=m_iLimitRB;
			    }
            }
            
		    // Only the position changes; the track keeps the size it had at mouse down.
		    rc.Width = iW;     //moving width is not needed
		    rc.Height = iH;
		    m_rcCurrentTrack=rc;
		    DrawFocusRect(false);
        }
        public void EndDrag() 
        { 
            // CancelLoop runs before Float applies the new position.
            CancelLoop();
            Float();
        }

        public override void Float()
        {
            int iCount=m_pDockFrame.m_ppDockStacks[m_btDockStyle].m_DockSection.GetCount();
        
            DOCKSECTION pCurrSec,pSideSec = null;
            bool bSide=true;
            // Refreshes m_iSecIndex, which the later MoveSectionsInStack call uses.
            pCurrSec = GetDSFromSlider(ref bSide, out pSideSec);

            Rectangle thumbrect = new Rectangle();
            CBaseFrame.GetWindowRect(this,ref thumbrect);
            // This is the bar's position before the move, so the distance is measured against it.
            thumbrect = m_pDockFrame.m_UserControl.RectangleToClient(thumbrect); 

            Rectangle newthumbrect=m_rcCurrentTrack;
            // The sign follows screen axes. A thumb at Left 200 dragged to a track at Left 260
            // gives +60.
            int iBiasMove = newthumbrect.Left-thumbrect.Left;
        
            if(m_btDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT
                || m_btDockStyle == DockFloatControl.IDW_DOCKBAR_RIGHT)
            {
                iBiasMove = newthumbrect.Left - thumbrect.Left;
            }
            else
            {
                iBiasMove = newthumbrect.Top - thumbrect.Top;
            }

            MoveTo(iBiasMove);    //Move the thumbnail to the new position

            // btMin and the span from left to right describe the perpendicular stacks and the part
            // of the bar's length they share, for the ShrinkSecs calls.
            byte btMin;
            int left, right;
            if(m_btDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT
                || m_btDockStyle == DockFloatControl.IDW_DOCKBAR_RIGHT)
            {

                btMin = DockFloatControl.IDW_DOCKBAR_TOP;
                left = thumbrect.Top;
                right = thumbrect.Bottom;
            }
            else
            {
                btMin = DockFloatControl.IDW_DOCKBAR_LEFT;
                left = thumbrect.Left;
                right = thumbrect.Right;
            }

            //Resize the blocks in the stack
            Rectangle rc;
            CDockBlock pMajor;
            if(!m_bMinor)
            {
                rc=new Rectangle();	
                // The block holding the section is resized first; sections and the leftover area
                // then follow it.
                pCurrSec.m_pDockState.GetBlockRect(m_pDockFrame,ref rc);            

                if(m_btDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT)
                {
                    // A left dock grows from its left edge, so only the width changes.
                    rc.Width += iBiasMove;
                }
                else if(m_btDockStyle == DockFloatControl.IDW_DOCKBAR_RIGHT)

                {
                    // A right dock keeps its right edge. For X 600 and width 200 with a move of
                    // −50, the result is X 550 and width 250.
                    rc.X += iBiasMove;
                    rc.Width -= iBiasMove;
                }
                else if(m_btDockStyle == DockFloatControl.IDW_DOCKBAR_TOP)
                {
                    rc.Height += iBiasMove;
                }
                else  
                {
                    rc.Y += iBiasMove;
                    rc.Height -= iBiasMove;
                }
                m_pDockFrame.ShrinkBlock(pCurrSec.m_pDockState,rc,m_btDockStyle);
            
                pCurrSec.RecalSecRect(m_pDockFrame);

                // After this, a positive value means the section grew. A right dock dragged 50 px
                // left therefore passes +50.
                if(m_btDockStyle == DockFloatControl.IDW_DOCKBAR_RIGHT
                    || m_btDockStyle == DockFloatControl.IDW_DOCKBAR_BOTTOM)
                        iBiasMove = -iBiasMove;
 
                // Only the sections after this one in the stack are shifted by the growth.
                m_pDockFrame.MoveSectionsInStack(m_btDockStyle,m_iSecIndex+1,iBiasMove);
                
                m_pDockFrame.ShrinkSecs(btMin,left,right);		//at left/right edge adjust secs
                m_pDockFrame.ShrinkSecs((byte)(btMin+2),left,right);		//at bot/right edge adjust secs
              
                // Runs after the stack and the perpendicular sections have moved, so that the
                // leftover area follows their final positions.
                m_pDockFrame.AdjustLeftOver();                  // Adjust the remaining sections in the LASDSTACK
                // to come up to the proper edge
            }
            else
            {
                //See if we have a sister bar in the stack and get their rect. pMajor will give us
                //the DockState from the major block, the actual toolbar/menu. pRCMajor and pRCMinor
                //will give us the section new positions: it was used for resizing them. After we
                //adjust each section's position using ShrinkBlock, we give the ratio between the
                //major and minor bars so they can adjust each other after we resize frames.

                CDockBlock pMinor;
                Rectangle pRCMajor = new Rectangle();
                Rectangle pRCMinor = new Rectangle();
	
                // Gives the minor and major blocks that share the row and their current
                // rectangles, which this bar divides.
                m_pDockBlock.FindBlockOrder(m_pDockFrame,out pMinor,out pMajor,ref pRCMinor,ref pRCMajor);

                if(m_btDockStyle == DockFloatControl.IDW_DOCKBAR_TOP
                    ||m_btDockStyle == DockFloatControl.IDW_DOCKBAR_BOTTOM)
                {	
                    pRCMinor.Height += iBiasMove;
                    m_pDockFrame.ShrinkBlock(pMinor, pRCMinor, Window32AndCst.TOP_MOVE);
                    // pos grows upward/downward, so iBiasMove just adds/subtracts in the correct
                    // direction automatically
                
                    pRCMajor.Y += iBiasMove;
                    // The major block's near edge moves with the bar and its height shrinks by the
                    // same amount, so the shared edge moves and the combined size stays the same.
                    pRCMajor.Height -= iBiasMove;
                    m_pDockFrame.ShrinkBlock(pMajor, pRCMajor, Window32AndCst.TOP_MOVE);

                    // A collapsed major block would make the ratio divide by zero, so 999 is
                    // stored instead. Heights 30 and 60 give 0.5.
                    if(pRCMajor.Top == pRCMajor.Bottom)
                        m_pDockBlock.fratio=999;
                    else	                        
                        m_pDockBlock.fratio=(float)pRCMinor.Height/(float)pRCMajor.Height;
                }	
                else
                {	
                    pRCMinor.Width += iBiasMove;			
                    // Here both rectangles are computed before either block is resized; the
                    // top/bottom branch resizes the minor block first.
                    pRCMajor.X += iBiasMove;                   
                    pRCMajor.Width -= iBiasMove;

                    m_pDockFrame.ShrinkBlock(pMinor, pRCMinor, Window32AndCst.LEFT_MOVE);
                    m_pDockFrame.ShrinkBlock(pMajor, pRCMajor, Window32AndCst.LEFT_MOVE);                
                                     
                    if(pRCMajor.Left == pRCMajor.Right)
                        m_pDockBlock.fratio=999;
                    else	                        
                        m_pDockBlock.fratio=(float)pRCMinor.Width/(float)pRCMajor.Width;                                        
                }
            }
        }
        
        public override void MoveTo(int iMove)
        { 
            int left, top, width, height;

            Rectangle rc = new Rectangle();
            CBaseFrame.GetWindowRect(this,ref rc);
            rc = m_pDockFrame.m_UserControl.RectangleToClient(rc);      //return the rect picture of thumb in client space

            // Only the position along the dock axis changes; the size is kept.
            width=rc.Width;     
            height=rc.Height;
            left = rc.Left;     //left, top in client space
            top = rc.Top;

            if(m_btDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT
                || m_btDockStyle == DockFloatControl.IDW_DOCKBAR_RIGHT)
            {
                left += iMove;          //new horizontal pos = org left + change of horzontal dist
            }
            else
            {
                top += iMove;
            }
            
            // Bounds gets coordinates that are in the user control's client space.
            Bounds=new Rectangle(left,top,width,height);       //move title window to new location
        }
        
        /// <summary>
        /// Scans the dock style's stack from the last section to the first, skipping hidden ones,
        /// and returns the section whose slider is this bar. It also sets m_iSecIndex. bSide stays
        /// true only if that section is the last visible one, and pSideSec is the next visible
        /// section after it. With visible sections 0, 1 and 2 and this bar on 1, index 2 sets bSide
        /// false and pSideSec to section 2, and then 1 is returned. If no section matches, the
        /// result is null and m_iSecIndex is unchanged.
        /// </summary>
        public DOCKSECTION GetDSFromSlider(ref bool bSide, out DOCKSECTION pSideSec)
        {
            int iCount=m_pDockFrame.m_ppDockStacks[m_btDockStyle].m_DockSection.GetCount();
            pSideSec = null;
            bSide = true;
                
            for(int i=iCount-1; i>=0; i--)
            {
                DOCKSECTION pSec=(DOCKSECTION)m_pDockFrame.m_ppDockStacks[m_btDockStyle].m_DockSection.m_ppPtr[i];
        
                if(!pSec.m_bVisible)
                    continue;
                if(pSec.m_pSliderWnd == this)
                {
                    m_iSecIndex = i;
                    return pSec;
                }
                bSide=false;
                pSideSec=pSec;
            }
            return null;
        }
    }
}
