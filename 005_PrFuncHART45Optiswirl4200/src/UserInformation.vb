''' <summary>
''' Shows a progress form whose bar loops as a busy indicator. Each Timer1 tick moves the bar up by
''' one, and at Maximum it goes back to zero. This repeats until StopTimer halts the timer. The two
''' setters change the caption and the label text.
''' </summary>
Public Class UserInformation

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
		Timer1.Start()
	End Sub

	Private Delegate Sub UpdateTimerDele()

	Private Sub UpdateTimer()
		' A call from another thread is run again on the form's thread through Invoke.
		If Me.InvokeRequired = True Then
			Try
				Me.Invoke(New UpdateTimerDele(AddressOf UpdateTimer), New Object() {})
			Catch ex As Exception
			End Try
		Else
			If ProgressBar1.Value = ProgressBar1.Maximum Then
				Timer1.Stop()
				ProgressBar1.Value = 0
				Timer1.Start()
			Else
				ProgressBar1.Value += 1
				Application.DoEvents()
			End If
		End If
	End Sub

	Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
		UpdateTimer()
	End Sub

	Public Sub StopTimer()
		Timer1.Stop()
		Timer1.Enabled = False
	End Sub

	Public Sub SetHeadlineText(ByVal name As String)
		Me.Text = name
	End Sub

	Public Sub SetOerationText(ByVal name As String)
		Label1.Text = name
	End Sub
End Class
