Friend Class frmDemoText
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' OK only hides the form, so the same instance can be shown again.
	''' </summary>
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        'Hide this instance of the form
		Me.Hide()
	End Sub
End Class
