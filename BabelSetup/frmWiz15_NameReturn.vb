' Wizard page that moves the setup wizard back, to exit, or forward, and opens two dialogs, one
' for log settings and one for signal-file settings. Before ShowForm displays a dialog, it is
' filled with localized captions from LRS and with the current values from the global oFilesetup.
' Both dialog instances are created once, as fields of this page, rather than on each click. When
' the user closes the window while it is shown, the close is routed through the Cancel handler.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility.VB6

Friend Class frmWiz15_NameReturn
	Inherits System.Windows.Forms.Form
    Dim frmLog As New frmLog
    Dim frmSignalFile As New frmSignalFile
	
	Private Sub cmdLog_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdLog.Click

        frmLog.Text = LRS(60195)
        frmLog.chkLog.Text = LRS(60196)
        frmLog.optWinLog.Text = LRS(60197)
        frmLog.OptFileLog.Text = LRS(60198)
        frmLog.optMailLog.Text = LRS(60199)
        frmLog.lblFilename.Text = LRS(60200)
        frmLog.chkOverwrite.Text = LRS(60201)
        frmLog.lblMaxLines.Text = LRS(60202)

        frmLog.chkLog.CheckState = bVal(oFilesetup.Log)
        ' LogType 1 selects the window option and 2 the file option. Any other value, including 0,
        ' falls through to the mail option.
        If oFilesetup.LogType = 1 Then
            frmLog.optWinLog.Checked = True
        ElseIf oFilesetup.LogType = 2 Then
            frmLog.OptFileLog.Checked = True
        Else
            frmLog.optMailLog.Checked = True
        End If

        frmLog.txtFilename.Text = oFilesetup.LogFilename

        ' Str adds a leading space to non-negative numbers, so a value of 500 appears as " 500".
        frmLog.txtMaxLines.Text = Str(oFilesetup.LogMaxLines)

        frmLog.chkOverwrite.CheckState = bVal(oFilesetup.LogOverwrite)

        frmLog.chkShowStartStop.Text = LRS(60324)
        frmLog.chkShowStartStop.CheckState = bVal(oFilesetup.LogShowStartStop)

        frmLog.lstDetail.Items.Clear()
        frmLog.lstDetail.Items.Add(LRS(60312))
        frmLog.lstDetail.Items.Add(LRS(60313))
        frmLog.lstDetail.Items.Add(LRS(60314))
        frmLog.lstDetail.Items.Add(LRS(60315))
        'Select one listitem based on oFilesetup.LogDetails
        Select Case oFilesetup.LogDetails
            Case 1, 2
                frmLog.lstDetail.SelectedIndex = 0
            Case 4
                frmLog.lstDetail.SelectedIndex = 1
            Case 8
                frmLog.lstDetail.SelectedIndex = 2
            Case 16
                frmLog.lstDetail.SelectedIndex = 3
        End Select


        ShowForm(frmLog, 1, Me)
		
	End Sub
	
	Private Sub CmdBack_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdBack.Click
		
		Me.Hide()
		' WizardMove takes the step code: -1 for previous, -99 for exit and 99 for next. The page
		' hides itself before moving.
		WizardMove(-1)    'GoPrev
		
	End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click

		Me.Hide()
		WizardMove(-99) 'GoExit
		
	End Sub
	
	Private Sub cmdSignalFile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSignalFile.Click

        frmSignalFile.Text = LRS(60541)
        frmSignalFile.lblExplaination.Text = LRS(60542)
        frmSignalFile.chkActivate.Text = LRS(60543)
        frmSignalFile.lblFilename.Text = LRS(60601)

        frmSignalFile.chkActivate.CheckState = bVal(oFilesetup.UseSignalFile)
        frmSignalFile.txtFilename.Text = oFilesetup.FilenameSignalFile
        frmSignalFile.txtFilenameError.Text = oFilesetup.FilenameSignalFileError

        ShowForm(frmSignalFile, 1, Me)
		
	End Sub
	
	Private Sub frmWiz15_NameReturn_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim oControl As System.Windows.Forms.Control
		
        FormvbStyle(Me, "dollar.jpg", 0, 110)

		'Position heading on background picture
		For	Each oControl In Me.Controls
            If TypeName(oControl) = "PictureBox" Then
                If oControl.Left = 0 And oControl.Top = 0 Then
                    lblHeading.Location = New System.Drawing.Point(180, 18)
                    lblHeading.BackColor = System.Drawing.Color.Transparent
                    lblHeading.Parent = oControl
                End If
            End If
		Next oControl
		
	End Sub
	
	Private Sub CmdFinish_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdFinish.Click
		
		Me.Hide()
		WizardMove(99) 'GoNext
		
	End Sub
	
	Private Sub CmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdHelp.Click
		
    End Sub
	
	Private Sub frmWiz15_NameReturn_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason

		' Only a user close of the visible page runs Cancel, so a close after the page is hidden
		' does not trigger the exit step a second time. Cancel is written back unchanged, so the
		' close itself is never blocked.
		If UnloadMode = System.Windows.Forms.CloseReason.UserClosing And Me.Visible Then
			cmdCancel_Click(CmdCancel, New System.EventArgs())
		End If

        eventArgs.Cancel = Cancel
	End Sub
	
	Private Sub txtProfilename_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtProfilename.Enter
		' Selecting the whole profile name on entry lets typing replace it.
		txtProfilename.SelectionStart = 0
		txtProfilename.SelectionLength = Len(txtProfilename.Text)
	End Sub
End Class
