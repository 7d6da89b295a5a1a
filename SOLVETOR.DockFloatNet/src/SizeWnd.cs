/*
 * Borderless top-level form that draws a raised 3D border and lets the user resize it by dragging
 * that border. With the button up, OnMouseMove hit-tests the pointer against the border bands and
 * corners, setting the cursor and m_iDirection and holding capture while over an edge.
 * ProcessMouseDown sets m_bLBDown for a left press, and while it holds each move rebuilds the
 * window rectangle from the cursor and either applies it or, for a non-general mini frame, hands
 * the point to CMiFrameWnd.Stretch. OnMouseUp ends the drag and releases capture.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
namespace SOLVETOR.DockFloatNet
{
	internal class SizeWnd : Form
	{
		internal CMiFrameWnd m_MiFrameWnd;
		/// <summary>
		/// Distance in pixels from a corner along an edge within which the pointer counts as on
		/// that corner.
		/// </summary>
		public static int m_iCornerRange = 15;
		public static Rectangle m_rcLastTrack;
		public static Rectangle m_rcCurrentTrack;
		private int m_iPreX;
		private int m_iPreY;
		public bool m_bLBDown = false;
		/// <summary>
		/// One of the direction constants below, or 0 when the pointer is not on the border.
		/// </summary>
		public int m_iDirection = 0;
		public static int EAST				=		1;
		public static int SOUTH				=		2;
		public static int WEST				= 		3;
		public static int NORTH				=		4;
		public static int EASTNORTH			=		5;
		public static int EASTSOUTH			=		6;
		public static int WESTSOUTH			=		7;
		public static int WESTNORTH			=		8;
		
		/// <summary>
		/// Smallest width and height a drag may produce; west and north drags clamp by moving the
		/// origin.
		/// </summary>
		public static int m_iMiniWidth		=		(Window32AndCst.SM_CXSMICON+6)*3+Window32AndCst.SM_CXSMICON/2;
		public static int m_iMiniHeight		=		(Window32AndCst.SM_CXSMICON+6);



		public SizeWnd(Control owner)
		{
			// The cast requires owner to be a Form or null.
			Owner = (Form)owner;
			ShowInTaskbar = false;
			FormBorderStyle = FormBorderStyle.None;
			StartPosition = FormStartPosition.Manual;
			MinimumSize = new System.Drawing.Size(10,10);
			MaximizeBox = true;
		}
		internal void SetMiniFrame(CMiFrameWnd mini)
		{
			this.m_MiFrameWnd = mini;
		}
		internal void ProcessMouseDown(MouseEventArgs e)
		{
			// Without capture the last hit test left the pointer off the border, so no edge is
			// armed.
			if( !Capture ) m_iDirection = 0;
			if( e.Button != MouseButtons.Left )
			{
				m_bLBDown = false;
				Capture = false;
				return;
			}
			m_bLBDown = true;
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			if( m_MiFrameWnd!=null ) m_MiFrameWnd.ActivateDF();
			// The sentinel keeps the next move from being skipped as unchanged.
			m_iPreX = -32000;m_iPreY = -32000;
			if( e.Button != MouseButtons.Left )				return;
			((DockFrame)DockFrame.baseFrame.m_UserControl).ProcessMiniResizeMouseDown(e, this);
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			if(e.X == m_iPreX && e.Y == m_iPreY)						return;
			MSG msg = new MSG();
			// Pending WM_PAINT messages are dispatched first so the window repaints between resize
			// steps; GetMessage returning false means WM_QUIT and ends the handler.
			while(Window32AndCst.PeekMessage(ref msg, 0, Window32AndCst.WM_PAINT, Window32AndCst.WM_PAINT, Window32AndCst.PM_NOREMOVE)==true)
			{
				if(!Window32AndCst.GetMessage(ref msg, 0, Window32AndCst.WM_PAINT, Window32AndCst.WM_PAINT))
				{
					return;
				}					
				Window32AndCst.DispatchMessage(ref msg);
			}
			m_iPreX = e.X;
			m_iPreY = e.Y;
			if( m_bLBDown )
			{
				
				if( m_iDirection == 0 ) return;
				Rectangle rc = new Rectangle(0, 0, 0, 0);
				CBaseFrame.GetWindowRect(this, ref rc);
				// With no border style the client origin is the window origin, so adding Location
				// gives screen coordinates.
				Point ptScreen = new Point(e.X, e.Y);
				ptScreen.X = ptScreen.X + Location.X;
				ptScreen.Y = ptScreen.Y + Location.Y;
				int delta, deltaY, iNewSize;
				// West and north keep the opposite edge fixed: with rc.X 100, width 200 and a
				// minimum of 80, the cursor at 150 gives X 150 and width 150; at 250 the size 50
				// is too small, so X becomes 220 and width 80, right edge still 300.
				if( m_iDirection == WEST || m_iDirection == WESTNORTH || m_iDirection == WESTSOUTH )
				{
					delta = ptScreen.X - rc.X;
					iNewSize= rc.Width - delta;
					if( iNewSize < m_iMiniWidth )
					{
						rc.X = rc.Width + rc.X - m_iMiniWidth;
						rc.Width = m_iMiniWidth;
					}
					else
					{
						rc.X = ptScreen.X;
						rc.Width -= delta;
					}
				}	
				if( m_iDirection == EAST ||  m_iDirection == EASTNORTH || m_iDirection == EASTSOUTH )
				{
					// East and south only change the size; the clamps below enforce the minimum.
					delta = ptScreen.X - rc.Right;
					rc.Width += delta;
				}
				if( m_iDirection == NORTH ||  m_iDirection == EASTNORTH || m_iDirection == WESTNORTH )
				{
					deltaY = ptScreen.Y - rc.Y;
					iNewSize= rc.Height - deltaY;
					if( iNewSize < m_iMiniHeight )
					{
						rc.Y = rc.Y + rc.Height - m_iMiniHeight;
						rc.Height = m_iMiniHeight;
					}
					else
					{
						rc.Y = ptScreen.Y;
						rc.Height -= deltaY;
					}

				}
				else if( m_iDirection == SOUTH || m_iDirection == EASTSOUTH || m_iDirection == WESTSOUTH )
				{
					deltaY = ptScreen.Y - rc.Bottom;
					rc.Height += deltaY;
				}
				if( rc.Width < m_iMiniWidth ) rc.Width = m_iMiniWidth;
				if( rc.Height < m_iMiniHeight ) rc.Height= m_iMiniHeight;

				// A general mini frame is resized here; otherwise the mini frame stretches itself
				// from the screen point and rc is unused.
				if( m_MiFrameWnd!=null )
				{
					if( m_MiFrameWnd.m_bGeneral )
					{
						this.Bounds = rc;
						this.Invalidate();
					}
					else
					{
						m_MiFrameWnd.Stretch(ptScreen, m_iDirection);
					}
				}
				else
				{
					this.Bounds = rc;
				}
			}
			else
			{				
				// Capture keeps moves arriving as the pointer crosses the border; it is dropped
				// below when the pointer is inside.
				Capture = true;
				Rectangle rcClient = this.ClientRectangle;
				Size sizeBd = CBaseFrame.m_sizeFrameBorder;
				// Bands are one border thick and tested left, right, top, bottom, first match
				// winning; within m_iCornerRange of a band's ends the diagonal cursor and corner
				// direction are used.
				if(e.X < sizeBd.Width &&  e.X > 0)
				{
					if(e.Y < m_iCornerRange)
					{
						Cursor = Cursors.SizeNWSE;
						m_iDirection = WESTNORTH;						
					}
					else if(rcClient.Height - e.Y < m_iCornerRange)
					{
						
						Cursor = Cursors.SizeNESW;
						m_iDirection = WESTSOUTH;
					}
					else
					{
						Cursor = Cursors.SizeWE;	
						m_iDirection = WEST;
					}
					return;
				}
				if(e.X < rcClient.Width && e.X > (rcClient.Width - sizeBd.Width))
				{
					if(e.Y < m_iCornerRange)
					{
						Cursor = Cursors.SizeNESW;
						m_iDirection = EASTNORTH;
					}
					else if(rcClient.Height - e.Y < m_iCornerRange)
					{
						Cursor = Cursors.SizeNWSE;
						m_iDirection = EASTSOUTH;
					}
					else
					{
						Cursor = Cursors.SizeWE;	
						m_iDirection = EAST;
					}
					return;
				}
				if( e.Y < sizeBd.Height &&  e.Y > 0)
				{
					if(e.X < m_iCornerRange)
					{
						Cursor = Cursors.SizeNWSE;
						m_iDirection = WESTNORTH;
					}
					else if(rcClient.Width - e.X < m_iCornerRange)
					{
						Cursor = Cursors.SizeNESW;
						m_iDirection = EASTNORTH;
					}
					else
					{
						Cursor = Cursors.SizeNS;
						m_iDirection = NORTH;
					}
					return;
				}
				if(e.Y < rcClient.Height && e.Y > (rcClient.Height - sizeBd.Height))
				{
					if(e.X < m_iCornerRange)
					{
						Cursor = Cursors.SizeNESW;
						m_iDirection = WESTSOUTH;
					}
					else if(rcClient.Width - e.X < m_iCornerRange)
					{
						Cursor = Cursors.SizeNWSE;
						m_iDirection = EASTSOUTH;
					}
					else
					{
						Cursor = Cursors.SizeNS;
						m_iDirection = SOUTH;
					}
					return;
				}
				Cursor = Cursors.Arrow;
				m_iDirection = 0;
				if(!m_bLBDown)
				{
					Capture = false;
				}
			}
		}
		
		protected override void OnMouseUp(MouseEventArgs e)
		{
			// Only an active drag is ended; other releases leave the state alone.
			if( m_bLBDown )
			{
				Capture = false;
				m_bLBDown = false;
				m_iDirection = 0;
				Cursor = Cursors.Arrow;
			}
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			Rectangle rc = this.ClientRectangle;
			ControlPaint.DrawBorder3D(e.Graphics, 
															rc.X,
															rc.Y,
															rc.Width,
															rc.Height,
															Border3DStyle.Raised,
															Border3DSide.Left 
															| Border3DSide.Top 
															| Border3DSide.Right 
															| Border3DSide.Bottom 
															| Border3DSide.Middle );

			base.OnPaint(e);
		}
		protected override void OnResize(EventArgs e)
		{
			Size size = this.ClientSize;
			if( this.m_MiFrameWnd!=null )
			{
				// The mini frame gets the client size less one border on each side, e.g. 300x200
				// with 4-pixel borders gives 292x192.
				m_MiFrameWnd.MySizeChanged(ref CBaseFrame.m_sizeFrameBorder, 
					size.Width-2*CBaseFrame.m_sizeFrameBorder.Width,
					size.Height-2*CBaseFrame.m_sizeFrameBorder.Height);
			}
			base.OnResize(e);	
			this.Invalidate();
		}
		protected override void OnActivated(EventArgs e)
		{
			base.OnActivated(e);
		}

		protected override void Dispose(bool disposing)
		{
			// The mini frame's drag label is disposed together with this form.
			if( disposing && this.m_MiFrameWnd != null && m_MiFrameWnd.m_pMiniDragLabel != null )
			{
				
				m_MiFrameWnd.m_pMiniDragLabel.Dispose();
			}
			base.Dispose (disposing);
		}


		protected override void WndProc(ref Message m)
		{
			base.WndProc(ref m);

		}



		private void InitializeComponent()
		{
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(292, 273);
			this.Name = "SizeWnd";

		}
	}
}
