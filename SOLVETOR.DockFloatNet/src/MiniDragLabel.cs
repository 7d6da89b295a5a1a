/*
 * Title strip of a floating mini frame: it paints a caption with a close button and turns clicks
 * into hiding, dragging or double-click handling of the docked windows. Each method reaches those
 * windows through the first dock block of the first section in m_pMiniFrame's first stack, so
 * m_pMiniFrame has to be set first. Mouse-down and double-click events are routed through the
 * DockFrame of DockFrame.baseFrame, which is handed this label.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;


namespace SOLVETOR.DockFloatNet
{
	/// <summary>
	/// Summary description for MiniDragLabel.
	/// </summary>
	internal class MiniDragLabel : DragLabel
	{
		public	CMiFrameWnd		m_pMiniFrame;

		public MiniDragLabel()
		{
			this.Size = new System.Drawing.Size(32000, DragLabel.m_iDragHW);
		}

		protected void	setMiniFrame(CMiFrameWnd pFrame)
		{
			m_pMiniFrame = pFrame;  
		}

		internal void	ProcessMiniMouseDown(MouseEventArgs e)
		{
			Point		screenPoint = new Point(e.X, e.Y);

			CDockBlock	pFirst = ((DOCKSECTION)m_pMiniFrame.m_ppDockStacks[0].m_DockSection.m_ppPtr[0]).m_pDockState;
		
			CDockBlock	pVisible;

			pVisible = pFirst.FindFirstVisible();
			
			// The first visible block's float window is the one the close button hides and the
			// drag starts on.
			this.floatWnd = pVisible.pfloatdockbar;

			Rectangle	rcClose = m_rcClose;
			// The flag is set before the close test, so it is also set when the click only hides
			// the window.
			DockFloatControl.m_iDragClickFlag = Window32AndCst.DRAGONMINI;
			if(rcClose.Contains(screenPoint))
			{
				this.floatWnd.UIHide();
				return;	
			}

			if(e.Button != MouseButtons.Left) return;
			

			// screenPoint holds label coordinates; adding the label's screen position gives the
			// screen point the drag starts from.
			Point pt = this.Location;

			if(Parent == null) return;
			pt = this.Parent.PointToScreen(pt);

			pt.X += screenPoint.X;
			pt.Y += screenPoint.Y;

			m_bPressed		= true;
			m_ptPressed.X	= e.X;
			m_ptPressed.Y	= e.Y;

			this.Capture = true;

			m_ptPreMove	= pt;

			this.floatWnd.OnNcLButtonDown(pt);
		}

		protected override void OnMouseDown(System.Windows.Forms.MouseEventArgs e)
		{
			base.OnMouseDown (e);

			if(m_pMiniFrame != null) m_pMiniFrame.ActivateDF();

			if(e.Button != MouseButtons.Left) return;

			((DockFrame)DockFrame.baseFrame.m_UserControl).ProcessMiniMouseDown(e, this);    
		}

		protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
		{
			CDockBlock  pFirst = ((DOCKSECTION)m_pMiniFrame.m_ppDockStacks[0].m_DockSection.m_ppPtr[0]).m_pDockState;					

			CArrayPtr	FloatWnds = new CArrayPtr();

			pFirst.GetWindows(FloatWnds);

			int			count = FloatWnds.GetCount();

			// The close button appears when any docked window has one.
			bool		bNeedClose = false;
			for(int i=0; i <count; i++)
			{
				DockFloatControl	pFloat = (DockFloatControl) FloatWnds.m_ppPtr[i];
				if(pFloat.HasCloseButton)
				{
					bNeedClose = true;
					break;
				}
			}

			UpdateCloseArea(true, bNeedClose, true);
			UpdatePinArea(true, false, true);

			Rectangle	rect = this.ClientRectangle;
			rect.Height	-= 1;

			paintTitleBackground(rect, e.Graphics, true);

			Rectangle rcClose= m_rcClose;

			if(rcClose.Width <= 0 || rcClose.Height <= 0)
				return ; 

			if(m_bRaised)
			{
				ControlPaint.DrawCaptionButton(e.Graphics, rcClose.X, rcClose.Y,
							rcClose.Width, rcClose.Height,
						CaptionButton.Close, ButtonState.Normal);
				return ;
			}
			ControlPaint.DrawCaptionButton(e.Graphics, rcClose.X, rcClose.Y,
				rcClose.Width, rcClose.Height, CaptionButton.Close,
				ButtonState.Pushed);
		}

		internal void	ProcessMiniDBClick()
		{
			m_bPressed = false;
			m_bMoved   = false;

			// Pressed and moved state are cleared and any running loop is cancelled before the
			// double-click acts on the windows.
			CancelLoop();

			CDockBlock	pFirst = ((DOCKSECTION)m_pMiniFrame.m_ppDockStacks[0].m_DockSection.m_ppPtr[0]).m_pDockState;					
		
			DbClickInMulti(pFirst);
		}

		protected override void OnDoubleClick(EventArgs e)
		{
			((DockFrame)DockFrame.baseFrame.m_UserControl).ProcessDBClickOnMiniArea(this);
		}
	}
}
