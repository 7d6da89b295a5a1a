/*
 * Builds the menu bar's row of top-level entries and places them. RecheckTopItems measures each
 * visible entry of the held menu into the shared layout's button list. Reposition turns those
 * running positions into rectangles, wrapping to a new row of MENUHEIGHT pixels when an entry
 * would pass the given width. GetMenuBarDim asks the layout for its size and caches it in the base
 * class's dimension fields, which the base class's length and thickness queries read.
 * MenuGetPossibleDockSize and MenuInitDockSize derive dock and floating sizes from that result,
 * and resizes, or style changes of a docked bar, rerun the placement.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace SOLVETOR.DockFloatNet
{
	internal class DockFloatMenuBar :	DockFloatToolMenuBar
	{
        /// <summary>
        /// Holds the top-level entries; RecheckTopItems reads its MenuItems and skips those that
        /// are not Visible.
        /// </summary>
        MenuItem m_Menu = new MenuItem("aaa");
        internal static int ICONWIDTH = 16;
        internal static int MENUHEIGHT = 20;
        internal static int BUTTONSWIDTH = 70;
        internal bool m_bHaveSysMenuIcon = true;
        /// <summary>
        /// When set, Reposition also places entries while the bar is docked top or bottom; a
        /// floating bar is placed either way.
        /// </summary>
        internal bool m_bShowAll = false;
       

		/// <summary>
		/// The base constructor has already created m_pLayout, so its button height can be set
		/// here; the internal helper gets a back reference to this bar.
		/// </summary>
		public DockFloatMenuBar()
		{
            m_DFInternal = new CDFMenuInternal();
		    m_DFInternal.m_DF = this;
            MenuItemEx item = new MenuItemEx();
            item.Text = "Menu1";
            m_Menu.MenuItems.Add(item);
            item = new MenuItemEx();            
            item.Text = "Menu2";
            m_Menu.MenuItems.Add(item);
		    m_pLayout.m_fButtonHeight = MENUHEIGHT;	
		}
        internal void CreateSysSubMenus(MenuItemEx mParent)
        {
            
        }
        
        protected override void  OnDockFloatStyleChanged(DockFloatStyleChangeEventArgs e)
        {
            if (!(m_bFloating))
            {
                Relayout();
            }
            base.OnDockFloatStyleChanged(e);
        }

        internal void Relayout()
        {
            // Entries are rebuilt on every call, but rectangles are recomputed only when floating
            // or docked top or bottom; a side-docked bar keeps its old rectangles.
            RecheckTopItems();
            if (m_bFloating || m_btCurDockStyle == IDW_DOCKBAR_TOP 
                || m_btCurDockStyle == IDW_DOCKBAR_BOTTOM)
            {
                // top or bottom dock or floating; 
                Reposition(Width, Height, 0);
            }

        }	

        /// <summary>
        /// Lays the visible top items out in one row, each as wide as its text plus the gaps, as
        /// one group for the layout.
        /// </summary>
        internal void RecheckTopItems()
        {
            CArrayPtr pList = m_pLayout.m_ButtonsInfoList;
            pList.Reset();
            m_pLayout.m_GroupsInfoList.Reset();
            m_pLayout.m_fBiggestWidth = 0.0f;
            GroupsInfo pGroup = new GroupsInfo();
            float fPosition = 0.0f;
            Graphics g = CreateGraphics();
            foreach (MenuItem item in m_Menu.MenuItems)
            {
                if (!item.Visible)
                    continue;
                ButtonsInfo pInfo = new ButtonsInfo();
                pInfo.m_Object = item;
                pInfo.istyle = ToolBarButtonStyle.DropDownButton;
                // Width is the text width in the menu font plus HGAP on both sides; positions
                // accumulate, so entries 40 and 50 wide sit at 0 and 40, and m_fBiggestWidth ends
                // at 50.
                pInfo.fwidth = g.MeasureString(item.Text, CBaseFrame.m_MenuFont).Width + 2 * MenuItemEx.HGAP;
                pInfo.iposition = fPosition;
                fPosition += pInfo.fwidth;
                if (pInfo.fwidth > m_pLayout.m_fBiggestWidth)
                    m_pLayout.m_fBiggestWidth = pInfo.fwidth;
                pList.AddTail(pInfo);
                pGroup.buttons.AddTail(pInfo);
            }
            g.Dispose();
            // When every entry is hidden, no group is added and both layout lists stay empty.
            if (pGroup.buttons.GetCount() > 0)
                m_pLayout.m_GroupsInfoList.AddTail(pGroup);
        }

        /// <summary>
        /// Returns the bar size for iStyle through pSize, 4 pixels wider than the layout's buttons,
        /// and caches it in m_iHX/m_iHY for top or bottom, or swapped in m_iVX/m_iVY for sides. All
        /// four fields are cleared first, so after a call only the pair for the requested
        /// orientation is set.
        /// </summary>
        internal void GetMenuBarDim(ref Size pSize, int iStyle)
        {            
            m_iHX = 0;
            m_iHY = 0;
            m_iVX = 0;
            m_iVY = 0; 		
            bool bTopBottom;
            if (( iStyle == IDW_DOCKBAR_TOP ) ||
                (iStyle == IDW_DOCKBAR_BOTTOM))
            {
                bTopBottom = true;
            }
            else
            {
                bTopBottom = false;
            }	
        
            if ((bTopBottom) &&
                (m_iHX != 0) && (m_iHY != 0))
            {
                pSize.Width = m_iHX;
                pSize.Height = m_iHY;
                return;
            }
            if ((!bTopBottom) && (m_iVX != 0) && (m_iVY != 0))
            {
                pSize.Width = m_iVX;
                pSize.Height = m_iVY;
                return;
            }
            m_pLayout.GetButtonsDim(ref pSize, iStyle);		
            if (bTopBottom)
            {
                pSize.Width = pSize.Width + 4;
                m_iHX = pSize.Width; // x Dimension
                m_iHY = pSize.Height; // y dimension
            }
            else
            {
                // For a side dock the axes swap: a 100 by 20 layout gives m_iVX = 20 and m_iVY =
                // 104, and pSize comes back 20 wide and 104 high.
                pSize.Width = pSize.Width + 4;
                m_iVX = pSize.Height; // width        
                m_iVY = pSize.Width; // height   				        
                pSize.Width = m_iVX;
                pSize.Height = m_iVY;
            }		
        }	

        /// <summary>
        /// Stores the dock size for the side held in m_pTmpContext in m_sizeNewDock. Only when no
        /// floating size is set yet (negative width) does it build one from the top-docked layout.
        /// </summary>
        internal void MenuInitDockSize()
        {
            Rectangle rcResult;
            Size szNewDock;

            // by default the new dock size if floating is a short wide bar
            rcResult = new Rectangle(0, 0, 0, 0);
            szNewDock = m_sizeNewDock;
            MenuGetPossibleDockSize(ref szNewDock, 0, ref rcResult, false);
            m_sizeNewDock = szNewDock;
            szNewDock = m_sizePreFloating;
            if (szNewDock.Width < 0)
            {
                // reposition without the left icon
                Reposition(63600, 0, 0);
                MenuRefreshLayouts();
                GetMenuBarDim(ref szNewDock, IDW_DOCKBAR_TOP);
                // A top-docked size of 104 by 20 gives a floating size of 112 by 44.
                szNewDock.Width = szNewDock.Width + (4 * 2);
                szNewDock.Height = szNewDock.Height + 24;
                m_sizePreFloating = szNewDock;
            }
        }

        internal void MenuRelayoutDragLabel(byte btOldDockStyle)
        {
        }	

        internal DOCKSECTION MenucreateSection()
        {
            MenuDOCKSECTION pNewSection;
            pNewSection = new MenuDOCKSECTION();
	
            pNewSection.addChild(this);
            pNewSection.setParent(m_pCurDockFrame);
            m_pSection = pNewSection;	
            return (pNewSection);
        }
        /// <summary>
        /// Adds MINI_CAPTION_HW along the bar and 6 across it, for the side in
        /// m_pTmpContext.m_btDockStyle, which must be set before the call; a top bar of 104 by 20
        /// gets 104 + MINI_CAPTION_HW by 26.
        /// </summary>
        internal void MenuGetPossibleDockSize(ref Size pShowSize, int 
            iSmallDim, ref Rectangle prcRef, 
            bool bSmallOnly)
        {   
            Size sizeDock;
            
            sizeDock = new Size(0, 0);
            GetMenuBarDim(ref sizeDock, m_pTmpContext.m_btDockStyle);
            if ((m_pTmpContext.m_btDockStyle == IDW_DOCKBAR_TOP) || 
                (m_pTmpContext.m_btDockStyle == IDW_DOCKBAR_BOTTOM))
            {
                pShowSize.Width = sizeDock.Width + Window32AndCst.MINI_CAPTION_HW;
                pShowSize.Height = 6 + sizeDock.Height;
            }
            else
            {
                pShowSize.Width = 6 + sizeDock.Width;
                pShowSize.Height = sizeDock.Height + Window32AndCst.MINI_CAPTION_HW;
            }
        }

        internal void MenuRefreshLayouts()
        {
            // called after dragging or so; do a fast refresh
            RecheckTopItems();
            // The layouts are computed from the freshly rebuilt button list, so RecheckTopItems
            // has to come first.
            m_pLayout.GetPossibleLayouts(true);
        }

        internal void MenuGetResize(ref Size pSize, ref int pMaxSize, bool bHor)
        {
            m_pLayout.GetResize(ref pSize, ref pMaxSize, bHor);
        }

        /// <summary>
        /// Places entries row by row from y 2, with iEnd as the available width. iReservedWidth
        /// affects only the last entry, which bumps iCurY when it would cross into the reserved
        /// space. Placement happens only when floating, or when docked top or bottom with
        /// m_bShowAll set.
        /// </summary>
        internal void Reposition(
            int iWidth,
            int iHeight,
            int iReservedWidth)
        {

            int iEnd = iWidth;
            
            CArrayPtr pInfoList = m_pLayout.m_ButtonsInfoList;
            int nCount = pInfoList.GetCount();
            if (nCount <= 0) return;
            ButtonsInfo pInfo;
            int iBasePosition = 0;

            int iCurY;
            iCurY = 2;
            for (int nIndex = 0; nIndex < nCount; nIndex++)
            {
                pInfo = (ButtonsInfo) pInfoList.m_ppPtr[nIndex];
                bool bLast;
                bLast = false;
                if (m_bFloating ||
                    (m_btCurDockStyle == IDW_DOCKBAR_BOTTOM ||
                    m_btCurDockStyle == IDW_DOCKBAR_TOP) && m_bShowAll)
                {                           
                    // The test is made per entry, relative to the row start, so an entry wider
                    // than iEnd still gets a row of its own. For widths 40 and 50 with iEnd 80,
                    // the first lands at x 0, y 2; the second would end at 90, so it starts a new
                    // row at x 0, y 22.
                    if ((pInfo.iposition + pInfo.fwidth - iBasePosition) > iEnd)
                    {
                        iCurY = iCurY + MENUHEIGHT;
                        iBasePosition = (int)pInfo.iposition;
                    }
                    else if (nIndex == nCount - 1 
                        && (pInfo.iposition + pInfo.fwidth - iBasePosition) 
                        > (iEnd - iReservedWidth))
                        {
                            bLast = true;
                    
                    }
                    if (pInfo.istyle != ToolBarButtonStyle.PushButton)
                    {
                        pInfo.rc.X = (int)(pInfo.iposition - iBasePosition);
                        pInfo.rc.Width = (int)(pInfo.fwidth);       
                        pInfo.rc.Y = iCurY;
                        pInfo.rc.Height = MENUHEIGHT;
                    }
                    if (bLast)
                        iCurY = iCurY + MENUHEIGHT;
                }
            }

        }

		protected override void OnResize(EventArgs e)
		{
            Rectangle rc;
            rc = ClientRectangle;
            if ((m_pLayout!=null))
            {
                // The entry rows reflow to the new client width on each resize.
                Reposition(rc.Width, rc.Height, 0);
            }
            base.OnResize (e);
		}
	}
}
