/*
 * Paints the expand button at the end of a docked toolbar and opens a popup holding the section's
 * hidden buttons when it is pressed. A press builds one ExpandPopup around the section's custom
 * toolbar and measures it with Layout. The popup goes beside the button on whichever side has
 * room, centered on the button and clamped to the work area. DestroyPopup reverses this: it
 * detaches the toolbar and its handler, disposes the popup and restores the section's image
 * indices. The popup reference is static, so all buttons share it, and only one popup can exist at
 * a time.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace SOLVETOR.DockFloatNet
{
    internal class CustomButton : Control
    {
        private DockFloatToolMenuBar m_dfCtrl;
        private bool m_bMouseEnter;
        /// <summary>
        /// Shared by every CustomButton; while it is non-null, further presses are ignored.
        /// </summary>
        internal static ExpandPopup m_ExpandPopup=null;
        /// <summary>
        /// The toolbar and section shown in the popup, kept so that DestroyPopup can detach and
        /// restore them.
        /// </summary>
        ToolBarEx m_pToolBar=null;
        ToolBarDOCKSECTION m_pSec = null;
        
        internal CustomButton(DockFloatToolMenuBar dfctrl)
        {
            m_dfCtrl = dfctrl;
        }
        
        internal void DestroyPopup()
        {
            if (m_ExpandPopup != null)
            {
                // The toolbar is taken out first because disposing a control disposes its
                // children, and the toolbar belongs to the section.
                m_ExpandPopup.Controls[0].Controls.Remove(m_pToolBar);
                // Unhooking keeps later clicks on the reused toolbar from reaching this button.
                m_pToolBar.ButtonClick -= new ToolBarButtonClickEventHandler(ButtonClicked);
                m_ExpandPopup.Dispose();

                if (m_pSec!=null)
                {
                    // Runs only if a popup was shown for a section.
                    m_pSec.RestoreOriginalImageIndex();
                    m_pSec = null;
                }
                m_ExpandPopup = null;
                this.Invalidate();  //because MouseLeave won't be called at this point, I put
                                    //invalidate here to display the downarrow
            }
        }

        private void MyClick(object sender, System.EventArgs e)
        {
            MessageBox.Show("You clicked the File menu.", "The Event Information");
        }

        
        protected override void OnMouseDown(MouseEventArgs e)
        {
            OnCustButtonPressed(e);
        }

        
        internal void OnCustButtonPressed(MouseEventArgs e)
        {
            // Floating bars show no expand popup.
            if(m_dfCtrl.m_bFloating)
                return;

            if(m_ExpandPopup!=null)
                return;

            // The dock site's user control must be a Form for this cast to succeed.
            m_ExpandPopup = new ExpandPopup((Form)m_dfCtrl.m_pDockSite.m_UserControl);

            //Set Position of the expandpopup
            Rectangle rc = RectangleToScreen(ClientRectangle);

            // The section at the bar's current dock style and index must be a ToolBarDOCKSECTION.
            ToolBarDOCKSECTION pSec = (ToolBarDOCKSECTION)m_dfCtrl.m_pCurDockFrame.m_ppDockStacks[m_dfCtrl.m_btCurDockStyle].m_DockSection.m_ppPtr[m_dfCtrl.m_iCurSecIndex];
            ToolBarEx pToolBar=pSec.GetCustToolBar();
            Layout pL=new Layout();                     //We need to set the buttons to vertical first,
                                                        //then find the button size, width and height.
                                                        
            m_pToolBar = pToolBar;
                                                                                                                               
            pToolBar.Appearance = ToolBarAppearance.Flat;
            pToolBar.Divider = false;
            pToolBar.Dock = DockStyle.Fill;
            
            Panel pp = new Panel();
            // The toolbar sits in a panel that fills the popup, and it fills the panel in turn.
            pToolBar.Parent = pp;
            pToolBar.ButtonClick+=new ToolBarButtonClickEventHandler(this.ButtonClicked);

            pp.Parent = m_ExpandPopup;
            m_ExpandPopup.m_CustButton = this;    
            m_ExpandPopup.m_btDockStyle = m_dfCtrl.m_btCurDockStyle;
            
            pp.Dock = DockStyle.Fill;
            Rectangle rcThis = new Rectangle();		//popup offset
            CBaseFrame.GetWindowRect(this,ref rcThis);
            m_ExpandPopup.Bounds = new Rectangle(rcThis.X,rcThis.Y,0,0);           //put everything aside from screen
        
            m_ExpandPopup.ShowIt();                 //Here we only calc the tbaritems size, but not show them.
            // The popup has to be laid out once before the button metrics are read, which is why
            // ShowIt runs first.
            pL.m_fButtonHeight = pToolBar.ButtonSize.Height;
            pL.GetButtonsInfo(pToolBar.Buttons);    //get button width and button height from the toolbarbuttons

            pL.GetPossibleLayouts(false);           //the layout in the first offset, since we haven't affected yet.
            Size newsize = new Size();
            int iMaxLength=100;
            bool bMinWidth=true;
            pL.GetResize(ref newsize, ref iMaxLength, bMinWidth);   //get the new size for popup

            newsize.Height += 4; //The borders between the popup and toolbar;
            newsize.Width += 4;

            int offset=3;      //The offset to the bar left/bottom

            // Set only once the popup exists, so DestroyPopup and ButtonClicked use this section.
            m_pSec = pSec;
            Rectangle rcScreen = CBaseFrame.m_rcWorkArea;
            int left,top;
            // These defaults are always overwritten by one of the two branches below.
            int iPopupX = 100;
            int iPopupY = 200;
            // Docked top or bottom, top is the room above the button and left is the room below it.
            if (m_dfCtrl.DockTopBottom(m_dfCtrl.m_btCurDockStyle))     //The popupwin position should be different if the dockbar is left/right or top/bottom
            {
                
                top = rcThis.Top - rcScreen.Top;

                left = rcScreen.Top + rcScreen.Height - rcThis.Bottom;
                // A top dock prefers room below the button and a bottom dock prefers room above
                // it. The 3 px offset makes the popup overlap the bar. For a top dock with the
                // button bottom at 60, 708 px below and a popup height of 200, Y becomes 57.
                if(m_dfCtrl.m_btCurDockStyle == DockFloatControl.IDW_DOCKBAR_TOP)
                    if(left >= newsize.Height )
                        iPopupY = rcThis.Bottom - offset;
                    else
                        iPopupY= rcThis.Top - newsize.Height + offset ;
                else
                    if(top >= newsize.Height)
                        iPopupY = rcThis.Top - newsize.Height+offset;
                    else
                        iPopupY = rcThis.Bottom - offset;

                // Centers the popup on the button's square. With Right 500, width 104 and a button
                // size of 14, X is 441, and both centers fall at 493.
                iPopupX = rcThis.Right - (newsize.Width - DockFloatToolMenuBar.m_iRealButtonHW) / 2 - DockFloatToolMenuBar.m_iRealButtonHW;			
                // The popup is clamped so that it stays inside the work area horizontally.
                if(iPopupX < rcScreen.Left)
                        iPopupX=rcScreen.Left;
                else if(iPopupX + newsize.Width> rcScreen.Left+rcScreen.Width)
                        iPopupX=rcScreen.Left+rcScreen.Width-newsize.Width;

            }
            else
            {
                // For side docks, left holds the room to the left of the button and top the room
                // to its right. A left dock prefers the right side and a right dock the left side.
                left = rcThis.Left - rcScreen.Left;
                top = rcScreen.Left + rcScreen.Width - rcThis.Right;

                if(m_dfCtrl.m_btCurDockStyle==DockFloatControl.IDW_DOCKBAR_LEFT)
                    if(top >= newsize.Width)
                        iPopupX = rcThis.Right - offset;
                    else
                        iPopupX = rcThis.Left - newsize.Width+offset ;
                else
                    if(left >= newsize.Width)
                        iPopupX = rcThis.Left - newsize.Width + offset;
                    else 
                        iPopupX = rcThis.Right-offset;
                    
                // Vertical centering works the same way as the horizontal case above, followed by
                // a clamp to the work area.
                iPopupY = rcThis.Bottom - (newsize.Height - DockFloatToolMenuBar.m_iRealButtonHW) / 2 - DockFloatToolMenuBar.m_iRealButtonHW;					
                if(iPopupY < rcScreen.Top)
                        iPopupY=rcScreen.Top;
                else if(iPopupY + newsize.Height > rcScreen.Top+rcScreen.Height)
                        iPopupY=rcScreen.Top+rcScreen.Height-newsize.Height;
            }

            rc.X = iPopupX;
            rc.Y = iPopupY;

            m_ExpandPopup.ShowIt(rc, newsize, m_dfCtrl.m_btCurDockStyle);
            rc.X = pToolBar.ButtonSize.Height;
            rc.Y = 0;
        
        }
 
        /// <summary>
        /// Forwards a popup click to the DockFloatToolBar that owns the clicked button, found
        /// through the section stored at press time.
        /// </summary>
        private void ButtonClicked(Object o,ToolBarButtonClickEventArgs g)
        {
            ((DockFloatToolBar)m_pSec.FindDFCtrlFromButton(g.Button)).m_pToolBar.fireEvent(o,g);
        }
        protected override void OnMouseEnter(System.EventArgs e)
        {
            // The hover flag only affects painting, so the control repaints.
            m_bMouseEnter = true;
            Invalidate();
        }
        protected override void OnMouseLeave(System.EventArgs e)
        {
            m_bMouseEnter = false;
            Invalidate();
        }
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Point pt = new Point();
            Point[] pts=new Point[3];
            for(int i=0;i<3;i++)
                pts[i]=new Point();
            
            // A floating bar paints only the base background here.
            if (m_dfCtrl.m_bFloating == false && this.Visible)
            {
                Rectangle rc = ClientRectangle;
                bool bCust = false;
        
                // Sections with hidden buttons also get double chevrons.
                if (m_dfCtrl != null && m_dfCtrl.m_bHasPopup)
                {
                    bCust = true;
                }
        
                Pen ps = SystemPens.ControlText; 
                
                // The button occupies the last m_iRealButtonHW pixels at the right end of a
                // horizontal bar or the bottom end of a vertical one.
                bool bTopBottom = m_dfCtrl.DockTopBottom(m_dfCtrl.m_btCurDockStyle);
                if( bTopBottom)
                {
                    rc.X = rc.Right - DockFloatToolMenuBar.m_iRealButtonHW;
                    rc.Width = DockFloatToolMenuBar.m_iRealButtonHW;
                }
                else
                {
                    rc.Y = rc.Bottom - DockFloatToolMenuBar.m_iRealButtonHW;
                    rc.Height = DockFloatToolMenuBar.m_iRealButtonHW;
                }
                
                // The hot-track border stays while the popup is open, even after the mouse leaves.
                if (m_bMouseEnter || m_ExpandPopup!=null)
                {
                     
                    Rectangle rectFocus = rc;
                    rectFocus.Width -= 1;                      //This is for fit excatly to the rectangle frame
                    rectFocus.Height -= 1;                     //DofillRect calc with (width + 1)

                    e.Graphics.DrawRectangle(SystemPens.HotTrack, rectFocus);
                }


                if(bTopBottom)
                {
                    // Draws a downward triangle 7 px wide, lifted by 12% of the height. A 25 px
                    // tall button gives a lift of 3 and a tip at Bottom−6; buttons 18 px or
                    // shorter get no lift and a tip at Bottom−2.
                    pt.X = rc.Right - DockFloatToolMenuBar.m_iRealButtonHW / 2;
                    int iArrowLift=12*rc.Height/100;
                    pt.Y = rc.Bottom - 3 - iArrowLift;
                    if(rc.Height<=18)
                    {
                        iArrowLift=0;
                        pt.Y = rc.Bottom - 2 - iArrowLift;
                    }
                    pts[0].X=pt.X-3;pts[0].Y=pt.Y-4;
                    pts[1].X=pt.X+4;pts[1].Y=pts[0].Y;
                    if (bCust)
                    {
                        int iOff = rc.Left + 5;
                        int jOff = rc.Top + 3;
                        jOff += (rc.Top + 2);
                        // Two right-pointing chevrons 4 px apart make the double arrow.
                        DrawExpand(e.Graphics, ps, (iOff), jOff, true);
                        
                        iOff += 4;
                        DrawExpand(e.Graphics, ps, iOff, jOff, true);
                    }
                }
                else
                {
                    // Vertical bars get a left-pointing triangle near the bottom, with its tip 2
                    // px from the left edge.
                    pt.X = rc.Left +2;
                    pt.Y = rc.Bottom -DockFloatToolMenuBar.m_iRealButtonHW/2;
                    pts[0].X=pt.X+4;pts[0].Y=pt.Y-3;
                    pts[1].X=pt.X+4;pts[1].Y=pt.Y+4;
                    if (bCust)
                    {
                        int iOff = rc.Right - 8;
                        int jOff = rc.Top + 3;
                        // Two downward chevrons are stacked 4 px apart.
                        DrawExpand(e.Graphics, ps, iOff, jOff, false);
                        jOff+=4;
                        DrawExpand(e.Graphics, ps, iOff, jOff, false);
                    }
                }
                
                pts[2]=pt;
                e.Graphics.FillPolygon(SystemBrushes.ControlText,pts);
                

            }
        }
        /// <summary>
        /// Draws one chevron 2 px thick and 4 px long on each side: it points right when bHor is
        /// true and down otherwise, with its top-left at the given point.
        /// </summary>
        private void DrawExpand(Graphics g, Pen ps, int ixoff, int iyoff, bool bHor)
        {
            if (bHor)
            {
                g.DrawLine(ps, (ixoff), iyoff, (ixoff + 2), (iyoff + 2));
                g.DrawLine(ps, (ixoff + 1), iyoff, (ixoff + 3), (iyoff + 2));
                g.DrawLine(ps, (ixoff), iyoff + 4, (ixoff + 2), (iyoff + 2));
                g.DrawLine(ps, (ixoff + 1), iyoff + 4, (ixoff + 3), (iyoff + 2));
            }
            else
            {
                g.DrawLine(ps, (ixoff), iyoff, (ixoff + 2), (iyoff + 2));
                g.DrawLine(ps, (ixoff), iyoff + 1, (ixoff + 2), (iyoff + 3));
                g.DrawLine(ps, ixoff + 4, iyoff, ixoff + 2, iyoff + 2);
                g.DrawLine(ps, ixoff + 4, iyoff + 1, ixoff + 2, iyoff + 3);
            }
        }
    }
}
