/*
 * Borderless owned popup windows that appear without taking activation away from their owner.
 * MiniPopup refuses mouse activation unless m_bNeedActive is set, and it shows itself with
 * SW_SHOWNOACTIVATE. ExpandPopup adds a padded frame that it paints itself, leaving an opening on
 * the edge that meets its CustomButton. When a screen point falls outside it, ExpandPopup hands
 * the closing of the popup back to that button.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Resources;

namespace SOLVETOR.DockFloatNet
{
	/// <summary>
	/// Summary description for MiniPopup.
	/// </summary>
	internal class MiniPopup : Form
	{
		#region Variable
		/// <summary>
		/// While false, a click on the popup does not activate it, so the owner keeps activation;
		/// set it to true to let clicks activate the popup as usual.
		/// </summary>
		internal bool m_bNeedActive = false;
		#endregion

		#region Constructor and main method
		public MiniPopup(System.Windows.Forms.Form owner)
		{
			this.ShowInTaskbar = false;
			this.FormBorderStyle = FormBorderStyle.None;
			this.StartPosition = FormStartPosition.Manual;
			this.MinimumSize = new Size(10,10);
			this.Owner = owner;		// Not valid until Win98,NT4.0
		}

		protected override void WndProc(ref Message m)
		{
			// Answering MA_NOACTIVATE and returning without calling the base procedure is what
			// keeps the click from activating this window.
			if( m.Msg == Window32AndCst.WM_MOUSEACTIVATE )
			{
				if( !m_bNeedActive )
				{
					m.Result = (IntPtr)Window32AndCst.MA_NOACTIVATE;
					return;
				}
			}
			base.WndProc (ref m);
		}
		internal void ShowIt()
		{
			// Form.Show would activate the window and take focus from the owner; SW_SHOWNOACTIVATE
			// makes it visible without doing so.
			Window32AndCst.ShowWindow(base.Handle.ToInt32(), Window32AndCst.SW_SHOWNOACTIVATE);
		}
		private void InitializeComponent()
		{
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(292, 273);
			this.Name = "MiniPopup";
			this.Load += new System.EventHandler(this.MiniPopup_Load);
		}
		private void MiniPopup_Load(object sender, System.EventArgs e)
		{}
		#endregion
	}

	/// <summary>
	/// Summary description for ExpandPopup.
	/// </summary>
	internal class ExpandPopup : MiniPopup
	{
		#region Variable
		internal byte m_btDockStyle;
		internal CustomButton m_CustButton=null;
		#endregion

		#region Constructor and main method
		public ExpandPopup(System.Windows.Forms.Form owner) : base(owner)
		{
			// The 2-pixel padding keeps docked child controls off the 1-pixel border that OnPaint
			// draws along every edge.
			this.DockPadding.Left = 2;
			this.DockPadding.Top = 2;
			this.DockPadding.Right = 2;
			this.DockPadding.Bottom = 2;
		}

		/// <summary>
		/// pt is a screen point, so the client area is mapped to screen before the test; a point on
		/// the popup keeps it open, and any other point closes it through the button.
		/// </summary>
		internal void CheckDestroyPopup(Control ctrlCurent, Point pt)
		{
			Rectangle rc = this.ClientRectangle;
			rc = this.RectangleToScreen(rc);
			if( !(rc.Contains(pt)) )
			{
				DestroyPopup();
			}
		}
		internal void DestroyPopup()
		{
			if( m_CustButton != null)
			{	
				// Destroy popup
				m_CustButton.DestroyPopup();
			}
		}
		protected  override void OnPaint( PaintEventArgs e)
		{
			base.OnPaint(e);
			Graphics g = e.Graphics;
			Pen pen = SystemPens.ControlText;
			int iSelfWidth = this.Width;
			int iSelfHeight = this.Height;
			Rectangle rc = new Rectangle();
			// The button rectangle is treated as screen coordinates and mapped into this popup's
			// client space, so the opening can be lined up with the button.
			CBaseFrame.GetWindowRect(m_CustButton, ref rc);
			rc = this.RectangleToClient(rc);
			if( m_btDockStyle==DockFloatControl.IDW_DOCKBAR_TOP ||
				m_btDockStyle==DockFloatControl.IDW_DOCKBAR_BOTTOM )
			{
				// If the popup reaches below the button's bottom, the button is on the top edge,
				// so the top line is drawn in two parts that skip from rc.Right minus
				// m_iRealButtonHW to rc.Right-2; otherwise the bottom line is split in the same
				// way.
				if( iSelfHeight > rc.Bottom )
				{
					g.DrawLine(pen, 0, 0, rc.Right-DockFloatToolMenuBar.m_iRealButtonHW, 0);
					g.DrawLine(pen, rc.Right-2, 0, iSelfWidth, 0);
					g.DrawLine(pen, 0, iSelfHeight-1, iSelfWidth-1, iSelfHeight-1);
				}
				else
				{
					g.DrawLine(pen, 0, iSelfHeight-1, 
						rc.Right-DockFloatToolMenuBar.m_iRealButtonHW, iSelfHeight-1);
					g.DrawLine(pen, rc.Right-2, iSelfHeight-1, iSelfWidth, iSelfHeight-1);
					g.DrawLine(pen, 0, 0, iSelfWidth-1, 0);
				}
				g.DrawLine(pen, 0, 0, 0, iSelfHeight);
				g.DrawLine(pen, iSelfWidth-1, 0, iSelfWidth-1, iSelfHeight-1);
			}
			else
			{
				// Side docking uses the same opening: it is cut into the left edge when the popup
				// extends to the right of the button, and into the right edge otherwise.
				if( iSelfWidth > rc.Right )
				{
					g.DrawLine(pen, 0, 0, 0, rc.Bottom-DockFloatToolMenuBar.m_iRealButtonHW);
					g.DrawLine(pen, 0, rc.Bottom-2, 0, iSelfHeight);
					g.DrawLine(pen, iSelfWidth-1, 0, iSelfWidth-1, iSelfHeight-1);
				}
				else
				{
					g.DrawLine(pen, iSelfWidth-1, 0, iSelfWidth-1, 
						rc.Bottom-DockFloatToolMenuBar.m_iRealButtonHW);
					g.DrawLine(pen, iSelfWidth-1, rc.Bottom-2, iSelfWidth-1, iSelfHeight);
					g.DrawLine(pen, 0, 0, 0, iSelfHeight-1);
				}
				g.DrawLine(pen, 0, 0, iSelfWidth-1, 0);
				g.DrawLine(pen, 0, iSelfHeight-1, iSelfWidth-1, iSelfHeight-1);
			}
			return;
		}

		internal void ShowIt(Rectangle rcParent, Size mySelf, byte iDockStyle)
		{
			// Only the top-left corner of rcParent is used; the size comes from mySelf.
			this.Bounds = new Rectangle(rcParent.Left, rcParent.Top, mySelf.Width, mySelf.Height);
			this.ShowIt();
			return;
		}
		#endregion
	}
}
