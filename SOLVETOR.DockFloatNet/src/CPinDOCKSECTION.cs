/*
 * Keeps a strip of pin tabs along one edge of the dock site, each tab standing for a
 * DockFloatControl, and pops a bar out into a CPinPopupFrame when the cursor rests on its tab.
 * AddPin, RemovePin and OnCaptionChanged edit m_PinBarList and then call RelayoutPins, which
 * places the tabs and records in m_iBegin and m_iEnd how far neighbouring pin strips overlap this
 * one. Hovering runs on a WinForms timer: OnMouseMove arms it and each tick calls CheckPoint,
 * which pops a bar once it finds the cursor on the same tab the previous check recorded. Reset,
 * also called when the popup frame is disposed, tears the timer down and forgets the hovered pin.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
namespace SOLVETOR.DockFloatNet
{
	internal class CPinDOCKSECTION : ToolBarDOCKSECTION
	{
		/// <summary>
		/// Length at the start of the strip covered by a neighbouring pin strip, set by
		/// RelayoutPins; PopupBar insets the popup by it.
		/// </summary>
		public int m_iBegin;
		/// <summary>
		/// Overlap at the far end of the strip, set by RelayoutPins and used by PopupBar to shorten
		/// the popup.
		/// </summary>
		public int m_iEnd;
		/// <summary>
		/// -1 while no hover timer is armed and 1 once OnMouseMove or PopupBar arms it; any
		/// positive value makes OnMouseMove return early.
		/// </summary>
		public int m_iTimerIndex;
		/// <summary>
		/// Index into m_PinBarList of the tab the last CheckPoint found under the cursor, or -1.
		/// </summary>
		public int m_iPinIndex;		
		public Timer m_Timer;
		public CPinDOCKSECTION() : base()
		{
			m_iBegin = 0;
			m_iEnd = 0;
			m_iTimerIndex = -1;
			m_iPinIndex = -1;
		}

		/// <summary>
		/// CTabPosText entries in strip order; each holds its bar and the begin and end offsets of
		/// its tab along the strip.
		/// </summary>
		public CArrayPtr m_PinBarList = new CArrayPtr();
		public override void refreshDockWindow(DockFloatControl pBar, Rectangle rc)
		{
			// The bar argument is not forwarded; the base call only gets the rectangle.
			base.refreshDockWindow(null, rc);
		}
		public override void Relayout(DockFloatControl pBar, Point pt, ref Rectangle prcTrack) 
		{
			// A pin strip ignores the drag point and track rectangle and only repositions its
			// tabs.
			RelayoutPins();
		}

		public override void CreateContainerWindow(Control hParent)
		{
			// The panel keeps a back reference to this section; BringToFront puts the strip above
			// its siblings in the parent.
			this.m_hWnd =  new PinSectionPanel();
			((PinSectionPanel)this.m_hWnd).m_pPinSection = this;
			this.m_hWnd.Parent = hParent;
			this.m_hWnd.BringToFront();

		}
		public override void ShrinkBlock( CBaseFrame pBaseFrame, byte btMove, ref int iChange )
		{
			base.ShrinkBlock(pBaseFrame, btMove, ref iChange);
		}
	
		private long MesProc(int message, int wParam, int lParam)
		{
			return 0;

		}
		internal void Reset()
		{
			// The two checks let Reset be called repeatedly, for example by OnTimer and later by
			// CPinPopupFrame.Dispose; the timer is dropped, so the next OnMouseMove builds a fresh
			// one.
			if( m_iTimerIndex>=0 && m_Timer!=null )
			{
				m_Timer.Stop();
				m_Timer.Tick -= new EventHandler(OnTimer);
				m_Timer.Dispose();
				m_Timer = null;
			}
			m_iTimerIndex = -1;
			m_iPinIndex = -1;
		}
		internal bool InSection(Point pt)
		{
			// pt arrives in screen coordinates and is made client-relative to match the tab
			// offsets.
			pt = this.m_hWnd.PointToClient(pt);
			Rectangle rc = new Rectangle();
			CBaseFrame.SetRectEmpty(ref rc);
			int last;
			int count = m_PinBarList.GetCount();
			// With no pins rc stays empty; otherwise it runs from the first tab's start to the
			// last tab's end across the full strip thickness, e.g. tabs 24..120 and 124..230 on a
			// 24-wide left strip give (0,24,24,206).
			if( count >= 1 )
			{
				last = count - 1;
				if( this.m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT ||
					this.m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_RIGHT )
				{
					rc.X = 0;
					rc.Width = m_rc.Width;
					rc.Y = ((CTabPosText)(m_PinBarList.m_ppPtr[0])).m_iBegin;
					rc.Height = ((CTabPosText)(m_PinBarList.m_ppPtr[last])).m_iEnd - ((CTabPosText)(m_PinBarList.m_ppPtr[0])).m_iBegin;
				}
				else
				{
					rc.Y = 0;
					rc.Height = m_rc.Height;
					rc.X = ((CTabPosText)(m_PinBarList.m_ppPtr[0])).m_iBegin;
					rc.Width = ((CTabPosText)(m_PinBarList.m_ppPtr[last])).m_iEnd - rc.X;
				}
			}
			if( CBaseFrame.PtInRect(rc, pt) )
			{
				return true;
			}
			return false;
		}

		internal void OnMouseMove(Point pt)
		{
			// While the timer is armed the ticks do the tracking, so further moves are ignored.
			if( m_iTimerIndex > 0 )							return;
			if( m_Timer==null )
			{
				m_Timer = new Timer();
				m_Timer.Tick += new System.EventHandler(OnTimer);

			}
			// The Tick handler is hooked only when the timer is created, so re-arming never adds a
			// second handler.
			m_Timer.Interval = 350;
			m_Timer.Start();
			m_iTimerIndex = 1;
			// This first check only records the tab under the cursor; a popup needs a later tick
			// to find the same tab.
			CheckPoint(pt, false);
		}
		private void OnTimer( object obj, EventArgs e )
		{
			if( m_hWnd==null )						return;
			// A tick carries no mouse coordinates, so the live cursor position is read.
			Point pt = Cursor.Position;			
			pt = m_hWnd.PointToClient(pt);
			if( m_hWnd.ClientRectangle.Contains(pt) )
			{
				CheckPoint(pt, true);
			}
			else if( m_pDockSite.m_pPinPopupFrame==null || m_pDockSite.m_pPinPopupFrame.m_pSec != this )
			{
				Reset();
			}
			// Whichever branch ran, the point goes back to screen coordinates and reaches the dock
			// site as a mouse move.
			pt = m_hWnd.PointToScreen(pt);
			m_pDockSite.HandleMouseInputFilter(65535, Window32AndCst.WM_MOUSEMOVE, 0, ref pt, m_hWnd);	
	
		}
		private void CheckPoint(Point pt, bool bFromTimer)
		{
			Rectangle rc = m_hWnd.ClientRectangle;
			int count = m_PinBarList.GetCount();
			for( int i = 0; i<count; i++ )
			{
				CTabPosText tab = (CTabPosText)m_PinBarList.m_ppPtr[i];
				bool bBar = false;
				if( CBaseFrame.PtInRect(rc, pt ) )
				{
					// bBar is true when the popup already shows this tab's bar, so hovering that
					// tab does not open it again.
					if( this.m_pDockSite.m_pPinPopupFrame!=null )
					{
						Control bar = this.m_pDockSite.m_pPinPopupFrame.Controls[0];
						if( bar == tab.m_pBar ) 						bBar = true;
					}
					// Top and bottom strips run horizontally, so X is compared with the tab's
					// span; left and right strips compare Y. The bounds are exclusive, so a point
					// exactly on a tab edge matches no tab.
					if( this.m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_TOP ||
						this.m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_BOTTOM  )
					{
						if( pt.X>tab.m_iBegin && pt.X<tab.m_iEnd )
						{
							// The same tab must be found twice: the move sets m_iPinIndex to 2,
							// and a later tick still over tab 2 pops its bar.
							if( this.m_iPinIndex==i && !bBar )	
							{
								m_pDockSite.m_bHookMouseDown = false;
								PopupBar(tab.m_pBar);
							}
							else
							{
								m_iPinIndex = i;
							}
							return;
						}
					}
					else
					{
						if( pt.Y>tab.m_iBegin && pt.Y<tab.m_iEnd )
						{
							if( this.m_iPinIndex==i && !bBar )
							{
								m_pDockSite.m_bHookMouseDown = false;
								PopupBar(tab.m_pBar);
							}							
							else
							{
								m_iPinIndex = i;
							}							
							return;
						}
					}
				}
			}
		}
		public override byte CheckDockInBlock( CBaseFrame pFrame, CTmpDockContext  pContext, Point ptMove, ref Size pShowSize,	int iSmallDim, out DockFloatControl ppDockWnd, ref int iSecFlag)
		{
			// ppDockWnd is never set again, so it is always null on return.
			iSecFlag = 0;
			ppDockWnd = null;
			Rectangle rc = this.m_rc;
			// m_rc is relative to the dock site's user control, so it is mapped to screen space to
			// compare with ptMove.
			rc = pContext.m_pBar.m_pDockSite.m_UserControl.RectangleToScreen(rc);
			byte btDockStyle = InnerSection(ref rc, ptMove, ref iSecFlag);
			// 255 means no match; otherwise the proposed size takes the section's full length
			// along the strip and keeps the other dimension.
			if( btDockStyle != 255 )
			{
				if( this.m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT || 
					this.m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_RIGHT )
				{
					pShowSize.Height = this.m_rc.Height;
				}
				else
				{
					pShowSize.Width = this.m_rc.Width;
				}
			}
			return btDockStyle;
		}
		public void PopupBar(DockFloatControl pBar)
		{
			Rectangle rc = new Rectangle();
			// rc starts as the strip's screen rectangle and becomes the popup's screen bounds
			// beside it, inset by m_iBegin and m_iEnd.
			CBaseFrame.GetWindowRect(m_hWnd, ref rc);
			Rectangle rcBar = new Rectangle();
			CBaseFrame.GetWindowRect(pBar, ref rcBar);
			Rectangle rcPopup = rcBar;
			int sizeBorderx = CBaseFrame.m_sizeFrameBorder.Width;
			int sizeBordery = CBaseFrame.m_sizeFrameBorder.Height;
			// Example for a left strip at screen (0,100,24,500) with m_iBegin 24, m_iEnd 0, a
			// 200-wide bar and 4-pixel borders: rc becomes (24,124,200,476) and rcPopup
			// (24,124,208,476).
			if( pBar.m_btCurDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT )
			{
				rc.X = rc.Right;
				rc.Width = rcBar.Width;
				rc.Y += m_iBegin;
				rc.Height -= (m_iEnd + m_iBegin);
				rcPopup = rc;
				rcPopup.Width += 2 * sizeBorderx;
			}
			else if( pBar.m_btCurDockStyle == DockFloatControl.IDW_DOCKBAR_RIGHT )
			{
				// A right strip pops leftward: the popup's left is placed the bar width plus both
				// borders left of the strip.
				rc.X = rc.Left - rcBar.Width - 2 * sizeBorderx;
				rc.Width = rcBar.Width;
				rc.Y += m_iBegin;
				rc.Height -= (m_iBegin + m_iEnd);
				rcPopup = rc;
				rcPopup.Width += 2 * sizeBorderx;
			}
			else if( pBar.m_btCurDockStyle == DockFloatControl.IDW_DOCKBAR_TOP )
			{
				rc.X += m_iBegin;
				rc.Width -= (m_iBegin + m_iEnd);
				rc.Y = rc.Bottom;
				rc.Height = rcBar.Height;
				rcPopup = rc;
				rcPopup.Height += 2 * sizeBordery;
			}
			else
			{
				rc.Height = rcBar.Height;
				// A bottom strip pops upward: the popup's top sits the bar height plus both
				// borders above the strip.
				rc.Y = rc.Y - rcBar.Height - 2 * sizeBordery;
				rc.X += m_iBegin;
				rc.Width -= (m_iBegin + m_iEnd);
				rcPopup = rc;
				rcPopup.Height += 2 * sizeBordery;
			}
			// rc is reused as the bar's bounds inside the popup's client area, inset by one
			// border; the example above gives (4,4,200,468).
			rc.Y = sizeBordery;
			rc.X = sizeBorderx;
			rc.Width = rcPopup.Width - 2 * sizeBorderx;
			rc.Height = rcPopup.Height - 2 * sizeBordery;
			CPinPopupFrame pPopupFrame = new CPinPopupFrame(null);
			pPopupFrame.m_pSec = this;
			pPopupFrame.m_pBar = pBar;
			// Setting m_iTimerIndex to 1 makes OnMouseMove return early while the popup is up.
			if( m_iTimerIndex < 0 )
			{
				if( m_Timer==null )
				{
					m_Timer = new Timer();
					m_Timer.Interval = 250;
					m_Timer.Start();
					
				}
				
				m_iTimerIndex = 1;
			}
			// The owner is the dock site's control when it is a Form, else its top-level Form,
			// else null.
			Form frmOwner = null;			
			if( pBar.m_pDockSite.m_UserControl is Form)
			{
				frmOwner = (Form)pBar.m_pDockSite.m_UserControl;
			}
			else if( pBar.m_pDockSite.m_UserControl.TopLevelControl is Form )
			{				
				frmOwner = (Form)pBar.m_pDockSite.m_UserControl.TopLevelControl;
			}
			pPopupFrame.Owner = frmOwner;
			pPopupFrame.Bounds = rcPopup;
			// The popup is shown before the bar is reparented into it, sized, shown and activated;
			// m_hFriendWnd links the popup back to this strip before the dock site is notified.
			pPopupFrame.Show();
			pBar.SetParent(pPopupFrame);
			pBar.Bounds = rc;
			pBar.OnSize();
			pBar.HideOrShow(true);
			pBar.Focus();
			pBar.SetActive();
			pBar.m_pDockSite.InactivateDocked(pBar, false);
			pPopupFrame.m_hFriendWnd = this.m_hWnd;
			m_pDockSite.OnPinPopup(pPopupFrame);
			pBar.FireHideOrShow(true);
		}

		public CTabPosText[] CopyTabs(ref int iNo)
		{
			// Ownership of the tabs moves to the caller and the list is emptied; with no pins iNo
			// is 0 and null is returned.
			iNo = m_PinBarList.GetCount();
			if( iNo > 0 )
			{
				CTabPosText[] pMoveTabs = new CTabPosText[iNo];
				for( int i = 0; i<iNo; i++ )
				{
					pMoveTabs[i] = (CTabPosText)m_PinBarList.m_ppPtr[i];
				}
				m_PinBarList.Reset();
				return pMoveTabs;
			}
			return null;
		}
		public void OnCaptionChanged(DockFloatControl pBar, string szCaption)
		{
			int count = m_PinBarList.GetCount();
			for( int i = 0; i<count; i++ )
			{
				// Only the first tab for pBar is updated, and both texts are reset to the caption
				// before relayout.
				if( pBar == ((CTabPosText)m_PinBarList.m_ppPtr[i]).m_pBar )
				{
					CTabPosText tab = ((CTabPosText)m_PinBarList.m_ppPtr[i]);
					tab.m_sOrgText = string.Copy(szCaption);
					tab.m_sText = string.Copy(szCaption);
					RelayoutPins();
					return;
				}
			}
		}
		public void AddPin(DockFloatControl pBar)
		{
			// Begin and end start at 0 until RelayoutPins assigns the real span.
			CTabPosText pTab = new CTabPosText(0, 0, pBar.Text);
			pTab.m_pBar = pBar;
			m_PinBarList.AddTail(pTab);
			RelayoutPins();
			m_hWnd.Invalidate();
		}
		public int RemovePin(DockFloatControl pBar)
		{
			// Only the first tab for pBar is removed; an unknown bar removes nothing but still
			// triggers relayout. Returns how many pins remain.
			int count = m_PinBarList.GetCount();
			for( int i = 0; i<count; i++ )
			{
				if( pBar == ((CTabPosText)m_PinBarList.m_ppPtr[i]).m_pBar )
				{
					m_PinBarList.RemoveAt(i);
					break;
				}
			}
			RelayoutPins();
			return m_PinBarList.GetCount();
		}
		public void RelayoutPins()
		{			
			// rc is reused to read each neighbouring strip's screen rectangle, and rcThis holds
			// this strip's.
			Rectangle rc = new Rectangle();
			CBaseFrame.SetRectEmpty(ref rc);
			int delta1st = 0;
			int delta2nd = 0;
			Rectangle rcThis = new Rectangle();
			CBaseFrame.GetWindowRect(m_hWnd, ref rcThis);
			// For a horizontal strip, delta1st is how far a visible left strip reaches past this
			// strip's left edge and delta2nd how far a visible right strip reaches past its right
			// edge; a strip spanning 0..800 with neighbours ending at 24 and starting at 776 gives
			// 24 and 24.
			if( m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_TOP || 
				m_pSliderWnd.m_btDockStyle == DockFloatControl.IDW_DOCKBAR_BOTTOM )
			{
				//Check left pin 
				if( m_pDockSite.m_ppPinSections[DockFloatControl.IDW_DOCKBAR_LEFT]!=null )
				{
					if( m_pDockSite.m_ppPinSections[DockFloatControl.IDW_DOCKBAR_LEFT].m_bVisible )
					{
						CBaseFrame.GetWindowRect(m_pDockSite.m_ppPinSections[DockFloatControl.IDW_DOCKBAR_LEFT].m_hWnd, ref rc);
						if( rc.Right > rcThis.Left)
						{
							delta1st = rc.Right - rcThis.Left;
						}
					}
				}
				//Check right pin 
				if( m_pDockSite.m_ppPinSections[DockFloatControl.IDW_DOCKBAR_RIGHT]!=null )
				{
					if( m_pDockSite.m_ppPinSections[DockFloatControl.IDW_DOCKBAR_RIGHT].m_bVisible )
					{
						CBaseFrame.GetWindowRect(m_pDockSite.m_ppPinSections[DockFloatControl.IDW_DOCKBAR_RIGHT].m_hWnd, ref rc);
						if( rcThis.Right > rc.Left )
						{
							delta2nd = rcThis.Right - rc.Left;
						}
					}
				}
				// Only the leading overlap is passed, so the tabs start after the neighbouring
				// strip.
				CBaseFrame.RelayoutTabs( m_PinBarList, 
					m_hWnd, 
					CBaseFrame.m_MiniFont, 
					m_pSliderWnd.m_btDockStyle, delta1st);
			}
			else
			{
				// Vertical strips lay out with a non-bold Arial at the menu font's size, created
				// per call and disposed after use.
				Font nonBoldFont = new Font("Arial", CBaseFrame.m_MenuFont.Size);
				//check top pin
				if( m_pDockSite.m_ppPinSections[DockFloatControl.IDW_DOCKBAR_TOP]!=null )
				{
					if( m_pDockSite.m_ppPinSections[DockFloatControl.IDW_DOCKBAR_TOP].m_bVisible )
					{
						CBaseFrame.GetWindowRect(m_pDockSite.m_ppPinSections[DockFloatControl.IDW_DOCKBAR_TOP].m_hWnd, ref rc);
						if( rc.Bottom > rcThis.Top )
						{
							delta1st = rc.Bottom - rcThis.Top;
						}
					}
				}
				//Check bottom pin 
				if( m_pDockSite.m_ppPinSections[DockFloatControl.IDW_DOCKBAR_BOTTOM]!=null )
				{
					if( m_pDockSite.m_ppPinSections[DockFloatControl.IDW_DOCKBAR_BOTTOM].m_bVisible )
					{
						CBaseFrame.GetWindowRect(m_pDockSite.m_ppPinSections[DockFloatControl.IDW_DOCKBAR_BOTTOM].m_hWnd, ref rc);
						if( rcThis.Bottom > rc.Top )
						{
							delta2nd = rcThis.Bottom - rc.Top;
						}
					}
				}
				CBaseFrame.RelayoutTabs( m_PinBarList, 
					m_hWnd, 
					nonBoldFont, 
					m_pSliderWnd.m_btDockStyle, delta1st);
				nonBoldFont.Dispose();
			}
			// Stored for PopupBar, which shortens the popup by these overlaps.
			m_iBegin = delta1st;
			m_iEnd = delta2nd;
			m_hWnd.Invalidate();
		}



	}
}
