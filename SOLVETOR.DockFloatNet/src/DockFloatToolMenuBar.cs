/*
 * Base for dockable tool and menu bars: it holds the shared layout, the custom button and the
 * cached bar dimensions, and answers the dock frame's size queries from them. Every instance is
 * appended to the static m_ToolBarMenus list when constructed. A drag starts in ToolOnBeginDrag,
 * which records the bar's length and order; ToolMenuOnMove then picks docking or floating from
 * CanDock, builds the track rectangle and calls EndDrag. childChanged relays the bar afterwards,
 * through its dock section when docked or by sizing the floating frame when floating.
 * ToolMenuRestorePreState and ForceToDocking put a bar back on a dock side.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace SOLVETOR.DockFloatNet
{
    public class DockFloatToolMenuBar : DockFloatControl
    {
        internal static int m_iRealButtonHW = 16;
        internal static int m_iXBorder = 2;
        internal static int m_iYBorder = 1;
        /// <summary>
        /// Shared by all bars; each drag start of a docked bar takes the next value as its
        /// m_iOrder, so bars dragged later get higher orders.
        /// </summary>
        internal static int m_iOrderIndex = 0;
        internal static CArrayPtr m_ToolBarMenus = new CArrayPtr();
        internal static CKeyMouseFilter m_KeyMouseFilter = null;
        /* for Sibling Menu/Toolbar */

        internal DOCKSECTION m_pSection;

        internal bool m_bInit;
        /// <summary>
        /// Cached bar size filled by DockFloatMenuBar.GetMenuBarDim: m_iHX/m_iHY for top or bottom,
        /// m_iVX/m_iVY for sides; GetMaxDockHW and GetMaxLength read them.
        /// </summary>
        internal int m_iHX;
        internal int m_iHY;
        internal int m_iVX;
        internal int m_iVY;

        internal bool m_bCustomize;
        internal CustomButton m_CustButton;
        internal bool m_bScreen = false;
        internal bool m_bHasPopup;

        internal int m_iMinHW;
        internal int m_iOrder;

        /// <summary>
        /// Bar length along its dock side, taken at drag start; it starts at 20.
        /// </summary>
        internal int m_iRefLen;
        internal Layout m_pLayout = null;
        internal CArrayPtr m_PopupButtons = new CArrayPtr();

        internal int m_iToolBarHW = 0;
        internal int m_iPadHW = 1;


        /// <summary>
        /// Customizing starts off, so the custom button takes no width until m_bCustomize is set
        /// and ResetCustomButtonHW runs again.
        /// </summary>
        public DockFloatToolMenuBar()
        {
            m_pLayout = new Layout();
            m_ToolBarMenus.AddTail(this);
            m_CustButton = new CustomButton(this);
            m_CustButton.Parent = this;
            m_bCustomize = false;
            ResetCustomButtonHW();
            DockPadding.Top = m_iPadHW;
            DockPadding.Left = m_iPadHW;
            DockPadding.Right = m_iPadHW;
            DockPadding.Bottom = m_iPadHW;
            m_bGeneric = false;
            m_iRefLen = 20;
        }


		/// <summary>
		/// Returns the bar to its constructor state, except that m_bCustomize is kept and still
		/// decides the custom button width.
		/// </summary>
		internal void ToolClearParam()
		{
			ResetCustomButtonHW();
			DockPadding.Top = m_iPadHW;
			DockPadding.Left = m_iPadHW;
			DockPadding.Right = m_iPadHW;
			DockPadding.Bottom = m_iPadHW;
			m_iToolBarHW = 0;
			m_bGeneric = false;
			m_bHasPopup = false;
			m_iRefLen = 20;		
		}
        internal override void AddDragLabel()
        {
            m_DragLabel = new ToolBarDragLabel();
            m_DragLabel.SetFloatWindow(this);
            m_DragLabel.Dock = DockStyle.Top;
            // The label spans the top of the bar at caption height; the width of 100 is only
            // initial, because Top docking stretches the label across.
            m_DragLabel.Size = new Size(100, Window32AndCst.MINI_CAPTION_HW);
            m_DragLabel.Parent = this;
        }

        internal void ResetCustomButtonHW()
        {
            if (m_bCustomize)
            {
                m_iCustomButtonHW = m_iRealButtonHW;
            }
            else
            {
                m_iCustomButtonHW = 0;
            }
            m_bHasPopup = false;
        }

        /// <summary>
        /// Pinning is off for these bars: the getter always answers PinDisabled, and the setter
        /// ignores the value.
        /// </summary>
        override public PinType PinStyle
        {
            get
            {
                return PinType.PinDisabled;
            }
            set
            { m_iPinStyle = (int)PinType.PinDisabled;}
        }

        internal DOCKSECTION ToolMenucreateSection()
        {
            DOCKSECTION pNewSection;
            pNewSection = new ToolBarDOCKSECTION();
            ((ToolBarDOCKSECTION)pNewSection).addChild(this);
            ((ToolBarDOCKSECTION)pNewSection).setParent(m_pCurDockFrame);
            m_pSection = pNewSection;
            return (pNewSection);
        }

        internal void Parking()
        {
            SetParent(DockFrame.baseFrame.m_UserControl);
        }

        /// <summary>
        /// Dock thickness: a top bar 20 high with padding 1 gives 22; side bars use the cached
        /// width instead.
        /// </summary>
        internal void GetMaxDockHW(bool bTopBottom, ref int iHW)
        {
            if (bTopBottom)
            {
                iHW = m_iHY + 2 * m_iPadHW;
            }
            else
            {
                iHW = m_iVX + 2 * m_iPadHW;
            }
        }

        internal void GetMinDockHW(bool bTopBottom, ref int iHW)
        {
            iHW = m_iMinHW;
        }

        /// <summary>
        /// Length along the dock side: the cached row length plus padding at both ends, the drag
        /// label, and the custom button while customizing, e.g. 104 + 2 + m_iDragHW.
        /// </summary>
        internal void GetMaxLength(bool bTopBottom, ref int iMax)
        {
            if (bTopBottom)
            {
                iMax = m_iHX;
            }
            else
            {
                iMax = m_iVY;
            }
            iMax = iMax + 2 * m_iPadHW;
            iMax = iMax + DragLabel.m_iDragHW;
            if (m_bCustomize)
            {
                iMax = iMax + m_iRealButtonHW;
            }	
        }
        /// <summary>
        /// Sets iMin only for a docked bar: the drag label + 4 of border + 2 of padding + 16 for
        /// the button. For a floating bar, iMin keeps what the caller passed.
        /// </summary>
        internal void GetMinLength(ref int iMin)
        {
            if (!m_bFloating)
            {
                iMin = DragLabel.m_iDragHW + 2 * m_iXBorder;
                iMin = iMin + 2 * m_iPadHW;
                iMin = iMin + m_iRealButtonHW;
            }
        }
        /// <summary>
        /// Adjusts the bar across its dock side: side bars get a new Left and Width, while top or
        /// bottom bars get a new Top and Height.
        /// </summary>
        internal void ReAdjustHW(bool bTopBottom, int iOffset, int iWH)
        {
            if (!bTopBottom)
            {
                Left = iOffset;
                Width = iWH;
            }
            else
            {
                Top = iOffset;
                Height = iWH;
            }
        }
        /// <summary>
        /// m_sizePreFloating is the outer frame size, so the caption and border chrome is taken off
        /// before CompareLayout and added back after. With a 4 by 4 border and a 200 by 100 frame,
        /// the layout sees 192 by 100 - MINI_CAPTION_HW - 8.
        /// </summary>
        internal void ToolMenuRefreshFloatingSize()
        {
            int hw = Window32AndCst.MINI_CAPTION_HW + 2 * CBaseFrame.m_sizeFrameBorder.Height;
            int ww = 2 * CBaseFrame.m_sizeFrameBorder.Width;
            Size pSize = m_sizePreFloating;
            pSize.Width = pSize.Width - ww;
            pSize.Height = pSize.Height - hw;
            m_pLayout.CompareLayout(ref pSize);
            pSize.Width = pSize.Width + ww;
            pSize.Height = pSize.Height + hw;
            m_sizePreFloating = pSize;
        }


        protected override void  OnDockFloatStyleChanged(DockFloatStyleChangeEventArgs e)
        {
            base.OnDockFloatStyleChanged(e);
        }
        

        private void ToolMenuGetResize(ref Size pSize, ref int pMaxWidth, bool bHor)
        {
            if (m_bFloating)
            {
                m_pLayout.GetResize(ref pSize, ref pMaxWidth, bHor);
            }
        }
        private int GetInnerToolWnd()
        {
            return 0;
        }
        private void OnTimer()
        {
            Rectangle rcWin;

            rcWin = new Rectangle(0, 0, 0, 0);
            CBaseFrame.GetWindowRect(this, ref rcWin);
        }

        /// <summary>
        /// base.OnResize is not called, so Control's resize handling, including raising the Resize
        /// event, does not run; DockFloatMenuBar's base call reaches only this empty body.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
        }
        private bool NcLButtonHideArea()
        {
            return true;
        }

        internal void ToolMenuSaveTmpDockParm(byte btTmpDockStyle, DockFloatControl pSibleBar, byte btAlign)
        {
            
            m_pTmpContext.m_btDockStyle = btTmpDockStyle;
            m_pTmpContext.m_btMinStyle = btAlign;
        }
        /// <summary>
        /// m_DFInternal must be a CDFToolMenuInternal here, or the cast throws
        /// InvalidCastException.
        /// </summary>
        internal void GetResize(ref Size pSize, ref int pMaxSize, bool bHor)
        {
            ((CDFToolMenuInternal)m_DFInternal).GetResize(ref pSize, ref pMaxSize, bHor);
        }
        /// <summary>
        /// Acts only for frames without m_bDockMany: the bar is reparented to the frame's user
        /// control and shown if it is hidden.
        /// </summary>
        internal void ToolMenuAddToParent(CBaseFrame pFrame)
        {
            if (!(pFrame.m_bDockMany))
            {
                SetParent(pFrame.m_UserControl);
                if (!(this.Visible))
                {
                    HideOrShow(true);
                }
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            // Docked bars get a raised inner border; a floating bar is drawn without it.
            if (!(m_bFloating))
            {
                ControlPaint.DrawBorder3D(e.Graphics, ClientRectangle, Border3DStyle.RaisedInner);
            }
            base.OnPaint(e);
        }
        private void DrawCaption(bool bActive)
        {
        }
        /// <summary>
        /// Runs for each pointer position during a drag: asks CanDock where pt would dock, builds
        /// the track rectangle for that outcome and passes pt on to EndDrag.
        /// </summary>
        internal void ToolMenuOnMove(Point pt)
        {
             byte btDockStyle = 0;
          
            m_pTmpContext.m_bDockToCaption = false;
            m_pTmpContext.m_bInTab = false;
             m_pTmpContext.m_pDockTo = null;
            // 255 marks "no dock side"; the same value is written again when the target side is
            // refused below.
            m_pTmpContext.m_btDockStyle = 255;
            Size sizeWnd = m_sizePreFloating;
            // A negative stored floating size counts as unset and is replaced by 200 by 200 for
            // tracking.
            if (sizeWnd.Width < 0)
                sizeWnd.Width = 200;
            if (sizeWnd.Height < 0)
                sizeWnd.Height = 200;

            m_pTmpContext.m_pFrame = CanDock(pt, ref btDockStyle, ref m_sizeTmp);
            // Styles 0 to 7 are dock sides; a side this bar may not dock to turns the move into
            // floating (8), unless the bar is generic.
            if ((btDockStyle <= 7) && (!(DockableSide(btDockStyle))) && 
                !(m_bGeneric))
            {
                btDockStyle = 8;
                m_pTmpContext.m_btDockStyle = 255;
            }
            Rectangle rcTrack = m_rcCurrentTrack;
            if (btDockStyle > 7 && m_iXWidth > 0 && m_iYHeight > 0)
            {
                {
                    // Keeps the grab point at the same relative place in the floating frame: a
                    // width of 200 with m_iXRelative 50 and m_iXWidth 100 puts the left edge 100
                    // pixels left of pt.
                    rcTrack.X = pt.X - sizeWnd.Width * m_iXRelative / m_iXWidth;
                    rcTrack.Y = pt.Y - sizeWnd.Height * m_iYRelative / m_iYHeight;
                    // The clamps keep at least 15 pixels of the frame inside the work area
                    // horizontally, and keep its top between 0 and 15 above the work area's
                    // bottom.
                    if (rcTrack.Top < 0)
                        rcTrack.Y = 0;
                    if (rcTrack.Top + 15 > CBaseFrame.m_rcWorkArea.Bottom)
                        rcTrack.Y = CBaseFrame.m_rcWorkArea.Bottom - 15;
                    if (rcTrack.Left + sizeWnd.Width - 15 < CBaseFrame.m_rcWorkArea.Left)
                        rcTrack.X = CBaseFrame.m_rcWorkArea.Left + 15 - sizeWnd.Width;
                    if (rcTrack.Left + 15 > CBaseFrame.m_rcWorkArea.Right)
                        rcTrack.X = CBaseFrame.m_rcWorkArea.Right - 15;
                    rcTrack.Width = sizeWnd.Width;
                    rcTrack.Height = sizeWnd.Height;
                }
                       
            }	
            else
            {
                if (m_iXWidth > 0 && m_iYHeight > 0)
                {
                    // Docking uses the size CanDock returned in m_sizeTmp, with the same relative
                    // grab offset when the extents are known.
                    rcTrack.X = pt.X - m_sizeTmp.Width * m_iXRelative / m_iXWidth;
                    rcTrack.Y = pt.Y - m_sizeTmp.Height * m_iYRelative / m_iYHeight;
                }
                rcTrack.Width = m_sizeTmp.Width;
                rcTrack.Height = m_sizeTmp.Height;	
            }
            m_rcCurrentTrack = rcTrack;
            m_sizePreFloating = sizeWnd;
            EndDrag(pt);
            if (m_bFloating && Parent != null) 
            {
                // The frame keeps the size of its bar, which a DockFloatStyleChanged handler may
                // have laid out anew while the bar floated.
                Parent.Location = m_rcCurrentTrack.Location;
                m_ptPreFloating = m_rcCurrentTrack.Location;
            }
            // After EndDrag, a floating bar drops the custom button width; a docked bar updates
            // only the coordinate along its dock side in m_ptLeftTopPos.
            if (m_bFloating)
                ResetCustomButtonHW();
            else
            {
                Point pos = m_ptLeftTopPos;
                if (DockTopBottom(m_btCurDockStyle))
                    pos.X = Left;
                else
                    pos.Y = Top;
                m_ptLeftTopPos = pos;
            }

        }

        public void Relayout()
        {
            childChanged();
        }
        /// <summary>
        /// Hook for subclasses; childChanged calls it when the floating frame already has the right
        /// size.
        /// </summary>
        internal virtual void RepositionInnerControls()
        {

        }

        /// <summary>
        /// Relays the bar only when it is visible and has a current or previous dock frame.
        /// </summary>
        internal void childChanged()
        {
            if (!(m_pCurDockFrame == null &&
                m_pPreDockFrame == null))
            {
                if (Visible)
                {
                    if (!(m_bFloating))
                    {
                        Rectangle rcResult;
                        Size szNewDock;
                        ToolBarDOCKSECTION pSection;
                        Point pos;
                        Rectangle rc;

                        m_pTmpContext.m_btDockStyle = m_btCurDockStyle;


                        rcResult = new Rectangle(0, 0, 0, 0);
                        szNewDock = new Size(0, 0);
                        m_DFInternal.GetPossibleDockSize(ref szNewDock, 0, 
                            ref rcResult, false);
                        m_sizeNewDock = szNewDock;
                        // Assumes m_iCurSecIndex indexes a ToolBarDOCKSECTION in the stack for the
                        // current side; the section relays the bar from its current location and
                        // returns the new track rectangle.
                        pSection = (ToolBarDOCKSECTION)(m_pDockSite.m_ppDockStacks[m_btCurDockStyle].
                                    m_DockSection.m_ppPtr[m_iCurSecIndex]);

                        m_bScreen = false;
                        pos = new Point(0, 0);
                        Point posTmp = Location;
                        m_ptLeftTopPos = posTmp;
                        pos = posTmp;
                        rc = m_rcCurrentTrack;
                        pSection.Relayout(this, pos, ref rc);
                        m_rcCurrentTrack = rc;
                        m_DFInternal.RelayoutDragLabel(0);
                        
                    }
                    else
                    {
                        m_DFInternal.RefreshLayouts();
                        m_DFInternal.RefreshFloatingSize();
                        Control dc = this.Parent;
                        Size szFloat = m_sizePreFloating;
                        // The floating frame is resized only when its size differs from
                        // m_sizePreFloating; otherwise the inner controls are repositioned
                        // directly. Parent must be set at this point.
                        if (!(dc.Width == szFloat.Width && 
                              dc.Height == szFloat.Height))
                        {
                            dc.Width = szFloat.Width;
                            dc.Height = szFloat.Height;
                        }
                        else
                        {
                            RepositionInnerControls();
                        }
                        m_DFInternal.RelayoutDragLabel(0);
                    }
                }

            }
            

        }
        internal void ToolOnBeginDrag()
        {
            // When docked, the reference length is the current extent along the dock side (width
            // for top or bottom, height for sides), and the bar takes the next order stamp. When
            // floating, it is the horizontal maximum length.
            if (!m_bFloating)
            {
                if (m_btCurDockStyle == IDW_DOCKBAR_TOP || m_btCurDockStyle == IDW_DOCKBAR_BOTTOM)
                {
                    m_iRefLen = this.Bounds.Width;
                } 
                else
                {
                    m_iRefLen = this.Bounds.Height;                
                }
                m_iOrder = m_iOrderIndex;
                m_iOrderIndex++;
            }
            else
            {
                GetMaxLength(true, ref m_iRefLen);
            }

        }

        internal void ToolMenuEndDrag(Point pt)
        {
        }

        /// <summary>
        /// Puts the bar back in its saved row block, index 0 of the arrays. The block holds the
        /// bar's place in the row, its floating rectangle and whether it was shown; a block saved
        /// as empty held a floating bar, and stays as the row place the bar goes back to.
        /// </summary>
        internal void ToolMenuRestorePreState(int iDockStyle, CBaseFrame[] ppFrame,
            CDockBlock[] ppBlock, int[] pPreStyle, int[] pSecIndex,
            ref Point pLeftTop, ref Size pSize, bool bVisible)
        {
            CDockBlock pBlock = ppBlock[0];
            // A zero-sized saved rectangle leaves the current floating position and size
            // unchanged.
            if (pBlock.prc.Width > 0 && pBlock.prc.Height > 0)
            {
                m_ptPreFloating = pBlock.prc.Location;
                m_sizePreFloating = pBlock.prc.Size;
            }
            pBlock.pfloatdockbar = this;
            m_btCurDockStyle = (byte)pPreStyle[0];
            m_pTmpContext.m_btDockStyle = m_btCurDockStyle;
            m_ptLeftTopPos = new Point(pBlock.idockleft, pBlock.idocktop);
            m_bScreen = false;
            ((ToolBarDOCKSECTION)ppFrame[0].m_ppDockStacks[m_btCurDockStyle].m_DockSection.m_ppPtr[pSecIndex[0]]).setParent(ppFrame[0]);
            m_DFInternal.InitDockSize();
            // For a block saved while the bar floated, the row is recorded only as the previous
            // place, and the bar floats at its saved rectangle if it was shown.
            if (pBlock.bregempty)
            {
                m_pPreDockFrame = ppFrame[0];
                m_pPreBlock = pBlock;
                m_iPreSecIndex = pSecIndex[0];
                m_bShow = pBlock.previsible;
                if (m_bShow)
                    FloatAt(new Rectangle(m_ptPreFloating, m_sizePreFloating));
                return;
            }
            // Otherwise the bar takes the row as its current place and is shown only if it was
            // visible when saved.
            m_pCurDockFrame = ppFrame[0];
            m_iCurSecIndex = pSecIndex[0];
            m_pCurBlock = pBlock;
            m_bShow = false;
            if (pBlock.previsible)
                MyShow(true);
        }

        internal void ForceToDocking()
        {
            // SelectDockFloat picks the side from the temporary style, and the result is stored
            // back before InitDockSize, because size computations such as MenuGetPossibleDockSize
            // read m_pTmpContext.m_btDockStyle.
            byte btIDW = m_pTmpContext.m_btDockStyle;
            btIDW = SelectDockFloat(btIDW);
            m_pTmpContext.m_btDockStyle = btIDW;

            m_DFInternal.InitDockSize();
            // With no block and section index -1, the bar enters its side without a saved row
            // place before DockControlBar runs.
            m_pCurBlock = null;
            m_iCurSecIndex = -1;
            m_btCurDockStyle = btIDW;
            DockControlBar();

        }

        private void InitializeComponent()
        {
            SuspendLayout();
            Name = "DockFloatToolMenuBar";
            ResumeLayout(false);
        }

        private void DockFloatToolMenuBar_Load(object sender, EventArgs e)
        {
        }
    }
}
