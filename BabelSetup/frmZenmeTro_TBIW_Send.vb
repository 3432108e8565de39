' Dialog for editing a send profile: paths for the internal input file, the bank output file and
' the accounts file, an optional backup folder, and the file format. The companion forms it opens
' (advanced, mapping, e-mail, report) come in through Set_frms or the single setters, and must be
' set before their buttons are clicked. Browse buttons rebuild the path text. OK runs an ordered
' series of checks and stops at the first failure with a message. The form only hides itself, and
' the caller reads bStatus afterwards to learn whether OK or Cancel closed it.
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.Windows.Forms
Friend Class frmZenmeTro_TBIW_Send
    Inherits System.Windows.Forms.Form
    ' --- Declare form variables
    Public bStatus As Boolean

    ''' <summary>
    ''' The helper form fields stay Nothing until Set_frms or a setter fills them. The button
    ''' handlers use them without a check.
    ''' </summary>
    Private frmZenmeTro_TBIW_Advanced As frmZenmeTro_TBIW_Advanced '- This one is separate because it is in the same project
    Private frmWiz_Report As frmWiz_Report

    Private frmMapping As frmMapping
    Private frmEmail As frmEmail
    Private frmReportAdvanced As frmReportAdvanced '- This is the frmReportAdvanced as in Babel
    Private frmReportPrinter As frmReportPrinter '- This is the frmReportPrinter as in Babel
    Private frmZenmeTro_TBIW_MergePayments As frmZENMETRO_TBIW_MergePayments
    Private frmLog As frmLog
    Private frmZenmeTro_TBIW_Accounts As frmZenmeTro_TBIW_Accounts
    Private frmZenmeTro_TBIW_Charges As frmZenmeTro_TBIW_Charges
    Private frmZenmeTro_TBIW_NBcodes As frmZenmeTro_TBIW_NBcodes
    Private frmZENMETRO_TBIW_CurrencyField As frmZENMETRO_TBIW_CurrencyField

    Private Sub chkBackup_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkBackup.CheckStateChanged
        BackupEnable()
    End Sub
    Public Sub Set_frmMapping(ByVal frm As frmMapping)
        Me.frmMapping = frm
    End Sub
    Public Sub Set_frmEmail(ByVal frm As frmEmail)
        Me.frmEmail = frm
    End Sub
    Public Sub Set_frms(ByVal frm1 As frmWiz_Report, ByVal frm2 As frmReportAdvanced, ByVal frm3 As frmReportPrinter, ByVal frm4 As frmZenmeTro_TBIW_Advanced, ByVal frm5 As frmMapping, ByVal frm6 As frmEmail, ByVal frm7 As frmZenmeTro_TBIW_NBcodes, ByVal frm8 As frmZENMETRO_TBIW_MergePayments, ByVal frm9 As frmLog, ByVal frm10 As frmZenmeTro_TBIW_Accounts, ByVal frm11 As frmZenmeTro_TBIW_Charges, ByVal frm12 As frmReportSQL, ByVal frm13 As frmZENMETRO_TBIW_CurrencyField)
        Me.frmWiz_Report = frm1
        Me.frmReportAdvanced = frm2
        Me.frmReportPrinter = frm3
        Me.frmZenmeTro_TBIW_Advanced = frm4
        Me.frmMapping = frm5
        Me.frmEmail = frm6
        Me.frmZenmeTro_TBIW_NBcodes = frm7
        Me.frmZenmeTro_TBIW_MergePayments = frm8
        Me.frmLog = frm9
        Me.frmZenmeTro_TBIW_Accounts = frm10
        Me.frmZenmeTro_TBIW_Charges = frm11
        Me.frmZENMETRO_TBIW_CurrencyField = frm13
    End Sub
    Private Sub cmdAdvanced_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdvanced.Click
        ' Places the advanced form 3000 twips below and 500 twips right of this form's corner,
        ' converting through twips because the offsets are in VB6 units. At 15 twips per pixel, a
        ' Top of 100 px becomes 100 + 200 = 300 px.
        Me.frmZenmeTro_TBIW_Advanced.Top = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.Top) + 3000)
        Me.frmZenmeTro_TBIW_Advanced.Left = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.Left) + 500)
        ' Passes on the sub-forms this form holds, so the advanced form can open them in turn.
        Me.frmZenmeTro_TBIW_Advanced.Set_frms(Me.frmZenmeTro_TBIW_MergePayments, Me.frmLog, Me.frmZenmeTro_TBIW_Accounts, Me.frmZenmeTro_TBIW_Accounts, Me.frmZenmeTro_TBIW_Charges, Me.frmZenmeTro_TBIW_NBcodes, Me.frmZENMETRO_TBIW_CurrencyField)
        ' Style 1 shows the form modally with this form as owner, so the handler returns only
        ' after it closes.
        VB6.ShowForm(Me.frmZenmeTro_TBIW_Advanced, 1, Me)
    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
        ' Hiding rather than closing keeps the instance and its field values available for the
        ' caller.
        Me.Hide()
        bStatus = False
    End Sub
    Private Sub cmdEMail_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEMail.Click
        VB6.ShowForm(Me.frmEmail, 1, Me)
    End Sub
    Private Sub cmdFileOpenAccount_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFileOpenAccount.Click
        Dim fil As String
        Dim directory As String

        ' Keeps the file spec after the last backslash so it can be reapplied to a newly picked
        ' folder. For example, "C:\In\*.txt" gives "\*.txt", a bare "*.txt" takes the ElseIf
        ' branch and becomes "\*.txt", and text with no dot gives "".
        If InStr(Me.txtAccountsPath.Text, "\") > 0 And InStr(Me.txtAccountsPath.Text, ".") > 0 Then
            directory = Mid(Me.txtAccountsPath.Text, InStrRev(Me.txtAccountsPath.Text, "\"))
        ElseIf InStr(Me.txtAccountsPath.Text, ".") > 0 Then
            '- Directory is the whole textbox (without a *.* filespec), e.g. when upgrading from
            directory = "\" & Me.txtAccountsPath.Text
        Else
            directory = ""
        End If

        fil = vb_Utils.BrowseForFilesOrFolders(Me.txtAccountsPath.Text, Me, lrs_Setup.LRS(60010), False) 'Legger inn ledetekst

        ' An empty result, as when the picker is cancelled, leaves the textbox unchanged.
        If Len(fil) > 0 Then
            ' A result with no dot, or an existing folder, is taken as a folder. Picking "D:\New"
            ' with the earlier "\*.txt" gives "D:\New\*.txt", and the Replace collapses the doubled
            ' backslash when the folder already ends in one.
            Me.txtAccountsPath.Text = vb_Utils.FolderPickToFilename(fil, directory)
        End If
    End Sub
    Private Sub cmdFileOpenIn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFileOpenIn.Click
        Dim fil As String
        Dim directory As String

        ' Same file spec extraction as for the accounts path, applied to the input path.
        If InStr(Me.txtFromInternal.Text, "\") > 0 And InStr(Me.txtFromInternal.Text, ".") > 0 Then
            directory = Mid(Me.txtFromInternal.Text, InStrRev(Me.txtFromInternal.Text, "\"))
        ElseIf InStr(Me.txtFromInternal.Text, ".") > 0 Then
            '- Directory is the whole textbox (without a *.* filespec), e.g. when upgrading from
            directory = "\" & Me.txtFromInternal.Text
        Else
            directory = ""
        End If

        fil = vb_Utils.BrowseForFilesOrFolders(Me.txtFromInternal.Text, Me, lrs_Setup.LRS(60010), True) 'Legger inn ledetekst

        If Len(fil) > 0 Then
            Me.txtFromInternal.Text = vb_Utils.FolderPickToFilename(fil, directory)
        End If
    End Sub
    Private Sub cmdFileOpenOut_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFileOpenOut.Click
        Dim fil As String
        Dim directory As String

        ' Same file spec extraction, applied to the bank output path.
        If InStr(Me.txtToBank.Text, "\") > 0 And InStr(Me.txtToBank.Text, ".") > 0 Then
            directory = Mid(Me.txtToBank.Text, InStrRev(Me.txtToBank.Text, "\"))
        ElseIf InStr(Me.txtToBank.Text, ".") > 0 Then
            '- Directory is the whole textbox (without a *.* filespec), e.g. when upgrading from
            directory = "\" & Me.txtToBank.Text
        Else
            directory = ""
        End If

        fil = vb_Utils.BrowseForFilesOrFolders(Me.txtToBank.Text, Me, lrs_Setup.LRS(60010), True) 'Legger inn ledetekst

        If Len(fil) > 0 Then
            Me.txtToBank.Text = vb_Utils.FolderPickToFilename(fil, directory)
        End If
    End Sub
    Private Sub CmdHelp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdHelp.Click

    End Sub
    Private Sub cmdMappingFile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdMappingFile.Click
        ' Rebuilds the three file type choices before FillFrmMapping runs, so it works on a fresh
        ' list and repeated clicks add no duplicates.
        Me.frmMapping.cmbFileType.Items.Clear()
        Me.frmMapping.cmbFileType.Items.Add("Separert (delimited)")
        Me.frmMapping.cmbFileType.Items.Add("Fastformat")
        Me.frmMapping.cmbFileType.Items.Add("Excel")
        ' The mapping form is filled only when it already names a mapping file; otherwise it opens
        ' with its current contents.
        If Not vb_Utils.EmptyString((Me.frmMapping.txtMappingFile.Text)) Then
            Me.frmMapping.FillFrmMapping()
        End If
        Me.frmMapping.Top = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.Top) + 3000)
        Me.frmMapping.Left = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.Left) + 500)
        VB6.ShowForm(Me.frmMapping, 1, Me)

    End Sub
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdOK.Click
        ' Only the first failing check shows its message, and the form then stays open. CheckState
        ' 1 is Checked, so the backup checks apply only when backup is on.
        If chkBackup.CheckState = 1 And Trim(Me.txtBackupPath.Text) = "" Then
            MsgBox(lrs_Setup.LRS(60300), MsgBoxStyle.Exclamation, "PelnoVik")
            'Warn the user
        ElseIf Me.cmbFormat.SelectedIndex = -1 Then
            MsgBox(lrs_Setup.LRS(60053), MsgBoxStyle.Exclamation, "PelnoVik")
        ElseIf Trim(Me.txtAccountsPath.Text) = "" Then
            MsgBox(lrs_Setup.LRS(60306), MsgBoxStyle.Exclamation, "PelnoVik")
        ElseIf InStr(Me.txtFromInternal.Text, "\\") = 0 And InStr(Me.txtFromInternal.Text, ":\") = 0 Then
            MsgBox(lrs_Setup.LRS(60307), MsgBoxStyle.Exclamation, "PelnoVik")
        ElseIf InStr(Me.txtToBank.Text, "\\") = 0 And InStr(Me.txtToBank.Text, ":\") = 0 Then
            MsgBox(lrs_Setup.LRS(60308), MsgBoxStyle.Exclamation, "PelnoVik")
        ElseIf InStr(Me.txtAccountsPath.Text, "\\") = 0 And InStr(Me.txtAccountsPath.Text, ":\") = 0 Then
            MsgBox(lrs_Setup.LRS(60309), MsgBoxStyle.Exclamation, "PelnoVik")
        ElseIf chkBackup.CheckState = 1 And InStr(Me.txtBackupPath.Text, "\\") = 0 And InStr(Me.txtBackupPath.Text, ":\") = 0 Then
            MsgBox(lrs_Setup.LRS(60310), MsgBoxStyle.Exclamation, "PelnoVik")
        ElseIf InStr(Me.txtFromInternal.Text, "\*.*") > 0 Then
            MsgBox(lrs_Setup.LRS(60421), MsgBoxStyle.Exclamation, "PelnoVik")
        ElseIf InStr(Me.txtToBank.Text, "*") > 0 Then
            MsgBox(lrs_Setup.LRS(60422), MsgBoxStyle.Exclamation, "PelnoVik")
        ElseIf InStr(Me.txtAccountsPath.Text, "*") > 0 Then
            MsgBox(lrs_Setup.LRS(60423), MsgBoxStyle.Exclamation, "PelnoVik")
        ElseIf InStr(Me.txtBackupPath.Text, "*") > 0 Then
            MsgBox(lrs_Setup.LRS(60424), MsgBoxStyle.Exclamation, "PelnoVik")
        Else
            Me.Hide()
            bStatus = True
        End If
    End Sub
    Private Sub cmdReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReport.Click
        ' Turns the report wizard into a single-page dialog: navigation and Cancel are hidden, and
        ' Finish is shown as OK.
        Me.frmWiz_Report.CmdBack.Visible = False
        Me.frmWiz_Report.CmdNext.Visible = False
        Me.frmWiz_Report.CmdCancel.Visible = False
        Me.frmWiz_Report.CmdFinish.Enabled = True
        Me.frmWiz_Report.CmdFinish.Visible = True
        Me.frmWiz_Report.CmdFinish.Text = "&OK"
        Me.frmWiz_Report.ShowDialog()
    End Sub
    Sub frmZenmeTro_TBIW_Send_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim ctl As Windows.Forms.Control

        ' Runs first so the backup controls match the checkbox state loaded before the form
        ' appeared.
        BackupEnable()

        vb_Utils.FormvbStyle(Me, "dollar.jpg", 450, 110)

        ' Finds the banner picture at the form's top-left corner and moves the heading onto it.
        ' The label keeps the set location relative to its new parent, and the transparent
        ' background lets the image show behind the text.
        For Each ctl In Me.Controls
            If TypeName(ctl) = "PictureBox" Then
                If ctl.Left = 0 And ctl.Top = 0 Then
                    Me.lblHeading.Location = New System.Drawing.Point(180, 18)
                    Me.lblHeading.BackColor = System.Drawing.Color.Transparent
                    Me.lblHeading.Parent = ctl
                End If
            End If
        Next

        ' Captions are applied after the styling and reparenting, then the title and heading are
        ' set explicitly.
        FormLRSCaptions(Me)

        Me.Text = "ZenmeTro Connect " & lrs_Setup.LRS(60049)

        Me.lblHeading.Text = lrs_Setup.LRS(60049) '- Sendeprofil
    End Sub

    Private Sub BackupEnable()
        ' Both the backup path and the days box depend on the checkbox. The handler for
        ' CheckStateChanged calls this again on every toggle.
        If chkBackup.CheckState = 1 Then
            Me.lblDelDays.Enabled = True
            Me.txtDelDays.Enabled = True
            Me.lblBackupPath.Enabled = True
            Me.txtBackupPath.Enabled = True
            Me.cmdFileOpenBackup.Enabled = True
        Else
            Me.lblDelDays.Enabled = False
            Me.txtDelDays.Enabled = False
            Me.lblBackupPath.Enabled = False
            Me.txtBackupPath.Enabled = False
            Me.cmdFileOpenBackup.Enabled = False
        End If
    End Sub

    Private Sub cmdFileOpenBackup_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFileOpenBackup.Click
        Dim fil As String


        ' No file spec is carried over here, so the picked result replaces the backup text as is.
        fil = vb_Utils.BrowseForFilesOrFolders(Me.txtBackupPath.Text, Me, lrs_Setup.LRS(60010), True) 'Legger inn ledetekst

        If Len(fil) > 0 Then
            Me.txtBackupPath.Text = fil
        End If
    End Sub
    Private Sub txtAccountsPath_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtAccountsPath.Leave
        Dim Valid As Boolean

        ' Runs when focus leaves the field. The flags passed differ by field: False, True for
        ' accounts, False, False for backup, and True, True for the input and output paths.
        Valid = bb_utils.CheckPath(Me.txtAccountsPath.Text, False, True)

    End Sub
    Private Sub txtBackupPath_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtBackupPath.Leave
        Dim Valid As Boolean

        Valid = bb_utils.CheckPath(Me.txtBackupPath.Text, False, False)

    End Sub
    Private Sub txtFromInternal_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtFromInternal.Leave
        Dim Valid As Boolean

        Valid = bb_utils.CheckPath(Me.txtFromInternal.Text, True, True)
    End Sub
    Private Sub txtToBank_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtToBank.Leave
        Dim Valid As Boolean

        Valid = bb_utils.CheckPath(Me.txtToBank.Text, True, True)
    End Sub

End Class
