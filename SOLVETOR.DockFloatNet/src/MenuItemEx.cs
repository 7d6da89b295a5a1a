/*
 * Builds owner-drawn drop-down menus: each MenuItemEx lays out its sub items in a popup window,
 * paints them and moves a highlight through them with the keyboard and mouse. InitArea gives every
 * sub item a rectangle, using columns split by Break or BarBreak and rows split by BarGroup, and
 * sizes the popup; OnInitPopup then creates and shows that popup, and DrawSubItems paints from the
 * same rectangles. Each open item records its highlighted child in m_preSelectedMenuEx, so the
 * open submenus form a chain that ChangeSelection, FindLastPopup and DestroyPopup walk. The
 * key/mouse filter's m_TrackMenuItem is pointed at whichever item should take the next arrow key.
 * Items can host a Control or stand for an MDI child window; MDI entries are added at each layout
 * and removed when the popup closes.
 */
namespace SOLVETOR.DockFloatNet
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;

	/// <summary>
	/// MenuItemEx 的摘要说明。
	/// </summary>
	internal class MenuItemEx : MenuItem
	{ 
		/// <summary>
		/// Padding added on each side of an item's text width, and the inset of a separator line
		/// from the item's left and right edges.
		/// </summary>
		static internal int HGAP = 4;
		/// <summary>
		/// Padding added above and below an item's measured text height.
		/// </summary>
		static internal int VGAP = 4;
		/// <summary>
		/// Height of a "-" separator item; its width starts at 0 and takes the column width later.
		/// </summary>
		static internal int SEPARATORHW = 6;
		/// <summary>
		/// Vertical gap between one BarGroup row and the next; the etched group line is drawn
		/// inside it.
		/// </summary>
		static internal int GROUPH = 6;
		/// <summary>
		/// Extra horizontal gap before a BarBreak column; DrawBreaks draws its vertical line inside
		/// it.
		/// </summary>
		static internal int BARBREAKH = 6;
		static internal int IMAGEBANNERH = 20;
		/// <summary>
		/// Inset between the popup edge and its content on every side.
		/// </summary>
		static internal int BORDER = 2;
		static internal int MENUSTYLE = 0;
		/// <summary>
		/// Shared by all items: the delay timer started by a hosted ComboBox's selection change,
		/// null while no delay is pending.
		/// </summary>
		static internal System.Windows.Forms.Timer m_Timer = null;
		protected System.Drawing.Image m_imageBG;
		protected System.Drawing.Image m_imageBanner;
		protected int m_iBannerWidth;
		protected bool m_bDetachable;
		protected bool m_bExpandable;
		/// <summary>
		/// Window showing this item's sub items; null while closed, and while set it keeps
		/// OnInitPopup from opening a second one.
		/// </summary>
		internal MenuPopup m_Popup;
		internal bool m_bMDIItem;
		protected System.Drawing.Font m_Font;
		protected System.Drawing.Image m_imageIcon;
		protected int m_iPopupEffect;
		protected System.Drawing.Size m_sizeImage;
		/// <summary>
		/// True while this item is highlighted in its parent's popup; DrawNormalMenu picks its
		/// colors from it.
		/// </summary>
		protected bool m_bSelected;
		/// <summary>
		/// The child currently highlighted in this item's popup; following it from item to item
		/// gives the chain of open submenus.
		/// </summary>
		private MenuItemEx m_preSelectedMenuEx;
		private bool m_bGroup;
		/// <summary>
		/// Control shown in place of text; its size becomes the item size, and it is moved into the
		/// popup when drawn.
		/// </summary>
		private System.Windows.Forms.Control m_Control;
		/// <summary>
		/// The MDI child window this entry activates when clicked; set only on entries that
		/// InitArea adds for MdiList.
		/// </summary>
		internal System.Windows.Forms.Control m_MdiItem;
		private System.Windows.Forms.ToolBarButton m_ToolBarButton;
		/// <summary>
		/// This item's bounds in its parent popup's client coordinates, filled in by InitArea.
		/// </summary>
		internal System.Drawing.Rectangle m_rc;
		/// <summary>
		/// Size of this item's own popup as computed by InitArea; a height of 0 means there is
		/// nothing to show.
		/// </summary>
		internal System.Drawing.Rectangle m_rcPop;
		/// <summary>
		/// rcRestricted is the item's rectangle in screen coordinates. With iNeiborFlag 0, the
		/// popup opens below it when iDockFlag is above 3 and to its right otherwise; the calls in
		/// this class pass 0, 0 and so open to the right. No popup is made when layout yields zero
		/// height, for example with no sub items or with a last sub item that is not a MenuItemEx.
		/// </summary>
		internal void OnInitPopup(ref Rectangle rcRestricted,int iDockFlag,int iNeiborFlag, bool bXP)
		{
			if(m_Popup!=null) return ;
			// Reset so that a zero height after InitArea means nothing was laid out, not a size
			// left over from an earlier opening.
			m_rcPop.Height = 0;
			InitArea();
			if(m_rcPop.Height <= 0) return;
			m_Popup  = new MenuPopup(null);	
			m_Popup.m_MenuItemEx = this;
			if(iNeiborFlag == 0)
			{
				if( iDockFlag > 3)
				{
					m_Popup.Location = new Point(rcRestricted.Left,rcRestricted.Bottom);
				}
				else
				{
					m_Popup.Location = new Point(rcRestricted.Right,rcRestricted.Top);
				}
			}
			m_Popup.Width = m_rcPop.Width;
			m_Popup.Height = m_rcPop.Height;
			m_Popup.Owner = (Form)DockFrame.baseFrame.m_UserControl;
			m_Popup.ShowIt();
		}

		internal void InitArea()
		{
			Form frame;
			// MDI entries are added anew at every layout; DestroyPopup removes them again, so they
			// do not pile up across openings.
			if(MdiList)
			{
				frame = (Form)DockFrame.baseFrame.m_UserControl;
				Form activeMdiChild = frame.ActiveMdiChild;

				// get the list of MDI children
				CArrayPtr mdiChildren = new CArrayPtr();
				
				DockFrame.GetMDIChilds(mdiChildren);
				int len = mdiChildren.GetCount();
				// The separator is added only when at least one child exists; DestroyPopup relies
				// on this when deciding whether to remove a trailing "-".
				if(len > 0)
				{
					MenuItemEx item = new MenuItemEx();
					item.Text = "-";
					this.MenuItems.Add(item);
				}
				for(int i =0 ; i < len ; i++)
				{
					MenuItemEx item = new MenuItemEx();
					item.m_MdiItem = (System.Windows.Forms.Control)mdiChildren.m_ppPtr[i];
					// Entries read "1 " plus the first child's text, "2 " plus the second's, and
					// so on in child order; the active child is checked.
					item.Text = (i+1).ToString() + " " + ((Control)mdiChildren.m_ppPtr[i]).Text;
					if(activeMdiChild == mdiChildren.m_ppPtr[i])
						item.Checked = true;
					this.MenuItems.Add(item);
				}
			}
			// imaxWidth is the widest item in the current column, icurWidth the summed column
			// widths of the current row, imaxTop the widest row so far, itop the current row's top
			// and imaxBottom the lowest item bottom so far.
			int imaxWidth = 0;
			int icurWidth = 0;
			int imaxTop = 0;
			int itop = 0;
			int imaxBottom = 0;
			new Size(0,0); 
			// itemList holds rows, each row (groupList) holds columns, and each column
			// (groupChildList) holds items; the ReAdjust methods walk this nesting.
			CArrayPtr itemList = new CArrayPtr();
			CArrayPtr groupList = new CArrayPtr();
			CArrayPtr groupChildList = new CArrayPtr();
			int ileftConst = 0;
			// Items start to the right of the banner strip and inside the border.
			ileftConst = m_iBannerWidth + BORDER;
			Point pointNext = new Point(ileftConst,BORDER);
			itop = BORDER;
			Size sizeInfo =new Size();	
			foreach(MenuItem item in this.MenuItems)
			{
				if(item is MenuItemEx)
				{
					// A BarGroup item closes the current row. Its last column is stretched to the
					// column width, and the row is widened to the widest row; if the row is now
					// the widest, earlier rows are widened to it instead. The next row starts
					// GROUPH below the lowest item.
					if(((MenuItemEx)item).BarGroup)
					{
						if(groupChildList.GetCount() > 0)
						{
							int iCount = groupList.GetCount();
							if(iCount == 0 || ( iCount > 0 && groupList.m_ppPtr[iCount-1] != groupChildList))
							{
								// Its items take the column's widest width, as a Break gives them.
								for(int j = 0;j < groupChildList.GetCount();j++)
									((MenuItemEx)groupChildList.m_ppPtr[j]).SetWidth(imaxWidth);
								groupList.AddTail(groupChildList);
							}							
						}
						icurWidth += imaxWidth;
						if(icurWidth > imaxTop)
						{
							ReAdjustGroups(itemList,icurWidth);
							imaxTop = icurWidth;
						}
						else if(icurWidth < imaxTop)
						{
							ReAdjustGroup(groupList,icurWidth,imaxTop);
						}
						itemList.AddTail(groupList);
						groupList = new CArrayPtr();
						groupChildList = new CArrayPtr();
						pointNext.X = ileftConst;
						itop = imaxBottom +GROUPH;
						pointNext.Y = itop;
						icurWidth = 0;
						imaxWidth = 0;
					}
					// A Break or BarBreak ends the current column: every item in it gets the
					// column's widest width, and the next column starts at the row top. For a
					// BarBreak it also moves BARBREAKH further right; for example, a 60-wide
					// column followed by a BarBreak places the next column 66 pixels further
					// right.
					if(item.BarBreak || item.Break)
					{
						for(int j = 0,length = groupChildList.GetCount();j < length;j++)
						{
							MenuItemEx tempItem = (MenuItemEx)groupChildList.m_ppPtr[j];
							tempItem.SetWidth(imaxWidth);
							// Only the column's last item can be the lowest, because items stack
							// downward.
							if(j == length-1)
							{
								if(imaxBottom < tempItem.GetBottom())
									imaxBottom = tempItem.GetBottom();
							}
						}
						groupList.AddTail(groupChildList);
						groupChildList  = new CArrayPtr();
						pointNext.X += imaxWidth;
						icurWidth += imaxWidth;
						if(item.BarBreak)
						{
							pointNext.X +=BARBREAKH; 
							icurWidth += BARBREAKH;
						}
							
						
						imaxWidth = 0;
						pointNext.Y = itop;
					}
					if(item.OwnerDraw)//picture or any other control
					{
						((MenuItemEx)item).GetOwnerSize(ref sizeInfo);
					}
					else //three kind of menu with text
					{
						((MenuItemEx)item).GetSizeInfo(ref sizeInfo);
					}
					if(imaxWidth < sizeInfo.Width) 
						imaxWidth = sizeInfo.Width;
					((MenuItemEx)item).SetLeft(pointNext.X);
					((MenuItemEx)item).SetTop(pointNext.Y);
					((MenuItemEx)item).SetWidth(sizeInfo.Width);
					((MenuItemEx)item).SetHeight(sizeInfo.Height);
						
					groupChildList.AddTail(item);
						
					// The last sub item finishes the layout: its column and row are closed as
					// above, and the popup size comes from the widest row and the lowest bottom
					// plus borders and banner. Example: rows 120 and 90 wide, lowest bottom 200,
					// banner 20 and border 2 give a popup 144 by 204.
					if(item == this.MenuItems[this.MenuItems.Count-1])
					{
						int icount = groupChildList.GetCount();
						for(int j = 0;j<icount;j++)
						{
							MenuItemEx tempItem = (MenuItemEx)groupChildList.m_ppPtr[j];
							tempItem.SetWidth(imaxWidth);
						}
						
						groupList.AddTail(groupChildList);
							
						icurWidth += imaxWidth;
						if(icurWidth > imaxTop)
						{
							imaxTop = icurWidth;

							ReAdjustGroups(itemList,imaxTop);
						}
						else if(icurWidth < imaxTop)
						{
							ReAdjustGroup(groupList,icurWidth,imaxTop);
						}
						m_rcPop.Width = imaxTop;
							
						if(imaxBottom < pointNext.Y + sizeInfo.Height)
						{
							m_rcPop.Height = pointNext.Y + sizeInfo.Height;
						}
						else
						{
							m_rcPop.Height = imaxBottom;
						}
						m_rcPop.Width += 2 * BORDER + m_iBannerWidth;
						m_rcPop.Height += 2 * BORDER;
						break;
					}
					// The next item stacks directly below this one.
					pointNext.Y += sizeInfo.Height;
					if(imaxBottom < pointNext.Y)
						imaxBottom = pointNext.Y;
				}
			}
		}
		internal void SetLeft(int iLeft)
		{
			this.m_rc.X = iLeft;
		}
		internal int GetLeft()
		{
			return this.m_rc.X;
		}
		internal void SetTop(int iTop)
		{
			this.m_rc.Y = iTop;
		}
		internal void SetWidth(int iWidth)
		{
			this.m_rc.Width = iWidth;
		}
		internal int GetWidth()
		{
			return m_rc.Width;
		}
		internal int GetBottom()
		{
			return m_rc.Bottom;
		}
		internal void SetHeight(int iHeight)
		{
			this.m_rc.Height = iHeight;
		}
		/// <summary>
		/// Handles a WM_KEYDOWN for one of the four arrow keys and returns true; any other message
		/// or key returns false so the caller can process it. Nothing happens while this item has
		/// no open popup.
		/// </summary>
		internal bool TrackMessage(ref Message m)
		{
			if (m_Popup== null) return false;
			bool bSearch = false;
			if(m.Msg ==Window32AndCst.WM_KEYDOWN)
			{
				bSearch = true;
				Graphics g = m_Popup.CreateGraphics();
				if((int)m.WParam == Window32AndCst.VK_DOWN)
				{
					this.OnKeyArrowDown(g);	
				}
				else if((int)m.WParam == Window32AndCst.VK_UP)
				{
					this.OnKeyArrowUp(g);
				}
				else if((int)m.WParam == Window32AndCst.VK_LEFT)
				{
					this.OnKeyArrowLeft(g);	
				}
				else if((int)m.WParam == Window32AndCst.VK_RIGHT)
				{
					this.OnKeyArrowRight(g);
				}
				else
				{
					bSearch = false;
				}

				g.Dispose();
			}
			return bSearch;
		}
		/// <summary>
		/// Moves the highlight to the next selectable item, wrapping at the end, and does nothing
		/// until some item is highlighted. Focus follows into a hosted control, and goes back to
		/// the frame's m_UserControl when moving from a control item onto a plain one.
		/// </summary>
		internal void OnKeyArrowDown(Graphics g) 
		{
			if(this.m_preSelectedMenuEx != null)
			{
				MenuItemEx newitem;
				MenuItemEx preitem = m_preSelectedMenuEx;
				newitem = FindNextItem(this.m_preSelectedMenuEx);
				if(newitem != null && newitem != this.m_preSelectedMenuEx)
				{
					ChangeSelection(g,newitem,false);
					if(this.m_preSelectedMenuEx != null && this.m_preSelectedMenuEx.m_Control != null)
						m_preSelectedMenuEx.m_Control.Focus();
					if(this.m_preSelectedMenuEx != null && this.m_preSelectedMenuEx.m_Control == null && preitem != null && preitem.m_Control != null)
						DockFrame.baseFrame.m_UserControl.Focus();
				}
			}
		}
		/// <summary>
		/// Same as OnKeyArrowDown, but toward the previous item and wrapping at the top.
		/// </summary>
		internal void OnKeyArrowUp(Graphics g) 
		{
			MenuItemEx newitem;
			MenuItemEx preitem = m_preSelectedMenuEx;
			if(this.m_preSelectedMenuEx != null)
			{
				newitem = FindPreItem(this.m_preSelectedMenuEx);
				if(newitem != null && newitem != this.m_preSelectedMenuEx)
				{
					ChangeSelection(g,newitem,false);
					if(this.m_preSelectedMenuEx != null && this.m_preSelectedMenuEx.m_Control != null)
						m_preSelectedMenuEx.m_Control.Focus();
					if(this.m_preSelectedMenuEx != null && this.m_preSelectedMenuEx.m_Control == null && preitem != null && preitem.m_Control != null)
						DockFrame.baseFrame.m_UserControl.Focus();
				}
			}
		}
		/// <summary>
		/// Closes this submenu and gives arrow-key tracking back to the parent item; when the
		/// parent is not a MenuItemEx, nothing happens.
		/// </summary>
		internal void OnKeyArrowLeft(Graphics g) 
		{
			if(this.Parent != null && this.Parent is MenuItemEx)
			{
				this.DestroyPopup();
				DockFloatToolMenuBar.m_KeyMouseFilter.m_TrackMenuItem = (MenuItemEx)this.Parent;
			}
		}
		/// <summary>
		/// Opens the highlighted item's submenu beside it; if that submenu is already open, its
		/// first sub item is highlighted and keyboard tracking moves into it.
		/// </summary>
		internal void OnKeyArrowRight(Graphics g) 
		{
			if(this.m_preSelectedMenuEx != null)
			{
				if(m_preSelectedMenuEx.m_Popup == null)
				{
					Rectangle rc = m_preSelectedMenuEx.m_rc;
					// m_rc is relative to this popup, so it is turned into screen coordinates
					// before the child popup is placed.
					rc = m_Popup.RectangleToScreen(rc);
					m_preSelectedMenuEx.OnInitPopup(ref rc,0,0,false);
				}
				else if(m_preSelectedMenuEx.m_Popup != null)
				{
					Graphics graph = m_preSelectedMenuEx.m_Popup.CreateGraphics();
					m_preSelectedMenuEx.ChangeSelection(graph,(MenuItemEx)m_preSelectedMenuEx.MenuItems[0],false); 
					graph.Dispose();
					DockFloatToolMenuBar.m_KeyMouseFilter.m_TrackMenuItem = m_preSelectedMenuEx;				
				}
			}
		}
		/// <summary>
		/// Up and Down move the highlight; every key returns 0.
		/// </summary>
		internal int OnKeyDown(Graphics g,KeyEventArgs e) 
		{
			switch(e.KeyCode) 
			{
				case Keys.Down:
					OnKeyArrowDown(g); 
					break;
				case Keys.Up:
					OnKeyArrowUp(g); 
					break;
				case Keys.Left:
					break;
				case Keys.Right:
					break;
			}
			return 0;
		}
		/// <summary>
		/// Depth-first search of this item and its descendants for the item hosting ctrl; null when
		/// none matches. With bCheckVisible, an invisible match is passed over and the search goes
		/// on into its children.
		/// </summary>
		internal MenuItemEx GetMenuItemExFromCtrl(Control ctrl,bool bCheckVisible)
		{
			if(this.Control == ctrl)
			{
				if(!bCheckVisible  || ( bCheckVisible && this.Visible))
				{
					return this;
				}
			}

			int icount = MenuItems.Count;
			MenuItemEx item;
			for(int indx=0;indx<icount;indx++)
			{
				if(MenuItems[indx] is MenuItemEx)
				{
					item = (MenuItemEx)MenuItems[indx];
					MenuItemEx  mexfind = item.GetMenuItemExFromCtrl(ctrl,bCheckVisible);
					if(mexfind != null)
						return mexfind;
				}
			}
			return null;
		}
		/// <summary>
		/// Clicks the first visible, enabled, non-separator item under the point, given in popup
		/// client coordinates. The whole menu chain is closed first; then the item's Click fires,
		/// or, for an MDI entry, its window is activated.
		/// </summary>
		internal void OnMouseDown(Graphics g,int iX,int iY)
		{
			foreach(MenuItem item in MenuItems)
			{
				if(item is MenuItemEx &&  item.Visible)
				{
					MenuItemEx mex = (MenuItemEx)item;
					Rectangle rc = mex.m_rc;
					if(rc.Contains(iX,iY) && mex.Enabled && mex.Text != "-")
					{
						DockFloatToolMenuBar.m_KeyMouseFilter.m_FirstPopup.m_MenuItemEx.DestroyPopup();
						DockFloatToolMenuBar.m_KeyMouseFilter.m_FirstPopup = null;
						if(mex.m_MdiItem == null)
						{
							mex.OnClick(new EventArgs());
						}
						else
						{
							((Form)mex.m_MdiItem).Activate();
						}
						// Closing may have removed MDI entries from this collection, so the loop
						// stops here instead of moving the enumeration on.
						break;
					}
				}
			}
		}
		/// <summary>
		/// Highlights the item under the point and opens its submenu; hovering the item that is
		/// already highlighted changes nothing.
		/// </summary>
		internal void OnMouseMove(Graphics g,int iX,int iY)
		{
			foreach(MenuItem item in MenuItems)
			{
				if(item is MenuItemEx &&  item.Visible)
				{
					MenuItemEx mex = (MenuItemEx)item;
					Rectangle rc = mex.m_rc;
					if(rc.Contains(iX,iY))
					{
						ChangeSelection(g,mex,true);
						break;
					}
				}
			}
		}
		/// <summary>
		/// Follows the chain of highlighted items down to the deepest open popup; null when this
		/// item has none open.
		/// </summary>
		internal MenuPopup FindLastPopup()
		{
			if(m_preSelectedMenuEx != null && m_preSelectedMenuEx.m_Popup!=null)
			{
				return m_preSelectedMenuEx.FindLastPopup();
			}
			else if(m_Popup!=null)
			{
				return m_Popup;
			}
			return null;
		}
		/// <summary>
		/// Returns this item if its open popup's bounds contain the point, otherwise asks its
		/// ancestors in turn, so starting from the deepest open item finds the innermost menu under
		/// the point.
		/// </summary>
		internal MenuItemEx HitTest(int iX,int iY)
		{
			if(m_Popup != null)
			{
				if(m_Popup.Bounds.Contains(iX,iY))
				{
					return this;
				}
			}
			MenuItemEx mex = (MenuItemEx)this.Parent;
			if(mex != null)
			{
				return mex.HitTest(iX,iY);
			}
			return null;
		}

		/// <summary>
		/// Moves the highlight in this item's popup to mex: the old item is redrawn plain and its
		/// submenu closed, the new one is redrawn highlighted, and this item becomes the filter's
		/// m_TrackMenuItem. Passing the item that is already highlighted does nothing.
		/// </summary>
		internal void ChangeSelection(Graphics g,MenuItemEx mex,bool bShowNextPopup)
		{
			if(mex != this.m_preSelectedMenuEx)
			{
				if(this.m_preSelectedMenuEx != null)
				{
					this.m_preSelectedMenuEx.m_bSelected = false;
					this.m_preSelectedMenuEx.DrawNormalMenu(g);
					this.m_preSelectedMenuEx.DestroyPopup();
				}
				mex.m_bSelected = true;
				// Toolbar button items are marked selected but not repainted here.
				if(mex.m_Control == null && mex.m_ToolBarButton == null)
				{
					mex.DrawNormalMenu(g);
				}
				else if(mex.m_Control != null)
				{
					mex.DrawControl(g);
				}
				this.m_preSelectedMenuEx = mex;
				Rectangle rc = mex.m_rc;
				rc = this.m_Popup.RectangleToScreen(rc);
				// Mouse hover passes true and opens the submenu at once; the arrow keys pass false
				// and leave opening to Right.
				if(bShowNextPopup) mex.OnInitPopup(ref rc,0,0,false);
				DockFloatToolMenuBar.m_KeyMouseFilter.m_TrackMenuItem = this;
			}
		}

		/// <summary>
		/// Returns the visible non-separator item before curitem, wrapping to the bottom, or null
		/// when curitem is not a child here. It can return curitem itself when no other item
		/// qualifies. Example: in [A, -, B], going up from A finds nothing above, wraps and returns
		/// B.
		/// </summary>
		internal MenuItemEx FindPreItem(MenuItemEx curitem)
		{
			int icount = MenuItems.Count;
			MenuItemEx mex;
			MenuItemEx lastitem;
			for(int indx=icount-1;indx >=0;indx--)
			{
				if(MenuItems[indx] is MenuItemEx )
				{
					mex = (MenuItemEx)MenuItems[indx];
					if(mex == curitem)
					{
						indx--;//skip separator
						lastitem = null;
						for(;indx >= 0 ;indx--)
						{
							if(MenuItems[indx].Visible && MenuItems[indx] is MenuItemEx && MenuItems[indx].Text != "-")
							{
								return (MenuItemEx)MenuItems[indx];
							}
						}
						indx = icount-1;
						for(;indx >= 0 ;indx--)
						{
							if(MenuItems[indx].Visible && MenuItems[indx] is MenuItemEx  && MenuItems[indx].Text != "-")
							{
								return (MenuItemEx)MenuItems[indx];
							}
						}
						return lastitem;						
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Mirror of FindPreItem going downward: in [A, -, B], from A the separator is skipped and
		/// B is returned; from B it wraps to A.
		/// </summary>
		internal MenuItemEx FindNextItem(MenuItemEx curitem)
		{
			int icount = MenuItems.Count;
			MenuItemEx mex;
			MenuItemEx lastitem;
			for(int indx=0;indx<icount;indx++)
			{
				if(MenuItems[indx] is MenuItemEx)
				{
					mex = (MenuItemEx)MenuItems[indx];
					if(mex == curitem)
					{
						indx++;//skip separator
						lastitem = null;
						for(;indx < icount;indx++)
						{
							if(MenuItems[indx].Visible && MenuItems[indx] is MenuItemEx  && MenuItems[indx].Text != "-")
							{
								return (MenuItemEx)MenuItems[indx];
							}
						}
						indx = 0;
						for(;indx < icount;indx++)
						{
							if(MenuItems[indx].Visible &&  MenuItems[indx] is MenuItemEx  && MenuItems[indx].Text != "-")
							{
								return (MenuItemEx)MenuItems[indx];
							}
						}
						return lastitem;						
					}
				}
			}
			return null;
		}
		/// <summary>
		/// Hit test that changes nothing: the first visible item whose rectangle contains the
		/// point, or null.
		/// </summary>
		internal MenuItemEx GetItemFromPoint(int iX,int iY)
		{
			MenuItemEx mexRet = null;
			foreach(MenuItem item in MenuItems)
			{
				if(item is MenuItemEx &&  item.Visible)
				{
					MenuItemEx mex = (MenuItemEx)item;
					Rectangle rc = mex.m_rc;
					if(rc.Contains(iX,iY))
					{
						mexRet = mex;
						break;
					}
				}
			}
			return mexRet;
		}
		/// <summary>
		/// Paints the popup: the column lines and the banner first, then every item by kind, each
		/// BarGroup item with an etched line above it across the content width.
		/// </summary>
		internal void DrawSubItems(PaintEventArgs e)
		{
			DrawBreaks(e.Graphics);
			DrawBanner(e.Graphics);
			MenuItemEx tmpitem;

			foreach(MenuItem item in MenuItems)
			{
				if(item is MenuItemEx)
				{
					tmpitem= (MenuItemEx)item;
					if(tmpitem.BarGroup)
					{
						Rectangle rcGroup = tmpitem.m_rc;
						// With GROUPH 6, the line sits 4 pixels above the row top, inside the row
						// gap, and spans the popup minus the gaps, banner and borders.
						System.Windows.Forms.ControlPaint.DrawBorder3D(e.Graphics,rcGroup.Left + HGAP,rcGroup.Top - (GROUPH-2)/2 - 2,m_rcPop.Width - 2*HGAP  - m_iBannerWidth - 2*BORDER ,2,Border3DStyle.Etched,Border3DSide.Top | Border3DSide.Bottom);
					}
					if(tmpitem.m_Control == null && tmpitem.m_ToolBarButton == null)
					{
						tmpitem.DrawNormalMenu(e.Graphics);
					}
					else if(tmpitem.m_Control != null)
					{
						tmpitem.DrawControl(e.Graphics);
					}
					else if(tmpitem.m_ToolBarButton != null)
					{
						tmpitem.DrawToolBarButton(e.Graphics);
					}

				}
			}
		}
		/// <summary>
		/// Widens a row's columns until the row reaches iMaxWidth. The shortfall is split evenly,
		/// with the remainder going to the last column, and each column shifts right by the extra
		/// given to the columns before it. Example: 100 wide to 110 with 3 columns gives widths +3,
		/// +3, +4 and shifts 0, 3, 6. An empty row, a zero width or a row already wide enough is
		/// left unchanged.
		/// </summary>
		internal void ReAdjustGroup(CArrayPtr breakList,int icurWidth,int iMaxWidth)
		{
			if(icurWidth <=0 || icurWidth >= iMaxWidth) return;
			int breakcount = breakList.GetCount();
			if(breakcount <= 0)  return ;
			int idiff = (iMaxWidth - icurWidth)/breakcount;
			int ilastDiff = iMaxWidth - icurWidth - (breakcount-1)*idiff;
			int iPos = 0;
			for(int i= 0 ; i < breakcount ; i++)
			{
				CArrayPtr groupList = (CArrayPtr)breakList.m_ppPtr[i];
				if(i == breakcount - 1)
				{
					idiff = ilastDiff;
				}
				MenuItemEx item;
				int length = groupList.GetCount();
				int x = 0;
				int width = 0;
				if(length >0)
				{
					// Items in a column already share one left edge and width, so the first item's
					// values stand for the whole column.
					x = (((MenuItemEx)groupList.m_ppPtr[0])).GetLeft();
					width = (((MenuItemEx)groupList.m_ppPtr[0])).GetWidth();
				}
				for(int j = 0 ; j < length ;j ++ )
				{
					item = (MenuItemEx)groupList.m_ppPtr[j];
					item.SetLeft(x + iPos);
					item.SetWidth(width+ idiff);
				}
				iPos+= idiff;
			}
		}
		/// <summary>
		/// Works out each finished row's width from its columns' first items plus their BarBreak
		/// gaps, then stretches the row to iWidth.
		/// </summary>
		internal void ReAdjustGroups(CArrayPtr groupList,int iWidth)
		{
			int length = groupList.GetCount();
			for(int i= 0;i < length;i++)
			{
				int icurWidth = 0;
				CArrayPtr breakList = (CArrayPtr)groupList.m_ppPtr[i];
				int length1 = breakList.GetCount();
				for(int j = 0;j < length1;j++)
				{
					CArrayPtr group = (CArrayPtr)breakList.m_ppPtr[j];
					if(group.GetCount()>0)
					{
						MenuItemEx item = (MenuItemEx)group.m_ppPtr[0];
						icurWidth += item.GetWidth();
						if(item.BarBreak)
						{
							icurWidth += BARBREAKH;
						}
					}
				}
				ReAdjustGroup(breakList,icurWidth,iWidth);
			}			
		}
		internal void GetOwnerSize(ref Size sz)
		{
			
		}
		/// <summary>
		/// Item size for layout: a hosted control's own size; for "-", zero width and SEPARATORHW
		/// height; otherwise the measured text plus padding, the image column and room for a
		/// shortcut. Example: text measuring 50 by 13 with a 16 by 16 image gives 74 by 21.
		/// </summary>
		internal void GetSizeInfo(ref Size sizeInfo)
		{
			if(m_Control != null)
			{
				sizeInfo = m_Control.Size;
			}
			else if(Text == "-") //if it is "-" symbol,it show a line
			{
				sizeInfo.Width = 0;
				sizeInfo.Height = SEPARATORHW;
			}
			else //regular  menu with text
			{				
				//use this to test the width of the text
				Graphics g = DockFrame.baseFrame.m_UserControl.CreateGraphics();
				System.Drawing.SizeF size = g.MeasureString(Text,CBaseFrame.m_MenuFont);
				sizeInfo.Width = (int)size.Width + MenuItemEx.HGAP*2;
				sizeInfo.Height = (int)size.Height+ MenuItemEx.VGAP*2;
				// Shortcut text is measured only for items without sub items, with two more image
				// widths added as space for it.
				if(ShowShortcut && Shortcut != System.Windows.Forms.Shortcut.None && this.MenuItems.Count < 1)
				{
					System.Drawing.SizeF ss = g.MeasureString(MapShortcutText(Shortcut),CBaseFrame.m_MenuFont);
					sizeInfo.Width += (m_sizeImage.Width)*2 +(int)ss.Width;
				}
				sizeInfo.Width += m_sizeImage.Width;
				// The row is never shorter than the image height plus BORDER.
				if(sizeInfo.Height <m_sizeImage.Height+BORDER)
				{
					sizeInfo.Height = m_sizeImage.Height+BORDER;
				}
				g.Dispose();
			}
		}
		public bool BarGroup
		{
			get
			{
				return m_bGroup;
			}
			set
			{
				m_bGroup = value;
			}
		}
		public int BannerWidth
		{
			get{return m_iBannerWidth;}
			set{m_iBannerWidth = value;}
		}
		public System.Drawing.Size ImageSize
		{
			get
			{
				return this.m_sizeImage;
			}
			set
			{
				this.m_sizeImage = value;
			}
		}
		/// <summary>
		/// A ComboBox gets its selection change hooked, so picking an entry closes the menu.
		/// </summary>
		public System.Windows.Forms.Control Control
		{
			get
			{
				return this.m_Control;
			}
			set
			{
				this.m_Control = value;
				if(m_Control != null && m_Control is System.Windows.Forms.ComboBox)
				{
					((System.Windows.Forms.ComboBox)m_Control).SelectedIndexChanged +=new EventHandler(ComboSelectedIndexChange);
				}
			}
		}

			
		/// <summary>
		/// Runs once, 100 ms after a combo selection: it stops and clears the shared timer, hooks
		/// the combo again and closes the whole menu chain from the first popup.
		/// </summary>
		void TimeElapsed(object sender,EventArgs e)
		{
			m_Timer.Stop();
			m_Timer.Tick -= new EventHandler(TimeElapsed);
			m_Timer = null;
			// The next selection closes the menu again.
			((System.Windows.Forms.ComboBox)m_Control).SelectedIndexChanged += new EventHandler(ComboSelectedIndexChange);
			DockFloatToolMenuBar.m_KeyMouseFilter.m_FirstPopup.m_MenuItemEx.DestroyPopup();
			DockFloatToolMenuBar.m_KeyMouseFilter.m_FirstPopup = null;				
		}
		
		/// <summary>
		/// Closing is left to the timer tick instead of happening inside the combo's own event;
		/// unhooking here means further changes during the wait start no second timer.
		/// </summary>
		void ComboSelectedIndexChange(object sender, EventArgs e)
		{
			m_Timer = new System.Windows.Forms.Timer();
			m_Timer.Interval = 100;
			m_Timer.Tick += new EventHandler(TimeElapsed);
			m_Timer.Start();
			
			((System.Windows.Forms.ComboBox)m_Control).SelectedIndexChanged -= new EventHandler(ComboSelectedIndexChange);
		}

		/// <summary>
		/// Closes this item's popup and everything open below it. MDI entries from InitArea are
		/// removed first. Hosted controls are then taken out of the popup, so disposing the popup
		/// does not dispose them with it. Last, the highlighted child's submenu is closed, the
		/// popup disposed and the highlight cleared.
		/// </summary>
		internal void DestroyPopup()
		{
			int icount = this.MenuItems.Count;
			MenuItemEx mex;
			if(icount > 0)
			{
				// Removes the trailing MDI entries and then the separator before them; a "-" that
				// is the last item stays, because then no MDI entries were added. Example:
				// [Cascade, -, 1 A, 2 B] becomes [Cascade].
				for(int i = icount-1;i>=0 ; i--)
				{
					mex = (MenuItemEx)MenuItems[i];
					if(mex.m_MdiItem == null)
					{
						if(i!=icount-1 && mex.Text == "-")
						{
							MenuItems.RemoveAt(i);
						}
						break;
					}
					else
						MenuItems.RemoveAt(i);
				}
			}
			icount = this.MenuItems.Count;
			if(m_Popup!=null)
			{
				for(int i = 0; i<icount;i++)
				{
					mex = (MenuItemEx)MenuItems[i];
					if(mex.m_Control != null)
					{
						m_Popup.Controls.Remove(mex.m_Control);
					}
				}
			}
			if(m_Popup != null && m_Popup.m_MenuItemEx != null)
			{
				// OnInitPopup set m_Popup.m_MenuItemEx to this item, so this closes the
				// highlighted child's submenu recursively.
				if(m_Popup.m_MenuItemEx.m_preSelectedMenuEx != null)
					m_Popup.m_MenuItemEx.m_preSelectedMenuEx.DestroyPopup();
				
				m_Popup.Dispose();
				m_Popup = null;	
				if(this.m_preSelectedMenuEx != null)
					this.m_preSelectedMenuEx.m_bSelected = false;
				this.m_preSelectedMenuEx = null;
			}
		}

		/// <summary>
		/// Fills the banner strip along the popup's left side, inside the border, in the highlight
		/// color; nothing is drawn when BannerWidth is 0.
		/// </summary>
		internal void DrawBanner(Graphics g)
		{
			if(m_iBannerWidth>0)
			{
				Rectangle rc = m_rcPop;
				rc.Y += BORDER;
				rc.X += BORDER;
				rc.Width =  m_iBannerWidth;
				rc.Height -= 2 * BORDER;
				g.FillRectangle(SystemBrushes.Highlight,rc);
			}
		}
		/// <summary>
		/// For each visible BarBreak item, draws a vertical etched line in the gap left of its
		/// column. The line runs from the item's top to just above the next visible BarGroup row,
		/// or to the bottom border when no such row follows.
		/// </summary>
		internal void DrawBreaks(Graphics g)
		{
			int icount = MenuItems.Count;
			MenuItemEx mex,mexTemp;
			for(int i = 0;i<icount;i++)
			{
				if(MenuItems[i] is MenuItemEx)
				{
					mex = (MenuItemEx)MenuItems[i] ; 				
					if(mex.Visible && mex.BarBreak)
					{
						bool bFind = false;
						int iBreakIndx = i;
						i++;//continue next;
						for(;i<icount;i++)
						{
							mexTemp = (MenuItemEx)MenuItems[i];
							if(mexTemp.Visible && mexTemp.BarGroup)
							{							
								bFind = true;
								Rectangle rcBreak = mex.m_rc;
								Rectangle rcGroup = mexTemp.m_rc;								
								rcGroup.Y = rcGroup.Y - (GROUPH - 2)/2- 2;
								// With BARBREAKH 6, the line starts 4 pixels left of the column
								// and is 2 pixels wide, so it sits inside the 6-pixel gap.
								System.Windows.Forms.ControlPaint.DrawBorder3D(g,rcBreak.Left - (BARBREAKH - 2)/2 -2,rcBreak.Top,2,rcGroup.Top - rcBreak.Top ,Border3DStyle.Etched,Border3DSide.Left | Border3DSide.Right);
								break;
							}
						}
						if(!bFind)//the last break item
						{
							Rectangle rcBreak = mex.m_rc;
							System.Windows.Forms.ControlPaint.DrawBorder3D(g,rcBreak.Left - (BARBREAKH - 2)/2 -2,rcBreak.Top,2,m_rcPop.Bottom-rcBreak.Top-BORDER ,Border3DStyle.Etched,Border3DSide.Left | Border3DSide.Right);
						}
						// Restoring the index makes the outer loop go on from the item after the
						// break instead of skipping the items just scanned.
						i = iBreakIndx;
					}						
				}
			}
		}


		/// <summary>
		/// Paints one plain item at m_rc. The background fill, text and shortcut use highlight
		/// colors while m_bSelected is set. The label starts after the image column, the shortcut
		/// is right-aligned, and items with sub items get an arrow at the right edge.
		/// </summary>
		internal void DrawNormalMenu(Graphics g)
		{
			//For custom separate style,must add a two_three pixel rectangle in 
			//big rectangle.as separator now  is obatained as "-" we draw this
			//speried graphics.
			if(Text == "-")
			{
				System.Windows.Forms.ControlPaint.DrawBorder3D(g,m_rc.Left + HGAP ,m_rc.Top + (m_rc.Height - 2)/2 ,m_rc.Width - 2*HGAP,2,Border3DStyle.Etched,Border3DSide.Top | Border3DSide.Bottom);

				return;
			}
			SolidBrush  br;
			if(m_bSelected)
			{
				br = new SolidBrush(SystemColors.Highlight);
			}
			else
			{
				br = new SolidBrush(SystemColors.ControlLightLight);//Control is gray;
			}
			g.FillRectangle(br,m_rc);
			br.Dispose();
			SolidBrush brush;
			if(m_bSelected )
			{
				brush = new SolidBrush(SystemColors.HighlightText);
			}
			else
			{
				brush  = new SolidBrush(SystemColors.MenuText);				
			}
			System.Drawing.StringFormat sf = new StringFormat();
			sf.FormatFlags =System.Drawing.StringFormatFlags.NoClip | System.Drawing.StringFormatFlags.NoWrap ;
			sf.Alignment = System.Drawing.StringAlignment.Near;
			sf.LineAlignment = System.Drawing.StringAlignment.Center;
			// Shows the underline for an & mnemonic in the label.
			sf.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show;
			//show font;
			Rectangle rc = m_rc;
			rc.X += m_sizeImage.Width;
			rc.Width -= m_sizeImage.Width;
			if(!Enabled)
			{
				System.Windows.Forms.ControlPaint.DrawStringDisabled(g,Text,CBaseFrame.m_MiniFont,SystemColors.HighlightText,rc,sf);
			}
			else
			{
				g.DrawString(Text,CBaseFrame.m_MiniFont,brush,rc,sf);
			}
			if(ShowShortcut && Shortcut != System.Windows.Forms.Shortcut.None)
			{
				sf.Alignment = System.Drawing.StringAlignment.Far;
				g.DrawString(MapShortcutText(Shortcut),CBaseFrame.m_MenuFont,brush,rc,sf);
			}
			if(MenuItems.Count >0)
			{
				ControlPaint.DrawMenuGlyph(g,rc.Right-10,rc.Top,10,10,MenuGlyph.Arrow);
			}
			brush.Dispose();
		}
		/// <summary>
		/// Moves the hosted control into the parent's current popup at this item's position;
		/// because DestroyPopup detaches it on close, each drawing attaches it to the popup that is
		/// open now.
		/// </summary>
		internal void DrawControl(Graphics g)
		{
			MenuItemEx parent = (MenuItemEx)Parent;
			m_Control.Parent = parent.m_Popup;
			m_Control.Location = new Point(m_rc.X,m_rc.Y);
			//your custom drawing code this just for consistancy
			System.Drawing.SolidBrush brush = new SolidBrush(SystemColors.Control);
			g.FillRectangle(brush,m_rc);
			brush.Dispose();
		}

		internal void DrawToolBarButton(Graphics g)
		{
			
		}

		/// <summary>
		/// The text a menu shows for a shortcut, such as "Ctrl+Shift+D" or "F5".
		/// </summary>
		internal static string MapShortcutText(System.Windows.Forms.Shortcut shortcut)
		{
			// Keys.KeyCode masks off the modifier bits. Digit keys print as the digit, so Ctrl1
			// gives "Ctrl+1" rather than "Ctrl+D1".
			Keys keys = (Keys)shortcut;
			string s = "";
			if((keys & Keys.Control) != 0) s += "Ctrl+";
			if((keys & Keys.Shift) != 0) s += "Shift+";
			if((keys & Keys.Alt) != 0) s += "Alt+";
			Keys key = keys & Keys.KeyCode;
			if(key >= Keys.D0 && key <= Keys.D9)
				return s + (char)('0' + (key - Keys.D0));
			return s + key.ToString();
		}

	}	
	/// <summary>
	/// Adds no members of its own and behaves exactly as MenuItemEx.
	/// </summary>
	internal class SysMenuItemEx:MenuItemEx
	{

		public SysMenuItemEx()
		{

		}
	}
	/// <summary>
	/// Adds no members of its own and behaves exactly as MenuItemEx.
	/// </summary>
	internal class ExpandMenuItemEx:MenuItemEx
	{
		public ExpandMenuItemEx()
		{
			
		}
		
	}
}
