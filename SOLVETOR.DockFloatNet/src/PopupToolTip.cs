/*
 * Borderless, non-activating window that shows a tooltip for one control at a time, driven by a
 * 100 ms timer. SetCurrentInfo sets the control, the ToolTipExt holding the settings, the index
 * and the text, and restarts the delay count. Each tick shows the tip once the pointer has stayed
 * over the control for the display delay. Once the tip is shown, the pointer leaving makes
 * m_ToolTipExt remove the popup, and outlasting the auto-pop delay disposes the window. ShowTip
 * sizes the window from the text lines and places it by the pointer or the control edge, either as
 * a plain box or as a balloon with a tail.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

namespace SOLVETOR.DockFloatNet
{
	/// <summary>
	/// Summary description for PopupToolTip.
	/// </summary>
	internal class PopupToolTip : System.Windows.Forms.Form
	{
		internal static int WM_MOUSEACTIVATE = 0x0021;
		internal static int MA_NOACTIVATE = 3;
		internal static int SW_SHOWNOACTIVATE = 4;
		internal static int GW_HWNDPREV = 3;
		internal static int BALOONHW = 15;
		internal static int MOUSEDISTANCEHW = 30;
		internal static int MOUSEOFFSETHW = 20;

		/// <summary>
		/// Side the tip was put on relative to the pointer: 1 below, 3 above, 0 right; OnPaint uses
		/// it to leave room for the balloon tail.
		/// </summary>
		private int				m_iSide;
		private Timer			m_Timer;

		public static int GetWindow(int hWnd, int iDir) { return Window32AndCst.GetWindow(hWnd, iDir); }

		internal static int ShowWindow(int hWnd, int iStyle) { return Window32AndCst.ShowWindow(hWnd, iStyle); }
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;


		internal string			m_sToolTip = null;
		internal int			m_iTipIndex = -2;
		internal bool			m_bShow = false;
		internal int			m_iDisplayDelay = 0;
		internal bool			m_bForced = false;
		internal Rectangle		m_rcWorkArea = new Rectangle();

		private int				m_iDelayStartCount = 0;
		private int				m_iAutoPopCount = 0;
		internal Control		m_Control   = null;
		internal ToolTipExt		m_ToolTipExt = null;
		private Region			m_Region = null;


		public PopupToolTip()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			this.ShowInTaskbar	= false;
			this.FormBorderStyle = FormBorderStyle.None;
			this.MinimumSize = new Size(0, 0);
			this.Width = 0;
			this.Height = 0;


			m_Timer				= new Timer();
			m_Timer.Interval	= 100;

			m_Timer.Tick		+= new EventHandler(OnTimer);

			m_Timer.Start();		
			
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}

			// The timer is unhooked and stopped even when disposing is false, so no later tick
			// reaches this form.
			m_Timer.Tick -= new EventHandler(OnTimer);
			m_Timer.Stop();

			m_sToolTip = null;
			m_bShow	= false;

			base.Dispose( disposing );
		}

		internal void StartTimer()
		{
			m_Timer.Start();
		}

		private void InitWorkArea()
		{
			// With one monitor, placement is limited to the working area, which excludes taskbars;
			// with several, it is limited to the whole virtual screen.
			m_rcWorkArea = SystemInformation.WorkingArea;
			int count	 = SystemInformation.MonitorCount;
			if(count > 1)					// multi-display
			{
				m_rcWorkArea = SystemInformation.VirtualScreen;
			}
		}

		private void OnTimer(Object obj, EventArgs e)
		{
			if(m_Control.IsDisposed) return ;

			Point pt = Control.MousePosition;

			pt = m_Control.PointToClient(pt);

			Rectangle rect = m_Control.ClientRectangle;

			// While the tip is shown, the pointer leaving the client area makes m_ToolTipExt
			// remove the popup and stamps its tick count. Otherwise the check is count × 100 >
			// m_iAutoPopDelay, so a delay of 3000 needs a count of 31. The window is then
			// disposed, which also runs this class's Dispose override, and m_bForced is set so the
			// show branch is blocked.
			if(m_bShow)
			{
				if(rect.Contains(pt) == false)
				{
					m_ToolTipExt.RemovePopup();
					m_ToolTipExt.m_iTickCount = System.Environment.TickCount;
				}
				else
				{
					if(m_iAutoPopCount*100 > m_ToolTipExt.m_iAutoPopDelay*1)
					{
						base.Dispose();
						m_bForced = true;
					}
				}

				m_iAutoPopCount ++;
				return ;
			}
			
			// Before showing, a display delay of 500 shows the tip on a tick with the pointer
			// inside and the count at 5, since 500 >= 500; the count rises on every tick that
			// doesn't show the tip, wherever the pointer is.
			if (rect.Contains(pt) == true) 
			{
				if (!m_bForced) 
				{
					if(m_iDelayStartCount*100 >= m_iDisplayDelay)
					{
						ShowTip(Control.MousePosition);	
                        return;
					}
				}
			}
	
			m_iDelayStartCount ++;

		}
		internal void SetToolTipText(string sToolTip)
		{
			m_sToolTip = sToolTip;
		}
		internal void ShowIt()
		{
			ShowWindow(this.Handle.ToInt32(), SW_SHOWNOACTIVATE);
		}

		internal void SetCurrentInfo(Control ctrl, ToolTipExt tex, int iIndex, string sTip)
		{
			m_Control = ctrl;
			m_ToolTipExt = tex;
			m_iTipIndex = iIndex;
			m_sToolTip = sTip;
			// The timer and its count are restarted so the delay counts from the new control.
			m_iDelayStartCount = 0;
			m_Timer.Stop();
			m_Timer.Start();
		}

		internal void ShowTip(Point ptMouse)
		{
			m_bShow		= true;
			m_iAutoPopCount ++;
			InitWorkArea();
			if(m_sToolTip != null)
			{
				if(m_sToolTip.Length > 0)
				{
					Control topControl	=  m_Control.TopLevelControl;
					Form ctrlForm		= null;
					// Climbs from the top-level control to the first Form, which is the default
					// owner.
					while ((!(topControl is Form)) && (topControl != null)) 
					{
						topControl = topControl.Parent;
					}

					ctrlForm			= (Form)topControl;

					if(base.Owner != null)
						base.Owner.RemoveOwnedForm(this);
					
					base.Owner = null;
					int count = ctrlForm.OwnedForms.Length;
					Form formOwner = null;
					// The loop starts at the first visible form owned by that form and walks up
					// the z-order with GW_HWNDPREV while the windows are forms, keeping the last
					// visible one. The tip is then owned by the highest visible form found, so it
					// stays above it.
					if (count > 0) 
					{
						Form owned = null;
						for (int i = 0; i < count; i++) 
						{
							if (ctrlForm.OwnedForms[i] != this && ctrlForm.OwnedForms[i].Visible)
							{
								owned = ctrlForm.OwnedForms[i];
								break;
							}
						}

						while (owned != null) 
						{
							if (owned != this && owned.Visible)
								formOwner = owned;
							
							int prev = GetWindow(owned.Handle.ToInt32(),GW_HWNDPREV);
							if (prev == 0) break;
							Control test = Control.FromHandle(new IntPtr(prev));
							if (!(test is Form)) break;
							owned = (Form)test;
						}
					}
					if (formOwner == null)
						base.Owner = ctrlForm;
					else
						base.Owner = formOwner;

					Control			 ctrl	 = m_Control;
					Rectangle		 rcScreen= ctrl.RectangleToScreen(ctrl.ClientRectangle);
					this.StartPosition		= FormStartPosition.Manual;
					if(m_ToolTipExt.m_bOwnerDraw)
					{
						Region	 region		= new Region(new Rectangle(0, 0, 30, 30));
						Graphics g			= this.CreateGraphics();

						region.GetBounds(g);
						g.Dispose();
						region.Dispose();
					}
					else
					{

						ArrayList list		= GetLines(m_sToolTip);
						count				= list.Count;
						int			width   = 0;
						int			height  = 0;
						Size		size = new Size();
						for(int i = 0; i<count; i++)
						{
							string sLine = (string)list[i];
							GetTextSize(sLine,ref size);
							if(size.Width > width)
								width = size.Width;
							height += size.Height;
						}
						// Four pixels are added to both sizes to allow for the 2-pixel inset at
						// which OnPaint draws the text.
						width  += 4;
						height += 4;
				
					
						int defWidth  = width;
						int defHeight = height;
						int X = 0, Y = 0;
						 // check for balloon   
						if(m_ToolTipExt.m_bBalloon == false)
						{			
							// A plain tip goes 20 pixels below the pointer if it fits above the
							// work area bottom. If not, it goes 20 pixels above; failing that, if
							// it fits to the right, it goes to the bottom edge. Horizontally it
							// starts at the pointer, or is moved left by its width when it would
							// pass the right edge: pointer x 1900, width 100 and right edge 1920
							// give x 1800.
							if(ptMouse.Y + defHeight + MOUSEOFFSETHW < m_rcWorkArea.Bottom)
							{
								m_iSide	= 1;
								X	= ptMouse.X;
								Y	= ptMouse.Y + MOUSEOFFSETHW;
							}
							else if(ptMouse.Y - defHeight - MOUSEOFFSETHW > m_rcWorkArea.Top)
							{
								m_iSide = 3;
								X	= ptMouse.X;
								Y	= ptMouse.Y - MOUSEOFFSETHW - defHeight;
							}
							else if(ptMouse.X + defWidth + MOUSEOFFSETHW < m_rcWorkArea.Right)
							{
								m_iSide = 0;
								X	= ptMouse.X + MOUSEOFFSETHW;
								Y	= m_rcWorkArea.Bottom - defHeight;
							}
					
							if(ptMouse.X + defWidth < m_rcWorkArea.Right)
								X = ptMouse.X;
							else
								X = ptMouse.X - defWidth;
							
							// The window is moved off screen, shown without activation, and only
							// then sized and placed, so it never appears at its old spot.
							base.Left = -700;
							ShowIt();
							this.Width		= width;
							this.Height		= height;
							this.Location	= new Point(X, Y);
							return;
						}
				
						// For a balloon, the window grows by BALOONHW to hold the tail, and only
						// the body rectangle plus the tail path stay visible through the window
						// region.
						defWidth += BALOONHW;
						defHeight += BALOONHW;
						Rectangle rcBody = new Rectangle();
						rcBody.X		= 0;
						rcBody.Height	= height;
						rcBody.Width	= width;
						int iWinHeight	= defHeight;

						System.Drawing.Drawing2D.GraphicsPath path=new System.Drawing.Drawing2D.GraphicsPath();
						// Index -1 anchors the balloon to the control's bottom edge when the
						// pointer is within 30 pixels of it and the balloon fits below, or to the
						// top edge under the same rule.
						if(m_iTipIndex == -1)
						{
							if(rcScreen.Bottom - ptMouse.Y <= MOUSEDISTANCEHW 
								&& rcScreen.Bottom + defHeight < m_rcWorkArea.Bottom)
							{
								X	= rcScreen.Left + 2;
								Y	= rcScreen.Bottom;
								m_iSide = 1;
								rcBody.Y	= BALOONHW;
								int l, w;

								l = 5;
								w = 10;
								// The tail is the triangle from (l, 0) down to the body top and
								// across to l + w. Bodies narrower than 15 pixels shrink it; width
								// 12 gives l 1 and w 3.
								if((l + w) > width)
								{
									l = width/10;
									w = l*3;
								}
								path.AddLine(l, 0, l, rcBody.Y);
								path.AddLine(l, rcBody.Y, l+w, rcBody.Y);

							}
							else if(ptMouse.Y - rcScreen.Top <= MOUSEDISTANCEHW  
								&& rcScreen.Top - defHeight > m_rcWorkArea.Top)
							{
								X	= rcScreen.Left + 2;
								Y	= rcScreen.Top - defHeight;
								m_iSide = 3;
								rcBody.Y	= 0;
							}
						}
						else
						{

							// Other indexes place the balloon 30 pixels below the pointer, or
							// above it when it doesn't fit below.
							if(ptMouse.Y + defHeight + MOUSEDISTANCEHW < m_rcWorkArea.Bottom)
							{
								Y	= ptMouse.Y + MOUSEDISTANCEHW;
								m_iSide	= 1;
								rcBody.Y	= BALOONHW;
							}
							else if(ptMouse.Y - defHeight - MOUSEDISTANCEHW > m_rcWorkArea.Top)
							{
								Y	= ptMouse.Y - defHeight - MOUSEDISTANCEHW;
								m_iSide = 3;
							}
						}

						if(ptMouse.X + width < m_rcWorkArea.Right)
							X = ptMouse.X;
						else
							X = ptMouse.X - width;

						Region	 region		= new Region(rcBody);
						
						region.Union(path);

						base.Left = -32000;
						this.ShowIt();
						this.Region		= region;
						this.Width		= width;
						this.Height		= iWinHeight;
				
						this.Location	= new Point(X, Y);

					}
				}
			}

		}
		private ArrayList GetLines(string sTip)
		{
			ArrayList strs = new ArrayList();
			// Splits the text at newlines: "a\n\nb" yields "a", "" and "b", a trailing newline
			// adds no empty line, and an empty string yields no lines.
			for (int i = sTip.IndexOf("\n"); i >= 0; i = sTip.IndexOf("\n")) 
			{
				strs.Add(sTip.Substring(0, i));
				sTip = sTip.Substring(i + 1, (sTip.Length - i) - 1);
			}
			if (sTip.Length > 0) 
			{
				strs.Add(sTip);
			}
			return strs;
		}
		private void GetTextSize(string sText, ref Size size)
		{
			Graphics  g = this.CreateGraphics();
			if(g != null)
			{
				SizeF	f =  g.MeasureString(sText, this.Font);
				size.Width	= (int)f.Width;
				size.Height	= (int)f.Height;
				g.Dispose();

			}
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			if(m_sToolTip != null)
			{
				SolidBrush backBrush = new SolidBrush(SystemColors.Info);
				e.Graphics.FillRectangle(backBrush, 0, 0, this.Width, this.Height);
				backBrush.Dispose();

				backBrush	= new SolidBrush(SystemColors.InfoText);
				e.Graphics.DrawRectangle(SystemPens.InfoText, 0, 0, 
					ClientRectangle.Width - 1, ClientRectangle.Height - 1);
				int iTop = 2;
				// A balloon below the pointer has its tail at the top, so the text moves down by
				// BALOONHW.
				if(m_ToolTipExt.m_bBalloon && m_iSide == 1)
				{
					iTop += BALOONHW;
				}

				e.Graphics.DrawString(m_sToolTip, this.Font, backBrush, 2, iTop);
				backBrush.Dispose();

			}
		}

		#region Windows Form Designer generated code

		protected override void WndProc(ref Message m)
		{
			// Every mouse activation is answered with MA_NOACTIVATE, so clicking the tip doesn't
			// activate it.
			if(m.Msg == WM_MOUSEACTIVATE)
			{
				m.Result = (IntPtr)MA_NOACTIVATE;
				return ;
			}
			base.WndProc(ref m);
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(292, 273);
			this.Name = "PopupToolTip";
			this.Text = "PopupToolTip";
			this.Load += new System.EventHandler(this.PopupToolTip_Load);

		}
		#endregion

		private void PopupToolTip_Load(object sender, System.EventArgs e)
		{
		}
	}
}
