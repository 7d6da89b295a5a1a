/*
 * Sets up a single-document frame with a TreeView as its client and three dockable panels, Debug,
 * Watch and Browser. The View menu items toggle these panels, and their Hidden and Shown events
 * keep those items checked. The layout is read from mytest.xml during Load, before the panels are
 * built, and is written back to the same file after each close. The second menu acts only on the
 * Debug panel: its pin, its close button, whether it may float or dock on each side, and forcing
 * it to float or dock.
 */
namespace SDIDemo
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;
	using SOLVETOR.DockFloatNet;

	/// <summary>
	/// Frame with one client control and three dockable panels, each identified by its Token.
	/// </summary>
	public class MainFrame : SOLVETOR.DockFloatNet.DockFrame
	{
		/// <summary>
		/// Null until CreateDFControls runs in Load.
		/// </summary>
		private DockFloatControl m_DFDebug;
		private DockFloatControl m_DFWatch;
		private DockFloatControl m_DFBrowser;

		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem menuItem1;
		private System.Windows.Forms.MenuItem menuDebug;
		private System.Windows.Forms.MenuItem menuWatch;
		private System.Windows.Forms.MenuItem menuBrowser;
		private System.Windows.Forms.MenuItem menuItem2;
		private System.Windows.Forms.MenuItem menuEnablePin;
		private System.Windows.Forms.MenuItem menuDisablePin;
		private System.Windows.Forms.MenuItem menuEnableClose;
		private System.Windows.Forms.MenuItem menuDisableClose;
		private System.Windows.Forms.MenuItem menuEnableDocking;
		private System.Windows.Forms.MenuItem menuDisableDocking;
		private System.Windows.Forms.MenuItem menuFloat;
		private System.Windows.Forms.MenuItem menuDock;
		private System.Windows.Forms.MenuItem menuDisableFloat;
		private System.Windows.Forms.MenuItem menuEnableFloat;
		private System.ComponentModel.Container components = null;

		public MainFrame()
		{
			InitializeComponent();

			// The client tree view is created after InitializeComponent so the menu is already
			// attached to the frame.
			Client = new TreeView();
		}

		protected override void Dispose( bool disposing )
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		private void InitializeComponent()
		{
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.menuItem1 = new System.Windows.Forms.MenuItem();
			this.menuDebug = new System.Windows.Forms.MenuItem();
			this.menuWatch = new System.Windows.Forms.MenuItem();
			this.menuBrowser = new System.Windows.Forms.MenuItem();
			this.menuItem2 = new System.Windows.Forms.MenuItem();
			this.menuEnablePin = new System.Windows.Forms.MenuItem();
			this.menuDisablePin = new System.Windows.Forms.MenuItem();
			this.menuEnableClose = new System.Windows.Forms.MenuItem();
			this.menuDisableClose = new System.Windows.Forms.MenuItem();
			this.menuEnableFloat = new System.Windows.Forms.MenuItem();
			this.menuDisableFloat = new System.Windows.Forms.MenuItem();
			this.menuEnableDocking = new System.Windows.Forms.MenuItem();
			this.menuDisableDocking = new System.Windows.Forms.MenuItem();
			this.menuFloat = new System.Windows.Forms.MenuItem();
			this.menuDock = new System.Windows.Forms.MenuItem();
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					   this.menuItem1,
																					   this.menuItem2});
			// 
			// menuItem1
			// 
			this.menuItem1.Index = 0;
			this.menuItem1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					   this.menuDebug,
																					   this.menuWatch,
																					   this.menuBrowser});
			this.menuItem1.Text = "&View";
			// 
			// menuDebug
			// 
			this.menuDebug.Index = 0;
			this.menuDebug.Shortcut = System.Windows.Forms.Shortcut.CtrlD;
			this.menuDebug.Text = "&Debug";
			this.menuDebug.Click += new System.EventHandler(this.menuDebug_Click);
			// 
			// menuWatch
			// 
			this.menuWatch.Index = 1;
			this.menuWatch.Text = "&Watch";
			this.menuWatch.Click += new System.EventHandler(this.menuWatch_Click);
			// 
			// menuBrowser
			// 
			this.menuBrowser.Index = 2;
			this.menuBrowser.Text = "Browser";
			this.menuBrowser.Click += new System.EventHandler(this.menuBrowser_Click);
			// 
			// menuItem2
			// 
			this.menuItem2.Index = 1;
			this.menuItem2.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					   this.menuEnablePin,
																					   this.menuDisablePin,
																					   this.menuEnableClose,
																					   this.menuDisableClose,
																					   this.menuEnableFloat,
																					   this.menuDisableFloat,
																					   this.menuEnableDocking,
																					   this.menuDisableDocking,
																					   this.menuFloat,
																					   this.menuDock});
			this.menuItem2.Text = "Method/Property";
			// 
			// menuEnablePin
			// 
			this.menuEnablePin.Index = 0;
			this.menuEnablePin.Text = "Enable Debug\'s Pin";
			this.menuEnablePin.Click += new System.EventHandler(this.menuEnablePin_Click);
			// 
			// menuDisablePin
			// 
			this.menuDisablePin.Index = 1;
			this.menuDisablePin.Text = "Disable Debug\'s Pin";
			this.menuDisablePin.Click += new System.EventHandler(this.menuDisablePin_Click);
			// 
			// menuEnableClose
			// 
			this.menuEnableClose.Index = 2;
			this.menuEnableClose.Text = "Enable Debug\'s Close Button";
			this.menuEnableClose.Click += new System.EventHandler(this.menuEnableClose_Click);
			// 
			// menuDisableClose
			// 
			this.menuDisableClose.Index = 3;
			this.menuDisableClose.Text = "Disable Debug\'s Close Button";
			this.menuDisableClose.Click += new System.EventHandler(this.menuDisableClose_Click);
			// 
			// menuEnableFloat
			// 
			this.menuEnableFloat.Index = 4;
			this.menuEnableFloat.Text = "Enable Debug\'s Float";
			this.menuEnableFloat.Click += new System.EventHandler(this.menuEnableFloat_Click);
			// 
			// menuDisableFloat
			// 
			this.menuDisableFloat.Index = 5;
			this.menuDisableFloat.Text = "Disable Debug\'s Float";
			this.menuDisableFloat.Click += new System.EventHandler(this.menuDisableFloat_Click);
			// 
			// menuEnableDocking
			// 
			this.menuEnableDocking.Index = 6;
			this.menuEnableDocking.Text = "Enable Debug\'s Docking";
			this.menuEnableDocking.Click += new System.EventHandler(this.menuEnableDocking_Click);
			// 
			// menuDisableDocking
			// 
			this.menuDisableDocking.Index = 7;
			this.menuDisableDocking.Text = "Disable Debug\'s Docking";
			this.menuDisableDocking.Click += new System.EventHandler(this.menuDisableDocking_Click);
			// 
			// menuFloat
			// 
			this.menuFloat.Index = 8;
			this.menuFloat.Text = "Float Debug";
			this.menuFloat.Click += new System.EventHandler(this.menuFloat_Click);
			// 
			// menuDock
			// 
			this.menuDock.Index = 9;
			this.menuDock.Text = "Dock Debug";
			this.menuDock.Click += new System.EventHandler(this.menuDock_Click);
			// 
			// MainFrame
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(368, 273);
			this.Menu = this.mainMenu1;
			this.Name = "MainFrame";
			this.Text = "C#  SDI Demo";
			this.Load += new System.EventHandler(this.MainFrame_Load);

		}

		/// <summary>
		/// Windows Forms needs a single-threaded apartment for the UI thread.
		/// </summary>
		[STAThread]
		static void Main() 
		{
			// Application.Run shows the frame and returns once it closes, after OnClosed has saved
			// the layout.
			Application.Run(new MainFrame());
		}

		/// <summary>
		/// Runs on each close, so each session's final layout is saved to the same file.
		/// </summary>
		protected override void OnClosed(EventArgs e)
		{
			// Saved before the base close so the panel layout is written while the frame still
			// exists.
			SaveStatesToXMLFile("mytest.xml");
			base.OnClosed (e);
		}

		/// <summary>
		/// mytest.xml has no folder, so it resolves against the process's current directory at both
		/// load and save.
		/// </summary>
		private void MainFrame_Load(object sender, System.EventArgs e)
		{
			// Reads the same file that OnClosed writes; keep the two names in step.
			LoadStatesFromXMLFile("mytest.xml");
			#region  // Create a status bar and bind it to this frame.
			// Two panes with these texts; no code here writes to them later.
			StatusBar sb = new StatusBar();
			sb.Dock = DockStyle.Bottom;
			sb.Panels.Add("Pane 1");
			sb.Panels.Add("Pane 2");
			// The status bar is docked at the bottom of the frame itself, not placed inside a dock
			// panel.
			sb.Parent = this;
			#endregion

			// Set in Load, after the saved layout is read, so this size replaces the 368x273
			// client size from InitializeComponent.
			this.Width = 640;
			this.Height = 500;
			// The drag area style is set before any panel is created.
			DragAreaStyle = DragHandle.Skin;
			CreateDFControls();
		}

		private void CreateDFControls()
		{
			m_DFDebug = new DockFloatControl();
		    // The Hidden and Shown handlers keep the View menu's check marks matching each panel's
		    // visibility, whichever way it changes.
		    m_DFDebug.Hidden  += new System.EventHandler(this.OnDebugHidden);
			m_DFDebug.Shown  += new System.EventHandler(this.OnDebugShown);
			// Held as Control and cast so the multiline flag can be set before the box becomes the
			// panel's content.
			Control c = new TextBox();
			((TextBox)c).Multiline = true;
			m_DFDebug.DockFloatContent = c;
			m_DFDebug.Text = "Debug";
			m_DFDebug.Token = "DebugWin";
			m_DFDebug.DockFloatStyle = DockFloat.Dock_Left;
			// Each panel gets its content, title, Token and dock side before SetInitialLayout, and
			// its icon after.
			m_DFDebug.SetInitialLayout();
			// Loads an embedded resource named "Debug.ICO" in this type's namespace; the
			// constructor throws if it is not embedded under that name.
			m_DFDebug.Icon = new Icon(this.GetType(), "Debug.ICO");

			m_DFWatch = new DockFloatControl();
			m_DFWatch.Hidden  += new System.EventHandler(this.OnWatchHidden);
			m_DFWatch.Shown  += new System.EventHandler(this.OnWatchShown);
			m_DFWatch.DockFloatContent = new ListView();
			m_DFWatch.Text = "Watch";
			m_DFWatch.Token = "WatchWin";
			m_DFWatch.DockFloatStyle = DockFloat.Dock_Right;
			m_DFWatch.SetInitialLayout();
			// Like Debug's, this icon must be embedded, here as Watch.ICO. If it throws,
			// m_DFBrowser is never created, and the Browser menu's null check then makes it do
			// nothing.
			m_DFWatch.Icon = new Icon(this.GetType(), "Watch.ICO");

			m_DFBrowser = new DockFloatControl();
			m_DFBrowser.Hidden  += new System.EventHandler(this.OnBrowserHidden);
			m_DFBrowser.Shown  += new System.EventHandler(this.OnBrowserShown);
			m_DFBrowser.DockFloatContent = new TreeView();
			m_DFBrowser.Text = "Browser";
			m_DFBrowser.Token = "BrowserWin";
			m_DFBrowser.DockFloatStyle = DockFloat.Dock_Bottom;
			m_DFBrowser.SetInitialLayout();
			m_DFBrowser.Icon = new Icon(this.GetType(), "Browser.ICO");
		}

		private void menuDebug_Click(object sender, System.EventArgs e)
		{
			// The panels are only created in MainFrame_Load, but the menus exist from the
			// constructor, so every handler checks for null first.
			if (m_DFDebug!=null) 
				m_DFDebug.Visible = !m_DFDebug.Visible;
		}

		private void menuBrowser_Click(object sender, System.EventArgs e)
		{
			if (m_DFBrowser!=null) 
				m_DFBrowser.Visible = !m_DFBrowser.Visible;
		}

		/// <summary>
		/// CanWork and NoWork are the two pin states these items switch Debug between.
		/// </summary>
		private void menuEnablePin_Click(object sender, System.EventArgs e)
		{
			if (m_DFDebug!=null) 
				m_DFDebug.PinStyle = PinType.CanWork;
		}

		private void menuDisablePin_Click(object sender, System.EventArgs e)
		{
			if (m_DFDebug!=null) 
				m_DFDebug.PinStyle = PinType.NoWork;
		}

		private void menuEnableClose_Click(object sender, System.EventArgs e)
		{
			if (m_DFDebug!=null) 
				m_DFDebug.HasCloseButton = true;
		}

		private void menuDisableClose_Click(object sender, System.EventArgs e)
		{
			if (m_DFDebug!=null) 
				m_DFDebug.HasCloseButton = false;
		}

		private void menuEnableFloat_Click(object sender, System.EventArgs e)
		{
			if (m_DFDebug!=null) 
				m_DFDebug.CanFloat = true;
		}

		private void menuDisableFloat_Click(object sender, System.EventArgs e)
		{
			if (m_DFDebug!=null) 
				m_DFDebug.CanFloat = false;
		}

		/// <summary>
		/// All four sides are switched together, so these two items give all-or-nothing docking.
		/// </summary>
		private void menuEnableDocking_Click(object sender, System.EventArgs e)
		{
			if (m_DFDebug!=null) 
			{
				m_DFDebug.CanDockLeft = true;
				m_DFDebug.CanDockRight = true;
				m_DFDebug.CanDockTop = true;
				m_DFDebug.CanDockBottom = true;
			}
		}

		private void menuDisableDocking_Click(object sender, System.EventArgs e)
		{
			if (m_DFDebug!=null) 
			{
				m_DFDebug.CanDockLeft = false;
				m_DFDebug.CanDockRight = false;
				m_DFDebug.CanDockTop = false;
				m_DFDebug.CanDockBottom = false;
			}
		}

		/// <summary>
		/// ReFloat and ReDock are called without checking the panel's current style or its CanFloat
		/// and CanDock flags.
		/// </summary>
		private void menuFloat_Click(object sender, System.EventArgs e)
		{
			if (m_DFDebug!=null) 
				m_DFDebug.ReFloat();
		}

		private void menuDock_Click(object sender, System.EventArgs e)
		{
			if (m_DFDebug!=null) 
				m_DFDebug.ReDock();
		}

		private void menuWatch_Click(object sender, System.EventArgs e)
		{
			if (m_DFWatch!=null) 
				m_DFWatch.Visible = !m_DFWatch.Visible;
		}

		private void OnDebugHidden(object o, System.EventArgs e)
		{
			this.menuDebug.Checked = false;
		}

		private void OnDebugShown(object o, System.EventArgs e)
		{
			this.menuDebug.Checked = true;
		}
		/// <summary>
		/// Each of these handlers ignores its sender. It is attached to only one panel in
		/// CreateDFControls, so the item it checks is fixed.
		/// </summary>
		private void OnWatchHidden(object o, System.EventArgs e)
		{
			this.menuWatch.Checked = false;
		}

		private void OnWatchShown(object o, System.EventArgs e)
		{
			this.menuWatch.Checked = true;
		}
		private void OnBrowserHidden(object o, System.EventArgs e)
		{
			this.menuBrowser.Checked = false;
		}

		private void OnBrowserShown(object o, System.EventArgs e)
		{
			this.menuBrowser.Checked = true;
		}
	}
}
