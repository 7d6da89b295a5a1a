Imports System.IO
Imports SDIDemo
Imports SOLVETOR.DockFloatNet
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The Visual Basic SDI demo's jobs, each driven through MainFrame's own menu items.
''' </summary>
Public Class MainFrameTests

    ''' <summary>
    ''' Fetches a panel through Gui.Field, so the name must be a MainFrame field as spelt, and a
    ''' WithEvents field is found through its underscore-prefixed backing field; an unknown name
    ''' throws MissingFieldException.
    ''' </summary>
    Private Shared Function Panel(ByVal f As MainFrame, ByVal name As String) As DockFloatControl
        Return CType(Gui.Field(f, name), DockFloatControl)
    End Function

    <Fact>
    Public Sub StartsWithThreePanelsAroundTheTree()
        ' Every scenario runs through Gui.Run in a fresh temp directory and its own AppDomain, so
        ' library statics start new and any layout file lands in that directory; a failed
        ' assertion comes back as an Exception holding its text.
        Gui.Run(Gui.NewDir(), AddressOf StartScenario)
    End Sub

    ''' <summary>
    ''' Shared, so the CrossAppDomainDelegate has no target object to carry into the other
    ''' AppDomain.
    ''' </summary>
    Private Shared Sub StartScenario()
        Dim f As MainFrame = Gui.Start(Of MainFrame)()
        Dim debug As DockFloatControl = Panel(f, "m_DFDebug")
        Dim watch As DockFloatControl = Panel(f, "m_DFWatch")
        Dim browser As DockFloatControl = Panel(f, "m_DFBrowser")
        Assert.Equal(New Size(640, 500), f.Size)
        Assert.Equal(DragHandle.ctlTextFromDFPanel, f.DragAreaStyle)
        Assert.Equal(DockFloat.AllowAll, debug.DockFloatStyle)
        Assert.Equal(DockFloat.AllowDock, watch.DockFloatStyle)
        Assert.Equal(DockFloat.AllowFloat, browser.DockFloatStyle)
        Assert.NotNull(watch.Icon)
        Assert.IsType(Of TreeView)(f.Client)
        Dim tree As Rectangle = f.Client.Bounds
        ' The tree is the frame's client, and the check only demands that debug lies left of it,
        ' watch right of it and browser below it, not exact coordinates.
        Assert.True(debug.Right <= tree.Left AndAlso tree.Right <= watch.Left AndAlso tree.Bottom <= browser.Top)
        Assert.True(CType(Gui.Field(f, "viewBrowserMenu"), MenuItem).Checked)
        f.Close()
    End Sub

    <Fact>
    Public Sub ViewMenuAndCloseButtonHideAndShowWithCheckMarks()
        Gui.Run(Gui.NewDir(), AddressOf ViewScenario)
    End Sub

    Private Shared Sub ViewScenario()
        Dim f As MainFrame = Gui.Start(Of MainFrame)()
        Dim browser As DockFloatControl = Panel(f, "m_DFBrowser")
        ' Gui.Click returns the item, so its Checked state can be watched across later clicks.
        Dim item As MenuItem = Gui.Click(f, "viewBrowserMenu")
        Assert.False(browser.Visible)
        Assert.False(item.Checked)
        Gui.Click(f, "viewBrowserMenu")
        Assert.True(browser.Visible AndAlso item.Checked)

        ' The last child control of the panel is taken as its caption label; m_rcClose is the
        ' close button's rectangle in that label's client coordinates.
        Dim label As Control = browser.Controls(browser.Controls.Count - 1)
        Dim close As Rectangle = Gui.Field(label, "m_rcClose")
        ' Down and up at the same point 2 pixels inside the button, calling Control's protected
        ' handlers by reflection; the test expects the same result as the View item, panel hidden
        ' and check cleared.
        Gui.Mouse(label, "OnMouseDown", close.X + 2, close.Y + 2)
        Gui.Mouse(label, "OnMouseUp", close.X + 2, close.Y + 2)
        Assert.False(browser.Visible)
        Assert.False(item.Checked)
        f.Close()
    End Sub

    <Fact>
    Public Sub PinAndCloseButtonItemsAddAndRemoveThem()
        Gui.Run(Gui.NewDir(), AddressOf PinScenario)
    End Sub

    Private Shared Sub PinScenario()
        Dim f As MainFrame = Gui.Start(Of MainFrame)()
        Dim debug As DockFloatControl = Panel(f, "m_DFDebug")
        Dim label As Control = debug.Controls(debug.Controls.Count - 1)
        Gui.Click(f, "enableDebugMenu")
        Assert.Equal(PinType.Pin, debug.PinStyle)
        ' The pin rectangle's width is used as the visible sign of the pin button: nonzero while
        ' pinning is on, zero once it is removed.
        Assert.True(CType(Gui.Field(label, "m_rcPin"), Rectangle).Width > 0)
        Gui.Click(f, "disableDebugPin")
        Assert.Equal(PinType.Unpin, debug.PinStyle)
        Assert.Equal(0, CType(Gui.Field(label, "m_rcPin"), Rectangle).Width)
        Gui.Click(f, "disableDebugCloseButton")
        Assert.Equal(0, CType(Gui.Field(label, "m_rcClose"), Rectangle).Width)
        Gui.Click(f, "enableDebugCloseButton")
        Assert.True(debug.HasCloseButton)
        f.Close()
    End Sub

    <Fact>
    Public Sub FloatItemsAllowAndRefuseFloatingAsTheirTextSays()
        Gui.Run(Gui.NewDir(), AddressOf FloatPermissionScenario)
    End Sub

    Private Shared Sub FloatPermissionScenario()
        Dim f As MainFrame = Gui.Start(Of MainFrame)()
        Dim debug As DockFloatControl = Panel(f, "m_DFDebug")
        ' With floating refused, the float item leaves the style at AllowAll; after floating is
        ' allowed again, the same item makes it Floating.
        Gui.Click(f, "disabelDebugFloat")
        Assert.False(debug.CanFloat)
        Gui.Click(f, "floatDebugMenu")
        Assert.Equal(DockFloat.AllowAll, debug.DockFloatStyle)
        Gui.Click(f, "enableDebugFloat")
        Assert.True(debug.CanFloat)
        Gui.Click(f, "floatDebugMenu")
        Assert.Equal(DockFloat.Floating, debug.DockFloatStyle)
        f.Close()
    End Sub

    <Fact>
    Public Sub DockingItemsAndFloatDockMoveDebug()
        Gui.Run(Gui.NewDir(), AddressOf DockScenario)
    End Sub

    Private Shared Sub DockScenario()
        Dim f As MainFrame = Gui.Start(Of MainFrame)()
        Dim debug As DockFloatControl = Panel(f, "m_DFDebug")
        ' Bounds are saved before floating so the last check proves that redocking puts debug back
        ' exactly where it was.
        Dim docked As Rectangle = debug.Bounds
        Gui.Click(f, "floatDebugMenu")
        ' Floating reparents the panel into a separate Form; docking again must make the frame its
        ' parent.
        Assert.IsAssignableFrom(Of Form)(debug.Parent)
        Assert.NotSame(f, debug.Parent)
        Gui.Click(f, "disableDebugDocking")
        Assert.False(debug.CanDockLeft OrElse debug.CanDockTop OrElse debug.CanDockRight OrElse debug.CanDockBottom)
        ' With all four sides refused, the dock item has no effect and debug stays Floating.
        Gui.Click(f, "dockDebugMenu")
        Assert.Equal(DockFloat.Floating, debug.DockFloatStyle)
        Gui.Click(f, "enableDebugDocking")
        Gui.Click(f, "dockDebugMenu")
        Assert.Same(f, debug.Parent)
        Assert.Equal(docked, debug.Bounds)
        f.Close()
    End Sub

    <Fact>
    Public Sub ClosingSavesTheLayoutAndTheNextStartRestoresIt()
        ' Both runs share one directory, so the layout written when the first frame closes is what
        ' the second start reads back.
        Dim dir As String = Gui.NewDir()
        Gui.Run(dir, AddressOf SaveScenario)
        Assert.True(File.Exists(Path.Combine(dir, "mytest.xml")))
        Gui.Run(dir, AddressOf RestoreScenario)
    End Sub

    Private Shared Sub SaveScenario()
        Dim f As MainFrame = Gui.Start(Of MainFrame)()
        Gui.Click(f, "floatDebugMenu")
        Gui.Click(f, "viewWatchMenu")
        ' Closing the frame is the step that writes mytest.xml.
        f.Close()
    End Sub

    Private Shared Sub RestoreScenario()
        Dim f As MainFrame = Gui.Start(Of MainFrame)()
        Assert.Equal(DockFloat.Floating, Panel(f, "m_DFDebug").DockFloatStyle)
        ' A panel hidden before closing must start hidden, with its View item unchecked to match.
        Assert.False(Panel(f, "m_DFWatch").Visible)
        Assert.False(CType(Gui.Field(f, "viewWatchMenu"), MenuItem).Checked)
        Assert.Equal(DockFloat.Bottom, Panel(f, "m_DFBrowser").DockFloatStyle)
        f.Close()
    End Sub
End Class
