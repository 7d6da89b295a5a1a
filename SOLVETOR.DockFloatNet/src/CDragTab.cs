/*
 * A tab strip is docked at the bottom of a bar. It shows one tab per DockFloatControl sharing a
 * dock block, swaps which bar is visible when a tab is chosen, and starts drags from the tab area.
 * m_Tabs holds CTabPosText entries whose m_iBegin/m_iEnd pixel ranges are set in Relayout; hit
 * testing, swapping, tooltips and painting all read those ranges, so Relayout must follow any
 * change to the list or the width. Switching or removing a tab hides the outgoing bar, reparents
 * the strip under the incoming bar, and gives that bar the outgoing bar's rectangle. Once a press
 * sets m_bPressed and capture, mouse moves drive the bar's MyMove, and mouse up ends or cancels
 * the drag.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace SOLVETOR.DockFloatNet
{
    class CDragTab : Control
    {
        /// <summary>
        /// Every read casts the entries to CTabPosText, and list order is the index that m_iActive
        /// and the tooltip ids refer to.
        /// </summary>
        public CArrayPtr m_Tabs = new CArrayPtr();//CTabPos.
        /// <summary>
        /// Index into m_Tabs of the tab whose bar is shown; DrawTabs paints that tab raised, and
        /// RemoveFromTab keeps the index in range after a removal.
        /// </summary>
        public int		m_iActive;
        public byte m_btDockStyle = 0;
        /// <summary>
        /// ChangeActivate and RemoveFromTab dereference this block and rewrite its pfloatdockbar to
        /// the newly shown bar, so it must be set before either runs.
        /// </summary>
        public CDockBlock	m_pDockBlock;
        /// <summary>
        /// Bar that receives forwarded drags, double clicks and mouse downs; switching tabs points
        /// it at the active tab's bar.
        /// </summary>
        public DockFloatControl m_pBar;
        public int m_iTabStyle;

        //two status
        private bool m_bPressed;
        /// <summary>
        /// Holds one tooltip region per tab, keyed by the tab's index, and rebuilt by Relayout.
        /// </summary>
        private ToolTipExt m_pToolTip = new ToolTipExt();

        public CDragTab()
        {
            // Docking to the bottom lets the parent fix the width, so only the TABHEIGHT height
            // really applies.
            this.Size = new Size(32000, Window32AndCst.TABHEIGHT); this.Dock = DockStyle.Bottom;
            m_iTabStyle = DockFloatControl.PROPERTYPAGETAB;
            m_Tabs = new CArrayPtr();
        }

        public void AddTools()
        {

        }

        void DelTools()
        {

        }

        void OnCreated()
        {
        }

        /// <summary>
        /// Returns the bars in tab order and sets iNo to their count; when there are no tabs it
        /// returns null and leaves iNo untouched.
        /// </summary>
        public DockFloatControl[] GetBars(ref int iNo)
        {
            int i, iCount = m_Tabs.GetCount();
            if (iCount == 0)
            {
                return null;
            }
            DockFloatControl[] pBars = new DockFloatControl[iCount];
            CTabPosText pTab;
            for (i = 0; i < iCount; i++)
            {
                pTab = (CTabPosText)m_Tabs.m_ppPtr[i];
                pBars[i] = pTab.m_pBar;
            }
            iNo = iCount;
            return pBars;
        }

        /// <summary>
        /// Returns false when the list is empty before or after the removal, and true otherwise,
        /// including when one tab remains. If pBar is not in the list, nothing is removed but the
        /// tab at m_iActive is still re-shown.
        /// </summary>
        public bool RemoveFromTab(DockFloatControl pBar)
        {
            int iCount = m_Tabs.GetCount();
            if (iCount == 0)
            {
                return false;
            }

            DelTools();

            //Recompute the post.
            CTabPosText pTmp;
            CTabPosText pGoing = null;
            Rectangle rcRefactor = new Rectangle(0, 0, 0, 0);
            int i;
            // The outgoing bar's screen rectangle is captured only when another bar can take its
            // place, so the successor covers the same area.
            if (iCount >= 2)
            {
                if (this.m_iActive < iCount)
                {
                    pGoing = (CTabPosText)m_Tabs.m_ppPtr[m_iActive];
                    // The rectangle is in screen coordinates and is converted into the dock
                    // frame's client coordinates once the successor is known.
                    CBaseFrame.GetWindowRect(pGoing.m_pBar, ref rcRefactor);
                }
            }


            for (i = 0; i < iCount; i++)
            {
                pTmp = (CTabPosText)m_Tabs.m_ppPtr[i];
                if (pTmp.m_pBar == pBar)
                {
                    this.m_Tabs.RemoveAt(i);

                    // Removing a tab after the active one leaves m_iActive valid. Otherwise the
                    // active index moves back one, e.g. active 2 and remove 0 or 2 gives 1;
                    // active 0 and remove 0 gives -1, clamped to 0.
                    if (this.m_iActive < i)
                    {
                        break;
                    }
                    this.m_iActive = this.m_iActive - 1;

                    if (this.m_iActive >= 0)
                    {
                        break;
                    }
                    this.m_iActive = 0;

                    break;
                }
            }

            iCount = m_Tabs.GetCount();
            if (iCount >= 1)
            {
                // m_iActive was already adjusted by the loop above, so it indexes within the
                // reduced list.
                pGoing = (CTabPosText)m_Tabs.m_ppPtr[m_iActive];
                m_pDockBlock.pfloatdockbar = pGoing.m_pBar;
                m_pDockBlock.pfloatdockbar.m_pCurDockFrame = pGoing.m_pBar.m_pCurDockFrame;
                this.m_pBar = pGoing.m_pBar;
                if (iCount >= 2)
                {
                    // The strip is reparented only when tabs remain to show; with one bar left it
                    // is about to be hidden.
                    this.Parent = pGoing.m_pBar;
                }
                rcRefactor = m_pDockBlock.pfloatdockbar.m_pCurDockFrame.m_UserControl.RectangleToClient(
                    rcRefactor);
                pGoing.m_pBar.Bounds = rcRefactor;
                pGoing.m_pBar.HideOrShow(true);
                // The removed bar's m_bFireEvent flag decides whether the successor's show event
                // fires.
                if (pBar.m_bFireEvent)
                {
                    //Fire Event.
                    pGoing.m_pBar.FireHideOrShow(true);
                }
                pGoing.m_pBar.BringToFront();
                pGoing.m_pBar.OnSize();
            }

            // A single bar needs no tabs, so the list is cleared and the strip hidden; the method
            // still returns true for one bar and false only for none.
            if (iCount <= 1)
            {
                this.m_Tabs.Reset();
                Visible = false;
                if (iCount == 0)
                {
                    return false;
                }
            }

            AddTools();

            Relayout();
            this.Invalidate();

            return true;
        }

        /// <summary>
        /// Ignores a bar that is already present, appends a new entry titled with the bar's current
        /// Text, and recomputes positions; m_iActive and visibility are not touched.
        /// </summary>
        public void Add(DockFloatControl pBar)
        {
            int iCount, i;
            for (iCount = this.m_Tabs.GetCount(), i = 0; i < iCount; i++)
            {
                if (((CTabPosText)this.m_Tabs.m_ppPtr[i]).m_pBar == pBar)
                {
                    return;
                }
            }

            DelTools();

            CTabPosText pNew = new CTabPosText(0, 0, pBar.Text);
            pNew.m_pBar = pBar;
            this.m_Tabs.AddTail(pNew);

            AddTools();

            Relayout();
        }

        /// <summary>
        /// Same as the other Add but inserts at iIndex through AddAt; m_iActive is left unchanged
        /// by the insert.
        /// </summary>
        public void Add(DockFloatControl pBar, int iIndex)
        {
            int iCount, i;
            for (iCount = this.m_Tabs.GetCount(), i = 0; i < iCount; i++)
            {
                if (((CTabPosText)this.m_Tabs.m_ppPtr[i]).m_pBar == pBar)
                {
                    return;
                }
            }

            DelTools();

            CTabPosText pNew = new CTabPosText(0, 0, pBar.Text);
            pNew.m_pBar = pBar;
            this.m_Tabs.AddAt(pNew, iIndex);

            AddTools();

            Relayout();
        }

        /// <summary>
        /// m_sText is what DrawTab paints and m_sOrgText is what the tooltip shows, so both take
        /// the new caption; a bar not in the list is ignored.
        /// </summary>
        internal void OnCaptionChanged(DockFloatControl pBar, string szNewText)
        {
            int iCount, i;
            for (iCount = this.m_Tabs.GetCount(), i = 0; i < iCount; i++)
            {
                CTabPosText pText = (CTabPosText)this.m_Tabs.m_ppPtr[i];
                if (pText.m_pBar == pBar)
                {
                    pText.m_sText = String.Copy(szNewText);
                    pText.m_sOrgText = String.Copy(szNewText);
                    DelTools();
                    AddTools();
                    Relayout();
                    return;
                }
            }
        }

        //No refresh here.
        public void Relayout()
        {
            // Fills in each entry's m_iBegin/m_iEnd, which the loop below reads.
            CBaseFrame.RelayoutTabs(this.m_Tabs, this, CBaseFrame.m_MiniFont, 
                DockFloatControl.IDW_DOCKBAR_TOP, 0);
            int i, iCount = this.m_Tabs.GetCount();
            Rectangle rcCur = ClientRectangle;
            // Each tooltip spans its tab's x range over the strip's full height; for example,
            // begin 10 and end 70 give X 10 and Width 60.
            for (i = 0; i < iCount; i++)
            {
                rcCur.X = ((CTabPosText)this.m_Tabs.m_ppPtr[i]).m_iBegin;
                rcCur.Width = ((CTabPosText)this.m_Tabs.m_ppPtr[i]).m_iEnd - rcCur.X;
                m_pToolTip.SetToolTip(this, i, rcCur, ((CTabPosText)this.m_Tabs.m_ppPtr[i]).m_sOrgText);
            }
            Invalidate();
        }

        /// <summary>
        /// Has no effect if the bar is absent, or if it is already active, because ChangeActivate
        /// ignores the current index.
        /// </summary>
        public void SelectBarActivate(DockFloatControl pBar)
        {
            int i, iCount;
            for (iCount = this.m_Tabs.GetCount(), i = 0; i < iCount; i++)
            {
                CTabPosText pText = (CTabPosText)this.m_Tabs.m_ppPtr[i];
                if (pText.m_pBar == pBar)
                {
                    ChangeActivate(i);
                    break;
                }
            }
        }

        public bool InTabs(DockFloatControl pBar)
        {
            bool bInTabs = false;
            int i, iCount;
            for (iCount = this.m_Tabs.GetCount(), i = 0; i < iCount; i++)
            {
                CTabPosText pText = (CTabPosText)this.m_Tabs.m_ppPtr[i];
                if (pText.m_pBar == pBar)
                {
                    bInTabs = true;
                    break;
                }
            }
            return bInTabs;
        }

        /// <summary>
        /// Ignores -1, the miss value from ClickTabs, and the index already active. Otherwise, the
        /// outgoing bar's screen rectangle is read before pfloatdockbar is overwritten, so the
        /// incoming bar lands exactly where the old one was.
        /// </summary>
        public void ChangeActivate(int iIndex)
        {
            int i = iIndex;

            if (i != this.m_iActive && i != -1)
            {
                this.m_iActive = i;

                CTabPosText pText = (CTabPosText)this.m_Tabs.m_ppPtr[i];
                m_pBar = pText.m_pBar;
                Rectangle rcWin = new Rectangle(0, 0, 0, 0);
                // pfloatdockbar still refers to the outgoing bar at this point.
                CBaseFrame.GetWindowRect(m_pDockBlock.pfloatdockbar, ref rcWin);

                m_pDockBlock.pfloatdockbar.HideOrShow(false);
                m_pDockBlock.pfloatdockbar.FireHideOrShow(false);

                //SetActive.
                pText.m_pBar.SetActive();
                pText.m_pBar.m_pDockSite.InactivateDocked(pText.m_pBar, false);

                // The strip moves under the incoming bar so it stays visible while that bar is in
                // front.
                this.Parent = pText.m_pBar;
                m_pDockBlock.pfloatdockbar = pText.m_pBar;
                m_pDockBlock.pfloatdockbar.m_pCurDockFrame = pText.m_pBar.m_pCurDockFrame;
                pText.m_pBar.m_pCurBlock = m_pDockBlock;
                rcWin = m_pDockBlock.pfloatdockbar.m_pCurDockFrame.m_UserControl.RectangleToClient(
                    rcWin);
                pText.m_pBar.Bounds = rcWin;
                pText.m_pBar.HideOrShow(true);
                pText.m_pBar.BringToFront();
                pText.m_pBar.FireHideOrShow(true);

                Invalidate();
                // The frame caption follows the active bar only when the frame hosts a single
                // dock, which is the only case cast to CMiFrameWnd.
                if (pText.m_pBar.m_pCurDockFrame != null && !pText.m_pBar.m_pCurDockFrame.m_bDockMany)
                {
                    ((CMiFrameWnd)pText.m_pBar.m_pCurDockFrame).SetCaption(pText.m_pBar);
                }
                pText.m_pBar.OnSize();
                pText.m_pBar.Focus();
            }
            return;
        }

        /// <summary>
        /// Location is in the parent's client coordinates, so converting it through the parent
        /// gives the strip's screen origin, and adding e gives the cursor. For example, a strip at
        /// (0,100) in a parent whose client origin is at screen (200,300), with e at (15,5), yields
        /// (215,405).
        /// </summary>
        protected override void OnMouseMove(MouseEventArgs e)
        {
            if (m_bPressed)
            {
                Point ptScreen = this.Location;
                ptScreen = this.Parent.PointToScreen(ptScreen);
                ptScreen.X += e.X;
                ptScreen.Y += e.Y;
                m_pBar.MyMove(ptScreen);
            }

            base.OnMouseMove(e);
        }
        
        /// <summary>
        /// The pressed state and capture are cleared before the drag ends, so no further move is
        /// forwarded. A left-button release ends the drag at the screen point, and any other button
        /// cancels it.
        /// </summary>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            if (m_bPressed)
            {
                Point ptScreen = this.Location;
                ptScreen = this.Parent.PointToScreen(ptScreen);
                ptScreen.X += e.X;
                ptScreen.Y += e.Y;
                m_bPressed = false;
                this.Capture = false;

                if (e.Button == MouseButtons.Left)
                {
                    m_pBar.m_DFInternal.EndDrag(ptScreen);
                }
                else
                {
                    m_pBar.CancelLoop();
                }
            }
        }

        /// <summary>
        /// Clearing m_bPressed stops a following mouse move from being taken as a drag.
        /// </summary>
        protected override void OnDoubleClick(EventArgs e)
        {
            DockFloatControl.m_iDragClickFlag = Window32AndCst.DRAGONTAB;
            m_bPressed = false;

            m_pBar.HandleDBClickOnTabArea();
        }

        /// <summary>
        /// Converts the press to screen coordinates and enters the pressed state that OnMouseMove
        /// and OnMouseUp act on.
        /// </summary>
        internal void ProcessMouseDown(MouseEventArgs e)
        {
            Point ptScreen = new Point(e.X, e.Y);
            ptScreen = this.PointToScreen(ptScreen);

            // Bringing the clicked tab's panel forward may have hidden the window the press was
            // captured in, so the capture is taken anew.
            this.Capture = false;
            this.Capture = true;
            m_bPressed = true;
            OnMousePressed(ptScreen);
        }

        //Only just process the Left Button.
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (e.Button != MouseButtons.Left)
            {
                return;
            }

            // A click outside every tab gives -1, which ChangeActivate ignores; such a click is
            // then not forwarded.
            int iInd = ClickTabs(e.X, e.Y);
            ChangeActivate(iInd);
            if (iInd == -1)
            {
                return;
            }

            // After activation m_pBar is the clicked tab's bar, so that bar handles the press.
            if (m_pBar != null)
            {
                m_pBar.HandleMouseDownOnTabArea(e);
            }
        }

        //OnNcLButtonDown Mimic.
        private int OnMousePressed(Point pt)
        {
            // Marks the press as coming from the tab strip before handing the screen point to the
            // bar's OnNcLButtonDown, whose result is returned.
            DockFloatControl.m_iDragClickFlag = Window32AndCst.DRAGONTAB;

            m_pBar.m_pTmpContext.m_bInTab = true;
            return m_pBar.OnNcLButtonDown(pt);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            MyPaint(e.Graphics);
        }

        protected override void OnResize(EventArgs e)
        {
            // Tab positions depend on the strip's width, so every resize recomputes them.
            Relayout();
        }

        /// <summary>
        /// Y is ignored, and bounds are inclusive with the first match winning; for example, with
        /// tabs [0,60] and [60,120], x = 60 returns 0. Returns -1 on a miss.
        /// </summary>
        public int ClickTabs(int X, int Y)
        {
            Point ptCursor = new Point(0, 0);
            ptCursor.X = X;
            ptCursor.Y = Y;

            int i, iCount;
            CTabPosText pText;

            for (iCount = this.m_Tabs.GetCount(), i = 0; i < iCount; i++)
            {
                pText = (CTabPosText)this.m_Tabs.m_ppPtr[i];
                if (ptCursor.X >= pText.m_iBegin && ptCursor.X <= pText.m_iEnd)
                {
                    return i;
                }
            }

            return -1;
        }

        public void SetFloatWindow(DockFloatControl pBar)
        {
            this.m_pBar = pBar;
        }

        private void MyPaint(Graphics g)
        {
            DrawTabs(g, m_iActive);
        }

        /// <summary>
        /// ptMove is in screen coordinates, and unlike ClickTabs the bounds are exclusive. Returns
        /// true whenever the point is over any tab, even pBar's own, and false otherwise.
        /// </summary>
        public bool CheckSwapTabs(DockFloatControl pBar, Point ptMove)
        {
            Point ptRel = new Point(ptMove.X, ptMove.Y);
            ptRel = this.PointToClient(ptRel);

            int i;
            int iCount = this.m_Tabs.GetCount();
            CTabPosText pTab = null;
            for (i = 0; i < iCount; i++)
            {
                pTab = (CTabPosText)this.m_Tabs.m_ppPtr[i];
                if (ptRel.X > pTab.m_iBegin && ptRel.X < pTab.m_iEnd)
                {
                    if (pTab.m_pBar != pBar)
                    {
                        // Swap.
                        this.m_Tabs.m_ppPtr[i] = this.m_Tabs.m_ppPtr[this.m_iActive];
                        this.m_Tabs.m_ppPtr[this.m_iActive] = pTab;
                        this.m_iActive = i;
                        this.m_pDockBlock.SwapPosition(pTab.m_pBar, pBar);
                        DelTools();
                        AddTools();
                        Relayout();
                    }
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Clears the whole client area first, then paints the tabs only when m_iTabStyle equals
        /// Window32AndCst.PROPERTYPAGETAB.
        /// </summary>
        public void DrawTabs(Graphics hDC, int iActiveIndex)
        {
            Size sizBmp = new Size();
            Rectangle rc = new Rectangle();

            rc = ClientRectangle;
            sizBmp.Width = rc.Width;
            sizBmp.Height = rc.Height;

            SolidBrush br = new SolidBrush(SystemColors.Control);
            hDC.FillRectangle(br, rc);
            br.Dispose();

            int i;
            int iCount = m_Tabs.GetCount();
            if (m_iTabStyle == Window32AndCst.PROPERTYPAGETAB)
            {
                CTabPosText pText = null;
                for (i = 0; i < iCount; i++)
                {
                    if (i != m_iActive)
                    {
                        pText = (CTabPosText)m_Tabs.m_ppPtr[i];
                        DrawTab(hDC, pText.m_iBegin, pText.m_iEnd, pText.m_sText, false, 
                            pText.m_pBar.m_Icon);
                    }
                }
                
                // The active tab is drawn last so it covers any overlap with its neighbours.
                pText = (CTabPosText)m_Tabs.m_ppPtr[iActiveIndex];
                DrawTab(hDC, pText.m_iBegin, pText.m_iEnd, pText.m_sText, true, 
                    pText.m_pBar.m_Icon);

                //Line
                Pen penLine = new Pen(SystemColors.ControlDark, 1);
                // Two lines at y 2 and 3 run left and right of the active tab, leaving a gap
                // beneath it; the left part is skipped when the tab starts before x 2.
                if (pText.m_iBegin >= 2)
                {
                    hDC.DrawLine(penLine, new Point(0, 2), new Point(pText.m_iBegin, 2));
                }
                hDC.DrawLine(penLine, new Point(pText.m_iEnd - 1, 2), new Point(sizBmp.Width, 2));
                penLine.Dispose();

                Pen penLine1 = new Pen(SystemColors.ControlText, 1);
                if (pText.m_iBegin >= 2)
                {
                    hDC.DrawLine(penLine1, new Point(0, 3), new Point(pText.m_iBegin, 3));
                }
                hDC.DrawLine(penLine1, new Point(pText.m_iEnd - 1, 3), new Point(sizBmp.Width, 3));
                penLine1.Dispose();
            }
        }

        public void DrawTab(Graphics hDC, int iBegin, int iEnd, String sText, bool bActive, 
            System.Drawing.Icon pIcon)
        {
            int iCvt = 2;
            int iHeight;
            
            // An active tab is one pixel taller than an inactive one, TABHEIGHT-2 against
            // TABHEIGHT-3.
            if (bActive == false)
            {
                iHeight = Window32AndCst.TABHEIGHT - 3;
            }
            else
            {
                iHeight = Window32AndCst.TABHEIGHT - 2;
            }

            Pen penHighlight = new Pen(SystemColors.Highlight,1);
            Pen penDarkbkgr = new Pen(SystemColors.ControlDark, 1);
            Pen penBkgr = new Pen(SystemColors.ControlText, 1);
            hDC.DrawLine(penHighlight, new Point(iBegin, 4), new Point(iBegin, iHeight - 1));
            hDC.DrawLine(penDarkbkgr, new Point(iBegin + 2, iHeight - 1), new Point(iEnd - 1, iHeight - 1));
            hDC.DrawLine(penDarkbkgr, new Point(iEnd - 1, iCvt), new Point(iEnd - 1, iHeight - 1));
            hDC.DrawLine(penBkgr, new Point(iBegin + 1, iHeight - 1), new Point(iBegin + 1, iHeight - 1));
            hDC.DrawLine(penBkgr, new Point(iBegin + 2, iHeight), new Point(iEnd - 2, iHeight));
            hDC.DrawLine(penBkgr, new Point(iBegin + 1, iHeight - 1), new Point(iBegin + 2, iHeight - 1));
            hDC.DrawLine(penBkgr, new Point(iEnd - 1, iHeight - 1), new Point(iEnd - 1, iHeight - 1));
            hDC.DrawLine(penBkgr, new Point(iEnd - 1, iHeight - 1), new Point(iEnd - 1, iHeight - 1));
            hDC.DrawLine(penBkgr, new Point(iEnd - 1, iCvt + 1), new Point(iEnd - 1, iHeight - 1));

            // Fill Interior.
            Rectangle rcTmp = new Rectangle();
            // Only the active tab's interior is refilled, hiding whatever was painted there
            // before.
            if (bActive)
            {
                rcTmp.X = iBegin + 2;
                rcTmp.Y = iCvt;
                rcTmp.Width = iEnd - 2 - rcTmp.X;
                rcTmp.Height = iHeight - 2 - rcTmp.Y;

                // fill.
                SolidBrush br = new SolidBrush(SystemColors.Control);
                hDC.FillRectangle(br, rcTmp);
                br.Dispose();
            }

            int iWndWidth = iEnd - iBegin - 2 * Window32AndCst.HTEXTBORDERGAP;
            if (iWndWidth < 0)
            {
                iWndWidth = 0;
            }

            penHighlight.Dispose();
            penDarkbkgr.Dispose();
            penBkgr.Dispose();

            if (pIcon != null)
            {
                int iBegin2, iWidth;
                iWidth = iEnd - (iBegin + 2);
                if (iWidth < 0)
                {
                    iWidth = 0;
                }
                if (iWidth > Window32AndCst.ICONSIZE)
                {
                    iWidth = Window32AndCst.ICONSIZE;
                }
                iBegin2 = iBegin + 2;
                int iTop = 2;
                // The icon is drawn only when at least ICONSIZE pixels fit after iBegin+2, so a
                // narrow tab shows no icon.
                if (iWidth >= Window32AndCst.ICONSIZE)
                {
                    hDC.DrawIcon(pIcon, new Rectangle(iBegin2, iTop + 3, Window32AndCst.ICONSIZE, Window32AndCst.ICONSIZE));
                }
            }

            Font font = CBaseFrame.m_MiniFont;
            rcTmp.Y = 0;
            rcTmp.X = iBegin;
            // The text shifts right by ICONSIZE+ICONTEXTGAP whenever an icon exists, even if the
            // tab was too narrow to draw it.
            if (pIcon != null)
            {
                rcTmp.X += Window32AndCst.ICONSIZE + Window32AndCst.ICONTEXTGAP;
            }
            rcTmp.Width = iEnd - rcTmp.X;
            rcTmp.Height = iHeight - 2 - rcTmp.Y;

            SolidBrush br1 = new SolidBrush(SystemColors.ControlText);
            // The text starts 2 pixels right of and 5 pixels below rcTmp's top-left corner.
            hDC.DrawString(sText, font, br1, rcTmp.Left + 2, rcTmp.Top + 5);
            br1.Dispose();
        }
    }
}
