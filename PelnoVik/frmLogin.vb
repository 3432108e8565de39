''' <summary>
''' Asks for a user ID and password and hides itself rather than closing, so the caller reads the
''' public flag afterwards: True only after OK with both fields filled, False after Cancel.
''' </summary>
Friend Class frmLogin
	Inherits System.Windows.Forms.Form
	Public bPasswordEntered As Boolean

	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		bPasswordEntered = False
		Me.Hide()
	End Sub

	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		' The password is checked first, so when both fields are empty only its prompt appears.
		If EmptyString(txtPWD.Text) Then
			MsgBox(LRS(27003, Nothing, Nothing, Nothing), MsgBoxStyle.Information, "Login")
			txtPWD.Focus()
			' Selects the field's whole text so the next keystrokes replace it.
			SendKeys.Send("{Home}+{End}")
		ElseIf EmptyString(txtUID.Text) Then 
			MsgBox(LRS(27004, Nothing, Nothing, Nothing), MsgBoxStyle.Information, "Login")
			txtUID.Focus()
			SendKeys.Send("{Home}+{End}")
		Else
			bPasswordEntered = True
			Me.Hide()
		End If
	End Sub

	Private Sub frmLogin_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
		If Not EmptyString(txtUID.Text) Then
			txtPWD.Focus()
		End If
	End Sub
End Class
