/*
 * Lays out the container's docked windows. There are four stacks of sections, one per side; each
 * section holds a tree of blocks whose leaves hold bars. Optional pin sections sit among them, and
 * the central leftover rectangle goes to a fill control such as the MDI client. Docking paths add
 * a section, renumber later sections and repoint neighbour references in the perpendicular stacks,
 * then call MoveSection. MoveSection places the section, pushes later sections outward with
 * MoveSectionsInStack, refits perpendicular stacks with ShrinkSecs and ends in AdjustLeftOver.
 * Removal reverses these steps. CanDock and its helpers only choose a target from a mouse point.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace SOLVETOR.DockFloatNet{
internal partial class CBaseFrame {
	
	/// <summary>
	/// Places the container's own WinForms-docked children by hand. Top ones stack down from the
	/// client top at full width, bottom ones stack up from the bottom, and left and right ones fill
	/// the height between. Example in a 400-high client: Top controls 20 and 30 high get Y 0 and
	/// 20, so y ends at 50. A 25-high Bottom control gets Y 375. A Left control then gets Y 50 and
	/// height 400-50-25=325. Within a side, Controls collection order decides the sequence.
	/// </summary>
	public void AdjustOtherControls() {

		Rectangle rc=m_UserControl.ClientRectangle;

		// Bucket order is left, top, right, bottom, the same index order GetForeignHW uses for
		// m_iForeignWndHW.
		CArrayPtr[] ptaArray=new CArrayPtr[4];
		int i;
		for(i=0;i<4;i++) {
			ptaArray[i]=new CArrayPtr();
		}
		foreach(Control com in m_UserControl.Controls) {	
			if(com.Dock==DockStyle.Left) ptaArray[0].AddTail(com);
			else if(com.Dock==DockStyle.Top) ptaArray[1].AddTail(com);
			else if(com.Dock==DockStyle.Right) ptaArray[2].AddTail(com);
			else if(com.Dock==DockStyle.Bottom) ptaArray[3].AddTail(com);
		}
		// Top and bottom controls are placed first, because their total heights y and yBottom
		// bound the band that left and right controls must fill.
		int y=0;
		int iSize=ptaArray[1].GetCount();
		for(i=0;i<iSize;i++) {
			Control wnd=(Control)ptaArray[1].m_ppPtr[i];
			wnd.Bounds=new System.Drawing.Rectangle(rc.X,rc.Y+y,rc.Width,wnd.Height);
			y+=wnd.Height;
		}
		iSize=ptaArray[3].GetCount();
		int yBottom=0;
		for(i=0;i<iSize;i++) {
			Control wnd=(Control)ptaArray[3].m_ppPtr[i];
			wnd.Bounds=new System.Drawing.Rectangle(rc.X,rc.Bottom-wnd.Height-yBottom,rc.Width,wnd.Height);
			yBottom+=wnd.Height;
		}
		// x counts the width already used by left controls from the left edge. The right pass
		// below reuses it from the right edge.
		int x=0;
		iSize=ptaArray[0].GetCount();
		for(i=0;i<iSize;i++) {
			Control wnd=(Control)ptaArray[0].m_ppPtr[i];
			wnd.Bounds=new System.Drawing.Rectangle(rc.X+x,rc.Y+y,wnd.Width,rc.Height-y-yBottom);
			x+=wnd.Width;
		}
		x=0;
		iSize=ptaArray[2].GetCount();
		for(i=0;i<iSize;i++) {
			Control wnd=(Control)ptaArray[2].m_ppPtr[i];
			// Only the right-docked pass skips invisible controls; hidden controls on the other
			// sides still receive bounds and take up space.
			if(wnd.Visible) {
				wnd.Bounds=new System.Drawing.Rectangle(rc.Right-x-wnd.Width,rc.Y+y,wnd.Width,rc.Height-y-yBottom);
				x+=wnd.Width;
			}
		}
	}
	/// <summary>
	/// Reacts to WinForms-docked controls that are not dock bars growing, shrinking or hiding. For
	/// each side whose summed thickness differs from the cached m_iForeignWndHW value, it stores
	/// the new value and shifts that whole stack from index 0 by the difference. It then refits the
	/// two perpendicular stacks over the full range -32767..32767. Example: a Top strip grows from
	/// 0 to 24 pixels, so the top stack moves by 24 and the left and right stacks are shrunk
	/// against the new top edge.
	/// </summary>
	public void Relayout() {
		int[] foreignArray=new int[4];
		GetForeignHW(foreignArray,true);
		// Nothing is touched when no side changed, so calling this on every size event is cheap.
		if(foreignArray[1]-m_iForeignWndHW[1]!=0||
		foreignArray[0]-m_iForeignWndHW[0]!=0||
		foreignArray[2]-m_iForeignWndHW[2]!=0||
		foreignArray[3]-m_iForeignWndHW[3]!=0) {
			// Top/bottom changes and left/right changes are handled as separate groups. Each group
			// refits its perpendicular pair once, even when both of its sides changed.
			if(foreignArray[1]-m_iForeignWndHW[1]!=0||foreignArray[3]-m_iForeignWndHW[3]!=0) {
				int iDif;
				if(foreignArray[1]-m_iForeignWndHW[1]!=0) {
					iDif=foreignArray[1]-m_iForeignWndHW[1];
					m_iForeignWndHW[1]=foreignArray[1];
					MoveSectionsInStack(DockFloatControl.IDW_DOCKBAR_TOP,0,iDif);
				}
				if(foreignArray[3]-m_iForeignWndHW[3]!=0) {
					iDif=foreignArray[3]-m_iForeignWndHW[3];
					m_iForeignWndHW[3]=foreignArray[3];
					MoveSectionsInStack(DockFloatControl.IDW_DOCKBAR_BOTTOM,0,iDif);
				}
				// The cache is updated before this refit because GetStackLimit and
				// GetStackDisplayHW read m_iForeignWndHW for the outer edge of every stack.
				ShrinkSecs(DockFloatControl.IDW_DOCKBAR_LEFT,-32767,32767);
				ShrinkSecs(DockFloatControl.IDW_DOCKBAR_RIGHT,-32767,32767);

			}
			if(foreignArray[0]-m_iForeignWndHW[0]!=0||foreignArray[2]-m_iForeignWndHW[2]!=0) {
				int iDif;
				if(foreignArray[0]-m_iForeignWndHW[0]!=0) {
					iDif=foreignArray[0]-m_iForeignWndHW[0];
					m_iForeignWndHW[0]=foreignArray[0];
					MoveSectionsInStack(DockFloatControl.IDW_DOCKBAR_LEFT,0,iDif);
				}
				if(foreignArray[2]-m_iForeignWndHW[2]!=0) {
					iDif=foreignArray[2]-m_iForeignWndHW[2];
					m_iForeignWndHW[2]=foreignArray[2];
					MoveSectionsInStack(DockFloatControl.IDW_DOCKBAR_RIGHT,0,iDif);
				}
				ShrinkSecs(DockFloatControl.IDW_DOCKBAR_TOP,-32767,32767);
				ShrinkSecs(DockFloatControl.IDW_DOCKBAR_BOTTOM,-32767,32767);
			}
		}
				
	}
	/// <summary>
	/// Relayout must come first so the leftover rectangle computed by AdjustLeftOver starts from
	/// current foreign thicknesses.
	/// </summary>
	public void AdjustLayout() {
		this.Relayout();
		this.AdjustLeftOver();
	}
	private void SubTreeViewInMDI(int hWnd) {
	}
	private void UnSubTreeViewInMDI(int hWnd) {
	}

	private void SubTreeViews(int hTop) {
	}	
	/// <summary>
	/// Takes space back from docked sections when the leftover area has gone negative, iDif being
	/// the shortfall (negative means shrink). It walks btStyle's sections from the innermost (last)
	/// outward and takes from each visible section with m_iSecID 0 whatever it has above DOCKMINHW,
	/// through AdjustSections. The amounts go into iLTChg for left/top and iRBChg for right/bottom.
	/// Any remainder is passed once to the opposite stack (style+2) with its sign flipped. Example:
	/// iDif -50 and one left section with 30 spare gives iLTChg -30, then the right stack is asked
	/// for +20.
	/// </summary>
	public void Squeeze(byte btStyle,int iDif,ref int iLTChg,ref int iRBChg) {
		iLTChg=0;
		iRBChg=0;
		int idiff=iDif;
		int size;
		DOCKSECTION sec;
		int iSideLen;
		byte orgStyle=btStyle;
		while(idiff!=0) {
		size=m_ppDockStacks[orgStyle].m_DockSection.GetCount();
		for(int i=size-1;i>=0;i--) {
			sec=(DOCKSECTION)m_ppDockStacks[orgStyle].m_DockSection.m_ppPtr[i];
			// Spare size is measured across the stack: width for left/right sections, height for
			// top/bottom ones. A section already below DOCKMINHW yields a negative value and is
			// skipped.
			if((orgStyle==DockFloatControl.IDW_DOCKBAR_LEFT)||(orgStyle==DockFloatControl.IDW_DOCKBAR_RIGHT)) 
				iSideLen=sec.m_rc.Right-sec.m_rc.Left-Window32AndCst.DOCKMINHW;
			else iSideLen=sec.m_rc.Bottom-sec.m_rc.Top-Window32AndCst.DOCKMINHW;
			// Sections with a non-zero m_iSecID, such as toolbar rows, are never squeezed.
			if(sec.m_bVisible&&sec.m_iSecID==0&&iSideLen>=0) {
				if(iDif>0) {
					if(iSideLen>idiff) iSideLen=idiff;
				}	
				else	{
					// When shrinking, the take is capped at what is still owed and then made
					// negative. For the right or bottom stack the owed amount has already been
					// flipped positive, which AdjustSections treats as shrinking on those sides.
					if(iSideLen>=-idiff) iSideLen=-idiff;
					iSideLen=-iSideLen;
				}
				idiff-=iSideLen;
				AdjustSections(sec,iSideLen);
				if(( orgStyle==DockFloatControl.IDW_DOCKBAR_RIGHT)||(orgStyle==DockFloatControl.IDW_DOCKBAR_BOTTOM))
					iRBChg+=iSideLen;
				else iLTChg+=iSideLen;
			}
			if(idiff==0) break;
		}
		// Work stops after the right or bottom stack even if idiff is still non-zero, so the
		// caller's leftover may stay smaller than requested.
		if(orgStyle==DockFloatControl.IDW_DOCKBAR_RIGHT) break;
		else if(orgStyle==DockFloatControl.IDW_DOCKBAR_BOTTOM) return;
		orgStyle+=2;
		// The unmet part becomes the opposite stack's request with the sign reversed.
		iDif=-idiff;
		idiff=iDif;
		}
	}
	/// <summary>
	/// wParam and lParam carry the new client width and height. The method returns 1 on every path.
	/// </summary>
	public int OnSizeChanged(int wParam,int lParam) {
	
		// A minimized form is left alone, so restoring it finds the layout of its last normal
		// size.
		if(m_UserControl!=null&&m_UserControl is Form&&((Form)m_UserControl).WindowState==FormWindowState.Minimized) return 1;

		Relayout();
		int width=wParam;
		int height=lParam;

		// Zero cached size means the first size event: the size is only recorded, since the
		// sections have not been laid out against any earlier size.
		if(m_iCliWidth==0&&m_iCliHeight==0) {
			m_iCliWidth=width;
			m_iCliHeight=height;
			return 1;
		}
		// The right stack is moved by old minus new width, e.g. 800 to 760 passes 40. The top and
		// bottom stacks are then refit to the new width. The height block below does the same for
		// the bottom stack.
		if(m_iCliWidth!=width) {
			this.MoveSectionsInStack(DockFloatControl.IDW_DOCKBAR_RIGHT,0,m_iCliWidth-width);
			ShrinkSecs(DockFloatControl.IDW_DOCKBAR_TOP,-32767,32767);
			ShrinkSecs(DockFloatControl.IDW_DOCKBAR_BOTTOM,-32767,32767);
		}
		if(m_iCliHeight!=height) {
			this.MoveSectionsInStack(DockFloatControl.IDW_DOCKBAR_BOTTOM,0,m_iCliHeight-height);
			ShrinkSecs(DockFloatControl.IDW_DOCKBAR_LEFT,-32767,32767);
			ShrinkSecs(DockFloatControl.IDW_DOCKBAR_RIGHT,-32767,32767);
		}

		// The leftover is bounded by the innermost slider of each stack; see GetStackLimit.
		Rectangle rc=new System.Drawing.Rectangle(0,0,0,0);
		rc.X=GetStackLimit(DockFloatControl.IDW_DOCKBAR_LEFT,Window32AndCst.RIGHT_LIMIT);
		rc.Y=GetStackLimit(DockFloatControl.IDW_DOCKBAR_TOP,Window32AndCst.BOTTOM_LIMIT);
		rc.Width=GetStackLimit(DockFloatControl.IDW_DOCKBAR_RIGHT,Window32AndCst.LEFT_LIMIT)-rc.X;
		rc.Height=GetStackLimit(DockFloatControl.IDW_DOCKBAR_BOTTOM,Window32AndCst.TOP_LIMIT)-rc.Y;
		int iLTChg=0;
		int iRBChg=0;
		// Width or Height below zero means opposite stacks now overlap. Squeeze is asked for
		// exactly the negative width, and the change it reports moves X by the left shrink and
		// widens the rectangle by both.
		if( (rc.Right<rc.Left)) {
			Squeeze(DockFloatControl.IDW_DOCKBAR_LEFT,rc.Right-rc.Left,ref iLTChg,ref iRBChg);
			rc.X+=iLTChg;
			rc.Width+=iRBChg-iLTChg;
		}
		if((rc.Bottom<rc.Top)) {
			Squeeze(DockFloatControl.IDW_DOCKBAR_TOP,rc.Bottom-rc.Top,ref iLTChg,ref iRBChg);
			rc.Y+=iLTChg;
			rc.Height+=iRBChg-iLTChg;
		}
		// The size is cached only after all moves, because the moves above use the old cached
		// values for their deltas.
		m_iCliWidth=width;
		m_iCliHeight=height;
		m_rcLeftOver=rc;
		// Without a leftover control the rectangle is only stored; AdjustLeftOver may later adopt
		// an MdiClient.
		if(m_LeftOverControl!=null) {
			m_LeftOverControl.Bounds=rc;
			AdjustOtherControls();
		}
		return 1;
	}
	/// <summary>
	/// Marks every ancestor of a non-empty block as non-empty. CheckIfAllEmpty and MoveBlock test
	/// bempty on inner blocks, so a leaf that just received a bar must propagate upward. An empty
	/// block changes nothing.
	/// </summary>
	public void UpdateParent(CDockBlock pBlock) {
		if(!pBlock.bempty) {
			for(;pBlock!=null;pBlock=pBlock.pparent)
				pBlock.bempty=false;
		}
	}
	/// <summary>
	/// Finds a section by reference in one stack. Returns -1 when it is not there, which callers
	/// such as AddPin use as "append".
	/// </summary>
	public int GetSecIndex(int iDockStyle,DOCKSECTION pSec) {
		int iSize=m_ppDockStacks[iDockStyle].m_DockSection.GetCount();
		DOCKSECTION pTmpSec;
		for(int i=0;i<iSize;i++) {
			pTmpSec=(DOCKSECTION)m_ppDockStacks[iDockStyle].m_DockSection.m_ppPtr[i];
			if(pTmpSec==pSec) return i;
		}
		return -1;
	}
	/// <summary>
	/// Takes a bar out of this frame, optionally toward pNewDockFrame. A frame that does not dock
	/// many and is not general holds one bar, so the bar is reparented and this frame's window
	/// disposed at once. Otherwise the bar leaves its tab group. If that empties its block and the
	/// section reports it collapsed (AdjustBlock), the section's space is returned: later sections
	/// move back, perpendicular stacks refit and the leftover grows.
	/// </summary>
	public void RemoveDockBar(DockFloatControl pFloatDockBar,CBaseFrame pNewDockFrame) {
		if(!m_bDockMany&&!((CMiFrameWnd)this).m_bGeneral) {
			pFloatDockBar.m_bFloating=false;
			if(pNewDockFrame!=null) {
				pFloatDockBar.HideOrShow(false);
				pFloatDockBar.m_DFInternal.AddToParent(pNewDockFrame);
				if(!pFloatDockBar.m_bGeneric) ((DockFloatToolMenuBar)pFloatDockBar).Parking();
			} else {
				pFloatDockBar.HideOrShow(false);
				pFloatDockBar.SetParent(pFloatDockBar.m_pDockSite.GetComponent());
			}
			// Disposing the frame's control ends this floating frame; the bar's current frame is
			// cleared so nothing refers back to it.
			m_UserControl.Dispose();
			pFloatDockBar.m_pCurDockFrame=null;
			return;
		}

		// m_iCurSecIndex is used directly as an index below, so it must be a valid position in
		// this stack.
		if(m_ppDockStacks[pFloatDockBar.m_btCurDockStyle].m_DockSection.GetCount()<1) return;
		DOCKSECTION pfsec=(DOCKSECTION)m_ppDockStacks[pFloatDockBar.m_btCurDockStyle].
			m_DockSection.m_ppPtr[pFloatDockBar.m_iCurSecIndex];
		bool bAdjust=false;
		if(!pFloatDockBar.m_pCurBlock.bempty) {
			Rectangle rc=new Rectangle(0,0,0,0);
			// GetRemoveRect yields screen coordinates, converted here to the container's client
			// space.
			pfsec.GetRemoveRect(pFloatDockBar,ref rc);
			rc=m_UserControl.RectangleToClient(rc);
			bool bTabsLeft=pFloatDockBar.m_pCurBlock.RemoveFromTab(pFloatDockBar);
			// RemoveFromTab reports whether other tabs remain. Only when none do does the block
			// become empty and the section get a chance to collapse.
			if(!bTabsLeft) {
				pFloatDockBar.m_pCurBlock.bempty=true;
				bAdjust=pfsec.AdjustBlock(this,pFloatDockBar.m_pCurBlock,rc);
			}
			if(bAdjust) {
				// A zero-sized area means nothing was on screen, so no space has to be given back.
				if(rc.Left!=rc.Right||rc.Top!=rc.Bottom) {
					pfsec.removeSliderWnd();
					byte btSides;
					int iSizeChged;
					if((pFloatDockBar.m_btCurDockStyle==DockFloatControl.IDW_DOCKBAR_LEFT)||
						(pFloatDockBar.m_btCurDockStyle==DockFloatControl.IDW_DOCKBAR_RIGHT)) {	
						iSizeChged=rc.Width;
						btSides=DockFloatControl.IDW_DOCKBAR_TOP;
					} else {
						iSizeChged=rc.Height;
						btSides=DockFloatControl.IDW_DOCKBAR_LEFT;
						// For top and bottom stacks the span to refit runs horizontally. Copying
						// Left and Width into Y and Height lets the shared ShrinkSecs call below
						// read that span from rc.Top and rc.Bottom.
						rc.Y=rc.Left;
						rc.Height=rc.Width;
					}
					// Later sections are pulled inward by the freed size plus the slider, e.g. a
					// 150-wide left section with a 4-wide slider pulls them by -154.
					MoveSectionsInStack(pFloatDockBar.m_btCurDockStyle,pFloatDockBar.m_iCurSecIndex+1,
						-(iSizeChged+pfsec.GetWH()));
					if((pFloatDockBar.m_btCurDockStyle==DockFloatControl.IDW_DOCKBAR_RIGHT)||
						(pFloatDockBar.m_btCurDockStyle==DockFloatControl.IDW_DOCKBAR_BOTTOM))
						iSizeChged+=pfsec.GetWH();
					else iSizeChged=-(iSizeChged+pfsec.GetWH());
					// Adding 2 to a left or top style gives the opposite side, so these two calls
					// refit both perpendicular stacks over the freed span.
					ShrinkSecs(btSides,rc.Top,rc.Bottom);
					ShrinkSecs(btSides+2,rc.Top,rc.Bottom);
					this.AdjustLeftOver();
				}
			}
		}
		// Frames that do not dock many hand the bar on here, either into the new frame or back
		// onto its dock site, and then run the after-removal and destroy-check hooks.
		if(!m_bDockMany) {
			pFloatDockBar.m_bFloating=false;
			if(pNewDockFrame!=null) {
				pFloatDockBar.m_bRun=true;
				pFloatDockBar.HideOrShow(false);
				pFloatDockBar.m_DFInternal.AddToParent(pNewDockFrame);
			} else {
				pFloatDockBar.m_bRun=true;
				pFloatDockBar.HideOrShow(false);
				
				pFloatDockBar.SetParent(pFloatDockBar.m_pDockSite.m_UserControl);
			}
			AfterRemoveDockBar(pFloatDockBar);
			CheckDestroyFrame();
		}

		// Saved placement is dropped for good when the bar is redocked in this same frame, or when
		// it moves between two frames that both do not dock many.
		if((pNewDockFrame==this)||(pNewDockFrame!=null&&(!pNewDockFrame.m_bDockMany)&&!m_bDockMany)) 
			PermRemove(pFloatDockBar);
		// Pin rows are laid out again only if the section actually collapsed in a frame that docks
		// many.
		if(bAdjust&&m_bDockMany) RelayoutPins(pFloatDockBar.m_btCurDockStyle);


	}
	/// <summary>
	/// Removes a bar, or when pFloatDockBar is null the saved entry named szToken, from a block's
	/// tabs for good. If tabs remain, only the bar's block link is cleared. If the whole section is
	/// now empty it leaves the stack: later sections are renumbered and perpendicular sections that
	/// named it as a neighbour are repointed to the section before it, or null when it was first.
	/// </summary>
	public void PermRemove(CDockBlock pBlock,DockFloatControl pFloatDockBar,
		string szToken,byte btDockStyle,int iSecIndex) {
		// A negative index means the block was never given a section, so there is nothing to
		// remove.
		if(iSecIndex<0) return;
		CDockBlock pRemoveBlk=pBlock;
		if(pRemoveBlk==null) return;
		DOCKSECTION pfsec=(DOCKSECTION)m_ppDockStacks[btDockStyle].m_DockSection.m_ppPtr[iSecIndex];
		int bValid;
		if(pFloatDockBar!=null) bValid=pBlock.PermRemoveFromTab(pFloatDockBar);
		else bValid=pBlock.PermRemoveFromTab(szToken);
		// A positive result means other tabs still live in the block, so the section and stack
		// stay as they are.
		if(bValid>0) {
			if(pFloatDockBar!=null)	pFloatDockBar.m_pCurBlock=null;
			return;
		}
		bool bAdjust=pfsec.PermRemove(pRemoveBlk);	
		if(pFloatDockBar!=null) pFloatDockBar.m_pCurBlock=null;
		if(bAdjust) {
			// A drag in progress may target a later section on the same side. Removing this one
			// shifts that target down, e.g. from section 3 to 2 when section 1 goes. The index -1,
			// meaning "append", is left alone.
			if(pFloatDockBar!=null&&szToken==null&&pFloatDockBar.m_btCurDockStyle==pFloatDockBar.m_pTmpContext.m_btDockStyle&&pFloatDockBar.m_iCurSecIndex<pFloatDockBar.m_pTmpContext.m_iSecIndex&&pFloatDockBar.m_pTmpContext.m_iSecIndex!=-1) {
				pFloatDockBar.m_pTmpContext.m_iSecIndex--;
			}
			((DOCKSECTION)m_ppDockStacks[btDockStyle].m_DockSection.m_ppPtr[iSecIndex]).m_pDockState=null;
			// Every section after the removed one now sits one index lower, so the indices cached
			// in their bars are rewritten.
			m_ppDockStacks[btDockStyle].m_DockSection.RemoveAt(iSecIndex);
			DOCKSECTION secTmp;
			int i;
			for(i=iSecIndex;i<m_ppDockStacks[btDockStyle].m_DockSection.GetCount();i++) {
				secTmp=(DOCKSECTION)m_ppDockStacks[btDockStyle].m_DockSection.m_ppPtr[i];
				SetSecIndex(secTmp.m_pDockState,i);
			}
			DOCKSECTION pNext;
			// The section before the removed one takes over its role as neighbour; with no earlier
			// section, neighbours become null.
			if(iSecIndex==0) pNext=null;
			else pNext=(DOCKSECTION)m_ppDockStacks[btDockStyle].m_DockSection.m_ppPtr[iSecIndex-1];
			if((btDockStyle==DockFloatControl.IDW_DOCKBAR_LEFT)||(btDockStyle==DockFloatControl.IDW_DOCKBAR_RIGHT)) {
				RemoveNeiSec(DockFloatControl.IDW_DOCKBAR_TOP,pfsec,pNext);
				RemoveNeiSec(DockFloatControl.IDW_DOCKBAR_BOTTOM,pfsec,pNext);
			} else {
				RemoveNeiSec(DockFloatControl.IDW_DOCKBAR_LEFT,pfsec,pNext);
				RemoveNeiSec(DockFloatControl.IDW_DOCKBAR_RIGHT,pfsec,pNext);
			}
		}
	}
	/// <summary>
	/// Permanently removes the bar from the block and section it is recorded in.
	/// </summary>
	public virtual void PermRemove(DockFloatControl pFloatDockBar) {
		PermRemove(pFloatDockBar.m_pCurBlock,pFloatDockBar,null,pFloatDockBar.m_btCurDockStyle,
			pFloatDockBar.m_iCurSecIndex);
	}
	/// <summary>
	/// Writes a section index into every leaf of a block tree. A leaf's bar stores it as its
	/// current index if it is docked in this frame, or as its previous index if this was its
	/// previous frame. Must be run after any insertion or removal that shifts sections, since bars
	/// cache the index.
	/// </summary>
	public void SetSecIndex(CDockBlock pBlock,int iIndex) {
		if(pBlock==null) return;
		if(pBlock.pfchild!=null||pBlock.pschild!=null) {
			if(pBlock.pfchild!=null) SetSecIndex(pBlock.pfchild,iIndex);
			if(pBlock.pschild!=null)	SetSecIndex(pBlock.pschild,iIndex);
		} else {
			if(pBlock.pfloatdockbar!=null) {
				if(pBlock.pfloatdockbar.m_pCurDockFrame==this) 
					pBlock.pfloatdockbar.m_iCurSecIndex=iIndex;
				else if(pBlock.pfloatdockbar.m_pPreDockFrame==this) 
					pBlock.pfloatdockbar.m_iPreSecIndex=iIndex;
			}
			pBlock.SetSecIndex(iIndex,this);
		}
	}
	/// <summary>
	/// True only when every leaf in the tree is empty. The root itself counts as empty, so only its
	/// descendants decide. The search stops at the first occupied leaf.
	/// </summary>
	public bool CheckIfAllEmpty(CDockBlock pBlock) {
		bool bRt;
		if(pBlock.pfchild!=null) {
			bRt=CheckIfAllEmpty(pBlock.pfchild);
			if(!bRt) return bRt;
		}
		if(pBlock.pschild!=null) {
			bRt=CheckIfAllEmpty(pBlock.pschild);
			if(!bRt) return bRt;	
		}
		if(pBlock.pparent==null) return true;
		return pBlock.bempty;
	}
	/// <summary>
	/// Repoints every section of one stack whose left/top or right/bottom neighbour was pDockSec to
	/// pNextSec. Used when pDockSec leaves its own stack.
	/// </summary>
	public	void	RemoveNeiSec(byte	btDockStyle,DOCKSECTION pDockSec,DOCKSECTION pNextSec) {
	
		for(int i=0;i<m_ppDockStacks[btDockStyle].m_DockSection.GetCount();i++) {
			DOCKSECTION pSec=(DOCKSECTION)m_ppDockStacks[btDockStyle].m_DockSection.m_ppPtr[i];
			if(pSec.m_pLTSection==pDockSec) pSec.m_pLTSection=pNextSec;
			if(pSec.m_pRBSection==pDockSec) pSec.m_pRBSection=pNextSec;
		}
	}
	/// <summary>
	/// The last, innermost section of a stack, or null when the stack is empty. New appended
	/// sections use it as their perpendicular neighbour.
	/// </summary>
	public DOCKSECTION GetLastSection(int btDockStyle) {
		int iCount=m_ppDockStacks[btDockStyle].m_DockSection.GetCount();
		if(iCount==0) return null;
		else return (DOCKSECTION)m_ppDockStacks[btDockStyle].m_DockSection.m_ppPtr[iCount-1];
	}
	/// <summary>
	/// Docks a restored block tree. A root block gets a new section. Index -1 appends it and
	/// borders the innermost perpendicular sections; any other index inserts it and copies the
	/// neighbours of the section before it. A non-root block joins the existing section at
	/// btSecIndex. If that section held only empty blocks it is reshown and laid out like a new
	/// one; otherwise the block is added into the live layout by AddFDToBlock without MoveSection.
	/// </summary>
	public void DockControlBlock(CDockBlock pBlock,byte btDockStyle,int btSecIndex) {
		DOCKSECTION pDockSec=null;
		bool bNewSec=false;
		DOCKSECTION pLocSec=null;
		Rectangle rc=new Rectangle(0,0,0,0);
		bool bOldSec=true;

		if (pBlock.pparent == null)
		{
					pDockSec = new  DOCKSECTION();
					// Inserting at index 0 means the section is outermost, so it borders the frame
					// edge and has null neighbours.
					if (btSecIndex != -1)
					{		
						bNewSec = true;
						if (btSecIndex > 0) 
						{
							pLocSec= (DOCKSECTION)m_ppDockStacks[btDockStyle].m_DockSection.m_ppPtr[btSecIndex-1];
							pDockSec.m_pLTSection = pLocSec.m_pLTSection;
							pDockSec.m_pRBSection =  pLocSec.m_pRBSection;
						} 
						else {
							pDockSec.m_pLTSection =null;
							pDockSec.m_pRBSection =null; 
						}
					} 
					else
					{
						// An appended section is innermost, so it borders the last section of each
						// perpendicular stack.
						if (btDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT|| btDockStyle == DockFloatControl.IDW_DOCKBAR_RIGHT)	
						{
							pDockSec.m_pLTSection = GetLastSection(DockFloatControl.IDW_DOCKBAR_TOP);
							pDockSec.m_pRBSection = GetLastSection(DockFloatControl.IDW_DOCKBAR_BOTTOM);
						} 
						else 
						{
							pDockSec.m_pLTSection = GetLastSection(DockFloatControl.IDW_DOCKBAR_LEFT);
							pDockSec.m_pRBSection = GetLastSection(DockFloatControl.IDW_DOCKBAR_RIGHT);
						}
						// The insertion index is the current count; the insertion loop below
						// renumbers nothing after it.
						btSecIndex = (Byte)m_ppDockStacks[btDockStyle].m_DockSection.GetCount();
					}
					pDockSec.m_pDockState = pBlock;
					pDockSec.createSliderWnd(this,btDockStyle);
					rc.X=rc.Y=rc.Width=rc.Height=0;
					m_ppDockStacks[btDockStyle].m_DockSection.AddAt(pDockSec,btSecIndex);
					SetSecIndex(pBlock,btSecIndex);
					for(int i=btSecIndex+1;i<m_ppDockStacks[btDockStyle].m_DockSection.GetCount();i++) {
						DOCKSECTION pNextTemp=(DOCKSECTION)m_ppDockStacks[btDockStyle].m_DockSection.m_ppPtr[i];
						SetSecIndex(pNextTemp.m_pDockState,i);
					}
		} 
		else 
		{
					SetSecIndex(pBlock,btSecIndex);
					pDockSec = (DOCKSECTION)m_ppDockStacks[btDockStyle].m_DockSection.m_ppPtr[btSecIndex];
					// An all-empty section has no slider or live windows, so it needs a new slider
					// and a full MoveSection like a new one.
					if(pDockSec.CheckIfAllEmpty()) {
						pDockSec.createSliderWnd(this,btDockStyle);
						rc.X=rc.Y=rc.Width=rc.Height=0;
					} else {
						bOldSec=false;
					}
					pBlock.bempty=false;
					UpdateParent(pBlock);
					if(!bOldSec) {
						pDockSec.AddFDToBlock(this,pBlock);
					}
		}
		// A section inserted between others takes over the edge of the section before it, pLocSec.
		// Perpendicular sections whose neighbour was pLocSec, or null at index 0, now point to the
		// new section. Top and left stacks are referenced through left/top pointers, bottom and
		// right through right/bottom ones.
		if(bNewSec) {
			if(btDockStyle==DockFloatControl.IDW_DOCKBAR_BOTTOM) {
				ChangeNeibor(DockFloatControl.IDW_DOCKBAR_LEFT,pDockSec,pLocSec,false);
				ChangeNeibor(DockFloatControl.IDW_DOCKBAR_RIGHT,pDockSec,pLocSec,false);
			} else if(btDockStyle==DockFloatControl.IDW_DOCKBAR_TOP){			
				ChangeNeibor(DockFloatControl.IDW_DOCKBAR_LEFT,pDockSec,pLocSec,true);
				ChangeNeibor(DockFloatControl.IDW_DOCKBAR_RIGHT,pDockSec,pLocSec,true);
			} else if(btDockStyle==DockFloatControl.IDW_DOCKBAR_LEFT){
				ChangeNeibor(DockFloatControl.IDW_DOCKBAR_TOP,pDockSec,pLocSec,true);
				ChangeNeibor(DockFloatControl.IDW_DOCKBAR_BOTTOM,pDockSec,pLocSec,true);
			} else {
				ChangeNeibor(DockFloatControl.IDW_DOCKBAR_TOP,pDockSec,pLocSec,false);
				ChangeNeibor(DockFloatControl.IDW_DOCKBAR_BOTTOM,pDockSec,pLocSec,false);
			}
		}
		if(bOldSec)	{
			int neww;
			int newh;
			// A stored rectangle counts only when it has width and a non-negative Left. Otherwise
			// the shared DockFloatControl.m_sizeTmp gives the size.
			if(pDockSec.m_rc.Left!=pDockSec.m_rc.Right&&pDockSec.m_rc.Left>=0) {
				neww=pDockSec.m_rc.Width;
				newh=pDockSec.m_rc.Height;
			} else {
				neww=DockFloatControl.m_sizeTmp.Width;
				newh=DockFloatControl.m_sizeTmp.Height;
			}
			MoveSection(pDockSec,btDockStyle,btSecIndex,true,neww,newh,pBlock,true);
			if(m_bDockMany) RelayoutPins(btDockStyle);
		}
	}
	/// <summary>
	/// Hands the bar to the pin section on its current side. That pin section must exist.
	/// </summary>
	public void ShowPopupBar(DockFloatControl pBar) {
		m_ppPinSections[pBar.m_btCurDockStyle].PopupBar(pBar);
	}
	/// <summary>
	/// Every side that has a pin section is laid out again.
	/// </summary>
	public void RelayoutPins(byte btChangeDockStyle) {
		for(int i=0;i<4;i++) {
			if(m_ppPinSections[i]!=null) {
				m_ppPinSections[i].RelayoutPins();
			}
		}
	}
	/// <summary>
	/// Shows a bar as a pin on one side, creating or reshowing that side's pin section first. A new
	/// pin section goes at index 0 when bFirst. Otherwise it goes before the first general
	/// (m_iSecID 0) section and after toolbar rows, and is appended when only toolbar rows exist or
	/// the stack is empty. Example: stack [toolbar, toolbar, general] gives index 2; [toolbar,
	/// toolbar] gives -1, i.e. append.
	/// </summary>
	public void AddPin(byte btDockStyle,DockFloatControl pBar,bool bFirst) {
		int iSecIndex=-1;
		if(bFirst) iSecIndex=0;	
		if(m_ppPinSections[btDockStyle]==null) {
			int iSize=m_ppDockStacks[btDockStyle].m_DockSection.GetCount();
			for(int i=0;i<iSize;i++) {
				if(bFirst) {
					iSecIndex=0;
					break;
				}
				DOCKSECTION psec=(DOCKSECTION)m_ppDockStacks[btDockStyle].m_DockSection.m_ppPtr[i];
				if(psec.m_iSecID==0) {
					iSecIndex=i;
					break;
				}
				else if(psec.m_iSecID==1) {
					iSecIndex=i+1;
					if(iSecIndex==iSize) {
						iSecIndex=-1;
						break;
					}
				}
			}
		}
		// An existing pin section keeps its place; a hidden one is given its thickness again at
		// that index.
		if(m_ppPinSections[btDockStyle]!=null) {
			iSecIndex=GetSecIndex(btDockStyle,m_ppPinSections[btDockStyle]);
			if(!m_ppPinSections[btDockStyle].m_bVisible)
				AddPinSection(btDockStyle,iSecIndex,PINSECTIONWH);
		} else {
			AddPinSection(btDockStyle,iSecIndex,PINSECTIONWH);
		}
		m_ppPinSections[btDockStyle].AddPin(pBar);	
	}
	/// <summary>
	/// Rebuilds a side's pin section from scratch. The tabs are copied, the section removed, and
	/// each pin re-added with bFirst true, so the section returns at index 0 and the pins keep
	/// their copied order.
	/// </summary>
	public void AdjustPinSection(byte btDockStyle) {
		DOCKSECTION psec=m_ppPinSections[btDockStyle];
		if(psec==null) return;
		int iSize=0;
		CTabPosText[] tabArray=((CPinDOCKSECTION)psec).CopyTabs(ref iSize);
		// A null bar here makes RemovePin tear down the whole section.
		RemovePin(btDockStyle,null);
		for(int i=0;i<iSize;i++) AddPin(btDockStyle,tabArray[i].m_pBar,true);
	}
	/// <summary>
	/// Removes a pin; the section disappears once no pins remain. RemovePin on the section returns
	/// the count left. When it reaches zero, a visible section gives back its space the same way
	/// RemoveDockBar does. The section is then always taken out of the stack, later sections
	/// renumbered and neighbour references repointed.
	/// </summary>
	public void RemovePin(byte btDockStyle,DockFloatControl pBar) {
		DOCKSECTION psec=m_ppPinSections[btDockStyle];
		if(psec==null) return;
		int iSize=m_ppPinSections[btDockStyle].RemovePin(pBar);
		if(iSize>0) return;
		if(psec.m_bVisible) {
			Rectangle rc=new Rectangle(0,0,0,0);
			psec.GetRemoveRect(null,ref rc);
			rc=m_UserControl.RectangleToClient(rc);
			psec.removeSliderWnd();
			byte btSides;
			int iSizeChged;
			if((btDockStyle==DockFloatControl.IDW_DOCKBAR_LEFT)||
				(btDockStyle==DockFloatControl.IDW_DOCKBAR_RIGHT)) {	
				iSizeChged=rc.Width;
				btSides=DockFloatControl.IDW_DOCKBAR_TOP;
			} else {
				iSizeChged=rc.Height;
				btSides=DockFloatControl.IDW_DOCKBAR_LEFT;
				// For top and bottom pin sections the horizontal span is copied into Y and Height,
				// so ShrinkSecs below reads Left..Right as its limits.
				rc.Y=rc.Left;
				rc.Height=rc.Right-rc.Y;
			}
			int secIndex=GetSecIndex(btDockStyle,psec);
			MoveSectionsInStack(btDockStyle,secIndex+1,
				-(iSizeChged+psec.GetWH()));
			if((btDockStyle==DockFloatControl.IDW_DOCKBAR_RIGHT)||
				(btDockStyle==DockFloatControl.IDW_DOCKBAR_BOTTOM))
				iSizeChged+=psec.GetWH();
			else iSizeChged=-(iSizeChged+psec.GetWH());

			ShrinkSecs(btSides,rc.Top,rc.Bottom);
			ShrinkSecs(btSides+2,rc.Top,rc.Bottom);
			this.AdjustLeftOver();
			psec.m_bVisible=false;
		}
		int isecindex=GetSecIndex(btDockStyle,psec);

		DOCKSECTION tmpsec;
		DOCKSECTION pPinSec=m_ppPinSections[btDockStyle];
		// The pin slot is cleared before the stack changes, so a later AddPin creates a fresh
		// section.
		m_ppPinSections[btDockStyle]=null;
		m_ppDockStacks[btDockStyle].m_DockSection.RemoveAt(isecindex);
		int i;
		for(i=isecindex;i<m_ppDockStacks[btDockStyle].m_DockSection.GetCount();i++) {
			tmpsec=(DOCKSECTION)m_ppDockStacks[btDockStyle].m_DockSection.m_ppPtr[i];
			SetSecIndex(tmpsec.m_pDockState,i);
		}
		DOCKSECTION pNext;
		if(isecindex==0) pNext=null;
		else pNext=(DOCKSECTION)m_ppDockStacks[btDockStyle].m_DockSection.m_ppPtr[isecindex-1];
		if((btDockStyle==DockFloatControl.IDW_DOCKBAR_LEFT)||(btDockStyle==DockFloatControl.IDW_DOCKBAR_RIGHT)) {
			RemoveNeiSec(DockFloatControl.IDW_DOCKBAR_TOP,pPinSec,pNext);
			RemoveNeiSec(DockFloatControl.IDW_DOCKBAR_BOTTOM,pPinSec,pNext);
		} else {
			RemoveNeiSec(DockFloatControl.IDW_DOCKBAR_LEFT,pPinSec,pNext);
			RemoveNeiSec(DockFloatControl.IDW_DOCKBAR_RIGHT,pPinSec,pNext);
		}
	}	
	/// <summary>
	/// Inserts or reshows the pin section of one side with thickness iWH in both directions
	/// (PINSECTIONWH by default). Placement and neighbour rewiring follow the same rules as
	/// DockControlBlock. A pin section carries no block tree, so renumbering skips it.
	/// </summary>
	public void AddPinSection(byte btDockStyle,int iSecIndex,int iWH) {
		if(btDockStyle>3||btDockStyle<0) return;
		CPinDOCKSECTION pSec=null;
		bool bNewSec=false;
		DOCKSECTION pLocSec=null;
		bool bAddSec=false;
		// Only a missing pin section is created and inserted; an existing hidden one just gets a
		// new slider and is laid out again at iSecIndex.
		if(m_ppPinSections[btDockStyle]==null) {
			pSec=new CPinDOCKSECTION();
			m_ppPinSections[btDockStyle]=pSec;
			pSec.setParent(this);
			bAddSec=true;
		} 

		if(bAddSec) 
		{
					if(iSecIndex!=-1) {
						bNewSec=true;
						if(iSecIndex>0) {
							pLocSec= (DOCKSECTION)m_ppDockStacks[btDockStyle].m_DockSection.m_ppPtr[iSecIndex-1];
							pSec.m_pLTSection = pLocSec.m_pLTSection;
							pSec.m_pRBSection =  pLocSec.m_pRBSection;
						} else {
							pSec.m_pLTSection =null;
							pSec.m_pRBSection =null; 
						}
					}   else {
						if(btDockStyle==DockFloatControl.IDW_DOCKBAR_LEFT||btDockStyle==DockFloatControl.IDW_DOCKBAR_RIGHT)	{
							pSec.m_pLTSection = GetLastSection(DockFloatControl.IDW_DOCKBAR_TOP);
							pSec.m_pRBSection = GetLastSection(DockFloatControl.IDW_DOCKBAR_BOTTOM);
						} else {
							pSec.m_pLTSection = GetLastSection(DockFloatControl.IDW_DOCKBAR_LEFT);
							pSec.m_pRBSection = GetLastSection(DockFloatControl.IDW_DOCKBAR_RIGHT);
						}
						iSecIndex=m_ppDockStacks[btDockStyle].m_DockSection.GetCount();
					}
					// With no dock state, SetSecIndex on this section does nothing, so pins never
					// receive a section index.
					pSec.m_pDockState=null;
					pSec.createSliderWnd(this,btDockStyle);
					m_ppDockStacks[btDockStyle].m_DockSection.AddAt(pSec,iSecIndex);
					for(int i=iSecIndex+1;i<m_ppDockStacks[btDockStyle].m_DockSection.GetCount();i++) {
						DOCKSECTION pNextTemp=(DOCKSECTION)m_ppDockStacks[btDockStyle].m_DockSection.m_ppPtr[i];
						SetSecIndex(pNextTemp.m_pDockState,i);
					}
		} 
		else {
			pSec=m_ppPinSections[btDockStyle];
			pSec.createSliderWnd(this,btDockStyle);
		}
		if(bNewSec) {
			if(btDockStyle==DockFloatControl.IDW_DOCKBAR_BOTTOM) {
				ChangeNeibor(DockFloatControl.IDW_DOCKBAR_LEFT,pSec,pLocSec,false);
				ChangeNeibor(DockFloatControl.IDW_DOCKBAR_RIGHT,pSec,pLocSec,false);
			} else if(btDockStyle==DockFloatControl.IDW_DOCKBAR_TOP){			
				ChangeNeibor(DockFloatControl.IDW_DOCKBAR_LEFT,pSec,pLocSec,true);
				ChangeNeibor(DockFloatControl.IDW_DOCKBAR_RIGHT,pSec,pLocSec,true);
			} else if(btDockStyle==DockFloatControl.IDW_DOCKBAR_LEFT){
				ChangeNeibor(DockFloatControl.IDW_DOCKBAR_TOP,pSec,pLocSec,true);
				ChangeNeibor(DockFloatControl.IDW_DOCKBAR_BOTTOM,pSec,pLocSec,true);
			} else {
				ChangeNeibor(DockFloatControl.IDW_DOCKBAR_TOP,pSec,pLocSec,false);
				ChangeNeibor(DockFloatControl.IDW_DOCKBAR_BOTTOM,pSec,pLocSec,false);
			}
		}
		// Called with bDockGeneral false, so iWH is never cut down to fit the leftover; any
		// shortfall goes to Squeeze.
		MoveSection(pSec,btDockStyle,iSecIndex,false,iWH,iWH,null,true);
		pSec.m_bVisible=true;
	}
	
	/// <summary>
	/// Computes the rectangle of one section and its slider and lays out its windows. iStackPos is
	/// the space taken by foreign controls and earlier sections of the same stack. iLTPos and
	/// iRBPos are the perpendicular stacks' thickness up to this section's neighbours. Afterward
	/// later sections move outward, perpendicular stacks are clipped to this section's span and the
	/// leftover is recomputed. Example: an empty 800x600 client with no foreign controls places a
	/// 150-wide left section at (0,0,150,600), puts the slider at X 150 and moves later sections by
	/// 150 plus the slider.
	/// </summary>
	public void MoveSection(DOCKSECTION psec,byte btDockStyle,int btSecIndex,bool  bDockGeneral,int iNewW,int	iNewH,CDockBlock pBlock,
		bool bMoveMySelf) {
		Rectangle rc=new Rectangle(0,0,0,0);
		rc=m_UserControl.ClientRectangle;
		int iStackPos,iRBPos,iLTPos;
		DOCKSECTION pLTDockSec=null;
		int iLTCorner;
		int iRBCorner;
		// GetWH is the thickness of the section's slider, placed on its inner side.
		int iStackLen=psec.GetWH();
		Rectangle newRC=new Rectangle();
		Rectangle rcSlider=new Rectangle();
		newRC.X=newRC.Y=0;
		// bMoveMySelf sets the section to iNewW x iNewH. Without it, the stored size is kept and
		// iNewW or iNewH only set how far later sections move.
		if(bMoveMySelf) {
			newRC.Width=iNewW;
			newRC.Height=iNewH;
		} else {
			newRC.Width=psec.m_rc.Width;
			newRC.Height=psec.m_rc.Height;
		}
		bool bHOrVDock=true;
		if(btDockStyle==DockFloatControl.IDW_DOCKBAR_LEFT||btDockStyle==DockFloatControl.IDW_DOCKBAR_RIGHT) 
			bHOrVDock=false;
		byte iTmp;
		int iNewCorner;
		int iRBDif,iLTDif;
		// Toolbar rows, but not pin sections, get only a zero-thickness placeholder rectangle
		// along the edge. refreshDockWindow sizes them, and the method returns without moving
		// later sections.
		if(bMoveMySelf&&psec!=null&&psec is ToolBarDOCKSECTION&&!(psec is CPinDOCKSECTION)) {
			if(btSecIndex-1>=0) pLTDockSec=(DOCKSECTION)m_ppDockStacks[btDockStyle].m_DockSection.m_ppPtr[btSecIndex-1];
			iStackPos=GetStackDisplayHW(btDockStyle,pLTDockSec);
			if(!bHOrVDock) iTmp=DockFloatControl.IDW_DOCKBAR_TOP;
			else iTmp=DockFloatControl.IDW_DOCKBAR_LEFT;
			iLTPos=GetStackDisplayHW(iTmp,psec.m_pLTSection);
			iRBPos=GetStackDisplayHW(((byte)(iTmp+2)),psec.m_pRBSection);
		
			if(!bHOrVDock) {
				iLTCorner=rc.Top+iLTPos;
				iRBCorner=rc.Bottom-iRBPos;
				iNewCorner=iRBCorner-iLTCorner;
				newRC.Y=iLTCorner;
				iRBDif=0;
				if(btDockStyle==DockFloatControl.IDW_DOCKBAR_LEFT)	{
					newRC.X=iStackPos;
				}
				else {
					newRC.X=rc.Right-iStackPos-iRBDif;
				}
				newRC.Width=0;
				newRC.Height=iNewCorner;
			} else {
				iLTCorner=rc.Left+iLTPos;
				iRBCorner=rc.Right-iRBPos;
				iRBDif=iRBCorner-iLTCorner;
				iLTDif=0;
				newRC.X=iLTCorner;
				if(btDockStyle==DockFloatControl.IDW_DOCKBAR_TOP) {
					newRC.Y=iStackPos;
				}
				else {
					newRC.Y=rc.Bottom-iStackPos-iLTDif;
				}
				newRC.Height=0;
				newRC.Width=iRBDif;
			}
			psec.m_bVisible=true;
			psec.refreshDockWindow(pBlock.pfloatdockbar,newRC);
			return;
		}

		// Laying out before any size event also seeds the cached client size, so OnSizeChanged
		// later computes deltas from a real value.
		if(m_rcLeftOver.Right==-4000&&m_rcLeftOver.Left==(-4000)) {
			m_rcLeftOver=m_UserControl.ClientRectangle;
			m_iCliWidth=m_rcLeftOver.Width;
			m_iCliHeight=m_rcLeftOver.Height;
		}
		int iDif;
		int iRLDif;
		int iLTChg=0,iRBChg=0;
		if(!bHOrVDock) { 
			// The free space left in the leftover after this section and its slider. Example:
			// leftover 300 wide and a new 320-wide section with a 4-wide slider gives -24.
			iDif=m_rcLeftOver.Right-m_rcLeftOver.Left-(newRC.Right+psec.GetWH());
			if(iDif<0) {
				// A general dock first cuts its own size to fit. In the example, -24+320=296
				// becomes the width, the recheck gives -4, and Squeeze covers that.
				if(bDockGeneral) {
					iDif+=newRC.Right;
					if(iDif<0) iDif=0;
					newRC.Width=iDif-newRC.X;
					iDif=m_rcLeftOver.Right-m_rcLeftOver.Left-(newRC.Right+psec.GetWH());
				}
				// Other sections are squeezed only for what still does not fit.
				if(iDif<0) Squeeze(DockFloatControl.IDW_DOCKBAR_LEFT,iDif,ref  iLTChg,ref  iRBChg);
			}
		} else {
			iDif=m_rcLeftOver.Bottom-m_rcLeftOver.Top-(newRC.Bottom+psec.GetWH());
			if(iDif<0) {
				if(bDockGeneral) {
					iDif+=newRC.Bottom;
					if(iDif<0) iDif=0;
					newRC.Height=iDif-newRC.Y;
					iDif=m_rcLeftOver.Bottom-m_rcLeftOver.Top-(newRC.Bottom+psec.GetWH());
				}
				if(iDif<0)Squeeze(DockFloatControl.IDW_DOCKBAR_TOP,iDif,ref iLTChg,ref  iRBChg);
			}
		}

		// Positions are recomputed after Squeeze, since squeezing may have resized earlier
		// sections in this stack or in perpendicular ones.
		if(btSecIndex-1>=0) pLTDockSec=(DOCKSECTION)m_ppDockStacks[btDockStyle].m_DockSection.m_ppPtr[btSecIndex-1];
		iStackPos=GetStackDisplayHW(btDockStyle,pLTDockSec);
		if(!bHOrVDock) iTmp=DockFloatControl.IDW_DOCKBAR_TOP;
		else iTmp=DockFloatControl.IDW_DOCKBAR_LEFT;
		iLTPos=GetStackDisplayHW(iTmp,psec.m_pLTSection);
		iRBPos=GetStackDisplayHW(((byte)(iTmp+2)),psec.m_pRBSection);
		
		int iWidth;
		if(!bHOrVDock) {
			iLTCorner=rc.Top+iLTPos;
			iRBCorner=rc.Bottom-iRBPos;
			iNewCorner=iRBCorner-iLTCorner;
			newRC.Y=iLTCorner;
			rcSlider.Y=iLTCorner;
			rcSlider.Height=iNewCorner;
			iWidth=newRC.Width;

			// Later sections move by this section's thickness plus slider, or by the requested
			// change when the section itself stays put.
			if(bMoveMySelf) iRLDif=iWidth+iStackLen;
			else iRLDif=iNewW+iStackLen;
			if(btDockStyle==DockFloatControl.IDW_DOCKBAR_LEFT)	{
				newRC.X=iStackPos;
				rcSlider.X=iStackPos+iWidth;
			}
			else {
				// Right and bottom sections mirror the left/top case from the far edge, with the
				// slider on the side facing the centre.
				newRC.X=rc.Right-iStackPos-iWidth;
				rcSlider.X=rc.Right-iStackPos-iWidth-iStackLen;

			}
			rcSlider.Width=iStackLen;
			newRC.Width=iWidth;
			newRC.Height=iNewCorner;
		} else {
			iLTCorner=rc.Left+iLTPos;
			iRBCorner=rc.Right-iRBPos;
			iRBDif=iRBCorner-iLTCorner;
			iWidth=newRC.Height;
			newRC.X=iLTCorner;
			rcSlider.X=iLTCorner;
			rcSlider.Width=iRBDif;
			if(bMoveMySelf) iRLDif=iWidth+iStackLen;
			else iRLDif=iNewH+iStackLen;
			if(btDockStyle==DockFloatControl.IDW_DOCKBAR_TOP) {
				newRC.Y=iStackPos;
				rcSlider.Y=iStackPos+iWidth;
			}
			else {
				newRC.Y=rc.Bottom-iStackPos-iWidth;
				rcSlider.Y=rc.Bottom-iStackPos-iWidth-iStackLen;
			}
			rcSlider.Height=iStackLen;
			newRC.Width=iRBDif;
			newRC.Height=iWidth;
		}
		// A single bar is placed directly. A block tree is fitted once per axis by ShrinkBlock so
		// both dimensions of every split are set.
		if(pBlock!=null) {
			if(pBlock.pfloatdockbar!=null) {
				psec.refreshDockWindow(pBlock.pfloatdockbar,newRC);
				if(pBlock.pfloatdockbar.m_bGeneric)	pBlock.pfloatdockbar.OnSize();
			} else {
				
				ShrinkBlock(pBlock,newRC,DockFloatControl.IDW_DOCKBAR_TOP);
				ShrinkBlock(pBlock,newRC,DockFloatControl.IDW_DOCKBAR_LEFT);
			}
		} else if(bMoveMySelf) {
				psec.refreshDockWindow(null,newRC);
		}
		if(bMoveMySelf) {
			psec.m_rc=newRC;
			psec.m_bVisible=true;
		}
		// The slider exists only on sections that called createSliderWnd; toolbar placeholders
		// never reach this point.
		if(psec.m_pSliderWnd!=null)	psec.m_pSliderWnd.Bounds=rcSlider;
		// Only sections after this one move, by iRLDif.
		MoveSectionsInStack(btDockStyle,btSecIndex+1,iRLDif);
		byte btAdjustSides;
		if(btDockStyle==DockFloatControl.IDW_DOCKBAR_LEFT||btDockStyle==DockFloatControl.IDW_DOCKBAR_RIGHT)
			btAdjustSides=DockFloatControl.IDW_DOCKBAR_TOP;
		else btAdjustSides=DockFloatControl.IDW_DOCKBAR_LEFT;
		// Perpendicular stacks are clipped against the span from iLTCorner to iRBCorner, i.e. this
		// section's own length.
		ShrinkSecs(btAdjustSides,iLTCorner,iRBCorner);
		ShrinkSecs((byte)(btAdjustSides+2),iLTCorner,iRBCorner);
		this.AdjustLeftOver();
	}
	/// <summary>
	/// Vetoes a proposed dock spot that conflicts with the pin sections by setting btDockStyle to
	/// 255. It compares the proposed section's perpendicular neighbour indices and its own index
	/// with the indices of the pin sections. A missing pin section counts as -2, and an append
	/// target (-1) as 65535 so it ranks after every real index. For a general drag with no own pin
	/// section, the preview is instead narrowed by 20 at each end that lies inside a perpendicular
	/// pin section.
	/// </summary>
	public void CheckWithPinSections(CTmpDockContext pTmpContext,ref byte btDockStyle,ref Size pShowSize) {
		DOCKSECTION pMyLTDockSec=null;
		DOCKSECTION pMyRBDockSec=null;
		DOCKSECTION pLTDockSec=null;
		// The neighbours of the section just before the target are the ones the new section would
		// share.
		if(pTmpContext.m_iSecIndex>0) {
			pMyLTDockSec=(DOCKSECTION)m_ppDockStacks[btDockStyle].m_DockSection.m_ppPtr[pTmpContext.m_iSecIndex-1];
			pLTDockSec=pMyLTDockSec.m_pLTSection;
			pMyRBDockSec=pMyLTDockSec.m_pRBSection;
		}
		DOCKSECTION pLTPinSec;
		DOCKSECTION pRBPinSec;
		int iLTSide;
		int iRBSide;
		if(btDockStyle==DockFloatControl.IDW_DOCKBAR_TOP||btDockStyle==DockFloatControl.IDW_DOCKBAR_BOTTOM) {
			pLTPinSec=m_ppPinSections[DockFloatControl.IDW_DOCKBAR_LEFT];
			pRBPinSec=m_ppPinSections[DockFloatControl.IDW_DOCKBAR_RIGHT];
			iLTSide=DockFloatControl.IDW_DOCKBAR_LEFT;
			iRBSide=DockFloatControl.IDW_DOCKBAR_RIGHT;
		} else {
			pLTPinSec=m_ppPinSections[DockFloatControl.IDW_DOCKBAR_TOP];
			pRBPinSec=m_ppPinSections[DockFloatControl.IDW_DOCKBAR_BOTTOM];
			iLTSide=DockFloatControl.IDW_DOCKBAR_TOP;
			iRBSide=DockFloatControl.IDW_DOCKBAR_BOTTOM;
		}
		int iMyLTSec=-1,iMyRBSec=-1;
		if(pTmpContext.m_iSecIndex==-1) {	
			iMyLTSec=65535;
			iMyRBSec=65535;
		}
		if(pLTDockSec!=null) iMyLTSec=GetSecIndex(iLTSide,pLTDockSec);
		if(pMyRBDockSec!=null) iMyRBSec=GetSecIndex(iRBSide,pMyRBDockSec);
		int iLTPinSec=-2,iRBPinSec=-2;
		if(pLTPinSec!=null) iLTPinSec=GetSecIndex(iLTSide,pLTPinSec);
		if(pRBPinSec!=null) iRBPinSec=GetSecIndex(iRBSide,pRBPinSec);
		int iMyPinSec;
		if(m_ppPinSections[btDockStyle]==null){
			iMyPinSec=-2;
		} else {
			iMyPinSec=GetSecIndex(btDockStyle,m_ppPinSections[btDockStyle]);
		}
		int secIndex=pTmpContext.m_iSecIndex;
		if(secIndex==-1) secIndex=65535;
		// For a general drag, a target outside both perpendicular pin sections and after its own
		// side's pin section is accepted unchanged.
		if(pTmpContext.m_bGeneral) {
			if(iMyLTSec>=iLTPinSec&&iMyRBSec>=iRBPinSec&&secIndex>iMyPinSec) return;
			if(iMyPinSec==-2) {
				if(btDockStyle==DockFloatControl.IDW_DOCKBAR_TOP||btDockStyle==DockFloatControl.IDW_DOCKBAR_BOTTOM) {
					// The narrowing happens only when the preview is still wider than 20, so it
					// never reaches zero or below.
					if(iLTPinSec>=0&&iMyLTSec<iLTPinSec&&pShowSize.Width>20) {
						pTmpContext.m_iX+=20;
						pShowSize.Width-=20;
					}
					if(iRBPinSec>=0&&iMyRBSec<iRBPinSec&&pShowSize.Width>20) 
						pShowSize.Width-=20;
				} else {
					if(iLTPinSec>=0&&iMyLTSec<iLTPinSec&&pShowSize.Height>20) { 
						pTmpContext.m_iY+=20;
						pShowSize.Height-=20;
					}
					if(iRBPinSec>=0&&iMyRBSec<iRBPinSec&&pShowSize.Height>20) 
						pShowSize.Height-=20;
				}
				return;
			}
		} else {
			// Without an own pin section, a target is accepted when it lies outside the
			// perpendicular pin sections or has no neighbour indices at all.
			if(iMyPinSec==-2) {
				if(iMyLTSec>=iLTPinSec&&iMyRBSec>=iRBPinSec) return;
				if(iMyLTSec==-1&&iMyRBSec==-1) return;
			} else {
				// With an own pin section, the target must lie after it and not be an append.
				if(iMyPinSec>=secIndex||secIndex==65535) return;
				if(iMyLTSec>=iLTPinSec&&iMyRBSec>=iRBPinSec) return;
			}
		}
		// 255 is the "no dock" value that CanDock returns and FrameCanDock rejects as greater than
		// 3.
		btDockStyle= 255;
		pTmpContext.m_btDockStyle= 255;
	}
	/// <summary>
	/// Records a bar as the new last section of its side without a slider, layout or neighbour
	/// rewiring beyond picking the innermost perpendicular sections. It applies only to a bar with
	/// no block and no section index yet. The size comes from m_sizeNewDock, with the origin at
	/// 0,0.
	/// </summary>
	public void TakeLastSection(DockFloatControl pFloatDockBar) {
		if(pFloatDockBar.m_pCurBlock!=null || pFloatDockBar.m_iCurSecIndex != -1)
			return;
		int iDockStyle = pFloatDockBar.m_btCurDockStyle;
		CDockBlock pBlock=new CDockBlock();
		pFloatDockBar.m_pCurBlock=pBlock;
		pBlock.bempty=false;
		pBlock.pfloatdockbar=pFloatDockBar;
		DOCKSECTION pDockSec=pFloatDockBar.m_DFInternal.createSection();
		if(iDockStyle==DockFloatControl.IDW_DOCKBAR_LEFT||iDockStyle==DockFloatControl.IDW_DOCKBAR_RIGHT)	{
			pDockSec.m_pLTSection=GetLastSection(DockFloatControl.IDW_DOCKBAR_TOP);
			pDockSec.m_pRBSection=GetLastSection(DockFloatControl.IDW_DOCKBAR_BOTTOM);
		} else {
			pDockSec.m_pLTSection=GetLastSection(DockFloatControl.IDW_DOCKBAR_LEFT);
			pDockSec.m_pRBSection=GetLastSection(DockFloatControl.IDW_DOCKBAR_RIGHT);
		}
		pDockSec.m_rc.X=pDockSec.m_rc.Y=0;

		// The stored size, with Left 0, lets later layout code treat this rectangle as valid.
		Size sizeSave=pFloatDockBar.m_sizeNewDock;
		pDockSec.m_rc.Width=sizeSave.Width;
		pDockSec.m_rc.Height=sizeSave.Height;
		pFloatDockBar.m_iCurSecIndex=m_ppDockStacks[iDockStyle].m_DockSection.GetCount();
		pDockSec.m_pDockState=pBlock;
		m_ppDockStacks[iDockStyle].m_DockSection.AddAt(pDockSec,pFloatDockBar.m_iCurSecIndex);
		for(int i=pFloatDockBar.m_iCurSecIndex+1;i<m_ppDockStacks[iDockStyle].m_DockSection.GetCount();i++) {
			DOCKSECTION pTempSec=(DOCKSECTION)m_ppDockStacks[iDockStyle].m_DockSection.m_ppPtr[i];
			SetSecIndex(pTempSec.m_pDockState,i);
		}
	}

	/// <summary>
	/// Docks a bar on its m_btCurDockStyle side. A bar without a block gets a new block and
	/// section; ppDockSection returns that section and stays null on the other paths. A bar whose
	/// block already shows as a tab set only activates its tab. Otherwise the bar rejoins its
	/// recorded section. Finally MoveSection runs when the section is new or was empty.
	/// </summary>
	public void DockControlBar(DockFloatControl pFloatDockBar,out DOCKSECTION ppDockSection) {
		int iDockStyle=pFloatDockBar.m_btCurDockStyle;
		bool bNew=true;
		ppDockSection=null;
		Rectangle rc=new Rectangle(0,0,0,0);
		DOCKSECTION pDockSec=null;
		bool bNewSec=false;
		DOCKSECTION pLocSec=null;
		if(pFloatDockBar.m_pCurBlock==null)
		{	
					CDockBlock pBlock = new CDockBlock();
					pFloatDockBar.m_pCurBlock = pBlock;
					pBlock.bempty = false;
					pBlock.pfloatdockbar = pFloatDockBar;
					pDockSec = pFloatDockBar.m_DFInternal.createSection();
					// m_iCurSecIndex -1 appends; another value inserts there and shifts later
					// sections, which the loop below renumbers.
					ppDockSection = pDockSec;
					if (pFloatDockBar.m_iCurSecIndex != -1)
					{
						bNewSec = true;
						if (pFloatDockBar.m_iCurSecIndex > 0) {
							pLocSec = (DOCKSECTION) m_ppDockStacks[iDockStyle].m_DockSection.m_ppPtr[pFloatDockBar.m_iCurSecIndex-1];
							pDockSec.m_pLTSection = pLocSec.m_pLTSection;
							pDockSec.m_pRBSection =  pLocSec.m_pRBSection;
						} else {
							pDockSec.m_pLTSection =null;
							pDockSec.m_pRBSection =null; 
						}
					} 
					else 
					{
						if (iDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT|| iDockStyle == DockFloatControl.IDW_DOCKBAR_RIGHT)	
						{
							pDockSec.m_pLTSection = GetLastSection(DockFloatControl.IDW_DOCKBAR_TOP);
							pDockSec.m_pRBSection = GetLastSection(DockFloatControl.IDW_DOCKBAR_BOTTOM);
						} 
						else 
						{
							pDockSec.m_pLTSection = GetLastSection(DockFloatControl.IDW_DOCKBAR_LEFT);
							pDockSec.m_pRBSection = GetLastSection(DockFloatControl.IDW_DOCKBAR_RIGHT);
						}
						pFloatDockBar.m_iCurSecIndex = m_ppDockStacks[iDockStyle].m_DockSection.GetCount();
					}
					pDockSec.m_pDockState = pBlock;
					pDockSec.createSliderWnd(this,pFloatDockBar.m_btCurDockStyle);
					rc.X=rc.Y=rc.Width=rc.Height=0;
					m_ppDockStacks[iDockStyle].m_DockSection.AddAt(pDockSec,pFloatDockBar.m_iCurSecIndex);
					for(int i=pFloatDockBar.m_iCurSecIndex+1;i<m_ppDockStacks[iDockStyle].m_DockSection.GetCount();i++) {
						DOCKSECTION pNextTemp=(DOCKSECTION)m_ppDockStacks[iDockStyle].m_DockSection.m_ppPtr[i];
						SetSecIndex(pNextTemp.m_pDockState,i);
					}
		} 
		else 
		{
					// The block is already on screen as a tab group, so bringing this bar's tab
					// forward is all that is needed.
					if (pFloatDockBar.m_pCurBlock.GetActiveTab())
					{
						pFloatDockBar.m_pCurBlock.ActivateTab(pFloatDockBar);
						return;
					} 
					else 
					{
						pFloatDockBar.m_pCurBlock.pfloatdockbar=pFloatDockBar;

						pDockSec = (DOCKSECTION)m_ppDockStacks[iDockStyle].m_DockSection.m_ppPtr[pFloatDockBar.m_iCurSecIndex];
						// An occupied section only gets the bar added into its live layout; an
						// empty one is rebuilt like a new section.
						if(pDockSec.CheckIfAllEmpty()) {
							rc.X=rc.Y=rc.Width=rc.Height=0;
							pDockSec.createSliderWnd(this,pFloatDockBar.m_btCurDockStyle);
						} else {
							bNew=false;
						}
						pFloatDockBar.m_pCurBlock.bempty=false;
						UpdateParent(pFloatDockBar.m_pCurBlock);
						if(!bNew) {
							pDockSec.AddFDToBlock(this,pFloatDockBar);
						}
					}
		}
		if(bNewSec)	{
			if(iDockStyle==DockFloatControl.IDW_DOCKBAR_BOTTOM) {
				ChangeNeibor(DockFloatControl.IDW_DOCKBAR_LEFT,pDockSec,pLocSec,false);
				ChangeNeibor(DockFloatControl.IDW_DOCKBAR_RIGHT,pDockSec,pLocSec,false);
			} else if(iDockStyle==DockFloatControl.IDW_DOCKBAR_TOP){			
				ChangeNeibor(DockFloatControl.IDW_DOCKBAR_LEFT,pDockSec,pLocSec,true);
				ChangeNeibor(DockFloatControl.IDW_DOCKBAR_RIGHT,pDockSec,pLocSec,true);
			} else if(iDockStyle==DockFloatControl.IDW_DOCKBAR_LEFT){
				ChangeNeibor(DockFloatControl.IDW_DOCKBAR_TOP,pDockSec,pLocSec,true);
				ChangeNeibor(DockFloatControl.IDW_DOCKBAR_BOTTOM,pDockSec,pLocSec,true);
			} else {
				ChangeNeibor(DockFloatControl.IDW_DOCKBAR_TOP,pDockSec,pLocSec,false);
				ChangeNeibor(DockFloatControl.IDW_DOCKBAR_BOTTOM,pDockSec,pLocSec,false);
			}
		}
		if(bNew) {
			bool bGeneralNew=false;
			// Generic bars reuse the section's previous rectangle when it is valid. They also pass
			// bGeneralNew, which lets MoveSection shrink them to fit the leftover.
			if(pFloatDockBar.m_bGeneric) { 	
				if(pDockSec.m_rc.Left!=pDockSec.m_rc.Right&&pDockSec.m_rc.Left>=0) {
					rc.Width=pDockSec.m_rc.Width;
					rc.Height=pDockSec.m_rc.Height;
				} else {
					Size sizeSave=pFloatDockBar.m_sizeNewDock;
					rc.Width=sizeSave.Width;
					rc.Height=sizeSave.Height;
				}
				bGeneralNew=true;
			} else {	
				Size sizeSave=pFloatDockBar.m_sizeNewDock;
				rc.Width=sizeSave.Width;
				rc.Height=sizeSave.Height;
			}
			// A zero or negative stored size becomes 20 in that direction, e.g. m_sizeNewDock
			// (0,300) docks 20x300.
			if(rc.Right<=rc.Left) rc.Width=20;
			if(rc.Bottom<=rc.Top) rc.Height=20;
			MoveSection(pDockSec,(byte)iDockStyle,pFloatDockBar.m_iCurSecIndex,bGeneralNew,rc.Width,rc.Height,pFloatDockBar.m_pCurBlock,true);
			if(m_bDockMany) RelayoutPins (pFloatDockBar.m_btCurDockStyle);
		}
	}
	/// <summary>
	/// Repoints one neighbour pointer in a whole stack: left/top when bLeftTop, otherwise
	/// right/bottom.
	/// </summary>
	public void ChangeNeibor(byte btDockStyle,DOCKSECTION pNewSec,DOCKSECTION pOldSec,bool bLeftTop) {
		for(int i=0;i<m_ppDockStacks[btDockStyle].m_DockSection.GetCount();i++) {
			DOCKSECTION pSec=(DOCKSECTION)m_ppDockStacks[btDockStyle].m_DockSection.m_ppPtr[i];
			if(bLeftTop&&pSec.m_pLTSection==pOldSec) pSec.m_pLTSection=pNewSec;
			else if(!bLeftTop&&pSec.m_pRBSection==pOldSec) pSec.m_pRBSection=pNewSec;		
		}
	}
	/// <summary>
	/// Puts pNewSec in place of the section at iSecIndex. The block tree, visibility, rectangle and
	/// neighbours are copied over, and perpendicular sections that referenced the old one are
	/// repointed.
	/// </summary>
	public void ReplaceSec(DOCKSECTION pNewSec,byte btDockStyle,int iSecIndex) {
		DOCKSECTION pOldSec;
		pOldSec=(DOCKSECTION)m_ppDockStacks[btDockStyle].m_DockSection.m_ppPtr[iSecIndex];
		pNewSec.m_pDockState=pOldSec.m_pDockState;
		pNewSec.m_bVisible=pOldSec.m_bVisible;
		pNewSec.m_pLTSection=pOldSec.m_pLTSection;
		pNewSec.m_pRBSection=pOldSec.m_pRBSection;
		pNewSec.m_rc=pOldSec.m_rc;

		DOCKSTACK neibor,revNeibor;
		bool bLeft;
		// Top and left sections appear in perpendicular stacks as left/top neighbours, bottom and
		// right ones as right/bottom neighbours.
		if(btDockStyle==DockFloatControl.IDW_DOCKBAR_TOP||btDockStyle==DockFloatControl.IDW_DOCKBAR_BOTTOM) {
			neibor=m_ppDockStacks[DockFloatControl.IDW_DOCKBAR_LEFT];
			revNeibor=m_ppDockStacks[DockFloatControl.IDW_DOCKBAR_RIGHT];
			if(btDockStyle==DockFloatControl.IDW_DOCKBAR_TOP) bLeft=true;
			else bLeft=false;
		} else {
			neibor=m_ppDockStacks[DockFloatControl.IDW_DOCKBAR_TOP];
			revNeibor=m_ppDockStacks[DockFloatControl.IDW_DOCKBAR_BOTTOM];
			if(btDockStyle==DockFloatControl.IDW_DOCKBAR_LEFT) bLeft=true;
			else bLeft=false;
		}
		DOCKSECTION pSec;
		int iCount;
		iCount=neibor.m_DockSection.GetCount();
		for(int i=0;i<iCount;i++) {
			pSec=(DOCKSECTION)neibor.m_DockSection.m_ppPtr[i];
			if(bLeft&&pSec.m_pLTSection==pOldSec) pSec.m_pLTSection=pNewSec;
			else if(!bLeft&&pSec.m_pRBSection==pOldSec) pSec.m_pRBSection=pNewSec;
		}
		iCount=revNeibor.m_DockSection.GetCount();
		for(int i=0;i<iCount;i++) {
			pSec=(DOCKSECTION)revNeibor.m_DockSection.m_ppPtr[i];
			if(bLeft&&pSec.m_pLTSection==pOldSec) pSec.m_pLTSection=pNewSec;
			else if(!bLeft&&pSec.m_pRBSection==pOldSec) pSec.m_pRBSection=pNewSec;
		}
		m_ppDockStacks[btDockStyle].m_DockSection.m_ppPtr[iSecIndex]=pNewSec;
	}
	/// <summary>
	/// Does nothing in this class; RemoveDockBar calls it and CheckDestroyFrame after a bar leaves
	/// a frame that does not dock many.
	/// </summary>
	public virtual void AfterRemoveDockBar(DockFloatControl pBar){}
	public virtual void CheckDestroyFrame() {
	}
	/// <summary>
	/// Rebuilds the leftover rectangle from the innermost edge of each stack and sizes the fill
	/// control to it, then places the container's foreign docked children.
	/// </summary>
	public void AdjustLeftOver() {
		Rectangle rc=new Rectangle(0,0,0,0);
		rc.X=GetStackLimit(DockFloatControl.IDW_DOCKBAR_LEFT,Window32AndCst.RIGHT_LIMIT);
		rc.Y=GetStackLimit(DockFloatControl.IDW_DOCKBAR_TOP,Window32AndCst.BOTTOM_LIMIT);
		rc.Width=GetStackLimit(DockFloatControl.IDW_DOCKBAR_RIGHT,Window32AndCst.LEFT_LIMIT)-rc.X;
		rc.Height=GetStackLimit(DockFloatControl.IDW_DOCKBAR_BOTTOM,Window32AndCst.TOP_LIMIT)-rc.Y;
		m_rcLeftOver=rc;

		// A dock-many Form that is an MDI container and has no fill control adopts its MdiClient
		// child on first use, so MDI children fill the leftover.
		if(m_bDockMany&&m_UserControl!=null&&m_UserControl is Form&&m_LeftOverControl==null) {
			Form frame=(Form)m_UserControl;

			if(frame.IsMdiContainer) {
				foreach(Control com in frame.Controls) {
					if(com is MdiClient) {
						m_MDIClientControl=com;
						m_LeftOverControl=com;
						break;
					}
				}
			}
		}
		if(m_LeftOverControl!=null) {
			m_LeftOverControl.Bounds=rc;
			AdjustOtherControls();
		}

	}
	/// <summary>
	/// Grows or shrinks one section by iAdjust pixels, with positive values widening left/top
	/// sections and narrowing right/bottom ones. It moves the slider, refits the block tree,
	/// recomputes the section rectangle and shifts later sections by the section's growth. Finally
	/// it clips perpendicular stacks to the slider's span.
	/// </summary>
	public void AdjustSections(DOCKSECTION pChgSec,int iAdjust) {
		Rectangle rc=new Rectangle(0,0,0,0);
		GetWindowRect(pChgSec.m_pSliderWnd,ref rc);
		rc=m_UserControl.RectangleToClient(rc);
		byte btAdjustSides;
		int iLimitLT,iLimitRB;
		// The slider stores the side, so the stack and index are found from it.
		byte btDkStyle=pChgSec.m_pSliderWnd.m_btDockStyle;
		int iSecIndex=GetSecIndex(btDkStyle,pChgSec);
		if(btDkStyle==DockFloatControl.IDW_DOCKBAR_LEFT || btDkStyle==DockFloatControl.IDW_DOCKBAR_RIGHT )	{
			btAdjustSides=DockFloatControl.IDW_DOCKBAR_TOP;
			iLimitLT=rc.Top;
			iLimitRB=rc.Bottom;
		} else {
			btAdjustSides=DockFloatControl.IDW_DOCKBAR_LEFT;
			iLimitLT=rc.Left;
			iLimitRB=rc.Right;
		}

		Rectangle rcBlock=new Rectangle(0,0,0,0);
		pChgSec.m_pDockState.GetBlockRect(this,ref rcBlock);
		// Example: left block 150 wide with iAdjust -30 becomes 120. A right block at X 600 with
		// iAdjust 30 becomes X 630, 30 narrower.
		if(btDkStyle==DockFloatControl.IDW_DOCKBAR_LEFT) 
			rcBlock.Width+=iAdjust;
		else if(btDkStyle==DockFloatControl.IDW_DOCKBAR_RIGHT) {
			rcBlock.X+=iAdjust;
			rcBlock.Width-=iAdjust;
		} else if(btDkStyle==DockFloatControl.IDW_DOCKBAR_TOP) 
			rcBlock.Height+=iAdjust;
		else {
			rcBlock.Y+=iAdjust;
			rcBlock.Height-=iAdjust;
		}
		pChgSec.m_pSliderWnd.MoveTo(iAdjust);
		ShrinkBlock(pChgSec.m_pDockState,rcBlock,btDkStyle);
		pChgSec.RecalSecRect(this);
		// The sign flip makes later sections move by the growth on every side: -30 on the left
		// narrows them by 30, and +30 on the right narrows by 30 too.
		if(btDkStyle==DockFloatControl.IDW_DOCKBAR_RIGHT||btDkStyle==DockFloatControl.IDW_DOCKBAR_BOTTOM) iAdjust=-iAdjust;
		MoveSectionsInStack(btDkStyle,iSecIndex+1,iAdjust);
		ShrinkSecs(btAdjustSides,iLimitLT,iLimitRB);
		ShrinkSecs((byte)(btAdjustSides+2),iLimitLT,iLimitRB);
	}
	/// <summary>
	/// Shifts every window in a block tree iAdd pixels toward the centre for its side: +iAdd on
	/// left/top, -iAdd on right/bottom. Screen positions are moved and converted back to client
	/// coordinates.
	/// </summary>
	public void MoveBlock(CDockBlock pBlock, int iAdd, byte btMove) {
		Rectangle rc =new Rectangle(0,0,0,0);
		Rectangle rcPos=new Rectangle(0,0,0,0);
		Point pt=new	System.Drawing.Point();
		if(pBlock.pfchild!=null||pBlock.pschild!=null) {
			if(pBlock.pfchild!=null) MoveBlock(pBlock.pfchild,iAdd,btMove);
			if(pBlock.pschild!=null) MoveBlock(pBlock.pschild,iAdd,btMove);
			// An inner splitter slider is shown only between two occupied children, so only then
			// is it moved.
			if(pBlock.pfchild!=null&&pBlock.pschild!=null&&
						!pBlock.pfchild.bempty&&!pBlock.pschild.bempty) {
				GetWindowRect(pBlock.pminsliderwnd,ref rc);
				pt.X=rc.Left; pt.Y=rc.Top;
				if((btMove==DockFloatControl.IDW_DOCKBAR_LEFT)||(btMove==DockFloatControl.IDW_DOCKBAR_RIGHT)) {
					if(btMove==DockFloatControl.IDW_DOCKBAR_LEFT)	pt.X=rc.Left+iAdd;
					else pt.X=rc.Left-iAdd;
				} else
				{
					pt.X=rc.Left;
					if(btMove==DockFloatControl.IDW_DOCKBAR_TOP)  pt.Y=rc.Top+iAdd;
					else pt.Y=rc.Top-iAdd;
				}
				pt=m_UserControl.PointToClient(pt);		
				rcPos.X=pt.X;rcPos.Y=pt.Y;
				rcPos.Width=rc.Width;
				rcPos.Height=rc.Height;

				pBlock.pminsliderwnd.Bounds=rcPos;

			}
			return;
		}
		// Leaves use their bar's own dock side for direction, not btMove.
		if(!pBlock.bempty) {
			GetWindowRect(pBlock.pfloatdockbar,ref rc);
			pt.X=rc.Left; pt.Y=rc.Top;
			if((pBlock.pfloatdockbar.m_btCurDockStyle==DockFloatControl.IDW_DOCKBAR_LEFT)||(pBlock.pfloatdockbar.m_btCurDockStyle==DockFloatControl.IDW_DOCKBAR_RIGHT)) {
				if(pBlock.pfloatdockbar.m_btCurDockStyle==DockFloatControl.IDW_DOCKBAR_LEFT)	pt.X=rc.Left+iAdd;
				else pt.X=rc.Left-iAdd;
			} else
			{
			pt.X=rc.Left;
				if(pBlock.pfloatdockbar.m_btCurDockStyle==DockFloatControl.IDW_DOCKBAR_TOP)  pt.Y=rc.Top+iAdd;
				else pt.Y=rc.Top-iAdd;
			}
			pt=m_UserControl.PointToClient(pt);		
			rcPos.X=pt.X;rcPos.Y=pt.Y;
			rcPos.Width=rc.Width;
			rcPos.Height=rc.Height;

			pBlock.pfloatdockbar.Bounds=rcPos;
			pBlock.pfloatdockbar.m_DFInternal.InitDockSize();
		}
	}
	/// <summary>
	/// Unlinks pBlock from its parent. The remaining sibling takes the parent's place under the
	/// grandparent and inherits its alignment. If the parent is left with no child it is deleted in
	/// turn. Returns true when removal climbs to a block without a parent; a sibling under the root
	/// stays where it is and false is returned.
	/// </summary>
	public bool DeleteBlock(CDockBlock pBlock) {
		CDockBlock pParent=pBlock.pparent;
		if(pParent==null) return true;
		if(pBlock==pParent.pfchild) {
			pParent.pfchild=null;
		if(pParent.pschild==null) return DeleteBlock(pParent);
			if(pParent.pparent!=null) {
				pParent.pschild.pparent=pParent.pparent;
				pParent.pschild.btalign=pParent.btalign;
				if(pParent.pparent.pfchild==pParent)	pParent.pparent.pfchild=pParent.pschild;
				else pParent.pparent.pschild=pParent.pschild;
			}
		} else {
			pParent.pschild=null;
			if(pParent.pfchild==null) return DeleteBlock(pParent);
			if(pParent.pparent!=null) {
				pParent.pfchild.pparent=pParent.pparent;
				pParent.pfchild.btalign=pParent.btalign;
				if(pParent.pparent.pfchild==pParent)	pParent.pparent.pfchild=pParent.pfchild;
				else pParent.pparent.pschild=pParent.pfchild;
			}
		}
		return false;
	}
	/// <summary>
	/// Asks each section from iSecIndex onward to move by iMove along the stack.
	/// </summary>
	public void MoveSectionsInStack(byte btDockStyle,int iSecIndex,int iMove) {
		DOCKSECTION psec;
		for(int i=iSecIndex;i<m_ppDockStacks[btDockStyle].m_DockSection.GetCount();i++) {
			psec=(DOCKSECTION)m_ppDockStacks[btDockStyle].m_DockSection.m_ppPtr[i];
			psec.Move(this,btDockStyle,iSecIndex,iMove);		
		}
	}
	/// <summary>
	/// The innermost edge of a stack in client coordinates. It starts at the client edge inset by
	/// foreign controls, and each visible section's slider edge overwrites it, so the last visible
	/// section wins. Example: client width 800 and visible right sliders at X 600 and 450 give 450
	/// for the right stack's left limit.
	/// </summary>
	public int GetStackLimit(byte btDockStyle,byte btLimitFlag) {
		int iLimitSide;
		Rectangle rc=new Rectangle(0,0,0,0);
		rc=m_UserControl.ClientRectangle;
		if(btLimitFlag==Window32AndCst.LEFT_LIMIT) 
			iLimitSide=rc.Right-m_iForeignWndHW[2];
		else if(btLimitFlag==Window32AndCst.RIGHT_LIMIT)  
			iLimitSide=rc.Left+m_iForeignWndHW[0];
		else if(btLimitFlag==Window32AndCst.TOP_LIMIT) 
			iLimitSide=rc.Bottom-m_iForeignWndHW[3];
		else  
			iLimitSide=rc.Top+m_iForeignWndHW[1];

		DOCKSECTION pSec;
		Rectangle rect=new Rectangle(0,0,0,0);

		for(int i=0;i<m_ppDockStacks[btDockStyle].m_DockSection.GetCount();i++) {
			pSec=(DOCKSECTION)m_ppDockStacks[btDockStyle].m_DockSection.m_ppPtr[i] ;
			if(pSec.m_bVisible) {
				GetWindowRect(pSec.m_pSliderWnd,ref rect);
				rect=m_UserControl.RectangleToClient(rect);
				if(btLimitFlag==Window32AndCst.LEFT_LIMIT)  iLimitSide=rect.Left;
				else if(btLimitFlag==Window32AndCst.RIGHT_LIMIT)  iLimitSide=rect.Right;
				else if(btLimitFlag==Window32AndCst.TOP_LIMIT)  iLimitSide=rect.Top;
				else iLimitSide=rect.Bottom;
			}
		}
		return iLimitSide;
	}
	/// <summary>
	/// Fits a block tree into rcBlock along the axis of btMove. A child whose FindBlockOrder
	/// rectangle is zero-sized at X -6000 counts as not shown, and its sibling takes the whole
	/// rectangle. With both children shown, a split along btMove's axis divides the space after the
	/// slider by fratio. Otherwise both children get the full extent along that axis. Leaves size,
	/// show and raise their bar.
	/// </summary>
	public void ShrinkBlock(CDockBlock pBlock,Rectangle rcBlock,byte btMove) {
		if(pBlock.pfchild != null || pBlock.pschild != null) {
			int iDif,iSideLen;
			CDockBlock ltChild;
			CDockBlock rtChild;
			Rectangle ltRect=new Rectangle(0,0,0,0);
			Rectangle rtRect=new Rectangle(0,0,0,0);
			pBlock.FindBlockOrder(this,out ltChild,out rtChild,ref ltRect,ref rtRect);
			bool bLeftShow=false,bRightShow=false;
			if(ltRect.Left!=ltRect.Right||ltRect.Top!=ltRect.Bottom||ltRect.Left!=-6000) 
				bLeftShow=true;
			if(rtRect.Left!=rtRect.Right||rtRect.Top!=rtRect.Bottom||rtRect.Left!=-6000) 
				bRightShow=true;
			Rectangle rcSlider=new Rectangle(0,0,0,0);
			if(bLeftShow&&bRightShow) {
				GetWindowRect(pBlock.pminsliderwnd,ref rcSlider);
				rcSlider=m_UserControl.RectangleToClient(rcSlider);
				// Matching parity of btstyle and btMove means the block splits along the axis
				// being resized.
				if(((pBlock.btstyle%2)==0&&(btMove%2)==0)||((pBlock.btstyle+1)%2==0&&(btMove+1)%2==0)){
					if(btMove==Window32AndCst.LEFT_MOVE||btMove==Window32AndCst.RIGHT_MOVE) 
						iDif=rcBlock.Width-Window32AndCst.SLIDER_WND_HW;
					else iDif=rcBlock.Height-Window32AndCst.SLIDER_WND_HW;
					// The right/bottom child gets iDif/(1+fratio) and the left/top child the rest.
					// Example: 200 free pixels with fratio 3 give 50 and 150.
					iSideLen=(int)(iDif/(1+pBlock.fratio));
					int iRtSideLen=iDif-iSideLen;
					ltRect=rcBlock;
					rtRect=rcBlock;
					if(btMove==Window32AndCst.LEFT_MOVE||btMove==Window32AndCst.RIGHT_MOVE) {
						ltRect.Width=iRtSideLen;
						rtRect.X=rtRect.Right-iSideLen;
						rtRect.Width=iSideLen;
						rcSlider.X=ltRect.Right; 
						rcSlider.Width=Window32AndCst.SLIDER_WND_HW;
					}
					else {
						ltRect.Height=iRtSideLen;
						rtRect.Y=rtRect.Bottom-iSideLen;
						rtRect.Height=iSideLen;
						rcSlider.Y=ltRect.Bottom; 
						rcSlider.Height=Window32AndCst.SLIDER_WND_HW;
					
					}
					ShrinkBlock(ltChild,ltRect,btMove);
					ShrinkBlock(rtChild,rtRect,btMove);
					pBlock.pminsliderwnd.Bounds=rcSlider;
				} else {
					// Only the coordinates along btMove are set; the other axis keeps what
					// FindBlockOrder reported.
					if(btMove==Window32AndCst.LEFT_MOVE||btMove==Window32AndCst.RIGHT_MOVE) {
					ltRect.X=rcBlock.Left;ltRect.Width=rcBlock.Right-ltRect.X;
					rtRect.X=rcBlock.Left;rtRect.Width=rcBlock.Right-rtRect.X;
					rcSlider.X=rcBlock.Left;rcSlider.Width=rcBlock.Right-rcSlider.X;}
					else {
					ltRect.Y=rcBlock.Top;ltRect.Height=rcBlock.Bottom-ltRect.Y;
					rtRect.Y=rcBlock.Top;rtRect.Height=rcBlock.Bottom-rtRect.Y;
					rcSlider.Y=rcBlock.Top;rcSlider.Height=rcBlock.Bottom-rcSlider.Y;}
					ShrinkBlock(ltChild,ltRect,btMove);
					ShrinkBlock(rtChild,rtRect,btMove);
					if(pBlock.pminsliderwnd!=null)
						pBlock.pminsliderwnd.Bounds=rcSlider;
				}
			} else if(bLeftShow) {
				ShrinkBlock(ltChild,rcBlock,btMove);
			} else if(bRightShow) {
				ShrinkBlock(rtChild,rcBlock,btMove);
			}
		}
		else if(!pBlock.bempty) {
			pBlock.pfloatdockbar.Bounds=rcBlock;
			if(!pBlock.pfloatdockbar.Visible) pBlock.pfloatdockbar.HideOrShow(true);
			pBlock.pfloatdockbar.BringToFront();
			pBlock.pfloatdockbar.m_DFInternal.InitDockSize();
		}
	}
	/// <summary>
	/// Applies a size change reported by a section's Shrink. Growth goes through MoveSection
	/// without resizing the section, which pushes later sections out. Shrinkage pulls later
	/// sections in, collapses the slider to zero thickness at the section's inner edge, refits
	/// perpendicular stacks and recomputes the leftover.
	/// </summary>
	internal	void	ReAdjustSec(DOCKSECTION psec,int iSecIndex,byte btDockStyle,int ichange) {
		if(ichange!=0) {
			if(ichange>0) {
				if(btDockStyle==DockFloatControl.IDW_DOCKBAR_TOP||btDockStyle==DockFloatControl.IDW_DOCKBAR_BOTTOM)
					MoveSection(psec,btDockStyle,iSecIndex,false,0,ichange,null,false);
				else MoveSection(psec,btDockStyle,iSecIndex,false,ichange,0,null,false);
			} else {

				MoveSectionsInStack(btDockStyle,iSecIndex+1,ichange);
				byte btLTRBSides;
				int iLimitLT,iLimitRB;
				Rectangle rcSlider=psec.m_rc;
				if(btDockStyle==DockFloatControl.IDW_DOCKBAR_RIGHT||btDockStyle==DockFloatControl.IDW_DOCKBAR_LEFT) {
					btLTRBSides=DockFloatControl.IDW_DOCKBAR_TOP;
					iLimitLT=psec.m_rc.Top;
					iLimitRB=psec.m_rc.Bottom;
					rcSlider.Width=0;
					if(btDockStyle==DockFloatControl.IDW_DOCKBAR_LEFT)	rcSlider.X=psec.m_rc.Right;
					else rcSlider.X=psec.m_rc.Left;
				} else {

					rcSlider.Height=0;
					btLTRBSides=DockFloatControl.IDW_DOCKBAR_LEFT;
					iLimitLT=psec.m_rc.Left;
					iLimitRB=psec.m_rc.Right;
					if(btDockStyle==DockFloatControl.IDW_DOCKBAR_TOP) rcSlider.Y=psec.m_rc.Bottom;
					else rcSlider.Y=psec.m_rc.Top;
				}
				psec.m_pSliderWnd.Bounds=rcSlider;
				ShrinkSecs(btLTRBSides,iLimitLT,iLimitRB);
				ShrinkSecs((byte)(btLTRBSides+2),iLimitLT,iLimitRB);
				this.AdjustLeftOver();
			}
		}
	}
	/// <summary>
	/// Clips every section of one stack to the perpendicular range iLimitLT..iLimitRB;
	/// -32767..32767 lets each section refit to the whole client. Each section's reported change is
	/// applied right away, so ShrinkSecs may run again through ReAdjustSec.
	/// </summary>
	public void ShrinkSecs(int btDockStyle,int iLimitLT,int iLimitRB)
	{
		DOCKSECTION pSec;
		int ichange = 0;
		Rectangle rc=new Rectangle(0,0,0,0);
		rc=m_UserControl.ClientRectangle;
		for(int i=0;i<m_ppDockStacks[btDockStyle].m_DockSection.GetCount();i++) {
			pSec=(DOCKSECTION)m_ppDockStacks[btDockStyle].m_DockSection.m_ppPtr[i] ;
			ichange=0;
			pSec.Shrink(this,rc,(byte)btDockStyle,iLimitLT,iLimitRB,ref ichange);
			ReAdjustSec(pSec,i,(byte)btDockStyle,ichange);
		}
	}

	/// <summary>
	/// Sums thickness plus slider of visible sections in [iBegin, iEnd). iEnd -1 or beyond the
	/// count means the end of the stack. Example: visible widths 150 and 100 with a 4-pixel slider
	/// give 258.
	/// </summary>
	public int GetStackDisplayHW(byte btDockStyle,int iBegin,int iEnd) {
		int	 iSize=m_ppDockStacks[btDockStyle].m_DockSection.GetCount();
		if(iEnd==-1||iEnd>iSize) iEnd=iSize;
		int iLen=0;
		DOCKSECTION pSec;
		for(int i=iBegin;i<iEnd;i++) {
			pSec=(DOCKSECTION)m_ppDockStacks[btDockStyle].m_DockSection.m_ppPtr[i];
			if(pSec.m_bVisible) {
				if(btDockStyle==DockFloatControl.IDW_DOCKBAR_LEFT||btDockStyle==DockFloatControl.IDW_DOCKBAR_RIGHT )
					iLen+=pSec.m_rc.Width;
				else iLen+=pSec.m_rc.Height;
				iLen+=pSec.GetWH();
			}
		}
		return iLen;
	}

	/// <summary>
	/// Thickness from the frame edge through pNeiborSec, starting with foreign controls on that
	/// side. A null neighbour yields just the foreign thickness; a section not in the stack counts
	/// every visible section.
	/// </summary>
	public int GetStackDisplayHW(byte btDockStyle,DOCKSECTION pNeiborSec) {
		int iLen=m_iForeignWndHW[btDockStyle];
		if(pNeiborSec==null) return iLen;
		int	 iSize=m_ppDockStacks[btDockStyle].m_DockSection.GetCount();
		DOCKSECTION pSec;
		for(int i=0;i<iSize;i++) {
			pSec=(DOCKSECTION)m_ppDockStacks[btDockStyle].m_DockSection.m_ppPtr[i];
			if(pSec.m_bVisible) {
				if(btDockStyle==DockFloatControl.IDW_DOCKBAR_LEFT||btDockStyle==DockFloatControl.IDW_DOCKBAR_RIGHT )
					iLen+=pSec.m_rc.Width;
				else iLen+=pSec.m_rc.Height;
				iLen+=pSec.GetWH();
			}
			if(pSec==pNeiborSec) break;
		}
		return iLen;
	}
	/// <summary>
	/// Decides where a dragged bar would dock at screen point ptMove and fills pContext and
	/// pShowSize for the preview. It returns the side, or 255 for none. A drag within the bar's own
	/// frame is settled by DockToItself. Then the frame's outer band (even align codes) creates a
	/// new outermost section, and existing sections are tested through CheckDockCondition. Failing
	/// those, the leftover rectangle's band (odd codes) creates a new innermost section.
	/// </summary>
	public virtual byte CanDock(CTmpDockContext pContext,CDockCheck pCheckInterface,
		Point ptMove,ref Size pShowSize) {
		Rectangle rcMainFrame=new Rectangle(0,0,0,0);
		rcMainFrame=m_UserControl.ClientRectangle;
		rcMainFrame.X+=m_iForeignWndHW[0];
		rcMainFrame.Width-=m_iForeignWndHW[0]+m_iForeignWndHW[2];
		rcMainFrame.Y+=m_iForeignWndHW[1];
		rcMainFrame.Height-=m_iForeignWndHW[1]+m_iForeignWndHW[3];
		Rectangle rcfloat=new Rectangle(0,0,0,0);
		rcfloat=pContext.m_rcWindow;
		int height=rcfloat.Height;
		int width=rcfloat.Width;
		// iSmallDim is the smaller side of the floating window, passed to the size callbacks.
		int iSmallDim=(width<height)?width:height;
		pContext.m_bNewSec=false;
		pShowSize.Width=width;
		pShowSize.Height=height;
		if(!DockToItself(pContext,ref pShowSize,width,height,ref rcfloat,ptMove)) 
			return pContext.m_btDockStyle;
		// AlignRect works in screen coordinates, like ptMove.
		rcMainFrame=m_UserControl.RectangleToScreen(rcMainFrame);
		byte btAlign=AlignRect(ref rcMainFrame,ptMove);
		pContext.m_iSecIndex=0;
		pContext.m_pBlock=null;
		pContext.m_btDockStyle=0;
		if(btAlign!= 255 && btAlign%2==0)
		{
			
			pContext.m_btDockStyle = (byte)(btAlign/2);
			pCheckInterface.GetSize(ref pShowSize,iSmallDim,ref rcMainFrame,false);
			pContext.m_bNewSec = true;
			GetDockLeftTop(pContext,ref rcMainFrame,ref pShowSize);
			return (byte)(btAlign/2);
		}
		bool notcheckflag=true;
		DockFloatControl pOldFlag=null,pDockWindow=null;
		int oldsides=255;
		int iMarkIndex=0;
		btAlign=255;
		// The first side hit with an odd code or a marked section index ends the scan. Other hits
		// are only kept in btAlign and pOldFlag while scanning continues.
		for(int i=0;i<4;i++) {
			byte ifalign=this.CheckDockCondition(pContext,(byte)i,ptMove,ref pShowSize,iSmallDim,out pDockWindow,ref iMarkIndex);
			if(ifalign!= 255) {
				if((ifalign+1)%2==0||iMarkIndex>=0) {
					pOldFlag=pDockWindow;
					oldsides=i;	
					btAlign=ifalign;
					if(iMarkIndex<0) break;
					else {
						pContext.m_iSecIndex=iMarkIndex;
						break;
					}
				} else if(notcheckflag) {
					btAlign=ifalign;
					pOldFlag=pDockWindow;
					oldsides=i;
				}
			}
		}
		bool fmoved=false;
		Rectangle rclft=new Rectangle(0,0,0,0);
		rclft=m_rcLeftOver;
		rclft=m_UserControl.RectangleToScreen(rclft);
		// Hovering over the bar itself refuses docking there, and returns at once unless the point
		// is inside the leftover.
		if(pContext.m_pBar!=null&&pContext.m_pBar==pOldFlag) {
			pContext.m_btDockStyle=255;
			fmoved=true;
			if(!PtInRect(rclft,ptMove)) return pContext.m_btDockStyle;
		}
		if(!fmoved&&btAlign!=255&&(btAlign+1)%2==0) {
			pContext.m_btDockStyle=(byte)(btAlign/2);
			if(pOldFlag!=null) pCheckInterface.GetSize(ref pShowSize,iSmallDim,ref rcMainFrame,true);
			else {

				rcMainFrame.X=rcMainFrame.Y=0;
				rcMainFrame.Width=pShowSize.Width;
				rcMainFrame.Height=pShowSize.Height;
				pCheckInterface.GetSize(ref pShowSize,iSmallDim,ref rcMainFrame,false);

			}
			pCheckInterface.SaveParm((byte)oldsides,pOldFlag,(byte)(btAlign/2));
		} else {
			// The leftover band is the last chance; a hit there appends a section (index -1) on
			// that side.
			btAlign=AlignRect(ref rclft,ptMove);
			if(btAlign!=255) {
				pContext.m_btDockStyle=(byte)(btAlign/2);
				pCheckInterface.GetSize(ref pShowSize,iSmallDim,ref m_rcLeftOver,false);
			}
			if(btAlign!=255&&(btAlign+1)%2==0) {
				pContext.m_iSecIndex=-1;
				pContext.m_pBlock=null;
				pContext.m_btDockStyle=(byte)(btAlign/2);
				pContext.m_btMinStyle=(byte)(btAlign/2);
				GetDockLeftTop(pContext,ref rclft,ref pShowSize);
			} else pContext.m_btDockStyle=255;
			pContext.m_bNewSec=true;
		}
		return pContext.m_btDockStyle;
	}
	/// <summary>
	/// Scans the visible sections of one stack for a dock target. CheckDockInBlock returns an align
	/// code and a mark. Mark 0 means dock into section i, and mark 1 means a new section at i
	/// placed over section i. Mark 2 means a new section after i, placed over the next visible
	/// section or just inside section i when there is none. Returns the code of the first accepted
	/// hit, else the last code seen.
	/// </summary>
	public byte CheckDockCondition(CTmpDockContext pContext,byte btDockStyle,
		Point ptMove,ref Size pShowSize,int iSmallDim,
		out DockFloatControl ppDockWnd,ref int iNewSecIndex) {
		
		DOCKSECTION pDockSec;
		byte	btAlign=255;
		ppDockWnd=null; 
		int iReMark=0;

		int   iSize=m_ppDockStacks[btDockStyle].m_DockSection.GetCount();
		for(int i=0;i<iSize;i++) {
			iNewSecIndex=-1;
			pDockSec=(DOCKSECTION)m_ppDockStacks[btDockStyle].m_DockSection.m_ppPtr[i];
			if(pDockSec.m_bVisible) {
				btAlign= pDockSec.CheckDockInBlock(this,pContext,ptMove,ref pShowSize,iSmallDim,out ppDockWnd,ref iReMark);
				// A hit counts when its code is odd and not 255, or when a mark of 1 or more asks
				// for a new section.
				if((btAlign+1)%2==0&&btAlign!=255||iReMark>=1) {
					if(iReMark==0||iReMark==1) {
						iNewSecIndex=i;
						if(iReMark==1) 
							this.GetDockLeftTop(pContext,btDockStyle,pDockSec,ref pShowSize);
					} else if(iReMark==2) {
						int iSiz1=m_ppDockStacks[btDockStyle].m_DockSection.GetCount();
						int j;
						bool bFound=false;
						for(j=i+1;j<iSiz1;j++) {
							DOCKSECTION psec=(DOCKSECTION)m_ppDockStacks[btDockStyle].m_DockSection.m_ppPtr[j];
							if(psec.m_bVisible) {
								pDockSec=psec;
								bFound=true;
								break;
							}
						}
						if(bFound) {
							this.GetDockLeftTop(pContext,btDockStyle,pDockSec,ref pShowSize);
						} 
						else {
							// With no visible section further in, the preview sits against section
							// i's inner edge, e.g. right of a left section or above a bottom one.
							Rectangle rc=new Rectangle(0,0,0,0);
							rc=pDockSec.m_rc;
							rc=m_UserControl.RectangleToScreen(rc);
							if(btDockStyle==DockFloatControl.IDW_DOCKBAR_TOP) {
								pContext.m_iX=rc.X;
								pContext.m_iY=rc.Y+rc.Height;
							} else if(btDockStyle==DockFloatControl.IDW_DOCKBAR_LEFT)	{
								pContext.m_iX=rc.Left+rc.Width;
								pContext.m_iY=rc.Y;
							}
							else if(btDockStyle==DockFloatControl.IDW_DOCKBAR_RIGHT)	{
								pContext.m_iX=rc.X-pShowSize.Width;
								pContext.m_iY=rc.Y;
							}else{
							
								pContext.m_iX=rc.X;
								pContext.m_iY=rc.Y-pShowSize.Height;
							}
						}
						iNewSecIndex=i+1;
					}
					// m_bNewSec tells the caller a new section must be made rather than joining
					// section i.
					if(iReMark>0) pContext.m_bNewSec=true;
					else pContext.m_bNewSec=false;
					return btAlign;
				}
			}
		}
		return btAlign;
	}
	/// <summary>
	/// Classifies ptMove against pRect using a band CANDOCKHW wide. Inside the rectangle the left,
	/// top, right and bottom edges are tested in that order, so a point near a corner takes the
	/// left or top code. Outside, only points level with the rectangle beside it, or above or below
	/// within its width, count. 255 means no band was hit.
	/// </summary>
	public static byte AlignRect(ref Rectangle pRect,Point ptMove) {
		byte btAlign = 255;
		if(PtInRect(pRect,ptMove)) {
			if(ptMove.X-pRect.Left>0&&ptMove.X-pRect.Left<=Window32AndCst.CANDOCKHW) 
				btAlign=Window32AndCst.IDW_ALIGN_LEFT_INSIDE;
			else if(ptMove.Y-pRect.Top>0&&ptMove.Y-pRect.Top<=Window32AndCst.CANDOCKHW) 
				btAlign=Window32AndCst.IDW_ALIGN_TOP_INSIDE;
			else if(ptMove.X-pRect.Right<0&&ptMove.X-pRect.Right>=-Window32AndCst.CANDOCKHW) 
				btAlign=Window32AndCst.IDW_ALIGN_RIGHT_INSIDE;
			else if(ptMove.Y-pRect.Bottom<0&&ptMove.Y-pRect.Bottom>=-Window32AndCst.CANDOCKHW) 
				btAlign=Window32AndCst.IDW_ALIGN_BOTTOM_INSIDE;
		} else if(ptMove.Y>pRect.Top&&ptMove.Y<pRect.Bottom) {
			if(ptMove.X-pRect.Left<0&&ptMove.X-pRect.Left>=-Window32AndCst.CANDOCKHW) 
				btAlign=Window32AndCst.IDW_ALIGN_LEFT_OUTSIDE;
			else if(ptMove.X-pRect.Right>0&&ptMove.X-pRect.Right<=Window32AndCst.CANDOCKHW) 
				btAlign=Window32AndCst.IDW_ALIGN_RIGHT_OUTSIDE;
		} else if(ptMove.X>pRect.Left&&ptMove.X<pRect.Right) {
			if(ptMove.Y-pRect.Top<0&&ptMove.Y-pRect.Top>=-Window32AndCst.CANDOCKHW) 
				btAlign=Window32AndCst.IDW_ALIGN_TOP_OUTSIDE;
			else if(ptMove.Y-pRect.Bottom>0&&ptMove.Y-pRect.Bottom<=Window32AndCst.CANDOCKHW) 
				btAlign=Window32AndCst.IDW_ALIGN_BOTTOM_OUTSIDE;
		}
		return btAlign;
	}
	/// <summary>
	/// Returns this frame only when CanDock chose one of the four sides; any value above 3, such as
	/// 255, means no dock.
	/// </summary>
	public CBaseFrame FrameCanDock(CTmpDockContext pContext,CDockCheck pCheck,
		Point ptMove,ref byte btDockStyle,ref Size pShowSize) {
		btDockStyle=CanDock(pContext,pCheck,ptMove,ref pShowSize);
		if(btDockStyle>3) return null;
		else return this; 
	}
	public virtual void GetRealClient(ref Rectangle rc) {
		rc=m_UserControl.ClientRectangle;
	}
	/// <summary>
	/// Inactivates every visible bar except pFloatBar. bDockOnly limits this to bars in dock-many
	/// frames. When an inactivated bar lives in a frame that does not dock many, that frame's drag
	/// label is switched off as well, unless it is pFloatBar's own frame.
	/// </summary>
	public void InactivateDocked(DockFloatControl pFloatBar,bool bDockOnly) {
		if(DockFloatControl.m_pArrayPtr==null)	return;
		int icount=DockFloatControl.m_pArrayPtr.GetCount();
		DockFloatControl pBar;
		for(int i=0;i<icount;i++) {
			pBar=(DockFloatControl)DockFloatControl.m_pArrayPtr.m_ppPtr[i];
			if(pFloatBar==null||(pFloatBar!=null&&pFloatBar!=pBar)) {
				if(pBar.Visible) {
					bool bRedraw=false;
					if(!bDockOnly) {	
						if(pBar.m_DragLabel.m_iActive!=0||(pBar.m_pCurDockFrame!=null&&
							!pBar.m_pCurDockFrame.m_bDockMany)) bRedraw=true;
						pBar.Inactivate();
					} else if(pBar.m_pCurDockFrame!=null&&pBar.m_pCurDockFrame.m_bDockMany) {
						if(pBar.m_DragLabel.m_iActive !=0||(pBar.m_pCurDockFrame!= null&&
							!pBar.m_pCurDockFrame.m_bDockMany)) bRedraw=true;
						pBar.Inactivate();
					}
					if(bRedraw &&  pBar.m_pCurDockFrame!= null &&!pBar.m_pCurDockFrame.m_bDockMany) {
						if(pFloatBar==null || pBar.m_pCurDockFrame != pFloatBar.m_pCurDockFrame) {
							(((CMiFrameWnd)pBar.m_pCurDockFrame)).ActivateDragLabel(false);
						}
					}
				}
			}
		}
		
	}
	/// <summary>
	/// Sums the thickness of visible children docked with WinForms Dock that are not dock bars, per
	/// side in the order left, top, right, bottom. With no container the array is left as it was.
	/// </summary>
	public void GetForeignHW(int[] pForeignHW,bool bCheckHide) {
		if(m_UserControl==null) return;
		for(int i=0;i<4;i++) 
			pForeignHW[i]=0;
		foreach(Control com in m_UserControl.Controls) {
			if((!(com is DockFloatControl))&&com.Visible) {
				if(com.Dock==DockStyle.Bottom)    pForeignHW[3]+=com.Size.Height;
				else if(com.Dock==DockStyle.Top)  pForeignHW[1]+=com.Size.Height;
				else if(com.Dock==DockStyle.Left) pForeignHW[0]+=com.Size.Width;
				else if(com.Dock==DockStyle.Right) pForeignHW[2]+=com.Size.Width;
			}
		}
	}
	
	/// <summary>
	/// Preview origin, in screen coordinates, for docking into an existing section: left and top
	/// start at its corner, bottom aligns to its bottom edge and right to its right edge.
	/// </summary>
	public void GetDockLeftTop(CTmpDockContext pContext,byte btDockStyle,DOCKSECTION pSec,ref Size pShowSize) {
		Rectangle rc=new Rectangle(0,0,0,0);
		rc=pSec.m_rc;
		rc=m_UserControl.RectangleToScreen(rc);
		if(btDockStyle==DockFloatControl.IDW_DOCKBAR_LEFT||btDockStyle==DockFloatControl.IDW_DOCKBAR_TOP)	{
			pContext.m_iX=rc.Left;
			pContext.m_iY=rc.Top;
		}  else if(btDockStyle==DockFloatControl.IDW_DOCKBAR_BOTTOM) {
			pContext.m_iX=rc.Left;
			pContext.m_iY=rc.Bottom-pShowSize.Height;
		} else {
			pContext.m_iX=rc.Right-pShowSize.Width;
			pContext.m_iY=rc.Top;
		}
	}
	/// <summary>
	/// Same placement rule for a bare rectangle, using the side already in pContext.
	/// </summary>
	public static void GetDockLeftTop(CTmpDockContext pContext,ref Rectangle rcDock,ref Size pShowSize) {
			pContext.m_iX=rcDock.Left;
			pContext.m_iY=rcDock.Top;
			if(pContext.m_btDockStyle==DockFloatControl.IDW_DOCKBAR_RIGHT)	{
				pContext.m_iX=rcDock.Right-pShowSize.Width;
			} else if(pContext.m_btDockStyle==DockFloatControl.IDW_DOCKBAR_BOTTOM)	{
				pContext.m_iY=rcDock.Bottom-pShowSize.Height;
			}
	}

	/// <summary>
	/// Handles a drag over the bar's own frame. It returns false when the drop is settled and true
	/// when normal checks should go on. For a general drag, a point on the caption or tab strip
	/// keeps the current place, and a tab point also reorders tabs. A point elsewhere in the bar is
	/// accepted only when dragging a tab of a group with at least two tabs; then the body below the
	/// caption, minus the tab strip, is split toward the nearest edge.
	/// </summary>
	public bool DockToItself(CTmpDockContext pContext,ref Size pShowSize,int iwidth,int iheight,
		ref Rectangle prcfloat,Point ptMove) {
		if(pContext.m_pBar.m_pCurDockFrame!=this) return true;
		Rectangle rcCapRect=new Rectangle(0,0,0,0);
		if(PtInRect(prcfloat,ptMove)&&pContext.m_bGeneral) {		
			rcCapRect=pContext.m_pBar.m_DragLabel.ClientRectangle;
			bool bPtInCapArea=PtInRect(rcCapRect,ptMove);
			bool fInTab=pContext.m_pBar.m_pCurBlock.IfInTab(ptMove);
			if(bPtInCapArea||fInTab) { 
				pContext.m_iSecIndex=pContext.m_iCurSecIndex;
				pContext.m_pBlock=pContext.m_pCurBlock;
				pContext.m_btDockStyle=pContext.m_btCurDockStyle;
					pShowSize.Width=iwidth;
					pShowSize.Height=iheight;
					GetDockLeftTop(pContext,ref prcfloat,ref pShowSize);
				if(fInTab) {
					pContext.m_pBar.HandleDockSameBlock(ref ptMove);
					pContext.m_bInTab=true;
				}
				pContext.m_btMinStyle=255;
				return false;
			}
				if(DockFloatControl.m_iDragClickFlag!=Window32AndCst.DRAGONTAB 
					||pContext.m_pBar.m_pCurBlock.pdragtab==null ||
					(pContext.m_pBar.m_pCurBlock.pdragtab!=null&& pContext.m_pBar.m_pCurBlock.pdragtab.m_Tabs.GetCount()<2))
				{
					pContext.m_btDockStyle=255;
					return true;
				}
				prcfloat.Y=rcCapRect.Bottom;
				prcfloat.Height=prcfloat.Bottom-prcfloat.Y-Window32AndCst.TABHEIGHT;
				
				byte	btAlign=AlignRect(ref prcfloat,ptMove);
				if(btAlign!=255) {
					// The odd/even code pair for an edge becomes a dock side, e.g. 3 or 4 gives 1.
					btAlign=(byte)((btAlign-1)/2);
					pContext.m_iSecIndex=pContext.m_iCurSecIndex;
					pContext.m_pBlock=pContext.m_pCurBlock;
					if(btAlign==DockFloatControl.IDW_DOCKBAR_LEFT||btAlign==DockFloatControl.IDW_DOCKBAR_RIGHT)
					{
						Size sizeSave=pContext.m_pBar.m_sizePreFloating;
						pShowSize.Width=sizeSave.Width;
						// The saved floating width is halved when it would fill the area, e.g. 300
						// in a 250-wide body gives 150. The height check below uses strictly
						// greater.
						if(pShowSize.Width>=(prcfloat.Right-prcfloat.Left))
							pShowSize.Width/=2;
						pShowSize.Height=(prcfloat.Bottom-prcfloat.Top);
					}
					else {
						Size sizeSave=pContext.m_pBar.m_sizePreFloating;
						pShowSize.Height=sizeSave.Height;
						if(pShowSize.Height>(prcfloat.Bottom-prcfloat.Top))
							pShowSize.Height/=2;
					}
					if(btAlign==DockFloatControl.IDW_DOCKBAR_LEFT||btAlign==DockFloatControl.IDW_DOCKBAR_TOP) {
						pContext.m_iX=prcfloat.Left;
						pContext.m_iY=prcfloat.Top;
					} else if(btAlign==DockFloatControl.IDW_DOCKBAR_BOTTOM)	{
						pContext.m_iX=prcfloat.Left;
						pContext.m_iY=prcfloat.Bottom-pShowSize.Height;
					}
					else {
						pContext.m_iX=prcfloat.Right-pShowSize.Width;
						pContext.m_iY=prcfloat.Top;
					}
					pContext.m_btDockStyle=pContext.m_btCurDockStyle;
					// m_btMinStyle records the edge of the block to split, while the dock side
					// stays the bar's current side.
					pContext.m_btMinStyle=btAlign;
					return false;
				}
		}
		return true;
	}

	private void	CreateMiniFontAndBmp() {			
	}
	/// <summary>
	/// Restores every visible bar's floating frame to normal size and makes the main frame its
	/// owner again.
	/// </summary>
	internal void OnMainFrameRestore() {
		int icount=DockFloatControl.m_pArrayPtr.GetCount();
		for(int i=0;i<icount;i++) {
			DockFloatControl bar=(DockFloatControl)DockFloatControl.m_pArrayPtr.m_ppPtr[i];
			if(bar.Visible&&bar.m_pCurDockFrame!=null&&!bar.m_pCurDockFrame.m_bDockMany) {
				Form com=(Form)bar.m_pCurDockFrame.m_UserControl;
				com.WindowState=FormWindowState.Normal;
				com.Owner=(Form)DockFrame.baseFrame.m_UserControl;
			}
		}
	}
	/// <summary>
	/// Turns every visible bar's floating frame into its own minimized taskbar window, titled after
	/// the bar and without an owner, so it can be reached while the main frame is minimized.
	/// </summary>
	internal void OnMainFrameMinimize() {
		int icount=DockFloatControl.m_pArrayPtr.GetCount();
		for(int i=0;i<icount;i++) {
			DockFloatControl bar=(DockFloatControl)DockFloatControl.m_pArrayPtr.m_ppPtr[i];
			if(bar.Visible&&bar.m_pCurDockFrame!=null&&!bar.m_pCurDockFrame.m_bDockMany) {
				Form com=(Form)bar.m_pCurDockFrame.m_UserControl;
				com.MaximizeBox=true;
				com.Text=bar.Text;
				com.ShowInTaskbar=true;
				com.Owner=null;
				com.WindowState=FormWindowState.Minimized;
			}
		}
	}
	/// <summary>
	/// Empties all four section lists; pin slots and windows are not touched here.
	/// </summary>
	public void RemoveAllSections() {
		for(int j=0;j<4;j++) {
			 m_ppDockStacks[j].m_DockSection.Reset();
		}
	}
}
}
