' Dialog form that passes itself to FormLRSCaptions on load, takes its Cancel text from LRSCommon,
' and only hides when OK is clicked.
Option Strict Off
Option Explicit On
Friend Class frmDatabases
	Inherits System.Windows.Forms.Form
	
	Private Sub frmDatabases_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		FormLRSCaptions((Me))
		
		cmdCancel.Text = LRSCommon(50001, Nothing, Nothing, Nothing)
		
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		
		' Hide leaves the form instance undisposed, so the caller can still read it or show it
		' again.
		Me.Hide()
		
	End Sub
End Class
