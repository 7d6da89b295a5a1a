using System;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.Win32;
using SOLVETOR.DockFloatNet;

namespace DockFloatTests
{
	/// <summary>
	/// A frame built as the demos build theirs: it loads a saved layout first when told where
	/// from, then creates its panels and a tool bar and places them with SetInitialLayout.
	/// Debug docks left, Output top, Watch right, Browser bottom with Tasks in a tab beside it,
	/// Notes floats; the tool bar docks top. A View menu item toggles Debug with Ctrl+D.
	/// </summary>
	public class TestFrame : DockFrame
	{
		/// <summary>"xml", "file" or "registry"; null starts with the initial layout.</summary>
		public static string Store;
		public static string Place;
		/// <summary>The panel, by name, that this start does not create.</summary>
		public static string Skip;

		public DockFloatControl Debug, Output, Watch, Browser, Tasks, Notes;
		public DockFloatToolBar Bar;
		public MenuItem DebugItem;
		public ToolBarButton Clicked;

		public TestFrame()
		{
			Menu = new MainMenu();
			MenuItem view = Menu.MenuItems.Add("&View");
			DebugItem = view.MenuItems.Add("&Debug", delegate { Debug.Visible = !Debug.Visible; });
			DebugItem.Shortcut = Shortcut.CtrlD;
			IsMdiContainer = true;
			Bounds = new Rectangle(40, 40, 700, 500);
			Load += delegate { Build(); };
		}

		public void Save(string store)
		{
			if(store == "xml")
				SaveStatesToXMLFile(Place);
			else if(store == "file")
				SaveStatesToFile(Place);
			else
				SaveStatesToRegistry(Place, Registry.CurrentUser);
		}

		public void LoadFrom(string store)
		{
			if(store == "xml")
				LoadStatesFromXMLFile(Place);
			else if(store == "file")
				LoadStatesFromFile(Place);
			else if(store == "registry")
				LoadStatesFromRegistry(Place, Registry.CurrentUser);
		}

		private void Build()
		{
			LoadFrom(Store);
			Bar = NewToolBar("Bar", 5, DockFloat.Top, null);
			Bar.ToolBar.ButtonClick += delegate(object s, ToolBarButtonClickEventArgs e) { Clicked = e.Button; };

			Debug = Panel("Debug", new TextBox(), DockFloat.Left, null);
			Output = Panel("Output", new ListBox(), DockFloat.Top, null);
			Watch = Panel("Watch", new TreeView(), DockFloat.Right, null);
			Browser = Panel("Browser", new ListView(), DockFloat.Bottom, null);
			Tasks = Panel("Tasks", new ListView(), DockFloat.DOCK_TAB, Browser);
			Notes = Panel("Notes", new TextBox(), DockFloat.Floating, null);
		}

		/// <summary>
		/// A tool bar of blank buttons, placed as style and reference say.
		/// </summary>
		public static DockFloatToolBar NewToolBar(string name, int buttons, DockFloat style, DockFloatControl reference)
		{
			ToolBarEx toolBar = new ToolBarEx();
			for(int i = 0; i < buttons; i++)
				toolBar.Buttons.Add("");
			DockFloatToolBar bar = new DockFloatToolBar();
			bar.ToolBar = toolBar;
			bar.Token = bar.Text = name;
			bar.DockFloatStyle = style;
			bar.SetLayoutReference(reference);
			bar.SetInitialLayout();
			return bar;
		}

		private DockFloatControl Panel(string name, Control content, DockFloat style, DockFloatControl reference)
		{
			if(name == Skip)
				return null;
			DockFloatControl panel = new DockFloatControl();
			panel.DockFloatContent = content;
			panel.Token = panel.Text = name;
			panel.DockFloatStyle = style;
			panel.InitDockHW = 120;
			panel.InitFloatLeft = 300;
			panel.InitFloatTop = 200;
			panel.SetLayoutReference(reference);
			panel.SetInitialLayout();
			return panel;
		}
	}
}
