''' <summary>
''' Records whether the user pressed OK (bSave True) or Cancel (False), then only hides the form, so
''' the instance and its bSave stay readable by the caller. Loading calls FormvbStyle.
''' </summary>
Friend Class frmCustom3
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
	Private Sub frmCustom3_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Call FormvbStyle(Me, "", 400, 110)
	End Sub
End Class
