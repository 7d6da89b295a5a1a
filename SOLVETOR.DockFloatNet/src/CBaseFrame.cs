/*
 * Holds the frame's shared state and its non-layout services. These are system metrics, caption
 * fitting for tab strips, the message-filter handlers for menu shortcuts and pin popups, turning
 * bars into saved placeholders, locating a bar's saved place, and saving and loading the
 * arrangement through DFStatesIO. Loading reads each side into m_ppRegDockStacks, reconciles
 * neighbour indices between perpendicular sides, and appends hidden sections after the existing
 * ones. The neighbour indices are then turned into section references.
 */
using System;
using System.Drawing;

using System.Windows.Forms;
using Microsoft.Win32;
using SOLVETOR.DockFloatNet;

namespace SOLVETOR.DockFloatNet {
internal partial class CBaseFrame {
	/// <summary>
	/// Refreshed by InitWorkArea; spans all screens when more than one monitor exists.
	/// </summary>
	static public System.Drawing.Rectangle m_rcWorkArea = SystemInformation.WorkingArea;
	static public int    m_iHorPixels=0;
	static public int    m_iVerPixels=0;
	static public System.Drawing.Font   m_MenuFont = SystemInformation.MenuFont;
	static public System.Drawing.Font   m_MiniFont = SystemInformation.MenuFont;
	static public System.Drawing.Size   m_sizeFrameBorder = SystemInformation.FrameBorderSize;
	static public bool m_bAutoAdjustPinSec = true;
	/// <summary>
	/// Indexed like m_ppDockStacks: left, top, right, bottom.
	/// </summary>
	static public String[] szRegSections={"LeftSectionsPro","TopSectionsPro","RightSectionsPro","BottomSectionsPro"};
	static public String DEFAULTREGDIR="EVVIBEX\\XDockFloat";
	public bool m_bHookMouseDown=false;
	public bool m_bInSendCmd=false;
	public bool m_bHasControlKey=false;
	public bool m_bHasShiftKey=false;
	public System.Windows.Forms.ContainerControl m_UserControl = null;
	public System.Windows.Forms.Control m_MDIClientControl=null;
	public System.Windows.Forms.Control m_LeftOverControl=null;
	public bool m_bDockMany = true;
	/// <summary>
	/// One stack per side. Index 0 is the section nearest the frame edge, and each later one sits
	/// further in.
	/// </summary>
	public DOCKSTACK[] m_ppDockStacks = null;
	public int m_iCliHeight=0;
	public int m_iCliWidth =0;
	/// <summary>
	/// The central rectangle not covered by any stack, in client coordinates.
	/// </summary>
	public System.Drawing.Rectangle m_rcLeftOver=new System.Drawing.Rectangle(0,0,0,0);

	/// <summary>
	/// Per-side thickness of foreign WinForms-docked controls, last seen by Relayout.
	/// </summary>
	public int [] m_iForeignWndHW=null;
	/// <summary>
	/// One pin section per side, null when that side has none.
	/// </summary>
	public CPinDOCKSECTION[] m_ppPinSections=null;
	public CPinPopupFrame m_pPinPopupFrame=null;
	/// <summary>
	/// Sections read from saved state, per side, before they become real sections.
	/// </summary>
	protected CArrayPtr[] m_ppRegDockStacks=null;
	/// <summary>
	/// Version read by LoadDockStates; LoadBlock uses it to handle older layouts.
	/// </summary>
	protected int m_iFileVer=0;
	public int m_iDockTitleStyle=0;
	/// <summary>
	/// Passed with the version number to WriteVersion and ReadVersion.
	/// </summary>
	public static String PERSISTKEY="DFVER1400";
	static public bool m_bPopupMenu=false;
	static public bool m_bMouseHook=false;
	static public Filter m_Filter=null;
	/// <summary>
	/// Thickness given to a pin section by AddPin.
	/// </summary>
	static public int PINSECTIONWH=22;

	/// <summary>
	/// bDockMany is true for a frame that docks on all four sides and false for a floating frame.
	/// The leftover area starts at -4000, the mark MoveSection tests for "never computed".
	/// </summary>
	public CBaseFrame(bool bDockMany=true) {
		m_bDockMany=bDockMany;
		m_ppDockStacks=new DOCKSTACK[4];
		m_ppRegDockStacks=new CArrayPtr[4];
		m_ppPinSections=new CPinDOCKSECTION[4];
		m_iForeignWndHW=new int[4];
		m_rcLeftOver=new System.Drawing.Rectangle(-4000,-4000,0,0);
	}


	/// <summary>
	/// Lays tabs end to end from iBegin. Each tab is as wide as its measured text plus two border
	/// gaps, plus icon room when the bar has an icon. When the total runs past the strip length
	/// (client length along the strip minus 2), every tab edge is scaled proportionally. Example
	/// with iBegin 0, 200 available and tabs of 150 and 100: they become 0..120 and 120..200.
	/// Captions are then shortened to their new widths.
	/// </summary>
	static public void RelayoutTabs(CArrayPtr pTabs,Control Ctrl,System.Drawing.Font hFont,byte btDockStyle,int iBegin) {
		if(pTabs.GetCount()<=0) return;
		System.Drawing.Size retsize=new System.Drawing.Size();
		System.Drawing.Rectangle rc=new System.Drawing.Rectangle();
		rc=Ctrl.ClientRectangle;
		if(btDockStyle==DockFloatControl.IDW_DOCKBAR_TOP||btDockStyle==DockFloatControl.IDW_DOCKBAR_BOTTOM)
			retsize.Width=rc.Right-2-iBegin;
		else
			retsize.Width=rc.Bottom-2-iBegin;
		if(retsize.Width<0) retsize.Width=0;
		int iTabs=pTabs.GetCount();
		int end=iBegin;	
		CTabPosText tabPosText=null;
		System.Drawing.Size textsize=new System.Drawing.Size();
		int i;
		// iOrg keeps each tab's unscaled width so ShrinkText can tell whether a caption was
		// squeezed.
		int[] iOrg=new int[iTabs];
		System.Drawing.Graphics dc=Ctrl.CreateGraphics();
		for(i=0;i<iTabs;i++) {
				tabPosText=(CTabPosText)pTabs.m_ppPtr[i];
				tabPosText.m_iBegin=end;
				System.Drawing.SizeF textsizeF=dc.MeasureString(tabPosText.m_sOrgText,hFont);
				textsize.Width=(int)textsizeF.Width;
				textsize.Height=(int)textsizeF.Height;
				tabPosText.m_iEnd=end+textsize.Width+2*Window32AndCst.HTEXTBORDERGAP;
				if(tabPosText.m_pBar.m_Icon!=null) tabPosText.m_iEnd+=(Window32AndCst.ICONSIZE+Window32AndCst.ICONTEXTGAP);
				iOrg[i]=tabPosText.m_iEnd-end;
				end=tabPosText.m_iEnd;
		}
		dc.Dispose();
		if(end<=iBegin) return;
		if(end>retsize.Width) {
			for(i=0;i<iTabs;i++) {
				tabPosText=(CTabPosText)pTabs.m_ppPtr[i];
				tabPosText.m_iBegin=(tabPosText.m_iBegin-iBegin)*(retsize.Width)/(end-iBegin)+iBegin;
				tabPosText.m_iEnd=(tabPosText.m_iEnd-iBegin)*(retsize.Width)/(end-iBegin)+iBegin;
			}
		}
		for(i=0;i<iTabs;i++) {
			tabPosText=(CTabPosText)pTabs.m_ppPtr[i];
			int iWidth=0;
			if(tabPosText.m_pBar.m_Icon!=null)iWidth=(Window32AndCst.ICONSIZE+Window32AndCst.ICONTEXTGAP);
			tabPosText.m_sText=ShrinkText(Ctrl,hFont,tabPosText.m_sOrgText,tabPosText.m_iEnd-tabPosText.m_iBegin,iOrg[i],2*Window32AndCst.HTEXTBORDERGAP,iWidth);
		}
	}
	/// <summary>
	/// Measures text with a graphics object from Ctrl; fractional widths are truncated.
	/// </summary>
	static public void GetTextSize(Control Ctrl, System.Drawing.Font hFont,string sText, ref System.Drawing.Size	size) {
		System.Drawing.Graphics dc=Ctrl.CreateGraphics();
		if(dc!=null) {
			SizeF sizef=dc.MeasureString(sText,hFont);
			size.Width=(int)sizef.Width;
			size.Height=(int)sizef.Height;
			dc.Dispose();
			return;
		}
	}
	/// <summary>
	/// Fits sOrgText into iReal pixels when it needs iRequest. If it already fits, a copy of the
	/// whole text is returned. Otherwise the usable width is iReal minus the border gap, 3 more
	/// pixels and iReserve, and a negative result gives an empty caption. Example: iReal 120,
	/// iRequest 150, gap 8, no icon gives 109 pixels for prefix plus dots.
	/// </summary>
	static public String ShrinkText(Control Ctrl, System.Drawing.Font hTextFont,string sOrgText, int iReal, int iRequest, int iBorderGap, int iReserve) {
		string sText,sRet="";
		string sAdd="";
		System.Drawing.Size size=new System.Drawing.Size();

		if(iReal<iRequest) {	
			iReal-=iBorderGap;
			iReal-=3;
			iReal-=iReserve;
			if(iReal<0) {
				sRet=sAdd;
			} else {
				bool bIn=true;
				int i;
				// Adds dots one at a time, up to three. If even the dots alone are too wide, the
				// caption is just the dots that still fit, with no letters.
				for(i=0;i<3;i++) {
					sAdd+=".";
					GetTextSize(Ctrl,hTextFont,sAdd,ref size);
					if(size.Width>iReal) {
						sRet=sAdd.Substring(1);
						bIn=false;
						break;
					}				
				}
				if(bIn) {
					int len=sOrgText.Length;
					// Adds one more leading character at a time, with the dots appended, and stops
					// at the first prefix whose width exceeds iReal. The prefix before it, which
					// still fits, is what gets returned.
					for(i=0;i<len;i++) {
						sText=sOrgText.Substring(0,i+1);
						sText+=sAdd;
						GetTextSize(Ctrl,hTextFont,sText,ref size);
						if(size.Width>iReal) {
							sRet=sOrgText.Substring(0,i)+sAdd;
							break;
						} 
					}
				}
			}
		} else {
			sRet=sAdd;
			sRet=String.Copy(sOrgText);
		}
		return sRet;
	}
	static public void SetRectEmpty(ref System.Drawing.Rectangle rc) {
		rc.X=rc.Y=rc.Width=rc.Height=0;
	}
	/// <summary>
	/// Screen rectangle of a control: its bounds converted through its parent, or the bounds as
	/// they are for a control without a parent.
	/// </summary>
	static public void GetWindowRect(System.Windows.Forms.Control com,ref Rectangle rcScreen) {
		System.Windows.Forms.Control parent=com.Parent;
		System.Drawing.Rectangle rcBound=com.Bounds;
		if(parent!=null) rcBound=parent.RectangleToScreen(rcBound);
		rcScreen=rcBound;
	}
	/// <summary>
	/// Edges are excluded, so a point on the border is outside.
	/// </summary>
	static public bool PtInRect(System.Drawing.Rectangle rcfloat,System.Drawing.Point ptMove) {
		if(ptMove.X>rcfloat.Left && ptMove.X<rcfloat.Right && 
		ptMove.Y>rcfloat.Top && ptMove.Y<rcfloat.Bottom) return true;
		return false;
	}
	public void SetComponent(System.Windows.Forms.ContainerControl userControl) {
		m_UserControl=userControl;
	}
	public System.Windows.Forms.ContainerControl GetComponent() {
		return m_UserControl;
	}
	/// <summary>
	/// Closes any open pin popup and clears the hook flag.
	/// </summary>
	internal void RemovePinPopup() {
		if(m_pPinPopupFrame!=null) {
			m_pPinPopupFrame.Dispose();			
			m_pPinPopupFrame=null;
			}
		if(m_bMouseHook) {
			m_bMouseHook=false;
		}
	}
	internal void InitWorkArea() {
		m_rcWorkArea=SystemInformation.WorkingArea;
		if(SystemInformation.MonitorCount>1) m_rcWorkArea=SystemInformation.VirtualScreen;
	}	
	/// <summary>
	/// Turns a bar into a saved placeholder. Its pins are removed on every side, then the section
	/// trees are searched and the first block holding the bar is converted by MarkRemoveBlock.
	/// Returns whether such a block was found.
	/// </summary>
	public bool MarkRemoved(DockFloatControl pBar){
		if(m_bDockMany) {
			for(int i=0;i<4;i++) {
				if(m_ppPinSections[i]!=null) {
					RemovePin((Byte)i,pBar);
				}
			}
		}
		for(int i=0;i<4;i++) {
			int iSize=m_ppDockStacks[i].m_DockSection.GetCount();
			for(int j=0;j<iSize;j++) {
				DOCKSECTION psec=(DOCKSECTION)m_ppDockStacks[i].m_DockSection.m_ppPtr[j];
				if(MarkRemoveBlock(psec.m_pDockState,pBar)) return true;
			}
		}
		return false;
	}	
	/// <summary>
	/// Nearest ancestor that is a SizeWnd or DockFrame, or null when there is none.
	/// </summary>
	static internal Control GetTopParentOfActive(Control msgCtrl) {
		while(msgCtrl!=null) {
			if(msgCtrl is SizeWnd) return msgCtrl;
			else if(msgCtrl is DockFrame) return msgCtrl;
			else {
				msgCtrl=msgCtrl.Parent;
			}
		}
		return null;
	}
	/// <summary>
	/// Searches a menu tree depth first for an item whose Shortcut equals iKey, a modifier-plus-key
	/// value. It sends that item's command to the container as WM_COMMAND and reports success.
	/// </summary>
	internal bool CheckMatchMenomic(Menu mParent,Menu.MenuItemCollection mItems,int iKey) {
		int size=mItems.Count;
		for(int i=0;i<size;i++) {
			MenuItem subItem=mItems[i];
			if((int)subItem.Shortcut==iKey) {
				int iCmdID=Window32AndCst.GetMenuItemID(mParent,i);
				Window32AndCst.SendMessage(m_UserControl.Handle.ToInt32(),Window32AndCst.WM_COMMAND,iCmdID,0);
				return true;
			}
			if(this.CheckMatchMenomic(subItem,subItem.MenuItems,iKey)) return true;
		}
		return false;
	}
	/// <summary>
	/// Keyboard filter that forwards menu shortcuts typed while focus is in a docked window. It
	/// returns true only for a key that ran a menu item, so that key does not reach the window
	/// as well; every other key message goes on.
	/// </summary>
	internal	bool HandleKeyInputFilter(ref Message m) {	
		int msgID=m.Msg;
		// Keys.Menu is the Alt key. Pressing Alt inside a docked SizeWnd, or outside any
		// dock container, moves focus back to the main control so its menu gets the keystroke.
		if((int)Keys.Menu==m.WParam.ToInt32()) { // handle Alt key active bar
			Control parent=GetTopParentOfActive( Control.FromHandle(m.HWnd));
			if((parent is SizeWnd) || (parent==null)) m_UserControl.Focus();
		} else if(msgID==Window32AndCst.WM_KEYUP) {
			m_bHasControlKey=false;
			m_bInSendCmd=false;
			m_bHasShiftKey=false;			
			return false;
		}

		if(m.Msg==Window32AndCst.WM_KEYDOWN||m.Msg==Window32AndCst.WM_SYSKEYDOWN) {
			// The Control and Shift keys only set flags and never trigger a lookup themselves.
			if(m.WParam.ToInt32()==(int)Keys.ControlKey) m_bHasControlKey=true;
			else if(m.WParam.ToInt32()==(int)Keys.ShiftKey) m_bHasShiftKey=true;
			else if(!m_bInSendCmd) {
				// The latch stays set until key-up, so auto-repeated key-downs do not fire the
				// command again.
				m_bInSendCmd=true;
				Control parent=GetTopParentOfActive(Control.FromHandle(m.HWnd));
			
				if((parent is SizeWnd) || ((parent==null)&&(m_UserControl is Form))) {
					Menu menu=(m_UserControl is Form)?((Form)m_UserControl).Menu:null;
					int iCtl=0;
					if(m_bHasControlKey) iCtl=(int)Keys.Control;	
					if(m_bHasShiftKey) iCtl|=(int)Keys.Shift;
					int iKey=m.WParam.ToInt32();
					// Without Ctrl or Shift only F1 to F24 are looked up; ordinary typing reaches
					// the focused control.
					if(iCtl==0) {
						if(iKey<(int)Keys.F1||iKey>(int)Keys.F24) return false;
					}		
					// Modifier bits plus key code form the same value as a menu item's Shortcut,
					// e.g. Ctrl+S.
					iCtl+=iKey;
					if(menu!=null) return CheckMatchMenomic(menu,menu.MenuItems,iCtl);
				}
			}
			return false;
		}
		return false;
	}
	/// <summary>
	/// On mouse-up with no pin popup open, it walks up from the clicked control. A click inside a
	/// dock bar, size window or slider keeps bars active, and a bar's parent is raised. For
	/// client-area clicks elsewhere, the focused control's ancestors are checked too. Any other
	/// click inactivates every docked bar.
	/// </summary>
	internal void HandleMouseUp(Control Ctrl,bool bNC) {
		if(m_pPinPopupFrame==null) {
			Control ctl;
			bool bSet=true;
			ctl=Ctrl;
			while(ctl!=null) {
				if((ctl is DockFloatControl)||(ctl is SizeWnd )||(ctl is CBaseSliderWnd)) {
					bSet=false;
					if(ctl is DockFloatControl) {
						Window32AndCst.SetWindowPos(ctl.Parent.Handle.ToInt32(),Window32AndCst.HWND_TOP,0,0,0,0,
							Window32AndCst.SWP_NOMOVE|Window32AndCst.SWP_NOSIZE|Window32AndCst.SWP_NOACTIVATE);	
					}
					break;
				}
				ctl=ctl.Parent;
			}
			if(!bNC) {
				if(bSet) {
					ctl=Control.FromHandle((IntPtr)Window32AndCst.GetFocus());
				
					while(ctl!=null) {
						if((ctl is DockFloatControl)||(ctl is SizeWnd )) {
							bSet=false;
							Window32AndCst.SetWindowPos(ctl.Handle.ToInt32(),Window32AndCst.HWND_TOP,0,0,0,0,
							Window32AndCst.SWP_NOMOVE|Window32AndCst.SWP_NOSIZE|Window32AndCst.SWP_NOACTIVATE);	
							break;
						}
						ctl=ctl.Parent;
					}
				}
			}
			if(bSet) InactivateDocked(null,false);
		}
	}
	/// <summary>
	/// Decides whether a mouse event should close the open pin popup. It stays open while a popup
	/// menu shows, for events inside the popup, and for events on its friend window inside the pin
	/// section. After a button-down inside the popup, only button-down messages are considered. A
	/// left-button-down outside the container's windows also leaves it open. Returns 0.
	/// </summary>
	internal int HandleMouseInputFilter(int code,int wp,int lp,ref Point ptScreen,Control Ctrl){
	bool popup=false;
	if(m_pPinPopupFrame!=null) {	
		if(code==0||code==65535) {	
			bool bIn;								
			Control top,ctl;
			Rectangle rc=new System.Drawing.Rectangle();
			GetWindowRect(m_pPinPopupFrame,ref rc);
			bIn=rc.Contains(ptScreen);
			// A point inside the popup's screen rectangle is treated as hitting the popup,
			// whatever control reported it.
			if(bIn) Ctrl=m_pPinPopupFrame;
			if(!m_bPopupMenu) {
				if(!m_bHookMouseDown||(m_bHookMouseDown&&((wp==Window32AndCst.WM_LBUTTONDOWN)||(wp==Window32AndCst.WM_NCLBUTTONDOWN)))) {
					popup=true;
			
					top=Ctrl;
					ctl=null;
					bool bIsDockGeneralWindow=false;
					while(top!=null) {
						if(top==m_UserControl||top is SizeWnd){
							bIsDockGeneralWindow=true;
							break;
						}
						top=top.Parent;
					}
					top=Ctrl;
					while(top!=null) {
						if(top==m_pPinPopupFrame||ctl==m_pPinPopupFrame) {
							if(bIn) {
								if((wp==Window32AndCst.WM_LBUTTONDOWN)||(wp==Window32AndCst.WM_RBUTTONDOWN)) {
									m_bHookMouseDown=true;
								}
							} 
							popup=false;
							break;

						} else if(top==m_pPinPopupFrame.m_hFriendWnd&&m_pPinPopupFrame.m_pSec.InSection(ptScreen)) {
							popup=false;
							break;
						}
						top=top.Parent;
					}
					if(!bIsDockGeneralWindow) {
						if((wp==Window32AndCst.WM_LBUTTONDOWN)||(wp==Window32AndCst.WM_NCLBUTTONDOWN)) popup=false;
					}
				}
			}
		}
	}
	int bRt=0;
	if(popup) {
		if(m_pPinPopupFrame!=null&&m_pPinPopupFrame.m_pBar!=null) {
			m_pPinPopupFrame.m_pBar.FireHideOrShow(false);
		}
		// The bar is told it is hidden before its popup frame is disposed and the hook flag
		// cleared.
		m_pPinPopupFrame.Visible=false;
		m_pPinPopupFrame.Dispose();
		m_pPinPopupFrame=null;
		m_bMouseHook=false;
	}	
	return bRt;

	}
	/// <summary>
	/// Only one popup exists at a time; the previous one is disposed.
	/// </summary>
	public void OnPinPopup(CPinPopupFrame pPopupFrame) {
		if(m_pPinPopupFrame!=null) m_pPinPopupFrame.Dispose();
		m_pPinPopupFrame=pPopupFrame;
	}
	
	/// <summary>
	/// One static filter is shared by all frames; it is added to the application once and pointed
	/// at this frame.
	/// </summary>
	public void InstallMessageHook() {
		if(m_Filter==null) m_Filter=new Filter();
		if(!m_bMouseHook) {
			m_bMouseHook=true;
			m_Filter.m_baseFrame=this;
			System.Windows.Forms.Application.AddMessageFilter(m_Filter);
		}
		
	}	
	
	

	/// <summary>
	/// Depth first, converts the first leaf holding pBar into saved state and returns true. A
	/// non-generic bar leaves its title, floating rectangle, docked corner and visibility in the
	/// block, which becomes empty. A generic bar becomes a token entry with flags: visible, plus
	/// current when docked in this frame. A bar without a fixed pin gets its own flag and loses
	/// visible.
	/// </summary>
	public bool MarkRemoveBlock(CDockBlock pBlock,DockFloatControl pBar) {
		if(pBlock==null) return false;
		bool bRet=false;
		if(pBlock.pfchild!=null)	{
			bRet=MarkRemoveBlock(pBlock.pfchild,pBar);
		}
		if(bRet) return true;
		if(pBlock.pschild!=null) bRet=MarkRemoveBlock(pBlock.pschild,pBar);
		if(bRet) return true;
		if((!pBar.m_bGeneric)&&pBlock.pfloatdockbar==pBar&&pBar!=null) {
			pBlock.pfloatdockbar=null;
			pBlock.sztitle=String.Copy(pBar.m_szFormName);
			pBar.GetFloatingPos(ref pBlock.prc);
			System.Drawing.Rectangle rcTmp=new System.Drawing.Rectangle(0,0,0,0);
			GetWindowRect(pBar,ref rcTmp);
			pBlock.idockleft=rcTmp.Left;
			pBlock.idocktop=rcTmp.Top;
			bool bShow=pBar.m_bShow;
			pBlock.bregempty=false;
			// bregempty marks entries with no docked place: shown but floating, or hidden and in
			// no frame.
			if(bShow) {
				pBlock.previsible=true;
				if(pBar.m_bFloating) pBlock.bregempty=true;
			} else {
				pBlock.previsible=false;
				if(pBar.m_pCurDockFrame==null) pBlock.bregempty=true;
			}
			pBlock.bempty=true;
			pBlock.ifdtype=pBar.m_iBarType;
			return true;
		}
		else if(pBar.m_bGeneric) {
			if(pBlock.m_pPersistInfoList!=null) {
				int iSize=pBlock.m_pPersistInfoList.GetCount();
				for(int i=0;i<iSize;i++) {
					CPersistInfo persist=(CPersistInfo)pBlock.m_pPersistInfoList.m_ppPtr[i];
					if(persist.m_pBar!=null&&persist.m_pBar==pBar) {
						persist.m_pBar=null;
						persist.m_sToken=String.Copy(pBar.m_szFormName);
						persist.m_ptFloating=pBar.m_ptPreFloating;
						persist.m_sizeFloating=pBar.m_sizePreFloating;
						persist.m_dwMisc=Window32AndCst.FDVISIBLEMASK;
						if(pBar.m_pCurDockFrame==this) persist.m_dwMisc|=Window32AndCst.FDCURRENTMASK;
						if(pBar.m_iPinStyle==Window32AndCst.NOFIXEDPIN) {
							persist.m_dwMisc|=Window32AndCst.FDNOFIXEDPINMASK;
							persist.m_dwMisc&=(~Window32AndCst.FDVISIBLEMASK);
						}
						return true;
					}
				}
			}
			else if(pBlock.pfloatdockbar==pBar&&pBar!=null) {
				int dwMisc=Window32AndCst.FDVISIBLEMASK;
				if(pBar.m_pCurDockFrame==this) dwMisc|=Window32AndCst.FDCURRENTMASK;
				if(pBar.m_iPinStyle==Window32AndCst.NOFIXEDPIN)  {
					dwMisc|=Window32AndCst.FDNOFIXEDPINMASK;
					dwMisc&=(~Window32AndCst.FDVISIBLEMASK);
				}
			
				Size size=pBar.m_sizePreFloating;
				// X sits in the low 16 bits and Y above it, e.g. X 100 and Y 50 give 100+50*65536.
				int iTLLoc=pBar.m_iFormX;
				iTLLoc+=(pBar.m_iFormY<<16);
				int iLRLoc=pBar.m_iFormW;
				iLRLoc+=(pBar.m_iFormH<<16);
				pBlock.AddToPersist(pBar.m_szFormName,dwMisc,pBar.m_ptPreFloating,size.Width,
					size.Height,iTLLoc,iLRLoc);
				return true;
			}
		}
		return false;
	}
	/// <summary>
	/// Finds the first section whose ID is iSecID and whose tree holds pRootBar. For ID 0 it falls
	/// back to single-section floating frames.
	/// </summary>
	public void FindRelationWindow(DockFloatControl pRootBar,int iSecID,out DockFloatControl ppBar) {
		ppBar=null;
		for(int i=0;i<4;i++) {
			int iSize=m_ppDockStacks[i].m_DockSection.GetCount();
			for(int j=0;j<iSize;j++) {
				DOCKSECTION sec=(DOCKSECTION)m_ppDockStacks[i].m_DockSection.m_ppPtr[j];
				DockFloatControl ppBarTmp=FindRelationBar(pRootBar,sec.m_pDockState);
				if(ppBarTmp!=null&&sec.m_iSecID==iSecID) {
					ppBar=ppBarTmp;
					return;
				}
			}
		}
		if(iSecID==0) FindRelationWindowFromMiniFrames(pRootBar,out ppBar);
	}
	/// <summary>
	/// Locates the saved place of a bar (or szWindow) and fills slot 0 with the current place and
	/// slot 1 with the previous one. Returns whether the found entry is flagged visible. Finding
	/// the entry claims it, binding the bar and clearing its token.
	/// </summary>
	public bool FindWindowPosition(DockFloatControl pBar,int iSecID,
		string szWindow,CBaseFrame[] ppFrame,int[] pDockStyle,int[] pSecIndex,
		CDockBlock[] ppBlock,CPersistInfo[] pPersistInfo) {
		ppBlock[0]=ppBlock[1]=null;
		

		int dwMisc=0;
		for(int dockStyle=0;dockStyle<4;dockStyle++) {
			int iSize=m_ppDockStacks[dockStyle].m_DockSection.GetCount();
			for(int iIndex=0;iIndex<iSize;iIndex++) {
				DOCKSECTION sec=(DOCKSECTION)m_ppDockStacks[dockStyle].m_DockSection.m_ppPtr[iIndex];
				CDockBlock block=FindBlock(pBar,szWindow,sec.m_pDockState,ref dwMisc,pPersistInfo);
				// A found entry in a section with a different ID is removed for good and false
				// returned.
				if(block!=null&&sec.m_iSecID==iSecID) {
					if(iSecID!=0) {
						pDockStyle[0]=dockStyle; pSecIndex[0]=iIndex;
						ppBlock[0]=block; ppFrame[0]=this;
						if((dwMisc&Window32AndCst.FDVISIBLEMASK)!=0) return true;
						else return false;
					} else {
						// For general sections (ID 0) the current flag chooses the slot. Floating
						// frames are then searched to fill the other slot.
						if((dwMisc&Window32AndCst.FDCURRENTMASK)!=0){	
							pDockStyle[0]=dockStyle; pSecIndex[0]=iIndex;
							ppBlock[0]=block; ppFrame[0]=this;
						} 
						else  {
							pDockStyle[1]=dockStyle; pSecIndex[1]=iIndex;
							ppBlock[1]=block; ppFrame[1]=this;
						}
						FindWindowFromMiniFrames(pBar,szWindow,ppBlock,pDockStyle,pSecIndex,ppFrame,ref dwMisc,pPersistInfo);
						if((dwMisc&Window32AndCst.FDVISIBLEMASK)!=0) return true;
						else return false;
					}
	
				} else if(block !=null) {
					PermRemove(block,pBar,szWindow,(Byte)dockStyle,iIndex);
					return false;
				}

			}
		}
		if(iSecID!=0) {

			if((dwMisc&Window32AndCst.FDVISIBLEMASK)!=0) return true;
			else return false;
			
		}
		FindWindowFromMiniFrames(pBar,szWindow,ppBlock,pDockStyle,pSecIndex,ppFrame,ref dwMisc,pPersistInfo);
		if((dwMisc&Window32AndCst.FDVISIBLEMASK)!=0) return true;
		else return false;
	}
	
	/// <summary>
	/// Only floating frames holding exactly one section are searched.
	/// </summary>
	public void FindRelationWindowFromMiniFrames(DockFloatControl pRootBar,out DockFloatControl ppBar) {
		ppBar=null;
		if(CMiFrameWnd.m_pFloatFrames==null) return ;
		int iFFS=CMiFrameWnd.m_pFloatFrames.GetCount();
		CMiFrameWnd frame=null;
		for(int i=0;i<iFFS;i++) {
			frame=(CMiFrameWnd)CMiFrameWnd.m_pFloatFrames.m_ppPtr[i];	
			int iStackSize=frame.m_ppDockStacks[0].m_DockSection.GetCount();
			if(iStackSize==1) {
				DOCKSECTION sec=(DOCKSECTION)frame.m_ppDockStacks[0].m_DockSection.m_ppPtr[0];
				DockFloatControl ppBarTmp=FindRelationBar(pRootBar,sec.m_pDockState);
				if(ppBarTmp!=null) {
					ppBar=ppBarTmp;
					return;
				}
				
			}
		}
	}
	
	/// <summary>
	/// Searches single-section floating frames for szWindow and fills slot 0 or 1 by the current
	/// flag, like FindWindowPosition. Only a current hit ORs its flags into dwMisc. The saved entry
	/// goes to pPersistInfo unless a docked current place was found already.
	/// </summary>
	public void FindWindowFromMiniFrames(DockFloatControl pBar,string szWindow,
		CDockBlock[] parBlock,int[] parDockStyle,int[] parSecIndex,CBaseFrame[] parFrame,ref int dwMisc,CPersistInfo[] pPersistInfo) {
		int iFFS=CMiFrameWnd.m_pFloatFrames.GetCount();
		if(iFFS<=0) return ;
		CMiFrameWnd frame=null;
		int iMisc=0;
		for(int i=0;i<iFFS;i++) {
			frame=(CMiFrameWnd)CMiFrameWnd.m_pFloatFrames.m_ppPtr[i];	
			int iStackSize=frame.m_ppDockStacks[0].m_DockSection.GetCount();
			if(iStackSize==1) {
				DOCKSECTION sec=(DOCKSECTION)frame.m_ppDockStacks[0].m_DockSection.m_ppPtr[0];
				CDockBlock block=FindBlock(pBar,szWindow,sec.m_pDockState,ref iMisc,parBlock[0]==null?pPersistInfo:null);
				if(block!=null) {
				 	 if((iMisc&Window32AndCst.FDCURRENTMASK)!=0) {	
					 	parBlock[0]=block;
						parFrame[0]=frame;
						parDockStyle[0]=0;
						parSecIndex[0]=0;
						dwMisc=dwMisc|iMisc;
					} 
					else {
						parBlock[1]=block;
						parFrame[1]=frame;
						parDockStyle[1]=0;
						parSecIndex[1]=0;
					}
					// Only the first matching floating frame is used.
					return ;
				}
			}
		}
	}
	
	/// <summary>
	/// Depth first: a match under the first child wins. An inner block with a second child returns
	/// that child's result. A leaf matches when it holds pRootBar, directly or in a persist entry,
	/// and is not empty.
	/// </summary>
	public DockFloatControl FindRelationBar(DockFloatControl pRootBar,CDockBlock pBlock) {
		DockFloatControl ppBar=null;
		if(pBlock.pfchild!=null)	{
			ppBar=FindRelationBar(pRootBar,pBlock.pfchild);
		}
		if(ppBar!=null) return ppBar;
		if(pBlock.pschild!=null) {
			return FindRelationBar(pRootBar,pBlock.pschild);
		}
		else if(pBlock.pfloatdockbar!=null&&pBlock.pfloatdockbar==pRootBar&&!pBlock.bempty) {
			return pBlock.pfloatdockbar;
		}
		else if(pBlock.m_pPersistInfoList!=null&&pBlock.m_pPersistInfoList.GetCount()>0&&!pBlock.bempty) {
			int iSize=pBlock.m_pPersistInfoList.GetCount();
			for(int i=0;i<iSize;i++) {
				if( ((CPersistInfo)pBlock.m_pPersistInfoList.m_ppPtr[i]).m_pBar!=null&&
					((CPersistInfo)pBlock.m_pPersistInfoList.m_ppPtr[i]).m_pBar==pRootBar) {
					return ((CPersistInfo)pBlock.m_pPersistInfoList.m_ppPtr[i]).m_pBar;
				}
			}
		}
		return null;
	}
	/// <summary>
	/// Same walk as FindBlock's match, by title or token. A title match gives generic bars visible
	/// and current flags. A token match copies the entry's flags into dwMisc, hands the entry out
	/// through pPersistInfo, binds pBar and clears the token so the entry cannot match again.
	/// </summary>
	public CDockBlock FindBlock(DockFloatControl pBar,string szWindow, 
		CDockBlock pBlock,ref int dwMisc,CPersistInfo []pPersistInfo) {
		if(pBlock==null) return null;
	
		CDockBlock ppBlock=null;
		if(pBlock.pfchild!=null)	{
			ppBlock=FindBlock(pBar,szWindow,pBlock.pfchild,ref dwMisc,pPersistInfo);
		}
		if(ppBlock!=null) return ppBlock;
		if(pBlock.pschild!=null) {
			return FindBlock(pBar,szWindow,pBlock.pschild,ref dwMisc,pPersistInfo);
		}
	
		if(pBlock.sztitle!=null&&pBlock.sztitle.Equals(szWindow)) {
			
			if(pBar.m_bGeneric) dwMisc=dwMisc|(Window32AndCst.FDVISIBLEMASK|Window32AndCst.FDCURRENTMASK);
			return pBlock;
		}
		else if(pBlock.m_pPersistInfoList!=null&&pBlock.m_pPersistInfoList.GetCount()>0) {
			int iSize=pBlock.m_pPersistInfoList.GetCount();
			for(int i=0;i<iSize;i++) {
				CPersistInfo tmpPersist=(CPersistInfo)pBlock.m_pPersistInfoList.m_ppPtr[i];
				string sttmp=null;
				if(tmpPersist.m_sToken!=null) sttmp=(string)tmpPersist.m_sToken.Clone();
				if(sttmp!=null&&sttmp.Equals(szWindow)) {
					dwMisc=tmpPersist.m_dwMisc;
					if(pPersistInfo!=null)pPersistInfo[0]=tmpPersist;
					tmpPersist.m_pBar=pBar;
					tmpPersist.m_sToken=null;
					return pBlock;
				}
			}
		}
		return null;

	}
	public void SaveDockStates(DFStatesIO dfio) { 
	
	
		System.Drawing.Rectangle rc=new System.Drawing.Rectangle();
		WINDOWPLACEMENT winplace=new WINDOWPLACEMENT();
		// 44 is the byte size of the Win32 WINDOWPLACEMENT structure.
		winplace.length=44;
		Window32AndCst.GetWindowPlacement(m_UserControl.Handle.ToInt32(),ref winplace);
		// LoadBlock treats files above version 7 as holding form position values, and version 6 or
		// lower as older layouts.
		int iVer=8;

		dfio.WriteVersion("VERSION",iVer,PERSISTKEY);
		dfio.Save(null,"LEFT",winplace.rcNormalPosition.left);
		dfio.Save(null,"TOP",winplace.rcNormalPosition.top);
		dfio.Save(null,"RIGHT",winplace.rcNormalPosition.right);
		dfio.Save(null,"BOTTOM",winplace.rcNormalPosition.bottom);

		dfio.Save(null,"WINDOWFLAGS",winplace.flags);
		dfio.Save(null,"WINDOWCMD",winplace.showCmd);
		dfio.Save(null,"WINDOWMINX",winplace.ptMinPosition.ix);
		dfio.Save(null,"WINDOWMINY",winplace.ptMinPosition.iy);
		dfio.Save(null,"WINDOWMAXX",winplace.ptMaxPosition.ix);
		dfio.Save(null,"WINDOWMAXY",winplace.ptMaxPosition.iy);

		for(int i=0;i<4;i++) {
			int iSecNo=0;
			int iLow=0;
			int iHigh=0;
			// Left and right sections store neighbours from the top/bottom stacks (1 and 3); top
			// and bottom sections use left/right (0 and 2).
			if(i==0||i==2) {
				iLow=1;
				iHigh=3;
			} else {
				iLow=0;
				iHigh=2;
			}
			
			// The old child is removed first, so sections from an earlier save do not linger.
			dfio.RemoveChild(szRegSections[i]);
			DFStatesIO oneSec=dfio.CreateChild(szRegSections[i]);
			int len=m_ppDockStacks[i].m_DockSection.GetCount();
			for(int k=0;k<len;k++) {
				DOCKSECTION sec=(DOCKSECTION)m_ppDockStacks[i].m_DockSection.m_ppPtr[k];
				// iSecNo carries the running index across sections, so each section's children are
				// numbered after the previous section's.
				iSecNo=sec.SaveStates(this,oneSec,iSecNo,iLow,iHigh);
			}	
			oneSec.End("SECTIONNONE");
		}
		dfio.RemoveChild("MINIFRAME");
		String childKey;
		int iframesnum=0;
		if(CMiFrameWnd.m_pFloatFrames==null) iframesnum=0;
		else iframesnum=CMiFrameWnd.m_pFloatFrames.GetCount();
		int iMini=0;
		DFStatesIO minis=dfio.CreateChild("MINIFRAME");
		for(int i=0;i<iframesnum;i++) {
			int iStackSize=((CMiFrameWnd)CMiFrameWnd.m_pFloatFrames.m_ppPtr[i]).m_ppDockStacks[0].m_DockSection.GetCount();
			// Only floating frames with exactly one section are saved, numbered MINI0, MINI1 and
			// so on without gaps.
			if(iStackSize==1) {	
				childKey=String.Concat("MINI",iMini);
				DFStatesIO iframekey=minis.CreateChild(childKey);
				CMiFrameWnd frame=(CMiFrameWnd)CMiFrameWnd.m_pFloatFrames.m_ppPtr[i];
				if(frame.m_UserControl!=null) GetWindowRect(frame.m_UserControl,ref rc);
				else frame.GetPosition(ref rc);
				iframekey.Save(minis,"LEFT",rc.Left);
				iframekey.Save(minis,"TOP",rc.Top);
				iframekey.Save(minis,"RIGHT",rc.Right);
				iframekey.Save(minis,"BOTTOM",rc.Bottom);
				
			// save block map info
				DFStatesIO sections=iframekey.CreateChild(szRegSections[0]);
				
				DOCKSECTION sec=(DOCKSECTION)((CMiFrameWnd)CMiFrameWnd.m_pFloatFrames.m_ppPtr[i]).m_ppDockStacks[0].m_DockSection.m_ppPtr[0];
				sec.SaveStates((CBaseFrame)CMiFrameWnd.m_pFloatFrames.m_ppPtr[i],sections,0,1,3);
				sections.End("SECTIONNONE");
				iMini++;
			}
		}
		dfio.Close();
	}
	/// <summary>
	/// Loads a saved arrangement on top of the current one. Section counts are noted first, so
	/// CheckPreLoaded searches only the loaded sections and drops saved entries for bars that
	/// already exist. Floating frames MINI0, MINI1 and so on are then created until one is missing.
	/// Entries for existing bars are removed from them too, and frames left with no section are
	/// dropped from both lists.
	/// </summary>
	public void LoadDockStates(DFStatesIO dfIO){
		Rectangle rc=new System.Drawing.Rectangle();
		GetWindowRect(m_UserControl,ref rc);
		int state=0;
		dfIO.ReadVersion("VERSION",ref state,PERSISTKEY);

		m_iFileVer=state;
		int i;
		int[] sdMarks=new int[4];
		for(i=0;i<4;i++) 
			sdMarks[i]=m_ppDockStacks[i].m_DockSection.GetCount();
		this.LoadStates(dfIO);

		CArrayPtr barPreLoaded=new CArrayPtr();
		if(DockFloatControl.m_pArrayPtr!=null) {
			int isize=DockFloatControl.m_pArrayPtr.GetCount();
			for(i=0;i<isize;i++) barPreLoaded.AddTail(DockFloatControl.m_pArrayPtr.m_ppPtr[i]);
		}
		CheckPreLoaded(sdMarks,4,barPreLoaded);// check if any one existing
		
		DFStatesIO pKeyStackFrame=dfIO.CreateChild("MINIFRAME");
		if(pKeyStackFrame==null) return ;
		String childKey;
		i=0;
		int iSize=0;
		CArrayPtr minilist=null;
		CArrayPtr CMiList=new CArrayPtr();
		while(true) {	

			childKey=String.Concat("MINI",i);
			DFStatesIO pKeyStackFrameMini=pKeyStackFrame.CreateChild(childKey);
			if(pKeyStackFrameMini==null) break;
			Rectangle rcMini=new Rectangle(-6000,-6000,0,0);
			CMiFrameWnd frameMini=CMiFrameWnd.CreateMiniObject(ref rcMini);
			CMiList.AddTail( frameMini);
			frameMini.LoadStates(pKeyStackFrameMini);
			i++;
		}
		iSize=barPreLoaded.GetCount();
		for(i=0;i<iSize;i++) {
			string szWindowClass=String.Copy(((DockFloatControl)barPreLoaded.m_ppPtr[i]).m_szFormName);
			int iTmpSize=CMiList.GetCount();
			
			for(int j=0;j<iTmpSize;j++) {
				int iStackSize=((CMiFrameWnd)CMiList.m_ppPtr[j]).m_ppDockStacks[0].m_DockSection.GetCount();
				if(iStackSize==1) {
					CMiFrameWnd miFrame=(CMiFrameWnd)CMiList.m_ppPtr[j];
					CDockBlock block=FindMatchBlock(szWindowClass,((DOCKSECTION)miFrame.m_ppDockStacks[0].m_DockSection.m_ppPtr[0]).m_pDockState);
					
					if(block!=null) {
						((CBaseFrame)CMiList.m_ppPtr[j]).PermRemove(block,null,szWindowClass,0,0);
						iStackSize=((CMiFrameWnd)CMiList.m_ppPtr[j]).m_ppDockStacks[0].m_DockSection.GetCount();
						if(iStackSize==0) {
							minilist=CMiFrameWnd.m_pFloatFrames;
							iTmpSize=minilist.GetCount();
							for(int k=0;k<iTmpSize;k++) {
								if(minilist.m_ppPtr[k]==CMiList.m_ppPtr[j]) {
									minilist.RemoveAt(k);
									break;
								}
							}
							CMiList.RemoveAt(j);
						}
						break;
					}
				}
			}
			
		}

	}
	/// <summary>
	/// Restores the window position, then reads saved sections into m_ppRegDockStacks. Neighbour
	/// indices are reconciled and offset past existing sections. Hidden placeholder sections are
	/// appended and neighbour indices turned into references. The code treats 0 from GetIntValue as
	/// found; a missing rectangle value stops loading.
	/// </summary>
	public void LoadStates(DFStatesIO pKeyDock){	
		int iVal=0;
		int Left=0;
		int Top=0;
		int Right=0;
		int Bottom=0;
		int n=pKeyDock.GetIntValue("LEFT",ref Left);
		if(n<0) return;
		n=pKeyDock.GetIntValue("TOP",ref Top);
		if(n<0) return;
		n=pKeyDock.GetIntValue("RIGHT",ref Right);
		if(n<0) return;
		n=pKeyDock.GetIntValue("BOTTOM",ref Bottom);
		if(n<0) return;
	
		WINDOWPLACEMENT placement;
		if(!m_bDockMany) {
			// make sure general MDI child window is in normail size
			if(Right<0||Right-Left<15) {
				Left=100;
				Right=300;
			}
			if(Bottom<0||Bottom-Top<15) {
				Top=100;
				Bottom=300;
			}
			(((CMiFrameWnd)this)).LoadPosition(Left,Top,Right,Bottom);
		} else {
			// A dock-many frame with a bad saved rectangle falls back to 0,0 to 600,400.
			if(Right<=Left||Right<0) {
				Left=0;Right=600;
			}
			if(Bottom<=Top||Bottom<=0) {
				Top=0;Bottom=400;
			}
			placement=new WINDOWPLACEMENT();
			placement.length=44;
			placement.ptMinPosition.ix=-1;
			placement.ptMaxPosition.iy=-1;
			// Placement fields default to normal, with -1 positions, and are replaced by each
			// stored value that is present.
			placement.flags=Window32AndCst.SW_NORMAL;
			placement.ptMinPosition.iy=-1;
			placement.ptMaxPosition.ix=-1;
			placement.showCmd=Window32AndCst.SW_NORMAL;
			n=pKeyDock.GetIntValue("WINDOWFLAGS",ref iVal);
			if(n==0) placement.flags=iVal;
			n=pKeyDock.GetIntValue("WINDOWCMD",ref iVal);
			if(n==0) placement.showCmd=iVal;
			n=pKeyDock.GetIntValue("WINDOWMINX",ref iVal);
			if(n==0) placement.ptMinPosition.ix=iVal;
			n=pKeyDock.GetIntValue("WINDOWMINY",ref iVal);
			if(n==0) placement.ptMinPosition.iy=iVal;
			n=pKeyDock.GetIntValue("WINDOWMAXX",ref iVal);
			if(n==0) placement.ptMaxPosition.ix=iVal;
			n=pKeyDock.GetIntValue("WINDOWMAXY",ref iVal);
			if(n==0) placement.ptMaxPosition.iy=iVal;
			placement.rcNormalPosition.left=Left;
			placement.rcNormalPosition.top=Top;
			placement.rcNormalPosition.right=Right;
			placement.rcNormalPosition.bottom=Bottom;
			if(placement.flags==Window32AndCst.SW_HIDE) placement.flags=Window32AndCst.SW_NORMAL;
			Window32AndCst.SetWindowPlacement(m_UserControl.Handle.ToInt32(),ref placement);
		}
	
		int iSides=4;
		if(!m_bDockMany) iSides=1;
		int i;
		for(i=0;i<iSides;i++) {
			m_ppRegDockStacks[i]=new CArrayPtr();
		}
		String childKey;
		DFStatesIO pKeyType=null;
		
		for(i=0;i<iSides;i++) {
			pKeyType=pKeyDock.CreateChild(szRegSections[i]);
			if(pKeyType!=null) {
				DFStatesIO pKeySect=null;	
				int j=0;
				while(true) {	
					childKey=String.Concat("SEC",j);
					pKeySect=pKeyType.CreateChild(childKey);
					if(pKeySect==null) break;
					CRegDockSection pRegSec=new CRegDockSection();
					pRegSec.isectionid=0;
					m_ppRegDockStacks[i].AddAt(pRegSec,j);
					pKeySect.GetIntValue("WIDTH",ref pRegSec.iwidth);
					pKeySect.GetIntValue("HEIGHT",ref pRegSec.iheight);
					// Missing or negative neighbour indices become -1, meaning the frame edge.
					n=pKeySect.GetIntValue("LTNEIBOR",ref iVal);
					if(n==0) pRegSec.iltneibor=iVal;
					else pRegSec.iltneibor=-1;
					if(pRegSec.iltneibor<0) pRegSec.iltneibor=-1;
					n=pKeySect.GetIntValue("RBNEIBOR",ref iVal);
					if(n==0) pRegSec.irbneibor=iVal;
					else pRegSec.irbneibor=-1;
					if(pRegSec.irbneibor<0) pRegSec.irbneibor=-1;
					
					// A section cannot border an earlier perpendicular section than the one before
					// it, so indices are raised to the previous section's.
					if(j>0) {
						CRegDockSection prev=(CRegDockSection)m_ppRegDockStacks[i].m_ppPtr[j-1];
						if(prev.irbneibor>pRegSec.irbneibor) pRegSec.irbneibor=prev.irbneibor;
						if(prev.iltneibor>pRegSec.iltneibor) pRegSec.iltneibor=prev.iltneibor;
					}
					pRegSec.m_pDockState=new CDockBlock();
					DFStatesIO pKeyBlock=null;
					n=pKeySect.GetIntValue("SECTIONID",ref iVal);
					if(n==0) {
						if(iVal==0) {
							pKeyBlock=pKeySect.CreateChild("ROOTBLOCK");
							LoadGeneralBlocks(this,pKeyBlock,pRegSec.m_pDockState);
						} else if(iVal==1) {
							pKeyBlock=pKeySect.CreateChild("ROOTBLOCK");
							pRegSec.isectionid=1;
							LoadToolBarBlocks(pKeyBlock,pRegSec.m_pDockState);
						}
					}
					j++;

				}
			}
		}
		if(m_bDockMany) {
			ValidateNeibors(DockFloatControl.IDW_DOCKBAR_LEFT,DockFloatControl.IDW_DOCKBAR_TOP,true,true);
			ValidateNeibors(DockFloatControl.IDW_DOCKBAR_LEFT,DockFloatControl.IDW_DOCKBAR_BOTTOM,false,true);
			ValidateNeibors(DockFloatControl.IDW_DOCKBAR_RIGHT,DockFloatControl.IDW_DOCKBAR_TOP,true,false);
			ValidateNeibors(DockFloatControl.IDW_DOCKBAR_RIGHT,DockFloatControl.IDW_DOCKBAR_BOTTOM,false,false);
		}
		int iSecsIn1Arr;
		bool bLeft;
		int nextArrayIndex;
		CRegDockSection lpASTRegSec;
		// Loaded sections will follow the existing ones, so loaded perpendicular indices shift by
		// the existing count. Example: with 2 left sections present, a loaded top section's left
		// neighbour 0 becomes 2. -1 becomes 1, the innermost existing one.
		for(i=0;i<iSides;i++) {
			iSecsIn1Arr=m_ppDockStacks[i].m_DockSection.GetCount();
			if(i==0||i==2) {
				nextArrayIndex=1;
				if(i==0) bLeft=true; else bLeft=false;
			} else {
				nextArrayIndex=0;
				if(i==1) bLeft=true; else bLeft=false;
			}
			if(m_bDockMany) {
				for(int j=0;j<2;j++) {
					int iSecs=m_ppRegDockStacks[nextArrayIndex+2*j].GetCount();
					for(int k=0;k<iSecs;k++) {
						lpASTRegSec=(CRegDockSection)m_ppRegDockStacks[nextArrayIndex+2*j].m_ppPtr[k];
						if(bLeft) lpASTRegSec.iltneibor+=iSecsIn1Arr;
						else lpASTRegSec.irbneibor+=iSecsIn1Arr;
					}
				}
			}
		}
		for(i=0;i<iSides;i++) {
			int iNoneGenl=m_ppRegDockStacks[i].GetCount();
			int iMarked=m_ppDockStacks[i].m_DockSection.GetCount();
			for(int j=0;j<iNoneGenl;j++) {
				lpASTRegSec=(CRegDockSection)m_ppRegDockStacks[i].m_ppPtr[j];
				// iindex records where this loaded section lands in the real stack.
				lpASTRegSec.iindex=iMarked;
				DOCKSECTION pSec=null;
				if(lpASTRegSec.isectionid==0) pSec=new DOCKSECTION();
				else pSec=new ToolBarDOCKSECTION();
				lpASTRegSec.pdocksection=pSec;
				pSec.m_rc.X=pSec.m_rc.Y=0;
				pSec.m_rc.Width=lpASTRegSec.iwidth;
				pSec.m_rc.Height=lpASTRegSec.iheight;
				pSec.m_bVisible=false;
				pSec.m_pDockState=lpASTRegSec.m_pDockState;
				m_ppDockStacks[i].m_DockSection.AddAt(pSec,iMarked);
				iMarked++;
			}
		}
		// Neighbour indices now refer to full stacks, so they can be resolved to section
		// references.
		for(i=0;i<iSides;i++) {
			int regcount =m_ppRegDockStacks[i].GetCount();
			DOCKSTACK ltDockStack=null;
			DOCKSTACK rbDockStack=null;
			if(i==0||i==2) {	
				ltDockStack=m_ppDockStacks[1];
				rbDockStack=m_ppDockStacks[3];
			} else {
				ltDockStack=m_ppDockStacks[0];
				rbDockStack=m_ppDockStacks[2];	
			}
			for(int j=0;j<regcount;j++) {
				CRegDockSection pRsec=(CRegDockSection)m_ppRegDockStacks[i].m_ppPtr[j];
				if(pRsec.iltneibor!=-1) {		
					pRsec.pdocksection.m_pLTSection=(DOCKSECTION)ltDockStack.m_DockSection.m_ppPtr[pRsec.iltneibor];
				} else pRsec.pdocksection.m_pLTSection=null;
				if(pRsec.irbneibor!=-1) {
					pRsec.pdocksection.m_pRBSection=(DOCKSECTION)rbDockStack.m_DockSection.m_ppPtr[pRsec.irbneibor];
				} else pRsec.pdocksection.m_pRBSection=null;
			}
		}
	
	}
	/// <summary>
	/// For each bar created before loading, removes one saved entry matching its token. Only
	/// sections from pPreCount[j] on are searched, i.e. those just loaded. Counts are refreshed
	/// after each removal because a stack may shrink.
	/// </summary>
	public void CheckPreLoaded(int[] pPreCount,int iDockSides,CArrayPtr pPreList) {
		if(pPreList==null) return;
		int[] iList=pPreCount;
		int[] iCurStackCount=new int[4];
		int i;
		int jsides=iDockSides;
		for(i=0;i<jsides;i++) 
			iCurStackCount[i]=m_ppDockStacks[i].m_DockSection.GetCount();
		int iSize=pPreList.GetCount();
		for(i=0;i<iSize;i++) {
			string szToken=((DockFloatControl)pPreList.m_ppPtr[i]).GetVirtualToken();
			bool bExit=false;
			for(int j=0;j<jsides;j++) {
				if(bExit) break;
				for(int k=iList[j];k<iCurStackCount[j];k++) {
					CDockBlock pBlock=FindMatchBlock(szToken,((DOCKSECTION)m_ppDockStacks[j].m_DockSection.m_ppPtr[k]).m_pDockState);
					if(pBlock!=null) {
						bExit=true;
						PermRemove(pBlock,null,szToken,(Byte)j,k);
						iCurStackCount[j]=m_ppDockStacks[j].m_DockSection.GetCount();
						break;
					}
				}
			}
		}
	}
	/// <summary>
	/// Finds a block by title or persist token, with no side effects.
	/// </summary>
	public CDockBlock FindMatchBlock(string szWindow, 
		CDockBlock pBlock) {
		if(pBlock==null) return null;
	
		CDockBlock ppBlock=null;
		if(pBlock.pfchild!=null)	{
			ppBlock=FindMatchBlock(szWindow,pBlock.pfchild);
		}
		if(ppBlock!=null) return ppBlock;
		if(pBlock.pschild!=null) {
			return FindMatchBlock(szWindow,pBlock.pschild);
		}
	
		if(pBlock.sztitle!=null&&pBlock.sztitle.Equals(szWindow)) {	
			return pBlock;
		} else if(pBlock.m_pPersistInfoList!=null&&pBlock.m_pPersistInfoList.GetCount()>0) {
			int iSize=pBlock.m_pPersistInfoList.GetCount();
			String token;
			for(int i=0;i<iSize;i++) {
				token=((CPersistInfo)pBlock.m_pPersistInfoList.m_ppPtr[i]).m_sToken;
				if(token!=null&&token.Equals(szWindow)){
					return pBlock;
				}
			}
		}
		return null;
	}
	/// <summary>
	/// Makes one corner's loaded neighbour indices agree between a stack and its perpendicular
	/// stack. Each section's index is clamped to the other stack's range and to no less than the
	/// previous mark. Perpendicular sections passed over get this stack's previous section as their
	/// neighbour. When the mark does not advance, the next perpendicular section decides how many
	/// of this stack's sections share it. Leftover perpendicular sections point at this stack's
	/// last section.
	/// </summary>
	public void ValidateNeibors(int iDockStyle,int iNeiDockStyle,bool bLeftTop,bool bNeiLeftTop) {
		CArrayPtr pSecArr=m_ppRegDockStacks[iDockStyle];
		CArrayPtr pSecNeiArr=m_ppRegDockStacks[iNeiDockStyle];
		int iSize=pSecArr.GetCount();
		int iNeiDSSize=pSecNeiArr.GetCount();
		int i;
		int preMarkIndex=-1;
		for(i=0;i<iSize;i++) {
			int iNeiValue,iIndex;
			
			CRegDockSection lpSec=(CRegDockSection)pSecArr.m_ppPtr[i];
			if(bLeftTop) iNeiValue=lpSec.iltneibor;
			else iNeiValue=lpSec.irbneibor;
			if(iNeiValue>iNeiDSSize-1) {
				if(bLeftTop)lpSec.iltneibor=iNeiDSSize-1;
				else lpSec.irbneibor=iNeiDSSize-1;
				iNeiValue=iNeiDSSize-1;
			}
			if(iNeiValue<preMarkIndex) {
				if(bLeftTop) { 
					lpSec.iltneibor=preMarkIndex; 
				} else {
					lpSec.irbneibor=preMarkIndex;
				}
				iNeiValue=preMarkIndex;
			}
			if(iNeiValue!=preMarkIndex) {
				int jj=iNeiValue-preMarkIndex;
				CRegDockSection nestRDSection;
				for(int j=0;j<jj;j++) {
					nestRDSection=(CRegDockSection)pSecNeiArr.m_ppPtr[preMarkIndex+1+j];
					if(bNeiLeftTop) {
						nestRDSection.iltneibor=i-1;
					} else nestRDSection.irbneibor=i-1;
					iIndex=i-1;
				}

				preMarkIndex=iNeiValue;
			} else if(preMarkIndex+1<iNeiDSSize) {
				CRegDockSection pNextSec=(CRegDockSection)pSecNeiArr.m_ppPtr[preMarkIndex+1];
				if(bNeiLeftTop) {
					iIndex=pNextSec.iltneibor;
				} else iIndex=pNextSec.irbneibor;
				if(iIndex<i) {
					if(bNeiLeftTop) {
						pNextSec.iltneibor=i;
					} else 	pNextSec.irbneibor=i;
					iIndex=i;
				} 
				if(iIndex>iSize-1) {		
					if(bNeiLeftTop) { 
						pNextSec.iltneibor=iSize-1;
					} else 	pNextSec.irbneibor=iSize-1;
					iIndex=iSize-1;
				}
				int jj=iIndex-i;
				for(int j=0;j<jj;j++) {
					lpSec=(CRegDockSection)pSecArr.m_ppPtr[i+1+j];
					if(bLeftTop) {
						lpSec.iltneibor=preMarkIndex;
					} else lpSec.irbneibor=preMarkIndex;
				}

				preMarkIndex++;
				i+=jj;
			}
		}
		for(int j=preMarkIndex+1;j<iNeiDSSize;j++) {
			CRegDockSection pNextSec=(CRegDockSection)pSecNeiArr.m_ppPtr[j];
			if(bNeiLeftTop) {
				pNextSec.iltneibor=i-1;
			} else pNextSec.irbneibor=i-1;
		}
	}
	/// <summary>
	/// Reads BLOCK0, BLOCK1 and so on into a toolbar tree in saved order. The first fills the root.
	/// Each later one goes to the rightmost leaf, whose content moves into a new first child, with
	/// the new entry as the second child. MISC bit 0 sets bregempty, bits 8-15 the style and bits
	/// 16-23 the alignment, e.g. 0x00010201 gives true, 2 and 1.
	/// </summary>
	public void LoadToolBarBlocks(DFStatesIO pRegKey,CDockBlock pBlock) {
		String childKey;
		 
		int i=0;
		int rtVal;
		int misc=0;
		while(true) {
			childKey=String.Concat("BLOCK",i);
			DFStatesIO subkey=pRegKey.CreateChild(childKey);
	
			if(subkey==null) {
				break;				
			}
			if(pBlock.pfchild==null&&pBlock.pschild==null&&pBlock.sztitle==null) {
				LoadToolBarBlock(subkey,pBlock);
				rtVal=subkey.GetIntValue("MISC",ref misc);
				if(rtVal==0) {
					pBlock.bempty=true;
					if((misc&1)!=0) pBlock.bregempty=true;
					else pBlock.bregempty=false;
					int btTmp=misc;
					pBlock.btstyle=(Byte)((btTmp>>8)&0xff);
					pBlock.btalign=(Byte)((btTmp>>16)&0xff);
				}
			} else {
				CDockBlock pnewblock=new CDockBlock();
				CDockBlock tmpBlock=pBlock;
				
				while(tmpBlock.pschild!=null) {
					tmpBlock=tmpBlock.pschild;
				}
				CDockBlock newblock=new CDockBlock();
				newblock.bempty=tmpBlock.bempty;
				newblock.sztitle=tmpBlock.sztitle;
				newblock.prc=tmpBlock.prc;
				newblock.bregempty=tmpBlock.bregempty;
				newblock.btstyle=tmpBlock.btstyle;
				newblock.btalign=tmpBlock.btalign;
				newblock.sizedock=tmpBlock.sizedock;
				newblock.previsible=tmpBlock.previsible;
				newblock.idockleft=tmpBlock.idockleft;
				newblock.idocktop=tmpBlock.idocktop;
				newblock.ifdtype=tmpBlock.ifdtype;
				tmpBlock.pfchild=newblock;
				newblock.pparent=tmpBlock;
				tmpBlock.pschild=pnewblock;
				pnewblock.pparent=tmpBlock;

				LoadToolBarBlock(subkey,pnewblock);
				rtVal=subkey.GetIntValue("MISC",ref misc);
				if(rtVal==0) {
					pnewblock.bempty=true;
					if((misc&1)!=0) pnewblock.bregempty=true;
					else pnewblock.bregempty=false;
					int btTmp=misc;
					pnewblock.btstyle=(Byte)((btTmp>>8)&0xff);
					pnewblock.btalign=(Byte)((btTmp>>16)&0xff);
				}
			}
			i++;

		}
		
	}
	/// <summary>
	/// Reads one toolbar entry in the order ToolBarDOCKSECTION.SaveBlock writes it: its title, its
	/// place in the row, its floating rectangle (edges), visibility and type.
	/// </summary>
	public void LoadToolBarBlock(DFStatesIO pRegKey,CDockBlock pBlock) {
		string szTitle=null;
		int iVal=0;
		int left=0,top=0,right=0,bottom=0;
		if(pRegKey.GetStringValue("WINDOWTITLE",ref szTitle)==0) pBlock.sztitle=szTitle;
		if(pRegKey.GetIntValue("DOCKLEFT",ref iVal)==0) pBlock.idockleft=iVal;
		if(pRegKey.GetIntValue("DOCKTOP",ref iVal)==0) pBlock.idocktop=iVal;
		if(pRegKey.GetIntValue("DOCKWIDTH",ref iVal)==0) pBlock.sizedock.Width=iVal;
		if(pRegKey.GetIntValue("DOCKHEIGHT",ref iVal)==0) pBlock.sizedock.Height=iVal;
		pRegKey.GetIntValue("LEFT",ref left);
		pRegKey.GetIntValue("TOP",ref top);
		pRegKey.GetIntValue("RIGHT",ref right);
		pRegKey.GetIntValue("BOTTOM",ref bottom);
		pBlock.prc=Rectangle.FromLTRB(left,top,right,bottom);
		if(pRegKey.GetIntValue("VISIBLE",ref iVal)==0) pBlock.previsible=iVal!=0;
		if(pRegKey.GetIntValue("FDTYPE",ref iVal)==0) pBlock.ifdtype=iVal;
	}
	/// <summary>
	/// Rebuilds a general block tree: LEFTBLOCK becomes the first child and RIGHTBLOCK the second,
	/// and a node with neither reads its tabs. RATIO is stored times 1000, e.g. 1500 gives 1.5, and
	/// zero or negative becomes 1.0. Every block starts empty until a bar docks.
	/// </summary>
	public void LoadGeneralBlocks(CBaseFrame pFrame,DFStatesIO pRegKey,CDockBlock pBlock) {
		int iVal=0;
		int val=pRegKey.GetIntValue("RATIO",ref iVal);
		int misc;
		if(val==0) {
			pBlock.fratio=(float)(iVal/1000.0);
			if(pBlock.fratio<=0) pBlock.fratio=1.0f;
		}
		DFStatesIO left=pRegKey.CreateChild("LEFTBLOCK");
		DFStatesIO right;
		if(left!=null) {
			CDockBlock pnewclient=new CDockBlock();
			pBlock.pfchild=pnewclient;
			pnewclient.pparent=pBlock;
			LoadGeneralBlocks(pFrame,left,pnewclient);
		}
		right=pRegKey.CreateChild("RIGHTBLOCK");
		if(right!=null) {
			CDockBlock pnewclient=new CDockBlock();
			pBlock.pschild=pnewclient;
			pnewclient.pparent=pBlock;
			LoadGeneralBlocks(pFrame,right,pnewclient);
		}
		if(left==null&&right==null) {
			LoadBlock(pFrame,pRegKey,pBlock);
		}
		val=pRegKey.GetIntValue("MISC",ref iVal);
		pBlock.bempty=true;
		if(val==0) {
			misc=iVal;
			if((misc&1)!=0) pBlock.bregempty=true;
			else pBlock.bregempty=false;
			int btTmp=misc;
			pBlock.btstyle=(Byte)((btTmp>>8)&0xff);
			pBlock.btalign=(Byte)((btTmp>>16)&0xff);
		}
	}

	/// <summary>
	/// Reads TAB0, TAB1 and so on into persist entries. Older files (version 6 or below) gain the
	/// dockable and can-float flags. Captions count as visible unless stored as 0. Positions are
	/// read only for dock-many frames, with RIGHT and BOTTOM turned into sizes, e.g. LEFT 10 and
	/// RIGHT 210 give width 200. Files at version 7 or below use a fixed value for both form
	/// fields.
	/// </summary>
	public void LoadBlock(CBaseFrame pFrame,DFStatesIO pRegKey,CDockBlock pBlock){
		String childKey,szWindto;
		int i=0;
		
		int rtVal;
		string szt="Empty";
		int iVal=0;
		DFStatesIO pbKey=null;
		int misc=0;
		szWindto=null;
		while(true){
			childKey=String.Concat("TAB",i);	
			pbKey=pRegKey.CreateChild(childKey);
			if(pbKey==null) break;
			rtVal=pbKey.GetStringValue("WINDOWTITLE",ref szWindto);
			if(rtVal==0) {
				szt=szWindto;
				
			} else
				szt="";
			
			rtVal=pbKey.GetIntValue("MISC",ref iVal);
			misc=0;
			if(rtVal==0) misc=iVal;
			if(m_iFileVer<=6) misc|=Window32AndCst.PERSISTDOCKABLEMASK;

			rtVal=pbKey.GetIntValue("CaptionAreaVisible",ref iVal);
			bool bCapVisible=true;
			if(rtVal==0&&iVal==0) bCapVisible=false;
			Point upLeft=new Point(0,0);
			int w=0,h=0;
			int iLeftTopLocation=0;

			if(pFrame.m_bDockMany) {
				rtVal=pbKey.GetIntValue("LEFT",ref iVal);
				if(rtVal==0) upLeft.X=iVal;

				rtVal=pbKey.GetIntValue("TOP",ref iVal);
				if(rtVal==0) upLeft.Y=iVal;
				rtVal=pbKey.GetIntValue("RIGHT",ref iVal);
				if(rtVal==0) w=iVal;
				rtVal=pbKey.GetIntValue("BOTTOM",ref iVal);
				if(rtVal==0) h=iVal;
				w-=upLeft.X;
				h-=upLeft.Y;
				if(m_iFileVer>7) {
					pbKey.GetIntValue("FORMLEFTTOP",ref iVal);
					iLeftTopLocation=iVal;
					pbKey.GetIntValue("FORMWIDTHHEIGHT",ref iVal);
				} else {
					iLeftTopLocation=-393222000;
					iVal=-393222000;
				}
			}
			if(bCapVisible) misc|=Window32AndCst.HASDRAGAREAMASK;
			if(m_iFileVer<=6) misc|=Window32AndCst.CANFLOATMASK;
			pBlock.AddToPersist(szt,misc,upLeft,w,h,iLeftTopLocation,iVal);
			i++;
		}
	}	
}
}
