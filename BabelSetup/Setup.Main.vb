Option Strict Off
Option Explicit On

Partial Module Setup

#Region "Wizard driver"

    ''' <summary>
    ''' The profile wizard. A new profile (iFileSetup_ID -1) gets an init send setup, from the
    ''' accounting system, and the init return setup it hands on to; an existing profile starts
    ''' from the setup that iFileSetup_ID points at, on its send side (step 3) or, for a return
    ''' profile, on its return side (step 10). Each step's page is filled from the current setup
    ''' and shown; its buttons hide it and call WizardMove, which stores the page and sets the next
    ''' step. Step 0 ends without saving, step 99 finishes. Returns True when the wizard finished
    ''' and the profile's formats are within the licence; the caller saves the profile.
    ''' </summary>
    Public Function Main_Renamed(ByRef oP As Object, ByRef iFileSetup_ID As Short) As Boolean

        oProfile = CType(oP, valdeNia.Profile)
        bReturnProfileOnly = False
        bSendProfileOnly = False
        bMATCHProfile = False
        iWiz6Run = 0
        iWiz11Run = 0
        iWiz13Run = 0
        sSendProfileName = ""
        sReturnProfileName = ""

        frmWiz2_WhichProfile = New frmWiz2_WhichProfile
        frmWiz3_FormatFromAccount = New frmWiz3_FormatFromAccount
        frmWiz4_FilenameAccount = New frmWiz4_FilenameAccount
        frmSpecial = New frmSpecial
        frmFilter = New frmFilter
        frmWiz5_FormatToBank = New frmWiz5_FormatToBank
        frmWiz6_FilenameToBank = New frmWiz6_FilenameToBank
        frmAdvanced = New frmAdvanced
        frmSecurity = New frmSecurity
        frmSecureEnvelope = New frmSecureEnvelope
        frmWiz8_Name = New frmWiz8_Name
        frmWiz9_Continue = New frmWiz9_Continue
        frmWiz10_FormatFromBank = New frmWiz10_FormatFromBank
        frmWiz11_FilenameFromBank = New frmWiz11_FilenameFromBank
        frmWiz12_FormatToAccount = New frmWiz12_FormatToAccount
        frmWiz13_FilenameToAccount = New frmWiz13_FilenameToAccount
        frmAdvancedReturn = New frmAdvancedReturn
        frmWiz15_NameReturn = New frmWiz15_NameReturn

        If iFileSetup_ID = -1 Then
            bNewProfile = True

            'Send
            oFilesetup = oProfile.FileSetups.Add((oProfile.FileSetups.Count))
            oFilesetup.Status = valdeNia.Profile.CollectionStatus.NewCol
            oFilesetup.FileSetup_ID = oProfile.FileSetups.Count
            oFilesetup.FileSetupOut = oProfile.FileSetups.Count + 1
            oFilesetup.FromAccountingSystem = True
            oFilesetup.BackupIn = oProfile.Backup
            oFilesetup.BackupOut = oProfile.Backup
            oFilesetup.Setup_Send = True
            oFilesetup.Setup_NewSend = True
            oFilesetup.Setup_InitSend = True
            oProfile.FileSetups.Setup_CurrentSend = CShort(oFilesetup.FileSetup_ID)

            'Return
            oFilesetup = oProfile.FileSetups.Add((oProfile.FileSetups.Count))
            oFilesetup.Status = valdeNia.Profile.CollectionStatus.NewCol
            oFilesetup.FileSetup_ID = oProfile.FileSetups.Count
            oFilesetup.FileSetupOut = oProfile.FileSetups.Count - 1
            oFilesetup.FromAccountingSystem = False
            oFilesetup.BackupIn = oProfile.Backup
            oFilesetup.BackupOut = oProfile.Backup
            oFilesetup.Setup_Return = True
            oFilesetup.Setup_NewReturn = True
            oFilesetup.Setup_InitReturn = True
            oProfile.FileSetups.Setup_CurrentReturn = CShort(oFilesetup.FileSetup_ID)

            oProfile.Status = valdeNia.Profile.CollectionStatus.Changed
            ' The company page comes first only while the company has no name.
            If EmptyString(oProfile.CompanyName) Then
                iWizardStepNo = 1
            Else
                iWizardStepNo = 2
            End If
        Else
            bNewProfile = False
            oFilesetup = oProfile.FileSetups(iFileSetup_ID)
            If oFilesetup.FromAccountingSystem Then
                sSendProfileName = oFilesetup.ShortName
                oFilesetup.Setup_Send = True
                oFilesetup.Setup_NewSend = False
                oFilesetup.Setup_InitSend = True
                oProfile.FileSetups.Setup_CurrentSend = CShort(oFilesetup.FileSetup_ID)
                iWizardStepNo = 3
            Else
                bReturnProfileOnly = True
                sReturnProfileName = oFilesetup.ShortName
                oFilesetup.Setup_Return = True
                oFilesetup.Setup_NewReturn = False
                oFilesetup.Setup_InitReturn = True
                oProfile.FileSetups.Setup_CurrentReturn = CShort(oFilesetup.FileSetup_ID)
                iWizardStepNo = 10
            End If
            MarkInvolvedFileSetups()
            oFilesetup = oProfile.FileSetups(iFileSetup_ID)
            oFilesetup.Status = valdeNia.Profile.CollectionStatus.Changed
            oProfile.Status = valdeNia.Profile.CollectionStatus.Changed
        End If

        Do While iWizardStepNo > 0 And iWizardStepNo < 99
            ShowWizardStep()
        Loop

        If iWizardStepNo = 99 Then
            Main_Renamed = CheckNoOfFormats()
        Else
            Main_Renamed = False
        End If

        frmWiz_Report = Nothing
        frmReportAdvanced = Nothing
        frmReportPrinter = Nothing
        frmReportSQL = Nothing

    End Function

    ''' <summary>
    ''' Fills the page of iWizardStepNo from the setup it edits and shows it modally.
    ''' </summary>
    Private Sub ShowWizardStep()
        Dim iFormatIndex As Short

        Select Case iWizardStepNo
            Case 1
                Dim oCompany As New Company
                oCompany.Profile = oProfile
                oCompany.Start()

            Case 2
                ShowWizardPage(frmWiz2_WhichProfile)

            Case 3
                oFilesetup = oProfile.FileSetups(oProfile.FileSetups.Setup_GotoInitSend())
                frmWiz3_FormatFromAccount.FillListbox(False)
                ShowWizardPage(frmWiz3_FormatFromAccount)

            Case 4
                oFilesetup = oProfile.FileSetups(oProfile.FileSetups.Setup_GotoInitSend())
                With frmWiz4_FilenameAccount
                    iFormatIndex = FindFormatIndex(True)
                    If iFormatIndex > -1 Then
                        .lblDescr.Text = LRS(60002) & " " & aFormatsAndProfiles(cNAME, iFormatIndex)
                    End If
                    .txtFromInternal.Text = oFilesetup.FileNameIn1
                    .chkBackup.CheckState = bVal(oFilesetup.BackupIn)
                    .chkManual.CheckState = bVal(oFilesetup.Manual)
                    .SetFormatID(oFilesetup.Format_ID)
                    frmSpecial.txtSpecial.Text = oFilesetup.TreatSpecial
                    .SetfrmSpecial(frmSpecial)
                    frmFilter.iFileSetup_ID = oFilesetup.FileSetup_ID
                    .SetfrmFilter(frmFilter)
                End With
                ShowWizardPage(frmWiz4_FilenameAccount)

            Case 5
                frmWiz5_FormatToBank.FillListbox(False)
                ShowWizardPage(frmWiz5_FormatToBank)

            Case 6
                ' WizardMove stores this page into each return setup in turn, from the init return
                ' on.
                oFilesetup = oProfile.FileSetups(oProfile.FileSetups.Setup_GotoInitReturn())
                With frmWiz6_FilenameToBank
                    iFormatIndex = FindFormatIndex(False)
                    If iFormatIndex > -1 Then
                        .lblDescr.Text = LRS(60002) & " " & aFormatsAndProfiles(cNAME, iFormatIndex)
                        .lblToBank.Text = LRS(CInt(Val(aFormatsAndProfiles(cLabelFileexp1, iFormatIndex))))
                    End If
                    .txtToBank.Text = oFilesetup.FileNameOut1
                    .chkBackup.CheckState = bVal(oFilesetup.BackupOut)
                    .chkOverwrite.CheckState = bVal(oFilesetup.OverWriteOut)
                    .chkWarning.CheckState = bVal(oFilesetup.WarningOut)
                    .chkRemove.CheckState = bVal(oFilesetup.RemoveOldOut)
                    .txtAccountsPath.Text = oProfile.AccountsFile
                    FillBanks(.cmbBankname)
                End With
                ShowWizardPage(frmWiz6_FilenameToBank)

            Case 7, 14
                ' The report page is closed by WizardMove each time, so it is made again.
                If iWizardStepNo = 7 Then
                    oFilesetup = oProfile.FileSetups(oProfile.FileSetups.Setup_GotoInitSend())
                Else
                    oFilesetup = oProfile.FileSetups(oProfile.FileSetups.Setup_GotoInitReturn())
                End If
                frmWiz_Report = Nothing
                frmReportAdvanced = Nothing
                frmReportPrinter = Nothing
                ReportSetupAndShow()
                ShowWizardPage(frmWiz_Report)

            Case 8
                oFilesetup = oProfile.FileSetups(oProfile.FileSetups.Setup_GotoInitSend())
                frmWiz8_Name.txtProfilename.Text = oFilesetup.ShortName
                frmWiz8_Name.txtDescription.Text = oFilesetup.Description
                frmWiz8_Name.chkSilent.CheckState = bVal(oFilesetup.Silent)
                ShowWizardPage(frmWiz8_Name)

            Case 9
                ' The page's own rule (optEnd_CheckedChanged): with End chosen, Finish stands in
                ' Next's place. The designer checks End before it hides Finish.
                frmWiz9_Continue.CmdFinish.Visible = frmWiz9_Continue.optEnd.Checked
                frmWiz9_Continue.CmdFinish.Enabled = frmWiz9_Continue.optEnd.Checked
                frmWiz9_Continue.CmdNext.Visible = Not frmWiz9_Continue.optEnd.Checked
                ShowWizardPage(frmWiz9_Continue)

            Case 10
                oFilesetup = oProfile.FileSetups(oProfile.FileSetups.Setup_GotoInitReturn())
                frmWiz10_FormatFromBank.FillListbox(False)
                ShowWizardPage(frmWiz10_FormatFromBank)

            Case 11
                ' Like step 6, WizardMove stores this page into each return setup in turn.
                oFilesetup = oProfile.FileSetups(oProfile.FileSetups.Setup_GotoInitReturn())
                With frmWiz11_FilenameFromBank
                    iFormatIndex = FindFormatIndex(False)
                    If iFormatIndex > -1 Then
                        .lblDescr.Text = LRS(60002) & " " & aFormatsAndProfiles(cNAME, iFormatIndex)
                    End If
                    .txtFilename1.Text = oFilesetup.FileNameIn1
                    .txtFilename2.Text = oFilesetup.FileNameIn2
                    .txtFilename3.Text = oFilesetup.FileNameIn3
                    If oFilesetup.FileNameIn1 = "" And InStr(oFilesetup.FileNameOut1, "...") = 0 Then
                        .txtFilename1.Text = Left(oFilesetup.FileNameOut1, InStrRev(oFilesetup.FileNameOut1, "\"))
                    End If
                    .chkBackup.CheckState = bVal(oFilesetup.BackupIn)
                    FillBanks(.cmbBankname)
                    frmFilter.iFileSetup_ID = oFilesetup.FileSetup_ID
                    .SetfrmFilter_11(frmFilter)
                    .Text = LRS(60001) & " " & sReturnProfileName
                End With
                ShowWizardPage(frmWiz11_FilenameFromBank)

            Case 12
                frmWiz12_FormatToAccount.FillListbox(False)
                ShowWizardPage(frmWiz12_FormatToAccount)

            Case 13
                ' Files back to the accounting system belong to the init send setup.
                oFilesetup = oProfile.FileSetups(oProfile.FileSetups.Setup_GotoInitSend())
                With frmWiz13_FilenameToAccount
                    iFormatIndex = FindFormatIndex(True)
                    If iFormatIndex > -1 Then
                        .lblDescr.Text = LRS(60002) & " " & aFormatsAndProfiles(cNAME, iFormatIndex)
                        ShowFilenameField(.lblFilename1, .txtFilename1, .cmdFileOpen1, aFormatsAndProfiles(cLabelFileexp1, iFormatIndex))
                        ShowFilenameField(.lblFilename2, .txtFilename2, .cmdFileOpen2, aFormatsAndProfiles(cLabelFileexp2, iFormatIndex))
                        ShowFilenameField(.lblFilename3, .txtFilename3, .cmdFileOpen3, aFormatsAndProfiles(cLabelFileexp3, iFormatIndex))
                    End If
                    .txtFilename1.Text = oFilesetup.FileNameOut1
                    .txtFilename2.Text = oFilesetup.FileNameOut2
                    .txtFilename3.Text = oFilesetup.FileNameOut3
                    .chkBackup.CheckState = bVal(oFilesetup.BackupOut)
                    .chkOverwrite.CheckState = bVal(oFilesetup.OverWriteOut)
                    .chkWarning.CheckState = bVal(oFilesetup.WarningOut)
                    .chkRemove.CheckState = bVal(oFilesetup.RemoveOldOut)
                    FillBanks(.cmbBankname)
                End With
                ShowWizardPage(frmWiz13_FilenameToAccount)

            Case 15
                oFilesetup = oProfile.FileSetups(oProfile.FileSetups.Setup_GotoInitReturn())
                frmWiz15_NameReturn.txtProfilename.Text = oFilesetup.ShortName
                frmWiz15_NameReturn.txtDescription.Text = oFilesetup.Description
                frmWiz15_NameReturn.chkSilent.CheckState = bVal(oFilesetup.Silent)
                ShowWizardPage(frmWiz15_NameReturn)

            Case Else
                ' A step without a page (such as 90) ends the wizard without saving.
                iWizardStepNo = 0
        End Select

    End Sub

    Private Sub ShowWizardPage(ByVal frm As System.Windows.Forms.Form)
        ShowButtonCaptions(frm)
        frm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Loads the formats of one direction (with the special formats) into aFormatsAndProfiles and
    ''' returns the column of oFilesetup's format, or -1.
    ''' </summary>
    Private Function FindFormatIndex(ByVal bFromAccountingSystem As Boolean) As Short
        Dim iFormatIndex As Short

        aFormatsAndProfiles = LoadFormatsAndProfiles(bFromAccountingSystem, True)
        For iFormatIndex = 0 To UBound(aFormatsAndProfiles, 2)
            If aFormatsAndProfiles(cEnumID, iFormatIndex) = oFilesetup.Enum_ID Then
                Return iFormatIndex
            End If
        Next iFormatIndex
        Return -1
    End Function

    ''' <summary>
    ''' A format names the label of each of its file fields by resource number; 0 hides the field.
    ''' </summary>
    Private Sub ShowFilenameField(ByVal lbl As System.Windows.Forms.Label, ByVal txt As System.Windows.Forms.TextBox, ByVal cmd As System.Windows.Forms.Button, ByVal oLabelNo As Object)
        Dim i As Integer = CInt(Val(oLabelNo))
        lbl.Visible = i <> 0
        txt.Visible = i <> 0
        cmd.Visible = i <> 0
        If i <> 0 Then
            lbl.Text = LRS(i)
        End If
    End Sub

    ''' <summary>
    ''' Lists the banks stored so far (read again for each page, so that a bank an earlier page stored
    ''' is offered) and shows the bank of oFilesetup; WizardMove adds a new name.
    ''' </summary>
    Private Sub FillBanks(ByVal cmb As System.Windows.Forms.ComboBox)
        Dim iItem As Short

        aBankArray = DatabaseUtils.FetchBanks()
        cmb.Items.Clear()
        cmb.Text = ""
        For iItem = 0 To UBound(aBankArray, 2)
            If Not EmptyString(aBankArray(0, iItem)) Then
                cmb.Items.Add(aBankArray(0, iItem))
                If Val(aBankArray(1, iItem)) = oFilesetup.Bank_ID Then
                    cmb.Text = aBankArray(0, iItem)
                End If
            End If
        Next iItem
    End Sub

    ''' <summary>
    ''' Fills the advanced settings of a setup to the bank from oFilesetup and shows them; OK stores
    ''' them back through SaveFormatAdvanced.
    ''' </summary>
    Sub LoadFormatAdvanced()

        frmAdvanced.chkRejectWrong.Text = LRS(60240)
        frmAdvanced.lblCompanyNo.Text = LRS(60241)
        frmAdvanced.chkCompanyNoOnClient.Text = LRS(60242)
        frmAdvanced.CmdCancel.Text = LRS(55002)
        frmAdvanced.lblAdditionalNo.Text = LRS(60243)
        frmAdvanced.lblBackupPath.Text = LRS(60047)
        frmAdvanced.chkNegativeAmount.Text = LRS(60234)
        frmAdvanced.chkKeepClients.Text = LRS(60239)

        frmAdvanced.chkDateDue.CheckState = bVal(oFilesetup.ChangeDateDue)
        frmAdvanced.chkDateAll.CheckState = bVal(oFilesetup.ChangeDateAll)
        frmAdvanced.chkNegativeAmount.CheckState = bVal(oFilesetup.CtrlNegative)
        frmAdvanced.chkNoCity.CheckState = bVal(oFilesetup.CtrlZip)
        frmAdvanced.chkRejectWrong.CheckState = bVal(oFilesetup.RejectWrong)
        frmAdvanced.chkRedoWrong.CheckState = bVal(oFilesetup.RedoWrong)
        frmAdvanced.chkAccount.CheckState = bVal(oFilesetup.CtrlAccount)
        frmAdvanced.chkKeepClients.CheckState = bVal(oFilesetup.KeepBatch)
        frmAdvanced.SetSeqNoType(oFilesetup.SeqnoType)
        frmAdvanced.txtDivision.Text = oFilesetup.Division
        ' As on the return side, an empty setup value shows the profile's number.
        If oFilesetup.CompanyNo <> "" Then
            frmAdvanced.txtCompanyNo.Text = oFilesetup.CompanyNo
        Else
            frmAdvanced.txtCompanyNo.Text = oProfile.CompanyNo
        End If
        If oFilesetup.AdditionalNo <> "" Then
            frmAdvanced.txtAdditionalNo.Text = oFilesetup.AdditionalNo
        Else
            frmAdvanced.txtAdditionalNo.Text = oProfile.AdditionalNo
        End If
        ' The reverse of SaveFormatAdvanced: 0 none, 1 errors only, anything else errors and
        ' warnings.
        Select Case oFilesetup.ShowCorrections
            Case 0
                frmAdvanced.optNone.Checked = True
            Case 1
                frmAdvanced.optErrorsOnly.Checked = True
            Case Else
                frmAdvanced.optErrorsWarnings.Checked = True
        End Select
        frmAdvanced.chkSplitAfter450.CheckState = bVal(oFilesetup.SplitAfter450)
        frmAdvanced.txtBackupPath.Text = oFilesetup.BackupPath
        ' SaveFormatAdvanced stores the list position, so the items follow BabelFiles.Encoding.
        frmAdvanced.cmbEncoding.Items.Clear()
        frmAdvanced.cmbEncoding.Items.Add(LRS(60685))
        frmAdvanced.cmbEncoding.Items.Add("ASCII")
        frmAdvanced.cmbEncoding.Items.Add(LRS(60686))
        frmAdvanced.cmbEncoding.Items.Add(LRS(60687))
        frmAdvanced.cmbEncoding.SelectedIndex = oFilesetup.FileEncoding

        frmAdvanced.ShowDialog()

    End Sub

#End Region

End Module
