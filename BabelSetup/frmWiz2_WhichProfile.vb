''' <summary>
''' Wizard page offering quick profile choices. On load it styles the form, places the heading label
''' on the top-left picture box so the picture shows through the label's transparent back, and fills
''' the list and its caption from localized strings. Each navigation button hides the form before
''' calling WizardMove, and a user closing the visible form goes through the cancel path.
''' </summary>
Friend Class frmWiz2_WhichProfile
	Inherits System.Windows.Forms.Form
	Private Sub CmdBack_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdBack.Click
		Me.Hide()
		WizardMove(- 1)
		
	End Sub
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
		Me.Hide()
		' Cancel passes -99, where Back passes -1 and Next passes 1.
		WizardMove(- 99)

	End Sub
	Private Sub CmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdHelp.Click

	End Sub
	Private Sub CmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdNext.Click
		Me.Hide()
		WizardMove(1)
		
	End Sub
	Private Sub frmWiz2_WhichProfile_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim oControl As System.Windows.Forms.Control
		FormvbStyle(Me, "dollar.jpg", 0, 110)

		'Loop through all controls to set transparent backcolor
		For	Each oControl In Me.Controls
			If TypeName(oControl) = "PictureBox" Then
				' Only a picture box at the origin becomes the heading's parent, so the new
				' location is relative to that picture.
				If oControl.Left = 0 And oControl.Top = 0 Then
					lblHeading.Location = New System.Drawing.Point(180, 18)
					lblHeading.BackColor = System.Drawing.Color.Transparent
					lblHeading.Parent = oControl
				End If
			End If
		Next oControl
		lstQuickProfile.Items.Add((LRS(60126, Nothing, Nothing, Nothing)))
		lstQuickProfile.Items.Add((LRS(60127, Nothing, Nothing, Nothing)))
		lstQuickProfile.Items.Add((LRS(60128, Nothing, Nothing, Nothing)))
		lstQuickProfile.Items.Add((LRS(60129, Nothing, Nothing, Nothing)))
		lblQuickprofile.Text = LRS(60130, Nothing, Nothing, Nothing)
	End Sub
	
	Private Sub frmWiz2_WhichProfile_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		Dim Cancel As Boolean = eventArgs.Cancel
		Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
		' The Visible check skips closes that happen after a button has already hidden the form.
		If UnloadMode = System.Windows.Forms.CloseReason.UserClosing And Me.Visible Then
			cmdCancel_Click(CmdCancel, New System.EventArgs())
		End If
		' Cancel was copied unchanged, so the close always proceeds.
		eventArgs.Cancel = Cancel
	End Sub
End Class
