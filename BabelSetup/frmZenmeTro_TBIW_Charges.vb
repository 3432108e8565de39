' Shows a small styled dialog with an image and localized captions. OK closes the form, while
' Cancel only hides it, so a cancelled instance can still be shown again.
Option Strict Off
Option Explicit On
Friend Class frmZenmeTro_TBIW_Charges
	Inherits System.Windows.Forms.Form
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
		Me.Hide()
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		Me.Close()
	End Sub
	
	Private Sub frmZenmeTro_TBIW_Charges_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		FormvbStyle(Me, "dollar.jpg", 400, 110)
		FormLRSCaptions(Me)
	End Sub
End Class
