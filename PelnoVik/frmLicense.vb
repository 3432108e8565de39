' Shows a license form that is styled through a shared helper on load and dismissed by OK.
Option Strict Off
Option Explicit On
Friend Class frmLicense
	Inherits System.Windows.Forms.Form
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		' Hiding, unlike closing, keeps this instance alive so it can be shown again.
		Me.Hide
	End Sub
	Private Sub frmLicense_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		vb_Utils.FormvbStyle(Me, "dollar.jpg", 0, 110)
	End Sub
End Class
