' Creates or reopens a linked pair of send and return file setups for a profile. It loads their
' settings into a set of dialog forms, shows the main send form, and writes the edited values back
' when the user confirms. The shared oFilesetup is switched between the two setups with
' Setup_GotoInitSend and Setup_GotoInitReturn, so the setup a field is read from or written to
' depends on the most recent of those calls. Notification recipients are read from and written to
' a database through valdeNia.DAL and DatabaseUtils. The dialog is shown in a loop that repeats
' while the profile name fails a check and ends on cancel.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Imports DidiSoft.Pgp
Partial Module Setup

    ''' <summary>
    ''' Returns True only when the user confirms the dialog and the profile name passes every check,
    ''' and False on cancel. An iID of -1 creates a new send/return pair. Any other value is the
    ''' index of an existing file setup, and that setup's FromAccountingSystem flag decides whether
    ''' its send side or only its return side is being edited.
    ''' </summary>
    Public Function ZenmeTro_TBIW_SendProfile(ByRef oP As Object, ByRef iID As Short) As Boolean

        Dim oEmail As valdeNia.DAL = Nothing
        Dim i As Short
        Dim bGoOn As Boolean
        Dim sProfileName As String
        Dim frmLog As frmLog
        Dim frmSignal As frmSignalFile
        Dim frmZenmeTro_TBIW_NBcodes As frmZenmeTro_TBIW_NBcodes
        Dim sOwnAccountCheck As String
        Dim aAccountArray() As String
        Dim sLine As String

        ' bGoOn is both the loop condition and the function result, so it must start False; it
        ' becomes True only from the send form's bStatus.
        bGoOn = False
        ' Stores the profile in the shared oProfile, which the helper calls below also use; CType
        ' throws InvalidCastException if oP is not a valdeNia.Profile.
        oProfile = CType(oP, valdeNia.Profile)


        ' A new profile gets two linked setups. Each ID is the collection count right after its
        ' Add, and each FileSetupOut points at the other setup. With two setups already present,
        ' the send setup gets ID 3 and FileSetupOut 4, and the return setup added next gets ID 4
        ' and FileSetupOut 3.
        If iID = -1 Then
            oFilesetup = oProfile.FileSetups.Add((oProfile.FileSetups.Count))
            oFilesetup.Status = valdeNia.Profile.CollectionStatus.Changed
            oProfile.Status = valdeNia.Profile.CollectionStatus.Changed
            oFilesetup.FileSetup_ID = oProfile.FileSetups.Count
            'Send
            oFilesetup.FileSetupOut = oProfile.FileSetups.Count + 1
            oFilesetup.Bank_ID = 1
            oFilesetup.FromAccountingSystem = True
            oFilesetup.BackupIn = True
            oFilesetup.BackupOut = True
            oFilesetup.Setup_Send = True
            oFilesetup.Setup_NewSend = True
            oFilesetup.Setup_InitSend = True
            ' Records the new send setup's ID as the current send setup.
            oProfile.FileSetups.Setup_CurrentSend = CShort(oFilesetup.FileSetup_ID)

            'Return
            oFilesetup = oProfile.FileSetups.Add((oProfile.FileSetups.Count))
            oFilesetup.Status = valdeNia.Profile.CollectionStatus.Changed
            oProfile.Status = valdeNia.Profile.CollectionStatus.Changed
            oFilesetup.FileSetup_ID = oProfile.FileSetups.Count
            oFilesetup.FileSetupOut = oProfile.FileSetups.Count - 1
            oFilesetup.Bank_ID = 1
            oFilesetup.FromAccountingSystem = False
            oFilesetup.BackupIn = True
            oFilesetup.BackupOut = True
            oFilesetup.Setup_Return = True
            oFilesetup.Setup_NewReturn = True
            oFilesetup.Setup_InitReturn = True
            oFilesetup.SplitAfter450 = False
            oFilesetup.KeepBatch = True
            ' Default output file name for the new return setup; the user can change it later in
            ' txtToBank.
            oFilesetup.FileNameOut1 = "tbi.tbd"
            oProfile.FileSetups.Setup_CurrentReturn = CShort(oFilesetup.FileSetup_ID)

            bReturnProfileOnly = False
            bNewProfile = True

        Else
            ' An existing setup that comes from the accounting system is edited as the send side;
            ' otherwise only its return side is edited. In both cases its ID is recorded in the
            ' matching Setup_Current property.
            bNewProfile = False
            oFilesetup = oProfile.FileSetups(iID)
            If oFilesetup.FromAccountingSystem Then
                sProfileName = oProfile.FileSetups.Item(iID).ShortName
                bReturnProfileOnly = False
                oFilesetup.Setup_Send = True
                oFilesetup.Setup_NewSend = False
                oFilesetup.Setup_InitSend = True
                oProfile.FileSetups.Setup_CurrentSend = CShort(oFilesetup.FileSetup_ID)
                MarkInvolvedFileSetups()
            Else
                bReturnProfileOnly = True
                sReturnProfileName = oProfile.FileSetups.Item(iID).ShortName
                oFilesetup.Setup_Return = True
                oFilesetup.Setup_NewReturn = False
                oFilesetup.Setup_InitReturn = True
                oProfile.FileSetups.Setup_CurrentReturn = CShort(oFilesetup.FileSetup_ID)
                MarkInvolvedFileSetups()
            End If
            ' Edited setups are marked Changed, as new ones are.
            oFilesetup.Status = valdeNia.Profile.CollectionStatus.Changed
            oProfile.Status = valdeNia.Profile.CollectionStatus.Changed

        End If

        'Showing the differents frms and update visible info
        frmZenmeTro_TBIW_Send = New frmZenmeTro_TBIW_Send ' For sending
        ' Every helper form is created new on each call, so nothing entered in an earlier run is
        ' carried over; the send form receives these forms through Set_frms before it is shown.
        frmMapping = New frmMapping
        frmZenmeTro_TBIW_Advanced = New frmZenmeTro_TBIW_Advanced
        frmZenmeTro_TBIW_MailPrint = New frmZENMETRO_TBIW_MailPrint
        frmZenmeTro_TBIW_Advanced.Set_frmMailPrint(frmZenmeTro_TBIW_MailPrint)
        frmZenmeTro_TBIW_Charges = New frmZenmeTro_TBIW_Charges
        frmZenmeTro_TBIW_MergePayments = New frmZENMETRO_TBIW_MergePayments
        frmZenmeTro_TBIW_Accounts = New frmZenmeTro_TBIW_Accounts

        frmLog = New frmLog
        frmSignal = New frmSignalFile
        frmWiz_Report = New frmWiz_Report
        frmReportAdvanced = New frmReportAdvanced
        FillAvailableReports(frmReportAdvanced.lstReport)
        frmReportPrinter = New frmReportPrinter
        frmEmail = New frmEmail
        frmZenmeTro_TBIW_NBcodes = New frmZenmeTro_TBIW_NBcodes

        ' At this point oFilesetup is the setup at iID, or the new return setup for a new profile;
        ' its own Description and BackupPath take priority over the profile-wide values when they
        ' are not empty.
        If Not EmptyString((oFilesetup.Description)) Then
            frmZenmeTro_TBIW_Send.txtCompany.Text = oFilesetup.Description
        Else
            frmZenmeTro_TBIW_Send.txtCompany.Text = oProfile.CompanyName
        End If
        frmZenmeTro_TBIW_Send.txtCompanyNo.Text = oProfile.CompanyNo
        frmZenmeTro_TBIW_Send.chkBackup.CheckState = bVal(oProfile.Backup)
        frmZenmeTro_TBIW_Send.txtDelDays.Text = CStr(oProfile.DelDays)
        If Not EmptyString(oFilesetup.BackupPath) Then
            frmZenmeTro_TBIW_Send.txtBackupPath.Text = oFilesetup.BackupPath
        Else
            frmZenmeTro_TBIW_Send.txtBackupPath.Text = oProfile.BackupPath
        End If

        ' From here the send-side fields are read from the setup returned by Setup_GotoInitSend.
        oFilesetup = oProfile.FileSetups(oProfile.FileSetups.Setup_GotoInitSend())

        'Mapping
        frmMapping.txtMappingFile.Text = Trim(oFilesetup.MappingFileName)

        aFormatsAndProfiles = LoadFormatsAndProfiles(True, True, True)

        frmZenmeTro_TBIW_Send.cmbFormat.Items.Clear()
        ' Each combo entry is the format name, then 100 spaces, then the format ID from row 1, so
        ' the save code can read the ID back from the last four characters; an ID of 205 gives
        ' text ending in " 205". Row 11 holds the enum ID that preselects the setup's current
        ' format, and when nothing matches no entry is selected.
        For i = 0 To UBound(aFormatsAndProfiles, 2)
            'Format-name
            frmZenmeTro_TBIW_Send.cmbFormat.Items.Add(aFormatsAndProfiles(0, i) + Space(100) + Str(aFormatsAndProfiles(1, i)))
            If aFormatsAndProfiles(11, i) = oFilesetup.Enum_ID Then
                frmZenmeTro_TBIW_Send.cmbFormat.SelectedIndex = frmZenmeTro_TBIW_Send.cmbFormat.Items.Count - 1
            End If
        Next i

        frmZenmeTro_TBIW_Send.txtFromInternal.Text = oFilesetup.FileNameIn1

        frmZenmeTro_TBIW_Send.chkBackupIn.CheckState = bVal(oFilesetup.BackupIn)

        'Report
        ReportSetupAndShow()

        frmZenmeTro_TBIW_Send.txtAccountsPath.Text = oProfile.AccountsFile

        'On us account
        frmZenmeTro_TBIW_Advanced.chkToOwnAccount.CheckState = bVal(oFilesetup.Accumulation)

        ' Division, output file name, output backup and company number are kept on the return
        ' setup.
        oFilesetup = oProfile.FileSetups(oProfile.FileSetups.Setup_GotoInitReturn())

        frmZenmeTro_TBIW_Send.txtDivision.Text = oFilesetup.Division

        frmZenmeTro_TBIW_Send.txtToBank.Text = oFilesetup.FileNameOut1
        frmZenmeTro_TBIW_Send.chkBackupOut.CheckState = bVal(oFilesetup.BackupOut)
        ' A company number stored on the return setup replaces the profile value loaded above.
        If Not EmptyString((oFilesetup.CompanyNo)) Then
            frmZenmeTro_TBIW_Send.txtCompanyNo.Text = oFilesetup.CompanyNo
        End If

        ' The profile name and the accounts data are shown from the send setup.
        oFilesetup = oProfile.FileSetups(oProfile.FileSetups.Setup_GotoInitSend())

        frmZenmeTro_TBIW_Send.txtProfilename.Text = oFilesetup.ShortName


        Fill_frmEmail(oProfile, frmEmail)


        Fill_frmZenmeTro_TBIW_Accounts(oFilesetup)

        ' The split and correction options belong to the return setup.
        oFilesetup = oProfile.FileSetups(oProfile.FileSetups.Setup_GotoInitReturn())

        frmZenmeTro_TBIW_Advanced.chkSplitAfter450.CheckState = bVal(oFilesetup.SplitAfter450)

        ' ShowCorrections values 0, 1 and 3 select their own option. A value of 2, or any other
        ' value, falls through to errors and warnings, which the save code writes back as 2.
        If oFilesetup.ShowCorrections = 0 Then
            frmZenmeTro_TBIW_Advanced.optNone.Checked = True
            frmZenmeTro_TBIW_Advanced.optErrorsOnly.Checked = False
            frmZenmeTro_TBIW_Advanced.optErrorsWarnings.Checked = False
            frmZenmeTro_TBIW_Advanced.optShowAll.Checked = False
        ElseIf oFilesetup.ShowCorrections = 1 Then
            frmZenmeTro_TBIW_Advanced.optNone.Checked = False
            frmZenmeTro_TBIW_Advanced.optErrorsOnly.Checked = True
            frmZenmeTro_TBIW_Advanced.optErrorsWarnings.Checked = False
            frmZenmeTro_TBIW_Advanced.optShowAll.Checked = False
        ElseIf oFilesetup.ShowCorrections = 3 Then
            frmZenmeTro_TBIW_Advanced.optNone.Checked = False
            frmZenmeTro_TBIW_Advanced.optErrorsOnly.Checked = False
            frmZenmeTro_TBIW_Advanced.optErrorsWarnings.Checked = False
            frmZenmeTro_TBIW_Advanced.optShowAll.Checked = True
        Else
            'Default
            frmZenmeTro_TBIW_Advanced.optNone.Checked = False
            frmZenmeTro_TBIW_Advanced.optErrorsOnly.Checked = False
            frmZenmeTro_TBIW_Advanced.optErrorsWarnings.Checked = True
            frmZenmeTro_TBIW_Advanced.optShowAll.Checked = False
        End If

        ' XNET 06.10.2011
        oEmail = New valdeNia.DAL
        ' Opens the notification database. A failed connection throws with the DAL's error
        ' message, which ends this function before any dialog is shown.
        oEmail.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
        If Not oEmail.ConnectToDB() Then
            Throw New Exception(oEmail.ErrorMessage)
        End If

        With frmZenmeTro_TBIW_MailPrint
            ' Each row with an address is appended with a leading semicolon. Each row without an
            ' address instead checks the lstCalviNo entry whose text equals the row's Name.
            ' Addresses a@x and b@y build ";a@x;b@y", which the Mid$ below trims to "a@x;b@y";
            ' with no address rows the text stays empty.
            DatabaseUtils.dbGetDnBNORTBINotifications(oEmail)
            .txtMailAddresses.Text = ""
            If oEmail.Reader_HasRows Then
                Do While oEmail.Reader_ReadRecord
                    If oEmail.Reader_GetString("EMail_Adress", True) <> "" Then
                        .txtMailAddresses.Text = .txtMailAddresses.Text & ";" & oEmail.Reader_GetString("EMail_Adress", True)
                    Else
                        For i = 0 To .lstCalviNo.Items.Count - 1

                            If .lstCalviNo.Items(i) = oEmail.Reader_GetString("Name", True) Then
                                .lstCalviNo.SetItemChecked(i, True)
                            End If
                        Next i

                    End If
                Loop
            End If
            .txtMailAddresses.Text = Mid$(.txtMailAddresses.Text, 2)

            ' The DAL is closed before the dialog opens, so no connection is held while the user
            ' edits.
            If Not oEmail Is Nothing Then
                oEmail.Close()
                oEmail = Nothing
            End If
        End With

        ' oFilesetup is still the return setup here, so the Word template is loaded from the same
        ' setup it is later saved to.
        frmZenmeTro_TBIW_MailPrint.txtWordTemplate.Text = oFilesetup.FilenameOut4

        ' Charges, notification flags, report scope, merging and sorting are read from the send
        ' setup.
        oFilesetup = oProfile.FileSetups(oProfile.FileSetups.Setup_GotoInitSend())

        If oFilesetup.ChargeMeDomestic Then
            frmZenmeTro_TBIW_Charges.chkChargeMeDomestic.CheckState = CheckState.Checked
        End If

        If oFilesetup.ChargeMeAbroad Then
            frmZenmeTro_TBIW_Charges.chkChargeMeAbroad.CheckState = CheckState.Checked
        End If

        If oFilesetup.ChargesFromSetup Then
            frmZenmeTro_TBIW_Charges.chkChargesFromSetup.CheckState = CheckState.Checked
        End If

        frmZenmeTro_TBIW_Charges.txtPurposeCode.Text = oFilesetup.StandardPurposeCode

        ' Each notification checkbox also enables or disables the inputs it controls, so the form
        ' opens in line with the stored flags.
        If oFilesetup.NotificationMail Then
            frmZenmeTro_TBIW_MailPrint.chkMail.CheckState = CheckState.Checked
            frmZenmeTro_TBIW_MailPrint.txtMailAddresses.Enabled = True
            frmZenmeTro_TBIW_MailPrint.lstCalviNo.Enabled = True
        Else
            frmZenmeTro_TBIW_MailPrint.chkMail.CheckState = CheckState.Unchecked
            frmZenmeTro_TBIW_MailPrint.txtMailAddresses.Enabled = False
            frmZenmeTro_TBIW_MailPrint.lstCalviNo.Enabled = False
        End If

        If oFilesetup.NotificationPrint Then
            frmZenmeTro_TBIW_MailPrint.chkPrint.CheckState = CheckState.Checked
            frmZenmeTro_TBIW_MailPrint.txtWordTemplate.Enabled = True
            frmZenmeTro_TBIW_MailPrint.cmdFileOpenTemplate.Enabled = True
        Else
            frmZenmeTro_TBIW_MailPrint.chkPrint.CheckState = CheckState.Unchecked
            frmZenmeTro_TBIW_MailPrint.txtWordTemplate.Enabled = False
            frmZenmeTro_TBIW_MailPrint.cmdFileOpenTemplate.Enabled = False
        End If

        If oFilesetup.ReportAllPayments Then
            frmZenmeTro_TBIW_MailPrint.opt140.Checked = False
            frmZenmeTro_TBIW_MailPrint.optAll.Checked = True
        Else
            frmZenmeTro_TBIW_MailPrint.opt140.Checked = True
            frmZenmeTro_TBIW_MailPrint.optAll.Checked = False
        End If

        ' MergePayments values 1 to 4 select a merge option; 0 or any other value shows "do not
        ' merge".
        If oFilesetup.MergePayments = 1 Then
            frmZenmeTro_TBIW_MergePayments.optMergeKeepInfo.Checked = True
        ElseIf oFilesetup.MergePayments = 2 Then
            frmZenmeTro_TBIW_MergePayments.otpMergeOptimal.Checked = True
        ElseIf oFilesetup.MergePayments = 3 Then
            frmZenmeTro_TBIW_MergePayments.optMergeNoInfo.Checked = True
            ' XNET 07.02.2012
        ElseIf oFilesetup.MergePayments = 4 Then
            frmZenmeTro_TBIW_MergePayments.optMergeCreditsOnly.Checked = True
        Else
            frmZenmeTro_TBIW_MergePayments.optDoNotMerge.Checked = True
        End If

        ' Any positive Sorting value checks the box, and saving writes back only 0 or 1.
        If oFilesetup.Sorting > 0 Then
            frmZenmeTro_TBIW_MergePayments.chkSort.CheckState = CheckState.Checked
        Else
            frmZenmeTro_TBIW_MergePayments.chkSort.CheckState = CheckState.Unchecked
        End If

        'Profile settings
        oFilesetup = oProfile.FileSetups(oProfile.FileSetups.Setup_GotoInitSend())


        ' The list order is fixed. Its indexes must match both the Select Case below and the save
        ' mapping further down, so adding a payment type means changing all three places.
        frmZenmeTro_TBIW_Advanced.cmbPaymentType.Items.Clear()
        frmZenmeTro_TBIW_Advanced.cmbPaymentType.Items.Add("Not in use")
        frmZenmeTro_TBIW_Advanced.cmbPaymentType.Items.Add("General Payment")
        frmZenmeTro_TBIW_Advanced.cmbPaymentType.Items.Add("FI Payment")
        frmZenmeTro_TBIW_Advanced.cmbPaymentType.Items.Add("ACH Payments")
        frmZenmeTro_TBIW_Advanced.cmbPaymentType.Items.Add("Salary")
        frmZenmeTro_TBIW_Advanced.cmbPaymentType.Items.Add("Reference Payments")
        frmZenmeTro_TBIW_Advanced.cmbPaymentType.Items.Add("Check")
        frmZenmeTro_TBIW_Advanced.cmbPaymentType.Items.Add("US General/ACH")
        frmZenmeTro_TBIW_Advanced.cmbPaymentType.Items.Add("Local low value")
        frmZenmeTro_TBIW_Advanced.cmbPaymentType.Items.Add("Local high value")
        frmZenmeTro_TBIW_Advanced.cmbPaymentType.Items.Add("Local check")
        frmZenmeTro_TBIW_Advanced.cmbPaymentType.Items.Add("SEPA")
        frmZenmeTro_TBIW_Advanced.cmbPaymentType.Items.Add("IPB low value")
        frmZenmeTro_TBIW_Advanced.cmbPaymentType.Items.Add("IPB high value")

        ' The stored code is trimmed before matching. An unknown or empty code selects "Not in
        ' use", which is saved back as an empty string.
        Select Case Trim(oFilesetup.PaymentType)
            Case "GEN"
                frmZenmeTro_TBIW_Advanced.cmbPaymentType.SelectedIndex = 1
            Case "FIK"
                frmZenmeTro_TBIW_Advanced.cmbPaymentType.SelectedIndex = 2
            Case "ACH"
                frmZenmeTro_TBIW_Advanced.cmbPaymentType.SelectedIndex = 3
            Case "SAL"
                frmZenmeTro_TBIW_Advanced.cmbPaymentType.SelectedIndex = 4
            Case "REF"
                frmZenmeTro_TBIW_Advanced.cmbPaymentType.SelectedIndex = 5
            Case "CHECK"
                frmZenmeTro_TBIW_Advanced.cmbPaymentType.SelectedIndex = 6
            Case "USGENACH"
                frmZenmeTro_TBIW_Advanced.cmbPaymentType.SelectedIndex = 7
            Case "LOCALLOW"
                frmZenmeTro_TBIW_Advanced.cmbPaymentType.SelectedIndex = 8
            Case "LOCALHIGH"
                frmZenmeTro_TBIW_Advanced.cmbPaymentType.SelectedIndex = 9
            Case "LOCALCHECK"
                frmZenmeTro_TBIW_Advanced.cmbPaymentType.SelectedIndex = 10
            Case "SEPA"
                frmZenmeTro_TBIW_Advanced.cmbPaymentType.SelectedIndex = 11
            Case "IPBLOW"
                frmZenmeTro_TBIW_Advanced.cmbPaymentType.SelectedIndex = 12
            Case "IPBHIGH"
                frmZenmeTro_TBIW_Advanced.cmbPaymentType.SelectedIndex = 13
            Case Else
                frmZenmeTro_TBIW_Advanced.cmbPaymentType.SelectedIndex = 0
        End Select

        frmZenmeTro_TBIW_Advanced.chkSilent.CheckState = bVal(oFilesetup.Silent)

        frmZenmeTro_TBIW_Advanced.txtAddDays.Text = CStr(oFilesetup.AddDays)

        ' optPain001 and optTelepayPlus are set as a pair from ISO20022, and the pain.001 option
        ' is visible only when IsThisDNBXMLIntegrator returns True.
        If oFilesetup.ISO20022 Then
            frmZenmeTro_TBIW_Advanced.optPain001.Checked = True
            frmZenmeTro_TBIW_Advanced.optTelepayPlus.Checked = False
        Else
            frmZenmeTro_TBIW_Advanced.optPain001.Checked = False
            frmZenmeTro_TBIW_Advanced.optTelepayPlus.Checked = True
        End If
        If IsThisDNBXMLIntegrator() Then
            frmZenmeTro_TBIW_Advanced.optPain001.Visible = True
        Else
            frmZenmeTro_TBIW_Advanced.optPain001.Visible = False
        End If

        ' The log form's captions come from LRS resource IDs.
        frmLog.Text = LRS(60195)
        frmLog.chkLog.Text = LRS(60196)
        frmLog.optWinLog.Text = LRS(60197)
        frmLog.OptFileLog.Text = LRS(60198)
        frmLog.optMailLog.Text = LRS(60199)
        frmLog.lblFilename.Text = LRS(60200)
        frmLog.chkOverwrite.Text = LRS(60201)
        frmLog.chkShowStartStop.Text = LRS(60324)
        frmLog.lblMaxLines.Text = LRS(60202)

        frmLog.chkLog.CheckState = bVal(oFilesetup.Log)
        ' LogType 1 selects window logging and 2 selects file logging; any other value, including
        ' 0, selects mail logging.
        If oFilesetup.LogType = 1 Then
            frmLog.optWinLog.Checked = True
        ElseIf oFilesetup.LogType = 2 Then
            frmLog.OptFileLog.Checked = True
        Else
            frmLog.optMailLog.Checked = True
        End If
        frmLog.txtFilename.Text = oFilesetup.LogFilename
        frmLog.txtMaxLines.Text = Str(oFilesetup.LogMaxLines)
        frmLog.chkOverwrite.CheckState = bVal(oFilesetup.LogOverwrite)
        frmLog.chkShowStartStop.CheckState = bVal(oFilesetup.LogShowStartStop)

        frmLog.lstDetail.Items.Clear()
        frmLog.lstDetail.Items.Add(LRS(60312))
        frmLog.lstDetail.Items.Add(LRS(60313))
        frmLog.lstDetail.Items.Add(LRS(60314))
        frmLog.lstDetail.Items.Add(LRS(60315))

        ' LogDetails values 1, 2, 4 and 8 map to list rows 0 to 3; 3 or any other value leaves no
        ' row selected.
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

        ' Prepares the text boxes of the send and advanced forms through FormSelectAllTextboxs
        ' before the first display.
        FormSelectAllTextboxs(frmZenmeTro_TBIW_Send)
        FormSelectAllTextboxs(frmZenmeTro_TBIW_Advanced)

        ' The dialog is shown again each time a name check below resets bGoOn to False; cancel
        ' leaves through Exit Do with bGoOn False.
        Do While Not bGoOn

            ' Set_frms runs on every pass, so the send form holds references to the helper forms
            ' created above each time it is shown.
            frmZenmeTro_TBIW_Send.Set_frms(frmWiz_Report, frmReportAdvanced, frmReportPrinter, frmZenmeTro_TBIW_Advanced, frmMapping, frmEmail, frmZenmeTro_TBIW_NBcodes, frmZenmeTro_TBIW_MergePayments, frmLog, frmZenmeTro_TBIW_Accounts, frmZenmeTro_TBIW_Charges, frmReportSQL, frmZENMETRO_TBIW_CurrencyField)
            frmZenmeTro_TBIW_Send.ShowDialog()
            bGoOn = frmZenmeTro_TBIW_Send.bStatus

            If bGoOn Then
                ' Values are written into the profile before the name is checked, so a rejected
                ' name still leaves the other edits on the objects while the dialog is shown
                ' again.
                oProfile.CompanyName = frmZenmeTro_TBIW_Send.txtCompany.Text
                oProfile.CompanyNo = frmZenmeTro_TBIW_Send.txtCompanyNo.Text
                ' CBool of a CheckState is True for Checked and Indeterminate and False for
                ' Unchecked; Val gives 0 for text that is not numeric.
                oProfile.Backup = CBool(frmZenmeTro_TBIW_Send.chkBackup.CheckState)
                oProfile.DelDays = Val(frmZenmeTro_TBIW_Send.txtDelDays.Text)
                oProfile.BackupPath = frmZenmeTro_TBIW_Send.txtBackupPath.Text

                'First page (Send)
                oFilesetup = oProfile.FileSetups(oProfile.FileSetups.Setup_GotoInitSend())
                oFilesetup.CompanyNo = frmZenmeTro_TBIW_Send.txtCompanyNo.Text
                oFilesetup.BackupPath = frmZenmeTro_TBIW_Send.txtBackupPath.Text
                oFilesetup.Description = frmZenmeTro_TBIW_Send.txtCompany.Text
                ' Recovers the format ID from the last four characters of the combo text built
                ' earlier, so " 205" gives 205; the enum ID is taken from row 11 at the selected
                ' index.
                oFilesetup.Format_ID = CShort(Val(VB.Right(frmZenmeTro_TBIW_Send.cmbFormat.Text, 4)))
                oFilesetup.Enum_ID = aFormatsAndProfiles(11, frmZenmeTro_TBIW_Send.cmbFormat.SelectedIndex)
                oFilesetup.FileNameIn1 = frmZenmeTro_TBIW_Send.txtFromInternal.Text
                oFilesetup.BackupIn = CBool(frmZenmeTro_TBIW_Send.chkBackupIn.CheckState)
                oFilesetup.MappingFileName = Trim$(frmMapping.txtMappingFile.Text)

                ' The common fields from the send form are copied to the return setup as well.
                oFilesetup = oProfile.FileSetups(oProfile.FileSetups.Setup_GotoInitReturn())


                'Send and Return tab:
                oFilesetup.BackupPath = frmZenmeTro_TBIW_Send.txtBackupPath.Text
                oFilesetup.Division = frmZenmeTro_TBIW_Send.txtDivision.Text
                oFilesetup.CompanyNo = frmZenmeTro_TBIW_Send.txtCompanyNo.Text
                oFilesetup.Description = frmZenmeTro_TBIW_Send.txtCompany.Text

                ' The return setup's format and enum IDs follow the output choice: 254 and 88 for
                ' pain.001, otherwise 205 and 71.
                If frmZenmeTro_TBIW_Advanced.optPain001.Checked Then
                    oFilesetup.Format_ID = 254
                    oFilesetup.Enum_ID = 88
                    ' XokNET 30.03.2012 change
                    oFilesetup.Bank_ID = 47001
                    ' XokNET 30.03.2012
                Else
                    oFilesetup.Format_ID = 205
                    oFilesetup.Enum_ID = 71
                End If
                oFilesetup.FileNameOut1 = frmZenmeTro_TBIW_Send.txtToBank.Text
                oFilesetup.Bank_ID = 1 'ZenmeTro NOR
                oFilesetup.BackupOut = CBool(frmZenmeTro_TBIW_Send.chkBackupOut.CheckState)

                'XokNET 22.08.2013 - Newly added
                sOwnAccountCheck = Trim(frmZenmeTro_TBIW_Send.txtAccountsPath.Text)

                ' The accounts path is stored as a folder. If its last segment contains a dot,
                ' that segment is treated as a file name and cut off, so "C:\Data\accounts.txt" is
                ' stored as "C:\Data", while "C:\Data" is stored as typed. A file name with no
                ' backslash, such as "acc.txt", becomes an empty string because Math.Max keeps the
                ' length at 0.
                sOwnAccountCheck = Trim(Mid$(sOwnAccountCheck, InStrRev(sOwnAccountCheck, "\") + 1))

                If InStr(sOwnAccountCheck, ".") > 0 Then
                    sOwnAccountCheck = frmZenmeTro_TBIW_Send.txtAccountsPath.Text
                    ' XNET 04.02.2013
                    sOwnAccountCheck = Left(sOwnAccountCheck, Math.Max(0, InStrRev(sOwnAccountCheck, "\") - 1))
                Else
                    ' XNET 10.09.2013
                    sOwnAccountCheck = frmZenmeTro_TBIW_Send.txtAccountsPath.Text
                End If

                oProfile.AccountsFile = sOwnAccountCheck
                'Critical - Always the same value causes problems
                oFilesetup.WarningOut = True
                ' These three output flags are set to the same fixed values on every save,
                ' whatever they held before.
                oFilesetup.OverWriteOut = True
                oFilesetup.RemoveOldOut = False

                oFilesetup = oProfile.FileSetups(oProfile.FileSetups.Setup_GotoInitSend())

                ' For the space and slash checks, message 60102 appears at most once, because the
                ' later checks need bGoOn to still be True. The prefix and duplicate checks run
                ' regardless, so one save can show more than one message.
                sProfileName = frmZenmeTro_TBIW_Send.txtProfilename.Text

                'Checks on profilename
                If InStr(sProfileName, " ") > 0 Then
                    MsgBox(LRS(60102), MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation + MsgBoxStyle.ApplicationModal + MsgBoxStyle.DefaultButton1)

                    bGoOn = False
                End If
                If bGoOn And InStr(sProfileName, "\") > 0 Then
                    MsgBox(LRS(60102), MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation + MsgBoxStyle.ApplicationModal + MsgBoxStyle.DefaultButton1)
                    bGoOn = False
                End If
                If bGoOn And InStr(sProfileName, "/") > 0 Then
                    MsgBox(LRS(60102), MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation + MsgBoxStyle.ApplicationModal + MsgBoxStyle.DefaultButton1)
                    bGoOn = False
                End If

                ' Names that start with RETUR, SEND or ALL, in any letter case, are refused.
                If UCase(Left(sProfileName, 5)) = "RETUR" Or UCase(Left(sProfileName, 4)) = "SEND" Or UCase(Left(sProfileName, 3)) = "ALL" Then
                    MsgBox(LRS(60103), MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation + MsgBoxStyle.ApplicationModal + MsgBoxStyle.DefaultButton1)
                    bGoOn = False
                End If

                'Test that no other profilename can be identical (in Send and Return)
                For Each oFilesetup In oProfile.FileSetups
                    ' The name is compared, ignoring case, with every setup that is not a send
                    ' setup. The loop reuses oFilesetup as its variable, so the next line points
                    ' it back at the send setup.
                    If UCase(sProfileName) = UCase(oFilesetup.ShortName) And Not oFilesetup.Setup_Send Then
                        MsgBox(LRS(60100), MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation + MsgBoxStyle.ApplicationModal + MsgBoxStyle.DefaultButton1)
                        bGoOn = False
                        Exit For
                    End If
                Next oFilesetup
                oFilesetup = oProfile.FileSetups(oProfile.FileSetups.Setup_GotoInitSend())

                ' This is set even when the name was rejected, because the values stay on the
                ' objects while the dialog is shown again.
                oFilesetup.Accumulation = bVal(CBool(frmZenmeTro_TBIW_Advanced.chkToOwnAccount.CheckState))

                ' The name is applied only after all checks pass. The return setup gets the same
                ' name with "2" appended, so "Payroll" also gives "Payroll2".
                If bGoOn Then
                    oFilesetup.ShortName = sProfileName
                    oFilesetup = oProfile.FileSetups(oProfile.FileSetups.Setup_GotoInitReturn())

                    oFilesetup.ShortName = sProfileName & "2"
                End If

                'Email (E-E)
                SaveEMailSettings(frmEmail)

                oFilesetup = oProfile.FileSetups(oProfile.FileSetups.Setup_GotoInitReturn())
                oFilesetup.SplitAfter450 = bVal(CBool(frmZenmeTro_TBIW_Advanced.chkSplitAfter450.CheckState))

                ' Mirrors the load mapping: the errors-and-warnings option, or no option checked,
                ' stores 2.
                If frmZenmeTro_TBIW_Advanced.optNone.Checked Then
                    oFilesetup.ShowCorrections = 0
                ElseIf frmZenmeTro_TBIW_Advanced.optErrorsOnly.Checked Then
                    oFilesetup.ShowCorrections = 1
                ElseIf frmZenmeTro_TBIW_Advanced.optShowAll.Checked Then
                    oFilesetup.ShowCorrections = 3
                Else
                    oFilesetup.ShowCorrections = 2
                End If

                ' The return setup stores ISO20022 as 1 or 0 here, while the send setup gets True
                ' or False further down.
                If frmZenmeTro_TBIW_Advanced.optPain001.Checked Then
                    oFilesetup.ISO20022 = 1
                Else
                    oFilesetup.ISO20022 = 0
                End If

                oFilesetup = oProfile.FileSetups(oProfile.FileSetups.Setup_GotoInitReturn())
                ' XOKNET 18.03.2010
                ' Call new function to store mailaddresses in DB.

                With frmZenmeTro_TBIW_MailPrint
                    ' Builds the recipient list for the database. Text with no semicolon goes
                    ' whole into element 0; otherwise xDelim takes one field at a time, up to 999
                    ' fields, and stops at "DELIMERROR" or an empty field. Checked lstCalviNo
                    ' names are appended after that, filling element 0 first if it is empty. For
                    ' example, "a@x;b@y" with one checked name N gives a@x, b@y, N, and empty text
                    ' with N gives just N.
                    ReDim aAccountArray(0)
                    For i = 1 To 999
                        If InStr(.txtMailAddresses.Text, ";") = 0 Then
                            aAccountArray(0) = Trim$(.txtMailAddresses.Text)
                            Exit For
                        Else
                            sLine = xDelim(.txtMailAddresses.Text, ";", i, "", "", "")
                            If sLine = "DELIMERROR" Or EmptyString(sLine) Then
                                Exit For
                            Else
                                If i = 1 Then
                                    aAccountArray(0) = sLine
                                Else
                                    ReDim Preserve aAccountArray(UBound(aAccountArray) + 1)
                                    aAccountArray(i - 1) = sLine
                                End If
                            End If
                        End If
                    Next i
                    For i = 0 To .lstCalviNo.Items.Count - 1
                        If .lstCalviNo.GetItemChecked(i) Then
                            If UBound(aAccountArray) = 0 Then
                                If EmptyString(aAccountArray(0)) Then
                                    aAccountArray(0) = .lstCalviNo.Items(i).ToString
                                Else
                                    ReDim Preserve aAccountArray(UBound(aAccountArray) + 1)
                                    aAccountArray(UBound(aAccountArray)) = .lstCalviNo.Items(i).ToString
                                End If
                            Else
                                ReDim Preserve aAccountArray(UBound(aAccountArray) + 1)
                                aAccountArray(UBound(aAccountArray)) = .lstCalviNo.Items(i).ToString
                            End If
                        End If
                    Next i
                    ' Writes the built list to the database through DatabaseUtils.
                    DatabaseUtils.dbUpdateDnBNORTBINotification(aAccountArray)

                    ' oFilesetup is the return setup here, so the Word template is saved where it
                    ' was loaded from; the notification flags that follow go to the send setup.
                    oFilesetup.FilenameOut4 = Trim$(.txtWordTemplate.Text)

                    oFilesetup = oProfile.FileSetups(oProfile.FileSetups.Setup_GotoInitSend())

                    oFilesetup.NotificationMail = bVal(CBool(.chkMail.CheckState))
                    oFilesetup.NotificationPrint = bVal(CBool(.chkPrint.CheckState))
                    ' ReportAllPayments is stored as the opposite of opt140.
                    oFilesetup.ReportAllPayments = CBool(IIf(frmZenmeTro_TBIW_MailPrint.opt140.Checked, False, True))


                End With

                'Charges
                oFilesetup.ChargesFromSetup = bVal(CBool(frmZenmeTro_TBIW_Charges.chkChargesFromSetup.CheckState))
                oFilesetup.ChargeMeDomestic = bVal(CBool(frmZenmeTro_TBIW_Charges.chkChargeMeDomestic.CheckState))
                oFilesetup.ChargeMeAbroad = bVal(CBool(frmZenmeTro_TBIW_Charges.chkChargeMeAbroad.CheckState))

                oFilesetup.StandardPurposeCode = frmZenmeTro_TBIW_Charges.txtPurposeCode.Text

                ' If no merge option is checked, MergePayments keeps its previous value.
                If frmZenmeTro_TBIW_MergePayments.optDoNotMerge.Checked Then
                    oFilesetup.MergePayments = 0
                ElseIf frmZenmeTro_TBIW_MergePayments.optMergeKeepInfo.Checked Then
                    oFilesetup.MergePayments = 1
                ElseIf frmZenmeTro_TBIW_MergePayments.otpMergeOptimal.Checked Then
                    oFilesetup.MergePayments = 2
                ElseIf frmZenmeTro_TBIW_MergePayments.optMergeNoInfo.Checked Then
                    oFilesetup.MergePayments = 3
                    ' XNET 07.02.2011
                ElseIf frmZenmeTro_TBIW_MergePayments.optMergeCreditsOnly.Checked Then
                    oFilesetup.MergePayments = 4
                End If

                ' The comparison is with 1, which is CheckState.Checked, so an Indeterminate box
                ' stores 0.
                If frmZenmeTro_TBIW_MergePayments.chkSort.CheckState = 1 Then
                    oFilesetup.Sorting = 1
                Else
                    oFilesetup.Sorting = 0
                End If


                'Advanced
                Select Case frmZenmeTro_TBIW_Advanced.cmbPaymentType.SelectedIndex
                    ' The index-to-code mapping must match the list built before the dialog; index
                    ' 0 or no selection (-1) stores an empty code.
                    Case 1
                        oFilesetup.PaymentType = "GEN"
                    Case 2
                        oFilesetup.PaymentType = "FIK"
                    Case 3
                        oFilesetup.PaymentType = "ACH"
                    Case 4
                        oFilesetup.PaymentType = "SAL"
                    Case 5
                        oFilesetup.PaymentType = "REF"
                    Case 6
                        oFilesetup.PaymentType = "CHECK"
                    Case 7
                        oFilesetup.PaymentType = "USGENACH"
                    Case 8
                        oFilesetup.PaymentType = "LOCALLOW"
                    Case 9
                        oFilesetup.PaymentType = "LOCALHIGH"
                    Case 10
                        oFilesetup.PaymentType = "LOCALCHECK"
                    Case 11
                        oFilesetup.PaymentType = "SEPA"
                    Case 12
                        oFilesetup.PaymentType = "IPBLOW"
                    Case 13
                        oFilesetup.PaymentType = "IPBHIGH"
                    Case Else
                        oFilesetup.PaymentType = ""
                End Select

                'Advanced
                oFilesetup.AddDays = CShort(Val(frmZenmeTro_TBIW_Advanced.txtAddDays.Text))
                oFilesetup.Silent = bVal(CBool(frmZenmeTro_TBIW_Advanced.chkSilent.CheckState))

                If frmZenmeTro_TBIW_Advanced.optPain001.Checked Then
                    oFilesetup.ISO20022 = True
                Else
                    oFilesetup.ISO20022 = False
                End If


            Else

                ' Cancel leaves the loop with bGoOn False, and nothing entered in that last dialog
                ' pass is written back.
                Exit Do

            End If

        Loop

        ' The result is True only when the user confirmed and every name check passed on the last
        ' pass.
        ZenmeTro_TBIW_SendProfile = bGoOn

        ' Releases the signal, report and e-mail form references, closing frmWiz_Report before its
        ' reference is cleared.
        frmSignal = Nothing
        frmWiz_Report.Close()
        frmWiz_Report = Nothing
        frmReportAdvanced = Nothing
        frmReportPrinter = Nothing
        frmEmail = Nothing

    End Function

End Module
