' On load the form gets styling from an image name and two numbers plus language-dependent
' captions, and both its buttons only hide it.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Public Class frmZENMETRO_TBIW_MergePayments
	Inherits System.Windows.Forms.Form
	
	
	Private Sub frmZenmeTro_TBIW_Accounts_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		'Set form properties :
		
		FormvbStyle(Me, "dollar.jpg", 400, 60)
		
		'----- LOAD LANGUAGE DEPENDENT TEXTS
		
		FormLRSCaptions(Me)
		
	End Sub
	
	Private Sub CmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdCancel.Click
		
		Me.Hide()
		
	End Sub
	
	Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
		' OK behaves exactly like Cancel, and hiding rather than closing keeps the form instance
		' undisposed.
		Me.Hide()
	End Sub
End Class
