' A dialog for the logging settings: whether logging is on, whether it goes to the Windows log, a
' file or mail, and the file-only options. The choices are written into Setup.oFilesetup only when
' OK is clicked. Cancel just hides the form and stores nothing. EnableDisable keeps the controls
' in step with the master checkbox and the chosen target. It runs on load and on every checkbox
' change, and the three option handlers adjust the file controls when a target is picked.
Option Strict Off
Option Explicit On

Friend Class frmLog
	Inherits System.Windows.Forms.Form
	
	
	Private Sub chkLog_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkLog.CheckStateChanged
        EnableDisable()
    End Sub
	
	''' <summary>
	''' With logging on, the target options are enabled, chkShowStartStop is enabled for any target,
	''' and the file controls follow OptFileLog. With logging off, everything is disabled.
	''' CheckState is used as a condition, so Indeterminate counts as on, the same as Checked.
	''' </summary>
	Private Sub EnableDisable()
		
		If chkLog.CheckState Then
			optWinLog.Enabled = True
			OptFileLog.Enabled = True
			optMailLog.Enabled = True
			
			lblFilename.Enabled = OptFileLog.Checked
			lblMaxLines.Enabled = OptFileLog.Checked
			
			txtFilename.Enabled = OptFileLog.Checked
			txtMaxLines.Enabled = OptFileLog.Checked
			chkOverwrite.Enabled = OptFileLog.Checked
			chkShowStartStop.Enabled = True
			cmdFileOpen.Enabled = OptFileLog.Checked
		Else
			optWinLog.Enabled = False
			OptFileLog.Enabled = False
			optMailLog.Enabled = False
			
			lblFilename.Enabled = False
			lblMaxLines.Enabled = False
			
			txtFilename.Enabled = False
			txtMaxLines.Enabled = False
			chkOverwrite.Enabled = False
			chkShowStartStop.Enabled = False
			cmdFileOpen.Enabled = False
		End If
	End Sub
	
	Private Sub frmLog_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		FormvbStyle(Me, "", 0, 110)
		FormLRSCaptions(Me)
		' Runs once at load so the controls match the checkbox and option values the form starts
		' with.
		EnableDisable()
	End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Me.Hide()
    End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		
		Me.Hide()
		
		SaveLog()
		
	End Sub
	
	Private Sub OptFileLog_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OptFileLog.CheckedChanged
		' The Checked read is late-bound through eventSender, which needs Option Strict Off.
		' CheckedChanged fires for both the option losing the check and the one gaining it, so
		' only the newly checked option acts.
		Dim bChecked As Boolean = eventSender.Checked
        If bChecked Then
            If OptFileLog.Checked Then
                lblFilename.Enabled = True
                lblMaxLines.Enabled = True

                txtFilename.Enabled = True
                txtMaxLines.Enabled = True
                chkOverwrite.Enabled = True
                chkShowStartStop.Enabled = True
                cmdFileOpen.Enabled = True
            End If
        End If
    End Sub
	
	Private Sub optMailLog_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optMailLog.CheckedChanged
		Dim bChecked As Boolean = eventSender.Checked
        If bChecked Then
            If optMailLog.Checked Then
                lblFilename.Enabled = False
                lblMaxLines.Enabled = False

                txtFilename.Enabled = False
                txtMaxLines.Enabled = False
                chkOverwrite.Enabled = False
                chkShowStartStop.Enabled = True
                cmdFileOpen.Enabled = False
            End If
        End If
    End Sub
	
	Private Sub optWinLog_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optWinLog.CheckedChanged
		Dim bChecked As Boolean = eventSender.Checked
        If bChecked Then
            If optWinLog.Checked Then
                lblFilename.Enabled = False
                lblMaxLines.Enabled = False

                txtFilename.Enabled = False
                txtMaxLines.Enabled = False
                chkOverwrite.Enabled = False
                chkShowStartStop.Enabled = True
                cmdFileOpen.Enabled = False
            End If
        End If
    End Sub
	
    Private Sub cmdFileOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFileOpen.Click
		Dim sReturn As String
		Dim sFilename As String
		
		' __ See if there is a path already, hence no filename
		If InStr(txtFilename.Text, "\") > 0 And InStr(txtFilename.Text, ".") > 0 Then
			sFilename = Mid(txtFilename.Text, InStrRev(txtFilename.Text, "\"))
		ElseIf InStr(txtFilename.Text, ".") > 0 Then 
			sFilename = "\" & txtFilename.Text
		Else
			sFilename = "" '(do not put \ since we may have choosen root dir as filename)
		End If
		
		sReturn = BrowseForFilesOrFolders(txtFilename.Text, Me, LRS(60010, Nothing, Nothing, Nothing), True)
		If Len(sReturn) > 0 Then
			' A result with no dot, or one that is an existing directory, is treated as a folder
			' and gets the kept name appended. For example, "C:\logs" plus "\run.txt" gives
			' "C:\logs\run.txt". Only the part after the first two characters is cleaned of "\\",
			' so a leading "\\" in a network path survives.
			If InStr(sReturn, ".") = 0 OrElse System.IO.Directory.Exists(sReturn) Then
				' Picking the root "D:\" gives "D:\\run.txt", and the Replace turns it into
				' "D:\run.txt". Any other result is taken as a full file name and used as it
				' is.
				txtFilename.Text = Microsoft.VisualBasic.Left(sReturn, 2) & Replace(Mid(sReturn & sFilename, 3), "\\", "\")
			Else
				txtFilename.Text = sReturn
			End If
		End If
		
	End Sub
	
    Private Sub txtMaxLines_Validating(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles txtMaxLines.Validating
        ' Cancelling the validation keeps the focus in the box until the text is numeric.
        ' IsNumeric also accepts text such as "-3" or "1.5", which SaveLog then reads with Val.
        Dim Cancel As Boolean = eventArgs.Cancel
		If Not IsNumeric(txtMaxLines.Text) Then
			MsgBox(LRS(60203, Nothing, Nothing, Nothing), MsgBoxStyle.Exclamation)
			Cancel = True
        End If
        eventArgs.Cancel = Cancel
    End Sub
	
	Private Sub SaveLog()
        
        With Setup.oFilesetup
            ' CBool of a CheckState gives True for both Checked and Indeterminate.
            .Log = CBool(chkLog.CheckState)
            ' 1 is the Windows log and 2 is a file. 3 covers mail and also the case where no
            ' option is checked.
            .LogType = CByte(IIf(optWinLog.Checked, 1, IIf(OptFileLog.Checked, 2, 3)))
            .LogFilename = Trim(txtFilename.Text)
            .LogMaxLines = Val(txtMaxLines.Text)
            .LogOverwrite = CBool(chkOverwrite.CheckState)
            .LogShowStartStop = CBool(chkShowStartStop.CheckState)
            ' List positions 0 to 3 map to 2, 4, 8 and 16. With no selection (index -1),
            ' LogDetails keeps its previous value.
            Select Case lstDetail.SelectedIndex
                Case 0
                    .LogDetails = 2
                Case 1
                    .LogDetails = 4
                Case 2
                    .LogDetails = 8
                Case 3
                    .LogDetails = 16
            End Select
            
        End With
		
	End Sub

    Private Sub txtFilename_Leave(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles txtFilename.Leave
        Dim path As String = txtFilename.Text
        Dim result1 As Boolean = True
        Dim result2 As Boolean = True
        CheckPath(path, result1, result2)
    End Sub
End Class
