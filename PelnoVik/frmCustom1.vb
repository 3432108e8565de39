' Records the user's choice in bSave, True after OK and False after Cancel; both buttons only hide
' the form, so the caller can still read bSave afterwards.
Option Strict Off
Option Explicit On
Friend Class frmCustom1
	Inherits System.Windows.Forms.Form
	Public bSave As Boolean
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		bSave = False
		Me.Hide()
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		bSave = True
		Me.Hide()
	End Sub
	
	Private Sub frmCustom1_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		FormvbStyle(Me, "", 400, 110)
	End Sub
End Class
