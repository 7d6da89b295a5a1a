Imports System.IO
Imports VBMDIDemo
Imports SOLVETOR.DockFloatNet
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The Visual Basic MDI demo's jobs, driven through MainFrame's menu items, the Testing panel's
''' buttons and the tool bars' drag handles.
''' </summary>
Public Class MainFrameTests

    ''' <summary>
    ''' Reads a private field of the frame by name and casts it; CType throws InvalidCastException
    ''' if the field holds something else.
    ''' </summary>
    Private Shared Function Panel(ByVal f As MainFrame, ByVal name As String) As DockFloatControl
        Return CType(Gui.Field(f, name), DockFloatControl)
    End Function

    ''' <summary>
    ''' Drags a bar by its handle toward a screen point, in steps, and lets go as soon as the bar
    ''' shows docked as wanted, as a user would.
    ''' </summary>
    Private Shared Sub DragBar(ByVal bar As DockFloatControl, ByVal target As Point, ByVal wanted As DockFloat)
        ' The drag handle is found by its type name's suffix. If no child matches, label stays
        ' Nothing and PointToScreen throws; if several match, the last one is used.
        Dim label As Control = Nothing
        For Each c As Control In bar.Controls
            If c.GetType().Name.EndsWith("DragLabel") Then label = c
        Next
        ' The press point, (5, 5) inside the handle in screen coordinates, is where every step is
        ' measured from.
        Dim start As Point = label.PointToScreen(New Point(5, 5))
        Gui.Mouse(label, "OnMouseDown", 5, 5)
        Dim p As New Point(5, 5)
        Dim i As Integer = 1
        ' At most ten steps, stopping as soon as the bar reports the wanted style, so the button
        ' is let go where the dock first takes effect.
        While i <= 10 AndAlso bar.DockFloatStyle <> wanted
            ' Step i goes i tenths of the way with integer division: start X 100, target X 205,
            ' step 3 gives 100 + 315 \ 10 = 131. Each screen point is turned into handle
            ' coordinates from where the handle is at that moment.
            p = label.PointToClient(New Point(start.X + (target.X - start.X) * i \ 10, start.Y + (target.Y - start.Y) * i \ 10))
            Gui.Mouse(label, "OnMouseMove", p.X, p.Y)
            i += 1
        End While
        ' Release is at the last point moved to, or at (5, 5) if no step ran because the bar
        ' already had the wanted style.
        Gui.Mouse(label, "OnMouseUp", p.X, p.Y)
    End Sub

    <Fact>
    Public Sub StartsWithToolBarsAndSevenPanels()
        Gui.Run(Gui.NewDir(), AddressOf StartScenario)
    End Sub

    Private Shared Sub StartScenario()
        Dim f As MainFrame = Gui.Start(Of MainFrame)()
        Assert.True(f.IsMdiContainer)
        Assert.Equal(New Rectangle(40, 100, 760, 500), f.Bounds)
        Dim bar1 As DockFloatToolBar = CType(Gui.Field(f, "m_DFBar1"), DockFloatToolBar)
        Dim bar2 As DockFloatToolBar = CType(Gui.Field(f, "m_DFBar2"), DockFloatToolBar)
        Assert.Equal(DockFloat.Top, bar1.DockFloatStyle)
        Assert.Equal(DockFloat.Top, bar2.DockFloatStyle)
        ' ToolBar1's fourth button is created hidden, and the combo box is added onto ToolBar2's
        ' bar.
        Assert.False(bar1.ToolBar.Buttons(3).Visible)
        Assert.Same(bar2.ToolBar, CType(Gui.Field(f, "m_ComboBox"), ComboBox).Parent)
        Dim project As DockFloatControl = Panel(f, "m_DFProject")
        Assert.Equal(DockFloat.Top, project.DockFloatStyle)
        Assert.Equal(130, project.Height)
        Assert.NotNull(project.Icon)
        Assert.Equal(PinType.Show, Panel(f, "m_DFBrowser").PinStyle)
        Assert.Equal(DockFloat.Right, Panel(f, "m_DFTesting").DockFloatStyle)
        Dim debug As DockFloatControl = Panel(f, "m_DFDebug")
        Dim prop As DockFloatControl = Panel(f, "m_DFProperty")
        ' Property is set Floating but given Debug as layout reference; the test expects it docked
        ' Left in Debug's exact bounds while Debug is not visible.
        Assert.Equal(DockFloat.Left, prop.DockFloatStyle)
        Assert.True(prop.Visible AndAlso Not debug.Visible)
        Assert.Equal(debug.Bounds, prop.Bounds)
        Dim code As DockFloatControl = Panel(f, "m_DFCode")
        Dim watch As DockFloatControl = Panel(f, "m_DFWatch")
        Assert.Equal(DockFloat.Floating, watch.DockFloatStyle)
        ' Watch takes Code as its reference, so both are expected in the same container.
        Assert.Same(code.Parent, watch.Parent)
        f.Close()
    End Sub

    <Fact>
    Public Sub ViewMenuHidesAndShowsEachPanelAndBar()
        Gui.Run(Gui.NewDir(), AddressOf ViewScenario)
    End Sub

    Private Shared Sub ViewScenario()
        Dim f As MainFrame = Gui.Start(Of MainFrame)()
        ' Each row pairs a View menu item with the field of the panel or bar it toggles.
        Dim items As String(,) = {{"viewBrowserMenu", "m_DFBrowser"}, {"viewDebugMenu", "m_DFDebug"},
            {"viewProjectMenu", "m_DFProject"}, {"viewPropertyMenu", "m_DFProperty"},
            {"viewWatchMenu", "m_DFWatch"}, {"viewTestingMenu", "m_DFTesting"}, {"viewCodeMenu", "m_DFCode"},
            {"viewToolBar1Menu", "m_DFBar1"}, {"viewToolBar2Menu", "m_DFBar2"}}
        For i As Integer = 0 To items.GetLength(0) - 1
            Dim p As DockFloatControl = Panel(f, items(i, 1))
            Dim shown As Boolean = p.Visible
            ' The check mark is expected to follow the panel's Shown and Hidden handlers, not the
            ' click handler.
            Dim item As MenuItem = Gui.Click(f, items(i, 0))
            Assert.Equal(Not shown, p.Visible)
            Assert.Equal(Not shown, item.Checked)
            ' A second click must restore the starting visibility and check mark, so each row
            ' leaves the frame as it found it.
            Gui.Click(f, items(i, 0))
            Assert.Equal(shown, p.Visible)
            Assert.Equal(shown, item.Checked)
        Next
        f.Close()
    End Sub

    <Fact>
    Public Sub LayoutOnePlacesBarsAndPanelsAnew()
        Gui.Run(Gui.NewDir(), AddressOf LayoutScenario)
    End Sub

    Private Shared Sub LayoutScenario()
        Dim f As MainFrame = Gui.Start(Of MainFrame)()
        Gui.Click(f, "layoutOneMenu")
        Dim bar1 As DockFloatToolBar = CType(Gui.Field(f, "m_DFBar1"), DockFloatToolBar)
        Dim bar2 As DockFloatToolBar = CType(Gui.Field(f, "m_DFBar2"), DockFloatToolBar)
        ' Layout One docks ToolBar2 Right with ToolBar1 as reference, so both share a parent and
        ' touch edge to edge.
        Assert.Same(bar1.Parent, bar2.Parent)
        Assert.Equal(bar1.Right, bar2.Left)
        Dim project As DockFloatControl = Panel(f, "m_DFProject")
        Dim browser As DockFloatControl = Panel(f, "m_DFBrowser")
        Dim debug As DockFloatControl = Panel(f, "m_DFDebug")
        Assert.Equal(DockFloat.Left, project.DockFloatStyle)
        ' Project's InitDockHW of 200 becomes its width when docked Left.
        Assert.Equal(200, project.Width)
        ' A split shares its slider between the two sides, so a set size comes out a little less.
        Assert.InRange(browser.Height, 115, 120)
        Assert.InRange(debug.Width, 75, 80)
        ' Browser sits below Project, and Debug, docked Left with Browser as reference, shares its
        ' row on the left.
        Assert.True(browser.Top > project.Bottom AndAlso debug.Top = browser.Top AndAlso debug.Right < browser.Left)
        For Each name As String In New String() {"m_DFProperty", "m_DFWatch", "m_DFTesting", "m_DFCode"}
            Assert.Equal(DockFloat.Bottom, Panel(f, name).DockFloatStyle)
        Next
        Assert.Equal(PinType.Show, Panel(f, "m_DFWatch").PinStyle)
        Assert.Equal(PinType.Hide, Panel(f, "m_DFCode").PinStyle)
        f.Close()
    End Sub

    <Fact>
    Public Sub HideAndShowButtonRelayoutToolBar1()
        Gui.Run(Gui.NewDir(), AddressOf ButtonScenario)
    End Sub

    Private Shared Sub ButtonScenario()
        Dim f As MainFrame = Gui.Start(Of MainFrame)()
        Dim bar1 As DockFloatToolBar = CType(Gui.Field(f, "m_DFBar1"), DockFloatToolBar)
        Dim width As Integer = bar1.Width
        Gui.Click(f, "showButtonMenu")
        Assert.True(bar1.ToolBar.Buttons(3).Visible)
        ' Showing the button and calling Relayout should widen the bar by exactly one button
        ' width; hiding it brings back the starting width.
        Assert.Equal(width + bar1.ToolBar.ButtonSize.Width, bar1.Width)
        Gui.Click(f, "hideButtonMenu")
        Assert.False(bar1.ToolBar.Buttons(3).Visible)
        Assert.Equal(width, bar1.Width)
        f.Close()
    End Sub

    <Fact>
    Public Sub ToolBar2DropsItsComboOnASideAndTakesItBackFloatingAndOnTop()
        Gui.Run(Gui.NewDir(), AddressOf ComboScenario)
    End Sub

    Private Shared Sub ComboScenario()
        Dim f As MainFrame = Gui.Start(Of MainFrame)()
        Dim bar2 As DockFloatToolBar = CType(Gui.Field(f, "m_DFBar2"), DockFloatToolBar)
        Dim combo As ComboBox = CType(Gui.Field(f, "m_ComboBox"), ComboBox)
        Dim client As Control = Nothing
        ' The MDI client area gives the free screen area to drag into; if none is found, client
        ' stays Nothing and the next line throws.
        For Each c As Control In f.Controls
            If TypeOf c Is MdiClient Then client = c
        Next
        Dim free As Rectangle = client.RectangleToScreen(client.ClientRectangle)
        ' Four pixels inside the left edge at mid height docks the bar Left, and the style-change
        ' handler then removes the combo.
        DragBar(bar2, New Point(free.Left + 4, free.Top + free.Height \ 2), DockFloat.Left)
        Assert.Equal(DockFloat.Left, bar2.DockFloatStyle)
        Assert.Null(combo.Parent)
        ' Floated from the side, its frame takes the combo back in.
        DragBar(bar2, New Point(free.Left + free.Width \ 2, free.Top + free.Height \ 2), DockFloat.Floating)
        Assert.Same(bar2.ToolBar, combo.Parent)
        Assert.True(bar2.TopLevelControl.Bounds.Contains(combo.RectangleToScreen(combo.ClientRectangle)))
        ' Four pixels above the client area, 100 pixels from its right side, docks the bar Top
        ' again.
        DragBar(bar2, f.PointToScreen(New Point(f.ClientSize.Width - 100, -4)), DockFloat.Top)
        Assert.Equal(DockFloat.Top, bar2.DockFloatStyle)
        Assert.Same(bar2.ToolBar, combo.Parent)
        ' The handler resets the width to 80 before adding the combo back.
        Assert.Equal(80, combo.Width)
        ' The bar's place for the combo is as wide as the combo.
        Dim shown As Control = bar2.ToolBar.Parent
        Assert.True(shown.RectangleToScreen(shown.ClientRectangle).Contains(combo.RectangleToScreen(combo.ClientRectangle)))
        f.Close()
    End Sub

    <Fact>
    Public Sub TestingPanelSwitchesToAnMdiChildAndBack()
        Gui.Run(Gui.NewDir(), AddressOf MdiScenario)
    End Sub

    Private Shared Sub MdiScenario()
        Dim f As MainFrame = Gui.Start(Of MainFrame)()
        Dim testing As DockFloatControl = Panel(f, "m_DFTesting")
        Dim content As Control = testing.DockFloatContent
        ' The Testing content's own button moves it into an MDI child form of the frame.
        CType(Gui.Field(content, "switchToMDIButton"), Button).PerformClick()
        Gui.Pump()
        Assert.Equal(ControlType.MdiThis, testing.CurrentType)
        Dim child As Form = CType(content.Parent, Form)
        Assert.Same(f, child.MdiParent)
        ' Switching back puts the content in the panel again, keeping the Right dock set at load.
        CType(Gui.Field(content, "switchToDFButton"), Button).PerformClick()
        Gui.Pump()
        Assert.Equal(ControlType.DockFloat, testing.CurrentType)
        Assert.Same(testing, content.Parent)
        Assert.Equal(DockFloat.Right, testing.DockFloatStyle)
        f.Close()
    End Sub

    <Fact>
    Public Sub ClosingSavesTheLayoutAndTheNextStartRestoresIt()
        Dim dir As String = Gui.NewDir()
        ' Both runs share one directory, so the file written on closing is the one the second
        ' start loads.
        Gui.Run(dir, AddressOf SaveScenario)
        Assert.True(File.Exists(Path.Combine(dir, "MYVBMDITest.txt")))
        Gui.Run(dir, AddressOf RestoreScenario)
    End Sub

    Private Shared Sub SaveScenario()
        Dim f As MainFrame = Gui.Start(Of MainFrame)()
        Gui.Click(f, "layoutOneMenu")
        Gui.Click(f, "viewCodeMenu")
        f.Close()
    End Sub

    Private Shared Sub RestoreScenario()
        Dim f As MainFrame = Gui.Start(Of MainFrame)()
        Dim bar1 As DockFloatToolBar = CType(Gui.Field(f, "m_DFBar1"), DockFloatToolBar)
        Dim bar2 As DockFloatToolBar = CType(Gui.Field(f, "m_DFBar2"), DockFloatToolBar)
        Assert.Same(bar1.Parent, bar2.Parent)
        Assert.Equal(DockFloat.Left, Panel(f, "m_DFProject").DockFloatStyle)
        Assert.Equal(DockFloat.Bottom, Panel(f, "m_DFWatch").DockFloatStyle)
        ' Code was hidden when saved, so it should return hidden with its menu item unchecked.
        Assert.False(Panel(f, "m_DFCode").Visible)
        Assert.False(CType(Gui.Field(f, "viewCodeMenu"), MenuItem).Checked)
        f.Close()
    End Sub
End Class
