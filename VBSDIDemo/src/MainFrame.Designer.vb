Partial Public Class MainFrame
    Inherits SOLVETOR.DockFloatNet.DockFrame

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents viewWatchMenu As System.Windows.Forms.MenuItem
    Friend WithEvents viewBrowserMenu As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents enableDebugMenu As System.Windows.Forms.MenuItem
    Friend WithEvents disableDebugPin As System.Windows.Forms.MenuItem
    Friend WithEvents enableDebugCloseButton As System.Windows.Forms.MenuItem
    Friend WithEvents disableDebugCloseButton As System.Windows.Forms.MenuItem
    Friend WithEvents enableDebugFloat As System.Windows.Forms.MenuItem
    Friend WithEvents disabelDebugFloat As System.Windows.Forms.MenuItem
    Friend WithEvents enableDebugDocking As System.Windows.Forms.MenuItem
    Friend WithEvents disableDebugDocking As System.Windows.Forms.MenuItem
    Friend WithEvents floatDebugMenu As System.Windows.Forms.MenuItem
    Friend WithEvents dockDebugMenu As System.Windows.Forms.MenuItem
    Friend WithEvents viewDebugMenu As System.Windows.Forms.MenuItem

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.viewDebugMenu = New System.Windows.Forms.MenuItem
        Me.viewWatchMenu = New System.Windows.Forms.MenuItem
        Me.viewBrowserMenu = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.enableDebugMenu = New System.Windows.Forms.MenuItem
        Me.disableDebugPin = New System.Windows.Forms.MenuItem
        Me.enableDebugCloseButton = New System.Windows.Forms.MenuItem
        Me.disableDebugCloseButton = New System.Windows.Forms.MenuItem
        Me.enableDebugFloat = New System.Windows.Forms.MenuItem
        Me.disabelDebugFloat = New System.Windows.Forms.MenuItem
        Me.enableDebugDocking = New System.Windows.Forms.MenuItem
        Me.disableDebugDocking = New System.Windows.Forms.MenuItem
        Me.floatDebugMenu = New System.Windows.Forms.MenuItem
        Me.dockDebugMenu = New System.Windows.Forms.MenuItem
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem3})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.viewDebugMenu, Me.viewWatchMenu, Me.viewBrowserMenu})
        Me.MenuItem1.Text = "&View"
        '
        'viewDebugMenu
        '
        Me.viewDebugMenu.Index = 0
        Me.viewDebugMenu.Shortcut = System.Windows.Forms.Shortcut.CtrlD
        Me.viewDebugMenu.Text = "&Debug"
        '
        'viewWatchMenu
        '
        Me.viewWatchMenu.Index = 1
        Me.viewWatchMenu.Text = "&Watch"
        '
        'viewBrowserMenu
        '
        Me.viewBrowserMenu.Index = 2
        Me.viewBrowserMenu.Text = "Browser"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 1
        Me.MenuItem3.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.enableDebugMenu, Me.disableDebugPin, Me.enableDebugCloseButton, Me.disableDebugCloseButton, Me.enableDebugFloat, Me.disabelDebugFloat, Me.enableDebugDocking, Me.disableDebugDocking, Me.floatDebugMenu, Me.dockDebugMenu})
        Me.MenuItem3.Text = "Method/Property"
        '
        'enableDebugMenu
        '
        Me.enableDebugMenu.Index = 0
        Me.enableDebugMenu.Text = "Enable Debug's Pin"
        '
        'disableDebugPin
        '
        Me.disableDebugPin.Index = 1
        Me.disableDebugPin.Text = "Disable Debug's Pin"
        '
        'enableDebugCloseButton
        '
        Me.enableDebugCloseButton.Index = 2
        Me.enableDebugCloseButton.Text = "Enable Debug's Close Button"
        '
        'disableDebugCloseButton
        '
        Me.disableDebugCloseButton.Index = 3
        Me.disableDebugCloseButton.Text = "Disable Debug's Close Button"
        '
        'enableDebugFloat
        '
        Me.enableDebugFloat.Index = 4
        Me.enableDebugFloat.Text = "Enable Debug's Float"
        '
        'disabelDebugFloat
        '
        Me.disabelDebugFloat.Index = 5
        Me.disabelDebugFloat.Text = "Disable Debug's Float"
        '
        'enableDebugDocking
        '
        Me.enableDebugDocking.Index = 6
        Me.enableDebugDocking.Text = "Enable Debug's Docking"
        '
        'disableDebugDocking
        '
        Me.disableDebugDocking.Index = 7
        Me.disableDebugDocking.Text = "Disable Debug's Docking"
        '
        'floatDebugMenu
        '
        Me.floatDebugMenu.Index = 8
        Me.floatDebugMenu.Text = "Float Debug"
        '
        'dockDebugMenu
        '
        Me.dockDebugMenu.Index = 9
        Me.dockDebugMenu.Text = "Dock Debug"
        '
        'MainFrame
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(292, 273)
        Me.Menu = Me.MainMenu1
        Me.Name = "Form1"
        Me.Text = "VB SDI Demo"

    End Sub

End Class
