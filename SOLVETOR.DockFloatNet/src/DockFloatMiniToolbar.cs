/*
 * Measures toolbar buttons and works out the sizes a bar can take when its buttons wrap into
 * lines. GetButtonsInfo must run first: it records each visible button's offset, width and style,
 * and it cuts the run into groups that end at a separator or placeholder. GetPossibleLayouts then
 * computes the group extents and calls GetPossibleLayout with ever narrower wrap widths, keeping
 * each size that fits in m_SizeList. GetResize and CompareLayout later pick a size from that list.
 * GetButtonsDim gives the one-line size of a docked bar.
 */
using System.Drawing;
using System.Windows.Forms;
using System.Resources;

namespace SOLVETOR.DockFloatNet
{
	/// <summary>
	/// There is class for calc dim.
	/// </summary>
	internal class GroupsInfo
	{
		#region Variable
		/// <summary>
		/// End of the group's last button that is neither a separator nor a placeholder; it equals
		/// iminposition when the group has no such button, and it is 0 for an empty group.
		/// </summary>
		public float imaxposition;
		public float iminposition;
		/// <summary>
		/// End of the group's last element, including a trailing separator or placeholder.
		/// </summary>
		public float irealmax;
		public CArrayPtr buttons=null;
		#endregion
		//
		#region Constructor and main method
		public GroupsInfo()
		{
			buttons = new CArrayPtr();
		}
		#endregion
	}

	/// <summary>
	/// Summary description for Layout.
	/// </summary>
	internal class Layout
	{
		#region Persistent variable
		/// <summary>
		/// Selects the unit conversion in ConvertToPixel; at 0, sizes are only rounded.
		/// </summary>
		protected int m_iScaleMode = 0;
		#endregion
		//
		#region Variable
		internal float m_fButtonHeight=0.0f;
		/// <summary>
		/// Each new size from GetPossibleLayouts goes in at index 0, so the size from the narrowest
		/// wrap width comes first and the single-line size comes last.
		/// </summary>
		protected CArrayPtr m_SizeList=null;
		internal CArrayPtr m_GroupsInfoList = null;
		/// <summary>
		/// Widest visible button other than a placeholder; separators do count.
		/// </summary>
		internal float m_fBiggestWidth = 0.0f;
		/// <summary>
		/// 1 for flat bars: GetPossibleLayout then counts a separator's width twice, instead of 1.4
		/// times, in the height of a wrapped bar.
		/// </summary>
		protected int m_iHaveStyle = 0;
		internal CArrayPtr m_ButtonsInfoList = new CArrayPtr();
		#endregion
		//
		#region Construction and main method
		public Layout()
		{
			m_GroupsInfoList = new CArrayPtr();
			m_SizeList = new CArrayPtr();
			m_iHaveStyle = 1;
		}
		/// <summary>
		/// Horizontal: scans from the single-line end toward narrower sizes and takes the first
		/// whose width is strictly below pMaxSize. Vertical: scans from index 0 and takes the first
		/// whose height is below pMaxSize. For example, widths 40, 80 and 160 with pMaxSize 100
		/// give 80; a width of exactly 100 would not qualify. An empty list leaves pSize unchanged.
		/// </summary>
		internal void GetResize(ref Size pSize, ref int pMaxSize, bool bHor)
		{
			int iCount = m_SizeList.GetCount();
			if( iCount <= 0 ) return;
			int iOld = iCount;
			LayoutSize pLayoutSize;
			iCount--;
			for( ; iCount >= 0; iCount--)
			{
				if(bHor)
					pLayoutSize = (LayoutSize)m_SizeList.m_ppPtr[iCount];
				else
					pLayoutSize = (LayoutSize)m_SizeList.m_ppPtr[iOld-1-iCount];
				if( bHor )
				{
					if( pMaxSize > pLayoutSize.Width )
					{
						pSize.Width = pLayoutSize.Width;
						pSize.Height = pLayoutSize.Height;
						break;
					}
					// No entry was narrow enough; this last pass reads index 0, so the narrowest
					// size is kept.
					if( iCount == 0 )
					{	// Set pos to largest width
						pSize.Width = pLayoutSize.Width;
						pSize.Height = pLayoutSize.Height;
					}
				}
				else
				{
					if( pMaxSize > pLayoutSize.Height )
					{
						pSize.Width = pLayoutSize.Width;
						pSize.Height = pLayoutSize.Height;
						break;
					}
					// No entry was short enough; this last pass reads the final entry, the
					// single-line size, which has the least height.
					if( iCount == 0 )
					{	// Set pos to largest width
						pSize.Width = pLayoutSize.Width;
						pSize.Height = pLayoutSize.Height;
					}
				}
			}
		}
		private void Reset()
		{
			// Empty 
			m_SizeList.Reset();
		}
		/// <summary>
		/// Recomputes each group's extents from its buttons' offsets, so it must run after
		/// GetButtonsInfo. For example, A(0,20) B(20,20) separator(40,6) gives iminposition 0,
		/// imaxposition 40 and irealmax 46.
		/// </summary>
		private void InitGroupDim()
		{
			// Init group
			CArrayPtr pButtons=null;
			GroupsInfo pGroupsInfo;
			int iLen = m_GroupsInfoList.GetCount();
			int i;
			ButtonsInfo pButtonsInfo;
			int j=0;
			for( i=0; i<iLen; i++)
			{
				pGroupsInfo = (GroupsInfo)m_GroupsInfoList.m_ppPtr[i];
				pButtons = ((GroupsInfo)m_GroupsInfoList.m_ppPtr[i]).buttons;
				j = pButtons.GetCount();
				pGroupsInfo.imaxposition = 0.0f;
				pGroupsInfo.iminposition = 0.0f;
				if(j>0)
				{
					pGroupsInfo.iminposition = ((ButtonsInfo)pButtons.m_ppPtr[0]).iposition;
					pGroupsInfo.irealmax = ((ButtonsInfo)pButtons.m_ppPtr[j-1]).iposition 
						+ ((ButtonsInfo)pButtons.m_ppPtr[j-1]).fwidth;
					pGroupsInfo.imaxposition = pGroupsInfo.iminposition;
				}
				// Walks back past trailing separators and placeholders to find where the last real
				// button ends.
				for( j = j-1; j >= 0; j-- )
				{
					pButtonsInfo = (ButtonsInfo)pButtons.m_ppPtr[j];
					if( pButtonsInfo.istyle != ToolBarButtonStyle.Separator 
						&& pButtonsInfo.istyle != (ToolBarButtonStyle)ButtonsInfo.PLACEHOLDER )
					{
						pGroupsInfo.imaxposition = pButtonsInfo.iposition + pButtonsInfo.fwidth;
						break;
					}
				}	 
			}
		}
		internal void GetButtonsInfo(ToolBar.ToolBarButtonCollection Buttons)
		{
			GetButtonsInfo(Buttons, true);
		}
		/// <summary>
		/// bCollection picks the input form: either a ToolBar collection measured by
		/// ToolBarEx.GetPlaceWidth, or a ToolBarButtonEx array measured by m_rc that keeps m_Menu
		/// as the object.
		/// </summary>
		internal void GetButtonsInfo(object buts, bool bCollection)
		{
			ToolBar.ToolBarButtonCollection Buttons=null;
			ToolBarButton[] pButtons=null;

			int i;
			int iCount;	// buttons count
			if(bCollection)
			{
				Buttons = (ToolBar.ToolBarButtonCollection)buts;
				iCount = Buttons.Count;
			}
			else
			{
				pButtons = (ToolBarButton[])buts;
				iCount = pButtons.Length;
			}

			// Empty list firstly
			m_ButtonsInfoList.Reset();
			m_fBiggestWidth = 0.0f;

			ToolBarButton pButton;
			ButtonsInfo pButtonsInfo;
			float fTotalPosition = 0.0f;
			Rectangle rc;
			// Hidden buttons take no space, because offsets are a running sum of visible widths
			// only; A 20, a hidden button, then B 20 gives offsets 0 and 20.
			for( i=0; i<iCount; i++)
			{
				// Assume button style all same
				if(bCollection)
					pButton = Buttons[i];
				else
					pButton = pButtons[i];
				if(pButton.Visible)
				{
					pButtonsInfo = new ButtonsInfo();
					if(bCollection)
					{
						pButtonsInfo.fwidth = ToolBarEx.GetPlaceWidth(pButton);
						pButtonsInfo.m_Object = pButton;
					}
					else
					{
						rc = ((ToolBarButtonEx)pButton).m_rc;
						pButtonsInfo.fwidth = rc.Width;
						pButtonsInfo.m_Object = ((ToolBarButtonEx)pButton).m_Menu;
					}
					pButtonsInfo.iposition = fTotalPosition;
					fTotalPosition += pButtonsInfo.fwidth;
					pButtonsInfo.istyle = pButton.Style;
					if( (int)pButtonsInfo.istyle!=ButtonsInfo.PLACEHOLDER
						&& m_fBiggestWidth < pButtonsInfo.fwidth )
						m_fBiggestWidth = pButtonsInfo.fwidth;
					m_ButtonsInfoList.AddTail(pButtonsInfo);
				}
			}
			
			m_GroupsInfoList.Reset();
			iCount = m_ButtonsInfoList.GetCount();
			GroupsInfo pGroupsInfo = new GroupsInfo();
			// Each group ends with, and includes, a separator or placeholder; A, B, separator, C
			// yields [A, B, separator] and [C].
			for(i=0; i<iCount; )
			{		
				// Init iGroupInfo items
				pButtonsInfo = (ButtonsInfo)m_ButtonsInfoList.m_ppPtr[i];
				pGroupsInfo.buttons.AddTail(pButtonsInfo);
				if( pButtonsInfo.istyle == ToolBarButtonStyle.Separator
					|| (int)pButtonsInfo.istyle == ButtonsInfo.PLACEHOLDER)
				{
					i++;
					m_GroupsInfoList.AddTail(pGroupsInfo);
					pGroupsInfo = new GroupsInfo();
				}
				else
				{
					i++;
					continue;
				}
			}
			// The run after the last separator has no terminator, so it is added here; nothing is
			// added when the list ends with one.
			if( pGroupsInfo.buttons.GetCount() != 0 )
				m_GroupsInfoList.AddTail(pGroupsInfo);
		}
		/// <summary>
		/// Rebuilds m_SizeList, starting with the single-line size. It then adds one size for each
		/// wrap width that GetPossibleLayout accepts; each new wrap width is the span the previous
		/// call returned. Non-flat bars get one extra pixel of height on every size. With no
		/// groups, the list keeps its old entries.
		/// </summary>
		public void GetPossibleLayouts(bool bFlat)
		{
			if( bFlat )
				m_iHaveStyle = 1;
			else
				m_iHaveStyle = 0;
			InitGroupDim();
			// Get max dimension
			int iCount = m_GroupsInfoList.GetCount();
			if( iCount <= 0 ) return;
			iCount--;
			GroupsInfo pGroupsInfo;
			bool bFind = false;
			float fSepWidth = 0.0f;

			float fSepFlagWidth = 0.0f;
			int j;
			// Scans groups from the end. fSepFlagWidth takes the end of the last non-separator
			// element, where a placeholder counts; fSepWidth takes the start plus one of the last
			// real button, which is the first wrap width tried. In the A, B, separator, C example
			// these are 66 and 47.
			for( ; iCount >= 0; iCount--)
			{
				bFind=false;
				pGroupsInfo = (GroupsInfo)m_GroupsInfoList.m_ppPtr[iCount];
				int iGICount = pGroupsInfo.buttons.GetCount();
				if( iGICount > 0 )
				{
					for( j=iGICount-1; j >= 0; j--)
					{	// Start j =iGICount-1
						if( fSepFlagWidth == 0.0f
							&& ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[j]).istyle
							!= ToolBarButtonStyle.Separator )
						{	// This element's width
							fSepFlagWidth = ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[j]).iposition
								+ ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[j]).fwidth;
						}
						if( ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[j]).istyle
							!= ToolBarButtonStyle.Separator
							&& (int)((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[j]).istyle
							!= ButtonsInfo.PLACEHOLDER )
						{
							bFind = true;
							fSepWidth = ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[j]).iposition + 1.0f;
							break;
						}
					}
				}
				if( bFind ) break;
			}
			iCount = m_SizeList.GetCount();
			m_SizeList.Reset();
			LayoutSize pSize = new LayoutSize();
			pSize.Width = (int)fSepFlagWidth;
			pSize.Height = (int)m_fButtonHeight;
			if( !bFlat )
				pSize.Height++;
			m_SizeList.AddAt(pSize, 0);
			// Get more layouts
			float j1;
			float fRealX,fRealY, fAllocX, fAllocY;
			j1=fRealX=fRealY=fAllocX=fAllocY=0.0f;
			float fPos = GetPossibleLayout(fSepWidth, ref fRealX, ref fRealY, ref fAllocX, ref fAllocY);
			// A size is kept only when the widest line fits the wrap width and the stacked height
			// fits fAllocY, which is the row allowance times the button height.
			if( fRealX <= fAllocX && fRealY <= fAllocY )
			{
				pSize = new LayoutSize();
				pSize.Width = (int)fRealX;
				pSize.Height = (int)fRealY;
				if( !bFlat )
					pSize.Height++;
				m_SizeList.AddAt(pSize, 0);
			}
			// The loop stops once the returned span no longer shrinks. In the A, B, separator, C
			// example, the wrap widths go 47, 39, 19, and the loop ends when 19 comes back.
			while(fPos < fSepWidth)
			{
				fSepWidth = fPos;
				fPos = GetPossibleLayout(fSepWidth, ref fRealX, ref fRealY, ref fAllocX, ref fAllocY);
				if( fRealX <= fAllocX && fRealY <= fAllocY )
				{
					pSize = new LayoutSize();
					pSize.Width = (int)fRealX;
					pSize.Height = (int)fRealY;
					if( !bFlat )
						pSize.Height++;
					m_SizeList.AddAt(pSize, 0);
				}
			}
			return;
		}

		internal void CompareLayout(ref Size pComSize)
		{
			int iCount = m_SizeList.GetCount();
			LayoutSize pLayoutSize = new LayoutSize();
			int i;
			for( i=0; i<iCount; i++)
			{	// If pComSize < pLayoutSize then return pSize
				pLayoutSize = (LayoutSize)m_SizeList.m_ppPtr[i];
				if(pComSize.Width <= pLayoutSize.Width)
				{
					pComSize.Width = pLayoutSize.Width;
					pComSize.Height = pLayoutSize.Height;
					return;
				}
				if( i == iCount-1)
				{
					pComSize.Width = pLayoutSize.Width;
					pComSize.Height = pLayoutSize.Height;
				}
			}
		}

		/// <summary>
		/// Lays the groups out in lines no wider than iPos and returns fDim, the widest line's span
		/// less one. On return, fRealX holds the widest line, fRealY the stacked height, fAllocX
		/// the value iPos and fAllocY the row allowance times m_fButtonHeight. For example, A 20, B
		/// 20, separator 6, C 20 with iPos 47 puts A and B on one line and C on the next, giving
		/// fRealX 40 and a return value of 39.
		/// </summary>
		private float GetPossibleLayout(float iPos,
			ref float fRealX, ref float fRealY,
			ref float fAllocX, ref float fAllocY)
		{
			float fDim=0.0f;
			fRealX = 0.0f;
			fAllocX = 0.0f;
			fAllocY = 0.0f;
			int iCount = m_GroupsInfoList.GetCount();
			GroupsInfo pGroupsInfo=null;
			// Starts true, so the first group is tried as a continuation of an empty line at
			// fPosition 0.
			bool bNotFirstGroup = true;
			float fPosition=0.0f, fGroupWidth, fTemp;
			int j=0;
			float fTemp1=0.0f;
			float fSaveRealX=0.0f;
			int iFlag = 0;
			float fWidth;
			for(int i=0; i<iCount; i++)
			{
				pGroupsInfo = (GroupsInfo)m_GroupsInfoList.m_ppPtr[i];
				fGroupWidth = pGroupsInfo.imaxposition - pGroupsInfo.iminposition;
				// A group led by a separator or placeholder while a line is open only advances
				// fPosition by its full extent; a leading placeholder can also widen that line.
				if( bNotFirstGroup && 
					((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[0]).istyle == ToolBarButtonStyle.Separator
					|| (bNotFirstGroup 
					&& (int)((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[0]).istyle == ButtonsInfo.PLACEHOLDER) )
				{
					if((int)((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[0]).istyle == ButtonsInfo.PLACEHOLDER)
					{
						fWidth = fPosition + pGroupsInfo.irealmax 
							- pGroupsInfo.iminposition;
						if(fWidth > fRealX)
						{
							fSaveRealX = fRealX;
							fRealX = fWidth;
							iFlag = i;
						}
					}
					fPosition += pGroupsInfo.irealmax - pGroupsInfo.iminposition;
					continue;
				}
				// The whole group fits after what is already on the line, so the line widens and
				// stays open; a trailing separator's width is left out of fRealX. In the example,
				// group A, B, separator at fPosition 0 needs 40, which is less than 47.
				if( bNotFirstGroup && 
					(fPosition + fGroupWidth < iPos))
				{
					fWidth = fPosition + pGroupsInfo.imaxposition 
						- pGroupsInfo.iminposition - 1.0f;
					if( fWidth > fDim )
						fDim = fWidth;

					// Assume only one placesholder for the last element
					fWidth = fPosition + pGroupsInfo.irealmax 
						- pGroupsInfo.iminposition;
					if( ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[pGroupsInfo.buttons.GetCount()-1]).istyle
						== ToolBarButtonStyle.Separator )
					{
						fWidth -= ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[pGroupsInfo.buttons.GetCount()-1]).fwidth;
					}
					if(fWidth > fRealX)
					{
						fSaveRealX = fRealX;
						fRealX = fWidth;
						iFlag = i;
					}
					fPosition += pGroupsInfo.irealmax - pGroupsInfo.iminposition;
					continue;
				}
				// Otherwise the group opens a new line.
				fPosition = 0.0f;
				bNotFirstGroup = false;
				int iButtons = pGroupsInfo.buttons.GetCount();
				// Each break between groups adds 2 to the row allowance. It also adds to the
				// height the previous group's last element width times 1.4 (2.0 for flat bars),
				// plus one button height; a 6-pixel separator on a flat bar adds 12 plus the
				// height.
				if(i>0)
				{
					fAllocX += 2;
					GroupsInfo pTemp = (GroupsInfo)m_GroupsInfoList.m_ppPtr[i-1];
					float fCoff=1.4f;
					if( m_iHaveStyle == 1)
						fCoff = 2.0f;
					fAllocY += ((ButtonsInfo)pTemp.buttons.m_ppPtr[pTemp.buttons.GetCount()-1]).fwidth * fCoff
						+ m_fButtonHeight;
				}
				// If the previous group set the widest line and ended in a placeholder, the
				// placeholder's width is taken off that line. fRealX and fSaveRealX are then
				// re-ranked as the largest and second largest of the trimmed width, the
				// placeholder width and the saved width.
				if( iFlag == i-1)
				{
					GroupsInfo pTemp = (GroupsInfo)m_GroupsInfoList.m_ppPtr[i-1];
					if( (int)((ButtonsInfo)pTemp.buttons.m_ppPtr[pTemp.buttons.GetCount()-1]).istyle
						== ButtonsInfo.PLACEHOLDER)
					{
						fRealX -= ((ButtonsInfo)pTemp.buttons.m_ppPtr[pTemp.buttons.GetCount()-1]).fwidth;
						fWidth = ((ButtonsInfo)pTemp.buttons.m_ppPtr[pTemp.buttons.GetCount()-1]).fwidth;
						if( fRealX > fSaveRealX)
						{	// Sort saveReals and reals
							if( fWidth > fRealX)
							{
								fTemp1 = fRealX;
								fRealX = fWidth;
								fSaveRealX = fTemp1;
							}
							else if(fWidth > fSaveRealX)
							{
								fSaveRealX = fWidth;
							}
						}
						else if(fWidth > fSaveRealX)
						{
							fRealX = fWidth;
						}
						else
						{
							fTemp = fSaveRealX;
							if( fRealX > fWidth)
								fSaveRealX = fRealX;
							else
								fSaveRealX = fWidth;
							fRealX = fTemp;
						}				
					}
				}
				float iLastPos = pGroupsInfo.iminposition;
				// The group is wider than the wrap width, so it is split inside the group.
				if(iPos < fGroupWidth)
				{
					int iLast = 0;
					int iIndex;
					while(iPos < fGroupWidth)	// scout circle
					{
						iIndex = 0;
						int k;
						// Finds the first button from iLast whose end passes iLastPos plus iPos,
						// which is the button that breaks the line.
						for( k=iLast; k<iButtons; k++ )
						{
							if( ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[k]).iposition
								+ ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[k]).fwidth
								> iLastPos+iPos )
							{
								iIndex = k;
								break;
							}
						}
						// A split is final only at the group's last button, or just before a
						// separator or placeholder.
						bool bDoIt = false;
						if(iIndex == iButtons-1)
						{
							bDoIt = true;
						}
						if(iButtons > iIndex+1)
						{
							if( ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iIndex+1]).istyle
								== ToolBarButtonStyle.Separator
								|| (int)((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iIndex+1]).istyle
								== ButtonsInfo.PLACEHOLDER )
							{
								bDoIt =true;
							}
						}
						// If the overflowing button starts the line and the split is final, the
						// rest of the group is measured as one line and the loop ends. Otherwise
						// the break moves one button on, so each line holds at least one button.
						if( iIndex == iLast)
						{
							if( bDoIt )
							{
								// The whole group sits on one line, so the line stays open and
								// later groups may join it.
								if( iLast == 0) // First button
								{
									bNotFirstGroup = true;
									fPosition = ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iButtons-1]).iposition
										+ ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iButtons-1]).fwidth
										- ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iLast]).iposition;
								}
								if( ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iButtons-1]).istyle
									== ToolBarButtonStyle.Separator 
									|| (int)((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iButtons-1]).istyle
									== ButtonsInfo.PLACEHOLDER)
								{
									fTemp = 0.0f;
									if( iButtons > 1)
									{
										fTemp = ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iButtons-2]).iposition
											+ ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iButtons-2]).fwidth
											- ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iLast]).iposition
											- 1.0f;
									}
									else
									{
										fTemp = ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iButtons-1]).iposition
											+ ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iButtons-1]).fwidth
											- ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iLast]).iposition
											- 1.0f;
									}
									if( fTemp > fDim )
										fDim = fTemp;
								}
								else
								{
									fTemp = ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iButtons-1]).iposition
										+ ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iButtons-1]).fwidth
										- ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iLast]).iposition 
										- 1.0f;
									if( fTemp > fDim )
										fDim = fTemp;
								}
								fTemp = 0.0f;
								if( ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iButtons-1]).istyle
									== ToolBarButtonStyle.Separator && iButtons > 1)
								{
									fTemp = ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iButtons-2]).iposition
										+ ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iButtons-2]).fwidth
										- ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iLast]).iposition;
								}
								else
								{
									fTemp = ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iButtons-1]).iposition
										+ ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iButtons-1]).fwidth
										- ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iLast]).iposition;
								}
								if( fTemp > fRealX)
									fRealX = fTemp;
								break;
							}
							else
							{
								iIndex++;
							}
						}
				
						// Each wrap inside a group adds one button height and one unit of row
						// allowance; the line runs from iLast up to iIndex, not including it.
						fAllocY += m_fButtonHeight;
						fAllocX ++;
						fWidth = ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iIndex]).iposition
							- ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iLast]).iposition - 1.0f;
						if( fWidth > fDim )
							fDim = fWidth;
						fWidth = ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iIndex]).iposition
							- ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iLast]).iposition;
						if( fWidth > fRealX)
							fRealX = fWidth;
						fGroupWidth -= ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iIndex]).iposition
							- ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iLast]).iposition;
						iLast = iIndex;
						iLastPos = ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iLast]).iposition;
					}
					// Measures the tail left after the last wrap, counting the final button's
					// width unless it is a separator.
					fWidth = ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iButtons-1]).iposition
						- ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iLast]).iposition;
					if( ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iButtons-1]).istyle
						!= ToolBarButtonStyle.Separator )
					{
						fWidth += ((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[iButtons-1]).fwidth;
					}
					if( fWidth > fRealX)
						fRealX = fWidth;
				}
				else
				{
					// The group fits on a fresh line; bNotFirstGroup set to true and fPosition at
					// the group's extent let the next groups join this line.
					bNotFirstGroup = true;
					fPosition = pGroupsInfo.irealmax - pGroupsInfo.iminposition;
					fWidth = pGroupsInfo.imaxposition - pGroupsInfo.iminposition - 1.0f;
					if( fWidth > fDim )
						fDim = fWidth;
					if((int)((ButtonsInfo)pGroupsInfo.buttons.m_ppPtr[pGroupsInfo.buttons.GetCount()-1]).istyle
						== ButtonsInfo.PLACEHOLDER)
					{
						fWidth = pGroupsInfo.irealmax - pGroupsInfo.iminposition;
					}
					else
					{
						fWidth = pGroupsInfo.imaxposition - pGroupsInfo.iminposition;
					}
					if( fWidth > fRealX)
						fRealX= fWidth;
				}
			}
			// Adds the height of the last line whenever there is at least one group.
			if( fAllocY!=0 || (fAllocY==0 && iCount>0) )
			{
				fAllocY+=m_fButtonHeight;
			}
			if(fAllocX!=0)
				fAllocX++;
			// fRealY takes the accumulated height here, before fAllocY is reused for the row
			// allowance times the button height.
			fRealY = fAllocY;
			fAllocY = fAllocX*m_fButtonHeight;
			fAllocX = iPos;
			return fDim;
		}
		/// <summary>
		/// Mode 3 and any unlisted mode, 0 included, only round. Modes 1, 2, 4 and 5 scale by fixed
		/// factors, with mode 4 using a different factor for each axis. Modes 6 and 7 multiply by
		/// 100 and 1000. Rounding adds 0.4 and truncates, so 2.6 gives 3 and 2.59 gives 2.
		/// </summary>
		private void ConvertToPixel(float fOrignalx, float fOrignaly, ref Size pSize)
		{
			if( m_iScaleMode == 3 )
			{
				pSize.Width = (int)(fOrignalx + 0.4);
				pSize.Height = (int)(fOrignaly + 0.4);
				return;
			}
			if( m_iScaleMode == 1 )
			{
				fOrignalx = (float)(fOrignalx * 3333.33 * 1000.0 / 1889712.0);
				fOrignaly = (float)(fOrignaly * 3333.33 * 1000.0 / 1889712.0);
			}
			else if( m_iScaleMode == 2 )
			{
				fOrignalx = (float)(fOrignalx * 3333.33 * 1000.0 / 94485.59999999999);
				fOrignaly = (float)(fOrignaly * 3333.33 * 1000.0 / 94485.59999999999);
			}
			else if( m_iScaleMode == 4 )
			{
				fOrignalx = (float)(fOrignalx * 120.0f * 3333.33 * 1000.0 / 1889712.0);
				fOrignaly = (float)(fOrignaly * 240.0f * 3333.33 * 1000.0 / 1889712.0);
			}
			else if( m_iScaleMode == 5 )
			{
				fOrignalx = (float)(fOrignalx * 3333.33 * 1000.0 / 1312.3);
				fOrignaly = (float)(fOrignaly * 3333.33 * 1000.0 / 1312.3);
			}
			else if( m_iScaleMode == 6 )
			{
				fOrignalx *= 100;
				fOrignaly *= 100;
			}
			else if( m_iScaleMode == 7 )
			{
				fOrignalx *= 1000;
				fOrignaly *= 1000;
			}
			pSize.Width = (int)(fOrignalx + 0.4);
			pSize.Height = (int)(fOrignaly + 0.4);
		}
		
		/// <summary>
		/// Styles 1 and 3 give one row: the sum of widths by the button height. Any other style
		/// gives a vertical bar measured along its length: Width is the total length that
		/// GetPossibleLayout lays out and Height one button wide, as the callers read it.
		/// </summary>
		internal void GetButtonsDim(ref Size pSize, int iStyle)
		{
			float fRealx, fRealy;
			fRealx=fRealy=0.0f;
			int iCount = m_ButtonsInfoList.GetCount();
			int i;
			if( iStyle==DockFloatControl.IDW_DOCKBAR_TOP ||
				iStyle==DockFloatControl.IDW_DOCKBAR_BOTTOM )
			{
				for( i=0; i<iCount; i++)
				{
					fRealx += ((ButtonsInfo)m_ButtonsInfoList.m_ppPtr[i]).fwidth;
				}
				fRealy = m_fButtonHeight;
				ConvertToPixel(fRealx, fRealy, ref pSize);
				return;
			}
			// Get max
			InitGroupDim();
			float fDimx,fRealx1,fOldFwidth,fRealy1;
			fDimx=fRealx1=fOldFwidth=fRealy1=0.0f;
			// The wrap width is one less than the widest button. Of the call's outputs, only the
			// stacked height in fRealy is used, and it becomes the bar's length.
			float fPos = 3.0f;	// 3.0f is empty for a line
			if( m_fBiggestWidth > 1.0f )
				fPos = m_fBiggestWidth - 1.0f;
			
			GetPossibleLayout(fPos, ref fRealy1, ref fRealy, ref fOldFwidth, ref fRealx1);
			fRealx = fRealy;
			fRealy = m_fBiggestWidth;
			// The conversion runs with the button width as x and the length as y, and only then
			// are the two swapped; mode 4's x factor therefore applies to the button width.
			ConvertToPixel(fRealy, fRealx, ref pSize);
			int iTemp = pSize.Width;
			pSize.Width = pSize.Height;
			pSize.Height = iTemp;
			return;
		}
		#endregion
	}

	/// <summary>
	/// Summary description for LayoutSize.
	/// </summary>
	internal class LayoutSize
	{
		public int Width=0;
		public int Height=0;
		public LayoutSize()
		{
		}
	}

	/// <summary>
	/// Summary description for LocationInfo.
	/// </summary>
	internal class LocationInfo
	{
		public DockFloatControl pbar;
		public Size size;
		public int iadjust;
		public int isubindex;
		public LocationInfo()
		{
		}
	}
     
}
