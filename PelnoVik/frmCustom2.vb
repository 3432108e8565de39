''' <summary>
''' Collects an OK or Cancel choice: each button records the choice in bSave and hides the form
''' rather than closing it, so the caller can still read bSave afterwards. Load applies FormvbStyle.
''' </summary>
Friend Class frmCustom2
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
	Private Sub frmCustom2_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Call FormvbStyle(Me, "", 400, 110)
	End Sub
End Class
