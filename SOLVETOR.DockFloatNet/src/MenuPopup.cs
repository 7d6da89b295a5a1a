/*
 * Popup window for a menu. It paints a raised 3D frame and hands sub-item drawing, mouse input and
 * key input to m_MenuItemEx. For input, it passes a Graphics created for the popup and disposes it
 * right after each call. While m_MenuItemEx is null, nothing is drawn and no input is handled.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace SOLVETOR.DockFloatNet
{
	/// <summary>
	/// Summary description for MenuPopup.
	/// </summary>
	internal class  MenuPopup : MiniPopup
	{
		internal MenuItemEx	m_MenuItemEx;
		/// <summary>
		/// Last pointer position that HandleMouseMove passed on.
		/// </summary>
		internal Point		m_pointMouse;

		public MenuPopup(Form owner) : base(owner)
		{
		}

		#region Override function
		protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
		{
			Rectangle rect = this.ClientRectangle;
			ControlPaint.DrawBorder3D(e.Graphics, rect.X, rect.Y ,rect.Width, rect.Height,
							Border3DStyle.Raised, Border3DSide.Left|Border3DSide.Right|
							Border3DSide.Top|Border3DSide.Bottom|Border3DSide.Middle);
			if(m_MenuItemEx != null)
			{
				m_MenuItemEx.DrawSubItems(e);
			}
		}
		#endregion

		internal void HandleMouseDown(int X, int Y)
		{
			if(m_MenuItemEx != null)
			{
				Graphics g = this.CreateGraphics();
				m_MenuItemEx.OnMouseDown(g, X, Y);
				g.Dispose();
			}
		}

		internal void HandleMouseMove(int X, int Y)
		{
			// A move to the same point as the previous one is dropped, so repeated move events at
			// one spot never reach m_MenuItemEx again.
			if( (X == m_pointMouse.X) && (Y == m_pointMouse.Y) )
				return ;
			m_pointMouse.X = X;
			m_pointMouse.Y = Y;
			if(m_MenuItemEx != null)
			{
				Graphics g = this.CreateGraphics();
				m_MenuItemEx.OnMouseMove(g, X, Y);
				g.Dispose();
			}
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			if( m_MenuItemEx != null )  
			{
				Graphics g = this.CreateGraphics();
				m_MenuItemEx.OnKeyDown(g, e);
				g.Dispose();
			}

			base.OnKeyDown(e);
		}
	}
}
