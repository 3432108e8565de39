' Provides the company step of a setup wizard, which edits the company details and backup settings
' held in the shared oProfile object. On load it sets which backup controls are enabled, styles
' the form, applies localized captions and moves the heading label onto the top-left picture box.
' Side buttons open modal sub-dialogs (customized texts, e-mail, test settings), each filled from
' oProfile before it is shown. Next checks the backup path, copies the form's fields into
' oProfile, marks it Changed and calls WizardMove with 1. Cancel, or closing the window, hides the
' form and calls WizardMove with -99, and bStatus records which of the two happened.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility
Friend Class frmWiz1_Company
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' The sub-dialogs are created once together with this form, and each button click reuses the
	''' same instance rather than making a new one.
	''' </summary>
	Dim frmCustomized As New frmCustomized
    Dim frmEmail As New frmEmail
    Dim frmTestCompany As New frmTestCompany
	''' <summary>
	''' Set to True when Next passes its check and to False by Cancel, including a user close routed
	''' through FormClosing, so a caller can read the outcome after the form hides.
	''' </summary>
	Public bStatus As Boolean
	
    ''' <summary>
    ''' Keeps the enabled state of the delete-days and backup-path controls in step with the
    ''' checkbox on every change, not only at load.
    ''' </summary>
    Private Sub chkBackup_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkBackup.CheckStateChanged
		BackupEnable()
	End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
		' The form is hidden and bStatus cleared before WizardMove runs, so the wizard code
		' already sees the cancelled state; -99 is the value passed here, compared with 1 from
		' Next.
		Me.Hide()
		bStatus = False
		Setup.WizardMove(CShort(-99))
	End Sub
	Private Sub cmdCustom_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCustom.Click
		' LRS supplies the localized caption by numeric id.
		frmCustomized.Text = LRS(60147, Nothing, Nothing, Nothing)

		frmCustomized.txtCustom1.Text = oProfile.Custom1Text
		frmCustomized.txtCustom2.Text = oProfile.Custom2Text
        frmCustomized.txtCustom3.Text = oProfile.Custom3Text
        frmCustomized.txtCustom4.Text = oProfile.Custom4Text
        If Not IsNothing(Trim(oProfile.InvoiceDescText)) Then
            frmCustomized.txtInvoiceDescription.Text = oProfile.InvoiceDescText
        End If
        If Not IsNothing(Trim(oProfile.GeneralNoteText)) Then
            frmCustomized.txtGeneralNote.Text = oProfile.GeneralNoteText
        End If
		frmCustomized.cmdCancel.Text = LRS(55002, Nothing, Nothing, Nothing)
		
		' Each box selects its value from position 0 up to the trimmed text length, so the current
		' value is preselected when the dialog opens; a stored "ABC  " selects only its first 3
		' characters.
		frmCustomized.txtInvoiceDescription.SelectionStart = 0
        frmCustomized.txtGeneralNote.SelectionStart = 0
		frmCustomized.txtCustom1.SelectionStart = 0
		frmCustomized.txtCustom2.SelectionStart = 0
		frmCustomized.txtCustom3.SelectionStart = 0
        frmCustomized.txtCustom4.SelectionStart = 0

		frmCustomized.txtInvoiceDescription.SelectionLength = Len(Trim(oProfile.InvoiceDescText))
        frmCustomized.txtGeneralNote.SelectionLength = Len(Trim(oProfile.GeneralNoteText))
		frmCustomized.txtCustom1.SelectionLength = Len(Trim(oProfile.Custom1Text))
		frmCustomized.txtCustom2.SelectionLength = Len(Trim(oProfile.Custom2Text))
		frmCustomized.txtCustom3.SelectionLength = Len(Trim(oProfile.Custom3Text))
        frmCustomized.txtCustom4.SelectionLength = Len(Trim(oProfile.Custom4Text))

        ' The dialog opens modally with this form as owner, so the handler waits until it closes,
        ' and nothing is read back from it here.
        VB6.ShowForm(frmCustomized, VB6.FormShowConstants.Modal, Me)
	End Sub
	
	Private Sub cmdEMail_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEMail.Click
        Dim bResultat As Boolean

        If Format(Date.Today, "yyyyMMdd").Substring(0, 6) = "201606" Then
            MsgBox("Da skal vi teste CreateObject")
            Dim oFile As New valdeNia.BabelFileHandling
            oFile.BackupPath = "\\testserver.example\share\files"
            oFile.SourceFile = "\\testserver.example\share\files\koko.txt"
            oFile.DeleteOriginalFile = True
            oFile.FilesetupID = 8
            oFile.InOut = "I"
            oFile.FilenameNo = 8
            oFile.Client = Nothing
            oFile.TheFilenameHasACounter = False
            oFile.BankAccounting = "B"

            bResultat = oFile.CreateBackup()
            oFile = Nothing

            MsgBox("Ferdig med test!")
        End If

		' Both option buttons are set explicitly, so the pair matches EmailSMTP even if the reused
		' dialog still shows an earlier choice.
		If oProfile.EmailSMTP Then
			frmEmail.optMAPI.Checked = False
			frmEmail.optSMTP.Checked = True
		Else
			frmEmail.optMAPI.Checked = True
			frmEmail.optSMTP.Checked = False
		End If
		' Values are trimmed for display, and the selection lengths below use the same trimmed
		' length, so each box's whole content is preselected.
		frmEmail.txtSender.Text = Trim(oProfile.EmailSender)
		frmEmail.txtDisplayName.Text = Trim(oProfile.EmailDisplayName)
		frmEmail.txtAutoSender.Text = Trim(oProfile.EmailAutoSender)
		frmEmail.txtAutoDisplayName.Text = Trim(oProfile.EmailAutoDisplayName)
		frmEmail.txtAutoReceiver.Text = Trim(oProfile.EmailAutoReceiver)
		frmEmail.txtReplyAdress.Text = Trim(oProfile.EmailReplyAdress)
		frmEmail.txtSMTPHost.Text = Trim(oProfile.EmailSMTPHost)
		
		frmEmail.txtSender.SelectionLength = Len(Trim(oProfile.EmailSender))
		frmEmail.txtDisplayName.SelectionLength = Len(Trim(oProfile.EmailDisplayName))
		frmEmail.txtAutoSender.SelectionLength = Len(Trim(oProfile.EmailAutoSender))
		frmEmail.txtAutoDisplayName.SelectionLength = Len(Trim(oProfile.EmailAutoDisplayName))
		frmEmail.txtAutoReceiver.SelectionLength = Len(Trim(oProfile.EmailAutoReceiver))
		frmEmail.txtReplyAdress.SelectionLength = Len(Trim(oProfile.EmailReplyAdress))
		frmEmail.txtSMTPHost.SelectionLength = Len(Trim(oProfile.EmailSMTPHost))

		' The support addresses follow the same trim-and-select pattern as the fields above.
		frmEmail.txtSupport.Text = Trim(oProfile.EmailSupport)
		frmEmail.txtCCSupport.Text = Trim(oProfile.EmailCCSupport)
		
		frmEmail.txtSupport.SelectionLength = Len(Trim(oProfile.EmailSupport))
		frmEmail.txtCCSupport.SelectionLength = Len(Trim(oProfile.EmailCCSupport))
		
        VB6.ShowForm(frmEmail, VB6.FormShowConstants.Modal, Me)
	End Sub
	
	Private Sub CmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdHelp.Click
	End Sub
	
    Private Sub cmdTest_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdTest.Click
        ' IIf yields 1 or 0, which under Option Strict Off converts to CheckState Checked or
        ' Unchecked.
        frmTestCompany.chkRunTempCode.CheckState = IIf(oProfile.RunTempCode, 1, 0)

        frmTestCompany.txtDebugCode.Text = CStr(oProfile.DebugCode)
        VB6.ShowForm(frmTestCompany, VB6.FormShowConstants.Modal, Me)
    End Sub
    ''' <summary>
    ''' BackupEnable runs first so the backup controls match the checkbox before the form is styled
    ''' and captioned.
    ''' </summary>
    Public Sub frmWiz1_Company_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim oControl As Control

        BackupEnable()

        FormvbStyle(Me, "dollar.jpg", 500, 110)
        FormLRSCaptions(Me)
		
		' Place the Header (text)
		For	Each oControl In Me.Controls
			' Any picture box at the form's top-left corner becomes the parent of lblHeading,
			' placed at 180,18 inside it; a transparent label shows its parent's background, which
			' is why it must be reparented over the picture. If several qualify, the last one
			' found in Controls wins.
			If TypeName(oControl) = "PictureBox" Then
				If oControl.Left = 0 And oControl.Top = 0 Then
					lblHeading.Location = New System.Drawing.Point(180, 18)
					lblHeading.BackColor = System.Drawing.Color.Transparent
					lblHeading.Parent = oControl
				End If
			End If
		Next oControl

		' When Custom1Text is "SAFE MODE" and Custom1Value is "AKTIV" or "ACTIVE" (trimmed, any
		' case), two checkbox captions are replaced with fixed texts, overriding the localized
		' ones set by FormLRSCaptions.
		If Not (oProfile Is Nothing) Then
			If (oProfile.Custom1Text.Trim.ToUpper = "SAFE MODE") Then
				If (oProfile.Custom1Value.Trim.ToUpper = "AKTIV" Or oProfile.Custom1Value.Trim.ToUpper = "ACTIVE") Then
					chkDisableAdminMenus.Text = "Deaktivér AML"
					chkLockPelnoVik.Text = "Deaktivér Rett betaler"
				End If
			End If
		End If
	End Sub
	
	Private Sub CmdNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdNext.Click
		
		' The path is trimmed first, so a path of spaces counts as empty; returning here leaves
		' the form open with nothing stored.
		If chkBackup.CheckState = System.Windows.Forms.CheckState.Checked And Trim(txtBackupPath.Text) = "" Then
			MsgBox(LRS(60300, Nothing, Nothing, Nothing), MsgBoxStyle.Information, "PelnoVik")
			Exit Sub
		End If
		
		' The form hides and bStatus is set before oProfile is written, and both happen only after
		' the path check passes.
		Me.Hide()
		bStatus = True
		
		' Single quotes are removed from the name, address lines and city, so "O'Neil Ltd" is
		' stored as "ONeil Ltd"; the zip, company number, additional number and currency are
		' stored exactly as typed, and the division is only trimmed.
		oProfile.CompanyName = Replace(txtCompany.Text, "'", "")
		oProfile.CompanyAdr1 = Replace(txtAdress1.Text, "'", "")
		oProfile.CompanyAdr2 = Replace(txtAdress2.Text, "'", "")
		oProfile.CompanyAdr3 = Replace(txtAdress3.Text, "'", "")
		oProfile.CompanyZip = txtZip.Text
		oProfile.CompanyCity = Replace(txtCity.Text, "'", "")
		oProfile.CompanyNo = txtCompanyNo.Text
		oProfile.Division = txtDivision.Text.Trim
		oProfile.AdditionalNo = txtAdditionalNo.Text
		
		oProfile.BaseCurrency = txtBaseCurrency.Text
		
		' The CheckState value is stored as a number under Option Strict Off: Unchecked 0, Checked
		' 1.
		oProfile.Backup = chkBackup.CheckState
        ' The number shown is stored; empty or non-numeric text, as the disabled field may hold,
        ' stores 0.
        oProfile.DelDays = CShort(Val(txtDelDays.Text))
		' The path is stored even when backup is unchecked, since disabled controls keep their
		' text.
		oProfile.BackupPath = txtBackupPath.Text
		
		' Unlike Val above, CInt raises an exception on empty or non-numeric text, so this relies
		' on ValidatetxtMaxsizeDB having kept the box numeric.
		oProfile.MaxSizeDB = CInt(txtMaxSizeDB.Text)
		
		oProfile.DisableAdminMenus = chkDisableAdminMenus.CheckState
		oProfile.LockPelnoVik = chkLockPelnoVik.CheckState

		' 11.03.03
        oProfile.CreateBackup = chkMakeCopyBeforeExport.CheckState
        oProfile.BckBeforeImport = chkBeforeImport.CheckState
		oProfile.BckBeforeExport = chkBeforeExport.CheckState
		oProfile.BckAfterExport = chkAfterExport.CheckState
		oProfile.ExportBackuppath = txtPathForBackup.Text
		' The number shown is stored, so "3" stores 3 and "0" stores 0. With nothing shown, 0 is
		' stored.
		oProfile.ExportBackupGenerations = CShort(Val(cmbNoOfBackups.Text))
		
		' Status is marked Changed only on this path; Cancel leaves it as it was.
		oProfile.Status = valdeNia.Profile.CollectionStatus.Changed
		
		' 1 is the value passed on success, compared with -99 from Cancel.
		WizardMove(CShort(1))
	End Sub
	
	''' <summary>
	''' Turns the delete-days and backup-path label, box and browse button on or off together; it
	''' changes only Enabled, never the values.
	''' </summary>
	Private Sub BackupEnable()
		If chkBackup.CheckState = System.Windows.Forms.CheckState.Checked Then
			lblDelDays.Enabled = True
			txtDelDays.Enabled = True
			lblBackupPath.Enabled = True
			txtBackupPath.Enabled = True
			cmdFileOpen.Enabled = True
		Else
			lblDelDays.Enabled = False
			txtDelDays.Enabled = False
			lblBackupPath.Enabled = False
			txtBackupPath.Enabled = False
			cmdFileOpen.Enabled = False
		End If
	End Sub
	
	Private Sub cmdFileOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFileOpen.Click
		Dim sFileName As String
        ' The browser opens at the current path, and an empty result leaves the box unchanged; the
        ' final False is the only argument that differs from the export-backup browse below.
        sFileName = BrowseForFilesOrFolders(txtBackupPath.Text, Me, LRS(60010, Nothing, Nothing, Nothing), False)
		If Len(sFileName) > 0 Then
			txtBackupPath.Text = sFileName
		End If
	End Sub
	
    ''' <summary>
    ''' A user close of the visible window is routed through the Cancel handler, so the wizard sees
    ''' it as Cancel; the Cancel flag is read and written back unchanged, so the close is never
    ''' blocked here.
    ''' </summary>
    Private Sub frmWiz1_Company_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason

        If UnloadMode = System.Windows.Forms.CloseReason.UserClosing And Me.Visible Then
            Call cmdCancel_Click(CmdCancel, New System.EventArgs())
        End If
        eventArgs.Cancel = Cancel

    End Sub

    ''' <summary>
    ''' Each Enter handler selects the whole text on focus, so typing replaces the value instead of
    ''' inserting into it.
    ''' </summary>
    Private Sub txtCompany_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCompany.Enter
        txtCompany.SelectionStart = 0
        txtCompany.SelectionLength = Len(txtCompany.Text)
    End Sub
    Private Sub txtAdress1_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtAdress1.Enter
        txtAdress1.SelectionStart = 0
        txtAdress1.SelectionLength = Len(txtAdress1.Text)
    End Sub
    Private Sub txtAdress2_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtAdress2.Enter
        txtAdress2.SelectionStart = 0
        txtAdress2.SelectionLength = Len(txtAdress2.Text)
    End Sub
    Private Sub txtAdress3_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtAdress3.Enter
        txtAdress3.SelectionStart = 0
        txtAdress3.SelectionLength = Len(txtAdress3.Text)
    End Sub
    Private Sub txtzip_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtZip.Enter
        txtZip.SelectionStart = 0
        txtZip.SelectionLength = Len(txtZip.Text)
    End Sub
    Private Sub txtcity_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCity.Enter
        txtCity.SelectionStart = 0
        txtCity.SelectionLength = Len(txtCity.Text)
    End Sub
    Private Sub txtcompanyno_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCompanyNo.Enter
        txtCompanyNo.SelectionStart = 0
        txtCompanyNo.SelectionLength = Len(txtCompanyNo.Text)
    End Sub
    Private Sub txtDivision_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDivision.Enter
        txtDivision.SelectionStart = 0
        txtDivision.SelectionLength = Len(txtDivision.Text)
    End Sub
    Private Sub txtadditionalno_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtAdditionalNo.Enter
        txtAdditionalNo.SelectionStart = 0
        txtAdditionalNo.SelectionLength = Len(txtAdditionalNo.Text)
    End Sub
    Private Sub txtBaseCurrency_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtBaseCurrency.Enter
        txtBaseCurrency.SelectionStart = 0
        txtBaseCurrency.SelectionLength = Len(txtBaseCurrency.Text)
    End Sub
    Private Sub txtdeldays_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDelDays.Enter
        txtDelDays.SelectionStart = 0
        txtDelDays.SelectionLength = Len(txtDelDays.Text)
    End Sub
	Private Sub txtbackuppath_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtBackupPath.Enter
		txtBackupPath.SelectionStart = 0
		txtBackupPath.SelectionLength = Len(txtBackupPath.Text)
	End Sub

    Private Sub txtMaxSizeDB_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMaxSizeDB.Enter
        txtMaxSizeDB.SelectionStart = 0
        txtMaxSizeDB.SelectionLength = Len(txtMaxSizeDB.Text)
    End Sub
    Private Sub txtMaxSizeDB_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtMaxSizeDB.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        ' Enter runs the same check as leaving the box; pressing Enter and then leaving runs it
        ' twice.
        If KeyCode = System.Windows.Forms.Keys.Enter Then
            ValidatetxtMaxsizeDB()
        End If
    End Sub
    Private Sub txtMaxSizeDB_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMaxSizeDB.Leave
        ValidatetxtMaxsizeDB()
    End Sub

    ''' <summary>
    ''' Text that vbIsNumeric rejects against the digit set gets a message and focus back, with the
    ''' text left as it is; numeric values below 3 are raised to 3, so "2" becomes "3", while "3" or
    ''' "10" stay.
    ''' </summary>
    Private Sub ValidatetxtMaxsizeDB()

        If vbIsNumeric(txtMaxSizeDB.Text, "0123456789") = False Then
            MsgBox(LRS(60459, Nothing, Nothing, Nothing), MsgBoxStyle.Information, LRS(60460, Nothing, Nothing, Nothing))
            txtMaxSizeDB.Focus()
        Else
            If Val(txtMaxSizeDB.Text) < 3 Then
                MsgBox(LRS(60463, Nothing, Nothing, Nothing), MsgBoxStyle.Information, LRS(60460, Nothing, Nothing, Nothing))
                txtMaxSizeDB.Text = "3"
                txtMaxSizeDB.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns the eight export-backup controls on or off together according to the checkbox, without
    ''' clearing their values.
    ''' </summary>
    Private Sub chkMakeCopyBeforeExport_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkMakeCopyBeforeExport.CheckStateChanged
        ' 11.03.03 BackupSQL 
        If chkMakeCopyBeforeExport.CheckState = CheckState.Checked Then
            txtPathForBackup.Enabled = True
            lblPathForBackup.Enabled = True
            cmbNoOfBackups.Enabled = True
            lblNoOfBackups.Enabled = True
            chkBeforeImport.Enabled = True
            chkBeforeExport.Enabled = True
            chkAfterExport.Enabled = True
            cmdFileExportBackup.Enabled = True
        Else
            txtPathForBackup.Enabled = False
            lblPathForBackup.Enabled = False
            cmbNoOfBackups.Enabled = False
            lblNoOfBackups.Enabled = False
            chkBeforeImport.Enabled = False
            chkBeforeExport.Enabled = False
            chkAfterExport.Enabled = False
            cmdFileExportBackup.Enabled = False
        End If
    End Sub

    Private Sub cmdFileExportBackup_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFileExportBackup.Click
        ' 11.03.03
        Dim sFileName As String
        ' Opens at the current export-backup path and, as above, keeps the old text when nothing
        ' is returned; here the final argument is True.
        sFileName = BrowseForFilesOrFolders(txtPathForBackup.Text, Me, LRS(60010, Nothing, Nothing, Nothing), True)
        If Len(sFileName) > 0 Then
            txtPathForBackup.Text = sFileName
        End If
    End Sub
End Class
