Partial Class ControlAsContent
	Inherits System.Windows.Forms.UserControl

	Friend WithEvents switchToMDIButton As System.Windows.Forms.Button
	Friend WithEvents switchToDFButton As System.Windows.Forms.Button
	''' <summary>
	''' Required designer variable.
	''' </summary>
	Private components As System.ComponentModel.IContainer = Nothing

	''' <summary>
	''' Clean up any resources being used.
	''' </summary>
	Overrides Protected Sub Dispose(ByVal disposing As Boolean) 
		If (Disposing = True) Then
			if not (components is nothing) then
				components.Dispose
			End If
		End If 
		MyBase.Dispose(Disposing)
	End Sub

#Region " Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough> _
	Private Sub InitializeComponent()
		Me.switchToMDIButton = New System.Windows.Forms.Button
		Me.switchToDFButton = New System.Windows.Forms.Button
		Me.SuspendLayout
		'
		'switchToMDIButton
		'
		Me.switchToMDIButton.Location = New System.Drawing.Point(40, 24)
		Me.switchToMDIButton.Name = "switchToMDIButton"
		Me.switchToMDIButton.Size = New System.Drawing.Size(64, 40)
		Me.switchToMDIButton.TabIndex = 0
		Me.switchToMDIButton.Text = "Swith To MDI Child"
		'
		'switchToDFButton
		'
		Me.switchToDFButton.Location = New System.Drawing.Point(168, 24)
		Me.switchToDFButton.Name = "switchToDFButton"
		Me.switchToDFButton.Size = New System.Drawing.Size(80, 40)
		Me.switchToDFButton.TabIndex = 1
		Me.switchToDFButton.Text = "Switcth To Dock/Float"
		'
		'ControlAsContent
		'
		Me.ClientSize = New System.Drawing.Size(292, 273)
		Me.Controls.Add(Me.switchToDFButton)
		Me.Controls.Add(Me.switchToMDIButton)
		Me.Name = "FormAsContent"
		Me.Text = "FormAsContent"
		Me.ResumeLayout(false)
	End Sub
#End Region

End Class
