/*
 * Grip label of a toolbar: it draws a caption bar when the toolbar floats, a handle when it is
 * docked, and the close button in both cases. It draws nothing when there is no float window or
 * dock site.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace SOLVETOR.DockFloatNet
{
	/// <summary>
	/// Summary description for ToolBarDragLabel.
	/// </summary>
	internal class ToolBarDragLabel : DragLabel
	{
		public ToolBarDragLabel()
		{
		}


		protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
		{
			if(floatWnd == null || floatWnd.m_pDockSite == null)return ;
			Rectangle rect = this.ClientRectangle;
			if(floatWnd.m_bFloating)
			{
				rect.Height -= 1;
				paintTitleBackground(rect, e.Graphics, true);
				string str = floatWnd.Text;
				// The caption is the window text with " Demo" appended, shortened to fit the label
				// width minus two mini caption button widths before it is drawn in the system menu
				// font.
				str += " Demo";

				SolidBrush brush = new SolidBrush(SystemColors.ActiveCaptionText);
				Size size = new Size();
				CBaseFrame.GetTextSize(this, CBaseFrame.m_MenuFont, str, ref size);
				string strCap = CBaseFrame.ShrinkText(this, CBaseFrame.m_MenuFont, str,
					rect.Width - 2*Window32AndCst.MINI_CAPTION_HW, size.Width,2,0);
				e.Graphics.DrawString(strCap, System.Windows.Forms.SystemInformation.MenuFont,
					brush,(RectangleF) rect);
				brush.Dispose();
			}
			else
			{
				Rectangle rc = rect;
				if(floatWnd.m_btCurDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT||
					floatWnd.m_btCurDockStyle == DockFloatControl.IDW_DOCKBAR_RIGHT)
				{
					rc.Width = rc.Right - rc.Left;
					drawHandle(e.Graphics, rc,2);
				}
				else
					drawHandle(e.Graphics, rc, 2);
			}
			DrawCloseButton(e.Graphics);						
		}
	}
}
