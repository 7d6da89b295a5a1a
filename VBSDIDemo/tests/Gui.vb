Imports System.IO
Imports System.Reflection

''' <summary>
''' Runs a test body as a fresh start of a program: in an AppDomain of its own, so the library's
''' static frame and lists start new, with the working directory the test chose.
''' </summary>
Public Module Gui

    Public Function NewDir() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "dftest" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    Public Sub Run(ByVal dir As String, ByVal body As CrossAppDomainDelegate)
        Dim domain As AppDomain = AppDomain.CreateDomain("run", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Dim old As String = Environment.CurrentDirectory
        Environment.CurrentDirectory = dir
        Try
            domain.SetData("body", body)
            domain.DoCallBack(AddressOf Guarded)
            Dim failure As String = CType(domain.GetData("error"), String)
            If failure IsNot Nothing Then Throw New Exception(failure)
        Finally
            Environment.CurrentDirectory = old
            AppDomain.Unload(domain)
        End Try
    End Sub

    Private Sub Guarded()
        Try
            CType(AppDomain.CurrentDomain.GetData("body"), CrossAppDomainDelegate)()
        Catch e As Exception
            AppDomain.CurrentDomain.SetData("error", e.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Creates and shows a frame; a timer closes the demo-version notice its constructor shows.
    ''' </summary>
    Public Function Start(Of T As {Form, New})() As T
        Dim timer As New Timer()
        timer.Interval = 100
        AddHandler timer.Tick, AddressOf CloseNotice
        timer.Start()
        Dim frame As New T()
        timer.Stop()
        frame.Show()
        Pump()
        Return frame
    End Function

    Private Sub CloseNotice(ByVal sender As Object, ByVal e As EventArgs)
        For i As Integer = Application.OpenForms.Count - 1 To 0 Step -1
            If Application.OpenForms(i).Text = "DockFloatNet" Then
                Application.OpenForms(i).Close()
                Return
            End If
        Next
    End Sub

    Public Sub Pump()
        For i As Integer = 1 To 3
            Application.DoEvents()
        Next
    End Sub

    ''' <summary>
    ''' A field of o by name; a WithEvents field keeps its value in a field named with a leading
    ''' underscore.
    ''' </summary>
    Public Function Field(ByVal o As Object, ByVal name As String) As Object
        Dim t As Type = o.GetType()
        While t IsNot Nothing
            For Each n As String In New String() {name, "_" & name}
                Dim f As FieldInfo = t.GetField(n, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
                If f IsNot Nothing Then Return f.GetValue(o)
            Next
            t = t.BaseType
        End While
        Throw New MissingFieldException(o.GetType().Name, name)
    End Function

    ''' <summary>
    ''' Calls a mouse handler of a control with the left button at a client point.
    ''' </summary>
    Public Sub Mouse(ByVal c As Control, ByVal handler As String, ByVal x As Integer, ByVal y As Integer)
        Dim m As MethodInfo = GetType(Control).GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic)
        m.Invoke(c, New Object() {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
        Pump()
    End Sub

    ''' <summary>
    ''' Clicks a menu item of the frame, named by its field.
    ''' </summary>
    Public Function Click(ByVal frame As Object, ByVal item As String) As MenuItem
        Dim menu As MenuItem = CType(Field(frame, item), MenuItem)
        menu.PerformClick()
        Pump()
        Return menu
    End Function
End Module
