' A form that passes itself to FormLRSCaptions when it loads and closes when cmd_42 is clicked.
Option Strict Off
Option Explicit On
Public Class frm_42
	Inherits System.Windows.Forms.Form
	
	
	Private Sub frm_42_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		' The extra parentheses make Me an expression, so it is passed by value even if the
		' parameter is ByRef.
		FormLRSCaptions((Me))
		
		
	End Sub
	
	Private Sub cmd_42_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_42.Click
		Me.Close()
	End Sub
End Class
