using System.Windows.Forms;

namespace SOLVETOR.DockFloatNet
{
	/// <summary>
	/// Summary description for CtrlButtonMap.
	/// </summary>
	internal class CtrlButtonMap
	{
		
		/// <summary>
		/// Pairs a control with the toolbar button that stands for it.
		/// </summary>
		public	Control			ctrl;
		public	ToolBarButton	button;
		public CtrlButtonMap()
		{
		}
	}
}
