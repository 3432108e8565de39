' Dialog that fills its captions from localized strings on load and reports OK or Cancel to the
' caller through DialogResult.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Friend Class frmDatabases
	Inherits System.Windows.Forms.Form
	Private Sub frmDatabases_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		vb_Utils.FormLRSCaptions(Me)
		' Set after the form-wide caption pass, so it replaces any caption that pass gave this
		' button.
		cmdCancel.Text = LRSCommon(50001) '&Cancel
	End Sub
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		Me.DialogResult = Windows.Forms.DialogResult.OK
		' Hiding rather than closing keeps the form instance available to the caller after the
		' choice.
		Me.Hide()
	End Sub
	Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
		Me.DialogResult = Windows.Forms.DialogResult.Cancel
		Me.Hide()
	End Sub
End Class
