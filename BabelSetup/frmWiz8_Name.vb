' Runs one page of a setup wizard with Back, Next and Cancel buttons, plus two buttons that open
' log and signal-file dialogs. Each navigation button hides the page and passes a step to
' Setup.WizardMove: -1 for Back, 1 for Next, -99 for Cancel. The dialog buttons fill their form
' with LRS texts and values from oFilesetup, then hand it to ShowForm.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility.VB6
Friend Class frmWiz8_Name
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Both dialog forms are created once with this page and reused, so each click must refill
	''' every label and value.
	''' </summary>
	Private frmLog As New frmLog()
	Private frmSignalFile As New frmSignalFile()

	Private Sub CmdBack_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdBack.Click
		Me.Hide()
		Setup.WizardMove(-1)
		
	End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
		Me.Hide()
		Setup.WizardMove(-99)
	End Sub
	
	Private Sub CmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdHelp.Click
		
	End Sub
	
	Private Sub cmdLog_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdLog.Click
		frmLog.Text = LRS(60195)
		frmLog.chkLog.Text = LRS(60196) 'Logg
		frmLog.optWinLog.Text = LRS(60197) 'Windows NT eventlogg
		frmLog.OptFileLog.Text = LRS(60198) 'Loggfil
		frmLog.optMailLog.Text = LRS(60199)  'Epost
		frmLog.lblFilename.Text = LRS(60200) 'Loggfilens navn
		frmLog.chkOverwrite.Text = LRS(60201) 'Overskriv gammel logg
		frmLog.chkShowStartStop.Text = LRS(60324) 'Vis start/stopp informasjon
		frmLog.lblMaxLines.Text = LRS(60202) 'Maks antall linjer

		frmLog.chkLog.CheckState = bVal(oFilesetup.Log)
		' The file log option is checked on every open, whatever the saved setting.
		frmLog.OptFileLog.Checked = True

		frmLog.txtFilename.Text = oFilesetup.LogFilename
		frmLog.txtMaxLines.Text = Str(oFilesetup.LogMaxLines)
		frmLog.chkOverwrite.CheckState = bVal(oFilesetup.LogOverwrite)
		frmLog.chkShowStartStop.CheckState = bVal(oFilesetup.LogShowStartStop)
		frmLog.lstDetail.Items.Clear()
		frmLog.lstDetail.Items.Add(LRS(60312)) ' Error
		frmLog.lstDetail.Items.Add(LRS(60313)) ' Warning
		frmLog.lstDetail.Items.Add(LRS(60314)) ' Info
		frmLog.lstDetail.Items.Add(LRS(60315)) ' Debug
		' Maps the LogDetails flag to a list position: 1, 2, 4 and 8 select items 0 to 3, so 4
		' selects the third item; after the Clear any other value leaves nothing selected.
		Select Case oFilesetup.LogDetails
			Case 1
				frmLog.lstDetail.SelectedIndex = 0
			Case 2
				frmLog.lstDetail.SelectedIndex = 1
			Case 4
				frmLog.lstDetail.SelectedIndex = 2
			Case 8
				frmLog.lstDetail.SelectedIndex = 3
			Case 3
		End Select
		
		ShowForm(Me.frmLog, 1, Me)
	End Sub
	
	Private Sub cmdSignalFile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSignalFile.Click
		frmSignalFile.Text = LRS(60541)
		frmSignalFile.lblExplaination.Text = LRS(60542)
		frmSignalFile.chkActivate.Text = LRS(60543)
		frmSignalFile.lblFilename.Text = LRS(60601)

		frmSignalFile.chkActivate.CheckState = bVal(oFilesetup.UseSignalFile)
		frmSignalFile.txtFilename.Text = oFilesetup.FilenameSignalFile

		
		ShowForm(Me.frmSignalFile, 1, Me)
	End Sub
	
	Private Sub frmWiz8_Name_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim ctl As System.Windows.Forms.Control
		
		FormvbStyle(Me, "dollar.jpg", 0, 110)
		
		'Make the lblHeading transparent on top of the BackgroundPicture
		For	Each ctl In Me.Controls
			If TypeName(ctl) = "PictureBox" Then
				' Only a PictureBox at the form's corner counts as the background picture.
				If ctl.Left = 0 And ctl.Top = 0 Then 'Background picture
					lblHeading.Location = New System.Drawing.Point(180, 18)
					lblHeading.BackColor = System.Drawing.Color.Transparent
					' Reparenting the label onto the picture makes its transparent back colour
					' show the picture; the point (180,18) is kept because the picture sits at
					' 0,0.
					lblHeading.Parent = ctl
				End If
			End If
		Next ctl
		
	End Sub
	
	Private Sub CmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdNext.Click
		Me.Hide()
		Setup.WizardMove(1)
	End Sub
	
	Private Sub frmWiz8_Name_FormClosing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		Dim Cancel As Boolean = eventArgs.Cancel
		Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
		' A user close of the visible page runs the Cancel path; a hidden page or any other close
		' reason does nothing, and Cancel is written back unchanged.
		Select Case If(Me.Visible, UnloadMode, System.Windows.Forms.CloseReason.None)
			Case System.Windows.Forms.CloseReason.UserClosing
				cmdCancel_Click(CmdCancel, New System.EventArgs())
		End Select
		eventArgs.Cancel = Cancel
	End Sub
	
	Private Sub txtProfilename_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtProfilename.Enter
		' Selecting all text on entry lets typing replace the whole profile name.
		txtProfilename.SelectionStart = 0
		txtProfilename.SelectionLength = Len(txtProfilename.Text)
	End Sub
End Class
