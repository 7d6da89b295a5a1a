using System.Drawing;
using System.Windows.Forms;

namespace SOLVETOR.DockFloatNet
{
	internal partial class CBaseSliderWnd
	{
		/// <summary>
		/// Erases the track last drawn, then draws m_rcCurrentTrack unless bRemove is set. Both
		/// are in the client space of the dock frame's control.
		/// </summary>
		internal void DrawFocusRect(bool bRemove)
		{
			Control host = m_pDockFrame.m_UserControl;
			if(!m_rcLastTrack.IsEmpty)
				ControlPaint.DrawReversibleFrame(host.RectangleToScreen(m_rcLastTrack), SystemColors.ControlDark, FrameStyle.Thick);
			m_rcLastTrack = Rectangle.Empty;
			if(!bRemove)
			{
				m_rcLastTrack = m_rcCurrentTrack;
				ControlPaint.DrawReversibleFrame(host.RectangleToScreen(m_rcLastTrack), SystemColors.ControlDark, FrameStyle.Thick);
			}
		}
	}
}
