Partial Class MainFrame
    Inherits SOLVETOR.DockFloatNet.DockFrame

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents viewMenu As System.Windows.Forms.MenuItem
    Friend WithEvents viewCodeMenu As System.Windows.Forms.MenuItem
    Friend WithEvents viewTestingMenu As System.Windows.Forms.MenuItem
    Friend WithEvents viewWatchMenu As System.Windows.Forms.MenuItem
    Friend WithEvents viewPropertyMenu As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents layoutOneMenu As System.Windows.Forms.MenuItem
    Friend WithEvents viewBrowserMenu As System.Windows.Forms.MenuItem
    Friend WithEvents layoutMenu As System.Windows.Forms.MenuItem
    Friend WithEvents viewToolBar2Menu As System.Windows.Forms.MenuItem
    Friend WithEvents viewDebugMenu As System.Windows.Forms.MenuItem
    Friend WithEvents viewProjectMenu As System.Windows.Forms.MenuItem
    Friend WithEvents viewToolBar1Menu As System.Windows.Forms.MenuItem
    Friend WithEvents hideButtonMenu As System.Windows.Forms.MenuItem
    Friend WithEvents showButtonMenu As System.Windows.Forms.MenuItem
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.viewMenu = New System.Windows.Forms.MenuItem
        Me.viewBrowserMenu = New System.Windows.Forms.MenuItem
        Me.viewDebugMenu = New System.Windows.Forms.MenuItem
        Me.viewProjectMenu = New System.Windows.Forms.MenuItem
        Me.viewPropertyMenu = New System.Windows.Forms.MenuItem
        Me.viewWatchMenu = New System.Windows.Forms.MenuItem
        Me.viewTestingMenu = New System.Windows.Forms.MenuItem
        Me.viewCodeMenu = New System.Windows.Forms.MenuItem
        Me.viewToolBar1Menu = New System.Windows.Forms.MenuItem
        Me.viewToolBar2Menu = New System.Windows.Forms.MenuItem
        Me.layoutMenu = New System.Windows.Forms.MenuItem
        Me.layoutOneMenu = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.hideButtonMenu = New System.Windows.Forms.MenuItem
        Me.showButtonMenu = New System.Windows.Forms.MenuItem
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.viewMenu, Me.layoutMenu, Me.MenuItem1})
        '
        'viewMenu
        '
        Me.viewMenu.Index = 0
        Me.viewMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.viewBrowserMenu, Me.viewDebugMenu, Me.viewProjectMenu, Me.viewPropertyMenu, Me.viewWatchMenu, Me.viewTestingMenu, Me.viewCodeMenu, Me.viewToolBar1Menu, Me.viewToolBar2Menu})
        Me.viewMenu.Text = "&View"
        '
        'viewBrowserMenu
        '
        Me.viewBrowserMenu.Index = 0
        Me.viewBrowserMenu.Shortcut = System.Windows.Forms.Shortcut.CtrlB
        Me.viewBrowserMenu.Text = "&Browser"
        '
        'viewDebugMenu
        '
        Me.viewDebugMenu.Index = 1
        Me.viewDebugMenu.Shortcut = System.Windows.Forms.Shortcut.CtrlD
        Me.viewDebugMenu.Text = "&Debug"
        '
        'viewProjectMenu
        '
        Me.viewProjectMenu.Index = 2
        Me.viewProjectMenu.Text = "&Project"
        '
        'viewPropertyMenu
        '
        Me.viewPropertyMenu.Index = 3
        Me.viewPropertyMenu.Text = "Propert&y"
        '
        'viewWatchMenu
        '
        Me.viewWatchMenu.Index = 4
        Me.viewWatchMenu.Text = "&Watch"
        '
        'viewTestingMenu
        '
        Me.viewTestingMenu.Index = 5
        Me.viewTestingMenu.Text = "Testin&g"
        '
        'viewCodeMenu
        '
        Me.viewCodeMenu.Index = 6
        Me.viewCodeMenu.Text = "&Code"
        '
        'viewToolBar1Menu
        '
        Me.viewToolBar1Menu.Index = 7
        Me.viewToolBar1Menu.Text = "ToolBar1"
        '
        'viewToolBar2Menu
        '
        Me.viewToolBar2Menu.Index = 8
        Me.viewToolBar2Menu.Text = "ToolBar2"
        '
        'layoutMenu
        '
        Me.layoutMenu.Index = 1
        Me.layoutMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.layoutOneMenu})
        Me.layoutMenu.Text = "Layout"
        '
        'layoutOneMenu
        '
        Me.layoutOneMenu.Index = 0
        Me.layoutOneMenu.Text = "Layout One"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 2
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.hideButtonMenu, Me.showButtonMenu})
        Me.MenuItem1.Text = "ToolBarTest"
        '
        'hideButtonMenu
        '
        Me.hideButtonMenu.Index = 0
        Me.hideButtonMenu.Text = "HideButton"
        '
        'showButtonMenu
        '
        Me.showButtonMenu.Index = 1
        Me.showButtonMenu.Text = "ShowButton"
        '
        'MainFrame
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(292, 273)
        Me.Menu = Me.MainMenu1
        Me.Name = "MainFrame"
        Me.Text = "VB MDI Demo"

    End Sub

End Class
