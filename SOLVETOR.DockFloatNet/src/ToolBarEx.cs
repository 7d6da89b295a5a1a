using System;
using System.Drawing;
using System.Windows.Forms;

namespace SOLVETOR.DockFloatNet
{
	/// <summary>
	/// A ToolBar that also hosts controls: each hosted control gets a button of its own, and the
	/// control is kept over that button.
	/// </summary>
	public class ToolBarEx : ToolBar
	{
		private CArrayPtr m_CtrlButtonMaps = new CArrayPtr();
		private DockFloatToolBar m_DFBar = null;

		public ToolBarEx()
		{
			AutoSize = false;
		}

		/// <summary>
		/// A bar that fills its panel keeps the panel's size. The ToolBar also sizes itself to its
		/// rows after each layout; letting both win would resize it without end. Where the ToolBar
		/// sets its buttons in from its edges, the bar reaches out by that much past each edge of
		/// the panel, so that its buttons fill the panel as the dock bar's sizes count them.
		/// </summary>
		protected override void SetBoundsCore(int x, int y, int width, int height, BoundsSpecified specified)
		{
			if(Dock == DockStyle.Fill && Parent != null)
			{
				Point ptIndent = Point.Empty;
				foreach(ToolBarButton button in Buttons)
				{
					if(button.Visible && button.Rectangle.Width > 0)
					{
						ptIndent = button.Rectangle.Location;
						break;
					}
				}
				x = -ptIndent.X;
				y = -ptIndent.Y;
				width = Parent.ClientSize.Width + 2 * ptIndent.X;
				height = Parent.ClientSize.Height + 2 * ptIndent.Y;
			}
			base.SetBoundsCore(x, y, width, height, specified);
			// The buttons are laid out anew for the new size only after the bar's own layout.
			RepositionControls();
		}

		/// <summary>
		/// Appends a button that stands for the control, unless the control is on the bar
		/// already; the bar is laid out again.
		/// </summary>
		public void Add(Control ctrl)
		{
			for(int i = 0; i < m_CtrlButtonMaps.GetCount(); i++)
			{
				if(((CtrlButtonMap)m_CtrlButtonMaps.m_ppPtr[i]).ctrl == ctrl)
					return;
			}
			Add(ctrl, new ToolBarButton());
			if(m_DFBar != null)
				m_DFBar.Relayout();
		}

		internal void Add(Control ctrl, ToolBarButton button)
		{
			CtrlButtonMap map = new CtrlButtonMap();
			map.ctrl = ctrl;
			map.button = button;
			button.Style = (ToolBarButtonStyle)ButtonsInfo.PLACEHOLDER;
			m_CtrlButtonMaps.AddTail(map);
			Add(button);
			ctrl.Parent = this;
			RepositionControls();
		}

		internal void Add(ToolBarButton button)
		{
			Buttons.Add(button);
		}

		/// <summary>
		/// Takes the control and its button off the bar.
		/// </summary>
		public void Remove(Control ctrl)
		{
			for(int i = 0; i < m_CtrlButtonMaps.GetCount(); i++)
			{
				CtrlButtonMap map = (CtrlButtonMap)m_CtrlButtonMaps.m_ppPtr[i];
				if(map.ctrl == ctrl)
				{
					m_CtrlButtonMaps.RemoveAt(i);
					Buttons.Remove(map.button);
					if(ctrl.Parent == this)
						ctrl.Parent = null;
					RepositionControls();
					if(m_DFBar != null)
						m_DFBar.Relayout();
					return;
				}
			}
		}

		internal Control GetMapControl(ToolBarButton button)
		{
			for(int i = 0; i < m_CtrlButtonMaps.GetCount(); i++)
			{
				CtrlButtonMap map = (CtrlButtonMap)m_CtrlButtonMaps.m_ppPtr[i];
				if(map.button == button)
					return map.ctrl;
			}
			return null;
		}

		/// <summary>
		/// The width of a button's place on the bar: a hosted control's place is as wide as the
		/// control, however wide the ToolBar makes its button.
		/// </summary>
		internal static int GetPlaceWidth(ToolBarButton button)
		{
			Control ctrl = button.Parent is ToolBarEx ? ((ToolBarEx)button.Parent).GetMapControl(button) : null;
			return ctrl != null ? ctrl.Width : button.Rectangle.Width;
		}

		/// <summary>
		/// Puts each control at its button's place, centred across the bar; a control whose button
		/// is hidden is hidden too.
		/// </summary>
		internal void RepositionControls()
		{
			for(int i = 0; i < m_CtrlButtonMaps.GetCount(); i++)
			{
				CtrlButtonMap map = (CtrlButtonMap)m_CtrlButtonMaps.m_ppPtr[i];
				if(map.ctrl.Parent != this)
					continue;
				Rectangle rc = map.button.Rectangle;
				Point pt = new Point(rc.Left, rc.Top + (rc.Height - map.ctrl.Height) / 2);
				map.ctrl.Visible = map.button.Visible;
				// Moving a control lays the bar out again, so only a real move is made.
				if(map.ctrl.Location != pt)
					map.ctrl.Location = pt;
			}
		}

		protected override void OnLayout(LayoutEventArgs levent)
		{
			base.OnLayout(levent);
			RepositionControls();
		}

		/// <summary>
		/// The buttons keep the size they have when the bar goes on a dock bar, fixed, so that
		/// showing a hidden button later gives every button that same size again.
		/// </summary>
		internal void SetDFBar(DockFloatToolBar bar)
		{
			m_DFBar = bar;
			ButtonSize = ButtonSize;
		}

		/// <summary>
		/// Raises ButtonClick for a button clicked on the overflow popup's copy of this bar.
		/// </summary>
		internal void fireEvent(object sender, ToolBarButtonClickEventArgs e)
		{
			OnButtonClick(e);
		}
	}
}
