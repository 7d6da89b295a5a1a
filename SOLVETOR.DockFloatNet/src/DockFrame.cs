/*
 * Implements a Windows Forms frame that hosts dockable and floating panels, plus the title/grip
 * strip drawn on each panel. All DockFrame instances share one static layout engine, baseFrame,
 * which stores dock stacks, the client control and the title style; the frame forwards resize,
 * layout and persistence calls to it. Docking state can be saved to or loaded from the registry, a
 * file or an XML file, and a flag allows only one load until ClearLayout resets it. DragLabel
 * turns mouse input on a panel's strip into close, pin, double-click and drag actions. Its press
 * and move state is static, so every label shares one drag at a time.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Microsoft.Win32;

namespace SOLVETOR.DockFloatNet
{
	/// <summary>
	/// Summary description for DockFrame.
	/// </summary>
	public class DockFrame : Form
	{
		/// <summary>
		/// True once a load has applied saved dock states; every Load* method returns early while
		/// it is set, and only ClearLayout clears it.
		/// </summary>
		private bool m_bLoadDockStates=false;

		public DockFrame()
		{
			// Manual start position keeps Windows from placing the form, so saved or caller-set
			// bounds are used as given.
			this.StartPosition=FormStartPosition.Manual;

			InitializeComponent();

			// baseFrame is static, so each new frame rebinds it and replaces its four dock stacks,
			// indices 0 to 3. Earlier frames lose their stacks.
			baseFrame.SetComponent(this);
			for(int i=0;i<4;i++)
			{
				baseFrame.m_ppDockStacks[i]=new DOCKSTACK();
			}

			baseFrame.InstallMessageHook();

			MessageBox.Show("This is a demo version.\r\nFor release version, please contact SOLVETOR.\r\n(555)010-0100.\r\nOr visit our web site: Http://www.vendor.example","DockFloatNet");
		}

		/// <summary>
		/// Relayout and AdjustLeftOver run only when a docked control changes Parent or Visible;
		/// all other layout events, including Dock changes, are ignored here.
		/// </summary>
		protected override void OnLayout(LayoutEventArgs e)
		{
			if(e.AffectedProperty==null)
				return;

			string s=String.Copy(e.AffectedProperty);

			if(s.Equals("Parent") || s.Equals("Visible"))
			{
				// The cast assumes the component behind a Parent or Visible change is a Control.
				if(((Control)e.AffectedComponent).Dock!=DockStyle.None )
				{
					baseFrame.Relayout();
					baseFrame.AdjustLeftOver();
				}
			}
			else if(s.Equals("Dock"))
			{
				return;
			}
		}

		/// <summary>
		/// Adds each direct Form child of the MDI client to pList. Other children are skipped, and
		/// nothing happens when the base frame or its MDI client is missing.
		/// </summary>
		static internal void GetMDIChilds(CArrayPtr pList)
		{
			if(baseFrame!=null && baseFrame.m_MDIClientControl!=null)
			{
				Control c=baseFrame.m_MDIClientControl;
				int cnt=c.Controls.Count;
				for(int i=0;i<cnt;i++)
				{
					if(c.Controls[i] is Form)
					{
						pList.AddTail(c.Controls[i]);
					}
				}
			}
		}

		protected override void OnDeactivate(EventArgs e)
		{
			base.OnDeactivate (e);
		}

		/// <summary>
		/// Floating frames made while the frame loaded are owned by it and stay above it, as owned
		/// windows do.
		/// </summary>
		protected override void OnShown(EventArgs e)
		{
			base.OnShown(e);
			foreach(Form owned in OwnedForms)
			{
				if(owned.Visible)
					owned.BringToFront();
			}
		}

		/// <summary>
		/// Sends the new client size to the layout engine so the docked panels are laid out again
		/// after each resize.
		/// </summary>
		protected override void OnResize(EventArgs e)
		{
			base.OnResize (e);
			Size sz=ClientSize;
			baseFrame.OnSizeChanged(sz.Width,sz.Height);
		}

		//Required by Windows Form Designer support	
		private void InitializeComponent()
		{
			// 
			// DockFrame
			// 
			this.Name = "DockFrame";
			this.Load += new System.EventHandler(this.DockFrame_Load);
		}

		/// <summary>
		/// Tears down the layout in this order: docked controls from last to first, then the base
		/// frame's sections, then the sections of each floating frame before that list is emptied.
		/// Clearing the load flag afterwards lets a later Load* call apply saved states again.
		/// </summary>
		public void ClearLayout()
		{
			CArrayPtr arr=DockFloatControl.m_pArrayPtr;
			int cnt=0;
			if(arr!=null)
				cnt=arr.GetCount();

			for(int i=cnt-1;i>=0;i--)
				((DockFloatControl)arr.m_ppPtr[i]).ClearLayout();

			baseFrame.RemoveAllSections();

			CArrayPtr arr2=CMiFrameWnd.m_pFloatFrames;
			if(arr2!=null)
			{
				cnt=arr2.GetCount();
				for(int i=0;i<cnt;i++)
				{
					((CMiFrameWnd)arr2.m_ppPtr[i]).RemoveAllSections();
				}
				arr2.Reset();
			}

			m_bLoadDockStates=false;
		}

		private void DockFrame_Load(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// A failed Init leaves the flag unset, so the load can be retried. The flag is set only
		/// after LoadDockStates returns.
		/// </summary>
		public void LoadStatesFromRegistry(string sRegDir,RegistryKey keyroot)
		{
			if(m_bLoadDockStates)
				return;

			if(baseFrame!=null)
			{
				bool bret;
				RegistryDFStatesIO regIO=new RegistryDFStatesIO();
				bret=regIO.Init(sRegDir,keyroot,false);
				if(!bret)
					return;

				baseFrame.LoadDockStates(regIO);
				m_bLoadDockStates=true;
			}
		}

		/// <summary>
		/// Unlike the registry load, this sets the flag before LoadDockStates runs, then closes the
		/// reader.
		/// </summary>
		public void LoadStatesFromXMLFile(string sFile)
		{
			if(m_bLoadDockStates)
				return;

			XMLFileDFStatesIO regIO=new XMLFileDFStatesIO();
			bool bret=regIO.Init(sFile,false);
			if(bret)
			{
				m_bLoadDockStates=true;
				baseFrame.LoadDockStates(regIO);
				regIO.Close();
			}
		}

		public void LoadStatesFromFile(string sFile)
		{
			if(m_bLoadDockStates)
				return;

			FileDFStatesIO regIO=new FileDFStatesIO();
			bool bret=regIO.Init(sFile,false);
			if(bret)
			{
				m_bLoadDockStates=true;
				baseFrame.LoadDockStates(regIO);
				regIO.Close();
			}
		}

		/// <summary>
		/// Opens the target for writing (second Init argument true) and saves only when Init
		/// succeeds; the writer is not closed here.
		/// </summary>
		public void SaveStatesToFile(string sFile)
		{
			if(baseFrame!=null)
			{
				FileDFStatesIO regIO=new FileDFStatesIO();
				bool bret=regIO.Init(sFile,true);
				if(bret)
					baseFrame.SaveDockStates(regIO);
			}
		}

		public void SaveStatesToXMLFile(string sFile)
		{
			if(baseFrame!=null)
			{
				XMLFileDFStatesIO regIO=new XMLFileDFStatesIO();
				bool bret=regIO.Init(sFile,true);
				if(bret)
					baseFrame.SaveDockStates(regIO);
			}
		}

		public void SaveStatesToRegistry(string sRegDir,RegistryKey keyroot)
		{
			if(baseFrame!=null)
			{
				bool bret;
				RegistryDFStatesIO regIO=new RegistryDFStatesIO();
				bret=regIO.Init(sRegDir,keyroot,true);
				if(!bret)
					return;

				baseFrame.SaveDockStates(regIO);
			}
		}

		/// <summary>
		/// Stored as an int on the shared base frame. Value 0 selects the full gradient caption in
		/// DragLabel painting and layout; other values draw the grip handle.
		/// </summary>
		public DragHandle DragAreaStyle 
		{
			get{return (DragHandle)baseFrame.m_iDockTitleStyle;}
			set{baseFrame.m_iDockTitleStyle=(int)value;}
		}

		/// <summary>
		/// Set the Client control for the mdi container, must call this function
		/// after your call when the user control insert into form filed.
		/// </summary>
		public Control Client
		{
			get
			{
				return baseFrame.m_LeftOverControl;
			}
			// Ignored on MDI containers. The control is reparented and sized to the leftover area
			// only when the base frame already has a user control, otherwise it is just stored.
			set
			{
				if(!IsMdiContainer)
				{
					baseFrame.m_LeftOverControl=value;
					if(baseFrame.m_UserControl!=null)
					{
						value.Parent=baseFrame.m_UserControl;
						baseFrame.AdjustLeftOver();
					}
				}
			}
		}

		/// <summary>
		/// Override to customize the window's behavior.
		/// </summary>
		protected virtual void OnMouseDownOnMiniDragArea(MouseEventArgs e,Control sSource) 
		{
			((MiniDragLabel)sSource).ProcessMiniMouseDown(e); 
		}

		/// <summary>
		/// Override to customize the window's behavior.
		/// </summary>
		protected virtual void OnMouseDBClickOnMiniDragArea(Control sSource) 
		{
			((MiniDragLabel)sSource).ProcessMiniDBClick(); 
		}

		/// <summary>
		/// Override to customize the window's behavior.
		/// </summary>
		protected virtual void OnMouseDownOnSliderArea(MouseEventArgs e,Control sSource) 
		{
			((CSliderWnd)sSource).ProcessMouseDown(e); 
		}

		/// <summary>
		/// Override to customize the window's behavior.
		/// </summary>
		protected virtual void OnMouseDownOnMiniResizeArea(MouseEventArgs e,Control sSource) 
		{
			((SizeWnd)sSource).ProcessMouseDown(e); 
		}

		//===============================================================
		// Internal functions called from its child objects
		internal void ProcessSliderMouseDown(MouseEventArgs e,Control s)
			{OnMouseDownOnSliderArea(e,s);}

		/// <summary>
		/// These internal entry points route child input through the protected virtual hooks above,
		/// so a subclass override takes effect for every child control.
		/// </summary>
		internal void ProcessMiniResizeMouseDown(MouseEventArgs e,Control s)
			{OnMouseDownOnMiniResizeArea(e,s);}

		internal void ProcessMiniMouseDown(MouseEventArgs e,Control s)
			{OnMouseDownOnMiniDragArea(e,s);}

		internal void ProcessDBClickOnMiniArea(Control s)
			{OnMouseDBClickOnMiniDragArea(s);}

		/// <summary>
		/// Shared by every DockFrame in the process.
		/// </summary>
		internal static CBaseFrame baseFrame=new CBaseFrame(true);
	}


	//////////////////////////////////////////////////////////////////////////////
	///DOCKSTACK
	//////////////////////////////////////////////////////////////////////////////
	internal class DOCKSTACK
	{
		/// <summary>
		/// One stack per dock index; dwDockStyle starts at 0 and the section list starts empty.
		/// </summary>
		public DOCKSTACK()
		{
		}

		public int dwDockStyle = 0;
		public CArrayPtr m_DockSection=new CArrayPtr();// do not need to maintain order!!
	}
 
	/// <summary>
	/// Caption/grip strip at the edge of a DockFloatControl. It lays out the close and pin buttons,
	/// paints them, and sends mouse drags to the owning panel.
	/// </summary>
	internal class DragLabel : Control
	{
		public DockFloatControl floatWnd;
		/// <summary>
		/// These static fields hold press, move and re-entry state for whichever label is being
		/// dragged, so two labels cannot drag at once.
		/// </summary>
		public static bool m_bPressed;
		public static Point m_ptPressed=new Point(0,0);
		public static bool m_bMoved;
		public static bool m_bInMove;
		public static Point m_ptPreMove=new Point(0,0);
		public static int m_iDragHW=Window32AndCst.MINI_CAPTION_HW;
		/// <summary>
		/// Pixel gap between the close button and the pin button, used both in layout and when
		/// painting excludes the button area.
		/// </summary>
		public static int PINCLOSEGAP=6;

		public int m_iActive;
		protected static Size m_dimension=new Size(0,0);
		
		// close button configuration
		internal bool m_bRaised;
		internal bool m_bClose;
		internal Rectangle m_rcClose=new Rectangle(0,0,0,0);
		// auto hide configuration
		internal Rectangle m_rcPin=new Rectangle(0,0,0,0);
		internal ToolTipExt m_ToolTip;
		public string m_sTitle="";
		public int m_lPreTime=0;

		public DragLabel() : base()
		{
			TabStop=false;
			m_bMoved=false;
			m_bRaised=true;
			m_iActive=1;
			m_ToolTip=new ToolTipExt();
		}

		// drawing functions
		internal void DrawPin(Graphics hDC, ref Rectangle prectPin, bool bActive,int iPinStyle)
		{
			// draw the pinned as a thumbtack
			int x=prectPin.Width/2+prectPin.X;
			// x1 sits 6 px left of centre. The unfixed pin runs horizontally from x1 (needle) to
			// x1+11 (head end); the fixed pin runs vertically, 11 px upward from 6 px below
			// centre.
			int x1=x-6;
			int y=prectPin.Height/2+prectPin.Y;
			int y1=y+6;
			Pen hPen=null;
			if(!bActive)
			{
				hPen=new Pen(SystemColors.ControlText,1);
			}
			else
			{
				hPen=new Pen(SystemColors.Highlight,1);
			}
			
			if(iPinStyle==Window32AndCst.NOFIXEDPIN)
			{
                // Only the unfixed style is skipped for a zero-sized rectangle; the fixed style
                // draws around the centre point anyway.
                if (prectPin.Width != 0 && prectPin.Height != 0)
                {
                    hDC.DrawLine(hPen, new Point(x1, y), new Point(x1 + 4, y));
                    hDC.DrawLine(hPen, new Point(x1 + 4, y - 4), new Point(x1 + 4, y + 4));
                    hDC.DrawLine(hPen, new Point(x1 + 4, y + 2), new Point(x1 + 4 + 7, y + 2));
                    hDC.DrawLine(hPen, new Point(x1 + 4, y + 1), new Point(x1 + 4 + 7, y + 1));
                    hDC.DrawLine(hPen, new Point(x1 + 4 + 7, y + 2), new Point(x1 + 4 + 7, y - 2));
                    hDC.DrawLine(hPen, new Point(x1 + 4 + 7, y - 2), new Point(x1 + 4, y - 2));
                }
			}
			else if(iPinStyle==Window32AndCst.FIXEDPIN)
			{
				hDC.DrawLine(hPen,new Point(x,y1),new Point(x,y1-4));
				hDC.DrawLine(hPen,new Point(x-4,y1-4),new Point(x+4,y1-4));
				hDC.DrawLine(hPen,new Point(x+2,y1-4),new Point(x+2,y1-4-7));
				hDC.DrawLine(hPen,new Point(x+1,y1-4),new Point(x+1,y1-4-7));
				hDC.DrawLine(hPen,new Point(x+2,y1-4-7),new Point(x-2,y1-4-7));
				hDC.DrawLine(hPen,new Point(x-2,y1-4-7),new Point(x-2,y1-4));
			}

			if(hPen!=null)
				hPen.Dispose();
		}

		/// <summary>
		/// Takes a snapshot of the block's visible windows first. It then double-clicks every
		/// window: the clicked one through OnDblClick, the others through ProcessDbClick. Last, it
		/// shows again any snapshot window that ended up hidden.
		/// </summary>
		internal void DbClickInMulti(CDockBlock pBlock)
		{
            CArrayPtr Wnds = new CArrayPtr();
            pBlock.GetWindows(Wnds);
            int cnt = Wnds.GetCount();
            DockFloatControl[] wTmp = new DockFloatControl[cnt];
            int c = 0;
            for (int i = 0; i < cnt; i++)
            {
                if (((DockFloatControl)Wnds.m_ppPtr[i]).Visible)
                {
                    wTmp[c] = (DockFloatControl)Wnds.m_ppPtr[i];
                    c++;
                }
            }

            for (int i = 0; i < cnt; i++)
            {
                if (Wnds.m_ppPtr[i] != floatWnd)
                    ((DockFloatControl)Wnds.m_ppPtr[i]).ProcessDbClick();
                else
                    ((DockFloatControl)Wnds.m_ppPtr[i]).OnDblClick();
            }

            for (int i = 0; i < c; i++)
            {
                if (!wTmp[i].Visible)
                    wTmp[i].MyShow(true);
            }
		}

        /// <summary>
        /// determin the close button shape
        /// </summary>
		internal void  UpdateCloseArea(bool btopbottom,bool bHasDragArea,bool bInSingle)
		{
			// Example: a 100x18 horizontal strip gives close rect X=100-2-14=84, Y=2, 14x14. On a
			// vertical top/bottom strip 18 wide, the button is X=2, Y=2, 14x14 at the top.
			Rectangle rect=ClientRectangle;

			if(bHasDragArea)
			{
				if(DockFrame.baseFrame.m_iDockTitleStyle==0 || bInSingle)
				{
					m_rcClose.Y = 2;
					m_rcClose.Height = rect.Height-4;
					m_rcClose.X = rect.Right-2-(rect.Height-4); 
					m_rcClose.Width=rect.Height-4;
				}
				else if(!btopbottom)
				{
					m_rcClose.Y = 2;
					m_rcClose.Height = rect.Height-4;
					m_rcClose.X = rect.Right-2-(rect.Height-4); 
					m_rcClose.Width=rect.Height-4;
				}
				else
				{
					m_rcClose.X = 2;
					m_rcClose.Width = rect.Width-4; 
					m_rcClose.Y = 2;
					m_rcClose.Height=m_rcClose.Width;
				}
			}
			else
			{
				// With no drag area the button collapses to zero size at the right edge. Hit tests
				// then miss it and painting skips it.
				m_rcClose.Width=0; 
				m_rcClose.Height=0; 
				m_rcClose.X = rect.Right-2;
			}

			m_ToolTip.SetToolTip(this,1,m_rcClose,"Close");
		}

		/// <summary>
		/// True only when the panel's dock frame is not dock-many and the grandparent holds at most
		/// one visible DockFloatControl. Zero visible also counts as single. It returns false when
		/// either parent level is missing.
		/// </summary>
		private bool SingleInMini()
		{
			if(floatWnd!=null && floatWnd.m_pCurDockFrame!=null && !floatWnd.m_pCurDockFrame.m_bDockMany)
			{
				Control parent=Parent;
				if(parent==null)return false;
				parent=parent.Parent;
				if(parent==null)
					return false;

				int cnt=parent.Controls.Count;
				bool bRet=true;
				int tcnt=0;
				for(int i=0;i<cnt;i++)
				{
					if(parent.Controls[i] is DockFloatControl)
					{
						if(parent.Controls[i].Visible)
							tcnt++;
						if(tcnt>1)
						{
							bRet=false;
							break;
						}
					}
				}
				return bRet;
			}

			return false;
		}

		internal void OnCloseAreaChanged()
		{
			if(floatWnd!=null)
			{
				bool single=SingleInMini();
				UpdateCloseArea(floatWnd.DockTopBottom(floatWnd.m_btCurDockStyle),floatWnd.HasDragArea && floatWnd.HasCloseButton,single);
				Invalidate();
			}	
		}

		internal void OnPinStyleChanged()
		{
			if(floatWnd!=null)
			{
				bool htmp=true;
				if(floatWnd.m_iPinStyle==Window32AndCst.NOPIN)
					htmp=false;

				bool single=SingleInMini();
				UpdatePinArea(floatWnd.DockTopBottom(floatWnd.m_btCurDockStyle),htmp,single);
				Invalidate();
			}	
		}

        /// <summary>
        /// Call after UpdateCloseArea, because the pin is placed relative to m_rcClose. Example:
        /// close X=84 gives pin X=84-6-14=64, width 14; in the vertical case close Y=2, height 14
        /// gives pin Y=2+14+6=22.
        /// </summary>
        internal void UpdatePinArea(bool btopbottom, bool bHasPin, bool bInSingle)
        {
            Rectangle rect = ClientRectangle;

            // determin the pin shape
            if (bHasPin)
            {
                if (DockFrame.baseFrame.m_iDockTitleStyle == 0 || bInSingle)
                {
                    m_rcPin.X = m_rcClose.X - PINCLOSEGAP - 14;
                    m_rcPin.Width = 14;

                    m_rcPin.Y = 2;
                    m_rcPin.Height = rect.Height - 4;
                }
                else if (!btopbottom)
                {
                    m_rcPin.X = m_rcClose.X - PINCLOSEGAP - 14;
                    m_rcPin.Width = 14;

                    m_rcPin.Y = 2;
                    m_rcPin.Height = rect.Height - 4;
                }
                else
                {
                    m_rcPin.Y = m_rcClose.Y + m_rcClose.Height + PINCLOSEGAP;
                    m_rcPin.Height = rect.Width - 4;

                    m_rcPin.X = 2;
                    m_rcPin.Width = rect.Width - 4;
                }
            }
            else
            {
                m_rcPin.Width = 0;
                m_rcPin.Height = 0;
            }
            
			m_ToolTip.SetToolTip(this,0,m_rcPin,"Auto Hide");
        }

		/// <summary>
		/// Non-generic panels are grippers: docked they have no close area, floating they lay it
		/// out as a single top/bottom strip. Generic panels recompute close then pin, in that
		/// order.
		/// </summary>
		protected override void OnResize(EventArgs e)
		{
			//define the close button extent
			if(floatWnd==null)
			{
				m_rcPin.Width=0;
				m_rcPin.Height=0;
				Invalidate();
				base.OnResize(e);
				return;
			}

			if(!floatWnd.m_bGeneric)
			{
				//control is the gripper that has no close button and no pin button
				if(!floatWnd.m_bFloating)
				{
					m_rcClose.Width=0;
				}
				else if(floatWnd.m_bFloating)
				{
					UpdateCloseArea(true,floatWnd.HasDragArea && floatWnd.HasCloseButton,true);
				}
				
				base.OnResize(e);
				Invalidate();
				return;
			}

			bool single=SingleInMini();
			bool btopbottom=floatWnd.DockTopBottom(floatWnd.m_btCurDockStyle);
			UpdateCloseArea(btopbottom,floatWnd.HasDragArea && floatWnd.HasCloseButton,single);

			bool htmp=false;
			if(floatWnd.m_iPinStyle!=Window32AndCst.NOPIN)
				htmp=true;

			UpdatePinArea(btopbottom,htmp,single);

			Invalidate();
			base.OnResize(e);
		}


		// dbl click should un-mini
		protected override void OnDoubleClick(EventArgs e)
		{
			m_bPressed=false;
			m_bMoved=false;
			if(floatWnd==null)return;
			if(floatWnd!=null && floatWnd.m_iPinStyle==Window32AndCst.NOFIXEDPIN)
				return;

			floatWnd.HandleDBClickOnDragArea();
		}



		/// <summary>
		/// Dispatches pending WM_PAINT messages first so the window is repainted before capture
		/// starts; GetMessage returning false stops the method. The non-dock-many user control is
		/// raised to the top of the z-order without moving, resizing or activating it.
		/// </summary>
		internal void ProcessMouseDown(MouseEventArgs e)
		{
			MSG message;
			message=new MSG();

			while(Window32AndCst.PeekMessage(ref message,0,Window32AndCst.WM_PAINT,
				Window32AndCst.WM_PAINT,Window32AndCst.PM_NOREMOVE))
			{
				if(!Window32AndCst.GetMessage(ref message,0,
					Window32AndCst.WM_PAINT,Window32AndCst.WM_PAINT))
					return;

				Window32AndCst.DispatchMessage(ref message);
			}

			m_bClose=false; 
			m_bRaised=true; 
			m_bInMove=false;
			if(floatWnd.m_pCurDockFrame!=null && !floatWnd.m_pCurDockFrame.m_bDockMany 
				                && floatWnd.m_pCurDockFrame.m_UserControl!=null)
			{
				Window32AndCst.SetWindowPos(floatWnd.m_pCurDockFrame.m_UserControl.Handle.ToInt32(),
					Window32AndCst.HWND_TOP,0,0,0,0,Window32AndCst.SWP_NOMOVE|Window32AndCst.SWP_NOSIZE|Window32AndCst.SWP_NOACTIVATE);
			}

			Point point=new Point(e.X,e.Y);
			DockFloatControl.m_iDragClickFlag=Window32AndCst.DRAGONBLOCK;
			
			// A press on the close button only marks it pushed; the close itself happens on mouse
			// up, and only if the pointer is still inside.
			if(CBaseFrame.PtInRect(m_rcClose,point))
			{
				m_bClose = true; 
				m_bRaised = false;
				Invalidate();
				return;
			}
			
			if(CBaseFrame.PtInRect(m_rcPin,point) && DockFloatControl.m_iDragClickFlag!=Window32AndCst.DRAGONTAB)
			{
				floatWnd.ClickPinArea();
				return;
			}
			if(floatWnd!=null && floatWnd.m_iPinStyle==Window32AndCst.NOFIXEDPIN)
				return;

			if(e.Button!=MouseButtons.Left)
				return;

			m_bPressed=true;

			// m_ptPressed keeps client coordinates for the click test on release. m_ptPreMove
			// holds screen coordinates: the label's Location converted through its parent, plus
			// the client offset.
			m_ptPressed.X=e.X;m_ptPressed.Y=e.Y;
			Point pt=Location;
			pt=Parent.PointToScreen(pt);
			pt.X=pt.X+point.X;
			pt.Y=pt.Y+point.Y;
			m_ptPreMove=pt;
			Capture=true; 
			floatWnd.OnNcLButtonDown(pt);
		}

		protected override void OnMouseDown(MouseEventArgs e){ 
			
			base.OnMouseDown(e);

			if(floatWnd!=null)
				floatWnd.Focus();

			if(e.Button!=MouseButtons.Left)
				return;

			if(floatWnd!=null)
				floatWnd.HandleMouseDownOnDragArea(e,this);
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			// Static re-entry guard, so a move event raised while OnMove is still running is
			// dropped.
			if(m_bInMove)
				return;

			m_bInMove=true;
			Point point=Location;
			point=Parent.PointToScreen(point);
			point.X+=e.X;
			point.Y+=e.Y;

			if(m_bPressed)
			{
				m_bMoved = true;
				// OnMove is skipped when the screen point has not changed since the last move.
				if(m_ptPreMove.X!=point.X || m_ptPreMove.Y!=point.Y)	
				{
					floatWnd.m_DFInternal.OnMove(point);
					m_ptPreMove.X=point.X;
					m_ptPreMove.Y=point.Y;
				}
			}
			else if(m_bClose)
			{
				// While the close button is held, leaving or re-entering it toggles the pushed
				// look; the label repaints only when the state flips.
				bool bChange=false; 
				
				if(m_rcClose.Contains(e.X,e.Y))
				{
					if(m_bRaised)
						bChange = true; 
					m_bRaised = false;
				}
				else 
				{
					if(!m_bRaised)
						bChange = true; 
					m_bRaised = true;
				}
				if(bChange)
					Invalidate();
			}
			m_bInMove=false;
			base.OnMouseMove (e);
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp (e);
			if(!Visible)
				return;

			if(m_bClose)
			{
				if(!m_bRaised)
				{
					// Releasing on a pushed close button unloads the panel when m_bCloseWithX is
					// set, otherwise hides it. Releasing elsewhere just resets the button.
					if(floatWnd.m_bCloseWithX)
					{
						floatWnd.Unload(true);
						return;
					}
					else
						floatWnd.UIHide();
				}

				m_bRaised = true; 
				m_bClose = false;
				return;
			}

 
    		// && binds tighter than ||, so this treats the release as a plain click when there was
    		// no press, no move, or the release is at the exact press point. A focus rectangle is
    		// drawn only when there was a press.
    		if(!m_bPressed || !m_bMoved || m_ptPressed.X==e.X && m_ptPressed.Y==e.Y)//here is a hack
			{
				// handle case without move
				if(m_bPressed)
					floatWnd.DrawFocusRect(true);
			
				m_bPressed=false;m_bMoved=false;
				Capture=false;

				m_ptPressed.X=0;
				m_ptPressed.Y=0;
				return;
			}
			
			if(e.Button!=MouseButtons.Left || !m_bMoved)
			{
				m_bPressed=false; m_bMoved=false; Capture=false;
				CancelLoop();
				return;
			}

			Point pt=new Point(e.X,e.Y);
			Point point=Location;
			point=Parent.PointToScreen(point);
			point.X=point.X+pt.X;
			point.Y=point.Y+pt.Y;
			m_bPressed=false; m_bMoved=false; Capture=false;
			// Flags and capture are cleared before EndDrag, with the release point given in screen
			// coordinates.
			floatWnd.m_DFInternal.EndDrag(point);
		}

		protected void CancelLoop()
		{
			if(floatWnd!=null)
				floatWnd.CancelLoop();
		}

		protected void cancelDrag()
		{
			if(m_bPressed)
			{
				m_bPressed = false; 
				floatWnd.CancelLoop(); 
			}
		}

		protected override void OnKeyPress(KeyPressEventArgs e)
		{
		}

		internal void SetFloatWindow(DockFloatControl fwnd)
		{
			floatWnd=fwnd;
		}
		
		protected void setActivateState(bool bActive)
		{
		}
		protected void setTitle(string sTitle)
		{
		}

		public string getTitle() 
		{
			return m_sTitle; 
		}
		
		protected void paintTitleBackground(Rectangle rccli,Graphics g,bool bHor) 
		{
			Color color1;
			Color color2;
			int iColor1,iColor2; 

			// GetSysColor returns 0x00BBGGRR. For example 0x00FF8000 gives R=0x00, G=0x80, B=0xFF.
			// A zero result falls back to the matching SystemColors caption colour.
			if (m_iActive==DockFloatControl.ACTIVE)
			{
				iColor1=Window32AndCst.GetSysColor(Window32AndCst.COLOR_GRADIENTACTIVECAPTION);
				if(iColor1==0)
					color1 = SystemColors.ActiveCaption;
				else
					color1=Color.FromArgb((iColor1 & 0xFF),((iColor1 >> 8) & 0xFF),
						((iColor1 >> 16) & 0xFF));
				color2 = SystemColors.ActiveCaption;
			}
			else
			{
				iColor2=Window32AndCst.GetSysColor(Window32AndCst.COLOR_GRADIENTINACTIVECAPTION);
				if(iColor2==0)
					color1 = SystemColors.InactiveCaption;
				else
					color1=Color.FromArgb((iColor2 & 0xFF),((iColor2 >> 8) & 0xFF),
						((iColor2 >> 16) & 0xFF));
				color2 = SystemColors.InactiveCaption;
			}

			// The brush runs from the rectangle's origin to a point built from its width and
			// height, blending from the caption colour to the gradient colour.
			System.Drawing.Drawing2D.LinearGradientBrush flg =
				new System.Drawing.Drawing2D.LinearGradientBrush(
				new Point(rccli.X,rccli.Y),
				new Point(rccli.Width,rccli.Height),color2,color1);

			g.FillRectangle(flg,rccli);
			flg.Dispose();
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			if(floatWnd==null || floatWnd.m_pDockSite==null)
				return;

			#region  with gradient color
            Rectangle rect = ClientRectangle;
			bool single=SingleInMini();
			
				SolidBrush bru=new SolidBrush(SystemColors.ActiveCaptionText);
				if(floatWnd!=null)
				{
					Size size=new Size(0,0);
					// Title style 0, or a lone panel, gets a gradient caption with its text shrunk
					// to fit the width minus two caption-button widths. Otherwise only a grip
					// handle is drawn, and the pin and close area is cut out of its rectangle.
					if(floatWnd.m_pDockSite.m_iDockTitleStyle==0 || single)
					{
						Rectangle rect1=rect;
						if(!single)
							rect1.Inflate(-1,-1);
						else
							rect1.Height-=1;
						paintTitleBackground(rect1,e.Graphics,true);
						string sBuf=floatWnd.Text;
						CBaseFrame.GetTextSize(this,CBaseFrame.m_MenuFont,
							sBuf,ref size);
						string pDevBuffer= CBaseFrame.ShrinkText(this,CBaseFrame.m_MenuFont,sBuf,
							rect.Width-2*Window32AndCst.MINI_CAPTION_HW,size.Width,2,0);
						e.Graphics.DrawString(pDevBuffer,
							SystemInformation.MenuFont,bru,rect);
					}
					else
					{
						Rectangle rect1=rect;
						int iHeight=15;
						if(!floatWnd.HasCloseButton)
							iHeight=0;

						// On left/right docking the strip is horizontal, so the handle ends at the
						// pin, or at the close button when there is no pin.
						if(floatWnd.m_btCurDockStyle==DockFloatControl.IDW_DOCKBAR_LEFT 
							|| floatWnd.m_btCurDockStyle==DockFloatControl.IDW_DOCKBAR_RIGHT)
						{
							if(m_rcPin.Width!=0)
								rect1.Width-=rect1.Right-m_rcPin.Left;
							else
								rect1.Width-=rect1.Right-m_rcClose.Left;
							this.drawHandle(e.Graphics,rect1,2);
						}
						else
						{
							// On other dock sides the strip is vertical: the top 15 px (0 without
							// a close button), then the pin height plus the gap, are skipped
							// before the handle.
							rect1.Height-=iHeight;
							rect1.Y+=iHeight;
							if(m_rcPin.Height!=0)
							{
								rect1.Y+=m_rcPin.Height+PINCLOSEGAP;
								rect1.Height-=m_rcPin.Height+PINCLOSEGAP;
							}
							this.drawHandle(e.Graphics,rect1,2);
						}
					}
				}

				if(floatWnd!=null && m_rcPin.Width>0)
				{
					DrawPin(e.Graphics,ref m_rcPin,true,floatWnd.m_iPinStyle);
				}

				if(m_rcClose.Width>0 && m_rcClose.Height >0)
				{
					if(m_bRaised)
					{
						ControlPaint.DrawCaptionButton(e.Graphics,
							m_rcClose.X,m_rcClose.Y,m_rcClose.Width,m_rcClose.Height,
							CaptionButton.Close,ButtonState.Normal);
					}
					else
					{
						ControlPaint.DrawCaptionButton(
							e.Graphics,m_rcClose.X,m_rcClose.Y,m_rcClose.Width,m_rcClose.Height,
							CaptionButton.Close,ButtonState.Pushed);
					}
				}

				bru.Dispose();

                #endregion
		}

		/// <summary>
		/// Same drawing as the close button in OnPaint, but also skipped when the panel has no
		/// close button.
		/// </summary>
		internal void DrawCloseButton(Graphics g)
		{
			if(floatWnd.HasCloseButton && m_rcClose.Width>0 && m_rcClose.Height>0)
			{
				if(m_bRaised)
				{
					ControlPaint.DrawCaptionButton(g,
						m_rcClose.X,m_rcClose.Y,m_rcClose.Width,m_rcClose.Height,CaptionButton.Close,
						ButtonState.Normal);
				}
				else
				{
					ControlPaint.DrawCaptionButton(
						g,m_rcClose.X,m_rcClose.Y,m_rcClose.Width,m_rcClose.Height,CaptionButton.Close,
						ButtonState.Pushed);
				}
			}
		}

		/// <summary>
		/// Draws two parallel 3D grip bars. The first is offset from si; the second sits at
		/// absolute coordinate 7+iOffset (Y for left/right docking, X otherwise), not relative to
		/// si.
		/// </summary>
		protected void drawHandle(Graphics g,Rectangle si,int iOffset) 
		{
			byte btCurDockStyle=floatWnd.m_btCurDockStyle;
			Rectangle rect=new Rectangle(0,0,0,0);

			if(btCurDockStyle==DockFloatControl.IDW_DOCKBAR_LEFT 
				|| btCurDockStyle==DockFloatControl.IDW_DOCKBAR_RIGHT)
			{
				rect.X=si.X+2;
				rect.Y=si.Y+2+iOffset;
				rect.Width=si.Width-4;
				rect.Height=3;
				ControlPaint.DrawBorder3D(g,rect,Border3DStyle.RaisedInner);

				rect.Y=7+iOffset;
				ControlPaint.DrawBorder3D(g,rect,Border3DStyle.RaisedInner);
			}
			else
			{
				rect.X=si.X+iOffset;
				rect.Y=si.Y+2;
				rect.Width=4;
				rect.Height=si.Height-4;
				ControlPaint.DrawBorder3D(g,rect,Border3DStyle.Raised);
				
				rect.X=7+iOffset;
				ControlPaint.DrawBorder3D(g,rect,Border3DStyle.Raised);
			}
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
		}
		#endregion
	}
}
