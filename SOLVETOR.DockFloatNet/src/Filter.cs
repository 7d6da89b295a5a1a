/*
 * An application message filter that passes key messages to m_baseFrame and lets its result decide
 * whether they are swallowed. On a left-button press or release it finds the managed control for
 * the message and forwards it to the frame's mouse handlers. A press first lets any open expand
 * popup check whether to close. Mouse messages are never swallowed.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace SOLVETOR.DockFloatNet
{
	internal class Filter : IMessageFilter
	{
		public CBaseFrame m_baseFrame;
		public bool PreFilterMessage(ref Message m)
		{
			int msg = m.Msg;
			if (msg == Window32AndCst.WM_KEYUP || msg == Window32AndCst.WM_SYSKEYDOWN || msg == Window32AndCst.WM_KEYDOWN)
			{
				return m_baseFrame.HandleKeyInputFilter(ref m);
			}
			else if (m.Msg == Window32AndCst.WM_LBUTTONDOWN || m.Msg == Window32AndCst.WM_NCLBUTTONDOWN)
			{
				// Cursor.Position gives screen coordinates at the moment the filter runs.
				Point pt = Cursor.Position;
				// FromHandle finds no control for native child windows, so the loop climbs
				// GetParent until a managed ancestor turns up or the top is reached; ctl may still
				// be null.
				Control ctl = Control.FromHandle(m.HWnd);
				if (ctl == null)
				{
					int hWnd;
					for (hWnd = Window32AndCst.GetParent((int)m.HWnd); hWnd != 0; hWnd = Window32AndCst.GetParent(hWnd))
					{
						ctl = Control.FromHandle(new IntPtr(hWnd));
						if (ctl != null)
							break;
					}
				}
				if (CustomButton.m_ExpandPopup != null)
				{
					CustomButton.m_ExpandPopup.CheckDestroyPopup(ctl, pt);
				}
			    
				m_baseFrame.HandleMouseInputFilter(0, m.Msg, 0, ref pt, ctl);
				m_baseFrame.HandleMouseUp(ctl, true);
			}
			else if (m.Msg == Window32AndCst.WM_LBUTTONUP)
			{
				Control ctl = Control.FromHandle(m.HWnd);
				if (ctl == null)
				{
					int hWnd;
					for (hWnd = Window32AndCst.GetParent((int)m.HWnd); hWnd != 0; hWnd = Window32AndCst.GetParent(hWnd))
					{
						ctl = Control.FromHandle(new IntPtr(hWnd));
						if (ctl != null)
							break;
					}
				}
				
				m_baseFrame.HandleMouseUp(ctl, false);
			}
			// Returning false lets the mouse messages continue to their target.
			return false;
		}
	}
}
