/*
 * Borderless resizable form hosting one popped-out pin bar; OnResize fits the bar inside the frame
 * border, and Dispose hands the bar back.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

using Timer = System.Windows.Forms.Timer;
namespace SOLVETOR.DockFloatNet
{
	internal class CPinPopupFrame : SizeWnd
	{
		public DockFloatControl m_pBar;
		public CPinDOCKSECTION	m_pSec;
		public Control m_hFriendWnd;
		
		public CPinPopupFrame(Control owner) : base(owner)
		{
			
		}

		
		protected override void OnPaint(PaintEventArgs e)
		{			
			base.OnPaint (e);
		}

		protected override void OnResize(EventArgs e)
		{
			base.OnResize (e);
			if( m_pBar!=null )
			{
				Rectangle rcClient = this.ClientRectangle;
				rcClient.Inflate(- CBaseFrame.m_sizeFrameBorder.Width, - CBaseFrame.m_sizeFrameBorder.Height);
				m_pBar.Bounds = rcClient;
			}
		}
		protected override void Dispose(bool disposing)
		{
			// Disposing resets the strip's hover state, hides the bar and reparents it to the dock
			// site's control.
			if( disposing )
			{
				if( m_pSec!=null )
				{
					m_pSec.Reset();
				}
				if( m_pBar!=null )
				{
					m_pBar.HideOrShow(false);
					m_pBar.SetParent(m_pBar.m_pDockSite.m_UserControl);
				}
			}
			base.Dispose (disposing);
		}

	}
}
