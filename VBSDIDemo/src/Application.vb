Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            ' The form's default instance becomes the main window the application framework runs.
            Me.MainForm = Global.SDIDemo.MainFrame
        End Sub
    End Class
End Namespace
