' Handles the OK button click on this input form by closing the form.
Option Strict Off
Option Explicit On
Partial Public Class frmZENMETRO_TBIW_MailPrint
#Region "Input Form ZENMETRO TBIW MailPrint Params"
	'CommandButton-Click
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		' Nothing is read or validated before closing.
		Me.Close()
	End Sub
#End Region
End Class
