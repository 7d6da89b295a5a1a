/*
 * Component holding a private rectangle and a parent control, with a public OnPaint that draws
 * nothing on the Graphics it is given.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.Windows.Forms;

namespace SOLVETOR.DockFloatNet
{
	/// <summary>
	/// Summary description for TButton.
	/// </summary>
	internal class TButton : System.ComponentModel.Component
	{
		#region define variable
		private Rectangle		m_rc = new Rectangle();
		private Control			m_Parent = null;
		#endregion

		public TButton()
		{
		}

		public void OnPaint(Graphics g)
		{

		}
 
	}
}
