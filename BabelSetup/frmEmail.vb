' Manages mail settings for one form, which can send a test message by SMTP or MAPI, save the
' settings on OK, or just hide on Cancel. The two option buttons show or hide the sender, receiver
' and host fields. The test routine builds one mail object from those fields and sends it. It
' reports the outcome in lblResult through LRS texts, using a separate error label for each mode.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Friend Class frmEmail
	Inherits System.Windows.Forms.Form
	
	Private Sub cmdTest_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdTest.Click
		
		Dim oMail As valdeNia.vbMail
		
		lblResult.Text = ""
		
		oMail = New valdeNia.vbMail
		
		If optSMTP.Checked Then
			' The handler is picked by mode and stays in force through Send, so any later runtime
			' error jumps to the matching label.
			On Error GoTo SMTPerror
			oMail.EMail_SMTP = True
			If Len(txtSMTPHost.Text) > 0 Then
				oMail.eMailSMTPHost = txtSMTPHost.Text
			End If
		Else
			On Error GoTo MAPIerror
			oMail.EMail_SMTP = False
		End If
		
		oMail.eMailSender = txtSender.Text
		oMail.eMailSenderDisplayName = txtDisplayName.Text
		
		'receiver 1
		oMail.AddReceivers(txtSupport.Text, txtDisplayName.Text)
		
		'receiver 2
		oMail.AddReceivers(txtAutoReceiver.Text, txtAutoDisplayName.Text)
		
		oMail.eMailReplyTo = txtReplyAdress.Text
		
		oMail.Subject = "PelnoVik Testmail"
		oMail.Body = ""
		' 05.05.2016 added next If
		If BB_UseSQLServer() Then
			oMail.Body = "Kunden benytter SQL Server." & vbCrLf
		Else
			' Dir returns an empty string when the file is absent, so an old copy is deleted only
			' if one exists; FileCopy then writes a fresh copy, which is attached instead of the
			' database file itself.
			If Len(Dir(BB_DatabasePath(False, True, True) & "_copy")) > 0 Then
				Kill(BB_DatabasePath(False, True, True) & "_copy")
			End If
			FileCopy(BB_DatabasePath(False, True, True), BB_DatabasePath(False, True, True) & "_copy")
			oMail.AddAttachment(BB_DatabasePath(False, True, True) & "_copy")
			oMail.AddAttachment(BB_LicensePath())
		End If
		If optSMTP.Checked Then
			oMail.Body = oMail.Body & "Testmail from PelnoVik with SMTP succesfully sendt!"
		Else
			oMail.Body = oMail.Body & "Testmail from PelnoVik with MAPI succesfully sendt!"
		End If
		
		oMail.Send()
		
		' A send that fails without raising an error shows the plain failure text with no
		' description.
		If oMail.Success = False Then
			lblResult.Text = LRS(60190, Nothing, Nothing, Nothing)
			GoTo NextStep
		Else
			If optSMTP.Checked Then
				Dim sHost As String
				lblResult.Visible = True
				sHost = oMail.eMailSMTPHost
				lblResult.Text = LRS(60189, Nothing, Nothing, Nothing) & " " & sHost
			Else
				lblResult.Text = LRS(60191, Nothing, Nothing, Nothing)
			End If
		End If
		GoTo NextStep
		
' SMTP errors put Err.Description on a new line, while MAPI errors put it after a space.
SMTPerror: 
		'On error
		lblResult.Visible = True
		lblResult.Text = LRS(60190, Nothing, Nothing, Nothing) & vbCrLf & Err.Description
		GoTo NextStep
		
MAPIerror: 
		'On error
		If Err.Number = 32001 Then
			lblResult.Text = LRS(60192, Nothing, Nothing, Nothing)
		Else
			lblResult.Text = LRS(60190, Nothing, Nothing, Nothing) & " " & Err.Description
		End If
		
' Every path ends here, so the label becomes visible even on the Success = False path, which never
' sets it.
NextStep: 
		lblResult.Visible = True
		
		oMail = Nothing
		
	End Sub
	
	Private Sub frmEmail_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load
		
        Dim X As Control
		
		FormLRSCaptions(Me)
		FormvbStyle(Me, "dollar.jpg", 500, 110)
		'Fix since Icon doesn't show through the bitmapcontrol
		For	Each X In Me.Controls
			' Making the PictureBox at 0,0 the heading's parent lets the transparent label draw
			' over that picture rather than the form.
			If TypeName(X) = "PictureBox" Then
				If X.Left = 0 And X.Top = 0 Then
					lblHeading.Location = New System.Drawing.Point(180, 18)
					lblHeading.BackColor = System.Drawing.Color.Transparent
					lblHeading.Parent = X
				End If
			End If
		Next 
		' The label stays hidden until the first test.
		lblResult.Visible = False
		
	End Sub
	Private Sub cmdCancel_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdCancel.Click
		
		lblResult.Text = ""
		' The form is hidden, not closed, and nothing is saved.
		Me.Hide()
		
	End Sub
	
	Private Sub frmEmail_FormClosing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		Dim Cancel As Boolean = eventArgs.Cancel
		Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        ' A hidden form is treated as CloseReason.None, so only a user closing the visible form is
        ' asked; DefaultButton2 makes No the default.
        Select Case If(Me.Visible, UnloadMode, System.Windows.Forms.CloseReason.None)
            Case System.Windows.Forms.CloseReason.UserClosing 'The user clicks the Close button
                If MsgBox(LRS(60011, Nothing, Nothing, Nothing), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, LRS(60016, Nothing, Nothing, Nothing)) = MsgBoxResult.Yes Then
                    lblResult.Text = ""
                    'Close
                    Cancel = False
                Else
                    Cancel = True
                End If
        End Select
		eventArgs.Cancel = Cancel
	End Sub
	Private Sub cmdOK_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdOK.Click
		
		' Settings are saved before the form hides, so the instance can be shown again.
		Call SaveEMailSettings(Me)
		
		lblResult.Text = ""
		Me.Hide()
		
	End Sub
	Private Sub optSMTP_CheckedChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles optSMTP.CheckedChanged
		' CheckedChanged also fires on the button being cleared; this guard acts only on the newly
		' checked one. The late-bound Checked works under Option Strict Off.
		If eventSender.Checked Then
			If optSMTP.Checked = True Then
				lblAutoDisplayName.Visible = True
				lblAutoReceiver.Visible = True
				lblAutoSender.Visible = True
				lblDisplayName.Visible = True
				lblReplyAdress.Visible = True
				lblSender.Visible = True
				lblSMTPHost.Visible = True
				txtAutoDisplayName.Visible = True
				txtAutoReceiver.Visible = True
				txtAutoSender.Visible = True
				txtDisplayName.Visible = True
				txtReplyAdress.Visible = True
				txtSender.Visible = True
				txtSMTPHost.Visible = True
			End If
		End If
	End Sub
	''' <summary>
	''' Mirrors optSMTP_CheckedChanged, hiding the same fields because MAPI does not use them.
	''' </summary>
	Private Sub optMAPI_CheckedChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles optMAPI.CheckedChanged
		If eventSender.Checked Then
			If optMAPI.Checked = True Then
				lblAutoDisplayName.Visible = False
				lblAutoReceiver.Visible = False
				lblAutoSender.Visible = False
				lblDisplayName.Visible = False
				lblReplyAdress.Visible = False
				lblSender.Visible = False
				lblSMTPHost.Visible = False
				txtAutoDisplayName.Visible = False
				txtAutoReceiver.Visible = False
				txtAutoSender.Visible = False
				txtDisplayName.Visible = False
				txtReplyAdress.Visible = False
				txtSender.Visible = False
				txtSMTPHost.Visible = False
			End If
		End If
	End Sub
End Class
