' Lets two buttons set a DockFloatControl's CurrentType to MdiThis or DockFloat; the control must
' first be passed in through SetMyDF, or the clicks do nothing.
Imports System.ComponentModel

Imports SOLVETOR.DockFloatNet

Public Class ControlAsContent

	Public Sub New()
		MyBase.New
		'
		' Required for Windows Form Designer support
		'
		InitializeComponent
	End Sub

	''' <summary>
	''' Stays Nothing until SetMyDF is called, which is why both click handlers check it first.
	''' </summary>
	Private m_DF As DockFloatControl
	Private Sub switchToMDIButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles switchToMDIButton.Click
		If Not (m_DF Is Nothing) Then
			m_DF.CurrentType = ControlType.MdiThis
		End If
	End Sub
	Private Sub switchToDFButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles switchToDFButton.Click
		If Not (m_DF Is Nothing) Then
			m_DF.CurrentType = ControlType.DockFloat
		End If
	End Sub

	Public Sub SetMyDF(ByVal df As DockFloatControl)
		m_DF = df
	End Sub
End Class
