''' <summary>
''' Wizard page where the user picks whether to continue with a return profile, continue with a send
''' profile, or end. Each navigation button hides the form and then calls WizardMove with a step
''' code: -1 back, 1 next, 99 finish, -99 cancel. The option buttons switch between showing Next and
''' showing Finish. A user close of the window goes through the same path as Cancel.
''' </summary>
Friend Class frmWiz9_Continue
	Inherits System.Windows.Forms.Form
    Private Sub CmdBack_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdBack.Click
        Me.Hide()
        Call WizardMove(-1)
    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
        Me.Hide()
        Call WizardMove(-99)
    End Sub
    Private Sub frmWiz9_Continue_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim ctrl As Control
        Call FormvbStyle(Me, "dollar.jpg", 0, 110)
        ' Looks for a PictureBox sitting at the form's top-left corner and puts the heading label
        ' inside it. Once the label's parent is the picture, its transparent background shows the
        ' picture rather than the form.
        For Each ctrl In Me.Controls
            If TypeName(ctrl) = "PictureBox" Then
                If ctrl.Left = 0 And ctrl.Top = 0 Then
                    'Set own label over Logo
                    Me.lblHeading.Location = New System.Drawing.Point(180, 18)
                    Me.lblHeading.BackColor = System.Drawing.Color.Transparent
                    ' After the parent changes, the location (180, 18) counts from the picture's
                    ' corner.
                    Me.lblHeading.Parent = ctrl
                End If
            End If
        Next ctrl
    End Sub
    Private Sub CmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdHelp.Click
        Dim iReturn As Boolean
    End Sub
    Private Sub CmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdNext.Click
        Me.Hide()
        Call WizardMove(1)
    End Sub
    Private Sub CmdFinish_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdFinish.Click
        Me.Hide()
        Call WizardMove(99)
    End Sub
    Private Sub frmWiz9_Continue_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Cancel is copied here and written back unchanged below, so this handler never blocks the
        ' close.
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        ' The Visible test skips forms that were already hidden by a button. Their later closing,
        ' for example at application exit, does not trigger a second cancel move.
        If UnloadMode = System.Windows.Forms.CloseReason.UserClosing And Me.Visible Then
            Call cmdCancel_Click(CmdCancel, New System.EventArgs())
        End If
        eventArgs.Cancel = Cancel
    End Sub
    Private Sub optContinueReturnProfile_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optContinueReturnProfile.CheckedChanged
        ' CheckedChanged fires on both the option that turns off and the one that turns on. This
        ' guard acts only for the newly checked option.
        If eventSender.Checked Then
            If optContinueReturnProfile.Checked Then
                CmdNext.Visible = True
                CmdFinish.Visible = False
                CmdFinish.Enabled = False
            End If
        End If
    End Sub
    Private Sub optContinueSendProfile_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optContinueSendProfile.CheckedChanged
        If eventSender.Checked Then
            If optContinueSendProfile.Checked Then
                CmdNext.Visible = True
                CmdFinish.Visible = False
                CmdFinish.Enabled = False
            End If
        End If
    End Sub
    Private Sub optEnd_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optEnd.CheckedChanged
        If eventSender.Checked Then
            If optEnd.Checked Then
                ' Ending has no further page, so Finish takes Next's place.
                CmdNext.Visible = False
                CmdFinish.Visible = True
                CmdFinish.Enabled = True
            Else
                CmdNext.Visible = True
                CmdFinish.Visible = False
                CmdFinish.Enabled = False
            End If
        End If
    End Sub
End Class
