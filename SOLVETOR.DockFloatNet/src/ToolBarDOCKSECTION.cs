/*
 * Lays out toolbars docked in one section of a docking frame, inside a Panel that
 * ToolBarDOCKSECTION creates and sizes. Bars sit in a chain of CDockBlock nodes rooted at
 * m_pDockState: each inner node holds a leaf in pfchild and the rest of the chain in pschild, and
 * the last node holds the final bar itself. AddToLink and DetachBlock edit that chain, and
 * GetLocationInfo flattens it into a LocationInfo list in visual order. The layout methods then
 * place the bars in one row, or, when bars overflow or report m_bHasPopup, fit them between
 * reference, minimum and maximum lengths and wrap them into rows. When the section's thickness
 * changes, the dock frame's ReAdjustSec is called, and SaveBlocks writes the chain out through
 * DFStatesIO.
 */
using System.Windows.Forms;
using System.Drawing;
using SOLVETOR.DockFloatNet;

namespace SOLVETOR.DockFloatNet
{
	internal class ToolBarDOCKSECTION : DOCKSECTION
	{
		/// <summary>
		/// Container whose child controls are the docked bars and whose bounds follow m_rc. It is
		/// null until CreateContainerWindow or refreshDockWindow builds it, and again after
		/// removeSliderWnd, so most methods need it to exist.
		/// </summary>
		public Panel m_hWnd;
		/// <summary>
		/// Thickness of each wrapped row, filled by ShrinkBlockInExpandedMode; the last entry is
		/// the row fitted by PrepareExpandOrShrink.
		/// </summary>
		internal int[] m_iSubSecHW; 
        /// <summary>
        /// Number of rows the bars currently wrap into. It starts at 1, and ShrinkBlock keeps using
        /// the wrapping layout while it is above 1.
        /// </summary>
        internal int m_iCurSubSecCount;

		public ToolBarDOCKSECTION()
		{
			m_hWnd   = null;
			m_iSecID = 1;
			m_iWH    = 0;
            m_iCurSubSecCount = 1;
		}

		/// <summary>
		/// Stores SECTIONID 1, the same value the constructor gives m_iSecID.
		/// </summary>
		public  override void SaveExtraSecInfo(DFStatesIO pSecKey)
		{
			pSecKey.Save(null,"SECTIONID",1);
		}

		/// <summary>
		/// Writes one block's title, dock position and size, pre-float rectangle, visibility and
		/// bar type. It also ORs flags into dwMisc for SaveBlocks to store: bit 0 for the floating
		/// or undocked state, and the bar's low four dock-mask bits in bits 12 to 15. A block with
		/// a live bar reads these values from the bar; a block without one uses the values kept in
		/// the block.
		/// </summary>
		public override void SaveBlock(CBaseFrame pFrame,DFStatesIO pRegKey, CDockBlock pBlock,ref int dwMisc)
		{
			// Barless blocks whose prc.Left is -6000 write nothing.
			if(pBlock.pfloatdockbar != null || pBlock.pfloatdockbar == null && pBlock.prc.Left != -6000)
			{
				Rectangle rc;
				rc = new Rectangle();
				if(pBlock.pfloatdockbar != null)
				{
					pRegKey.Save(null,"WINDOWTITLE",pBlock.pfloatdockbar.GetVirtualToken());
					if(m_hWnd != null)
					{
						// When the panel exists, the bar's screen rectangle is turned into panel
						// client coordinates; otherwise the bar's stored left-top point and dock
						// size are used.
						CBaseFrame.GetWindowRect(pBlock.pfloatdockbar,ref rc);
						rc = m_hWnd.RectangleToClient(rc);
					}
					else
					{
						Point ptCL = pBlock.pfloatdockbar.m_ptLeftTopPos;
						rc.X = ptCL.X;
						rc.Y = ptCL.Y;
						Size szdock = pBlock.pfloatdockbar.m_sizeNewDock;
						rc.Width = szdock.Width;
						rc.Height = szdock.Height;
					}
					pRegKey.Save(null,"DOCKLEFT",rc.Left);
					pRegKey.Save(null,"DOCKTOP",rc.Top);
				}
				else
				{
					pRegKey.Save(null,"WINDOWTITLE",pBlock.sztitle);
					pRegKey.Save(null,"DOCKLEFT",pBlock.idockleft);
					pRegKey.Save(null,"DOCKTOP",pBlock.idocktop);
				}
				
				// A non-empty block stores rc's size. An empty one stores the bar's m_sizeNewDock,
				// or the block's own sizedock when it has no bar.
				if(pBlock.bempty == false)
				{
					pRegKey.Save(null,"DOCKWIDTH",rc.Width);
					pRegKey.Save(null,"DOCKHEIGHT",rc.Height);
				}
				else
				{
					if(pBlock.pfloatdockbar != null)
					{
						Size szNewDock = pBlock.pfloatdockbar.m_sizeNewDock;
						pRegKey.Save(null,"DOCKWIDTH",szNewDock.Width);
						pRegKey.Save(null,"DOCKHEIGHT",szNewDock.Height);
					}
					else
					{
						pRegKey.Save(null,"DOCKWIDTH",pBlock.sizedock.Width);
						pRegKey.Save(null,"DOCKHEIGHT",pBlock.sizedock.Height);
					}
				}

				if(pBlock.pfloatdockbar != null)
				{

					Point ptPreFloat = pBlock.pfloatdockbar.m_ptPreFloating;
					Size szPreFloat = pBlock.pfloatdockbar.m_sizePreFloating;
					pRegKey.Save(null,"LEFT",ptPreFloat.X);
					pRegKey.Save(null,"TOP",ptPreFloat.Y);
					// RIGHT and BOTTOM are derived from the pre-float point and size. For example,
					// point (40, 10) with size 200x26 gives 240 and 36.
					pRegKey.Save(null,"RIGHT",ptPreFloat.X + szPreFloat.Width);
					pRegKey.Save(null,"BOTTOM",ptPreFloat.Y + szPreFloat.Height);
					bool btmp = pBlock.pfloatdockbar.Visible;
					int iTmp = 0;
					if(btmp == true)
						iTmp = 1;
					pRegKey.Save(null,"VISIBLE",iTmp);
					iTmp = pBlock.pfloatdockbar.m_iBarType;
					pRegKey.Save(null,"FDTYPE",iTmp);
					// Bit 0 is set for a visible bar that is floating, or for a hidden bar that
					// has no current dock frame.
					if(btmp == true)
					{
						if(pBlock.pfloatdockbar.m_bFloating == true)
							dwMisc |= 0x0001;
					}
					else
					{
						if(pBlock.pfloatdockbar.m_pCurDockFrame == null)
							dwMisc |= 0x0001;
					}
					// Only the low four mask bits are kept, moved into bits 12 to 15. A mask of
					// 0x15 keeps 0x5 and contributes 0x5000.
					dwMisc |= ((pBlock.pfloatdockbar.m_iDockMask & 0x0f) << 12);

				}
				else
				{

					pRegKey.Save(null,"LEFT",pBlock.prc.Left);
					pRegKey.Save(null,"TOP",pBlock.prc.Top);
					pRegKey.Save(null,"RIGHT",pBlock.prc.Right);
					pRegKey.Save(null,"BOTTOM",pBlock.prc.Bottom);
					int iTmp;
					if(pBlock.previsible)
						iTmp = 1;
					else
						iTmp = 0;
					pRegKey.Save(null,"VISIBLE",iTmp);
					iTmp = pBlock.ifdtype;
					pRegKey.Save(null,"FDTYPE",iTmp);
					// For a barless block, bit 0 comes from the block's bregempty flag.
					if(pBlock.bregempty)
						dwMisc |= 1;
				}
			}
		}

		/// <summary>
		/// Walks the chain from m_pDockState and saves each inner node's pfchild leaf, then the
		/// last leaf, as children BLOCK0, BLOCK1 and so on, each with its own MISC value. iIndex
		/// counts only the blocks actually saved, so the numbering has no gaps.
		/// </summary>
		public override void SaveBlocks(CBaseFrame pFrame,DFStatesIO pRegKey, CDockBlock pBlock)
		{
			DFStatesIO pBlockKey = null;
			int dwMisc = 0;
			// The section word packs btalign above btstyle: btalign 1 and btstyle 2 give 0x10200.
			dwMisc = pBlock.btalign;
			dwMisc <<= 8;
			dwMisc |= pBlock.btstyle;
			dwMisc <<= 8;
			// Kept apart, as dwMisc is reused for each block's flags below.
			int dwSecMisc = dwMisc;
			int iIndex = 0;
			CDockBlock pCurBlock = m_pDockState;
			while(pCurBlock != null)
			{
				// Reaching the last leaf ends the walk, whether or not that leaf is saved.
				if(pCurBlock.pfchild == null && pCurBlock.pschild == null )
				{
					if(pCurBlock.pfloatdockbar == null)
					{
						// A barless last leaf with prc Left or Top at -6000 ends the walk unsaved.
						if(pCurBlock.pfloatdockbar != null || pCurBlock.prc.Left == -6000 || pCurBlock.prc.Top == -6000)
						{
							break;
						}
					}
					pBlockKey = pRegKey.CreateChild("BLOCK" + iIndex);
					// Each block word starts as btstyle shifted into bits 8 to 15, so btstyle 3
					// gives 0x300, and SaveBlock then ORs in its flags.
					dwMisc = 0;
					dwMisc |= pCurBlock.btstyle;
					dwMisc <<= 8;
					SaveBlock(pFrame,pBlockKey,pCurBlock,ref dwMisc);
					pBlockKey.Save(pRegKey,"MISC",dwMisc);
					iIndex++;
					break;
				}
				else if(pCurBlock.pfchild != null)
				{
					CDockBlock pChildBlock = pCurBlock.pfchild;
					if(pChildBlock.pfloatdockbar != null || pChildBlock.prc.Left != -6000 && pChildBlock.prc.Top != -6000 && pChildBlock.pfloatdockbar == null)
					{
						pBlockKey = pRegKey.CreateChild("BLOCK" + iIndex);
						dwMisc = 0;
						// The style comes from the inner node, not from the child being saved.
						dwMisc |= pCurBlock.btstyle;
						dwMisc <<= 8;
						SaveBlock(pFrame,pBlockKey,pChildBlock,ref dwMisc);
						pBlockKey.Save(pRegKey,"MISC",dwMisc);
						iIndex++;
					}
				}
				if(pCurBlock.pschild == null)
				{
					break;
				}
				else
				{
					pCurBlock = pCurBlock.pschild;
				}
			}
			// Only a registry-backed store gets the section MISC word. Any other store has End
			// called with BLOCKNONE instead.
			if(pRegKey is RegistryDFStatesIO)
			{
				pRegKey.Save(null,"MISC",dwSecMisc);
			}
			else
			{
				pRegKey.End("BLOCKNONE");
			}
		}

		/// <summary>
		/// Builds the panel hidden under hParent and brings it in front of its siblings.
		/// refreshDockWindow later sets its bounds and shows it.
		/// </summary>
		public virtual void CreateContainerWindow(Control hParent)
		{
			m_hWnd = new Panel();
			m_hWnd.Visible = false;
			m_hWnd.Parent = hParent;
			m_hWnd.BringToFront();
		}
       

		private long MesProc(int message,int wParam,int lParam)
		{
			return 0;
		}

		/// <summary>
		/// Sets m_bRun on the bar before moving it into the panel. Nothing happens while the panel
		/// does not exist.
		/// </summary>
		internal void addChild(DockFloatControl pBar)
		{
			if(m_hWnd != null)
			{
				pBar.m_bRun = true;
				pBar.SetParent(m_hWnd);
			}
		}
		/// <summary>
		/// Records the dock site and moves an existing panel under the frame's user control, the
		/// coordinate space that RecalSecRect and MoveBlock use.
		/// </summary>
		public void setParent(CBaseFrame pFrame)
		{
			m_pDockSite = pFrame;
			if(m_hWnd != null)
			{
				m_hWnd.Parent = pFrame.m_UserControl;
			}
		}
		
		/// <summary>
		/// Refreshes m_rc from the panel's screen rectangle, converted to the frame user control's
		/// client coordinates.
		/// </summary>
		public override void RecalSecRect( CBaseFrame pFrame)
		{
			CBaseFrame.GetWindowRect(m_hWnd,ref m_rc);
			m_rc =  (pFrame.m_UserControl).RectangleToClient(m_rc);
		}

		/// <summary>
		/// Hands every bar back, hidden, to the base frame's user control before the base cleanup
		/// runs, then disposes the panel. Afterwards m_hWnd is null until refreshDockWindow creates
		/// a new panel.
		/// </summary>
		public override void removeSliderWnd()
		{
			// Walked from the end, as each bar moved out leaves the collection.
			for(int i = m_hWnd.Controls.Count - 1; i >= 0; i--)
			{
				System.Windows.Forms.Control dkflctrl = m_hWnd.Controls[i];
				dkflctrl.Visible = false;
				((DockFloatControl)dkflctrl).SetParent(DockFrame.baseFrame.m_UserControl);
			}
			base.removeSliderWnd();
			m_hWnd.Dispose();
			m_hWnd = null;
		}

		/// <summary>
		/// Unlinks the block and reports whether the section is now empty. A non-root block has its
		/// child links cleared and gives false. For the root, the result is true only when it is
		/// left with no second child and no bar.
		/// </summary>
		public override bool PermRemove(CDockBlock pBlock)
		{

			DetachBlock(pBlock);
			if(pBlock != m_pDockState)
			{
				pBlock.pfchild = null;
				pBlock.pschild = null;
				return false;
			}
			else
			{
				if(m_pDockState.pschild == null && m_pDockState.pschild == null && m_pDockState.pfloatdockbar == null)
				{
					return true;
				}
				else
				{
					return false;
				}
			}
		}

		/// <summary>
		/// Returns the largest preferred thickness over [iBegin, iEnd): heights in a horizontal
		/// section, widths in a vertical one. An empty range gives 0, and RelayoutUnExpanded sets
		/// the section thickness to this value.
		/// </summary>
		internal int GetMax(CArrayPtr BarList, int iBegin, int iEnd, bool bTopBottom)
		{
			LocationInfo pInfo = null;
			int iMax = 0;
			for(int i = iBegin;i< iEnd;i++)
			{
                pInfo = (LocationInfo)BarList.m_ppPtr[i];
				if(bTopBottom)
				{
					if (pInfo.size.Height > iMax)
					{
						iMax = pInfo.size.Height;
					}
				}
				else
				{
                    if (pInfo.size.Width > iMax)
					{
						iMax = pInfo.size.Width;
					}
				}
			}
			return iMax;
		}
        
        /// <summary>
        /// Re-lays out the other bars when pBlock's bar leaves. It returns true without any layout
        /// when pBlock is the root or when no other non-empty bar exists. Otherwise it lays the
        /// bars out and returns false: in one row when their preferred lengths fit, through the
        /// fitting or wrapping path when some bar has popups, and in one row in the remaining case.
        /// </summary>
        public override bool AdjustBlock(CBaseFrame pFrame, CDockBlock pBlock, Rectangle pRC)
        {
            bool bEmptyBlock = true;
            if(m_pDockState == pBlock)
            {
                return true;
            }
            else
            {
                CDockBlock pCurrent = m_pDockState;
                while (pCurrent != null)
                {
                    if (pCurrent.pfchild == null && pCurrent.pschild == null && !pCurrent.bempty)
                    {
                        bEmptyBlock = false;
                        break;
                    }
                    else
                    {
                        if (pCurrent.pfchild != null && pCurrent.pfchild.pfloatdockbar != null
                            && !pCurrent.pfchild.bempty)
                        {
                            bEmptyBlock = false;
                            break;
                        }
                    }
                    pCurrent = pCurrent.pschild;
                }
                if (!bEmptyBlock)
                {
                    // bempty is cleared only for the GetLocationInfo call, so the leaving bar is
                    // listed and its index found, and is then set back. pBlock.pfloatdockbar must
                    // therefore be set.
                    pBlock.bempty = false;
                    int iPos, iTotalCount;
                    CArrayPtr pInfoList = new CArrayPtr();
                    iPos = GetLocationInfo(pInfoList, pBlock.pfloatdockbar);
                    iTotalCount = pInfoList.GetCount();
                    pBlock.bempty = true;
                    byte btStyle;
                    // With no slider window, the orientation comes from the bar's temporary dock
                    // context instead.
                    if (m_pSliderWnd != null)
                        btStyle = m_pSliderWnd.m_btDockStyle;
                    else
                        btStyle = pBlock.pfloatdockbar.m_pTmpContext.m_btDockStyle;
                    bool btopbottom = true;
                    if (btStyle == DockFloatControl.IDW_DOCKBAR_RIGHT || btStyle == DockFloatControl.IDW_DOCKBAR_LEFT)
                        btopbottom = false;
                    bool bexp = false;
                    int iTotalHW = 0, iIndex = 0, imove = 0;
                    CheckHasPopup(btopbottom, pInfoList, ref bexp, ref iTotalHW, ref iIndex, ref imove);
                    LocationInfo pInfo = (LocationInfo)pInfoList.m_ppPtr[iPos];
                    // The leaving bar's entry is removed, so all later sums and maxima cover only
                    // the bars that stay.
                    pInfoList.RemoveAt(iPos);
                    int iTmp = GetMax(pInfoList, 0, pInfoList.GetCount(), btopbottom);
                    int iSecChange = 0;
                    // When the leaving bar spanned the full thickness and the others are thinner,
                    // iSecChange is the negative amount the section could lose. A bar 30 high in a
                    // 30-high section, with the rest at most 24, gives -6.
                    if(btopbottom && pInfo.size.Height >= m_rc.Height ||
                       !btopbottom && pInfo.size.Width >= m_rc.Width)
                    {
                        if(btopbottom && iTmp < pInfo.size.Height)
                        {
                            iSecChange = iTmp - pInfo.size.Height;
                        }
                        else if(!btopbottom && iTmp < pInfo.size.Width)
                        {
                            iSecChange = iTmp - pInfo.size.Width;
                        }
                    }
                    int iSpace = GetSpace(pInfoList, 0, pInfoList.GetCount(), false);
                    // The remaining preferred lengths fit the section, so each bar's custom
                    // buttons are reset and all bars go into one row.
                    if(btopbottom && iSpace <= m_rc.Width || !btopbottom && iSpace <= m_rc.Height)
                    {
                        for(int i = 0;i< pInfoList.GetCount(); i++)
                        {
                            LocationInfo pTmpInfo = (LocationInfo)pInfoList.m_ppPtr[i];
                            DockFloatToolMenuBar pItsBar = (DockFloatToolMenuBar)pTmpInfo.pbar;
                            pItsBar.ResetCustomButtonHW();
                        }

                        RelayoutUnExpanded(null, 0, pInfoList, btopbottom);
                        return bEmptyBlock;
                    }
                    else if(bexp)
                    {
                        // When the minimum lengths fit, the gap between the section length and the
                        // bars' current lengths is passed on, positive to grow and negative to
                        // shrink. Otherwise 0 is passed and the bars wrap into rows.
                        int iMinTotal = GetMinTotal(pInfoList, 0, pInfoList.GetCount());
                        if (btopbottom && iMinTotal <= m_rc.Width || !btopbottom && iMinTotal <= m_rc.Height)
                        {
                            CArrayPtr pOrderList = new CArrayPtr();
                            GetOrderList(pInfoList, 0, pOrderList);
                            iTotalCount = pOrderList.GetCount();
                            int iTotalWH = 0;
                            for(int i = 0;i< iTotalCount;i++)
                            {
                                LocationInfo pInfoTmp = (LocationInfo)pInfoList.m_ppPtr[i];
                                if (btopbottom)
                                {
                                    iTotalWH += pInfoTmp.pbar.Width;
                                }
                                else
                                    iTotalWH += pInfoTmp.pbar.Height;
                            }
                            // The short cast keeps only the low 16 bits, so differences outside
                            // the short range wrap around.
                            short shValue;
                            if (btopbottom)
                                shValue = (short)(m_rc.Width - iTotalWH);
                            else
                                shValue = (short)(m_rc.Height - iTotalWH);
                            ShrinkBlockInExpandedMode(pInfoList, shValue, ref iSecChange);
                        }
                        else
                        {
                            ShrinkBlockInExpandedMode(pInfoList, 0, ref iSecChange);
                        }
                        return bEmptyBlock;
                    }
                    else
                    {
                        RelayoutUnExpanded(null, 0, pInfoList, btopbottom);
                        return bEmptyBlock;
                    }
                }
            }
            return bEmptyBlock;
        }

		/// <summary>
		/// Fills d.Width with the summed preferred lengths of all bars. d.Height gets the last
		/// bar's far screen edge: its right edge for top or bottom docking, its bottom edge
		/// otherwise. The return value is always 0.
		/// </summary>
		private int GetSpace(ref Size d)
		{
			CArrayPtr pbarlist = new CArrayPtr();
			GetLocationInfo(pbarlist,null);
			d.Width = GetSpace(pbarlist,0,pbarlist.GetCount(),false);

			//margin
			d.Height = 0;
			//end margin
			int iTmp = pbarlist.GetCount();
			if(iTmp > 0)
			{
				LocationInfo pLastFD = (LocationInfo)pbarlist.m_ppPtr[iTmp-1];
				Rectangle pRC = new Rectangle();
				CBaseFrame.GetWindowRect(pLastFD.pbar,ref pRC);
				if(m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_TOP ||
					m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_BOTTOM)
				{
					d.Height = pRC.Right;
				}
				else
				{
					d.Height = pRC.Bottom;
				}
			}
			return 0;
		}

		/// <summary>
		/// Sums bar lengths along the docking axis over [iBegin, iEnd), using preferred sizes when
		/// bCurrent is false and the controls' actual sizes when true. Top and bottom styles
		/// measure widths, the others heights. For example, widths 100, 80 and 60 with the range
		/// [0, 2) give 180.
		/// </summary>
		private int GetSpace(CArrayPtr pbarlist,int iBegin,int iEnd,bool bCurrent)
		{
			int iSpace = 0;
			for(int i = iBegin;i< iEnd;i++)
			{
				LocationInfo pInfo = (LocationInfo)pbarlist.m_ppPtr[i];
				byte btStyle;
				if(m_pSliderWnd != null)
					btStyle = m_pSliderWnd.m_btDockStyle;
				else
					btStyle = pInfo.pbar.m_pTmpContext.m_btDockStyle;
				if(btStyle == DockFloatControl.IDW_DOCKBAR_TOP || btStyle == DockFloatControl.IDW_DOCKBAR_BOTTOM)
				{
					if(!bCurrent)
						iSpace += pInfo.size.Width;
					else
						iSpace += pInfo.pbar.Size.Width;
				}
				else
				{
					if(!bCurrent)
						iSpace += pInfo.size.Height;
					else
						iSpace += pInfo.pbar.Size.Height;
				}
			}
			return iSpace;
		}

		/// <summary>
		/// Flattens the chain into pbarlist in visual order, one LocationInfo per non-empty bar
		/// with its preferred size from GetPossibleDockSize. It returns pBar's index, or -1 when
		/// pBar is null or not found. Each bar's temporary dock style is first set to the slider's,
		/// so sizes match this section's orientation. Inner nodes with an empty child are skipped;
		/// an empty or barless last leaf ends the walk.
		/// </summary>
		protected int GetLocationInfo(CArrayPtr pbarlist,DockFloatControl pBar)
		{
			int iloccur = 0;
			int iLoc = -1;
			CDockBlock pCurBlock = m_pDockState;
			while(pCurBlock != null)
			{
				if(pCurBlock.pfchild == null && pCurBlock.pschild == null )
				{
					if(pCurBlock.bempty == true || pCurBlock.pfloatdockbar == null)
					{
						break;
					}

					LocationInfo pInfo = new LocationInfo();
					if(m_pSliderWnd != null)
						pCurBlock.pfloatdockbar.m_pTmpContext.m_btDockStyle = m_pSliderWnd.m_btDockStyle;
					Rectangle rc = new Rectangle();

					pCurBlock.pfloatdockbar.m_DFInternal.GetPossibleDockSize(ref pInfo.size,0,ref rc,false);
					pInfo.pbar = pCurBlock.pfloatdockbar;
					pbarlist.AddTail(pInfo);
					if(pBar != pCurBlock.pfloatdockbar)
					{
						break;
					}
					else
					{
						// The last leaf's index is iloccur, the number of entries added before it.
						iLoc = iloccur;
						break;
					}
				}
				else if(pCurBlock.pfchild != null)
				{
					CDockBlock pChildBlock = pCurBlock.pfchild;
					if(pChildBlock.pfloatdockbar != null && pChildBlock.bempty == false)
					{
						if(pChildBlock.pfloatdockbar == pBar)
						{
							iLoc =  iloccur;
						}
						LocationInfo pInfo = new LocationInfo();
						if(m_pSliderWnd != null)
							pChildBlock.pfloatdockbar.m_pTmpContext.m_btDockStyle = m_pSliderWnd.m_btDockStyle;
						Rectangle rc = new Rectangle();
						pChildBlock.pfloatdockbar.m_DFInternal.GetPossibleDockSize(ref pInfo.size,0,ref rc,false);
						pInfo.pbar = pChildBlock.pfloatdockbar;
						pbarlist.AddTail(pInfo);
						iloccur++;
					}
				}
				if(pCurBlock.pschild == null)
				{
					break;
				}
				else
				{
					pCurBlock = pCurBlock.pschild;
				}
			}
			return iLoc;
		}

		/// <summary>
		/// Moves pBar into the panel and fits it among the other bars at its drop point. The bar
		/// must already be linked into the chain; when GetLocationInfo cannot find it, the method
		/// stops after the order stamp. One row is used when no other bar has popups and the
		/// others' current lengths plus pBar's maximum fit. Otherwise the bars are fitted around
		/// the drop point or wrapped into rows.
		/// </summary>
		public override void AddFDToBlock(CBaseFrame pFrame,DockFloatControl pBar)
		{
			// m_bRun is forced true only around SetParent and then restored.
			bool btmp = pBar.m_bRun;
			pBar.m_bRun = true;
			pBar.SetParent(m_hWnd);
			pBar.m_bRun = btmp;
			Size szCompare = new Size();
			Rectangle rc =new Rectangle();
			pBar.m_DFInternal.GetPossibleDockSize(ref szCompare,0,ref rc,false);
			CArrayPtr pbarlist = new CArrayPtr();
			int iPos = GetLocationInfo(pbarlist,pBar);
			LocationInfo pInfo = null;
			((DockFloatToolMenuBar)pBar).m_iOrder = DockFloatToolMenuBar.m_iOrderIndex;
			// The order counter is static, shared by all toolbar bars, and advances on every call
			// that gets this far. Later-added bars therefore rank higher in GetOrderList.
			DockFloatToolMenuBar.m_iOrderIndex++;
			int iTotalCount = pbarlist.GetCount();
			bool bexp = false;
			int iTotalHW = 0, iIndex = 0,iMaxLen = 0,imoveHW = 0;
			bool btopbottom;
			if(m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT ||
				m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_RIGHT)
				btopbottom = false;
			else
				btopbottom = true;
			if(iPos < 0) // bar add by Float Window ,Resize
			{
				return;
			}
			pInfo = (LocationInfo)pbarlist.m_ppPtr[iPos];
			// The bar is taken out while CheckHasPopup runs, so popup state and the summed length
			// cover only the other bars, and is then reinserted at the same index.
			pbarlist.RemoveAt(iPos);
			CheckHasPopup(btopbottom,pbarlist,ref bexp,ref iTotalHW,ref iIndex,ref imoveHW);
			pbarlist.AddAt(pInfo,iPos);
			iMaxLen = 0;
			((DockFloatToolMenuBar)(pBar)).GetMaxLength(btopbottom,ref iMaxLen);
			// For a top section 400 wide, other bars 300 long plus pBar's maximum of 120 give 420,
			// which exceeds 400, so this path runs even without popups.
			if(bexp || (btopbottom && m_rc.Width < iTotalHW + iMaxLen) ||
				(!btopbottom && m_rc.Height < iTotalHW + iMaxLen))
			{
				int iTotalMin = GetMinTotal(pbarlist,0,pbarlist.GetCount());
				
				// All minimum lengths fit in one row, so the other bars keep their current lengths
				// as iadjust and pBar aims for its m_iRefLen.
				if(btopbottom && m_rc.Width >= iTotalMin || !btopbottom && m_rc.Height >= iTotalMin)
				{
					CArrayPtr pOrderList = new CArrayPtr();
					GetOrderList(pbarlist,0,pOrderList);
					
					for(int i = 0;i < iTotalCount;i++)
					{
						pInfo = (LocationInfo)pbarlist.m_ppPtr[i];
						if(pInfo.pbar != pBar)
						{
							pInfo.size.Width = pInfo.pbar.Width;
							pInfo.size.Height = pInfo.pbar.Height;
							if(btopbottom)
								pInfo.iadjust = pInfo.pbar.Width;
							else
								pInfo.iadjust = pInfo.pbar.Height;
						}
						else
						{
							pInfo.iadjust = ((DockFloatToolMenuBar)pBar).m_iRefLen;
						}
					}
					Point ptLT = ((DockFloatToolMenuBar)pBar).m_ptLeftTopPos;
					// A screen-based drop point is turned into panel coordinates. A negative X
					// resets both coordinates to the panel origin.
					if(((DockFloatToolMenuBar)pBar).m_bScreen)
					{
						if(ptLT.X < 0)
						{
							ptLT.X = 0;
							ptLT.Y = 0;
						}
						else
						{
							ptLT = m_hWnd.PointToClient(ptLT);
						}
					}
					// The bar before the drop point is trimmed to end at it, but not below its
					// minimum. Left 0, right 120, drop X 80 and minimum 30 give m_iRefLen 80; a
					// drop X of 20 would give 30.
					if(iPos > 0)
					{
						pInfo = (LocationInfo)pbarlist.m_ppPtr[iPos - 1];
						Rectangle rcPre = pInfo.pbar.Bounds;
						int iminTmp = 0;
						((DockFloatToolMenuBar)(pInfo.pbar)).GetMinLength(ref iminTmp);
						if(btopbottom && rcPre.Right >= ptLT.X)
						{
							if(ptLT.X - rcPre.Left > iminTmp)
								((DockFloatToolMenuBar)(pInfo.pbar)).m_iRefLen = ptLT.X - rcPre.Left;
							else
								((DockFloatToolMenuBar)(pInfo.pbar)).m_iRefLen = iminTmp;
							pInfo.iadjust = ((DockFloatToolMenuBar)pInfo.pbar).m_iRefLen;
						}
						else if(!btopbottom && rcPre.Bottom >= ptLT.Y)
						{
							if(ptLT.Y - rcPre.Top > iminTmp)
								((DockFloatToolMenuBar)(pInfo.pbar)).m_iRefLen = ptLT.Y - rcPre.Top;
							else
								((DockFloatToolMenuBar)(pInfo.pbar)).m_iRefLen = iminTmp;
							pInfo.iadjust = ((DockFloatToolMenuBar)pInfo.pbar).m_iRefLen;
						}
					}
					// The bar after the drop point is trimmed to start at it. Left 200, right 320,
					// drop X 250 and minimum 30 give 70.
					if(iPos < iTotalCount - 1)
					{
						pInfo = (LocationInfo)pbarlist.m_ppPtr[iPos + 1];
						Rectangle rcNext = pInfo.pbar.Bounds;
						int iminTmp = 0;
						((DockFloatToolMenuBar)(pInfo.pbar)).GetMinLength(ref iminTmp);
						if(btopbottom && rcNext.Left <= ptLT.X)
						{
							if(rcNext.Right - ptLT.X > iminTmp)
								((DockFloatToolMenuBar)(pInfo.pbar)).m_iRefLen = rcNext.Right - ptLT.X;
							else
								((DockFloatToolMenuBar)pInfo.pbar).m_iRefLen = iminTmp;
							pInfo.iadjust = ((DockFloatToolMenuBar)pInfo.pbar).m_iRefLen;
						}
						else if(!btopbottom && rcNext.Top <= ptLT.Y)
						{
							if(rcNext.Bottom - ptLT.Y > iminTmp)
								((DockFloatToolMenuBar)(pInfo.pbar)).m_iRefLen = rcNext.Bottom - ptLT.Y;
							else
								((DockFloatToolMenuBar)pInfo.pbar).m_iRefLen = iminTmp;
							pInfo.iadjust = ((DockFloatToolMenuBar)pInfo.pbar).m_iRefLen;
						}
					}
					// iSec is the planned row length. The gap to the section length goes to
					// PrepareExpandOrShrink, which returns the largest thickness the placed bars
					// need.
					int iSec = 0;
					for(int i = 0;i< iTotalCount;i++)
					{
						pInfo = (LocationInfo)pbarlist.m_ppPtr[i];
						if(pInfo.pbar != pBar)
						{
							iSec += pInfo.iadjust;
						}
						else
						{
							iSec += ((DockFloatToolMenuBar)pInfo.pbar).m_iRefLen;
						}
					}
					int iTotal = m_rc.Width;
					if(!btopbottom)
						iTotal = m_rc.Height;
					short iChange = (short)(iTotal - iSec);
					int iNeedHW = 0;
					PrepareExpandOrShrink(pbarlist,0,0,pbarlist.GetCount(),pOrderList,
						iChange,btopbottom,iTotal,0,ref iNeedHW);
					// A changed thickness is applied to m_rc and the panel, and ReAdjustSec
					// receives this section's index and the difference.
					iNeedHW = CompareSecWH(btopbottom,iNeedHW);
					if(iNeedHW != 0)
					{
						int iSecIndex = m_pSliderWnd.m_pDockFrame.GetSecIndex(m_pSliderWnd.m_btDockStyle,this);
						m_pSliderWnd.m_pDockFrame.ReAdjustSec(this,iSecIndex,m_pSliderWnd.m_btDockStyle,iNeedHW);
					}
				}
				else
				{
					// The minimum lengths do not fit in one row, so the bars wrap into rows.
					int iSecChange = 0;
					ShrinkBlockInExpandedMode(pbarlist,0,ref iSecChange);
				}
			}
			else
			{
				RelayoutUnExpanded((DockFloatToolMenuBar)pBar,iPos,pbarlist,btopbottom);
			}
		}

		/// <summary>
		/// Places bars [iBegin, iEnd) one after another, each at its stored left-top point where
		/// possible. A bar never starts before iFirstPos, the end of the previous bar, and is
		/// pulled back when the bars still to place would pass iRealSpace. With iRealSpace 300, 200
		/// remaining including this bar and a wanted X of 150, X becomes 100. Each bar gets its
		/// preferred length and the section's full thickness.
		/// </summary>
		private void HelpRelayoutUnExpanded(ref int iFirstPos,DockFloatToolMenuBar pBar,CArrayPtr barlist,int iBegin,int iEnd,bool btopbottom,int iRealSpace)
		{
			LocationInfo pInfo;
			DockFloatToolMenuBar pItBar;
			int iTotalTmp = 0;
			for(int i = iBegin;i < iEnd; i++)
			{
				pInfo = (LocationInfo)barlist.m_ppPtr[i];
				if(btopbottom)
					iTotalTmp += pInfo.size.Width;
				else
					iTotalTmp += pInfo.size.Height;
			}
			for(int i = iBegin;i < iEnd; i++)
			{
				pInfo = (LocationInfo)barlist.m_ppPtr[i];
				pItBar = (DockFloatToolMenuBar)pInfo.pbar;
				Point ptMove = pItBar.m_ptLeftTopPos;
				// Only the dropped bar's point may be in screen coordinates; other bars' stored
				// points are used as they are.
				if(pItBar == pBar && pItBar.m_bScreen)
				{
					ptMove = m_hWnd.PointToClient(ptMove);
				}
				int iTmp;
				int iHeight,iWidth;
				if(btopbottom)
				{
					if(ptMove.X < iFirstPos)
						ptMove.X = iFirstPos;
					iTmp = iRealSpace - ptMove.X - iTotalTmp ;
					if(iTmp < 0)
						ptMove.X = ptMove.X + iTmp;
					iFirstPos = ptMove.X + pInfo.size.Width;
					ptMove.Y = 0;
					iTotalTmp -= pInfo.size.Width;
					iWidth = pInfo.size.Width;
					iHeight = m_rc.Height;

				}
				else
				{
					ptMove.X = 0;
					if(ptMove.Y < iFirstPos)
						ptMove.Y = iFirstPos;
					iTmp = iRealSpace - ptMove.Y - iTotalTmp;
					if(iTmp < 0)
						ptMove.Y = ptMove.Y + iTmp;
					iFirstPos = ptMove.Y + pInfo.size.Height;
					iTotalTmp -= pInfo.size.Height;
					iHeight = pInfo.size.Height;
					iWidth = m_rc.Width;

				}
				pInfo.pbar.Left = ptMove.X;
				pInfo.pbar.Top = ptMove.Y;
				pInfo.pbar.Width = iWidth;
				pInfo.pbar.Height = iHeight;
			}
		}

		/// <summary>
		/// Sets the section thickness (width when vertical, height when horizontal) to iwh and
		/// returns the change, or 0 when it is already equal. Right and bottom sections move their
		/// origin so the outer edge stays put: a right section at X 500 and width 26 resized to 30
		/// gets X 496 and returns 4.
		/// </summary>
		private int CompareSecWH(bool btopbottom,int iwh)
		{
			int iSecChange = 0;
			if(!btopbottom && iwh != m_rc.Width)//one dim
			{
				iSecChange = iwh - m_rc.Width;
				if(m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_RIGHT)
					m_rc.X -= iSecChange;
				m_rc.Width = iwh;
				m_hWnd.Bounds = m_rc;
			}
			else if(btopbottom && iwh != m_rc.Height)
			{
				iSecChange = iwh - m_rc.Height;
				if(m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_BOTTOM)
					m_rc.Y -= iSecChange;
				m_rc.Height = iwh;
				m_hWnd.Bounds = m_rc;
			}
			return iSecChange;
		}

		//unexpanded
		private void RelayoutUnExpanded( DockFloatToolMenuBar pBar, int iItSelf,  CArrayPtr barlist, bool btopbottom)
		{
			// Lays all bars out in one row after setting the thickness to the thickest preferred
			// bar. With pBar null (callers then pass iItSelf 0), every bar is placed across the
			// whole length. With pBar given, the bars before iItSelf must fit ahead of pBar's drop
			// point, and pBar and the rest follow up to the section end. An empty list returns
			// before anything changes.
			int iCount = barlist.GetCount();
			if(iCount <= 0)
				return;
			int iSecOrIndex ;
			LocationInfo pInfo ;
			int iWidthOrHeight,iFirstPos = 0;
			int iMax = GetMax(barlist,0,barlist.GetCount(),btopbottom);

			// The thickness change is kept so the dock frame can be told after the bars are
			// placed.
			int iSecChange = CompareSecWH(btopbottom,iMax);
			if(pBar != null)
			{
				iWidthOrHeight = 0;
				for(int i = 0;i< iCount;i++)
				{
					pInfo = (LocationInfo)barlist.m_ppPtr[i];
					if(btopbottom)
					{
						iWidthOrHeight += pInfo.size.Width;
					}
					else
					{
						iWidthOrHeight += pInfo.size.Height;
					}
				}

				//calc  x
				Point ptMove = pBar.m_ptLeftTopPos;
				if(pBar.m_bScreen)
				{
					ptMove = m_hWnd.PointToClient(ptMove);
				}
				int iSpace = GetSpace(barlist,0,iItSelf,false);
				// In a horizontal section, iModified is the preferred length from pBar to the end
				// of the list. Width 400, lengths 100, 80 (pBar) and 60 with drop X 350 give
				// iSpace 100 and iModified 140; since 490 exceeds 400, the limit becomes 260, and
				// the first bar must end by 260.
				int iModified = iWidthOrHeight - iSpace;
				if(btopbottom )
				{
					iSecOrIndex = ptMove.X;
					//justify
					if(iSecOrIndex + iModified > m_rc.Width)
						iSecOrIndex = m_rc.Width - iModified;
				}
				else
				{
					iSecOrIndex = ptMove.Y;
					iModified = m_rc.Height - iSpace;
					if(iSecOrIndex + iModified > m_rc.Height)
						iSecOrIndex = m_rc.Height - iModified;
				}
				// The limit is never less than the space the preceding bars need.
				if(iSecOrIndex < iSpace)
					iSecOrIndex = iSpace;
				HelpRelayoutUnExpanded( ref iFirstPos, pBar, barlist, 0, iItSelf,btopbottom, iSecOrIndex);
			}
			// pBar and everything after it may use the full section length.
			if(btopbottom)
				iSecOrIndex = m_rc.Width;
			else
				iSecOrIndex = m_rc.Height;
			
			
			HelpRelayoutUnExpanded( ref iFirstPos, pBar, barlist, iItSelf, iCount, btopbottom, iSecOrIndex);

			if(iSecChange != 0)
			{
				int iSecIndex = m_pSliderWnd.m_pDockFrame.GetSecIndex(m_pSliderWnd.m_btDockStyle, this);
				m_pSliderWnd.m_pDockFrame.ReAdjustSec(this,iSecIndex,m_pSliderWnd.m_btDockStyle,iSecChange);
			}
		}

		/// <summary>
		/// Reverts GetCustToolBar. For each visible toolbar child, the popup buttons get back their
		/// own image indexes and their mapped controls return to the bar's toolbar. BackToToolBar
		/// is called on every toolbar child, visible or not.
		/// </summary>
		internal void RestoreOriginalImageIndex()
		{
			int iCount = m_hWnd.Controls.Count;
			for(int i = 0;i< iCount; i++)
			{
				if(m_hWnd.Controls[i] is DockFloatToolBar)
				{
					DockFloatToolBar pMenu = (DockFloatToolBar)m_hWnd.Controls[i];
					if(pMenu.Visible)
					{
						for(int j = 0;j <pMenu.m_PopupButtons.GetCount();j++)
						{
							ButtonsInfo pInfo = (ButtonsInfo)pMenu.m_PopupButtons.m_ppPtr[j];
							((ToolBarButton)pInfo.m_Object).ImageIndex = pInfo.iimageindex;
							Control pCtrl = pMenu.m_pToolBar.GetMapControl((ToolBarButton)pInfo.m_Object);
							if(pCtrl != null)
							{
								pCtrl.Parent = pMenu.m_pToolBar;
							}
						}
					}
					pMenu.BackToToolBar();
				}
			}
		}

		/// <summary>
		/// Gathers the popup buttons of all visible toolbar children into one new ToolBarEx with a
		/// merged image list. Each bar's images are appended and its buttons' ImageIndex values are
		/// offset by the images already added: after 5 images from the first bar, a second bar's
		/// button at index 2 becomes 7. Negative indexes are kept. ImageSize and TextAlign come
		/// from the last bar that has an image list.
		/// </summary>
		internal ToolBarEx GetCustToolBar()
		{
			ToolBarEx pFloatBar = new ToolBarEx();
			
			int iCount = m_hWnd.Controls.Count;
			ImageList pList = new ImageList();
			pFloatBar.ImageList = pList;
			int iTotalImage = 0;
            for (int i = 0; i < iCount; i++)
            {
                if (m_hWnd.Controls[i] is DockFloatToolBar)
                {
                    DockFloatToolBar pMenu = (DockFloatToolBar)m_hWnd.Controls[i];
                    if (pMenu.Visible)
                    {
                        int iImageCount = 0;
                        if (pMenu.m_pToolBar != null && pMenu.m_pToolBar.ImageList != null)
                        {
                            iImageCount = pMenu.m_pToolBar.ImageList.Images.Count;
                            pList.ImageSize = pMenu.m_pToolBar.ImageList.ImageSize;
                            pFloatBar.TextAlign = pMenu.m_pToolBar.TextAlign;
                            for (int j = 0; j < iImageCount; j++)
                            {
                                pList.Images.Add(pMenu.m_pToolBar.ImageList.Images[j]);
                            }
                        }
                        for (int j = 0; j < pMenu.m_PopupButtons.GetCount(); j++)
                        {
                            ButtonsInfo pInfo = (ButtonsInfo)pMenu.m_PopupButtons.m_ppPtr[j];
                            Control pCtrl = pMenu.m_pToolBar.GetMapControl((ToolBarButton)pInfo.m_Object);
                            if (pCtrl != null)
                            {
                                pFloatBar.Add(pCtrl, (ToolBarButton)pInfo.m_Object);
                            }
                            else
                            {
                                pFloatBar.Add((ToolBarButton)pInfo.m_Object);
                            }
                            if (pInfo.iimageindex >= 0)
                            {
                                ((ToolBarButton)pInfo.m_Object).ImageIndex = iTotalImage + pInfo.iimageindex;
                            }
                        }
                        iTotalImage += iImageCount;
                    }
                }
            }
			return pFloatBar;
		}
	
		/// <summary>
		/// Returns the visible toolbar child whose popup list holds o, compared by reference, or
		/// null.
		/// </summary>
		internal DockFloatToolMenuBar FindDFCtrlFromButton(object o)
		{
			int iCount = m_hWnd.Controls.Count;
			for(int i = 0;i< iCount; i++)
			{
				if(m_hWnd.Controls[i] is DockFloatToolBar)
				{
					DockFloatToolBar pMenu = (DockFloatToolBar)m_hWnd.Controls[i];
					if(pMenu.Visible)
					{
						for(int j = 0;j <pMenu.m_PopupButtons.GetCount();j++)
						{
							ButtonsInfo pInfo = (ButtonsInfo)pMenu.m_PopupButtons.m_ppPtr[j];
							if(o == pInfo.m_Object)
							{
								return pMenu;
							}
						}
					}
				}
			}
			return null;
		}

		private void UpdateLeftTopPos(DockFloatToolMenuBar pbar, ref Rectangle pRC)
		{
		}

		/// <summary>
		/// Creates the panel on first use at rc, under the bar's dock site when a bar is given, and
		/// records rc in m_rc. An existing panel keeps its bounds and ignores rc. A bar is then
		/// moved in, shown if hidden, and laid out by AddFDToBlock.
		/// </summary>
		public override void refreshDockWindow(DockFloatControl pBar, Rectangle rc)
		{
			if(m_hWnd == null)
			{
				CreateContainerWindow(m_pDockSite.m_UserControl);
				m_hWnd.Bounds = rc;
				if(pBar != null)
				{
					m_hWnd.Parent = pBar.m_pDockSite.m_UserControl;
				}
				m_hWnd.Visible = true;
				m_rc = rc;
			}
			if(pBar == null)
				return;
				
			bool btmp = pBar.m_bRun;
			pBar.m_bRun = true;
			pBar.SetParent(m_hWnd);
			if(!pBar.Visible)
				pBar.HideOrShow(true);
			pBar.m_bRun = btmp;
			AddFDToBlock(null,pBar);
		}

		/// <summary>
		/// Moves the split point between the bars before iItSelf and the rest while the section is
		/// in popup mode. The drop point is clamped so neither side goes below its minimum total or
		/// beyond its preferred total. Each side is then grown or shrunk by its slack, and all bars
		/// take the larger thickness.
		/// </summary>
		internal void AdjustItself(CArrayPtr barList,int iItSelf,bool bTopBottom,System.Drawing.Point ptMove)
		{
			Point pt = m_hWnd.PointToClient(ptMove);
			int iMinBeforeTotal = GetMinTotal(barList,0,iItSelf);
			int iSpaceBefore = GetSpace(barList,0,iItSelf,false);
			int iCount = barList.GetCount();
			int iMinAfterTotal = GetMinTotal(barList,iItSelf,iCount);
			int iSpaceAfter = GetSpace(barList,iItSelf,iCount,false);
			int iMinBefore,iMaxBefore;
			iMinBefore = iMinBeforeTotal;
			iMaxBefore = iSpaceBefore;
			int iCurBefore = GetSpace(barList,0,iItSelf,true);
			int iCurAfter = GetSpace(barList,iItSelf,barList.GetCount(),true);
			LocationInfo pInfoMove = (LocationInfo)barList.m_ppPtr[iItSelf];
			Rectangle rcMove = pInfoMove.pbar.Bounds;
			bool bMove = true;
			CArrayPtr pbeforeList = new CArrayPtr();
			CArrayPtr pafterList = new CArrayPtr();
			CArrayPtr pBeforeOrderList = new CArrayPtr();
			CArrayPtr pAfterOrderList = new CArrayPtr();
			//file list
			int itmp;
			for(itmp = 0;itmp < iItSelf;itmp++)
			{
				LocationInfo pInfotmp = (LocationInfo)barList.m_ppPtr[itmp];
				if(bTopBottom)
					pInfotmp.iadjust = pInfotmp.pbar.Width;
				else
					pInfotmp.iadjust = pInfotmp.pbar.Height;
				pbeforeList.AddTail(barList.m_ppPtr[itmp]);
			}
			for(itmp = iItSelf;itmp < iCount;itmp++)
			{
				LocationInfo pInfotmp = (LocationInfo)barList.m_ppPtr[itmp];
                if (bTopBottom)
					pInfotmp.iadjust = pInfotmp.pbar.Width;
				else
					pInfotmp.iadjust = pInfotmp.pbar.Height;
				pafterList.AddTail(barList.m_ppPtr[itmp]);
			}
			GetOrderList(pbeforeList,0,pBeforeOrderList);
			GetOrderList(pafterList,0,pAfterOrderList);

			int iSlackBefore,iSlackAfter,iPos;
			// Take width 400, a before side with minimum 60 and preferred 350, and an after side
			// with minimum 90 and preferred 200. The lower bound rises to 200 and the upper bound
			// falls to 310, so a drop X of 350 becomes 310. With current lengths of 180 before and
			// 220 after, the slacks are 130 and -130.
			if(bTopBottom )
			{
				if(iMinBefore + iSpaceAfter < m_rc.Width)
					iMinBefore = m_rc.Width - iSpaceAfter;
				if(iMaxBefore + iMinAfterTotal > m_rc.Width)
					iMaxBefore = m_rc.Width - iMinAfterTotal;
				if(pt.X < iMinBefore)
					pt.X = iMinBefore;
				if(pt.X > iMaxBefore)
					pt.X = iMaxBefore;
				iSlackBefore = pt.X - iCurBefore;
				iSlackAfter = m_rc.Width - pt.X - iCurAfter;
				// An unchanged split leaves everything as it is.
				if(pt.X == rcMove.X)
				{
					bMove = false;
				}
				iPos = pt.X;
				itmp = m_rc.Width;
			}
			else
			{
				if(iMinBefore + iSpaceAfter < m_rc.Height)
					iMinBefore = m_rc.Height - iSpaceAfter;
				if(iMaxBefore + iMinAfterTotal > m_rc.Height)
					iMaxBefore = m_rc.Height - iMinAfterTotal;
				if(pt.Y < iMinBefore)
					pt.Y = iMinBefore;

				if(pt.Y > iMaxBefore)
					pt.Y = iMaxBefore;
				iSlackBefore = pt.Y - iCurBefore;
				iSlackAfter = m_rc.Height - pt.Y - iCurAfter;
				if(pt.Y == rcMove.Y)
				{
					bMove = false;
				}
				iPos = pt.Y;
				itmp = m_rc.Height;
			}

			if(bMove)
			{		
				int iNeedHW = 0;
				// The before side is fitted into [0, split), and the after side runs from the
				// split to the section end.
				PrepareExpandOrShrink(pbeforeList,0, 0,pbeforeList.GetCount(),pBeforeOrderList,(short)iSlackBefore,
					bTopBottom,iPos,0,ref iNeedHW);
				int iBefore = iNeedHW;
				PrepareExpandOrShrink(pafterList,iPos, 0,pafterList.GetCount(),pAfterOrderList,(short)iSlackAfter,
					bTopBottom,itmp,0,ref iNeedHW);
				// The larger thickness the two sides need becomes the section's.
				if(iNeedHW > iBefore)
					iBefore = iNeedHW;
				int iSecChange = CompareSecWH(bTopBottom,iBefore);
				if(iSecChange != 0)
				{
					int iSecIndex = m_pSliderWnd.m_pDockFrame.GetSecIndex(m_pSliderWnd.m_btDockStyle,this);
					m_pSliderWnd.m_pDockFrame.ReAdjustSec(this,iSecIndex,m_pSliderWnd.m_btDockStyle,iSecChange);
				}

				for(itmp = 0;itmp < barList.GetCount();itmp++)
				{
					LocationInfo pInfotmp = (LocationInfo)barList.m_ppPtr[itmp];
					DockFloatToolMenuBar pItm = (DockFloatToolMenuBar)(pInfotmp.pbar);
					pItm.ReAdjustHW(bTopBottom,0,iBefore);
				}
			}
		}

		/// <summary>
		/// Handles a drag of pBar inside this section. When CheckHasPopup reports popup mode, only
		/// the split point moves, through AdjustItself. Otherwise the bar is unlinked and relinked
		/// before the first bar whose leading edge lies past the tracking rectangle's top-left, or
		/// at the end if there is none, and is then laid out again.
		/// </summary>
		public override void Relayout(DockFloatControl pBar,Point ptMove,ref Rectangle prcTrack)
		{
			Point pt;
			pt = new Point();
			pt.X = prcTrack.Left;
			pt.Y = prcTrack.Top;

			DockFloatToolMenuBar pFDBar = (DockFloatToolMenuBar)(pBar);
			bool bTopBottom = false;
			if(pBar.m_btCurDockStyle == DockFloatControl.IDW_DOCKBAR_BOTTOM || pBar.m_btCurDockStyle == DockFloatControl.IDW_DOCKBAR_TOP)
			{
				bTopBottom = true;
			}

			CArrayPtr pBarList = new CArrayPtr();
			int iItSelf = GetLocationInfo(pBarList,pBar);

			bool bExpanded = false;
			int iTotalHealf = 0;
			int iIndex = 0;
			int iMove = 0;
			CheckHasPopup(bTopBottom,pBarList,ref bExpanded,ref iTotalHealf,ref iIndex,ref iMove);
			if(bExpanded)
			{
				AdjustItself(pBarList,iItSelf,bTopBottom,ptMove);
				return;
			}
			// A bar with popups whose pointer is still inside its own span keeps its place; a bar
			// from X 100 to 220 ignores a pointer at 150.
			if(pFDBar.m_bHasPopup)
			{
				Rectangle rcWindow = new Rectangle();
				CBaseFrame.GetWindowRect(pFDBar,ref rcWindow);
				if(bTopBottom)
				{
					if(ptMove.X > rcWindow.Left && ptMove.X < rcWindow.Right)
						return;
				}
				else
				{
					if(ptMove.Y > rcWindow.Top && ptMove.Y < rcWindow.Bottom)
						return;
				}
			}
			// Unlinking first means GetDockBeforeAfter compares only against the other bars.
			DetachBlock(pBar.m_pCurBlock);
			int iPosSec;
			iPosSec = 0;
			CDockBlock pBefore = GetDockBeforeAfter(pt,ref iPosSec);
			
			AddToLink(pBar,pBefore);
			AddFDToBlock(null,pBar);

		}
		
		/// <summary>
		/// Links pBar next to pParent: before it for left and top styles, after it otherwise. To
		/// insert after, the block that follows pParent is found, either the next inner node's leaf
		/// or the last leaf. It is null when pParent is already last, which appends the bar. A null
		/// pParent links nothing.
		/// </summary>
		internal void CreateNewLink(DockFloatControl pBar,CDockBlock pParent,int iDockStyle)
		{
			if(pParent == null)
			{
				return;
			}
			if(iDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT
				|| iDockStyle == DockFloatControl.IDW_DOCKBAR_TOP)
			{
				AddToLink(pBar,pParent);
				return;
			}
			CDockBlock pBlockTmp = pParent.pparent;
			if(pBlockTmp == null || pBlockTmp.pschild == pParent)
			{
				pParent = null;
			}
			else
			{
				if(pBlockTmp.pschild.pfchild == null && pBlockTmp.pschild.pschild == null)
				{
					pParent = pBlockTmp.pschild;
				}
				else 
					if(pBlockTmp.pschild.pfchild != null)
				{
					pParent = pBlockTmp.pschild.pfchild;
				}
			}
			AddToLink(pBar,pParent);
		}
		/// <summary>
		/// Links pBar before the first bar past ptMove, or at the end, and gives it the section
		/// index of the last bar GetDockBeforeAfter examined.
		/// </summary>
		internal void CreateNewLink(DockFloatControl pBar,Point ptMove)
		{
			int iPos = 0;
			CDockBlock pBefore = GetDockBeforeAfter(ptMove,ref iPos);
			pBar.m_iCurSecIndex = iPos;
			AddToLink(pBar, pBefore);
		}

		/// <summary>
		/// Inserts a new leaf for pBar directly before pBefore in chain order, or at the end when
		/// pBefore is null; an empty root simply takes the bar. When a bar moves to a new node, its
		/// m_pCurBlock and m_pPreBlock are repointed if they referred to the old node.
		/// </summary>
		private void AddToLink(DockFloatControl pBar,CDockBlock pBefore)
		{
			if(m_pDockState.pfchild == null && m_pDockState.pschild == null && m_pDockState.pfloatdockbar == null)
			{
				m_pDockState.pfloatdockbar = pBar;
				pBar.m_pCurBlock = m_pDockState;
			}
			else
			{
				CDockBlock pTmp,pB,pAfter;
				pTmp = new CDockBlock();
				pTmp.pfloatdockbar = pBar;
				pBar.m_pCurBlock = pTmp;
				if(pBefore != null)
				{
					pB = new CDockBlock();
					// pBefore is the root leaf. It becomes an inner node whose first child is the
					// new leaf and whose second child takes over the old bar.
					if(pBefore.pparent == null)
					{
						pB.pfloatdockbar = pBefore.pfloatdockbar;
						if(pBefore.pfloatdockbar.m_pCurBlock == pBefore)
							pB.pfloatdockbar.m_pCurBlock = pB;
						if(pBefore.pfloatdockbar.m_pPreBlock == pBefore)
							pB.pfloatdockbar.m_pPreBlock = pB;
						pBefore.pfchild = pTmp;
						pTmp.pparent = pBefore;
						pBefore.pschild = pB;
						pB.pparent = pBefore;
						pBefore.pfloatdockbar = null;
					}
					else
					{
						// pBefore is the last leaf. A new inner node takes its place, holding the
						// new leaf first and pBefore second.
						if(pBefore.pparent.pschild == pBefore)
						{
							pB.pparent = pBefore.pparent;
							pBefore.pparent.pschild = pB;

							pB.pschild = pBefore;
							pBefore.pparent = pB;
							pB.pfchild = pTmp;
							pTmp.pparent = pB;
						}
						else
						{
							// pBefore is a first child. A new inner node holding pBefore and the
							// rest of the chain is spliced in after the parent, and the parent's
							// first child becomes the new leaf.
							pAfter = pBefore.pparent.pschild;
							pB.pparent = pBefore.pparent;
							pBefore.pparent.pschild = pB;
							pB.pschild = pAfter;
							pAfter.pparent = pB;
							pB.pfchild = pBefore;
							pBefore.pparent = pB;

							pB.pparent.pfchild = pTmp;
							pTmp.pparent = pB.pparent;
						}
					}
				}
				else
				{
					// To append, the last leaf becomes an inner node: its bar moves to a new first
					// child, and the new leaf becomes its second child.
					CDockBlock pTmpBlock = m_pDockState;
					while(pTmpBlock.pschild != null)
					{
						pTmpBlock = pTmpBlock.pschild;
					}
					pAfter = new CDockBlock();
					pAfter.pfloatdockbar = pTmpBlock.pfloatdockbar;
					pAfter.bempty = pTmpBlock.bempty;
					if(pTmpBlock.pfloatdockbar != null)
					{
						if(pTmpBlock.pfloatdockbar.m_pCurBlock == pTmpBlock)
							pTmpBlock.pfloatdockbar.m_pCurBlock = pAfter;
						if(pTmpBlock.pfloatdockbar.m_pPreBlock == pTmpBlock)
							pTmpBlock.pfloatdockbar.m_pPreBlock = pAfter;
					}
					pTmpBlock.pfloatdockbar = null;
					pTmpBlock.pfchild = pAfter;
					pAfter.pparent = pTmpBlock;
					pTmpBlock.pschild = pTmp;
					pTmp.pparent = pTmpBlock;
				}
			}
		}
        /// <summary>
        /// Removes a leaf and closes the gap so each inner node keeps both children. A root leaf
        /// only loses its bar. If the leaf is a first child, its sibling is pulled up into the
        /// parent. If it is the root's second child, the root takes its sibling's bar. A deeper
        /// second child drops its parent from the chain and links the parent's first child to the
        /// grandparent. The node taken out is cleared.
        /// </summary>
        private void DetachBlock(CDockBlock pDetach)
		{
			if(pDetach.pparent == null)
			{
				pDetach.pfloatdockbar = null;
			}
			else
			{
				CDockBlock pBlockBefore;
				if(pDetach == pDetach.pparent.pfchild)
				{
					pBlockBefore = pDetach.pparent.pschild;
					pDetach.pparent.pfchild = pBlockBefore.pfchild;
					pDetach.pparent.pschild = pBlockBefore.pschild;
					if(pBlockBefore.pfchild != null)
						pBlockBefore.pfchild.pparent = pDetach.pparent;
					if(pBlockBefore.pschild != null)
						pBlockBefore.pschild.pparent = pDetach.pparent;
					pDetach.pparent.pfloatdockbar = pBlockBefore.pfloatdockbar;
					pDetach.pparent.bempty = pBlockBefore.bempty;
					if(pBlockBefore.pfloatdockbar != null)
					{
						if(pBlockBefore.pfloatdockbar.m_pCurBlock == pBlockBefore)
						{
							pBlockBefore.pfloatdockbar.m_pCurBlock = pDetach.pparent;
						}
						if(pBlockBefore.pfloatdockbar.m_pPreBlock == pBlockBefore)
						{
							pBlockBefore.pfloatdockbar.m_pPreBlock = pDetach.pparent;
						}
					}
				}
				else if(pDetach.pparent.pparent == null)
				{
					pBlockBefore = pDetach.pparent.pfchild;
					pDetach.pparent.pfchild = pDetach.pparent.pschild = null;
					pDetach.pparent.pfloatdockbar = pBlockBefore.pfloatdockbar;
					pDetach.pparent.bempty = pBlockBefore.bempty;
					if(pBlockBefore.pfloatdockbar != null)
					{
						if(pBlockBefore.pfloatdockbar.m_pCurBlock == pBlockBefore)
						{
							pBlockBefore.pfloatdockbar.m_pCurBlock = pDetach.pparent;
						}
						if(pBlockBefore.pfloatdockbar.m_pPreBlock == pBlockBefore)
						{
							pBlockBefore.pfloatdockbar.m_pPreBlock = pDetach.pparent;
						}
					}
				}
				else
				{
					pBlockBefore = pDetach.pparent;
					pBlockBefore.pparent.pschild = pBlockBefore.pfchild;
					pBlockBefore.pfchild.pparent = pBlockBefore.pparent;
				}
				pBlockBefore.pfloatdockbar = null;
				pBlockBefore.pfchild = pBlockBefore.pschild = null;
			}
		}

        /// <summary>
        /// Gives the panel's screen rectangle, whichever bar is asked about.
        /// </summary>
        public override void GetRemoveRect(DockFloatControl pBar, ref Rectangle pRC)
		{
			CBaseFrame.GetWindowRect(m_hWnd,ref pRC);
		}

        /// <summary>
        /// Resets m_iWH before the base class builds the slider window.
        /// </summary>
        public override void createSliderWnd(CBaseFrame pdockFrame, byte btDockStyle)
		{
			m_iWH = 0;
			base.createSliderWnd(pdockFrame,btDockStyle);
		}
       
		/// <summary>
		/// Returns a placement code for a dragged bar's pointer, with 0xff meaning no dock here.
		/// For an ordinary bar, the middle half of the thickness along the whole length gives 2 *
		/// dock style + 1; other points go to InnerSection. A generic bar uses InnerSection only
		/// and, on a hit, has its shown length set to the section length.
		/// </summary>
		public override byte CheckDockInBlock(CBaseFrame pFrame,CTmpDockContext pContext,Point ptMove,ref Size pShowSize,
			int iSmallDim,out DockFloatControl ppDockWnd,ref int iSecFlag)
		{
			DockFloatControl pBar = pContext.m_pBar;
			bool bFind = FindBar(pBar);
			iSecFlag = 0;
			ppDockWnd = null;
			if(pBar.m_bGeneric == false)
			{
				Rectangle rc = m_rc;
				rc = m_hWnd.Parent.RectangleToScreen(rc);
				bool bInMiddle = false;
				int iTotalH = rc.Height;
				int iTotalW = rc.Width;

				if(m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_TOP ||
					m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_BOTTOM)
				{
                    // For a top section 28 high at screen Y 100, the middle band is Y 108 to 120,
                    // since 28 / 4 is 7, 3 * 28 / 4 is 21, and both comparisons are strict.
                    if (ptMove.Y > (rc.Top + iTotalH / 4) && ptMove.Y < (rc.Top + 3 * iTotalH / 4) && ptMove.X > rc.Left && ptMove.X < rc.Right)
                    {
						bInMiddle = true;
					}
				}
				else
				{
					if(ptMove.X > (rc.Left + iTotalW / 4) && ptMove.X < (rc.Left + 3*iTotalW / 4) && ptMove.Y > rc.Top && ptMove.Y < rc.Bottom)
					{
						bInMiddle = true;
					}
				}
				if( bInMiddle == true)
				{
					ppDockWnd = null;
					Size szModified = new Size();
					Rectangle rectHelp = new Rectangle();
					// The bar's temporary dock style is set to this section's, and its dock size
					// is recomputed before the code is returned.
					pBar.m_pTmpContext.m_btDockStyle = m_pSliderWnd.m_btDockStyle;
					pBar.m_DFInternal.GetPossibleDockSize(ref szModified,iSmallDim,ref rectHelp,false);


					return (byte)(2 * (m_pSliderWnd.m_btDockStyle) + 1);

				}
				else
				{
					byte btMove = InnerSection(ref rc,ptMove,ref iSecFlag);
					if(btMove != 0xff)
					{
						// A bar already docked here is refused when the chain is a single leaf,
						// and iSecFlag is reset to 0.
						if(bFind == true)
						{
							
							if(HasOneBar ())
							{
								iSecFlag = 0;
								return 0xff;
							}
						}
                        return btMove;
					}
				}
			}
			else
			{
				
				Rectangle rc =m_rc;
                // Generic bars convert m_rc through their own dock site's user control.
                rc = pBar.m_pDockSite.m_UserControl.RectangleToScreen(m_rc);
				byte iTmp = InnerSection(ref rc, ptMove, ref iSecFlag);
                if (iTmp != 0xff)
				{
					if(m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT ||
						m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_RIGHT)
						pShowSize.Height = m_rc.Height;
					else
						pShowSize.Width = m_rc.Width;
				}
                return iTmp;
			}
			return 0xff;
		}

		/// <summary>
		/// True when the screen point lies before the window's leading edge: above its top in left
		/// or right sections, left of its left edge otherwise.
		/// </summary>
		private bool BeforeWnd(Control  hWnd, Point ptMove)
		{
			bool bBefore;
			Rectangle rcWindow = new Rectangle();
			CBaseFrame.GetWindowRect(hWnd,ref rcWindow);
			if(m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT
				|| m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_RIGHT)
			{
				if (ptMove.Y < rcWindow.Top)
					bBefore = true;
				else
					bBefore = false;
			}
			else
			{
				if(ptMove.X < rcWindow.Left)
					bBefore = true;
				else
					bBefore = false;
			}
			return bBefore;
		}

        /// <summary>
        /// Returns the first leaf in chain order whose bar starts after ptMove, or null, which
        /// means append. pSecIndex takes each examined bar's m_iCurSecIndex, so on a null return it
        /// holds the last bar's index. Empty or barless leaves are skipped.
        /// </summary>
        private CDockBlock GetDockBeforeAfter(Point ptMove, ref int pSecIndex)
		{
			CDockBlock pCurBlock = m_pDockState;
			CDockBlock pBefore = null;
            while (true)
            {
                if (pCurBlock.pfchild == null && pCurBlock.pschild == null)
                {
                    if (pCurBlock.pfloatdockbar == null || pCurBlock.bempty)
                    {
                        break;
                    }
                    pSecIndex = pCurBlock.pfloatdockbar.m_iCurSecIndex;
                    if (BeforeWnd(pCurBlock.pfloatdockbar, ptMove))
                    {
                        pBefore = pCurBlock;
                    }
                    break;
                }
                else
                {
                    if (pCurBlock.pfchild != null)
                    {
                        CDockBlock pChild = pCurBlock.pfchild;
                        if (pChild.pfloatdockbar != null && !pChild.bempty)
                        {
                            pSecIndex = pChild.pfloatdockbar.m_iCurSecIndex;
                            if (BeforeWnd(pChild.pfloatdockbar, ptMove))
                            {
                                pBefore = pChild;
                                break;
                            }
                        }
                    }
                    if (pCurBlock.pschild == null)
                    {
                        break;
                    }
                    else
                    {
                        pCurBlock = pCurBlock.pschild;
                    }
                }
            }
			return pBefore;
		}

		/// <summary>
		/// A floating bar never counts; otherwise the result is true when the bar is a direct child
		/// control of the panel.
		/// </summary>
		private bool FindBar(DockFloatControl pBar)
		{
			if(pBar.m_bFloating)
				return false;
			foreach(Control dkflctrl in m_hWnd.Controls)
			{
                if (dkflctrl == pBar)
                    return true;
			}
			return false;
		}

		/// <summary>
		/// True when the root has no first child, that is, when the chain is a single leaf.
		/// </summary>
		private bool HasOneBar ()
		{
			if(m_pDockState.pfchild != null)
				return false;
			return true;
		}

		/// <summary>
		/// Sums GetMinLength over [iBegin, iEnd). Minimums 30, 45 and 60 total 135, and an empty
		/// range gives 0.
		/// </summary>
		private int GetMinTotal(CArrayPtr barlist,int iBegin ,int iEnd)
		{
			int iMinTotal = 0;
			int iMin = 0;
			for(int i = iBegin; i <iEnd;i++)
			{

                LocationInfo pInfo = (LocationInfo)barlist.m_ppPtr[i];
				((DockFloatToolMenuBar)pInfo.pbar).GetMinLength(ref iMin);
				iMinTotal += iMin;
			}
			return iMinTotal;
		}

		/// <summary>
		/// Appends the entries from ibegin on into orderlist, sorted by ascending m_iOrder through
		/// insertion. Each entry goes before the first one with a larger order, so equal orders
		/// keep list order; 5, 2, 7 gives 2, 5, 7. orderlist is not cleared first and shares the
		/// LocationInfo objects, so iadjust changes show through both lists.
		/// </summary>
		private void GetOrderList(CArrayPtr barlist,int ibegin,CArrayPtr orderlist)
		{
			int icount = barlist.GetCount();
			for(int i = ibegin;i< icount;i++)
			{
				int iOrderCount = orderlist.GetCount();
				LocationInfo pItemInfo = (LocationInfo)barlist.m_ppPtr[i];
				bool bAdd = false;
				for(int j = 0;j< iOrderCount;j++)
				{
                    LocationInfo pCompareInfo = (LocationInfo)orderlist.m_ppPtr[j];
                    if (((DockFloatToolMenuBar)pItemInfo.pbar).m_iOrder < ((DockFloatToolMenuBar)pCompareInfo.pbar).m_iOrder)
                    {
						orderlist.AddAt(pItemInfo,j);
						bAdd = true;
						break;
					}
				}
				if(! bAdd)
				{
					orderlist.AddTail(pItemInfo);
				}
			}
		}

		/// <summary>
		/// Spreads shValue over the bars' iadjust lengths, then places barlist[iBeginBar, iEndBar)
		/// from iBeginPos and returns the needed thickness in ineedwh. Growth goes first to bars
		/// below m_iRefLen, highest order first, then up to each bar's maximum. Shrinking goes
		/// first to bars above m_iRefLen, lowest order first, then down to each bar's minimum. Any
		/// amount left beyond those limits is dropped.
		/// </summary>
		public void PrepareExpandOrShrink(CArrayPtr barlist, int iBeginPos,int iBeginBar, int iEndBar, CArrayPtr orderlist,
            short shValue, bool btopbottom, int itotal, int isecoffset, ref int ineedwh)
		{
			int iCount = orderlist.GetCount();
			DockFloatToolMenuBar pBar = null;
			int iMax = 0;
			int iValue= shValue;
			if(iValue < 0)
				iValue = - iValue;
			int iPos = 0;
			if(shValue >= 0)
			{
				iPos = iCount - 1;
			}
			// With shValue 30, bar B (order 2) at 90 with reference 100 grows to 100, leaving 20.
			// Bar A (order 1) at 50 with reference 70 then takes the 20 and reaches 70.
			if (shValue > 0)
			{
				for(int i = iCount - 1; i >= 0; i--)
				{
					LocationInfo pInfo = (LocationInfo)orderlist.m_ppPtr[i];
					pBar = (DockFloatToolMenuBar)pInfo.pbar;
					if(pInfo.iadjust < pBar.m_iRefLen)
					{
						if(iValue + pInfo.iadjust > pBar.m_iRefLen)
						{
							iValue = iValue + pInfo.iadjust - pBar.m_iRefLen;
							pInfo.iadjust = pBar.m_iRefLen;
						}
						else
						{
							pInfo.iadjust += iValue;
							iValue = 0;
							break;
						}
					}
				}
			}
			else
			{
				for(int i = 0;i< iCount;i++)
				{
					LocationInfo pInfo = (LocationInfo)orderlist.m_ppPtr[i];
					pBar = (DockFloatToolMenuBar)pInfo.pbar;
					if(pInfo.iadjust > pBar.m_iRefLen)
					{
						if(pInfo.iadjust - iValue < pBar.m_iRefLen)
						{
							iValue -= pInfo.iadjust - pBar.m_iRefLen;
							pInfo.iadjust = pBar.m_iRefLen;
						}
						else
						{
							pInfo.iadjust -= iValue;
							iValue = 0;
							break;
						}
					}
				}
			}
			// The second pass starts from the same end as the first, high orders when growing and
			// low orders when shrinking, and stops once nothing is left.
			for(int i = 0; i< iCount && iValue > 0; i++)
			{
                LocationInfo pInfo = (LocationInfo)orderlist.m_ppPtr[iPos];
				pBar = (DockFloatToolMenuBar)pInfo.pbar;
				if(shValue >= 0)
				{
					pBar.GetMaxLength(btopbottom,ref iMax);
					if(btopbottom && pInfo.iadjust < iMax)
					{
						if(iMax - pInfo.iadjust>=iValue)
						{
							pInfo.iadjust += iValue;
							break;
						}
						iValue -= iMax - pInfo.iadjust;
						pInfo.iadjust = iMax;
					}
					else if(!btopbottom && pInfo.iadjust < iMax)
					{
						if(iMax - pInfo.iadjust>=iValue)
						{
							pInfo.iadjust += iValue;
							break;
						}
						iValue -= iMax - pInfo.iadjust;
						pInfo.iadjust = iMax;
					}
				}
				else
				{
					pBar.GetMinLength(ref iMax);
					if(btopbottom && pInfo.iadjust > iMax)
					{
						if(pInfo.iadjust - iMax >= iValue)
						{
							pInfo.iadjust = pInfo.iadjust - iValue;
							break;
						}
						iValue -= pInfo.iadjust - iMax;
						pInfo.iadjust = iMax;
					}
					else if(!btopbottom && pInfo.iadjust > iMax)
					{
						if(pInfo.iadjust - iMax >=iValue)
						{
							pInfo.iadjust = pInfo.iadjust - iValue;
							break;
						}
						iValue -= pInfo.iadjust - iMax;
						pInfo.iadjust = iMax;

					}
				}
				if(shValue >= 0)
					iPos--;
				else
					iPos++;

			}
			int iChange;
			int iSecOrIndex = iBeginPos;
			// ineedwh restarts at 0, so any value passed in is ignored.
			ineedwh = 0;
			for(int i = iBeginBar;i< iEndBar;i++)
			{
                LocationInfo pInfo = (LocationInfo)barlist.m_ppPtr[i];
				iChange = pInfo.iadjust;
				pBar = (DockFloatToolMenuBar)pInfo.pbar;
				Size szModified;
				szModified = new Size();
				// Each bar's thickness is at least the largest thickness seen so far.
				// RefreshPopupButtons gets the cross offset, position, planned size and room left
				// after the bar, and the size it returns sets the advance.
				if(btopbottom)
				{
					szModified.Height = pInfo.size.Height;
					if(szModified.Height < ineedwh)
					{
						szModified.Height = ineedwh;
					}
					szModified.Width = iChange;
				}
				else
				{
					szModified.Height = iChange;
					szModified.Width = pInfo.size.Width;
					if(szModified.Width < ineedwh)
					{
						szModified.Width = ineedwh;
					}
				}
				((CDFToolMenuInternal)(pBar.m_DFInternal)).RefreshPopupButtons(isecoffset, iSecOrIndex,ref szModified, itotal,
					itotal - iSecOrIndex - iChange);
				if(btopbottom)
				{
					if(szModified.Height > ineedwh)
					{
						ineedwh = szModified.Height;
					}
					iSecOrIndex += szModified.Width;
				}
				else
				{
					iSecOrIndex += szModified.Height;
					if(szModified.Width > ineedwh)
					{
						ineedwh = szModified.Width;
					}
				}
			}
			for(int i = iBeginBar;i< iEndBar;i++)
			{
                LocationInfo pInfo = (LocationInfo)barlist.m_ppPtr[i];
				pBar = (DockFloatToolMenuBar)pInfo.pbar;
				// All placed bars take the common thickness.
				pBar.ReAdjustHW(btopbottom,isecoffset,ineedwh);
			}
		}

        /// <summary>
        /// Wraps bars into rows by minimum length, fits the last row with PrepareExpandOrShrink,
        /// resizes the section to the rows' total thickness, and returns the change in iSecChange.
        /// With a single row, the bars start from their current on-screen sizes. A section without
        /// area returns at once with a change of 0.
        /// </summary>
        public void ShrinkBlockInExpandedMode(CArrayPtr barlist, short shValue, ref int iSecChange)
		{
			iSecChange = 0;
			if(m_rc.Width <= 0 || m_rc.Height <= 0)
			{
				return;
			}
			int iCount = barlist.GetCount();
			CArrayPtr pOrderList = new CArrayPtr();
			GetOrderList(barlist,0,pOrderList);
			Rectangle rcSelf = new Rectangle();
			bool btopbottom;
			if(m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_TOP ||
				m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_BOTTOM)
			{
				btopbottom = true;
			}
			else
			{
				btopbottom = false;
			}
			int iPos = 0;
			Size szModified;
			szModified = new Size();
			int iTotal;
			if(btopbottom )
			{
				szModified.Height = m_rc.Height;
				iTotal = m_rc.Width;
			}
			else
			{
				iTotal = m_rc.Height;
				szModified.Width = m_rc.Width;
			}
			int iMin = 0;
			int iTotalMin = 0 ;
			int iSubSecCount = 0;
			int iSubHW = 0;

			int[] iRowMax = new int[iCount];
			int iHW = 0;
			for (int i = 0; i < iCount; i++)
			{
                LocationInfo pInfo = (LocationInfo)barlist.m_ppPtr[i];
				((DockFloatToolMenuBar)pInfo.pbar).GetMinLength(ref iMin);
				// Wrapping is greedy. With length 300 and minimums 120, 100 and 150, the third bar
				// would bring the row to 370, so it opens row 1, and the second bar absorbs the
				// spare 80 to become 180. A first bar longer than the section stays in row 0.
				if (iTotalMin + iMin > iTotal)
				{
					if(i >= 1)
					{
						LocationInfo pInfoTmp = (LocationInfo)barlist.m_ppPtr[i-1];
						if(iTotal >= iTotalMin)
						{
							pInfoTmp.iadjust = iTotal - iTotalMin + pInfoTmp.iadjust;
						}
					}
					iTotalMin = 0;
                    if(iSubHW > 0)
						iSubSecCount ++;
					iSubHW = 0;
				}
				iSubHW += 1;
				pInfo.iadjust = iMin;
				pInfo.isubindex = iSubSecCount;
				((DockFloatToolMenuBar)pInfo.pbar).GetMinDockHW(btopbottom,ref iHW);
				// A row's thickness is the largest minimum dock thickness among its bars.
				if(iHW > iRowMax[iSubSecCount])
					iRowMax[iSubSecCount] = iHW;
				iTotalMin += iMin;
			}
			// The counter held the last row's index and now becomes the row count. iRowMax has one
			// slot per bar, which is enough because rows never outnumber bars.
			iSubSecCount++;
			
			m_iSubSecHW = new int[iSubSecCount];

			iSubHW = 0;
			// Rows before the last take their thickness from iRowMax; the last row's thickness
			// comes from the fitting pass below.
			for(int i = 0;i< iSubSecCount - 1;i++)
			{
				m_iSubSecHW[i] = iRowMax[i];
				iSubHW += iRowMax[i];
			}
			int iResultL = 0;
			int iResultT = 0;

			if(iSubSecCount > 1)
			{
				// Earlier rows are placed at their iadjust lengths only when shValue is negative.
				// Otherwise iResultT stays 0, and every bar goes through the final fitting pass at
				// cross offset 0.
				if(shValue < 0)
				{
					for(int j = 0;j < iSubSecCount - 1;j++)
					{
						iPos = 0;
						if(btopbottom)
							szModified.Height = m_iSubSecHW[j];
						else
							szModified.Width = m_iSubSecHW[j];
						int i;
						for( i = iResultT;i< iCount; i++)
						{
							LocationInfo pItemInfo = (LocationInfo)barlist.m_ppPtr[i];
							if(pItemInfo.isubindex != j)
							{
								break;
							}
							DockFloatToolMenuBar pBar = (DockFloatToolMenuBar)pItemInfo.pbar;
							if(btopbottom)
								szModified.Width = pItemInfo.iadjust;
							else
								szModified.Height = pItemInfo.iadjust;
                            ((CDFToolMenuInternal)(pBar.m_DFInternal)).RefreshPopupButtons(iResultL, iPos,
                                ref szModified, iTotal, iTotal - iPos - pItemInfo.iadjust);
							// The next bar in the row starts where this one ends.
							if(btopbottom)
								iPos += szModified.Width;
							else
								iPos += szModified.Height;
						}
						// The next row starts past this one's thickness, and iResultT ends at the
						// first bar of the last row.
						iResultL += m_iSubSecHW[j];
						iResultT = i;

					}
				}

                // The last row's gap is recomputed from its own lengths, and its order list is
                // rebuilt from that row alone.
                iTotalMin = 0;
				for(int i = iResultT;i< iCount;i++)
				{
					LocationInfo pInfo = (LocationInfo)barlist.m_ppPtr[i];
					if(btopbottom)
						pInfo.size.Width = pInfo.iadjust;
					else
						pInfo.size.Height = pInfo.iadjust;
					iTotalMin += pInfo.iadjust ;
				}
				if(btopbottom)
				{
					shValue = (short)(m_rc.Width - iTotalMin);
				}
				else
					shValue = (short)(m_rc.Height - iTotalMin);
				pOrderList.Reset();
				GetOrderList(barlist,iResultT,pOrderList);
				iCount = pOrderList.GetCount();
				m_iCurSubSecCount = iSubSecCount;
			}
			else
			{
				iResultL = 0;
				iResultT = 0;
				// A single row keeps shValue as passed, and its bars start from their current
				// screen sizes.
				for (int i = 0; i < iCount; i++) 
				{
					LocationInfo pInfo = (LocationInfo)barlist.m_ppPtr[i];
					DockFloatToolMenuBar pBar = (DockFloatToolMenuBar)pInfo.pbar;
					CBaseFrame.GetWindowRect(pBar,ref rcSelf);
					pInfo.size.Width = rcSelf.Width;
					pInfo.size.Height = rcSelf.Height;
					
					pInfo.iadjust  = btopbottom ? rcSelf.Width : rcSelf.Height;
				}
			}
			int iNeedHW = 0;
			PrepareExpandOrShrink(barlist,0,iResultT,barlist.GetCount(),pOrderList,shValue,btopbottom,iTotal,iResultL,ref iNeedHW);
			// The last slot receives the fitted row's thickness, completing the total in iSubHW.
			m_iSubSecHW[iSubSecCount - 1] = iNeedHW;
			iSubHW += iNeedHW;
			
			// Rows 24 and 26 thick in a 24-high top section give iSecChange 26. A top section
			// keeps its Y and grows in height; a bottom section also moves up by 26.
			if(btopbottom)
				iSecChange = iSubHW - m_rc.Height;
			else
				iSecChange = iSubHW - m_rc.Width;
			if(iSecChange != 0)
			{
				if(m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT)
					m_rc.Width += iSecChange;
				else if(m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_RIGHT)
				{
					m_rc.X -= iSecChange;
					m_rc.Width += iSecChange;
				}
				else if(m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_TOP)
				{
					m_rc.Height += iSecChange;
				}
				else if(m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_BOTTOM)
				{
					m_rc.Y -= iSecChange;
					m_rc.Height += iSecChange;
				}
				m_hWnd.Bounds = m_rc;
				m_iCurSubSecCount = iSubSecCount;
			}
		}

		/// <summary>
		/// Totals the bars' on-screen lengths and reports popup mode. The scan stops at the first
		/// bar with m_bHasPopup, setting bexp, or at the first bar whose far edge passes the
		/// section length, which sets iindex and puts its leading edge in imove. Later bars are
		/// still added, so itotalhw covers every bar. Otherwise iindex and imove keep the caller's
		/// values.
		/// </summary>
		internal void CheckHasPopup(bool btopbottom, CArrayPtr barlist,ref bool bexp, ref int itotalhw, ref int iindex,ref int imove)
		{
			bexp = false;
			itotalhw = 0;
			int i;
			int icount = barlist.GetCount();
			LocationInfo pInfo;
			Rectangle rcTmp = new Rectangle();
			for(i = 0;i< icount;i++)
			{
				pInfo = (LocationInfo)barlist.m_ppPtr[i];
				CBaseFrame.GetWindowRect(pInfo.pbar,ref rcTmp);
				if(btopbottom)
				{
					itotalhw += rcTmp.Width;
				}
				else
				{
					itotalhw += rcTmp.Height;
				}

                if (((DockFloatToolMenuBar)pInfo.pbar).m_bHasPopup)
				{
					bexp = true;
					break;
                }
				// The overflow test works in panel coordinates, hence the conversion.
				rcTmp = m_hWnd.RectangleToClient(rcTmp);
				//条子本身有没超界的可能
				if(btopbottom && rcTmp.Right > m_rc.Width)
				{
					iindex = i;
					imove = rcTmp.Left;
					break;
				}
				if(!btopbottom && rcTmp.Bottom > m_rc.Height)
				{
					iindex = i;
					imove = rcTmp.Top ;
					break;
				}
			}
			for(int j = i + 1;j< icount;j++)
			{
				pInfo = (LocationInfo)barlist.m_ppPtr[j];
				CBaseFrame.GetWindowRect(pInfo.pbar,ref rcTmp);
				if(btopbottom)
				{
					itotalhw += rcTmp.Width;
				}
				else
				{
					itotalhw += rcTmp.Height;
				}
			}
		}

		/// <summary>
		/// Re-fits the bars after m_rc has changed. Wrapping stays in force while a bar has popups
		/// or the bars occupy several rows, and it starts when their current total overflows;
		/// otherwise one row is laid out. iChange receives the thickness change only on the
		/// wrapping path, because the one-row path calls ReAdjustSec itself.
		/// </summary>
		public override void ShrinkBlock(CBaseFrame pFrame, byte btMove, ref int iChange)
		{
			// The panel is snapped to m_rc first, so later client-coordinate checks use the new
			// bounds.
			m_hWnd.Bounds = m_rc;
			CArrayPtr pBarList = new CArrayPtr();
			GetLocationInfo(pBarList,null);
			int iIndex = -1,iMove = 0;
			bool bTopBottom;
			if(m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_TOP ||
				m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_BOTTOM)
			{
				bTopBottom = true;
			}
			else
			{
				bTopBottom = false;
			}
			bool bExpanded = false;
			int iTotalHW = 0;
			CheckHasPopup( bTopBottom,pBarList,ref bExpanded,ref iTotalHW,ref iIndex,ref iMove);
			short shValue;
			// The gap between the section length and the bars' current total, such as 400 - 430 =
			// -30, means the bars must shrink.
			if(bTopBottom)
				shValue = (short)(m_rc.Width - iTotalHW);
			else
				shValue = (short)(m_rc.Height - iTotalHW);
			if(bExpanded  || m_iCurSubSecCount > 1)
			{
				ShrinkBlockInExpandedMode(pBarList,shValue,ref iChange);
			}
			else
			{
				if((bTopBottom && iTotalHW > m_rc.Width) || (!bTopBottom && iTotalHW > m_rc.Height))
				{
					ShrinkBlockInExpandedMode(pBarList,shValue,ref iChange);
				}
				else
					RelayoutUnExpanded(null,0,pBarList,bTopBottom);
			}
		}

		/// <summary>
		/// Shifts a visible panel by iMove away from its docked edge while keeping its size. Left
		/// sections move right, right sections left, top sections down and bottom sections up, all
		/// in the frame user control's client coordinates.
		/// </summary>
		public override void MoveBlock( CBaseFrame pFrame , int iMove ,byte btDockStyle )
		{
			if(m_bVisible == true)
			{
				Point pt;
				pt = new Point();
				Rectangle rc;
				rc = new Rectangle();
				CBaseFrame.GetWindowRect(m_hWnd,ref rc);
				rc = pFrame.m_UserControl.RectangleToClient(rc);
				pt.X =rc.Left;
				pt.Y = rc.Top;
				if(btDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT ||
					btDockStyle == DockFloatControl.IDW_DOCKBAR_RIGHT)
				{
					if(btDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT)
						pt.X = rc.Left + iMove;
					else
						pt.X = rc.Left - iMove;
				}
				else
				{
					pt.X = rc.Left;
					if(btDockStyle == DockFloatControl.IDW_DOCKBAR_TOP)
						pt.Y = rc.Top + iMove;
					else
						pt.Y = rc.Top - iMove;
				}
				Rectangle rectHelp;
				rectHelp = new Rectangle();
				rectHelp.X = pt.X;
				rectHelp.Y = pt.Y;
				rectHelp.Width = rc.Width;
				rectHelp.Height = rc.Height;
				m_hWnd.Bounds = rectHelp;
			}
		}
	}
}
