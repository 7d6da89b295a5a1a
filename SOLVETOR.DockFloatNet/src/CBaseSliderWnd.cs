/*
 * A slider control, defined across a partial class, that keeps its dock style, the limits for
 * tracking and the current and last track rectangles, and is left out of tab order. It never lets
 * a mouse click activate its window.
 */
using System;
using System.Drawing;
using System.Windows.Forms;


namespace SOLVETOR.DockFloatNet
{
	internal partial class CBaseSliderWnd : Control
	{
		public byte	m_btDockStyle;			// DOCK_LEFT, DOCK_TOP, DOCK_RIGHT, DOCK_BOTTOM
		public bool	m_bMinor;
		public int		m_iLimitLT;
		public int		m_iLimitRB;
		public Rectangle m_rcCurrentTrack;
		public Rectangle m_rcLastTrack;
		public bool m_bLBDown;
		public CBaseFrame m_pDockFrame;

		public CBaseSliderWnd()
		{
			m_bMinor = false;
			m_bLBDown = false;
			this.TabStop = false;
		}

		protected override void WndProc(ref Message m)
		{
			// Answering WM_MOUSEACTIVATE with MA_NOACTIVATE means a click on the slider does not
			// activate the window it sits in.
			if( m.Msg == Window32AndCst.WM_MOUSEACTIVATE )
			{
				m.Result = (IntPtr)Window32AndCst.MA_NOACTIVATE;
				return;
			}
			base.WndProc(ref m);
		}

		private int OnLButtonDown(int wParam, int lParam)
		{
			Track();

			// The button-down flag is cleared once tracking returns.
			m_bLBDown = false;

			return 0;
		}    

		private void MyMove(Point pt)
		{
			DrawFocusRect(false);
		}

		private bool Track()
		{
			return false;
		}

		public virtual void Float()
		{
		}

		public virtual void MoveTo(int iMove)
		{
		}

		internal void CancelLoop()
		{
			DrawFocusRect(true);
		}

		private void OnKey(int nChar, bool bDown)
		{
		}
	}

}
