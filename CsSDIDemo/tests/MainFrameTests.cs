/*
 * Tests the SDI demo's main form by clicking its own menu items and checking the dock panels'
 * state. Each test passes a directory to Gui.Run, starts a MainFrame inside it, asserts, and then
 * closes the form. Panels and menu items are fetched by member name through Gui.Field. The layout
 * is saved to mytest.xml in that directory, so the last test runs twice on one directory to check
 * that a saved layout is restored.
 */
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using SDIDemo;
using SOLVETOR.DockFloatNet;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DockFloatTests
{
	/// <summary>
	/// The C# SDI demo's jobs, each driven through MainFrame's own menu items.
	/// </summary>
	public class MainFrameTests
	{
		/// <summary>
		/// Casts whatever Gui.Field returns for the name, so a member of another type throws
		/// InvalidCastException inside the test.
		/// </summary>
		private static DockFloatControl Panel(MainFrame f, string name)
		{
			return (DockFloatControl)Gui.Field(f, name);
		}

		[Fact]
		public void StartsWithThreePanelsAroundTheTree()
		{
			Gui.Run(Gui.NewDir(), () =>
			{
				MainFrame f = Gui.Start<MainFrame>();
				DockFloatControl debug = Panel(f, "m_DFDebug"), watch = Panel(f, "m_DFWatch"), browser = Panel(f, "m_DFBrowser");
				Assert.Equal(new Size(640, 500), f.Size);
				Assert.Equal(DragHandle.Skin, f.DragAreaStyle);
				Assert.Equal(DockFloat.Dock_Left, debug.DockFloatStyle);
				Assert.Equal(DockFloat.Dock_Right, watch.DockFloatStyle);
				Assert.Equal(DockFloat.Dock_Bottom, browser.DockFloatStyle);
				Assert.NotNull(debug.Icon);
				Rectangle tree = f.Client.Bounds;
				// The tree's rectangle must lie clear of all three panels: debug to its left,
				// watch to its right, browser below it.
				Assert.True(debug.Right <= tree.Left && tree.Right <= watch.Left && tree.Bottom <= browser.Top);
				Assert.Same(f, debug.Parent);
				Assert.True(((MenuItem)Gui.Field(f, "menuDebug")).Checked);
				f.Close();
			});
		}

		[Fact]
		public void ViewMenuAndCloseButtonHideAndShowWithCheckMarks()
		{
			Gui.Run(Gui.NewDir(), () =>
			{
				MainFrame f = Gui.Start<MainFrame>();
				DockFloatControl watch = Panel(f, "m_DFWatch");
				// One click on menuWatch hides the panel and clears its check mark. A second click
				// shows it again.
				MenuItem item = Gui.Click(f, "menuWatch");
				Assert.False(watch.Visible);
				Assert.False(item.Checked);
				Gui.Click(f, "menuWatch");
				Assert.True(watch.Visible && item.Checked);
				Assert.Same(f, watch.Parent);

				// The panel's last child control is used as its caption. Its m_rcClose rectangle
				// is pressed 2 pixels in from the corner. The press and release go to the same
				// point, so the button counts as clicked.
				Control label = watch.Controls[watch.Controls.Count - 1];
				Rectangle close = (Rectangle)Gui.Field(label, "m_rcClose");
				Gui.Mouse(label, "OnMouseDown", close.X + 2, close.Y + 2);
				Gui.Mouse(label, "OnMouseUp", close.X + 2, close.Y + 2);
				Assert.False(watch.Visible);
				Assert.False(item.Checked);
				f.Close();
			});
		}

		[Fact]
		public void PinAndCloseButtonMenusAddAndRemoveThem()
		{
			Gui.Run(Gui.NewDir(), () =>
			{
				MainFrame f = Gui.Start<MainFrame>();
				DockFloatControl debug = Panel(f, "m_DFDebug");
				Control label = debug.Controls[debug.Controls.Count - 1];
				Gui.Click(f, "menuEnablePin");
				Assert.Equal(PinType.CanWork, debug.PinStyle);
				// An enabled pin gets a caption rectangle with a real width. A disabled pin's
				// rectangle shrinks to width 0.
				Assert.True(((Rectangle)Gui.Field(label, "m_rcPin")).Width > 0);
				Gui.Click(f, "menuDisablePin");
				Assert.Equal(PinType.NoWork, debug.PinStyle);
				Assert.Equal(0, ((Rectangle)Gui.Field(label, "m_rcPin")).Width);

				Gui.Click(f, "menuDisableClose");
				Assert.False(debug.HasCloseButton);
				// The close button's rectangle follows the same rule as the pin's.
				Assert.Equal(0, ((Rectangle)Gui.Field(label, "m_rcClose")).Width);
				Gui.Click(f, "menuEnableClose");
				Assert.True(((Rectangle)Gui.Field(label, "m_rcClose")).Width > 0);
				f.Close();
			});
		}

		[Fact]
		public void FloatAndDockReturnDebugToItsPlace()
		{
			Gui.Run(Gui.NewDir(), () =>
			{
				MainFrame f = Gui.Start<MainFrame>();
				DockFloatControl debug = Panel(f, "m_DFDebug");
				// The bounds are saved while docked, so the test can prove that docking again puts
				// the panel back at exactly the same place.
				Rectangle docked = debug.Bounds;
				Gui.Click(f, "menuFloat");
				Assert.Equal(DockFloat.Floating, debug.DockFloatStyle);
				Assert.NotSame(f, debug.Parent);
				Assert.True(debug.Parent is Form && debug.Visible);
				Gui.Click(f, "menuDock");
				Assert.Equal(DockFloat.Dock_Left, debug.DockFloatStyle);
				Assert.Same(f, debug.Parent);
				Assert.Equal(docked, debug.Bounds);
				f.Close();
			});
		}

		[Fact]
		public void FloatAndDockingPermissionsRefuseTheMove()
		{
			Gui.Run(Gui.NewDir(), () =>
			{
				MainFrame f = Gui.Start<MainFrame>();
				DockFloatControl debug = Panel(f, "m_DFDebug");
				Gui.Click(f, "menuDisableFloat");
				// With floating disabled, menuFloat has no effect and the panel stays parented to
				// the form.
				Gui.Click(f, "menuFloat");
				Assert.False(debug.CanFloat);
				Assert.Same(f, debug.Parent);
				Gui.Click(f, "menuEnableFloat");
				Gui.Click(f, "menuFloat");
				Assert.Equal(DockFloat.Floating, debug.DockFloatStyle);

				Gui.Click(f, "menuDisableDocking");
				// Disabling docking clears all four sides. menuDock then leaves the panel floating
				// until docking is enabled again.
				Assert.False(debug.CanDockLeft || debug.CanDockTop || debug.CanDockRight || debug.CanDockBottom);
				Gui.Click(f, "menuDock");
				Assert.Equal(DockFloat.Floating, debug.DockFloatStyle);
				Gui.Click(f, "menuEnableDocking");
				Gui.Click(f, "menuDock");
				Assert.Equal(DockFloat.Dock_Left, debug.DockFloatStyle);
				f.Close();
			});
		}

		[Fact]
		public void ClosingSavesTheLayoutAndTheNextStartRestoresIt()
		{
			// One directory is shared by both runs, so the second start reads the layout the first
			// close wrote.
			string dir = Gui.NewDir();
			Gui.Run(dir, () =>
			{
				MainFrame f = Gui.Start<MainFrame>();
				Gui.Click(f, "menuFloat");
				Gui.Click(f, "menuWatch");
				f.Close();
			});
			Assert.True(File.Exists(Path.Combine(dir, "mytest.xml")));
			Gui.Run(dir, () =>
			{
				MainFrame f = Gui.Start<MainFrame>();
				DockFloatControl debug = Panel(f, "m_DFDebug");
				Assert.Equal(DockFloat.Floating, debug.DockFloatStyle);
				Assert.True(debug.Visible);
				Assert.False(Panel(f, "m_DFWatch").Visible);
				Assert.False(((MenuItem)Gui.Field(f, "menuWatch")).Checked);
				// The browser was never moved, so it must still be docked at the bottom after the
				// restore.
				Assert.Equal(DockFloat.Dock_Bottom, Panel(f, "m_DFBrowser").DockFloatStyle);
				Gui.Click(f, "menuDock");
				Assert.Equal(DockFloat.Dock_Left, debug.DockFloatStyle);
				f.Close();
			});
		}
	}
}
