using System;
using System.Drawing;
using System.Windows.Forms;

namespace SOLVETOR.DockFloatNet
{
	/// <summary>
	/// Tips for rectangles of one control, each known by its index. Resting the mouse on a
	/// rectangle shows its tip in a PopupToolTip; leaving the rectangle removes it.
	/// </summary>
	internal class ToolTipExt
	{
		internal bool m_bBalloon = false;
		internal bool m_bOwnerDraw = false;
		internal int m_iAutoPopDelay = 5000;
		/// <summary>
		/// When the last tip was removed; a tip that follows within the initial delay shows at
		/// once.
		/// </summary>
		internal int m_iTickCount = 0;
		private int m_iInitialDelay = 500;

		private Control m_Control = null;
		private CArrayPtr m_Tips = new CArrayPtr();
		private PopupToolTip m_Popup = null;

		private class TipInfo
		{
			public int m_iIndex;
			public Rectangle m_rc;
			public string m_sText;
		}

		public ToolTipExt()
		{
		}

		internal void SetToolTip(Control ctrl, int iIndex, Rectangle rc, string sText)
		{
			if(m_Control != ctrl)
			{
				if(m_Control != null)
				{
					m_Control.MouseMove -= new MouseEventHandler(OnMouseMove);
					m_Control.MouseLeave -= new EventHandler(OnMouseLeave);
				}
				RemovePopup();
				m_Tips.Reset();
				m_Control = ctrl;
				m_Control.MouseMove += new MouseEventHandler(OnMouseMove);
				m_Control.MouseLeave += new EventHandler(OnMouseLeave);
			}
			TipInfo tip = null;
			for(int i = 0; i < m_Tips.GetCount(); i++)
			{
				if(((TipInfo)m_Tips.m_ppPtr[i]).m_iIndex == iIndex)
					tip = (TipInfo)m_Tips.m_ppPtr[i];
			}
			if(tip == null)
			{
				tip = new TipInfo();
				tip.m_iIndex = iIndex;
				m_Tips.AddTail(tip);
			}
			tip.m_rc = rc;
			tip.m_sText = sText;
		}

		private void OnMouseMove(object sender, MouseEventArgs e)
		{
			TipInfo hit = null;
			for(int i = 0; i < m_Tips.GetCount(); i++)
			{
				TipInfo tip = (TipInfo)m_Tips.m_ppPtr[i];
				if(tip.m_rc.Width > 0 && tip.m_rc.Height > 0 && tip.m_rc.Contains(e.X, e.Y))
					hit = tip;
			}
			if(m_Popup != null && !m_Popup.IsDisposed && hit != null && m_Popup.m_iTipIndex == hit.m_iIndex)
				return;
			RemovePopup();
			if(hit == null)
				return;
			m_Popup = new PopupToolTip();
			if(Environment.TickCount - m_iTickCount > m_iInitialDelay)
				m_Popup.m_iDisplayDelay = m_iInitialDelay;
			m_Popup.SetCurrentInfo(m_Control, this, hit.m_iIndex, hit.m_sText);
		}

		private void OnMouseLeave(object sender, EventArgs e)
		{
			RemovePopup();
		}

		internal void RemovePopup()
		{
			if(m_Popup != null)
			{
				if(m_Popup.m_bShow)
					m_iTickCount = Environment.TickCount;
				m_Popup.Dispose();
				m_Popup = null;
			}
		}
	}
}
