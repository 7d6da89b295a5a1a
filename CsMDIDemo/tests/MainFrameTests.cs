/*
 * Exercises the MDI demo's MainFrame end to end. Each test runs its body through Gui.Run with a
 * directory from Gui.NewDir, starts a frame with Gui.Start, and acts on it by clicking menu items,
 * pressing the Testing panel's buttons or dragging a tool bar. It then checks dock styles, bounds,
 * visibility and menu check marks on private fields read by name. Every test closes its frame at
 * the end, which makes OnClosing write the layout file, and the last test depends on the next
 * start reading that file back. Test collections run one after another, as the assembly attribute
 * below sets.
 */
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using MDIDemo;
using SOLVETOR.DockFloatNet;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DockFloatTests
{
	/// <summary>
	/// The C# MDI demo's jobs, driven through MainFrame's menu items, the Testing panel's buttons
	/// and the tool bars' drag handles.
	/// </summary>
	public class MainFrameTests
	{
		/// <summary>
		/// Reads a panel field by name and casts it, so a name that holds something other than a
		/// DockFloatControl fails at the cast.
		/// </summary>
		private static DockFloatControl Panel(MainFrame f, string name)
		{
			return (DockFloatControl)Gui.Field(f, name);
		}

		/// <summary>
		/// Drags a bar by its handle toward a screen point, in steps, and lets go as soon as the
		/// bar shows docked as wanted, as a user would.
		/// </summary>
		private static void DragBar(DockFloatControl bar, Point target, DockFloat wanted)
		{
			// The drag handle is found by type name alone. If several children match, the last one
			// wins; if none does, label stays null and PointToScreen throws
			// NullReferenceException.
			Control label = null;
			foreach(Control c in bar.Controls)
			{
				if(c.GetType().Name.EndsWith("DragLabel"))
					label = c;
			}
			Point start = label.PointToScreen(new Point(5, 5));
			// Pressing at client point (5,5) starts the drag from the same spot whose screen
			// position was stored in start.
			Gui.Mouse(label, "OnMouseDown", 5, 5);
			Point p = new Point(5, 5);
			// The loop stops as soon as the bar reports the wanted style, so the bar is released
			// at the first point that docks it. If the style never changes, the bar is released at
			// the target after ten steps.
			for(int i = 1; i <= 10 && bar.DockFloatStyle != wanted; i++)
			{
				// Each step moves a further tenth of the way, using integer division. From start
				// (100,50) to target (300,250), step 3 lands at (160,110) before that point is
				// converted back to the label's client coordinates.
				p = label.PointToClient(new Point(start.X + (target.X - start.X) * i / 10, start.Y + (target.Y - start.Y) * i / 10));
				Gui.Mouse(label, "OnMouseMove", p.X, p.Y);
			}
			Gui.Mouse(label, "OnMouseUp", p.X, p.Y);
		}

		[Fact]
		public void StartsWithToolBarsAndSevenPanels()
		{
			Gui.Run(Gui.NewDir(), () =>
			{
				MainFrame f = Gui.Start<MainFrame>();
				Assert.True(f.IsMdiContainer);
				// These are the position and size Form1_Load sets after the saved layout is read.
				Assert.Equal(new Rectangle(40, 100, 760, 500), f.Bounds);
				DockFloatToolBar bar1 = (DockFloatToolBar)Gui.Field(f, "m_DFBar1"), bar2 = (DockFloatToolBar)Gui.Field(f, "m_DFBar2");
				Assert.Equal(DockFloat.DOCK_TOP, bar1.DockFloatStyle);
				Assert.Equal(DockFloat.DOCK_TOP, bar2.DockFloatStyle);
				// CreateToolBar1 hides the fourth button, so it starts hidden.
				Assert.False(bar1.ToolBar.Buttons[3].Visible);
				Assert.Same(bar2.ToolBar, ((ComboBox)Gui.Field(f, "m_ComboBox")).Parent);
				Assert.Equal(DockFloat.DOCK_RIGHT, Panel(f, "m_DFTesting").DockFloatStyle);
				Assert.Equal(DockFloat.DOCK_TOP, Panel(f, "m_DFProject").DockFloatStyle);
				Assert.Equal(PinType.PINDOWN, Panel(f, "m_DFBrowser").PinStyle);
				Assert.Equal(240, Panel(f, "m_DFBrowser").Width);
				DockFloatControl debug = Panel(f, "m_DFDebug"), property = Panel(f, "m_DFProperty");
				// Property is a DOCK_TAB panel referenced to Debug, yet its style reads DOCK_LEFT.
				// The two share one place, so their bounds match and only Property shows.
				Assert.Equal(DockFloat.DOCK_LEFT, property.DockFloatStyle);
				Assert.True(property.Visible && !debug.Visible);
				Assert.Equal(debug.Bounds, property.Bounds);
				DockFloatControl code = Panel(f, "m_DFCode"), watch = Panel(f, "m_DFWatch");
				// Code is a DOCK_TAB panel with no reference and Watch is tabbed onto it, so the
				// two share one parent and Watch's style reads Floating.
				Assert.Equal(DockFloat.Floating, watch.DockFloatStyle);
				Assert.Same(code.Parent, watch.Parent);
				Assert.NotNull(Panel(f, "m_DFProject").Icon);
				f.Close();
			});
		}

		[Fact]
		public void ViewMenuHidesAndShowsEachPanel()
		{
			Gui.Run(Gui.NewDir(), () =>
			{
				MainFrame f = Gui.Start<MainFrame>();
				string[,] items = { { "viewBrowserMenu", "m_DFBrowser" }, { "viewDebugMenu", "m_DFDebug" },
					{ "viewProjectMenu", "m_DFProject" }, { "viewPropertyMenu", "m_DFProperty" },
					{ "viewWatchMenu", "m_DFWatch" }, { "viewTestingMenu", "m_DFTesting" }, { "viewCodeMenu", "m_DFCode" } };
				// Each row pairs a menu field with its panel. The first click must flip both the
				// panel and its check mark, and the second must restore both, so the Shown and
				// Hidden handlers are checked along with the click handlers.
				for(int i = 0; i < items.GetLength(0); i++)
				{
					DockFloatControl panel = Panel(f, items[i, 1]);
					bool shown = panel.Visible;
					MenuItem item = Gui.Click(f, items[i, 0]);
					Assert.Equal(!shown, panel.Visible);
					Assert.Equal(!shown, item.Checked);
					Gui.Click(f, items[i, 0]);
					Assert.Equal(shown, panel.Visible);
					Assert.Equal(shown, item.Checked);
				}
				f.Close();
			});
		}

		[Fact]
		public void LayoutOnePlacesBarsAndPanelsAnew()
		{
			Gui.Run(Gui.NewDir(), () =>
			{
				MainFrame f = Gui.Start<MainFrame>();
				Gui.Click(f, "layoutOneMenu");
				DockFloatToolBar bar1 = (DockFloatToolBar)Gui.Field(f, "m_DFBar1"), bar2 = (DockFloatToolBar)Gui.Field(f, "m_DFBar2");
				Assert.Same(bar1.Parent, bar2.Parent);
				// bar2 is docked right with bar1 as its layout reference, so it sits in bar1's
				// row, starting where bar1 ends.
				Assert.Equal(bar1.Right, bar2.Left);
				DockFloatControl project = Panel(f, "m_DFProject"), browser = Panel(f, "m_DFBrowser"), debug = Panel(f, "m_DFDebug");
				Assert.Equal(DockFloat.DOCK_LEFT, project.DockFloatStyle);
				Assert.Equal(200, project.Width);
				// Browser is referenced to Project and Debug to Browser. So Browser lies below
				// Project, and Debug shares Browser's top while lying to its left.
				Assert.True(browser.Top > project.Bottom && debug.Top == browser.Top && debug.Right < browser.Left);
				Assert.Equal(project.Left, debug.Left);
				foreach(string name in new string[] { "m_DFProperty", "m_DFWatch", "m_DFTesting", "m_DFCode" })
				{
					Assert.Equal(DockFloat.DOCK_BOTTOM, Panel(f, name).DockFloatStyle);
					Assert.True(Panel(f, name).Visible);
				}
				Assert.Equal(PinType.PINDOWN, Panel(f, "m_DFWatch").PinStyle);
				Assert.Equal(PinType.NONE, Panel(f, "m_DFCode").PinStyle);
				f.Close();
			});
		}

		[Fact]
		public void HideAndShowButtonRelayoutToolBar1()
		{
			Gui.Run(Gui.NewDir(), () =>
			{
				MainFrame f = Gui.Start<MainFrame>();
				DockFloatToolBar bar1 = (DockFloatToolBar)Gui.Field(f, "m_DFBar1");
				int width = bar1.Width;
				Gui.Click(f, "menuShowButton");
				Assert.True(bar1.ToolBar.Buttons[3].Visible);
				// Showing button 3 and calling Relayout widens the bar by exactly one button
				// width; hiding it again restores the first width.
				Assert.Equal(width + bar1.ToolBar.ButtonSize.Width, bar1.Width);
				Gui.Click(f, "menuHideButton");
				Assert.False(bar1.ToolBar.Buttons[3].Visible);
				Assert.Equal(width, bar1.Width);
				f.Close();
			});
		}

		[Fact]
		public void ToolBar2DropsItsComboOnASideAndTakesItBackFloatingAndOnTop()
		{
			Gui.Run(Gui.NewDir(), () =>
			{
				MainFrame f = Gui.Start<MainFrame>();
				DockFloatToolBar bar2 = (DockFloatToolBar)Gui.Field(f, "m_DFBar2");
				ComboBox combo = (ComboBox)Gui.Field(f, "m_ComboBox");
				Control client = null;
				foreach(Control c in f.Controls)
				{
					if(c is MdiClient)
						client = c;
				}
				// The MDI client's area, in screen coordinates, is the base for the first two drop
				// points.
				Rectangle free = client.RectangleToScreen(client.ClientRectangle);
				// Dropping 4 pixels inside the client's left edge at mid-height docks the bar
				// left. There MyDockStyleChangeHandler removes the combo, leaving the five image
				// buttons.
				DragBar(bar2, new Point(free.Left + 4, free.Top + free.Height / 2), DockFloat.DOCK_LEFT);
				Assert.Equal(DockFloat.DOCK_LEFT, bar2.DockFloatStyle);
				Assert.Null(combo.Parent);
				Assert.Equal(5, bar2.ToolBar.Buttons.Count);

				// Floated from the side, its frame takes the combo back in.
				DragBar(bar2, new Point(free.Left + free.Width / 2, free.Top + free.Height / 2), DockFloat.Floating);
				Assert.Same(bar2.ToolBar, combo.Parent);
				Assert.True(bar2.TopLevelControl.Bounds.Contains(combo.RectangleToScreen(combo.ClientRectangle)));

				// The target is 4 pixels above the frame's client area and 100 pixels in from its
				// right edge.
				DragBar(bar2, f.PointToScreen(new Point(f.ClientSize.Width - 100, -4)), DockFloat.DOCK_TOP);
				Assert.Equal(DockFloat.DOCK_TOP, bar2.DockFloatStyle);
				Assert.Same(bar2.ToolBar, combo.Parent);
				Assert.Equal(80, combo.Width);
				// Back on top, the handler sets the combo's width to 80 and adds it again. It
				// takes a sixth button slot, the one CreateToolBar2 gives ImageIndex 0.
				Assert.Equal(6, bar2.ToolBar.Buttons.Count);
				// The bar's place for the combo is as wide as the combo.
				Control shown = bar2.ToolBar.Parent;
				Assert.True(shown.RectangleToScreen(shown.ClientRectangle).Contains(combo.RectangleToScreen(combo.ClientRectangle)));
				f.Close();
			});
		}

		[Fact]
		public void TestingPanelSwitchesToAnMdiChildAndBack()
		{
			Gui.Run(Gui.NewDir(), () =>
			{
				MainFrame f = Gui.Start<MainFrame>();
				DockFloatControl testing = Panel(f, "m_DFTesting");
				Control content = testing.DockFloatContent;
				((Button)Gui.Field(content, "swithToMDIButton")).PerformClick();
				Gui.Pump();
				Assert.Equal(ControlType.MDIDockFloatControl, testing.CurrentType);
				// In the MDI state the content's parent is a Form that is an MDI child of the
				// frame. After switching back, the content returns to the panel, which docks right
				// as Form1_Load set it.
				Form child = (Form)content.Parent;
				Assert.Same(f, child.MdiParent);
				Assert.Contains(child, f.MdiChildren);
				((Button)Gui.Field(content, "switchToDFButton")).PerformClick();
				Gui.Pump();
				Assert.Equal(ControlType.DockFloatControl, testing.CurrentType);
				Assert.Same(testing, content.Parent);
				Assert.Equal(DockFloat.DOCK_RIGHT, testing.DockFloatStyle);
				Assert.True(testing.Visible);
				f.Close();
			});
		}

		[Fact]
		public void ClosingSavesTheLayoutAndTheNextStartRestoresIt()
		{
			string dir = Gui.NewDir();
			Gui.Run(dir, () =>
			{
				MainFrame f = Gui.Start<MainFrame>();
				Gui.Click(f, "layoutOneMenu");
				Gui.Click(f, "viewCodeMenu");
				f.Close();
			});
			// The second path is rooted, so Path.Combine returns it unchanged and the check looks
			// at the fixed path OnClosing writes, not inside dir.
			Assert.True(File.Exists(Path.Combine(dir, @"c:\MYMDITest2.xml")));
			// A second start in the same directory must read the saved layout. Layout One's
			// placements hold, Code stays hidden from the click before closing, and Debug stays
			// shown.
			Gui.Run(dir, () =>
			{
				MainFrame f = Gui.Start<MainFrame>();
				DockFloatToolBar bar1 = (DockFloatToolBar)Gui.Field(f, "m_DFBar1"), bar2 = (DockFloatToolBar)Gui.Field(f, "m_DFBar2");
				Assert.Same(bar1.Parent, bar2.Parent);
				Assert.Equal(DockFloat.DOCK_LEFT, Panel(f, "m_DFProject").DockFloatStyle);
				Assert.Equal(DockFloat.DOCK_BOTTOM, Panel(f, "m_DFWatch").DockFloatStyle);
				Assert.False(Panel(f, "m_DFCode").Visible);
				Assert.True(Panel(f, "m_DFDebug").Visible);
				f.Close();
			});
		}
	}
}
