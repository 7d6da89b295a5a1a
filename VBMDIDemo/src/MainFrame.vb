' Builds an MDI main window that hosts seven dockable panels and two dockable toolbars from
' DockFloatNet. On load it calls LoadStatesFromRegistry or LoadStatesFromFile, then creates each
' panel and toolbar and gives it a Token, caption, style and sizes before SetInitialLayout. On
' close it calls the matching save method with the same key or file name. View menu items toggle
' each panel's Visible, and the panels' Shown and Hidden events set the menu check marks. A layout
' menu clears the arrangement and rebuilds a fixed one by chaining panels with SetLayoutReference,
' and toolbar two drops its combo box when docked to a side.
#Region " Imports "

Imports System.ComponentModel
Imports Microsoft.Win32

Imports SOLVETOR.DockFloatNet

#End Region

Partial Public Class MainFrame

    ''' <summary>
    ''' Only the designer-built controls, such as the View menu items, exist after construction;
    ''' every panel and toolbar field is still Nothing until Form1_Load assigns it, which is why the
    ''' View handlers test for Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#Region " Main "

    'The main entrance for the application.
    <STAThread()> Shared Sub Main()
        ' Windows Forms needs the single-threaded apartment set by STAThread on the UI thread;
        ' Application.Run shows the form and runs its message loop until the form closes.
        Application.Run(New MainFrame())
    End Sub

#End Region

#Region " Members "

    ' Docking control demo.
    Private WithEvents m_DFProject As DockFloatControl
    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach to whatever object Form1_Load assigns to
    ''' these fields, so replacing one with a new instance moves the handlers with it.
    ''' </summary>
    Private WithEvents m_DFBrowser As DockFloatControl
    Private WithEvents m_DFDebug As DockFloatControl
    Private WithEvents m_DFWatch As DockFloatControl
    Private WithEvents m_DFProperty As DockFloatControl
    Private WithEvents m_DFTesting As DockFloatControl
    Private WithEvents m_DFCode As DockFloatControl

    ' For ToolBar demo.
    Private WithEvents m_DFBar1 As DockFloatToolBar
    Private WithEvents m_DFBar2 As DockFloatToolBar

    ' For ToolBar2 demo
    Private m_ComboBox As ComboBox
    ''' <summary>
    ''' Both are kept as fields so m_DFBar2_DockFloatStyleChanged can remove the combo box from
    ''' toolbar two and put it back later.
    ''' </summary>
    Private m_ToolBarEx2 As ToolBarEx

    ''' <summary>
    ''' Picks where layout state is kept: True uses a key under LocalMachine, False (the Boolean
    ''' default) uses a text file; Load and Closing branch on it the same way so state is read from
    ''' where it was written.
    ''' </summary>
    Private m_bRegistry As Boolean

#End Region

    Private Sub MainFrame_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        If m_bRegistry Then
            ' Same key and hive as the load call in Form1_Load; changing one without the other
            ' would read and write different places.
            SaveStatesToRegistry("MYVBMDITest", Registry.LocalMachine)
        Else
            SaveStatesToFile("MYVBMDITest.txt")
        End If
    End Sub


    ''' <summary>
    ''' States are loaded before any panel or toolbar exists; each one is created afterwards and
    ''' given a fixed Token, so a Token string must stay unchanged between runs for its saved
    ''' placement to be found.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Make this MDI.
        Me.IsMdiContainer = True

        ' Dock window demo.
        Me.Left = 40
        Me.Top = 100
        Me.Width = 760
        Me.Height = 500

        If m_bRegistry Then
            LoadStatesFromRegistry("MYVBMDITest", Registry.LocalMachine)
        Else
            LoadStatesFromFile("MYVBMDITest.txt")
        End If

        ' Create tool bar.
        CreateToolBar1()
        CreateToolBar2()

        ' Project is Tree View
        Me.m_DFProject = New DockFloatControl
        Me.m_DFProject.DockFloatContent = New TreeView
        ' Icon(Type, name) reads an embedded resource from the form's assembly, so the name must
        ' match an embedded file exactly.
        Dim projectIcon As New Icon(Me.GetType(), "project.ICO")
        Me.m_DFProject.Icon = projectIcon

        ' Browser is List View
        Me.m_DFBrowser = New DockFloatControl
        Me.m_DFBrowser.DockFloatContent = New ListView

        ' Debug is TextBox
        Me.m_DFDebug = New DockFloatControl
        Dim debugIcon As New Icon(Me.GetType(), "Debug.ICO")
        Me.m_DFDebug.Icon = debugIcon
        Dim txtDebug As New TextBox
        ' Without Multiline a TextBox keeps a single-line height and would not fill the panel's
        ' area.
        txtDebug.Multiline = True
        Me.m_DFDebug.DockFloatContent = txtDebug

        ' Property is List View
        Me.m_DFProperty = New DockFloatControl
        Me.m_DFProperty.DockFloatContent = New ListView

        ' Testing is User Control
        Me.m_DFTesting = New DockFloatControl
        Dim content As ControlAsContent = New ControlAsContent
        content.Visible = True
        Me.m_DFTesting.DockFloatContent = content
        ' SetMyDF is called after the content has been placed in m_DFTesting, handing the content
        ' a reference to the panel that now holds it.
        content.SetMyDF(Me.m_DFTesting)

        ' Watch is Tree View
        Me.m_DFWatch = New DockFloatControl
        Me.m_DFWatch.DockFloatContent = New TreeView

        ' Code is List View
        Me.m_DFCode = New DockFloatControl
        Me.m_DFCode.DockFloatContent = New ListView

        ' Set Token same as persistence because it's static defined.
        m_DFProject.Token = "DFProject"
        m_DFProject.Text = "Project"
        m_DFProject.DockFloatStyle = DockFloat.Top
        m_DFProject.InitDockHW = 130
        ' Every panel below follows this order: Token and caption, style, reference and Init
        ' sizes, then SetInitialLayout last, after every value it may read has been set.
        m_DFProject.SetInitialLayout()

        m_DFDebug.Token = "DFDebug"
        m_DFDebug.Text = "Debug"
        m_DFDebug.DockFloatStyle = DockFloat.Left
        m_DFDebug.InitDockHW = 190
        m_DFDebug.InitFloatLeft = 50
        m_DFDebug.InitFloatTop = 120
        m_DFDebug.SetInitialLayout()

        m_DFProperty.Token = "DFProperty"
        m_DFProperty.Text = "Property"
        ' Default is dock to the order reference control.
        m_DFProperty.SetLayoutReference(m_DFDebug)
        ' Property is set to float yet still receives Debug as its layout reference, which is set
        ' up just above so the reference already has its layout.
        m_DFProperty.DockFloatStyle = DockFloat.Floating
        m_DFProperty.InitDockHW = 40
        m_DFProperty.InitFloatLeft = 50
        m_DFProperty.InitFloatTop = 120
        m_DFProperty.SetInitialLayout()

        m_DFBrowser.Token = "DFBrowser"
        m_DFBrowser.Text = "Browser"
        m_DFBrowser.DockFloatStyle = DockFloat.Right
        m_DFBrowser.InitDockHW = 240
        m_DFBrowser.InitFloatLeft = 250
        m_DFBrowser.InitFloatTop = 120
        m_DFBrowser.PinStyle = PinType.Show
        m_DFBrowser.SetInitialLayout()

        ' The Token is used exactly as written; any change to the string detaches the panel from
        ' state saved under it.
        m_DFTesting.Token = "DFTesging"
        m_DFTesting.Text = "Testing"
        m_DFTesting.DockFloatStyle = DockFloat.Right
        m_DFTesting.InitDockHW = 240
        m_DFTesting.InitFloatLeft = 250
        m_DFTesting.InitFloatTop = 120
        m_DFTesting.SetInitialLayout()

        m_DFCode.Token = "DFCodeReview"
        m_DFCode.Text = "Code Review"
        m_DFCode.DockFloatStyle = DockFloat.Floating
        m_DFCode.InitDockHW = 240
        m_DFCode.InitFloatLeft = 250
        m_DFCode.InitFloatTop = 120
        m_DFCode.SetInitialLayout()

        m_DFWatch.Token = "DFWatch"
        m_DFWatch.Text = "Watch"
        m_DFWatch.DockFloatStyle = DockFloat.Floating
        m_DFWatch.InitDockHW = 240
        m_DFWatch.InitFloatLeft = 250
        m_DFWatch.InitFloatTop = 120
        ' Code is laid out before Watch names it as its reference, the same order used for
        ' Property after Debug.
        m_DFWatch.SetLayoutReference(m_DFCode)
        m_DFWatch.SetInitialLayout()

    End Sub

    ' For tool bar test
    Private Sub CreateToolBar1()
        Dim imList As ImageList = New ImageList
        imList.Images.Add(New Icon(Me.GetType(), "NETHOOD.ICO"))
        imList.Images.Add(New Icon(Me.GetType(), "OPENFOLD.ICO"))
        imList.Images.Add(New Icon(Me.GetType(), "PRINTFLD.ICO"))
        imList.Images.Add(New Icon(Me.GetType(), "RECYFULL.ICO"))

        Dim toolBar As ToolBarEx = New ToolBarEx
        toolBar.Buttons.Add("")
        toolBar.Buttons.Add("")
        toolBar.Buttons.Add("")
        toolBar.Buttons.Add("")
        ' Button 3 starts hidden; hideButtonMenu and showButtonMenu flip this same index later, so
        ' the button count here and that index must stay in step.
        toolBar.Buttons(3).Visible = False

        ' Each button i shows image i in the order the four icons were added to imList.
        toolBar.Buttons(0).ImageIndex = 0
        toolBar.Buttons(1).ImageIndex = 1
        toolBar.Buttons(2).ImageIndex = 2
        toolBar.Buttons(3).ImageIndex = 3

        toolBar.ImageList = imList
        toolBar.TextAlign = ToolBarTextAlign.Right
        imList.ImageSize = New Size(32, 32)

        Dim btn As Button = New Button
        btn.Text = "Button Control"
        ' Unlike the image buttons, this adds a full Button control onto the toolbar.
        toolBar.Add(btn)

        Me.m_DFBar1 = New DockFloatToolBar
        Me.m_DFBar1.ToolBar = toolBar
        ' If one want to put it in FrameElement, then impl SetLayoutReference() function.
        m_DFBar1.Token = "ToolBar1"
        m_DFBar1.Text = "ToolBar1"
        m_DFBar1.DockFloatStyle = DockFloat.Top
        m_DFBar1.Visible = True

        ' Toolbar one gets Token, caption and Top style before SetInitialLayout, the same order
        ' used for the panels.
        m_DFBar1.SetInitialLayout()

    End Sub 'Create ToolBar1

    Private Sub CreateToolBar2()
        Dim imList As ImageList = New ImageList
        imList.Images.Add(New Bitmap(Me.GetType(), "PAINT.BMP"))
        imList.Images.Add(New Bitmap(Me.GetType(), "COPY.BMP"))
        imList.TransparentColor = Color.Cyan

        imList.Images.Add(New Bitmap(Me.GetType(), "CUT.BMP"))
        imList.Images.Add(New Bitmap(Me.GetType(), "HELP.BMP"))
        imList.Images.Add(New Bitmap(Me.GetType(), "OPEN.BMP"))

        Dim toolBar As ToolBarEx = New ToolBarEx

        ' Adding toolbar button.
        toolBar.Buttons.Add("")
        toolBar.Buttons.Add("")
        toolBar.Buttons.Add("")
        toolBar.Buttons.Add("")
        toolBar.Buttons.Add("")

        toolBar.Buttons(0).ImageIndex = 0
        toolBar.Buttons(1).ImageIndex = 1
        toolBar.Buttons(2).ImageIndex = 2
        toolBar.Buttons(3).ImageIndex = 3
        toolBar.Buttons(4).ImageIndex = 4

        toolBar.TextAlign = ToolBarTextAlign.Right

        ' The toolbar is stored so the style-change handler can later remove and re-add the combo
        ' box on it.
        Me.m_ToolBarEx2 = toolBar

        Me.m_ComboBox = New ComboBox
        m_ComboBox.Items.Add("Item1")
        m_ComboBox.Items.Add("Item2")
        m_ComboBox.Width = 80

        toolBar.Add(Me.m_ComboBox)


        ' Indices 0 to 4 are the five buttons added above; index 5 is used only after the combo
        ' box has been added, so this line must stay below that Add.
        toolBar.Buttons(5).ImageIndex = 0

        ' The image list is attached after every ImageIndex is set; each index refers to a bitmap
        ' position in add order, 0 being PAINT.BMP.
        toolBar.ImageList = imList
        Me.m_DFBar2 = New DockFloatToolBar
        Me.m_DFBar2.ToolBar = toolBar

        m_DFBar2.Token = "ToolBar2"
        m_DFBar2.Text = "ToolBar2"
        m_DFBar2.DockFloatStyle = DockFloat.Top
        m_DFBar2.Visible = True

        m_DFBar2.SetInitialLayout()
    End Sub 'CreateToolBar2


    ''' <summary>
    ''' Each View handler flips Visible only; the check mark changes in the matching Shown or Hidden
    ''' handler further down, not here.
    ''' </summary>
    Private Sub viewBrowserMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewBrowserMenu.Click
        If Not Me.m_DFBrowser Is Nothing Then
            Me.m_DFBrowser.Visible = Not Me.m_DFBrowser.Visible
        End If
    End Sub

    Private Sub viewDebugMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewDebugMenu.Click
        If Not Me.m_DFDebug Is Nothing Then
            Me.m_DFDebug.Visible = Not Me.m_DFDebug.Visible
        End If
    End Sub

    Private Sub viewProjectMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewProjectMenu.Click
        If Not Me.m_DFProject Is Nothing Then
            Me.m_DFProject.Visible = Not Me.m_DFProject.Visible
        End If
    End Sub

    Private Sub viewPropertyMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewPropertyMenu.Click
        If Not Me.m_DFProperty Is Nothing Then
            Me.m_DFProperty.Visible = Not Me.m_DFProperty.Visible
        End If
    End Sub

    Private Sub viewWatchMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewWatchMenu.Click
        If Not Me.m_DFWatch Is Nothing Then
            Me.m_DFWatch.Visible = Not Me.m_DFWatch.Visible
        End If
    End Sub

    Private Sub viewTestingMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewTestingMenu.Click
        If Not Me.m_DFTesting Is Nothing Then
            Me.m_DFTesting.Visible = Not Me.m_DFTesting.Visible
        End If
    End Sub

    Private Sub viewCodeMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewCodeMenu.Click
        If Not Me.m_DFCode Is Nothing Then
            Me.m_DFCode.Visible = Not Me.m_DFCode.Visible
        End If
    End Sub

    ' Dock window show/hide event delegate
    Private Sub m_DFBrowser_Hidden(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_DFBrowser.Hidden
        ' Each Shown/Hidden pair below mirrors one panel's or toolbar's visibility onto its View
        ' menu item; these handlers are the only places in this class where the check marks
        ' change.
        viewBrowserMenu.Checked = False
    End Sub

    Private Sub m_DFBrowser_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_DFBrowser.Shown
        viewBrowserMenu.Checked = True
    End Sub

    Private Sub m_DFCode_Hidden(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_DFCode.Hidden
        viewCodeMenu.Checked = False
    End Sub

    Private Sub m_DFCode_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_DFCode.Shown
        viewCodeMenu.Checked = True
    End Sub

    Private Sub m_DFDebug_Hidden(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_DFDebug.Hidden
        viewDebugMenu.Checked = False
    End Sub

    Private Sub m_DFDebug_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_DFDebug.Shown
        viewDebugMenu.Checked = True
    End Sub

    Private Sub m_DFProject_Hidden(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_DFProject.Hidden
        viewProjectMenu.Checked = False
    End Sub

    Private Sub m_DFProject_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_DFProject.Shown
        viewProjectMenu.Checked = True
    End Sub

    Private Sub m_DFProperty_Hidden(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_DFProperty.Hidden
        viewPropertyMenu.Checked = False
    End Sub

    Private Sub m_DFProperty_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_DFProperty.Shown
        viewPropertyMenu.Checked = True
    End Sub

    Private Sub m_DFTesting_Hidden(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_DFTesting.Hidden
        viewTestingMenu.Checked = False
    End Sub

    Private Sub m_DFTesting_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_DFTesting.Shown
        viewTestingMenu.Checked = True
    End Sub

    Private Sub m_DFWatch_Hidden(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_DFWatch.Hidden
        viewWatchMenu.Checked = False
    End Sub

    Private Sub m_DFWatch_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_DFWatch.Shown
        viewWatchMenu.Checked = True
    End Sub

    Private Sub m_DFBar1_Hidden(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_DFBar1.Hidden
        viewToolBar1Menu.Checked = False
    End Sub

    Private Sub m_DFBar1_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_DFBar1.Shown
        viewToolBar1Menu.Checked = True
    End Sub

    Private Sub m_DFBar2_Hidden(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_DFBar2.Hidden
        viewToolBar2Menu.Checked = False
    End Sub

    Private Sub m_DFBar2_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_DFBar2.Shown
        viewToolBar2Menu.Checked = True
    End Sub

    ' Handle DockFloat style change.
    Private Sub m_DFBar2_DockFloatStyleChanged(ByVal sender As System.Object, ByVal e As SOLVETOR.DockFloatNet.DockFloatStyleChangeEventArgs) Handles m_DFBar2.DockFloatStyleChanged
        ' Docked Left or Right the combo box is removed; any other style (Top, Bottom, Floating)
        ' puts it back at the 80 width set at creation. For example, dragging the bar from Top to
        ' Left removes it, and dragging it back to Top adds it again.
        If e.DockFloatStyle = DockFloat.Left Or e.DockFloatStyle = DockFloat.Right Then
            m_ToolBarEx2.Remove(Me.m_ComboBox)
        Else
            Me.m_ComboBox.Width = 80
            m_ToolBarEx2.Add(Me.m_ComboBox)
        End If

    End Sub

    Private Sub viewToolBar1Menu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewToolBar1Menu.Click
        If Not Me.m_DFBar1 Is Nothing Then
            Me.m_DFBar1.Visible = Not Me.m_DFBar1.Visible
        End If
    End Sub

    Private Sub viewToolBar2Menu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles viewToolBar2Menu.Click
        If Not Me.m_DFBar2 Is Nothing Then
            Me.m_DFBar2.Visible = Not Me.m_DFBar2.Visible
        End If
    End Sub

    ''' <summary>
    ''' After ClearLayout, each panel is given its style, Visible, size and any reference before its
    ''' own SetInitialLayout, in this order; a panel that references another (Bar2 to Bar1, Browser
    ''' to Project, Debug to Browser) is placed after that one, so reordering these blocks would
    ''' point a panel at a reference not yet laid out.
    ''' </summary>
    Private Sub layoutOneMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles layoutOneMenu.Click
        ' -------- Demos some default layout.
        ' Clear old layout
        ClearLayout()

        ' Merge into one line: ToolBar1 + ToolBar2
        Me.m_DFBar1.DockFloatStyle = DockFloat.Top
        Me.m_DFBar1.Visible = True
        Me.m_DFBar1.SetInitialLayout()

        ' Layout does reference
        Me.m_DFBar2.SetLayoutReference(Me.m_DFBar1)
        Me.m_DFBar2.DockFloatStyle = DockFloat.Right
        Me.m_DFBar2.Visible = True
        Me.m_DFBar2.SetInitialLayout()

        ' Merge into one line: ToolBar1 + ToolBar2 + Project
        Me.m_DFProject.DockFloatStyle = DockFloat.Left
        Me.m_DFProject.Visible = True
        Me.m_DFProject.InitDockHW = 200
        Me.m_DFProject.SetInitialLayout()

        ' Merge into two line:
        ' Line one: ToolBar1 + ToolBar2 + Project
        ' Line two: Browser
        Me.m_DFBrowser.DockFloatStyle = DockFloat.Bottom
        Me.m_DFBrowser.Visible = True
        ' Browser and Debug are sized through Height and Width here, while the other panels in
        ' this routine use InitDockHW.
        Me.m_DFBrowser.Height = 120
        Me.m_DFBrowser.SetLayoutReference(Me.m_DFProject)
        Me.m_DFBrowser.SetInitialLayout()

        ' Merge into three line:
        ' Line one: ToolBar1 + ToolBar2 + Project
        ' Line two: Browser + Debug
        ' Line three: Property + Testing + Code + Watch
        Me.m_DFDebug.DockFloatStyle = DockFloat.Left
        Me.m_DFDebug.Visible = True
        Me.m_DFDebug.Width = 80
        Me.m_DFDebug.SetLayoutReference(Me.m_DFBrowser)
        Me.m_DFDebug.SetInitialLayout()

        ' The four bottom panels get no reference in this routine; they rely on the Bottom style
        ' and the order of their SetInitialLayout calls.
        Me.m_DFProperty.DockFloatStyle = DockFloat.Bottom
        Me.m_DFProperty.Visible = True
        Me.m_DFProperty.InitDockHW = 140
        Me.m_DFProperty.PinStyle = PinType.Show
        Me.m_DFProperty.SetInitialLayout()

        Me.m_DFWatch.DockFloatStyle = DockFloat.Bottom
        Me.m_DFWatch.Visible = True
        Me.m_DFWatch.InitDockHW = 240
        Me.m_DFWatch.PinStyle = PinType.Show
        Me.m_DFWatch.SetInitialLayout()

        Me.m_DFTesting.DockFloatStyle = DockFloat.Bottom
        Me.m_DFTesting.Visible = True
        Me.m_DFTesting.InitDockHW = 140
        Me.m_DFTesting.PinStyle = PinType.Show
        Me.m_DFTesting.SetInitialLayout()

        Me.m_DFCode.DockFloatStyle = DockFloat.Bottom
        Me.m_DFCode.Visible = True
        Me.m_DFCode.InitDockHW = 140
        ' Code is the one bottom panel given PinType.Hide; Property, Watch and Testing get
        ' PinType.Show.
        Me.m_DFCode.PinStyle = PinType.Hide
        Me.m_DFCode.SetInitialLayout()

    End Sub

    Private Sub hideButtonMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles hideButtonMenu.Click

        ' Index 3 is the button created hidden in CreateToolBar1; reaching it through
        ' m_DFBar1.ToolBar works only after CreateToolBar1 has run.
        Me.m_DFBar1.ToolBar.Buttons(3).Visible = False
        ' Relayout runs after the visibility change so the bar is laid out for the new set of
        ' visible buttons.
        Me.m_DFBar1.Relayout()
    End Sub

    Private Sub showButtonMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles showButtonMenu.Click

        ' Same button as the hide handler; Relayout again follows the visibility change so the bar
        ' is laid out for the new set of buttons.
        Me.m_DFBar1.ToolBar.Buttons(3).Visible = True
        Me.m_DFBar1.Relayout()

    End Sub
End Class
