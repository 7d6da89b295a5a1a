/*
 * Panel that paints tabs for the bars pinned to one side of the frame. Each tab's span and text
 * come from m_pPinSection.m_PinBarList, and the side comes from its slider window's dock style;
 * mouse moves go to m_pPinSection. Each tab gets a border open toward the panel's inner edge, a
 * fill, its text and the bar's icon, with the text rotated on the left and right sides.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace SOLVETOR.DockFloatNet
{
	/// <summary>
	/// Summary description for PinSectionPanel.
	/// </summary>
	internal class PinSectionPanel : System.Windows.Forms.Panel
	{
		public PinSectionPanel()
		{
		}
		public CPinDOCKSECTION	m_pPinSection;

		protected override void OnMouseMove( MouseEventArgs e)
		{
			m_pPinSection.OnMouseMove(new Point(e.X, e.Y));

		}

		protected override void OnPaint(PaintEventArgs e)
		{
			int		iDockStyle;
			int		count;

			iDockStyle	= m_pPinSection.m_pSliderWnd.m_btDockStyle;
			count	= m_pPinSection.m_PinBarList.GetCount();

			CTabPosText		pPos;
			Rectangle		rc = new Rectangle();
			Rectangle		rcClient = new Rectangle();
			Size			size = new Size();

			rcClient = this.ClientRectangle;
			SolidBrush m_bshFill = new SolidBrush(SystemColors.Window);
			e.Graphics.FillRectangle(m_bshFill,rcClient.X,rcClient.Y, rcClient.Width, rcClient.Height);
			m_bshFill.Dispose();
 			
			m_bshFill = new SolidBrush(SystemColors.Control);	
			Pen m_penBorder = new Pen(SystemColors.ControlDark,1);
			int iTextX, iTextY;
			SolidBrush textBrush = new SolidBrush(SystemColors.ControlText);
			for(int i =0; i< count; i++)
			{
				
				pPos = (CTabPosText) m_pPinSection.m_PinBarList.m_ppPtr[i];
				CBaseFrame.GetTextSize(this,CBaseFrame.m_MenuFont,pPos.m_sText,ref size);
				// Top and bottom tabs run across from m_iBegin to m_iEnd; begin 10 and end 80 give
				// x 10 and width 70.
				if(iDockStyle == DockFloatControl.IDW_DOCKBAR_TOP || iDockStyle == DockFloatControl.IDW_DOCKBAR_BOTTOM)
				{
					rc.X		= pPos.m_iBegin;
					rc.Width		= pPos.m_iEnd - rc.X;		

					// A top tab runs from y 0 to 3 pixels above the panel bottom, with no top
					// line; a bottom tab starts at y 1, has no bottom line and is filled from y 2
					// so its top line stays visible.
					if(iDockStyle == DockFloatControl.IDW_DOCKBAR_TOP)
					{
						rc.Y			= 0;
						rc.Height		= rcClient.Bottom - 3 - rc.Y;

						e.Graphics.DrawLine(m_penBorder,new Point(rc.X,rc.Y),new Point(rc.X,rc.Bottom));
						e.Graphics.DrawLine(m_penBorder,new Point(rc.X,rc.Bottom),new Point(rc.Right ,rc.Bottom));
						e.Graphics.DrawLine(m_penBorder,new Point(rc.Right ,rc.Bottom),new Point(rc.Right,rc.Y));
					}
					else
					{
						rc.Y			= 1;
						rc.Height		= rcClient.Bottom - rc.Y;
						
						e.Graphics.DrawLine(m_penBorder,new Point(rc.X,rc.Bottom),new Point(rc.X,rc.Top));
						e.Graphics.DrawLine(m_penBorder,new Point(rc.X,rc.Top),new Point(rc.Right ,rc.Top));
						e.Graphics.DrawLine(m_penBorder,new Point(rc.Right ,rc.Y),new Point(rc.Right,rc.Bottom));
						rc.Y		= 2;
					}
					// The fill starts 2 pixels in so it doesn't cover the left line.
					rc.X += 2;
					rc.Width -=2;
					e.Graphics.FillRectangle(m_bshFill,rc);
					iTextX = rc.Right - 18;
					iTextY = rc.Top + 2;

					e.Graphics.DrawString(pPos.m_sText,CBaseFrame.m_MiniFont,
						textBrush,rc.Left,rc.Top + 2);
				}
				else
				{
					Font	f=new Font("Arial", CBaseFrame.m_MenuFont.Size);
					GraphicsState	gs;
					rc.Y		= pPos.m_iBegin;
					rc.Height	= pPos.m_iEnd - rc.Y;
					if(iDockStyle == DockFloatControl.IDW_DOCKBAR_LEFT)
					{
						rc.X			= 0;
						rc.Width		= rcClient.Right - 3  -rc.X;
						e.Graphics.DrawLine(m_penBorder,new Point(rc.X,rc.Y),new Point(rc.Right ,rc.Y));
						e.Graphics.DrawLine(m_penBorder,new Point(rc.Right ,rc.Y),new Point(rc.Right ,rc.Bottom));
						e.Graphics.DrawLine(m_penBorder,new Point(rc.Right ,rc.Bottom),new Point(rc.X,rc.Bottom));
					}
					else
					{
						rc.X			= 1;
						rc.Width		= rcClient.Right - rc.X;
						
						e.Graphics.DrawLine(m_penBorder,new Point(rc.Right,rc.Y),new Point(rc.X ,rc.Y));
						e.Graphics.DrawLine(m_penBorder,new Point(rc.X,rc.Y),new Point(rc.X ,rc.Bottom));
						e.Graphics.DrawLine(m_penBorder,new Point(rc.X ,rc.Bottom),new Point(rc.Right ,rc.Bottom));
						rc.X			= 2;
						rc.Width		= rcClient.Right - rc.X;
					}
					rc.Y++;
					rc.Height -= 1;
					e.Graphics.FillRectangle(m_bshFill,rc);
					iTextX = rc.Left + 2;
					iTextY = rc.Bottom - 18;

	
					// Rotating by 90 degrees makes the text run downward, and the PINSECTIONWH
					// translation brings it back into the panel. rc's axes are swapped to match,
					// so the text starts at the tab's begin and is centred across it; a
					// 22-pixel-wide tab and 14-pixel-high text give an offset of 4.
					gs = e.Graphics.Save();
					e.Graphics.RotateTransform(90);
					e.Graphics.TranslateTransform(0, -(float)CBaseFrame.PINSECTIONWH);
					int width;
					width = rc.Width;
					rc.X	= rc.Y;
					rc.Width = rc.Height;
					rc.Y	= 0;
					rc.Height	= width;
					e.Graphics.DrawString(pPos.m_sText, f, textBrush,
						rc.Left, rc.Top + (rc.Height -  size.Height)/2);
					e.Graphics.Restore(gs);
					f.Dispose();

				}
				// The icon goes near the right end of horizontal tabs and near the bottom of
				// vertical ones.
				Icon icon = pPos.m_pBar.m_Icon;
				if(icon != null)
				{
					e.Graphics.DrawIcon(icon,new Rectangle(iTextX,iTextY,Window32AndCst.ICONSIZE,Window32AndCst.ICONSIZE));
				}
			}
			if(m_penBorder != null)
				m_penBorder.Dispose();
			if(m_bshFill != null)
				m_bshFill.Dispose();
			textBrush.Dispose();
		}
	}

}
