using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace MDIDemo
{
	/// <summary>
	/// Summary description for MainFrame.
	/// </summary>
	public class MainFrame : SOLVETOR.DockFloatNet.DockFrame
	{
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem viewMenu;
		private System.Windows.Forms.MenuItem layoutMenu;
		private System.Windows.Forms.MenuItem viewBrowserMenu;
		private System.Windows.Forms.MenuItem viewDebugMenu;
		private System.Windows.Forms.MenuItem viewProjectMenu;
		private System.Windows.Forms.MenuItem viewPropertyMenu;
		private System.Windows.Forms.MenuItem layoutOneMenu;
		private System.Windows.Forms.MenuItem viewWatchMenu;
		private System.Windows.Forms.MenuItem viewTestingMenu;
		private System.Windows.Forms.MenuItem viewCodeMenu;
		private System.Windows.Forms.ComboBox m_ComboBox;
		private System.Windows.Forms.MenuItem menuItem1;
		private System.Windows.Forms.MenuItem menuHideButton;
		private System.Windows.Forms.MenuItem menuShowButton;
		private SOLVETOR.DockFloatNet.ToolBarEx m_ToolBarEx2; 

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		private SOLVETOR.DockFloatNet.DockFloatControl m_DFProject = null;
		private SOLVETOR.DockFloatNet.DockFloatControl m_DFBrowser = null;
		private SOLVETOR.DockFloatNet.DockFloatControl m_DFDebug = null;
		private SOLVETOR.DockFloatNet.DockFloatControl m_DFWatch = null;
		private SOLVETOR.DockFloatNet.DockFloatControl m_DFProperty = null;
		private SOLVETOR.DockFloatNet.DockFloatControl m_DFTesting = null;
		private SOLVETOR.DockFloatNet.DockFloatControl m_DFCode = null;
		private SOLVETOR.DockFloatNet.DockFloatToolBar m_DFBar1 = null;
		private SOLVETOR.DockFloatNet.DockFloatToolBar m_DFBar2 = null;
		private bool m_bRegistry = false;

		public MainFrame()
		{
			InitializeComponent();

		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#region Windows Form Designer generated code
		/// <summary>
		/// This method is used by the Forms Designer. It contains form layout information.
		/// Do not edit the contents with the Code Editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.viewMenu = new System.Windows.Forms.MenuItem();
			this.viewBrowserMenu = new System.Windows.Forms.MenuItem();
			this.viewDebugMenu = new System.Windows.Forms.MenuItem();
			this.viewProjectMenu = new System.Windows.Forms.MenuItem();
			this.viewPropertyMenu = new System.Windows.Forms.MenuItem();
			this.viewWatchMenu = new System.Windows.Forms.MenuItem();
			this.viewTestingMenu = new System.Windows.Forms.MenuItem();
			this.viewCodeMenu = new System.Windows.Forms.MenuItem();
			this.layoutMenu = new System.Windows.Forms.MenuItem();
			this.layoutOneMenu = new System.Windows.Forms.MenuItem();
			this.menuItem1 = new System.Windows.Forms.MenuItem();
			this.menuHideButton = new System.Windows.Forms.MenuItem();
			this.menuShowButton = new System.Windows.Forms.MenuItem();
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.viewMenu,
																					  this.layoutMenu,
																					  this.menuItem1});
			// 
			// viewMenu
			// 
			this.viewMenu.Index = 0;
			this.viewMenu.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					 this.viewBrowserMenu,
																					 this.viewDebugMenu,
																					 this.viewProjectMenu,
																					 this.viewPropertyMenu,
																					 this.viewWatchMenu,
																					 this.viewTestingMenu,
																					 this.viewCodeMenu});
			this.viewMenu.Text = "&View";
			// 
			// viewBrowserMenu
			// 
			this.viewBrowserMenu.Index = 0;
			this.viewBrowserMenu.Shortcut = System.Windows.Forms.Shortcut.CtrlB;
			this.viewBrowserMenu.Text = "&Browser";
			this.viewBrowserMenu.Click += new System.EventHandler(this.viewBrowserMenu_Click);
			// 
			// viewDebugMenu
			// 
			this.viewDebugMenu.Index = 1;
			this.viewDebugMenu.Shortcut = System.Windows.Forms.Shortcut.CtrlD;
			this.viewDebugMenu.Text = "&Debug";
			this.viewDebugMenu.Click += new System.EventHandler(this.viewDebugMenu_Click);
			// 
			// viewProjectMenu
			// 
			this.viewProjectMenu.Index = 2;
			this.viewProjectMenu.Text = "&Project";
			this.viewProjectMenu.Click += new System.EventHandler(this.viewProjectMenu_Click);
			// 
			// viewPropertyMenu
			// 
			this.viewPropertyMenu.Index = 3;
			this.viewPropertyMenu.Text = "Propert&y";
			this.viewPropertyMenu.Click += new System.EventHandler(this.viewPropertyMenu_Click);
			// 
			// viewWatchMenu
			// 
			this.viewWatchMenu.Index = 4;
			this.viewWatchMenu.Text = "&Watch";
			this.viewWatchMenu.Click += new System.EventHandler(this.viewWatchMenu_Click);
			// 
			// viewTestingMenu
			// 
			this.viewTestingMenu.Index = 5;
			this.viewTestingMenu.Text = "Testin&g";
			this.viewTestingMenu.Click += new System.EventHandler(this.viewTestingMenu_Click);
			// 
			// viewCodeMenu
			// 
			this.viewCodeMenu.Index = 6;
			this.viewCodeMenu.Text = "&Code";
			this.viewCodeMenu.Click += new System.EventHandler(this.viewCodeMenu_Click);
			// 
			// layoutMenu
			// 
			this.layoutMenu.Index = 1;
			this.layoutMenu.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					   this.layoutOneMenu});
			this.layoutMenu.Text = "&Layout";
			// 
			// layoutOneMenu
			// 
			this.layoutOneMenu.Index = 0;
			this.layoutOneMenu.Text = "Layout &One";
			this.layoutOneMenu.Click += new System.EventHandler(this.layoutOneMenu_Click);
			// 
			// menuItem1
			// 
			this.menuItem1.Index = 2;
			this.menuItem1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.menuHideButton,
																					  this.menuShowButton});
			this.menuItem1.Text = "ToolBarTest";
			// 
			// menuHideButton
			// 
			this.menuHideButton.Index = 0;
			this.menuHideButton.Text = "HideButton";
			this.menuHideButton.Click += new System.EventHandler(this.menuHideButton_Click);
			// 
			// menuShowButton
			// 
			this.menuShowButton.Index = 1;
			this.menuShowButton.Text = "ShowButton";
			this.menuShowButton.Click += new System.EventHandler(this.menuShowButton_Click);
			// 
			// MainFrame
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(292, 273);
			this.Menu = this.mainMenu1;
			this.Name = "MainFrame";
			this.Text = "C# MDI Demo";
			this.Load += new System.EventHandler(this.Form1_Load);

		}
		#endregion

		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		[STAThread]
		static void Main() 
		{
			Application.Run(new MainFrame());
		}

		protected override void OnClosing(System.ComponentModel.CancelEventArgs e) 
		{
			if( m_bRegistry )
				SaveStatesToRegistry( "MYMDITest" , Microsoft.Win32.Registry.LocalMachine );
			else
				SaveStatesToXMLFile( @"c:\MYMDITest2.xml" );

			base.OnClosing (e);
		}

		private void Form1_Load(object sender, System.EventArgs e)
		{
			this.IsMdiContainer = true;
			this.Left = 40;
			this.Top = 100;
			this.Width = 760;
			this.Height = 500;
		
			if( m_bRegistry )
				LoadStatesFromRegistry( "MYMDITest" , Microsoft.Win32.Registry.LocalMachine );
			else
				LoadStatesFromXMLFile( @"c:\MYMDITest2.xml" );
	   
			//Tool bar 
			CreateToolBar1();
			CreateToolBar2();

			//Project workspace
			m_DFProject = new SOLVETOR.DockFloatNet.DockFloatControl();
			m_DFProject.DockFloatContent = new TreeView();
			m_DFProject.Icon = new Icon( typeof(MainFrame) , "project.ico" );

			//Browse
			m_DFBrowser = new SOLVETOR.DockFloatNet.DockFloatControl();
			m_DFBrowser.DockFloatContent = new ListView();            
			//Debug output
			m_DFDebug = new SOLVETOR.DockFloatNet.DockFloatControl();
			m_DFDebug.Icon = new Icon( typeof(MainFrame) , "Debug.ico" );
			TextBox tb = new TextBox();
			tb.Multiline = true;
			m_DFDebug.DockFloatContent = tb;
			//Property
			m_DFProperty = new SOLVETOR.DockFloatNet.DockFloatControl();
			m_DFProperty.DockFloatContent = new ListView();
			//My Testing
			m_DFTesting = new SOLVETOR.DockFloatNet.DockFloatControl();
			UserControlASContent content = new UserControlASContent();				
			content.Visible = true;
			m_DFTesting.DockFloatContent = content;
			content.SetMyDF( m_DFTesting );	

			//Watch
			m_DFWatch = new SOLVETOR.DockFloatNet.DockFloatControl();
			m_DFWatch.DockFloatContent = new TreeView();

			
			//Code review
			m_DFCode = new SOLVETOR.DockFloatNet.DockFloatControl();
			m_DFCode.DockFloatContent = new ListView();


			//event handlers
			m_DFProject.Hidden += new EventHandler( OnProjectHidden );
			m_DFProject.Shown += new EventHandler( OnProjectShown );
			m_DFBrowser.Hidden += new EventHandler( OnBrowserHidden);
			m_DFBrowser.Shown += new EventHandler( OnBrowserShown );
			m_DFDebug.Hidden += new EventHandler( OnDebugHidden);
			m_DFDebug.Shown += new EventHandler( OnDebugShown );
			m_DFProperty.Hidden += new EventHandler( OnPropertyHidden);
			m_DFProperty.Shown += new EventHandler( OnPropertyShown );
			m_DFWatch.Hidden += new EventHandler( OnWatchHidden );
			m_DFWatch.Shown += new EventHandler( OnWatchShown );
			m_DFCode.Hidden += new EventHandler( OnCodeHidden );
			m_DFCode.Shown += new EventHandler( OnCodeShown );
			m_DFTesting.Hidden += new EventHandler( OnTestingHidden);
			m_DFTesting.Shown += new EventHandler( OnTestingShown );


			//Begin the layout code
			m_DFTesting.Token = "DFTesging";
			m_DFTesting.Text = "Testing";
			m_DFTesting.DockFloatStyle = SOLVETOR.DockFloatNet.DockFloat.DOCK_RIGHT;
			m_DFTesting.InitDockHW = 240;
			m_DFTesting.InitFloatLeft = 250;
			m_DFTesting.InitFloatTop = 120;
			m_DFTesting.SetInitialLayout();

			m_DFProject.Token = "DFProject";
			m_DFProject.Text = "Project";
			m_DFProject.DockFloatStyle = SOLVETOR.DockFloatNet.DockFloat.DOCK_TOP;
			m_DFProject.InitDockHW = 130;
			m_DFProject.SetInitialLayout();


			m_DFDebug.Token = "DFDebug";
			m_DFDebug.Text = "Debug";
			m_DFDebug.DockFloatStyle = SOLVETOR.DockFloatNet.DockFloat.DOCK_LEFT;
			m_DFDebug.InitDockHW = 190;
			m_DFDebug.InitFloatLeft = 50;
			m_DFDebug.InitFloatTop = 120;
			m_DFDebug.SetInitialLayout();

			m_DFProperty.Token = "DFProperty";
			m_DFProperty.Text = "Property";
			m_DFProperty.SetLayoutReference( m_DFDebug );
			m_DFProperty.DockFloatStyle = SOLVETOR.DockFloatNet.DockFloat.DOCK_TAB;
			m_DFProperty.InitDockHW = 40;
			m_DFProperty.InitFloatLeft = 50;
			m_DFProperty.InitFloatTop = 120;
			m_DFProperty.SetInitialLayout();


			m_DFBrowser.Token = "DFBrowser";
			m_DFBrowser.Text = "Browser";
			m_DFBrowser.DockFloatStyle = SOLVETOR.DockFloatNet.DockFloat.DOCK_RIGHT;
			m_DFBrowser.InitDockHW = 240;
			m_DFBrowser.InitFloatLeft = 250;
			m_DFBrowser.InitFloatTop = 120;
			m_DFBrowser.PinStyle = SOLVETOR.DockFloatNet.PinType.PINDOWN;
			m_DFBrowser.SetInitialLayout();

			m_DFCode.Token = "DFCodeReview";
			m_DFCode.Text = "Code Review";
			m_DFCode.DockFloatStyle = SOLVETOR.DockFloatNet.DockFloat.DOCK_TAB;
			m_DFCode.InitDockHW = 240;
			m_DFCode.InitFloatLeft = 250;
			m_DFCode.InitFloatTop = 120;
			m_DFCode.SetInitialLayout();

			m_DFWatch.Token = "DFWatch";
			m_DFWatch.Text = "Watch";
			m_DFWatch.DockFloatStyle = SOLVETOR.DockFloatNet.DockFloat.DOCK_TAB;
			m_DFWatch.InitDockHW = 240;
			m_DFWatch.InitFloatLeft = 250;
			m_DFWatch.InitFloatTop = 120;
			m_DFWatch.SetLayoutReference( m_DFCode );
			m_DFWatch.SetInitialLayout();

			//Tool bar
			m_DFBar1.DockFloatStyleChanged += new SOLVETOR.DockFloatNet.DockFloatStyleChangeEventHandler(MyDockStyleChangeHandler);
			m_DFBar2.DockFloatStyleChanged += new SOLVETOR.DockFloatNet.DockFloatStyleChangeEventHandler(MyDockStyleChangeHandler);

		}			
		private void OnProjectHidden( object o , EventArgs e )
		{
			viewProjectMenu.Checked = false;
		}
		private void OnProjectShown( object o , EventArgs e )
		{
			viewProjectMenu.Checked = true;
		}
		private void OnBrowserHidden( object o , EventArgs e )
		{
			viewBrowserMenu.Checked = false;
		}
		private void OnBrowserShown( object o , EventArgs e )
		{
			viewBrowserMenu.Checked = true;
		}
		private void OnPropertyHidden( object o , EventArgs e )
		{
			viewPropertyMenu.Checked = false;
		}
		private void OnPropertyShown( object o , EventArgs e )
		{
			viewPropertyMenu.Checked = true;
		}
		private void OnDebugHidden( object o , EventArgs e )
		{
			viewDebugMenu.Checked = false;
		}
		private void OnDebugShown( object o , EventArgs e )
		{
			viewDebugMenu.Checked = true;
		}
		private void OnWatchHidden( object o , EventArgs e )
		{
			viewWatchMenu.Checked = false;
		}
		private void OnWatchShown( object o , EventArgs e )
		{
			viewWatchMenu.Checked = true;
		}
		private void OnCodeHidden( object o , EventArgs e )
		{
			viewCodeMenu.Checked = false;
		}
		private void OnCodeShown( object o , EventArgs e )
		{
			viewCodeMenu.Checked = true;
		}
		private void OnTestingHidden( object o , EventArgs e )
		{
			viewTestingMenu.Checked = false;
		}
		private void OnTestingShown( object o , EventArgs e )
		{
			viewTestingMenu.Checked = true;
		}


		private void viewBrowserMenu_Click(object sender, System.EventArgs e)
		{
			if( m_DFBrowser != null )
				m_DFBrowser.Visible = !m_DFBrowser.Visible;
		}

		private void viewDebugMenu_Click(object sender, System.EventArgs e)
		{
			if( m_DFDebug != null )
				m_DFDebug.Visible = !m_DFDebug.Visible;
		}

		private void viewProjectMenu_Click(object sender, System.EventArgs e)
		{
			if( m_DFProject != null )
				m_DFProject.Visible = !m_DFProject.Visible;
		}

		private void viewPropertyMenu_Click(object sender, System.EventArgs e)
		{
			if( m_DFProperty != null )
				m_DFProperty.Visible = !m_DFProperty.Visible;
		}

		private void viewWatchMenu_Click(object sender, System.EventArgs e)
		{
			if( m_DFWatch != null )
				m_DFWatch.Visible = !m_DFWatch.Visible;
		}

		private void viewTestingMenu_Click(object sender, System.EventArgs e)
		{
			if( m_DFTesting != null )
				m_DFTesting.Visible = !m_DFTesting.Visible;
		}

		private void viewCodeMenu_Click(object sender, System.EventArgs e)
		{
			if( m_DFCode != null )
				m_DFCode.Visible = !m_DFCode.Visible;
		}

		private void layoutOneMenu_Click(object sender, System.EventArgs e)
		{
			ClearLayout();   
			m_DFBar1.DockFloatStyle = SOLVETOR.DockFloatNet.DockFloat.DOCK_TOP;
			m_DFBar1.Visible = true;
			m_DFBar1.SetInitialLayout();
			m_DFBar2.SetLayoutReference( m_DFBar1 );
			m_DFBar2.DockFloatStyle = SOLVETOR.DockFloatNet.DockFloat.DOCK_RIGHT;
			m_DFBar2.Visible = true;
			m_DFBar2.SetInitialLayout();
			m_DFProject.DockFloatStyle = SOLVETOR.DockFloatNet.DockFloat.DOCK_LEFT ;
			m_DFProject.Visible = true;
			m_DFProject.InitDockHW = 200;
			m_DFProject.SetInitialLayout();

			m_DFBrowser.DockFloatStyle = SOLVETOR.DockFloatNet.DockFloat.DOCK_BOTTOM;
			m_DFBrowser.Visible = true;
			m_DFBrowser.InitDockHW = 170;
			m_DFBrowser.SetLayoutReference( m_DFProject );
			m_DFBrowser.SetInitialLayout();

			m_DFDebug.DockFloatStyle = SOLVETOR.DockFloatNet.DockFloat.DOCK_LEFT;
			m_DFDebug.Visible = true;
			m_DFDebug.InitDockHW = 120;
			m_DFDebug.SetLayoutReference( m_DFBrowser );
			m_DFDebug.SetInitialLayout();

			m_DFProperty.DockFloatStyle = SOLVETOR.DockFloatNet.DockFloat.DOCK_BOTTOM;
			m_DFProperty.Visible = true;
			m_DFProperty.InitDockHW = 100;        
			m_DFProperty.PinStyle = SOLVETOR.DockFloatNet.PinType.PINDOWN;          
			m_DFProperty.SetInitialLayout();

			m_DFWatch.DockFloatStyle = SOLVETOR.DockFloatNet.DockFloat.DOCK_BOTTOM;
			m_DFWatch.Visible = true;
			m_DFWatch.InitDockHW = 240;
			m_DFWatch.PinStyle = SOLVETOR.DockFloatNet.PinType.PINDOWN;
			m_DFWatch.SetInitialLayout();

			m_DFTesting.DockFloatStyle = SOLVETOR.DockFloatNet.DockFloat.DOCK_BOTTOM ;
			m_DFTesting.Visible = true;
			m_DFTesting.InitDockHW = 140;
			m_DFTesting.PinStyle = SOLVETOR.DockFloatNet.PinType.PINDOWN;
			m_DFTesting.SetInitialLayout();

			m_DFCode.DockFloatStyle = SOLVETOR.DockFloatNet.DockFloat.DOCK_BOTTOM;
			m_DFCode.Visible = true;
			m_DFCode.InitDockHW = 140;
			m_DFCode.PinStyle = SOLVETOR.DockFloatNet.PinType.NONE;
			m_DFCode.SetInitialLayout();
		}

		private void CreateToolBar1()
		{
			ImageList imageList=new ImageList(); 
			imageList.Images.Add(new Icon(typeof( MDIDemo.MainFrame ),
				"NETHOOD.ICO"));	
			imageList.Images.Add(new Icon(typeof( MDIDemo.MainFrame ),
				"OPENFOLD.ICO")); 
			imageList.Images.Add(new Icon(typeof( MDIDemo.MainFrame ),
				"PRINTFLD.ICO"));
			imageList.Images.Add(new Icon(typeof( MDIDemo.MainFrame ),
				"RECYFULL.ICO")); 
			// create a toolbar and its buttons
			SOLVETOR.DockFloatNet.ToolBarEx tb = new SOLVETOR.DockFloatNet.ToolBarEx(); 
			tb.Buttons.Add(""); 
			tb.Buttons.Add(""); 
			tb.Buttons.Add("");
			tb.Buttons.Add("");
			tb.Buttons[3].Visible = false;
			// assign an image index to each button
			tb.Buttons[0].ImageIndex = 0; 
			tb.Buttons[1].ImageIndex = 1;
			tb.Buttons[2].ImageIndex = 2; 
			tb.Buttons[3].ImageIndex = 3;
			tb.ImageList = imageList;
			tb.TextAlign = ToolBarTextAlign.Right;
			imageList.ImageSize = new Size( 32 , 32 );
			//Add some standard Windows Buttons into Toolbar
			Button btn = new Button();
			btn.Text = "Button Control";
			tb.Add( btn );

			//Make the toolbar into a Floatable Control
			m_DFBar1 = new SOLVETOR.DockFloatNet.DockFloatToolBar();
			m_DFBar1.ToolBar = tb;
			m_DFBar1.Token = "ToolBar1";
			m_DFBar1.Text = "ToolBar1" ;
			m_DFBar1.DockFloatStyle = SOLVETOR.DockFloatNet.DockFloat.DOCK_TOP;
			m_DFBar1.Visible = true;
			m_DFBar1.SetInitialLayout();
	    
		}
		private void CreateToolBar2()
		{
			// create and assign the image list
			ImageList imageList1=new ImageList(); 

			//Add images from a bitmap
			imageList1.Images.Add(
				new Bitmap(
				typeof( MDIDemo.MainFrame ),"PAINT.BMP"));
			imageList1.Images.Add(
				new Bitmap(
				typeof( MDIDemo.MainFrame ),"COPY.BMP")); 			
			imageList1.TransparentColor = Color.Cyan;
			imageList1.Images.Add(
				new Bitmap(
				typeof( MDIDemo.MainFrame ),"CUT.BMP"));
			imageList1.Images.Add(
				new Bitmap(
				typeof( MDIDemo.MainFrame ),"HELP.BMP"));
			imageList1.Images.Add(
				new Bitmap(
				typeof( MDIDemo.MainFrame ),"OPEN.BMP")); 
			// create a toolbar and its buttons
			SOLVETOR.DockFloatNet.ToolBarEx tb = new SOLVETOR.DockFloatNet.ToolBarEx(); 
			tb.Buttons.Add(""); 
			tb.Buttons.Add("");
			tb.Buttons.Add(""); 
			tb.Buttons.Add("");
			tb.Buttons.Add("");
			// assign an image index to each button
			tb.Buttons[0].ImageIndex = 0; 
			tb.Buttons[1].ImageIndex = 1;
			tb.Buttons[2].ImageIndex = 2; 
			tb.Buttons[3].ImageIndex = 3;
			tb.Buttons[4].ImageIndex = 4; 
			tb.TextAlign = ToolBarTextAlign.Right;
			m_ToolBarEx2 = tb;
			//Add some standard windows buttons into toolbar
			m_ComboBox = new ComboBox();
			m_ComboBox.Items.Add( "Item1" );
			m_ComboBox.Items.Add( "Item2" );
			m_ComboBox.Width = 80;
			tb.Add( m_ComboBox );
			tb.Buttons[5].ImageIndex = 0;
			tb.ImageList = imageList1; 			

			//Make the toolbar into a Floatable Control
			m_DFBar2 = new SOLVETOR.DockFloatNet.DockFloatToolBar();
			m_DFBar2.ToolBar = tb;
			m_DFBar2.Token = "ToolBar2";
			m_DFBar2.Text = "ToolBar2";
			m_DFBar2.DockFloatStyle = SOLVETOR.DockFloatNet.DockFloat.DOCK_TOP ;
			m_DFBar2.Visible = true;
			m_DFBar2.SetInitialLayout();	  
		}
		private void MyDockStyleChangeHandler( object o , SOLVETOR.DockFloatNet.DockFloatStyleChangeEventArgs arg )
		{
			
			if( arg.DockFloatStyle == SOLVETOR.DockFloatNet.DockFloat.DOCK_LEFT ||
				arg.DockFloatStyle == SOLVETOR.DockFloatNet.DockFloat.DOCK_RIGHT )
			{
				if( o == m_DFBar2 )
				{
					m_ToolBarEx2.Remove( m_ComboBox );
				}
			}
			else if( o == m_DFBar2 )
			{
				m_ComboBox.Width = 80;
				m_ToolBarEx2.Add( m_ComboBox );
			}

		}

		private void menuHideButton_Click(object sender, System.EventArgs e)
		{
			m_DFBar1.ToolBar.Buttons[3].Visible = false;
			m_DFBar1.Relayout();
		}

		private void menuShowButton_Click(object sender, System.EventArgs e)
		{
			m_DFBar1.ToolBar.Buttons[3].Visible = true;
			m_DFBar1.Relayout();
		}
	}
}
