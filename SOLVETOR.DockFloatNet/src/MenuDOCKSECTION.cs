/*
 * Docking section for a menu bar: before the inherited shrink runs, it stretches the first bar it
 * holds across the whole section and moves that bar to the section's origin.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
namespace SOLVETOR.DockFloatNet
{
	/// <summary>
	/// Summary description for MenuDOCKSECTION.
	/// </summary>
	internal class MenuDOCKSECTION :  ToolBarDOCKSECTION
	{
		public MenuDOCKSECTION()
		{
		}
		public override void ShrinkBlock(CBaseFrame pFrame, byte btMove, ref int iSecChange)
		{
			CArrayPtr	pBarInfo = new CArrayPtr();
			GetLocationInfo(pBarInfo, null);
			int		count;

			count = pBarInfo.GetCount();

			Rectangle		rect;
			if(count >= 1)
			{
				rect = new Rectangle();
				LocationInfo  info = (LocationInfo)pBarInfo.m_ppPtr[0];
				CBaseFrame.GetWindowRect(info.pbar, ref rect);
				// Top or bottom docking gives the bar the section's full width (m_rc.Width), and
				// side docking its full height; the other dimension stays as it was.
				if(info.pbar.m_btCurDockStyle == DockFloatControl.IDW_DOCKBAR_TOP ||
					info.pbar.m_btCurDockStyle == DockFloatControl.IDW_DOCKBAR_BOTTOM)
				{
					rect.Width = m_rc.Width;
					rect.X = 0;
					rect.Y = 0;
				}
				else
				{
					rect.Height = m_rc.Height;
						rect.X = rect.Y = 0;
				}
				info.pbar.Bounds = rect;
			}

			base.ShrinkBlock(pFrame, btMove, ref iSecChange);
		}
	}
}
