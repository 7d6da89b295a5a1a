/*
 * Toolbar button that also carries a rectangle, exposed read-only through the Rectangle property,
 * and an associated menu item in m_Menu.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace SOLVETOR.DockFloatNet
{
	/// <summary>
	/// Summary description for ToolBarButtonEx.
	/// </summary>
	internal class ToolBarButtonEx : System.Windows.Forms.ToolBarButton
	{
		#region Define variable
		internal Rectangle		 m_rc = new Rectangle();
		internal MenuItem		 m_Menu = null;
		#endregion

		public ToolBarButtonEx()
		{
		}

		public Rectangle Rectangle
		{
			get{return m_rc;}
		}

	}
}
