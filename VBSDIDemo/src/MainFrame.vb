' Builds a main window that surrounds a tree view client area with three tool panes, reading the
' pane layout from an XML file on load and writing it back on close. Load adds a status bar and
' sizes the form, then CreateDFControls wraps a multiline text box, a list view and a tree view in
' DockFloatControl instances, each with its own caption, token, docking style and embedded icon.
' Menu handlers change the Debug pane's pin, close button, floating and docking, or move it with
' ReFloat and ReDock, and toggle each pane's visibility. The panes' Hidden and Shown events keep
' the View menu check marks in step.
Imports SOLVETOR.DockFloatNet
Imports System.ComponentModel

Partial Public Class MainFrame

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' WithEvents binds the Hidden and Shown handlers below to whatever instance is assigned here,
    ''' so assigning a new pane in CreateDFControls rewires them automatically.
    ''' </summary>
    Private WithEvents m_DFDebug As DockFloatControl
    Private WithEvents m_DFWatch As DockFloatControl
    Private WithEvents m_DFBrowser As DockFloatControl

    ''' <summary>
    ''' The file name is relative, so it resolves against the process working directory, the same
    ''' place Form1_Load reads it from.
    ''' </summary>
    Private Sub MainFrame_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
        ' save the layout to a file before closing
        SaveStatesToXMLFile("mytest.xml")
    End Sub

    ''' <summary>
    ''' The three pane fields are assigned only here through CreateDFControls, which is why every
    ''' menu handler first checks its pane against Nothing.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' load the layout saved earlier
        LoadStatesFromXMLFile("mytest.xml")

        ' Add a status bar
        Dim statBar As New StatusBar
        statBar.Dock = DockStyle.Bottom
        statBar.Panels.Add("Pane 1")
        statBar.Panels.Add("Pane 2")
        ' Setting Parent adds the status bar to the form's controls, and docking it at the bottom
        ' keeps it across the bottom edge when the form is resized.
        statBar.Parent = Me

        ' Window size
        Me.Width = 640
        Me.Height = 500

        ' Enable docking handle
        Me.DragAreaStyle = DragHandle.ctlTextFromDFPanel

        'Create DockFloatControls 
        CreateDFControls()

        ' Set the client area control
        Client = New TreeView
    End Sub

    ''' <summary>
    ''' Each pane follows the same order: content, caption, token and style are set before
    ''' SetInitialLayout, and the icon is assigned afterwards.
    ''' </summary>
    Private Sub CreateDFControls()

        ' Creating DockFloatControl for Debug
        m_DFDebug = New DockFloatControl
        Dim tb As New TextBox
        tb.Multiline = True

        m_DFDebug.DockFloatContent = tb
        m_DFDebug.Text = "Debug"
        m_DFDebug.Token = "DebugWin"
        ' The panes get different styles, AllowAll here, AllowDock for Watch and AllowFloat for
        ' Browser, so the same docking options give different behaviour per pane.
        m_DFDebug.DockFloatStyle = DockFloat.AllowAll

        ' Make layout
        m_DFDebug.SetInitialLayout()
        ' Icon(Type, String) looks up an embedded assembly resource named relative to MainFrame's
        ' namespace. A missing resource raises an exception during Load.
        Dim DebugIcon As New Icon(Me.GetType, "Debug.ICO")
        m_DFDebug.Icon = DebugIcon

        ' Creating DockFloatControl for Watch 
        m_DFWatch = New DockFloatControl
        m_DFWatch.DockFloatContent = New ListView
        m_DFWatch.Text = "Watch"
        m_DFWatch.Token = "WatchWin"
        m_DFWatch.DockFloatStyle = DockFloat.AllowDock

        ' Make layout
        m_DFWatch.SetInitialLayout()
        Dim WatchIcon As New Icon(Me.GetType, "Watch.ICO")
        m_DFWatch.Icon = WatchIcon

        ' Creating DockFloatControl for search browser  
        m_DFBrowser = New DockFloatControl
        m_DFBrowser.DockFloatContent = New TreeView
        m_DFBrowser.Text = "Browser"
        m_DFBrowser.Token = "BrowserWin"
        m_DFBrowser.DockFloatStyle = DockFloat.AllowFloat

        ' Make layout
        m_DFBrowser.SetInitialLayout()

        Dim BrowserIcon As New Icon(Me.GetType, "Browser.ICO")
        m_DFBrowser.Icon = BrowserIcon
    End Sub


    ''' <summary>
    ''' Only the Debug pane exposes pin, close button, float and docking options on the menu. Watch
    ''' and Browser get only the visibility toggles below.
    ''' </summary>
    Private Sub enableDebugMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles enableDebugMenu.Click
        ' enable pin
        If Not m_DFDebug Is Nothing Then
            m_DFDebug.PinStyle = PinType.Pin
        End If
    End Sub

    Private Sub disableDebugPin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles disableDebugPin.Click
        'disable pin
        If Not m_DFDebug Is Nothing Then
            m_DFDebug.PinStyle = PinType.Unpin
        End If
    End Sub

    Private Sub enableDebugCloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles enableDebugCloseButton.Click
        ' enable close button
        If Not m_DFDebug Is Nothing Then
            m_DFDebug.HasCloseButton = True
        End If
    End Sub

    Private Sub disableDebugCloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles disableDebugCloseButton.Click
        ' disable close button
        If Not m_DFDebug Is Nothing Then
            m_DFDebug.HasCloseButton = False
        End If
    End Sub

    Private Sub enableDebugFloat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles enableDebugFloat.Click
        ' enable float from docking
        If Not m_DFDebug Is Nothing Then
            m_DFDebug.CanFloat = True
        End If
    End Sub

    Private Sub disabelDebugFloat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles disabelDebugFloat.Click
        ' disable float from docking
        If Not m_DFDebug Is Nothing Then
            m_DFDebug.CanFloat = False
        End If
    End Sub

    Private Sub enableDebugDocking_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles enableDebugDocking.Click
        ' enable docking
        If Not m_DFDebug Is Nothing Then
            ' All four edges are switched together, so the menu offers no way to allow docking on
            ' one side only.
            m_DFDebug.CanDockLeft = True
            m_DFDebug.CanDockRight = True
            m_DFDebug.CanDockTop = True
            m_DFDebug.CanDockBottom = True
        End If
    End Sub

    Private Sub disableDebugDocking_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles disableDebugDocking.Click
        ' disable docking
        If Not m_DFDebug Is Nothing Then
            m_DFDebug.CanDockLeft = False
            m_DFDebug.CanDockRight = False
            m_DFDebug.CanDockTop = False
            m_DFDebug.CanDockBottom = False
        End If
    End Sub


    Private Sub floatDebugMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles floatDebugMenu.Click
        ' float debug 
        If Not m_DFDebug Is Nothing Then
            m_DFDebug.ReFloat()
        End If
    End Sub


    Private Sub dockDebugMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dockDebugMenu.Click
        ' dock debug
        If Not m_DFDebug Is Nothing Then
            m_DFDebug.ReDock()
        End If
    End Sub

    Private Sub viewDebugMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewDebugMenu.Click
        ' toggle visibility
        If Not m_DFDebug Is Nothing Then
            ' The new value is the inverse of the current Visible state. The menu check is not set
            ' here but through the Shown and Hidden handlers, so it follows the pane's actual
            ' state.
            m_DFDebug.Visible = Not m_DFDebug.Visible
        End If
    End Sub

    Private Sub viewWatchMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewWatchMenu.Click
        ' toggle visibility
        If Not m_DFWatch Is Nothing Then
            m_DFWatch.Visible = Not m_DFWatch.Visible
        End If
    End Sub

    Private Sub viewBrowserMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewBrowserMenu.Click
        ' toggle visibility
        If Not m_DFBrowser Is Nothing Then
            m_DFBrowser.Visible = Not m_DFBrowser.Visible
        End If
    End Sub

    ''' <summary>
    ''' The Checked state of the View menu items changes only in these event handlers, so it follows
    ''' whatever makes a pane raise Hidden or Shown, not only the menu clicks.
    ''' </summary>
    Private Sub m_DFBrowser_Hidden(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_DFBrowser.Hidden
        ' uncheck menu  
        viewBrowserMenu.Checked = False
    End Sub

    Private Sub m_DFBrowser_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_DFBrowser.Shown
        ' check menu item
        viewBrowserMenu.Checked = True
    End Sub

    Private Sub m_DFDebug_Hidden(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_DFDebug.Hidden
        ' uncheck menu  
        viewDebugMenu.Checked = False
    End Sub


    Private Sub m_DFDebug_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_DFDebug.Shown
        ' check menu item
        viewDebugMenu.Checked = True
    End Sub

    Private Sub m_DFWatch_Hidden(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_DFWatch.Hidden
        ' uncheck menu 
        viewWatchMenu.Checked = False
    End Sub

    Private Sub m_DFWatch_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_DFWatch.Shown
        ' check menu item
        viewWatchMenu.Checked = True
    End Sub
End Class
