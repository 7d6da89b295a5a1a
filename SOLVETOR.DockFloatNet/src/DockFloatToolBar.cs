/*
 * Hosts a ToolBarEx inside a Panel on a dockable bar, then sizes and places the bar for the
 * current dock side. When the docked bar is too short for every button, it splits the buttons into
 * visible ones and overflow entries kept in m_PopupButtons, and widens m_CustButton to fill the
 * leftover space. GetToolBarDim measures the toolbar and caches the horizontal (m_iHX, m_iHY) and
 * vertical (m_iVX, m_iVY) extents, which RefreshPopupButtons, ToolRelayoutDragLabel and OnResize
 * read later, so a measurement must run before those. CKeyMouseFilter installs a thread hook and
 * an application message filter, and routes mouse messages to MenuPopup windows while a popup
 * chain is open. SysMenuHook and WndProcHook are static callbacks that forward each hook call to
 * the shared filter in DockFloatToolMenuBar.m_KeyMouseFilter.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace SOLVETOR.DockFloatNet
{
    public class DockFloatToolBar : DockFloatToolMenuBar
    {
        /// <summary>
        /// The hosted toolbar; it stays null until the ToolBar setter runs, and most members return
        /// early or leave sizes untouched while it is null.
        /// </summary>
        internal ToolBarEx m_pToolBar;
        /// <summary>
        /// Container the toolbar fills; the bar positions and sizes this panel by hand so the
        /// toolbar sits between the drag label and the custom button.
        /// </summary>
        internal Panel m_Panel;

        public DockFloatToolBar()
            : base()
        {
            m_Panel = new Panel();
            m_Panel.Parent = this;
            // DockStyle.None keeps the manual Left/Top/Width/Height set in OnResize and
            // ToolRelayoutDragLabel from being overridden by docking.
            m_Panel.Dock = DockStyle.None;
            // The helper gets a back-reference to this bar, so calls made through m_DFInternal,
            // such as GetPossibleDockSize in ToolInitDockSize, can reach this instance.
            m_DFInternal = new CDFToolInternal();
            ((CDFToolInternal)m_DFInternal).m_DF = this;
            // Fallback thickness used when not even one button fits, or when the measured vertical
            // thickness is 6 or less.
            m_iMinHW = 20;
        }

        public ToolBarEx ToolBar
        {
            get { return m_pToolBar; }
            set
            {
                // The setter does not check value for null; the bar is registered with the toolbar
                // before the toolbar is reparented into the panel.
                m_pToolBar = value;
                m_pToolBar.SetDFBar(this);
                m_pToolBar.Parent = m_Panel;
                m_pToolBar.Dock = DockStyle.Fill;
                m_pToolBar.Divider = false;
                m_pToolBar.Appearance = ToolBarAppearance.Flat;
                m_pToolBar.DropDownArrows = true;
                // Removing and re-adding the drag label moves it to the end of the Controls
                // collection, which changes its z-order relative to the panel and so the order in
                // which WinForms lays out the docked children.
                this.Controls.Remove(m_DragLabel);
                this.Controls.Add(m_DragLabel);
            }
        }

        /// <summary>
        /// Decides how many buttons fit in the docked space and stores every button that does not
        /// fit in m_PopupButtons. iBegin is the start along the dock row, iOffset the position
        /// across it, and pFreeSize is read as the offered size and written back as the size used.
        /// Returns false when not even one button fits; a floating bar returns true and nothing is
        /// changed.
        /// </summary>
        internal bool RefreshPopupButtons(int iOffset, int iBegin, ref Size pFreeSize,
            int iTotal, int iRemainsMax)
        {
            if (m_bFloating)
                return true;

            bool bOK = true;
            int iNewWidth;
            CArrayPtr pArList = m_pLayout.m_ButtonsInfoList;
            int iHandledButtons = pArList.GetCount();
            if (iHandledButtons <= 0)
                return true;
            ButtonsInfo info = null;
            int i = 0;
            if (DockTopBottom(m_btCurDockStyle))
            {
                // The horizontal thickness comes from the m_iHY cache filled by GetToolBarDim.
                m_iToolBarHW = m_iHY;

                //pour mettre la fleche ">> a droite de la fenetre
                if ((iBegin + pFreeSize.Width) <= (iTotal - iRemainsMax))
                {
                    // Stretches the free length so the bar reaches iTotal - iRemainsMax. Example:
                    // iBegin 100, width 300, iTotal 800, iRemainsMax 150; 400 <= 650, so the width
                    // becomes 650 - 100 = 550.
                    pFreeSize.Width = iTotal - iRemainsMax - iBegin;
                }

                iNewWidth = pFreeSize.Width;
                // Room left for buttons after the drag label, the two X borders and the two
                // paddings.
                iNewWidth -= DragLabel.m_iDragHW + 2 * DockFloatToolMenuBar.m_iXBorder + 2 * m_iPadHW;

                // While customizing, the custom button is always reserved, whether or not any
                // buttons overflow.
                if (m_bCustomize)
                    iNewWidth -= DockFloatToolMenuBar.m_iRealButtonHW;

                // Stops at the first button whose right edge (iposition + fwidth) passes the room;
                // i equals iHandledButtons when all buttons fit.
                for (i = 0; i < iHandledButtons; i++)
                {
                    info = (ButtonsInfo)pArList.m_ppPtr[i];
                    if (info.iposition + info.fwidth > iNewWidth)
                        break;
                }
                if (i < iHandledButtons)
                { // need popup buttons
                    // Without customization, the popup button needs room only once an overflow is
                    // known.
                    if (!m_bCustomize)
                        iNewWidth -= DockFloatToolMenuBar.m_iRealButtonHW;
                    info = null;
                    // Walks back from the overflowing button to the last one that still fits the
                    // reduced room. Example: right edges 60, 120, 180, 240 and room 200 stop the
                    // first scan at i=3; if the reserve cuts room to 170, this walk stops at i=2
                    // (right edge 180). It ends at -1 when none fit.
                    for (; i >= 0; i--)
                    {
                        info = (ButtonsInfo)pArList.m_ppPtr[i];
                        if (info.iposition + info.fwidth <= iNewWidth)
                            break;
                    }
                    if (i < 0)
                    { // no standard button shown, may be iNewWidth too small
                        // With no visible button, the custom button takes all the space except the
                        // drag label, paddings and borders, and false is returned to the caller.
                        m_iCustomButtonHW = pFreeSize.Width
                            - DragLabel.m_iDragHW
                            - 2 * m_iPadHW
                            - 2 * DockFloatToolMenuBar.m_iXBorder;
                        bOK = false;
                    }
                    else
                    {
                        // The custom button absorbs everything between the last visible button's
                        // right edge and the end of the bar, so the bar keeps its full free width.
                        m_iCustomButtonHW = pFreeSize.Width
                            - DragLabel.m_iDragHW
                            - ((int)(info.iposition + info.fwidth))
                            - 2 * m_iPadHW
                            - 2 * DockFloatToolMenuBar.m_iXBorder;
                    }
                    m_bHasPopup = true;
                }
                else
                {
                    // All buttons fit, so the bar shrinks to the last button's right edge plus the
                    // drag label, paddings, borders and, when customizing, the custom button.
                    m_iCustomButtonHW = 0;
                    if (m_bCustomize)
                        m_iCustomButtonHW = DockFloatToolMenuBar.m_iRealButtonHW;
                    m_bHasPopup = false;
                    info = (ButtonsInfo)pArList.m_ppPtr[iHandledButtons - 1];
                    pFreeSize.Width = (int)(info.iposition + info.fwidth
                        + DragLabel.m_iDragHW);
                    if (m_bCustomize)
                        pFreeSize.Width += DockFloatToolMenuBar.m_iRealButtonHW;

                    pFreeSize.Width += 2 * m_iPadHW + 2 * DockFloatToolMenuBar.m_iXBorder;
                }
                this.Left = iBegin;
                this.Top = iOffset;
                m_CustButton.Width = m_iCustomButtonHW;

                // i is negative only when the overflow path found no visible button; the bar then
                // collapses to m_iMinHW high.
                if (i < 0)
                {
                    pFreeSize.Height = m_iMinHW;
                    this.Width = pFreeSize.Width;
                    this.Height = pFreeSize.Height;
                }
                else
                {
                    pFreeSize.Height = m_iHY + 2 * m_iPadHW;
                    this.Width = pFreeSize.Width;
                    this.Height = pFreeSize.Height;
                    m_CustButton.Height = m_iHY + 2 * m_iPadHW;
                }
            }
            else
            {
                // Vertical docking applies the same stretch along the height, but only when the
                // bar ends strictly before the limit.
                if ((iBegin + pFreeSize.Height) < (iTotal - iRemainsMax))
                {
                    pFreeSize.Height = iTotal - iRemainsMax - iBegin;
                }
                // For vertical docking, iNewWidth holds the free length along the bar minus the
                // drag label and paddings; no borders are subtracted here.
                iNewWidth = pFreeSize.Height - DragLabel.m_iDragHW - 2 * m_iPadHW;
                int nToolbarItemCount = m_pToolBar.Buttons.Count;
                // A separate Layout measures prefixes of the buttons in the vertical arrangement,
                // so the bar's own m_pLayout is left unchanged by the trial measurements.
                Layout vlayout = new Layout();
                System.Windows.Forms.ToolBar vToolbar = new System.Windows.Forms.ToolBar();
                vToolbar.ImageList = m_pToolBar.ImageList;
                m_iToolBarHW = m_iVX;
                vlayout.m_fButtonHeight = m_pToolBar.ButtonSize.Height;
                Size vSize = new Size();
                if (m_bCustomize)
                    iNewWidth -= DockFloatToolMenuBar.m_iRealButtonHW;
                ToolBarButtonEx[] FirstNbrs = null;
                // Grows a prefix one button at a time, copying the real buttons' rectangles, and
                // stops at the first prefix whose vertical length (vSize.Width for
                // IDW_DOCKBAR_LEFT) passes the room. Each step rebuilds the whole prefix.
                for (i = 0; i < nToolbarItemCount; i++)
                {
                    FirstNbrs = new ToolBarButtonEx[i + 1];
                    for (int n = 0; n < i + 1; n++)
                    {
                        FirstNbrs[n] = new ToolBarButtonEx();
                        FirstNbrs[n].m_rc = m_pToolBar.Buttons[n].Rectangle;
                    }
                    vlayout.GetButtonsInfo(FirstNbrs, false);
                    vlayout.GetButtonsDim(ref vSize, IDW_DOCKBAR_LEFT);
                    if (vSize.Width > iNewWidth)
                        break;
                }
                ToolBarButtonEx[] vButtons = null;
                if (i < nToolbarItemCount)
                { // need popup buttons
                    if (!m_bCustomize)
                        iNewWidth -= DockFloatToolMenuBar.m_iRealButtonHW;
                    // FirstNbrs is the prefix that first overflowed.
                    nToolbarItemCount = FirstNbrs.Length;
                    // Tries shorter prefixes. The first prefix that fits sets the thickness, and
                    // i-- turns the prefix length into the index of its last button. Example: with
                    // 5 buttons, if the 3-button prefix fits, i becomes 2 and buttons 3 and 4 go
                    // to the popup list.
                    for (i = nToolbarItemCount - 1; i >= 0; i--)
                    {
                        vButtons = new ToolBarButtonEx[i];
                        for (int n = 0; n < i; n++)
                            vButtons[n] = FirstNbrs[n];
                        vlayout.GetButtonsInfo(vButtons, false);
                        vlayout.GetButtonsDim(ref vSize, IDW_DOCKBAR_LEFT);
                        if (vSize.Width <= iNewWidth)
                        {
                            m_iToolBarHW = vSize.Height + DockFloatToolMenuBar.m_iXBorder;
                            i--;
                            break;
                        }
                    }
                    // i ends at -1 either when only the empty prefix fits or when no prefix fits;
                    // the thickness is then zeroed and replaced by m_iMinHW below.
                    if (i < 0)
                    { // no standard button at all? may be iNewWidth too small
                        bOK = false;
                        m_iToolBarHW = 0;
                    }

                    // The custom button length is what remains after the drag label and the last
                    // prefix measured.
                    m_iCustomButtonHW = pFreeSize.Height - DragLabel.m_iDragHW - vSize.Width;
                    m_bHasPopup = true;
                }
                else
                {
                    m_iCustomButtonHW = 0;
                    if (m_bCustomize)
                        m_iCustomButtonHW = DockFloatToolMenuBar.m_iRealButtonHW;
                    m_bHasPopup = false;
                    // Resetting i to 0 has no effect on the popup list here, because m_bHasPopup
                    // is false.
                    i = 0;

                    // The full length is measured with the bar's own layout, which holds every
                    // button.
                    m_pLayout.GetButtonsDim(ref vSize, IDW_DOCKBAR_LEFT);
                    pFreeSize.Height = vSize.Width + DragLabel.m_iDragHW + 2 * DockFloatToolMenuBar.m_iYBorder + 2 * m_iPadHW;
                    if (m_bCustomize)
                        pFreeSize.Height += DockFloatToolMenuBar.m_iRealButtonHW;
                }

                // A thickness of 6 or less, including the 0 set when nothing fits, is replaced by
                // m_iMinHW.
                if (m_iToolBarHW <= 6)
                    m_iToolBarHW = m_iMinHW;

                for (int n = 0; n < vToolbar.Buttons.Count; n++)
                    for (int nt = 0; nt < m_pToolBar.Buttons.Count; nt++)
                        if (m_pToolBar.Buttons[nt] == vToolbar.Buttons[n])
                        {
                            m_pToolBar.Buttons.RemoveAt(nt);
                            m_pToolBar.Buttons.Insert(nt, vToolbar.Buttons[n]);
                        }
                vToolbar.Dispose();
                // In vertical docking the axes swap: iBegin runs along Top and iOffset across
                // Left.
                this.Top = iBegin;
                this.Left = iOffset;

                pFreeSize.Width = m_iToolBarHW + 2 * m_iPadHW;
                this.Width = pFreeSize.Width;
                this.Height = pFreeSize.Height;
                this.Invalidate();

                m_CustButton.Height = m_iCustomButtonHW;
            }
 
            // The popup list is rebuilt on every call. Entries from i+1 to the end overflow, so i
            // = -1 sends every button to the popup.
            m_PopupButtons.Reset();
            if ((i >= -1) && m_bHasPopup)
            {
                for (int ns = i + 1; ns < iHandledButtons; ns++)
                {
                    info = (ButtonsInfo)pArList.m_ppPtr[ns];
                    // Stores the button's current image index in the entry before it is queued.
                    info.iimageindex = ((ToolBarButton)info.m_Object).ImageIndex;
                    m_PopupButtons.AddTail(info);
                }
            }
            return bOK;
        }

        /// <summary>
        /// For each popup entry, removes its button from the toolbar and reinserts it at the same
        /// index. The toolbar stays hidden while the collection is edited.
        /// </summary>
        internal void BackToToolBar()
        {
            if (m_pToolBar == null)
                return;
            int nPopupCount = m_PopupButtons.GetCount();
            m_pToolBar.Visible = false;
            for (int ns = 0; ns < nPopupCount; ns++)
            {
                for (int n = 0; n < m_pToolBar.Buttons.Count; n++)
                {
                    ButtonsInfo pBI = (ButtonsInfo)m_PopupButtons.m_ppPtr[ns];
                    if (pBI.m_Object == m_pToolBar.Buttons[n])
                    {
                        m_pToolBar.Buttons.RemoveAt(n);
                        m_pToolBar.Buttons.Insert(n, (ToolBarButton)pBI.m_Object);
                    }
                }
            }
            m_pToolBar.Visible = true;

        }
        /// <summary>
        /// Runs once, guarded by m_bInit. The layout keeps the button height read the first time;
        /// later ButtonSize changes are not picked up here.
        /// </summary>
        internal void InitToolBarInfo()
        {
            if ((this.m_pToolBar != null) && !m_bInit)
            {
                m_bInit = true;
                m_pLayout.m_fButtonHeight = this.m_pToolBar.ButtonSize.Height;
            }
        }
        /// <summary>
        /// Refreshes m_pLayout's button information from the toolbar's current buttons.
        /// GetButtonsDim and ToolRefreshLayouts call it before they measure.
        /// </summary>
        internal void GetButtonsInfo()
        {
            if (m_pToolBar != null)
                m_pLayout.GetButtonsInfo(m_pToolBar.Buttons);
        }
        internal void ToolGetResize(ref Size pSize, ref int pMaxSize, bool bHor)
        {
            m_pLayout.GetResize(ref pSize, ref pMaxSize, bHor);
        }
        internal void GetButtonsDim(ref Size pSize, int iStyle)
        {
            GetButtonsInfo();
            m_pLayout.GetButtonsDim(ref pSize, iStyle);
        }
        /// <summary>
        /// Sizes the bar for the dock style held in m_pTmpContext.m_btDockStyle, so callers set
        /// that field first. The caption height and paddings are added along the bar's length: to
        /// the width for top or bottom, to the height otherwise.
        /// </summary>
        internal void ToolGetPossibleDockSize(
            ref Size pShowSize,
            int iSmallDim,
            ref Rectangle prcRef,
            bool bSmallOnly)
        {
            Size DynSize;
            DynSize = new Size();
            GetToolBarDim(ref DynSize, m_pTmpContext.m_btDockStyle);
            if ((m_pTmpContext.m_btDockStyle == IDW_DOCKBAR_TOP) ||
                (m_pTmpContext.m_btDockStyle == IDW_DOCKBAR_BOTTOM))
            {
                pShowSize.Width = DynSize.Width + Window32AndCst.MINI_CAPTION_HW + m_iPadHW * 2;
                if (m_bCustomize)
                    pShowSize.Width += DockFloatToolMenuBar.m_iRealButtonHW;
                pShowSize.Height = DynSize.Height + m_iPadHW * 2;
            }
            else
            {
                pShowSize.Width = DynSize.Width + m_iPadHW * 2;
                pShowSize.Height = DynSize.Height + Window32AndCst.MINI_CAPTION_HW + m_iPadHW * 2;
                if (m_bCustomize)
                    pShowSize.Height += DockFloatToolMenuBar.m_iRealButtonHW;
            }
            return;
        }

        /// <summary>
        /// Measures the toolbar and fills the caches. For top or bottom, width gains two X borders
        /// (m_iHX) and height one Y border (m_iHY). Otherwise the length gains two Y borders
        /// (m_iVY), the thickness is the height plus one X border (m_iVX), and the output is
        /// swapped. Example with X=2 and Y=3: a 150x22 measure gives m_iVY 156, m_iVX 24 and pSize
        /// 24x156. pSize is untouched when there is no toolbar.
        /// </summary>
        internal void GetToolBarDim(ref Size pSize, int iStyle)
        {
            InitToolBarInfo();
            bool bTopBottom;
            if ((iStyle == IDW_DOCKBAR_TOP) || (iStyle == IDW_DOCKBAR_BOTTOM))
                bTopBottom = true;
            else bTopBottom = false;
            if (m_pToolBar != null)
            {
                GetButtonsDim(ref pSize, iStyle);
                if (bTopBottom)
                { // Horizontal IDW_DOCKBAR_TOP or IDW_DOCKBAR_BOTTOM
                    pSize.Width += 2 * DockFloatToolMenuBar.m_iXBorder;
                    m_iHX = pSize.Width;
                    pSize.Height += DockFloatToolMenuBar.m_iYBorder;
                    m_iHY = pSize.Height;
                }
                else
                {// Vertical
                    pSize.Width += 2 * DockFloatToolMenuBar.m_iYBorder;
                    m_iVX = pSize.Height + DockFloatToolMenuBar.m_iXBorder;
                    m_iVY = pSize.Width;
                    pSize.Width = m_iVX;
                    pSize.Height = m_iVY;
                }
            }
        }

        /// <summary>
        /// Arranges the drag label, custom button and panel for the current state: label and custom
        /// button at the ends of the docked bar, or the label on top and the panel below it when
        /// floating.
        /// </summary>
        internal void ToolRelayoutDragLabel(byte btOldDockStyle)
        {
            if (m_pToolBar == null)
                return;
            Rectangle MR = new Rectangle(0, 0, 0, 0);
            if (!m_bFloating)
            {
                this.DockPadding.Left = 1;
                this.DockPadding.Top = 1;
                this.DockPadding.Right = 1;
                this.DockPadding.Bottom = 1;
                Size HSize = new Size();
                // Both sizes are computed for their side effect of refreshing the horizontal and
                // vertical caches. m_pTmpContext.m_btDockStyle is left set to IDW_DOCKBAR_LEFT
                // afterwards.
                m_pTmpContext.m_btDockStyle = IDW_DOCKBAR_TOP;
                ToolGetPossibleDockSize(ref HSize, 0, ref MR, false);
                m_pTmpContext.m_btDockStyle = IDW_DOCKBAR_LEFT;
                Size VSize = new Size();
                ToolGetPossibleDockSize(ref VSize, 0, ref MR, false);

                if ((m_btCurDockStyle == IDW_DOCKBAR_LEFT) || (m_btCurDockStyle == IDW_DOCKBAR_RIGHT))
                {
                    this.Controls.Remove(m_DragLabel);
                    m_DragLabel.Dock = DockStyle.Top;//DOCK_TOP
                    m_DragLabel.Height = Window32AndCst.MINI_CAPTION_HW;
                    this.Controls.Add(m_DragLabel);
                    this.Controls.Remove(m_CustButton);
                    m_CustButton.Dock = DockStyle.Bottom;
                    m_CustButton.Size = new Size(
                        this.Size.Width,
                        m_iCustomButtonHW);
                    // Setting Parent adds the custom button back into Controls after the Remove
                    // above.
                    m_CustButton.Parent = this;
                }
                else
                {
                    this.Controls.Remove(m_DragLabel);
                    m_DragLabel.Dock = DockStyle.Left;//DOCK_LEFT
                    m_DragLabel.Width = Window32AndCst.MINI_CAPTION_HW;
                    this.Controls.Add(m_DragLabel);
                    this.Controls.Remove(m_CustButton);
                    m_CustButton.Dock = DockStyle.Right;
                    m_CustButton.Size = new Size(
                        m_iCustomButtonHW,
                        this.Size.Height);
                    m_CustButton.Parent = this;
                    if (!m_bHasPopup)
                    {
                        // Centers the panel across the bar. Example: Height 30 and m_iHY 24 give
                        // Top 3.
                        m_Panel.Top = (Height - m_iHY) / 2;
                        m_Panel.Height = m_iHY;
                    }
                    else
                    {
                        m_Panel.Top = (this.Height - m_iToolBarHW) / 2;
                        m_Panel.Height = m_iToolBarHW;
                    }

                    m_Panel.Width = this.Width - DragLabel.m_iDragHW
                        - m_iCustomButtonHW
                        - 2 * DockFloatToolMenuBar.m_iXBorder
                        - 2 * m_iPadHW;
                }
            }
            else
            {
                this.Controls.Remove(m_CustButton);
                this.Controls.Remove(m_DragLabel);
                if (m_pToolBar != null)
                {
                    this.DockPadding.Left = 0;
                    this.DockPadding.Top = 0;
                    this.DockPadding.Right = 0;
                    this.DockPadding.Bottom = 0;
                }
                m_DragLabel.Dock = DockStyle.Top;
                this.Controls.Add(m_DragLabel);
                Rectangle rc = this.ClientRectangle;
                // The floating panel starts below the drag label's height.
                rc.Y += DragLabel.m_iDragHW;
                m_Panel.Bounds = rc;
            }
        }
        /// <summary>
        /// Repositioning of the inner controls is delegated to the hosted toolbar.
        /// </summary>
        internal override void RepositionInnerControls()
        {
            if (m_pToolBar != null)
            {
                m_pToolBar.RepositionControls();
            }
        }
        internal void ToolRefreshLayouts()
        {
            GetButtonsInfo();

            // Rebuilds the candidate layouts from fresh button information; the flat-appearance
            // flag is passed to the layout code.
            m_pLayout.GetPossibleLayouts(
                m_pToolBar.Appearance == ToolBarAppearance.Flat);
        }
        internal void ToolInitDockSize()
        {
            // The reference rectangle is placed far off screen at -6000,-6000 with zero size.
            Rectangle rcRef = new Rectangle(-6000, -6000, 0, 0);
            Size sz = m_sizeNewDock;
            m_DFInternal.GetPossibleDockSize(
                ref sz,
                0,
                ref rcRef,
                false);
            m_sizeNewDock = sz;
            sz = m_sizePreFloating;
            // A negative width marks a pre-floating size that has not been set yet. The floating
            // position is then seeded from m_shArInitialFloat, and a size is derived once.
            if (sz.Width < 0)
            {
                m_ptPreFloating = new Point(m_shArInitialFloat[0],
                    m_shArInitialFloat[1]);
                // Measuring both orientations fills both the vertical and the horizontal caches.
                GetToolBarDim(ref sz, IDW_DOCKBAR_LEFT);
                GetToolBarDim(ref sz, IDW_DOCKBAR_TOP);
                // One Y border is removed, and fixed margins of 4 and 24 are added to the floating
                // size.
                sz.Height -= DockFloatToolMenuBar.m_iYBorder;
                sz.Width += 4;
                sz.Height += 24;
                m_sizePreFloating = sz;
            }
        }

        /// <summary>
        /// Keeps the panel placed as the bar resizes: centered across a docked bar after the drag
        /// label, or below the drag label inside the floating parent frame.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            int verticalYPos=1;
            if (m_pToolBar != null && m_DragLabel != null && !m_bFloating)
            {
                if ((m_btCurDockStyle == IDW_DOCKBAR_TOP) ||
                    (m_btCurDockStyle == IDW_DOCKBAR_BOTTOM))
                {
                    m_Panel.Left = DragLabel.m_iDragHW + m_iPadHW;
                    if (m_iCurSecIndex >= 0)
                    {
                        DOCKSECTION pDock =
                            (DOCKSECTION)m_pDockSite.m_ppDockStacks[m_btCurDockStyle].m_DockSection.m_ppPtr[m_iCurSecIndex];

                        int iAreaHeight = pDock.m_rc.Height;
                    }
                    if (!m_bHasPopup)
                    {
                        m_Panel.Top = (Height - m_iHY) / 2;
                        m_Panel.Height = m_iHY;
                    }
                    else
                    {
                        m_Panel.Top = (this.Height - m_iToolBarHW) / 2;
                        m_Panel.Height = m_iToolBarHW;
                    }

                    m_Panel.Width = this.Width - DragLabel.m_iDragHW
                        - m_iCustomButtonHW
                        - 2 * DockFloatToolMenuBar.m_iXBorder
                        - 2 * m_iPadHW;
                }
                else
                {
                    m_Panel.Top = DragLabel.m_iDragHW + m_iPadHW;
                    if (!m_bHasPopup)
                        m_iToolBarHW = m_iVX;
                    // A zero thickness comes from the overflow pass finding no visible button; the
                    // panel then spans the width, less 2, starting at x=1.
                    if (m_iToolBarHW == 0)
                    {
                        m_Panel.Left = verticalYPos;
                        m_Panel.Width = this.Width - 2;
                    }
                    else
                    {
                        m_Panel.Left = (Width - m_iToolBarHW) / 2;
                        m_Panel.Width = m_iToolBarHW;
                    }
                    m_Panel.Height = Height - DragLabel.m_iDragHW
                        - m_iCustomButtonHW
                        - 2 * m_iPadHW;
                }
                m_CustButton.Invalidate();
            }
            else if (m_bFloating && m_DragLabel != null && m_pToolBar != null)
            {
                m_Panel.Left = 0;

                m_Panel.Top = DragLabel.m_iDragHW;
                if (this.Parent != null)
                {
                    // A floating bar sizes the panel from its parent frame, less the drag label
                    // and the frame borders on both sides.
                    m_Panel.Height = Parent.Height - m_DragLabel.Height
                        - 2 * CBaseFrame.m_sizeFrameBorder.Height;
                    m_Panel.Width = Parent.Width - 2 * CBaseFrame.m_sizeFrameBorder.Width;
                }
            }
            base.OnResize(e);
            this.Invalidate();
        }
    }

    /// <summary>
    /// Application-wide message filter that feeds mouse input to the custom MenuPopup windows while
    /// a popup chain is open, and owns the thread hooks.
    /// </summary>
    internal class CKeyMouseFilter : IMessageFilter
    {
        //*****************Event Hook Call Back Member for Toobar Customization
        internal MenuItemEx m_TrackMenuItem = null;
        internal bool m_bHooked = false;
        /// <summary>
        /// Root of the open popup chain; while it is null, PreFilterMessage passes every message
        /// through.
        /// </summary>
        internal DockFloatMenuBar m_DockFloatMenuBar = null;
        internal MenuPopup m_FirstPopup = null;
        // for Sys Menu Hook
        internal int m_iSysMenuHook;
        internal int m_iWndProcHook;
        /// <summary>
        /// The delegates are kept in fields so the garbage collector does not collect them while
        /// native code still holds the callback pointers.
        /// </summary>
        private SysMenuHookDelegate m_SysMenuDelgate;
        private WndProcHookDelegate m_WndProcDelgate;
        /// <summary>
        /// Low word of the wParam of the last WM_MENUSELECT seen inside a menu loop.
        /// </summary>
        private int m_iSysID;
        private int m_iIndex = 0;

        public CKeyMouseFilter()
        {
            Init();
        }
        /// <summary>
        /// m_bHooked makes repeated calls install the hook and register the filter only once. The
        /// hook is tied to the calling thread.
        /// </summary>
        internal void Init()
        {
            if (!m_bHooked)
            {
                InstallWndProcHook();
                Application.AddMessageFilter(this);
                m_bHooked = true;
            }
        }
        /// <summary>
        /// Closes the whole chain through the root's menu item and clears the root, so later
        /// messages pass straight through.
        /// </summary>
        internal void DestroyPopup()
        {
            if (m_FirstPopup != null)
                m_FirstPopup.m_MenuItemEx.DestroyPopup();
            m_FirstPopup = null;
        }
        #region "Sys menu hooking"
        private void InstallWndProcHook()
        {
            // The delegate points at the static trampoline, which forwards to
            // DockFloatToolMenuBar.m_KeyMouseFilter rather than necessarily to this instance.
            m_WndProcDelgate = new WndProcHookDelegate(WndProcHook.OnWndProcHook);
            m_iWndProcHook = Window32AndCst.SetWindowsHookEx(
                Window32AndCst.WH_CALLWNDPROC,
                m_WndProcDelgate,
                0,
                Window32AndCst.GetCurrentThreadId());
        }
        internal int OnWndProcHook(int iCode, IntPtr wp, ref CWPSTRUCT lp)
        {
            if (lp.message == Window32AndCst.WM_SYSCOMMAND) {
                int SysCommand = lp.wParam.ToInt32();
                Control c = Control.FromHandle(lp.hwnd);
                if ((c != null) && (c is Form)) {
                    if (((Form)c).IsMdiChild){
                        if (SysCommand == Window32AndCst.SC_MAXIMIZE) {
                            SysCommand = 0;
                        } else if (SysCommand == Window32AndCst.SC_MINIMIZE) {
                            SysCommand = 0;
                        } else if (SysCommand == Window32AndCst.SC_CLOSE) {
                            SysCommand = 0;
                        } else if (SysCommand == Window32AndCst.SC_RESTORE) {
                            SysCommand = 0; }
                    }
                }
            }
            // Every message, WM_SYSCOMMAND or not, is passed on to the next hook.
            return Window32AndCst.CallNextHookEx(m_iWndProcHook, iCode, wp, ref lp);
        }

        private void InstallMenuHook()
        {
            // One hook serves every later click; it is not installed again.
            if (m_iSysMenuHook != 0)
                return;
            m_SysMenuDelgate = new SysMenuHookDelegate(SysMenuHook.OnSysMenuHook);
            m_iSysMenuHook = Window32AndCst.SetWindowsHookEx(
                Window32AndCst.WH_MSGFILTER,
                m_SysMenuDelgate,
                0,
                Window32AndCst.GetCurrentThreadId());
        }
        internal int OnSysMenuHook(int iCode, IntPtr wp, ref MSG lp)
        {
            // MSGF_MENU marks messages taken from a menu's modal loop; every other hook code is
            // passed on untouched.
            if (iCode == Window32AndCst.MSGF_MENU)
            {
                if (lp.message == Window32AndCst.WM_LBUTTONDOWN)
                {
                    if (m_iSysID != 0)
                    {
                        Window32AndCst.CallNextHookEx(m_iSysMenuHook,
                            iCode,
                            wp,
                            ref lp);
                        Form form = (Form)Control.FromHandle(lp.hwnd);
                    }
                }
                else if (lp.message == Window32AndCst.WM_MENUSELECT)
                    m_iSysID = lp.wParam.ToInt32() & 0xFFFF;
                m_iIndex++;
                return Window32AndCst.CallNextHookEx(m_iSysMenuHook,
                    iCode,
                    wp,
                    ref lp);
            }
            else
                return Window32AndCst.CallNextHookEx(m_iSysMenuHook,
                    iCode,
                    wp,
                    ref lp);
        }
        #endregion

        /// <summary>
        /// Returning true swallows the message, and false lets normal dispatch continue.
        /// </summary>
        public bool PreFilterMessage(ref Message m)
        {
            if (m_FirstPopup == null)
                return false;
            bool bIsManagedMenu = false;
            bool bIsNativeComboDropDown = false;
            // Classifies the target window as a managed MenuPopup, or, for windows with no managed
            // control, as a native combobox drop-down list found by its Win32 class name.
            Control c = Control.FromHandle(m.HWnd);
            if (c != null)
            {
                if (c is MenuPopup)
                    bIsManagedMenu = true;
            }
            else
            {
                //Native Combobox context
                int nWnd = m.HWnd.ToInt32();
                int nMax = 200;
                // The buffer capacity and the length passed to GetClassName are both 200.
                System.Text.StringBuilder className = new System.Text.StringBuilder(200, 200);
                Window32AndCst.GetClassName(nWnd, className, nMax);
                if (className.ToString() == "ComboLBox")  //Native Combobox dropdown
                    bIsNativeComboDropDown = true;

            }
            if (m.Msg == Window32AndCst.WM_NCLBUTTONDOWN)
            {
                // A non-client left click with one of these hit-test codes installs the menu hook,
                // once, and passes the message through.
                if ((int)m.WParam == 3 ||
                    (int)m.WParam == 5)
                {
                    InstallMenuHook();
                    return false;
                }
            }
            if (m.Msg == Window32AndCst.WM_LBUTTONDOWN ||
                m.Msg == Window32AndCst.WM_NCLBUTTONDOWN)
            {
                // Clicks in a native combobox drop-down are always left alone.
                if (bIsNativeComboDropDown)
                    return false;
                Point pt = new Point();
                int iLParam = m.LParam.ToInt32();
                // Client coordinates are packed into lParam. Example: 0x00320064 gives X 100 and Y
                // 50.
                pt.X = iLParam & 0XFFFF;
                pt.Y = iLParam >> 16;
                // A click on a MenuPopup is handled by that popup and swallowed, and the popup is
                // not asked to activate.
                if (bIsManagedMenu)
                {
                    ((MenuPopup)c).m_bNeedActive = false;
                    ((MenuPopup)c).HandleMouseDown(pt.X, pt.Y);
                    return true;
                }
                else
                {
                    if (m_FirstPopup != null)
                    {
                        c = Control.FromHandle(m.HWnd);
                        if (c != null)
                        {
                            // A WM_NCLBUTTONDOWN already carries screen coordinates, so only
                            // WM_LBUTTONDOWN is converted for managed controls.
                            if (m.Msg == Window32AndCst.WM_LBUTTONDOWN)
                                pt = c.PointToScreen(pt);
                        }
                        else
                        {
                            POINT MousePos = new POINT();
                            MousePos.ix=pt.X;
                            MousePos.iy=pt.Y;
                            Window32AndCst.ClientToScreen(m.HWnd.ToInt32(), ref MousePos);
                            pt.X = MousePos.ix;
                            pt.Y = MousePos.iy;
                        }
                        // Hit-tests the click against the deepest open popup. A click outside it
                        // closes the whole chain, and the message is passed on in both cases.
                        MenuPopup TP = m_FirstPopup.m_MenuItemEx.FindLastPopup();
                        MenuItemEx item = TP.m_MenuItemEx.HitTest(pt.X, pt.Y);
                        if (item == null)
                        {
                            if (m_FirstPopup != null)
                                m_FirstPopup.m_MenuItemEx.DestroyPopup();
                            m_FirstPopup = null;
                            return false;
                        }
                        return false;		// I am a mouse handler
                    }
                }
            }
            else if (m.Msg == Window32AndCst.WM_MOUSEMOVE)
            {
                if (bIsNativeComboDropDown)
                    return false;
                Point pt = new Point();
                int nLParam = m.LParam.ToInt32();
                pt.X = nLParam & 0XFFFF;
                pt.Y = nLParam >> 16;
                if (bIsManagedMenu)
                {
                    ((MenuPopup)(c)).HandleMouseMove(nLParam & 0XFFFF, nLParam >> 16);
                    ((MenuPopup)(c)).m_bNeedActive = false;
                    return true;
                }
                else
                {
                    pt.X = nLParam & 0XFFFF;
                    pt.Y = nLParam >> 16;
                    if (c != null)
                    {
                        pt = c.PointToScreen(pt);
                        // Only while a menu item is being tracked, moves over the deepest popup's
                        // items are forwarded to that item's popup in its own client coordinates.
                        // The popup is marked as needing activation, and the move is still passed
                        // on.
                        if (m_TrackMenuItem != null)
                        {
                            MenuPopup TP = m_FirstPopup.m_MenuItemEx.FindLastPopup();
                            MenuItemEx item = TP.m_MenuItemEx.HitTest(pt.X, pt.Y);
                            if (item != null)
                            {
                                pt = item.m_Popup.PointToClient(pt);
                                item.m_Popup.HandleMouseMove(pt.X, pt.Y);
                                item.m_Popup.m_bNeedActive = true;
                                return false; // don't swallow it
                            }
                        }
                    }
                    return false;		// don't swallow it
                }
            }
            else if (m_TrackMenuItem != null)
            {
                return m_TrackMenuItem.TrackMessage(ref m);
            }
            return false;
        }
    }
    /// <summary>
    /// Static callback used as the message-filter hook target; it needs
    /// DockFloatToolMenuBar.m_KeyMouseFilter to be set before the hook fires.
    /// </summary>
    internal class SysMenuHook
    {
        public static int OnSysMenuHook(int iCode, IntPtr wp, ref MSG lp)
        {
            return DockFloatToolMenuBar.m_KeyMouseFilter.OnSysMenuHook(iCode, wp, ref lp);
        }
    }
    /// <summary>
    /// Static callback used as the window-procedure hook target, forwarding to the same shared
    /// filter instance.
    /// </summary>
    internal class WndProcHook
    {
        public static int OnWndProcHook(int iCode, IntPtr wp, ref CWPSTRUCT lp)
        {
            return DockFloatToolMenuBar.m_KeyMouseFilter.OnWndProcHook(iCode, wp, ref lp);
        }
    }
}
