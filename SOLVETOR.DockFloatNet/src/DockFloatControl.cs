using System;
using System.Drawing;
using System.Windows.Forms;

namespace SOLVETOR.DockFloatNet
{
	/// <summary>
	/// A panel that docks to an edge of its DockFrame, shares a place with others as a tab,
	/// floats in a frame of its own, hides behind a pin, or hands its content to an MDI child.
	/// A panel keeps its current place (m_pCurDockFrame, m_pCurBlock) and the place it left
	/// (m_pPreDockFrame, m_pPreBlock): the block it leaves stays in the layout, empty, so the
	/// panel can go back to it.
	/// </summary>
	public class DockFloatControl : UserControl
	{
		// Dock styles, in the order of CBaseFrame.szRegSections; they index m_ppDockStacks.
		internal const byte IDW_DOCKBAR_LEFT = 0;
		internal const byte IDW_DOCKBAR_TOP = 1;
		internal const byte IDW_DOCKBAR_RIGHT = 2;
		internal const byte IDW_DOCKBAR_BOTTOM = 3;
		internal const int ACTIVE = 1;
		internal const int PROPERTYPAGETAB = Window32AndCst.PROPERTYPAGETAB;
		// m_iDockMask bits: one per dock side, then floating.
		private const int FLOATMASK = 0x10;

		/// <summary>
		/// Every panel alive, in the order they were made.
		/// </summary>
		internal static CArrayPtr m_pArrayPtr = new CArrayPtr();
		internal static int m_iDragClickFlag = Window32AndCst.DRAGONBLOCK;
		/// <summary>
		/// The size the last dock test asked for; MoveSection falls back on it.
		/// </summary>
		internal static Size m_sizeTmp = new Size(0, 0);
		// The tracking rectangle drawn on the screen, to be erased by the next draw.
		private static Rectangle m_rcFocus = Rectangle.Empty;

		internal CDFInternal m_DFInternal;
		internal DragLabel m_DragLabel;
		internal CTmpDockContext m_pTmpContext = new CTmpDockContext();
		internal CBaseFrame m_pDockSite;
		internal CBaseFrame m_pCurDockFrame;
		internal CBaseFrame m_pPreDockFrame;
		internal CDockBlock m_pCurBlock;
		internal CDockBlock m_pPreBlock;
		internal byte m_btCurDockStyle = IDW_DOCKBAR_LEFT;
		internal int m_iCurSecIndex = -1;
		internal int m_iPreSecIndex = -1;

		internal bool m_bFloating;
		internal bool m_bRun;
		/// <summary>
		/// Whether the panel counts as shown; the control's own Visible also depends on its
		/// parents.
		/// </summary>
		internal bool m_bShow = true;
		internal bool m_bFireEvent = true;
		internal bool m_bCloseWithX;
		/// <summary>
		/// False for tool and menu bars, which dock in rows instead of blocks.
		/// </summary>
		internal bool m_bGeneric = true;
		internal bool m_bFormVisible;
		internal int m_iPinStyle = Window32AndCst.NOPIN;
		internal int m_iDockMask = 0x1F;
		internal int m_iDragStyle;
		internal int m_iBarType;
		internal int m_iCustomButtonHW;

		internal Point m_ptPreFloating;
		internal Size m_sizePreFloating = new Size(-1, -1);
		internal Size m_sizeNewDock = new Size(150, 150);
		internal Point m_ptLeftTopPos;
		internal Rectangle m_rcCurrentTrack;
		internal short[] m_shArInitialFloat = new short[] { 100, 100 };
		// Where the drag grabbed the panel, against its size.
		internal int m_iXRelative;
		internal int m_iYRelative;
		internal int m_iXWidth;
		internal int m_iYHeight;

		internal Icon m_Icon;
		internal string m_szCaption = "";
		internal string m_szFormName = "";
		internal Form m_Form;
		internal int m_iFormX;
		internal int m_iFormY;
		internal int m_iFormW;
		internal int m_iFormH;

		private Control m_Content;
		private DockFloat m_DockFloatStyle = DockFloat.DockToNone;
		private DockFloatControl m_pLayoutRef;
		private bool m_bHasCloseButton = true;

		public event EventHandler Hidden;
		public event EventHandler Shown;
		public event DockFloatStyleChangeEventHandler DockFloatStyleChanged;

		public DockFloatControl()
		{
			m_pArrayPtr.AddTail(this);
			m_DFInternal = new CDFInternal();
			m_DFInternal.m_DF = this;
			m_pDockSite = DockFrame.baseFrame;
			AddDragLabel();
			base.Visible = false;
		}

		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				for(int i = 0; i < m_pArrayPtr.GetCount(); i++)
				{
					if(m_pArrayPtr.m_ppPtr[i] == this)
					{
						m_pArrayPtr.RemoveAt(i);
						break;
					}
				}
				if(m_Form != null)
					m_Form.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// A panel not placed yet takes the size it is given as its docked width and height.
		/// </summary>
		protected override void OnSizeChanged(EventArgs e)
		{
			base.OnSizeChanged(e);
			if(m_pCurDockFrame == null && Width > 0 && Height > 0)
				m_sizeNewDock = Size;
		}

		internal virtual void AddDragLabel()
		{
			m_DragLabel = new DragLabel();
			m_DragLabel.SetFloatWindow(this);
			m_DragLabel.Dock = DockStyle.Top;
			m_DragLabel.Size = new Size(100, Window32AndCst.MINI_CAPTION_HW);
			m_DragLabel.Parent = this;
		}

		#region Public surface

		/// <summary>
		/// The control the panel hosts; it fills the panel under the caption.
		/// </summary>
		public Control DockFloatContent
		{
			get { return m_Content; }
			set
			{
				if(m_Content != null && m_Content.Parent == this)
					Controls.Remove(m_Content);
				m_Content = value;
				if(value != null)
				{
					value.Dock = DockStyle.Fill;
					value.Parent = m_Form != null ? (Control)m_Form : this;
					value.BringToFront();
				}
			}
		}

		public override string Text
		{
			get { return m_szCaption; }
			set
			{
				m_szCaption = value == null ? "" : value;
				base.Text = m_szCaption;
				if(m_DragLabel != null)
					m_DragLabel.Invalidate();
				if(m_pCurBlock != null && m_pCurBlock.pdragtab != null)
					m_pCurBlock.pdragtab.OnCaptionChanged(this, m_szCaption);
				if(m_iPinStyle == Window32AndCst.NOFIXEDPIN && m_pDockSite.m_ppPinSections[m_btCurDockStyle] != null)
					m_pDockSite.m_ppPinSections[m_btCurDockStyle].OnCaptionChanged(this, m_szCaption);
				if(m_bFloating && m_pCurDockFrame is CMiFrameWnd && m_pCurDockFrame.m_UserControl != null)
					((CMiFrameWnd)m_pCurDockFrame).SetCaption(this);
				if(m_Form != null)
					m_Form.Text = m_szCaption;
			}
		}

		public Icon Icon
		{
			get { return m_Icon; }
			set
			{
				m_Icon = value;
				if(m_pCurBlock != null && m_pCurBlock.pdragtab != null)
					m_pCurBlock.pdragtab.Relayout();
				if(m_iPinStyle == Window32AndCst.NOFIXEDPIN && m_pDockSite.m_ppPinSections[m_btCurDockStyle] != null)
					m_pDockSite.m_ppPinSections[m_btCurDockStyle].RelayoutPins();
			}
		}

		/// <summary>
		/// The name a saved layout knows the panel by.
		/// </summary>
		public string Token
		{
			get { return m_szFormName; }
			set { m_szFormName = value == null ? "" : value; }
		}

		/// <summary>
		/// Where SetInitialLayout puts the panel; once placed, where the panel is.
		/// </summary>
		public DockFloat DockFloatStyle
		{
			get { return m_DockFloatStyle; }
			set { m_DockFloatStyle = value; }
		}

		/// <summary>
		/// Width of a panel docked left or right, height of one docked top or bottom.
		/// </summary>
		public int InitDockHW
		{
			get { return m_sizeNewDock.Width; }
			set { m_sizeNewDock = new Size(value, value); }
		}

		public int InitFloatLeft
		{
			get { return m_shArInitialFloat[0]; }
			set { m_shArInitialFloat[0] = (short)value; }
		}

		public int InitFloatTop
		{
			get { return m_shArInitialFloat[1]; }
			set { m_shArInitialFloat[1] = (short)value; }
		}

		/// <summary>
		/// The panel SetInitialLayout places this one by: beside it on the DockFloatStyle side,
		/// or, for DOCK_TAB, in a tab with it.
		/// </summary>
		public void SetLayoutReference(DockFloatControl pRef)
		{
			m_pLayoutRef = pRef;
		}

		public new bool Visible
		{
			get { return m_Form != null ? m_bFormVisible : m_bShow; }
			set { MyShow(value); }
		}

		public virtual PinType PinStyle
		{
			get
			{
				if(m_iPinStyle == Window32AndCst.NOFIXEDPIN)
					return PinType.PINDOWN;
				return (PinType)m_iPinStyle;
			}
			set
			{
				if(m_iPinStyle == Window32AndCst.NOFIXEDPIN)
				{
					if(value == PinType.PINDOWN)
						return;
					ClickPinArea();
				}
				m_iPinStyle = (int)value;
				if(m_DragLabel != null)
					m_DragLabel.OnPinStyleChanged();
			}
		}

		public bool HasCloseButton
		{
			get { return m_bHasCloseButton; }
			set
			{
				m_bHasCloseButton = value;
				if(m_DragLabel != null)
					m_DragLabel.OnCloseAreaChanged();
				if(m_bFloating && m_pCurDockFrame is CMiFrameWnd && ((CMiFrameWnd)m_pCurDockFrame).m_pMiniDragLabel != null)
					((CMiFrameWnd)m_pCurDockFrame).m_pMiniDragLabel.Invalidate();
			}
		}

		public bool CanFloat
		{
			get { return (m_iDockMask & FLOATMASK) != 0; }
			set { SetDockMask(FLOATMASK, value); }
		}

		public bool CanDockLeft
		{
			get { return DockableSide(IDW_DOCKBAR_LEFT); }
			set { SetDockMask(1 << IDW_DOCKBAR_LEFT, value); }
		}

		public bool CanDockTop
		{
			get { return DockableSide(IDW_DOCKBAR_TOP); }
			set { SetDockMask(1 << IDW_DOCKBAR_TOP, value); }
		}

		public bool CanDockRight
		{
			get { return DockableSide(IDW_DOCKBAR_RIGHT); }
			set { SetDockMask(1 << IDW_DOCKBAR_RIGHT, value); }
		}

		public bool CanDockBottom
		{
			get { return DockableSide(IDW_DOCKBAR_BOTTOM); }
			set { SetDockMask(1 << IDW_DOCKBAR_BOTTOM, value); }
		}

		private void SetDockMask(int iBit, bool bSet)
		{
			if(bSet)
				m_iDockMask |= iBit;
			else
				m_iDockMask &= ~iBit;
		}

		/// <summary>
		/// MdiThis moves the content into an MDI child form of the frame and hides the panel;
		/// InDockFloat brings the content back and shows the panel where it was.
		/// </summary>
		public ControlType CurrentType
		{
			get { return m_Form != null ? ControlType.MdiThis : ControlType.InDockFloat; }
			set
			{
				if(value == CurrentType)
					return;
				if(value == ControlType.MdiThis)
				{
					Form parent = m_pDockSite.m_UserControl as Form;
					if(parent == null || !parent.IsMdiContainer)
						return;
					MyShow(false);
					m_Form = new Form();
					m_Form.Text = m_szCaption;
					// The child lives as long as the panel wants it: it has no system buttons.
					m_Form.ControlBox = false;
					m_Form.MdiParent = parent;
					if(m_iFormW > 0 && m_iFormH > 0)
					{
						m_Form.StartPosition = FormStartPosition.Manual;
						m_Form.Bounds = new Rectangle(m_iFormX, m_iFormY, m_iFormW, m_iFormH);
					}
					if(m_Content != null)
						m_Content.Parent = m_Form;
					m_Form.Show();
					m_bFormVisible = true;
					FireHideOrShow(true);
				}
				else
				{
					m_iFormX = m_Form.Left;
					m_iFormY = m_Form.Top;
					m_iFormW = m_Form.Width;
					m_iFormH = m_Form.Height;
					CloseForm();
					MyShow(true);
				}
			}
		}

		/// <summary>
		/// Brings the content back from the MDI form into the panel and closes the form.
		/// </summary>
		private void CloseForm()
		{
			if(m_Content != null)
			{
				m_Content.Parent = this;
				m_Content.BringToFront();
			}
			m_Form.Dispose();
			m_Form = null;
			m_bFormVisible = false;
		}

		public void ReFloat()
		{
			if(!m_bFloating && m_pCurDockFrame != null && m_bShow && CanFloat)
				OnDblClick();
		}

		public void ReDock()
		{
			if(m_bFloating && m_bShow)
				OnDblClick();
		}

		/// <summary>
		/// Takes the panel out of every frame, so that SetInitialLayout places it afresh.
		/// </summary>
		public void ClearLayout()
		{
			if(m_Form != null)
				CloseForm();
			Leave(null);
			if(m_pPreDockFrame != null && m_pPreBlock != null && m_pPreDockFrame.m_bDockMany)
				DropPreBlock();
			HideOrShow(false);
			m_bShow = true;
			SetParent(m_pDockSite.m_UserControl);
			m_pPreDockFrame = null;
			m_pPreBlock = null;
			m_iPreSecIndex = -1;
			m_bFloating = false;
			m_pLayoutRef = null;
		}

		protected virtual void OnDockFloatStyleChanged(DockFloatStyleChangeEventArgs e)
		{
			if(DockFloatStyleChanged != null)
				DockFloatStyleChanged(this, e);
		}

		/// <summary>
		/// Places the panel: where a loaded layout has it by its Token, otherwise as
		/// DockFloatStyle and the layout reference say.
		/// </summary>
		public void SetInitialLayout()
		{
			if(m_pDockSite == null || m_pDockSite.m_UserControl == null || m_pCurDockFrame != null)
				return;
			bool bShow = m_bShow;
			bool bRestored = RestoreLayout();
			if(!bRestored)
			{
				DockFloatControl pRef = m_pLayoutRef;
				bool bRefPlaced = pRef != null && pRef.m_pCurDockFrame != null && pRef.m_pCurBlock != null && pRef.m_bShow;
				byte btStyle = (byte)m_DockFloatStyle;
				if(btStyle <= IDW_DOCKBAR_BOTTOM)
				{
					m_pTmpContext.m_btDockStyle = btStyle;
					if(bRefPlaced && !pRef.m_bFloating && pRef.m_bGeneric == m_bGeneric)
						DockBeside(pRef, btStyle);
					else
					{
						m_pCurDockFrame = m_pDockSite;
						m_pCurBlock = null;
						m_iCurSecIndex = -1;
						m_btCurDockStyle = btStyle;
						m_ptLeftTopPos = new Point(0, 0);
						m_DFInternal.InitDockSize();
						DockControlBar();
					}
				}
				else if(m_DockFloatStyle == DockFloat.DOCK_TAB && bRefPlaced && m_bGeneric)
					DockToTab(pRef);
				else
				{
					m_DFInternal.InitDockSize();
					FloatAt(new Rectangle(m_ptPreFloating, m_sizePreFloating));
				}
			}
			FireStyleChange();
			// A panel hidden before it was placed stays hidden, in its place.
			if(!bRestored && !bShow)
				MyShow(false);
			else if(m_bShow)
				FireHideOrShow(true);
		}

		#endregion

		#region Layout helpers

		/// <summary>
		/// Looks the Token up in the loaded layout and puts the panel back there.
		/// </summary>
		private bool RestoreLayout()
		{
			if(m_szFormName.Length == 0)
				return false;
			CBaseFrame[] ppFrame = new CBaseFrame[2];
			CDockBlock[] ppBlock = new CDockBlock[2];
			int[] piStyle = new int[2];
			int[] piSecIndex = new int[2];
			CPersistInfo[] ppInfo = new CPersistInfo[1];
			bool bVisible = m_pDockSite.FindWindowPosition(this, m_bGeneric ? 0 : 1, m_szFormName,
				ppFrame, piStyle, piSecIndex, ppBlock, ppInfo);
			if(ppBlock[0] == null && ppBlock[1] == null)
				return false;
			if(ppBlock[0] == null)
			{
				ppBlock[0] = ppBlock[1];
				ppFrame[0] = ppFrame[1];
				piStyle[0] = piStyle[1];
				piSecIndex[0] = piSecIndex[1];
				ppBlock[1] = null;
			}
			Point pt = m_ptPreFloating;
			Size sz = m_sizePreFloating;
			int iMisc = Window32AndCst.DOCKFLOATFORMMASK | Window32AndCst.HASDRAGAREAMASK | (m_iDockMask << 12);
			if(m_iPinStyle != Window32AndCst.NOPIN)
				iMisc |= Window32AndCst.HAVEPINMASK;
			if(ppInfo[0] != null)
			{
				pt = ppInfo[0].m_ptFloating;
				sz = ppInfo[0].m_sizeFloating;
				iMisc = ppInfo[0].m_dwMisc;
				// Place and size of the MDI form, each pair packed low and high 16 bits.
				m_iFormX = (short)(ppInfo[0].m_iFormLeftTop & 0xFFFF);
				m_iFormY = ppInfo[0].m_iFormLeftTop >> 16;
				m_iFormW = (short)(ppInfo[0].m_iFormWH & 0xFFFF);
				m_iFormH = ppInfo[0].m_iFormWH >> 16;
			}
			m_DFInternal.RestorePreState(iMisc, ppFrame, ppBlock, piStyle, piSecIndex, ref pt, ref sz, bVisible);
			return true;
		}

		/// <summary>
		/// Puts a generic panel back in its saved blocks: index 0 is where it is, index 1 where it
		/// was. iDockStyle holds the saved entry's flags.
		/// </summary>
		internal void WindowRestorePreState(int iDockStyle, CBaseFrame[] ppFrame,
			CDockBlock[] ppBlock, int[] pPreStyle, int[] pSecIndex,
			ref Point pLeftTop, ref Size pSize, bool bVisible)
		{
			m_ptPreFloating = pLeftTop;
			m_sizePreFloating = pSize;
			m_iDockMask = (iDockStyle >> 12) & 0x1F;
			if((iDockStyle & Window32AndCst.HAVEPINMASK) != 0)
				m_iPinStyle = Window32AndCst.FIXEDPIN;
			if(ppBlock[1] != null)
			{
				m_pPreDockFrame = ppFrame[1];
				m_pPreBlock = ppBlock[1];
				m_iPreSecIndex = pSecIndex[1];
			}
			m_pCurDockFrame = ppFrame[0];
			m_pCurBlock = ppBlock[0];
			m_iCurSecIndex = pSecIndex[0];
			m_btCurDockStyle = (byte)pPreStyle[0];
			m_bFloating = !m_pCurDockFrame.m_bDockMany;
			m_DragLabel.OnPinStyleChanged();
			m_bShow = false;
			if((iDockStyle & Window32AndCst.FDNOFIXEDPINMASK) != 0 && !m_bFloating)
			{
				m_iPinStyle = Window32AndCst.NOFIXEDPIN;
				m_pDockSite.AddPin(m_btCurDockStyle, this, false);
			}
			else if(bVisible)
				MyShow(true);
			else if((iDockStyle & Window32AndCst.FDINTABMASK) != 0)
			{
				// A tab behind the one shown goes back into the strip, and the one shown stays in
				// front.
				DockFloatControl pFront = m_pCurBlock.bempty ? null : m_pCurBlock.pfloatdockbar;
				MyShow(true);
				if(pFront != null && pFront != this && m_pCurBlock.pdragtab != null)
					m_pCurBlock.pdragtab.SelectBarActivate(pFront);
			}
			if((iDockStyle & Window32AndCst.DOCKFLOATFORMMASK) == 0)
			{
				CurrentType = ControlType.MdiThis;
				if(m_Form != null && (iDockStyle & Window32AndCst.FORMVISIBLE) == 0)
					MyShow(false);
			}
		}

		/// <summary>
		/// Docks beside pRef: a generic panel splits pRef's block on the btSide side, a bar joins
		/// pRef's row before or after it.
		/// </summary>
		private void DockBeside(DockFloatControl pRef, byte btSide)
		{
			m_pCurDockFrame = pRef.m_pCurDockFrame;
			m_btCurDockStyle = pRef.m_btCurDockStyle;
			m_iCurSecIndex = pRef.m_iCurSecIndex;
			m_bFloating = false;
			m_pTmpContext.m_btDockStyle = m_btCurDockStyle;
			m_DFInternal.InitDockSize();
			if(m_bGeneric)
			{
				CDockBlock pBlock = new CDockBlock();
				pBlock.pfloatdockbar = this;
				pRef.m_pCurBlock.InsertBlock(pBlock, btSide,
					btSide == IDW_DOCKBAR_LEFT || btSide == IDW_DOCKBAR_TOP, m_sizeNewDock);
				m_pCurBlock = pBlock;
			}
			else
			{
				ToolBarDOCKSECTION pSec = (ToolBarDOCKSECTION)m_pCurDockFrame.m_ppDockStacks[m_btCurDockStyle].m_DockSection.m_ppPtr[m_iCurSecIndex];
				pSec.CreateNewLink(this, pRef.m_pCurBlock, btSide);
				// In the row, just after the reference, or where it starts.
				m_ptLeftTopPos = pRef.Location;
				if(btSide == IDW_DOCKBAR_RIGHT)
					m_ptLeftTopPos.X = pRef.Right;
				else if(btSide == IDW_DOCKBAR_BOTTOM)
					m_ptLeftTopPos.Y = pRef.Bottom;
			}
			DockControlBar();
		}

		/// <summary>
		/// Joins pRef's place as a tab and becomes the tab shown.
		/// </summary>
		private void DockToTab(DockFloatControl pRef)
		{
			m_pCurDockFrame = pRef.m_pCurDockFrame;
			m_pCurBlock = pRef.m_pCurBlock;
			m_iCurSecIndex = pRef.m_iCurSecIndex;
			m_btCurDockStyle = pRef.m_btCurDockStyle;
			m_bFloating = pRef.m_bFloating;
			m_pCurBlock.ActivateTab(this);
			if(m_pCurBlock.pdragtab != null)
				m_pCurBlock.pdragtab.Relayout();
		}

		/// <summary>
		/// Docks the panel in m_pCurDockFrame (the dock site if none) as m_btCurDockStyle,
		/// m_iCurSecIndex and m_pCurBlock say.
		/// </summary>
		internal void DockControlBar()
		{
			if(m_pCurDockFrame == null)
				m_pCurDockFrame = m_pDockSite;
			m_bFloating = false;
			m_DFInternal.AddToParent(m_pCurDockFrame);
			DOCKSECTION pSection;
			m_pCurDockFrame.DockControlBar(this, out pSection);
			HideOrShow(true);
			m_DFInternal.RelayoutDragLabel(m_btCurDockStyle);
			OnSize();
		}

		/// <summary>
		/// Floats the panel at rc in a frame of its own.
		/// </summary>
		internal void FloatAt(Rectangle rc)
		{
			if(rc.Width <= 0 || rc.Height <= 0)
				rc.Size = new Size(200, 200);
			Leave(null);
			m_ptPreFloating = rc.Location;
			m_sizePreFloating = rc.Size;
			m_pCurBlock = null;
			m_iCurSecIndex = -1;
			m_bFloating = true;
			if(m_bGeneric)
			{
				m_btCurDockStyle = IDW_DOCKBAR_LEFT;
				CMiFrameWnd.CreateMiniObject(ref rc).AttachWindow(this);
			}
			else
			{
				CMiFrameWnd pFrame = new CMiFrameWnd(false);
				pFrame.m_pFloatDockBar = this;
				pFrame.m_pMainDockSite = m_pDockSite;
				pFrame.CreateEx(m_pDockSite.m_UserControl as Form);
				m_pCurDockFrame = pFrame;
				SetParent(pFrame.m_UserControl);
				HideOrShow(true);
				m_DFInternal.RelayoutDragLabel(m_btCurDockStyle);
				m_DFInternal.RefreshLayouts();
				m_DFInternal.RefreshFloatingSize();
				pFrame.m_UserControl.Bounds = new Rectangle(rc.Location, m_sizePreFloating);
				pFrame.m_UserControl.Visible = true;
				// A drag goes on from the frame as laid out.
				m_rcCurrentTrack = pFrame.m_UserControl.Bounds;
			}
		}

		/// <summary>
		/// Takes the panel out of its current frame. Its block stays there, empty, as the place it
		/// left, unless pNewFrame is that same frame.
		/// </summary>
		private void Leave(CBaseFrame pNewFrame)
		{
			// Docking elsewhere in the frame it left before, the panel gives that place up.
			if(pNewFrame != null && pNewFrame == m_pPreDockFrame && m_pPreBlock != null)
				DropPreBlock();
			if(m_iPinStyle == Window32AndCst.NOFIXEDPIN)
			{
				if(m_pDockSite.m_pPinPopupFrame != null && m_pDockSite.m_pPinPopupFrame.m_pBar == this)
					m_pDockSite.RemovePinPopup();
				m_pDockSite.RemovePin(m_btCurDockStyle, this);
				m_iPinStyle = Window32AndCst.FIXEDPIN;
				m_DragLabel.OnPinStyleChanged();
			}
			CBaseFrame pOld = m_pCurDockFrame;
			if(pOld == null)
				return;
			KeepFloatingPlace();
			if(m_pCurBlock != null && m_iCurSecIndex >= 0)
			{
				if(!m_pCurBlock.bempty && m_bShow && m_pCurBlock.pfloatdockbar == this)
					pOld.RemoveDockBar(this, pNewFrame);
				else
				{
					// A tab not shown leaves the tab strip; the tab shown stays.
					if(m_pCurBlock.pdragtab != null && m_pCurBlock.pdragtab.InTabs(this))
						m_pCurBlock.RemoveFromTab(this);
					if(pNewFrame == pOld)
						pOld.PermRemove(this);
				}
			}
			else if(!pOld.m_bDockMany && !m_bGeneric)
				pOld.RemoveDockBar(this, pNewFrame);
			if(m_pCurBlock != null)
			{
				if(m_pPreDockFrame != null && m_pPreBlock != null && m_pPreBlock != m_pCurBlock)
					DropPreBlock();
				m_pPreDockFrame = pOld;
				m_pPreBlock = m_pCurBlock;
				m_iPreSecIndex = m_iCurSecIndex;
			}
			m_pCurDockFrame = null;
			m_pCurBlock = null;
			m_iCurSecIndex = -1;
			m_bFloating = false;
		}

		/// <summary>
		/// A floating panel keeps its frame's place, to float there again.
		/// </summary>
		private void KeepFloatingPlace()
		{
			if(m_bFloating && m_pCurDockFrame != null && m_pCurDockFrame.m_UserControl != null)
			{
				Rectangle rc = new Rectangle();
				CBaseFrame.GetWindowRect(m_pCurDockFrame.m_UserControl, ref rc);
				m_ptPreFloating = rc.Location;
				m_sizePreFloating = rc.Size;
			}
		}

		/// <summary>
		/// Removes for good the place the panel left before.
		/// </summary>
		private void DropPreBlock()
		{
			CDockBlock pCur = m_pCurBlock;
			int iCur = m_iCurSecIndex;
			byte btCur = m_btCurDockStyle;
			int iStyle = GetPreDockStyle();
			if(iStyle >= 0)
			{
				m_pCurBlock = m_pPreBlock;
				m_iCurSecIndex = m_iPreSecIndex;
				m_btCurDockStyle = (byte)iStyle;
				m_pPreDockFrame.PermRemove(m_pPreBlock, this, null, (byte)iStyle, m_iPreSecIndex);
			}
			m_pCurBlock = pCur;
			m_iCurSecIndex = iCur;
			m_btCurDockStyle = btCur;
			m_pPreDockFrame = null;
			m_pPreBlock = null;
			m_iPreSecIndex = -1;
		}

		/// <summary>
		/// The dock side of the place the panel left, found from the section its block is in; -1
		/// when that block is no longer in a section.
		/// </summary>
		private int GetPreDockStyle()
		{
			if(m_pPreDockFrame == null || m_pPreBlock == null || m_iPreSecIndex < 0)
				return -1;
			CDockBlock pRoot = m_pPreBlock;
			while(pRoot.pparent != null)
				pRoot = pRoot.pparent;
			for(int i = 0; i < 4; i++)
			{
				if(m_pPreDockFrame.m_ppDockStacks[i] == null)
					continue;
				CArrayPtr pSecs = m_pPreDockFrame.m_ppDockStacks[i].m_DockSection;
				if(m_iPreSecIndex < pSecs.GetCount() && ((DOCKSECTION)pSecs.m_ppPtr[m_iPreSecIndex]).m_pDockState == pRoot)
					return i;
			}
			return -1;
		}

		/// <summary>
		/// Raises DockFloatStyleChanged when the panel now sits somewhere else than
		/// DockFloatStyle says.
		/// </summary>
		private void FireStyleChange()
		{
			if(m_pCurDockFrame == null)
				return;
			DockFloat df = m_bFloating ? DockFloat.Floating : (DockFloat)m_btCurDockStyle;
			if(df == m_DockFloatStyle)
				return;
			m_DockFloatStyle = df;
			OnDockFloatStyleChanged(new DockFloatStyleChangeEventArgs(df));
		}

		#endregion

		#region Show and hide

		internal void HideOrShow(bool bShow)
		{
			m_bShow = bShow;
			base.Visible = bShow;
		}

		internal void FireHideOrShow(bool bShow)
		{
			if(bShow && Shown != null)
				Shown(this, EventArgs.Empty);
			else if(!bShow && Hidden != null)
				Hidden(this, EventArgs.Empty);
		}

		/// <summary>
		/// Shows the panel again where it was, or hides it and keeps its place; a pinned panel
		/// slides out of or back into its pin strip.
		/// </summary>
		internal void MyShow(bool bShow)
		{
			if(m_Form != null)
			{
				m_Form.Visible = bShow;
				m_bFormVisible = bShow;
				FireHideOrShow(bShow);
				return;
			}
			if(m_pCurDockFrame == null)
			{
				m_bShow = bShow;
				return;
			}
			if(m_iPinStyle == Window32AndCst.NOFIXEDPIN)
			{
				if(bShow && !m_bShow)
					m_pDockSite.ShowPopupBar(this);
				else if(!bShow && m_bShow && m_pDockSite.m_pPinPopupFrame != null)
				{
					m_pDockSite.RemovePinPopup();
					FireHideOrShow(false);
				}
				return;
			}
			if(bShow == m_bShow)
				return;
			if(bShow)
			{
				if(m_pCurBlock == null || m_iCurSecIndex < 0)
				{
					m_pCurBlock = null;
					m_iCurSecIndex = -1;
				}
				if(m_pCurDockFrame.m_bDockMany)
					DockControlBar();
				else if(m_bGeneric)
				{
					m_bFloating = true;
					((CMiFrameWnd)m_pCurDockFrame).AttachWindow(this);
				}
				else
				{
					m_pCurDockFrame = null;
					FloatAt(new Rectangle(m_ptPreFloating, m_sizePreFloating));
				}
			}
			else
			{
				bool bFloating = m_bFloating;
				KeepFloatingPlace();
				if(m_pCurBlock != null && !m_pCurBlock.bempty)
					m_pCurDockFrame.RemoveDockBar(this, null);
				else if(!m_bGeneric && bFloating)
					m_pCurDockFrame.RemoveDockBar(this, null);
				HideOrShow(false);
				m_bFloating = bFloating;
			}
			FireHideOrShow(bShow);
		}

		internal void UIHide()
		{
			MyShow(false);
		}

		/// <summary>
		/// Closes the panel for good; its places stay in the layout under its Token.
		/// </summary>
		internal void Unload(bool bDispose)
		{
			MyShow(false);
			if(m_pCurDockFrame != null)
				m_pCurDockFrame.MarkRemoved(this);
			if(m_pPreDockFrame != null && m_pPreDockFrame != m_pCurDockFrame)
				m_pPreDockFrame.MarkRemoved(this);
			if(bDispose)
				Dispose();
		}

		#endregion

		#region Docking

		internal bool DockTopBottom(byte btDockStyle)
		{
			return btDockStyle == IDW_DOCKBAR_TOP || btDockStyle == IDW_DOCKBAR_BOTTOM;
		}

		internal bool DockableSide(byte btDockStyle)
		{
			return btDockStyle <= IDW_DOCKBAR_BOTTOM && (m_iDockMask & (1 << btDockStyle)) != 0;
		}

		/// <summary>
		/// The side asked for when the panel may dock there, else the first side it may dock to.
		/// </summary>
		internal byte SelectDockFloat(byte btIDW)
		{
			if(DockableSide(btIDW))
				return btIDW;
			for(byte i = 0; i <= IDW_DOCKBAR_BOTTOM; i++)
			{
				if(DockableSide(i))
					return i;
			}
			return btIDW;
		}

		internal bool HasDragArea
		{
			get { return m_DragLabel != null; }
		}

		internal string GetVirtualToken()
		{
			return m_szFormName;
		}

		internal void GetFloatingPos(ref Rectangle rc)
		{
			rc = new Rectangle(m_ptPreFloating, m_sizePreFloating);
		}

		internal void SetParent(Control parent)
		{
			Parent = parent;
		}

		/// <summary>
		/// The frame under pt that would take the panel, and the side and size it would get there;
		/// null when none would. The tracking context holds the details.
		/// </summary>
		internal CBaseFrame CanDock(Point pt, ref byte btDockStyle, ref Size pShowSize)
		{
			CTmpDockContext pContext = m_pTmpContext;
			pContext.m_pBar = this;
			pContext.m_bGeneral = m_bGeneric;
			pContext.m_pCurFrame = m_pCurDockFrame;
			pContext.m_pCurBlock = m_pCurBlock;
			pContext.m_iCurSecIndex = m_iCurSecIndex;
			pContext.m_btCurDockStyle = m_btCurDockStyle;
			pContext.m_bNewSec = false;
			pContext.m_bDockToCaption = false;
			pContext.m_pDockTo = null;
			pContext.m_pBlock = null;
			pContext.m_iSecIndex = -1;
			pContext.m_btMinStyle = 255;
			pContext.m_btDockStyle = 255;
			btDockStyle = 255;
			if(m_iDragClickFlag == Window32AndCst.DRAGONMINI || m_pDockSite.m_UserControl == null)
				return null;
			CDockCheck pCheck = new CMyDockCheck(this);
			CBaseFrame pFrame = null;
			bool bOverFloating = false;
			// Floating frames lie over the main frame, so they are asked first.
			int iCount = CMiFrameWnd.m_pFloatFrames.GetCount();
			for(int i = 0; i < iCount && !bOverFloating; i++)
			{
				CMiFrameWnd pMini = (CMiFrameWnd)CMiFrameWnd.m_pFloatFrames.m_ppPtr[i];
				if(pMini.m_UserControl == null || !pMini.m_UserControl.Visible)
					continue;
				if(pMini == m_pCurDockFrame && !pMini.MultiChildren(this, true))
					continue;
				Rectangle rc = new Rectangle();
				CBaseFrame.GetWindowRect(pMini.m_UserControl, ref rc);
				if(!rc.Contains(pt))
					continue;
				bOverFloating = true;
				pFrame = pMini.FrameCanDock(pContext, pCheck, pt, ref btDockStyle, ref pShowSize);
				if(pFrame != null && !CanFloat)
					pFrame = null;
			}
			if(!bOverFloating)
			{
				pFrame = m_pDockSite.FrameCanDock(pContext, pCheck, pt, ref btDockStyle, ref pShowSize);
				if(pFrame != null && m_bGeneric && !DockableSide(pContext.m_btDockStyle))
					pFrame = null;
			}
			if(pFrame == null)
			{
				btDockStyle = 255;
				pContext.m_btDockStyle = 255;
			}
			else
				btDockStyle = pContext.m_btDockStyle;
			return pFrame;
		}

		/// <summary>
		/// Starts a drag at pt, a screen point on the caption or tab.
		/// </summary>
		internal int OnNcLButtonDown(Point pt)
		{
			m_pDockSite.InitWorkArea();
			Rectangle rc = new Rectangle();
			if(m_bFloating && m_pCurDockFrame != null && m_pCurDockFrame.m_UserControl != null)
			{
				CBaseFrame.GetWindowRect(m_pCurDockFrame.m_UserControl, ref rc);
				if(m_bGeneric)
					m_sizePreFloating = rc.Size;
			}
			else
				CBaseFrame.GetWindowRect(this, ref rc);
			m_rcCurrentTrack = rc;
			m_iXRelative = pt.X - rc.X;
			m_iYRelative = pt.Y - rc.Y;
			m_iXWidth = rc.Width;
			m_iYHeight = rc.Height;
			m_pTmpContext.m_rcWindow = rc;
			m_pTmpContext.m_pFrame = null;
			m_pTmpContext.m_btDockStyle = 255;
			m_DFInternal.OnBeginDrag();
			return 0;
		}

		/// <summary>
		/// Follows a drag of a generic panel: works out where it would go and draws that.
		/// </summary>
		internal void MyMove(Point pt)
		{
			byte btDockStyle = 255;
			m_pTmpContext.m_bInTab = false;
			Size sizeFloat = m_sizePreFloating;
			if(sizeFloat.Width <= 0 || sizeFloat.Height <= 0)
				sizeFloat = new Size(200, 200);
			m_pTmpContext.m_pFrame = CanDock(pt, ref btDockStyle, ref m_sizeTmp);
			Rectangle rcTrack;
			if(m_pTmpContext.m_pFrame != null)
				rcTrack = new Rectangle(m_pTmpContext.m_iX, m_pTmpContext.m_iY, m_sizeTmp.Width, m_sizeTmp.Height);
			else if(CanFloat && m_iXWidth > 0 && m_iYHeight > 0)
			{
				// The grab point keeps its place in the frame, which stays grabbable in the work area;
				// a caption taken from its dock place keeps its height on the frame's caption, inside
				// the border, so the frame let go there takes the next press on its caption.
				int iY = !m_bFloating && m_iDragClickFlag == Window32AndCst.DRAGONBLOCK
					? CBaseFrame.m_sizeFrameBorder.Height + m_iYRelative : sizeFloat.Height * m_iYRelative / m_iYHeight;
				rcTrack = new Rectangle(pt.X - sizeFloat.Width * m_iXRelative / m_iXWidth, pt.Y - iY, sizeFloat.Width, sizeFloat.Height);
				Rectangle rcWork = CBaseFrame.m_rcWorkArea;
				rcTrack.Y = Math.Max(rcWork.Top, Math.Min(rcTrack.Y, rcWork.Bottom - 15));
				rcTrack.X = Math.Max(rcWork.Left + 15 - rcTrack.Width, Math.Min(rcTrack.X, rcWork.Right - 15));
			}
			else
				rcTrack = m_pTmpContext.m_rcWindow;
			m_rcCurrentTrack = rcTrack;
			DrawFocusRect(false);
		}

		/// <summary>
		/// Draws the tracking rectangle, or with bRemove only erases the last one.
		/// </summary>
		internal void DrawFocusRect(bool bRemove)
		{
			if(!m_rcFocus.IsEmpty)
				ControlPaint.DrawReversibleFrame(m_rcFocus, SystemColors.ControlDark, FrameStyle.Thick);
			m_rcFocus = Rectangle.Empty;
			if(!bRemove && !m_rcCurrentTrack.IsEmpty)
			{
				m_rcFocus = m_rcCurrentTrack;
				ControlPaint.DrawReversibleFrame(m_rcFocus, SystemColors.ControlDark, FrameStyle.Thick);
			}
		}

		internal void CancelLoop()
		{
			DrawFocusRect(true);
			DragLabel.m_bPressed = false;
			DragLabel.m_bMoved = false;
			m_pTmpContext.m_pFrame = null;
			m_pTmpContext.m_btDockStyle = 255;
			m_pTmpContext.m_bInTab = false;
			if(m_DragLabel != null)
				m_DragLabel.Capture = false;
		}

		/// <summary>
		/// Applies what the last move found: float at the tracking rectangle, or dock in the
		/// frame, side, section or block the tracking context names.
		/// </summary>
		internal void EndDrag(Point pt)
		{
			CTmpDockContext pContext = m_pTmpContext;
			CBaseFrame pFrame = pContext.m_pFrame;
			byte btStyle = pContext.m_btDockStyle;
			if(pFrame == null || btStyle > IDW_DOCKBAR_BOTTOM)
			{
				if(pContext.m_bInTab || !CanFloat)
					return;
				if(!m_bFloating)
					FloatAt(m_rcCurrentTrack);
				else if(m_bGeneric && m_pCurDockFrame != null && m_pCurDockFrame.m_UserControl != null)
				{
					if(m_iDragClickFlag == Window32AndCst.DRAGONMINI || !((CMiFrameWnd)m_pCurDockFrame).MultiChildren(this, true))
						m_pCurDockFrame.m_UserControl.Location = m_rcCurrentTrack.Location;
					else
						FloatAt(m_rcCurrentTrack);
				}
			}
			else if(pFrame == m_pCurDockFrame && pContext.m_pBlock == m_pCurBlock && pContext.m_btMinStyle == 255)
				return;
			else if(!m_bGeneric)
			{
				DOCKSECTION pSec = null;
				if(!pContext.m_bNewSec && pContext.m_iSecIndex >= 0
					&& pContext.m_iSecIndex < pFrame.m_ppDockStacks[btStyle].m_DockSection.GetCount())
					pSec = (DOCKSECTION)pFrame.m_ppDockStacks[btStyle].m_DockSection.m_ppPtr[pContext.m_iSecIndex];
				if(pSec is ToolBarDOCKSECTION && !(pSec is CPinDOCKSECTION) && pSec.m_bVisible)
				{
					if(!m_bFloating && m_pCurDockFrame == pFrame && m_btCurDockStyle == btStyle && m_iCurSecIndex == pContext.m_iSecIndex)
					{
						Rectangle rc = m_rcCurrentTrack;
						pSec.Relayout(this, pt, ref rc);
						m_rcCurrentTrack = rc;
					}
					else
					{
						Leave(pFrame);
						m_pCurDockFrame = pFrame;
						m_btCurDockStyle = btStyle;
						m_pTmpContext.m_btDockStyle = btStyle;
						m_DFInternal.InitDockSize();
						m_ptLeftTopPos = ((ToolBarDOCKSECTION)pSec).m_hWnd.PointToClient(m_rcCurrentTrack.Location);
						((ToolBarDOCKSECTION)pSec).CreateNewLink(this, m_rcCurrentTrack.Location);
						m_iCurSecIndex = pFrame.GetSecIndex(btStyle, pSec);
						DockControlBar();
					}
				}
				else
				{
					int iSecIndex = pContext.m_bNewSec ? pContext.m_iSecIndex : -1;
					m_ptLeftTopPos = pFrame.m_UserControl.PointToClient(m_rcCurrentTrack.Location);
					Leave(pFrame);
					m_pCurDockFrame = pFrame;
					m_btCurDockStyle = btStyle;
					m_iCurSecIndex = pContext.m_bNewSec ? pContext.m_iSecIndex : iSecIndex;
					m_pTmpContext.m_btDockStyle = btStyle;
					m_DFInternal.InitDockSize();
					DockControlBar();
				}
			}
			else if(pContext.m_bDockToCaption && pContext.m_pDockTo != null)
			{
				DockFloatControl pTo = pContext.m_pDockTo;
				if(pTo == this)
					return;
				Leave(pTo.m_pCurDockFrame);
				DockToTab(pTo);
			}
			else if(pContext.m_bNewSec)
			{
				Leave(pFrame);
				m_pCurDockFrame = pFrame;
				if(pFrame.m_bDockMany)
				{
					m_btCurDockStyle = btStyle;
					m_iCurSecIndex = pContext.m_iSecIndex;
					m_pCurBlock = null;
					if(DockTopBottom(btStyle))
						m_sizeNewDock.Height = m_sizeTmp.Height;
					else
						m_sizeNewDock.Width = m_sizeTmp.Width;
					DockControlBar();
				}
				else
				{
					((CMiFrameWnd)pFrame).DockToEdge(pContext, ref m_sizeTmp);
					m_bFloating = true;
					((CMiFrameWnd)pFrame).AttachWindow(this);
				}
			}
			else if(pContext.m_pBlock != null && pContext.m_pBlock.pfloatdockbar != null)
			{
				CDockBlock pSibling = pContext.m_pBlock;
				byte btSide = pContext.m_btMinStyle;
				Leave(pFrame);
				DockFloatControl pSibBar = pSibling.pfloatdockbar;
				CDockBlock pBlock = new CDockBlock();
				pBlock.pfloatdockbar = this;
				pSibling.InsertBlock(pBlock, btSide, btSide == IDW_DOCKBAR_LEFT || btSide == IDW_DOCKBAR_TOP, m_sizeTmp);
				m_pCurDockFrame = pFrame;
				m_pCurBlock = pBlock;
				m_iCurSecIndex = pSibBar.m_iCurSecIndex;
				m_btCurDockStyle = pSibBar.m_btCurDockStyle;
				if(pFrame.m_bDockMany)
					DockControlBar();
				else
				{
					m_bFloating = true;
					((CMiFrameWnd)pFrame).AttachWindow(this);
				}
			}
			FireStyleChange();
			// A bar moved to another window while it is dragged has lost the mouse, which its label
			// may not have been told. The label lets the mouse go; once the X server has told all
			// of it (asking it where the pointer is waits for its answer), the bar takes the mouse
			// back, unless the button was let go meanwhile.
			if(DragLabel.m_bPressed && m_DragLabel != null)
			{
				m_DragLabel.Capture = false;
				Point ptCursor = Cursor.Position;
				Application.DoEvents();
				if(DragLabel.m_bPressed)
					m_DragLabel.Capture = true;
			}
		}

		/// <summary>
		/// Toggles a panel between floating and its last dock place.
		/// </summary>
		internal void OnDblClick()
		{
			if(m_pCurDockFrame == null || !m_bShow)
				return;
			if(!m_bFloating)
			{
				if(!CanFloat)
					return;
				CBaseFrame pFloatFrame = m_pPreDockFrame;
				CDockBlock pFloatBlock = m_pPreBlock;
				if(pFloatFrame is CMiFrameWnd && m_bGeneric && IsFloatFrame(pFloatFrame) && GetPreDockStyle() == IDW_DOCKBAR_LEFT)
				{
					m_pPreBlock = null;
					Leave(null);
					m_pCurDockFrame = pFloatFrame;
					m_pCurBlock = pFloatBlock;
					m_iCurSecIndex = 0;
					m_btCurDockStyle = IDW_DOCKBAR_LEFT;
					m_bFloating = true;
					((CMiFrameWnd)pFloatFrame).AttachWindow(this);
				}
				else
				{
					m_DFInternal.InitDockSize();
					FloatAt(new Rectangle(m_ptPreFloating, m_sizePreFloating));
				}
			}
			else
			{
				int iStyle = GetPreDockStyle();
				CBaseFrame pDockFrame = m_pPreDockFrame;
				CDockBlock pDockBlock = m_pPreBlock;
				int iSecIndex = m_iPreSecIndex;
				bool bBack = iStyle >= 0 && pDockFrame.m_bDockMany;
				byte btStyle = bBack ? (byte)iStyle : SelectDockFloat((byte)(m_DockFloatStyle <= DockFloat.DOCK_BOTTOM ? m_DockFloatStyle : DockFloat.DOCK_LEFT));
				if(!DockableSide(btStyle))
					return;
				if(bBack)
				{
					m_pPreBlock = null;
					Leave(pDockFrame);
					m_pCurBlock = pDockBlock;
					m_iCurSecIndex = iSecIndex;
				}
				else
					Leave(m_pDockSite);
				m_pCurDockFrame = m_pDockSite;
				m_btCurDockStyle = btStyle;
				m_pTmpContext.m_btDockStyle = btStyle;
				if(m_pCurBlock == null)
					m_DFInternal.InitDockSize();
				DockControlBar();
			}
			FireStyleChange();
		}

		private bool IsFloatFrame(CBaseFrame pFrame)
		{
			for(int i = 0; i < CMiFrameWnd.m_pFloatFrames.GetCount(); i++)
			{
				if(CMiFrameWnd.m_pFloatFrames.m_ppPtr[i] == pFrame)
					return true;
			}
			return false;
		}

		internal void ProcessDbClick()
		{
			CancelLoop();
			OnDblClick();
		}

		internal void HandleMouseDownOnDragArea(MouseEventArgs e, DragLabel pLabel)
		{
			pLabel.ProcessMouseDown(e);
		}

		internal void HandleDBClickOnDragArea()
		{
			ProcessDbClick();
		}

		internal void HandleMouseDownOnTabArea(MouseEventArgs e)
		{
			if(m_pCurBlock != null && m_pCurBlock.pdragtab != null)
				m_pCurBlock.pdragtab.ProcessMouseDown(e);
		}

		internal void HandleDBClickOnTabArea()
		{
			ProcessDbClick();
		}

		/// <summary>
		/// Dragging over its own tab strip moves the panel's tab there.
		/// </summary>
		internal void HandleDockSameBlock(ref Point pt)
		{
			if(m_pCurBlock != null)
				m_pCurBlock.HandleDockSameBlock(this, pt);
		}

		/// <summary>
		/// The caption's pin: a pinned panel leaves its edge for the edge's pin strip; an unpinned
		/// one goes back to its place.
		/// </summary>
		internal void ClickPinArea()
		{
			if(m_pCurDockFrame == null || m_bFloating)
				return;
			if(m_iPinStyle == Window32AndCst.FIXEDPIN)
			{
				if(m_pCurBlock != null && !m_pCurBlock.bempty)
					m_pCurDockFrame.RemoveDockBar(this, null);
				HideOrShow(false);
				m_iPinStyle = Window32AndCst.NOFIXEDPIN;
				m_DragLabel.OnPinStyleChanged();
				m_pDockSite.AddPin(m_btCurDockStyle, this, false);
				FireHideOrShow(false);
			}
			else if(m_iPinStyle == Window32AndCst.NOFIXEDPIN)
			{
				if(m_pDockSite.m_pPinPopupFrame != null && m_pDockSite.m_pPinPopupFrame.m_pBar == this)
					m_pDockSite.RemovePinPopup();
				m_pDockSite.RemovePin(m_btCurDockStyle, this);
				m_iPinStyle = Window32AndCst.FIXEDPIN;
				m_DragLabel.OnPinStyleChanged();
				DockControlBar();
				FireHideOrShow(true);
			}
		}

		#endregion

		#region Caption, size and activation

		internal void SetActive()
		{
			m_DFInternal.DrawCaption(true);
		}

		internal void Inactivate()
		{
			m_DFInternal.DrawCaption(false);
		}

		internal void OnSize()
		{
			PerformLayout();
			if(m_DragLabel != null && m_bGeneric)
				m_DragLabel.OnCloseAreaChanged();
			if(m_pCurBlock != null && m_pCurBlock.pdragtab != null && m_pCurBlock.pdragtab.Parent == this)
				m_pCurBlock.pdragtab.Relayout();
		}

		internal virtual void RepositionInnerControls()
		{
		}

		#endregion

		#region Generic handlers the CDFInternal router calls

		internal void WindowAddToParent(CBaseFrame pFrame)
		{
			SetParent(pFrame.m_UserControl);
		}

		internal void WindowDrawCaption(bool bActive)
		{
			if(m_DragLabel == null)
				return;
			m_DragLabel.m_iActive = bActive ? ACTIVE : 0;
			m_DragLabel.Invalidate();
		}

		internal void WindowEndDrag(Point pt)
		{
			DrawFocusRect(true);
			EndDrag(pt);
			m_pTmpContext.m_bInTab = false;
			m_iDragClickFlag = Window32AndCst.DRAGONBLOCK;
		}

		/// <summary>
		/// The size the panel would take docked on the tracking context's side within prcRef;
		/// bSmallOnly keeps the size already worked out inside a block.
		/// </summary>
		internal void WindowGetPossibleDockSize(ref Size pShowSize, int iSmallDim,
			ref Rectangle prcRef, bool bSmallOnly)
		{
			if(bSmallOnly)
				return;
			if(DockTopBottom(m_pTmpContext.m_btDockStyle))
			{
				pShowSize.Width = prcRef.Width;
				pShowSize.Height = Math.Min(m_sizeNewDock.Height, Math.Max(prcRef.Height / 2, Window32AndCst.DOCKMINHW));
			}
			else
			{
				pShowSize.Height = prcRef.Height;
				pShowSize.Width = Math.Min(m_sizeNewDock.Width, Math.Max(prcRef.Width / 2, Window32AndCst.DOCKMINHW));
			}
		}

		/// <summary>
		/// Keeps the docked width or height for the next dock on that side, and gives the panel a
		/// floating place if it has none.
		/// </summary>
		internal void WindowInitDockSize()
		{
			if(!m_bFloating && m_pCurBlock != null && m_pCurBlock.pfloatdockbar == this && !m_pCurBlock.bempty
				&& m_bShow && Width > 0 && Height > 0)
			{
				if(DockTopBottom(m_btCurDockStyle))
					m_sizeNewDock.Height = Height;
				else
					m_sizeNewDock.Width = Width;
			}
			if(m_sizePreFloating.Width < 0)
			{
				m_ptPreFloating = new Point(m_shArInitialFloat[0], m_shArInitialFloat[1]);
				m_sizePreFloating = new Size(Math.Max(m_sizeNewDock.Width, 200), Math.Max(m_sizeNewDock.Height, 200));
			}
		}

		internal void WindowRefreshFloatingSize()
		{
			if(m_bFloating && m_pCurDockFrame != null && m_pCurDockFrame.m_UserControl != null)
				m_sizePreFloating = m_pCurDockFrame.m_UserControl.Size;
		}

		internal void WindowRefreshLayouts()
		{
			if(m_pCurBlock != null && m_pCurBlock.pdragtab != null)
				m_pCurBlock.pdragtab.Relayout();
		}

		/// <summary>
		/// The caption runs across the top, or down the left side of a panel docked top or bottom
		/// when the frame draws drag handles.
		/// </summary>
		internal void WindowRelayoutDragLabel(byte dockStyle)
		{
			if(m_DragLabel == null)
				return;
			m_iDragStyle = 0;
			if(!m_bFloating && m_pDockSite.m_iDockTitleStyle != 0 && DockTopBottom(m_btCurDockStyle))
				m_iDragStyle = 1;
			m_DragLabel.Dock = m_iDragStyle == 0 ? DockStyle.Top : DockStyle.Left;
			m_DragLabel.Size = new Size(Window32AndCst.MINI_CAPTION_HW, Window32AndCst.MINI_CAPTION_HW);
		}

		internal void WindowSaveTmpDockParm(byte btTmpDockStyle, DockFloatControl pSibleBar, byte btAlign)
		{
			m_pTmpContext.m_btDockStyle = btTmpDockStyle;
			m_pTmpContext.m_btMinStyle = btAlign;
			if(pSibleBar != null)
				m_pTmpContext.m_pBlock = pSibleBar.m_pCurBlock;
		}

		internal DOCKSECTION WindowcreateSection()
		{
			return new DOCKSECTION();
		}

		#endregion
	}
}
