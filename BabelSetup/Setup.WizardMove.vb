' Moves a multi-step setup wizard from one step to the next. WizardMove reads the form of the step
' being left (module state iWizardStepNo), checks its values and stores them into the shared
' profile oProfile and its current file setup oFilesetup, then adds the jump to the step number.
' The jump is passed ByRef, so a step can redirect the move by rewriting it, and the caller sees
' the final value, which is also kept in iPreviousJump. The format table aFormatsAndProfiles (one
' column per format, one row per attribute) and the bank table aBankArray supply defaults and bank
' IDs. Steps 6, 11 and 13 walk several setups in one call and show their form modally once for
' each further setup, while the flags bReturnProfileOnly, bSendProfileOnly and bNewProfile, set in
' earlier steps, decide which steps are skipped and which defaults apply.
Option Strict Off
Option Explicit On

Imports valdeNia

Partial Module Setup

#Region "Wizard navigation"

    ''' <summary>
    ''' iJump is the requested move. Positive values go forward by that many steps, -1 goes back,
    ''' -99 resets the wizard to step 0 and 99 jumps to step 99. A case may replace iJump, and the
    ''' shared code at the end adds whatever value is left.
    ''' </summary>
    Public Sub WizardMove(ByRef iJump As Short)

        Dim sTmp As String
        ' iItem is reused with different meanings: a list index in steps 5 and 12, the last column
        ' of aFormatsAndProfiles in the lookups, and a bank index in the bank searches. Its value
        ' after one loop must not be relied on in another.
        Dim iFormatIndex As Short, iValue As Short, i As Integer, iItem As Short, iCounter As Short, sGetString As String
        Dim iReturnProfile As Short, iSendProfile As Short, sName As String
        ' A step that rejects its input sets bOK to False, which leaves iWizardStepNo unchanged so
        ' the same form is shown again.
        Dim bOK As Boolean = True
        Dim bReportGenerated As Boolean
        Dim iBank_ID As Short
        Dim sDescription As String
        Dim bSilent As Boolean
        Dim bAddBank As Boolean


        ' Each case handles the step being left, not the step being entered. Any change a case
        ' makes to iWizardStepNo still has iJump added to it below, unless the case also sets
        ' iJump to 0.
        Select Case iWizardStepNo

            Case 1
                ' Cancel (-99) is passed through untouched so the shared code resets the wizard to
                ' step 0. Any other jump is replaced: return-only runs get 9, so 1+9 lands on step
                ' 10, and all other runs get 1, so the move lands on step 2 whatever was asked.
                If iJump <> -99 Then
                    bOK = True
                    If bReturnProfileOnly Then
                        iJump = 9
                    Else
                        iJump = 1
                    End If
                End If
            Case 2
                bOK = True
                ' A forward move with the send option not chosen turns the run into a return-only
                ' run. The initial return setup becomes oFilesetup, and the step is set to 9, so
                ' the shared addition with iJump 1 gives 10, the format-from-bank step. Because
                ' bReturnProfileOnly is now True, the end of the method leaves it on 10.
                If iJump = 1 Then
                    If Not frmWiz2_WhichProfile.optSend.Checked Then
                        If frmWiz2_WhichProfile.optMatch.Checked Then
                            ' bMATCHProfile is only ever set to True here and never cleared, so a
                            ' value set on an earlier pass stays.
                            bMATCHProfile = True
                        End If
                        bReturnProfileOnly = True
                        ' The return setup is marked as not coming from the accounting system,
                        ' because in a return-only run the file comes from the bank.
                        oFilesetup = oProfile.FileSetups.Item(oProfile.FileSetups.Setup_GotoInitReturn())
                        oFilesetup.FromAccountingSystem = False
                        iWizardStepNo = 9
                    End If
                ElseIf iJump = 90 Then
                    ' Jump 90 goes straight to step 90. iJump is set to 0 so the shared addition
                    ' keeps it there.
                    iWizardStepNo = 90
                    iJump = 0
                End If
            Case 3

                ' Only forward moves are checked and stored. Back and cancel leave the setup as it
                ' is.
                If iJump > 0 Then
                    ' Check that a format is selected
                    If frmWiz3_FormatFromAccount.lstFormats.SelectedItems.Count = 0 Then
                        ' Without a selected format the move is refused and the form stays open.
                        MsgBox(LRS(60006), MsgBoxStyle.Exclamation) 'Du må velge et format.
                        bOK = False

                    End If
                    If bOK Then
                        If frmWiz3_FormatFromAccount.lstFormats.SelectedItems.Count > 0 Then
                            ' The format ID is taken from the last four characters of the selected
                            ' list text, so the list text must end with the ID. For example, a
                            ' text ending in "0012" gives Val 12.
                            sGetString = Right(frmWiz3_FormatFromAccount.lstFormats.Text, 4)
                            iValue = CShort(Val(sGetString))
                        End If

                        ' This is a linear search over the format columns for the first whose row
                        ' 1 (the format ID) equals the chosen number. If two columns share an ID,
                        ' the lowest column wins.
                        iItem = UBound(aFormatsAndProfiles, 2)
                        iFormatIndex = 0
                        Do While iFormatIndex <= iItem
                            If aFormatsAndProfiles(1, iFormatIndex) = iValue Then
                                Exit Do
                            End If
                            iFormatIndex = CShort(iFormatIndex + 1)
                        Loop
                        ' Defaults are copied from the table only when the format really changes.
                        ' Going back and forward again with the same format therefore keeps the
                        ' values the user edited in later steps.
                        If oFilesetup.Format_ID <> aFormatsAndProfiles(1, iFormatIndex) Then
                            oFilesetup.Format_ID = aFormatsAndProfiles(1, iFormatIndex)
                            oFilesetup.InfoNewClient = aFormatsAndProfiles(2, iFormatIndex)
                            oFilesetup.KeepBatch = aFormatsAndProfiles(3, iFormatIndex)
                            oFilesetup.CtrlNegative = aFormatsAndProfiles(4, iFormatIndex)
                            oFilesetup.CtrlZip = aFormatsAndProfiles(5, iFormatIndex)

                            ' The default input filename in row 8 is used only for a new profile,
                            ' so an existing profile keeps its own input file. DBNull cells are
                            ' skipped and leave the current value in place.
                            If Not IsDBNull(aFormatsAndProfiles(8, iFormatIndex)) Then
                                If bNewProfile Then
                                    oFilesetup.FileNameIn1 = aFormatsAndProfiles(8, iFormatIndex)
                                End If
                            End If
                            'Always add a NEW file when a new format is selected
                            If Not IsDBNull(aFormatsAndProfiles(18, iFormatIndex)) Then
                                oFilesetup.FileNameOut1 = aFormatsAndProfiles(18, iFormatIndex)
                            End If
                            If Not IsDBNull(aFormatsAndProfiles(19, iFormatIndex)) Then
                                oFilesetup.FileNameOut2 = aFormatsAndProfiles(19, iFormatIndex)
                            End If
                            If Not IsDBNull(aFormatsAndProfiles(20, iFormatIndex)) Then
                                oFilesetup.FileNameOut3 = aFormatsAndProfiles(20, iFormatIndex)
                            End If
                            'Changed 07.05.2010. From this version, we use Enum_ID, not formatid for ReturnSpecifications
                            'Note: FormatsID smay be the same, but not Enum_ID
                            oFilesetup.Enum_ID = CShort(aFormatsAndProfiles(11, iFormatIndex))

                            ' Row 24 is the format version and is copied as it is.
                            oFilesetup.Version = aFormatsAndProfiles(24, iFormatIndex)
                            ' This row is tested with IsNothing, while the filename rows are
                            ' tested with IsDBNull.
                            If Not IsNothing(aFormatsAndProfiles(26, iFormatIndex)) Then
                                'This attribute is only used for Telepayments and are only returned under spesial circumstances (company by company)
                                'Added inclusion of element setReturnMass in xml-schema for defining formats.
                                oFilesetup.ReturnMass = aFormatsAndProfiles(26, iFormatIndex)
                            Else
                                'As default all Telepayments are returned as "Masseretur"
                                oFilesetup.ReturnMass = True
                            End If
                            ' Row 25 holds the format type. Only the exact text "EDI" sets
                            ' EDIFormat, and any other value clears it.
                            If aFormatsAndProfiles(25, iFormatIndex) = "EDI" Then
                                oFilesetup.EDIFormat = True
                            Else
                                oFilesetup.EDIFormat = False
                            End If
                        End If


                    End If
                End If


            Case 4

                If iJump > 0 Then
                    ' A forward move needs an input filename. The backup and manual flags are
                    ' stored only together with the filename, so a blank name blocks the move and
                    ' changes nothing.
                    If frmWiz4_FilenameAccount.txtFromInternal.Text = "" Then
                        MsgBox(LRS(60007), MsgBoxStyle.Exclamation) 'Du må fylle inn filnavn.
                        bOK = False
                    End If
                    If bOK Then
                        oFilesetup.FileNameIn1 = frmWiz4_FilenameAccount.txtFromInternal.Text
                        ' The check-box states are turned into Booleans by CBool, so an unchecked
                        ' box gives False and any checked state gives True.
                        oFilesetup.BackupIn = CBool(frmWiz4_FilenameAccount.chkBackup.CheckState)
                        oFilesetup.Manual = CBool(frmWiz4_FilenameAccount.chkManual.CheckState)
                    End If
                End If

            Case 5

                If iJump > 0 Then
                    'New 06.07.2006
                    'Check if returnprofile/filesetup should be read
                    If frmWiz5_FormatToBank.lstFormats.SelectedItems.Count = 0 Then
                        ' With no format selected, the user is asked whether the send profile
                        ' should produce no bank file. Yes points the setup at itself through
                        ' FileSetupOut and sets iJump to 3, so 5+3 lands on step 8, the naming
                        ' step. No keeps the wizard on step 5.
                        If MsgBox(LRS(60104), MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Setup") = MsgBoxResult.Yes Then
                            'This sendprofile will not produce a file to bank.
                            'Jump straight to Return files from bank
                            iJump = 3
                            oFilesetup.FileSetupOut = oFilesetup.FileSetup_ID
                        Else
                            bOK = False
                        End If
                    End If
                    ' The format loop runs only when formats were chosen. iJump 3 marks the path
                    ' without a bank file taken above.
                    If bOK And iJump <> 3 Then
                        'Loop for added 13.02.2008
                        ' - to be able to add more than one format
                        ' ---------------------------------------
                        iCounter = 0
                        ' Each selected entry is applied by its list index, and that index is also
                        ' used as the column in aFormatsAndProfiles. The list must therefore hold
                        ' the formats in the same order as the table columns, unlike step 3, which
                        ' searches by ID.
                        For iItem = 0 To frmWiz5_FormatToBank.lstFormats.Items.Count - 1
                            If frmWiz5_FormatToBank.lstFormats.GetSelected(iItem) Then
                                iCounter = CShort(iCounter + 1)
                                ' An entry text may carry "*" followed by up to two digits as a
                                ' repeat count. For example, "...*3" applies the format three
                                ' times, and text without "*" counts as 1.
                                i = 1
                                sTmp = frmWiz5_FormatToBank.lstFormats.Items(iItem).itemstring
                                If InStr(sTmp, "*") > 0 Then
                                    i = CShort(Val(Mid(sTmp, InStr(sTmp, "*") + 1, 2)))
                                End If
                                For iSendProfile = 1 To i
                                    ' A positive itemdata is the key of an existing setup. That
                                    ' setup becomes current and is marked Changed, and its stored
                                    ' format values are kept. Zero or less means the format values
                                    ' have to be written.
                                    If frmWiz5_FormatToBank.lstFormats.Items(iItem).itemdata > 0 Then
                                        oFilesetup = oProfile.FileSetups.Item(frmWiz5_FormatToBank.lstFormats.Items(iItem).itemdata)
                                        oFilesetup.Status = valdeNia.Profile.CollectionStatus.Changed

                                    Else
                                        'Must add a new Send profile
                                        If iCounter > 1 Then
                                            oFilesetup = oProfile.FileSetups.Add(oProfile.FileSetups.Count.ToString)
                                            oFilesetup.Status = valdeNia.Profile.CollectionStatus.NewCol
                                            oFilesetup.FileSetup_ID = oProfile.FileSetups.Count
                                            oFilesetup.Bank_ID = 0
                                            oFilesetup.FromAccountingSystem = False
                                            oFilesetup.BackupIn = oProfile.Backup
                                            oFilesetup.BackupOut = oProfile.Backup
                                            oFilesetup.Setup_Return = True
                                            oFilesetup.Setup_NewReturn = True
                                            oFilesetup.Setup_InitReturn = False
                                            'Added 10.11.2016 - replace the SetCurrentReturn function with a property assignment.
                                            oProfile.FileSetups.Setup_CurrentReturn = oFilesetup.FileSetup_ID
                                        End If

                                        ' Unlike step 3, the format values here are written on
                                        ' every pass, without checking whether the format changed.
                                        oFilesetup.Format_ID = aFormatsAndProfiles(1, iItem)
                                        oFilesetup.InfoNewClient = aFormatsAndProfiles(2, iItem)
                                        oFilesetup.KeepBatch = aFormatsAndProfiles(3, iItem)
                                        oFilesetup.CtrlNegative = aFormatsAndProfiles(4, iItem)
                                        oFilesetup.CtrlZip = aFormatsAndProfiles(5, iItem)

                                        'Always add a NEW file when a new format is selected
                                        If Not IsDBNull(aFormatsAndProfiles(18, iItem)) Then
                                            oFilesetup.FileNameOut1 = aFormatsAndProfiles(18, iItem)
                                        End If
                                        ' Input filenames from rows 8 to 10 are defaults only for
                                        ' a new profile. The output filename from row 18 is taken
                                        ' whenever its cell is not DBNull.
                                        If Not IsDBNull(aFormatsAndProfiles(8, iItem)) Then
                                            If bNewProfile Then
                                                oFilesetup.FileNameIn1 = aFormatsAndProfiles(8, iItem)
                                            End If
                                        End If
                                        If Not IsDBNull(aFormatsAndProfiles(9, iItem)) Then
                                            If bNewProfile Then
                                                oFilesetup.FileNameIn2 = aFormatsAndProfiles(9, iItem)
                                            End If
                                        End If
                                        If Not IsDBNull(aFormatsAndProfiles(10, iItem)) Then
                                            If bNewProfile Then
                                                oFilesetup.FileNameIn3 = aFormatsAndProfiles(10, iItem)
                                            End If
                                        End If

                                        'Changed 07.05.2010. From this version, we use Enum_ID, not formatid for ReturnSpecifications
                                        'Note: FormatsID smay be the same, but not Enum_ID
                                        oFilesetup.Enum_ID = CShort(aFormatsAndProfiles(11, iItem))
                                        oFilesetup.Version = aFormatsAndProfiles(24, iItem)
                                        If aFormatsAndProfiles(25, iItem) = "EDI" Then
                                            oFilesetup.EDIFormat = True
                                        Else
                                            oFilesetup.EDIFormat = False
                                        End If
                                        ' FileSetupOut links a setup to the initial send setup
                                        ' only when exactly one format is chosen. With several
                                        ' chosen, every written setup, and after the loop the
                                        ' initial send setup too, gets -1, so none of them points
                                        ' to a single partner.
                                        If frmWiz5_FormatToBank.lstFormats.SelectedItems.Count > 1 Then
                                            oFilesetup.FileSetupOut = -1 '(reset value)
                                        Else
                                            oFilesetup.FileSetupOut = oProfile.FileSetups.Item(oProfile.FileSetups.Setup_GotoInitSend()).FileSetup_ID
                                        End If
                                    End If
                                Next iSendProfile
                            End If
                        Next iItem


                        If frmWiz5_FormatToBank.lstFormats.SelectedItems.Count > 1 Then
                            'Reset Value
                            oProfile.FileSetups.Item(oProfile.FileSetups.Setup_GotoInitSend()).FileSetupOut = -1
                        End If
                    End If 'If bOK Then
                    ' An Enum_ID of 999 on the setup written last adds one to the jump and skips
                    ' the next step. For example, 5+2 lands on 7.
                    If oFilesetup.Enum_ID = 999 Then
                        iJump = CShort(iJump + 1)
                    End If
                End If

            Case 6

                ' Each pass saves the form into oFilesetup, resolves the bank, moves to the next
                ' return setup and shows the form modally for it. Closing the dialog starts the
                ' next pass, which saves that setup. When no return setup is left, the step is set
                ' to 7 with iJump 0, so the move ends on step 7.
                If iJump <> -1 And iJump <> -99 Then
                    Do While True
                        ' The first pass saves the form the wizard already showed. Later passes
                        ' save the dialog opened at the end of the previous pass.
                        oFilesetup.FileNameOut1 = frmWiz6_FilenameToBank.txtToBank.Text
                        oFilesetup.BackupOut = CBool(frmWiz6_FilenameToBank.chkBackup.CheckState)
                        oFilesetup.OverWriteOut = CBool(frmWiz6_FilenameToBank.chkOverwrite.CheckState)
                        oFilesetup.WarningOut = CBool(frmWiz6_FilenameToBank.chkWarning.CheckState)
                        oFilesetup.RemoveOldOut = CBool(frmWiz6_FilenameToBank.chkRemove.CheckState)

                        'Accountspath is saved in profiles
                        'It is saved without a trailing '\' and without filename
                        ' This is to avoid faults caused by users mistyping this IMPORTANT path '
                        sName = Trim(frmWiz6_FilenameToBank.txtAccountsPath.Text)
                        ' Only the part after the last "\" is kept here, to test whether the typed
                        ' path ends in a filename.
                        sName = Trim(Mid(sName, InStrRev(sName, "\") + 1)) 'Just filename
                        If InStr(sName, ".") > 0 Then
                            sName = frmWiz6_FilenameToBank.txtAccountsPath.Text
                            ' Left with InStrRev-1 drops the last "\" and the filename. For
                            ' example, "C:\Data\accounts.txt" gives "C:\Data". Text with no "\"
                            ' gives an empty path, because Math.Max keeps the length at 0 instead
                            ' of a negative value, which Left would reject.
                            sName = Left(sName, Math.Max(InStrRev(sName, "\") - 1, 0)) 'without filename
                        Else
                            ' If the last part has no dot, the text is taken as a folder and
                            ' stored as typed, without trimming.
                            sName = frmWiz6_FilenameToBank.txtAccountsPath.Text
                        End If

                        ' The accounts path belongs to the profile, not to a single setup, so each
                        ' pass writes the same field.
                        oProfile.AccountsFile = sName

                        'Saving the BANK
                        '------------------------------------
                        iValue = 1000 'To catch BankName "AutoGiro"
                        ' A matching name reuses its ID. Otherwise the scan raises iValue past
                        ' every ID at or above it, which gives max(1000, highest ID + 1). For
                        ' example, IDs 5, 1000 and 1003 give 1004, and a table with no ID of 1000
                        ' or more gives 1000.
                        For iItem = 0 To UBound(aBankArray, 2)  'Add a new bank, if the bank is not in the array of banks
                            If aBankArray(0, iItem) = frmWiz6_FilenameToBank.cmbBankname.Text Then
                                iValue = aBankArray(1, iItem)
                                Exit For  'Bank is found, no need to add it
                            Else
                                If aBankArray(1, iItem) >= iValue Then
                                    iValue = CShort(aBankArray(1, iItem) + 1)
                                End If
                            End If
                        Next iItem
                        ' Running off the end of the For leaves iItem at UBound+1, which is how a
                        ' missing name is detected. Exit For leaves iItem inside the range.
                        If iItem > UBound(aBankArray, 2) Then
                            'Bank not found in array of banks. Must add bank
                            If frmWiz6_FilenameToBank.cmbBankname.Text = "" Then
                                ' A blank bank name gets ID 0, which the test against 999 below
                                ' keeps out of the database.
                                iValue = 0
                                frmWiz6_FilenameToBank.cmbBankname.Text = LRS(60008) ' Ukjent bank (UNKNOWN BANK)
                            End If
                            ' Only computed IDs of 1000 or more are written as new banks. A name
                            ' found in the table never reaches this point.
                            If iValue > 999 Then 'Add bank to list of banks
                                bAddBank = DatabaseUtils.SaveNewBankToDatabase(iValue, (frmWiz6_FilenameToBank.cmbBankname.Text))
                            End If
                        End If
                        ' The bank ID is stored on the setup just saved, before oFilesetup moves
                        ' on to the next return setup.
                        oFilesetup.Bank_ID = iValue

                        'End of Saving bank
                        '-----------------------------------------
                        iWiz6Run = CShort(iWiz6Run + 1)

                        ' Setup_GoToNextReturn(Nothing) returns the key of the next return setup,
                        ' or -1 when there is none.
                        iReturnProfile = oProfile.FileSetups.Setup_GoToNextReturn(Nothing)
                        If iReturnProfile = -1 Then
                            iJump = 0
                            iWizardStepNo = 7
                            Exit Do
                        Else
                            oFilesetup = oProfile.FileSetups.Item(iReturnProfile)
                        End If
                        ' The format of the newly current setup is found by Enum_ID (row 11), not
                        ' by format ID. The description label is then built from row 0, and the
                        ' to-bank label from the LRS text whose number is in row 21.
                        iItem = UBound(aFormatsAndProfiles, 2)
                        iFormatIndex = 0
                        Do While iFormatIndex <= iItem
                            If aFormatsAndProfiles(11, iFormatIndex) = oFilesetup.Enum_ID Then               'Changed 26.02.2010
                                frmWiz6_FilenameToBank.lblDescr.Text = LRS(60002) & " " + aFormatsAndProfiles(0, iFormatIndex)
                                i = CInt(Val(aFormatsAndProfiles(21, iFormatIndex)))
                                frmWiz6_FilenameToBank.lblToBank.Text = LRS(i)
                                Exit Do
                            End If
                            iFormatIndex = CShort(iFormatIndex + 1)
                        Loop
                        ' The form is loaded from the next setup before the modal ShowDialog, so
                        ' the next pass saves whatever the user left in it.
                        frmWiz6_FilenameToBank.txtToBank.Text = oFilesetup.FileNameOut1
                        frmWiz6_FilenameToBank.chkBackup.CheckState = vb_Utils.bVal(oFilesetup.BackupOut)
                        frmWiz6_FilenameToBank.chkOverwrite.CheckState = vb_Utils.bVal(oFilesetup.OverWriteOut)
                        frmWiz6_FilenameToBank.chkWarning.CheckState = vb_Utils.bVal(oFilesetup.WarningOut)
                        frmWiz6_FilenameToBank.chkRemove.CheckState = vb_Utils.bVal(oFilesetup.RemoveOldOut)
                        frmWiz6_FilenameToBank.ShowDialog()

                    Loop
                End If


            ' Leaving step 7 closes the report form and clears the three report form references.
            ' Step 14 does the same.
            Case 7
                ' Lag rapport
                frmWiz_Report.Close()
                frmWiz_Report = Nothing
                frmReportAdvanced = Nothing
                frmReportPrinter = Nothing

            Case 8
                ' Name 'your' sending profile
                '----------------------------
                sSendProfileName = frmWiz8_Name.txtProfilename.Text
                sDescription = Trim(frmWiz8_Name.txtDescription.Text)
                ' The name, description and silent flag are read on every move, Back included, but
                ' they are checked and written to the setups only on forward moves.
                bSilent = CBool(frmWiz8_Name.chkSilent.CheckState)
                If iJump > 0 Then
                    'Check that sending profile name is not used
                    If InStr(sSendProfileName, " ") > 0 Then
                        MsgBox(LRS(60102), MsgBoxStyle.Exclamation)   'Sjekk navnet på profilen du kun velge en profilnavn.
                        bOK = False
                    End If

                    If bOK And InStr(sSendProfileName, "\") > 0 Then
                        MsgBox(LRS(60102), MsgBoxStyle.Exclamation)   'Sjekk navnet på profilen du kun velge en profilnavn.
                        bOK = False
                    End If

                    If bOK And InStr(sSendProfileName, "/") > 0 Then
                        MsgBox(LRS(60102), MsgBoxStyle.Exclamation)   'Sjekk navnet på profilen du kun velge en profilnavn.
                        bOK = False
                    End If

                    ' Prefixes are compared in upper case, so names such as "send1", "Retur2" or
                    ' "allx" are all refused.
                    If UCase(Left(sSendProfileName, 5)) = "RETUR" Or UCase(Left(sSendProfileName, 4)) = "SEND" Or UCase(Left(sSendProfileName, 3)) = "ALL" Then
                        MsgBox(LRS(60103), MsgBoxStyle.Exclamation)   'Profilnavnet kan ikke begynne på Send, Retur eller All.
                        bOK = False
                    End If

                    ' The name is compared, ignoring case, only with setups that are not send
                    ' setups. For Each reuses the shared oFilesetup, so afterwards it points to a
                    ' different setup, and later code has to reassign it before use.
                    For Each oFilesetup In oProfile.FileSetups
                        If UCase(sSendProfileName) = UCase(oFilesetup.ShortName) And Not oFilesetup.Setup_Send Then
                            MsgBox(LRS(60100), MsgBoxStyle.Exclamation) '"Det finnes allerede en returprofil med dette navnet." & vbCrLf & "Velg et annet navn på sendeprofilen.
                            bOK = False
                            Exit For
                        End If
                    Next


                    ' All send setups get the same name, description and silent flag.
                    ' Setup_GoToNextSend is called first with 0 and then with Nothing until it
                    ' returns -1, the same pattern step 15 uses for return setups.
                    If bOK Then
                        ' All send FILESETUPS get the same profilename, are there more than one
                        '   They also get the same description
                        oProfile.FileSetups.Setup_GoToNextSend(0)
                        Do While True
                            iSendProfile = oProfile.FileSetups.Setup_GoToNextSend(Nothing)
                            If iSendProfile = -1 Then
                                Exit Do
                            End If
                            oFilesetup = oProfile.FileSetups.Item(iSendProfile)
                            oFilesetup.ShortName = sSendProfileName
                            oFilesetup.Description = sDescription
                            ' The silent flag comes from the check box on the naming form and is
                            ' applied to each send setup in the walk.
                            oFilesetup.Silent = bSilent

                        Loop
                    End If


                End If

            ' The menu choice rewrites the move. Continuing with returns keeps iJump, so 9+1 gives
            ' 10, which a run that is not return-only turns into 11. Continuing with send sets
            ' step 3 with iJump 0. Ending sets iJump 99, which sends the wizard to step 99.
            Case 9
                ' Menu
                '-----------------------------------
                If frmWiz9_Continue.optContinueReturnProfile.Checked Then
                    bSendProfileOnly = False
                ElseIf frmWiz9_Continue.optContinueSendProfile.Checked Then
                    'Continue with send profile
                    iWizardStepNo = 3
                    iJump = 0
                    If bNewProfile Then
                        ' bSendProfileOnly is set only for a new profile. An existing profile
                        ' keeps its earlier value.
                        bSendProfileOnly = True
                    End If

                ElseIf frmWiz9_Continue.optEnd.Checked Then
                    'End, and name the Send profile
                    iJump = 99
                    ' For a new profile that ends here, the initial send setup loses its output
                    ' filenames. The initial return setup is named after the send profile with "2"
                    ' added and its input filenames are cleared, so this relies on step 8 having
                    ' set sSendProfileName. For example, "PAY" becomes "PAY2".
                    If bNewProfile Then
                        bSendProfileOnly = True
                        'Remove files in the SEND FILSETUP
                        oFilesetup = oProfile.FileSetups.Item(oProfile.FileSetups.Setup_GotoInitSend())
                        oFilesetup.FileNameOut1 = ""
                        oFilesetup.FileNameOut2 = ""
                        oFilesetup.FileNameOut3 = ""

                        'Add "To Financial system" as a new RETURN if this is a new profile
                        oFilesetup = oProfile.FileSetups.Item(oProfile.FileSetups.Setup_GotoInitReturn())
                        oFilesetup.ShortName = sSendProfileName & "2"
                        oFilesetup.FileNameIn1 = ""
                        oFilesetup.FileNameIn2 = ""
                        oFilesetup.FileNameIn3 = ""

                    End If
                End If

            Case 10

                ' This uses the same selection and lookup as step 3, applied to the format read
                ' from the bank. The input filenames from rows 8 to 10 are copied whenever
                ' present, new profile or not, and ReturnMass is not touched.
                If iJump > 0 Then
                    ' Check that a format is selected
                    If frmWiz10_FormatFromBank.lstFormats.SelectedItems.Count = 0 Then
                        MsgBox(LRS(60006), MsgBoxStyle.Exclamation) 'Du må velge et format.
                        bOK = False
                    End If
                    If bOK Then
                        If frmWiz10_FormatFromBank.lstFormats.SelectedItems.Count > 0 Then
                            ' As in step 3, the format ID is read from the last four characters of
                            ' the selected text.
                            sGetString = Right(frmWiz10_FormatFromBank.lstFormats.Text, 4)
                            iValue = CShort(Val(sGetString))
                        End If

                        iItem = UBound(aFormatsAndProfiles, 2)
                        iFormatIndex = 0
                        Do While iFormatIndex <= iItem
                            If aFormatsAndProfiles(1, iFormatIndex) = iValue Then
                                Exit Do
                            End If
                            iFormatIndex = CShort(iFormatIndex + 1)
                        Loop
                        If oFilesetup.Format_ID <> aFormatsAndProfiles(1, iFormatIndex) Then
                            oFilesetup.Format_ID = aFormatsAndProfiles(1, iFormatIndex)
                            oFilesetup.InfoNewClient = aFormatsAndProfiles(2, iFormatIndex)
                            oFilesetup.KeepBatch = aFormatsAndProfiles(3, iFormatIndex)
                            oFilesetup.CtrlNegative = aFormatsAndProfiles(4, iFormatIndex)
                            oFilesetup.CtrlZip = aFormatsAndProfiles(5, iFormatIndex)
                            If Not IsDBNull(aFormatsAndProfiles(8, iFormatIndex)) Then
                                ' Unlike steps 3 and 5, this copy is not limited to new profiles.
                                oFilesetup.FileNameIn1 = aFormatsAndProfiles(8, iFormatIndex)
                            End If
                            If Not IsDBNull(aFormatsAndProfiles(9, iFormatIndex)) Then
                                oFilesetup.FileNameIn2 = aFormatsAndProfiles(9, iFormatIndex)
                            End If
                            If Not IsDBNull(aFormatsAndProfiles(10, iFormatIndex)) Then
                                oFilesetup.FileNameIn3 = aFormatsAndProfiles(10, iFormatIndex)
                            End If
                            'Changed 07.05.2010. From this version, we use Enum_ID, not formatid for ReturnSpecifications
                            'Note: FormatsID smay be the same, but not Enum_ID
                            oFilesetup.Enum_ID = CShort(aFormatsAndProfiles(11, iFormatIndex))

                            oFilesetup.Version = aFormatsAndProfiles(24, iFormatIndex)
                            If aFormatsAndProfiles(25, iFormatIndex) = "EDI" Then
                                oFilesetup.EDIFormat = True
                            Else
                                oFilesetup.EDIFormat = False
                            End If
                        End If
                    End If
                End If

            Case 11
                'This function is run several times if the profile uses several files

                If iJump <> -1 And iJump <> -99 Then
                    ' This mirrors step 6 for input files. Each pass saves the three input names
                    ' and the backup flag, resolves the bank, moves to the next return setup and
                    ' shows the form modally for it. When none is left, the move ends on step 12
                    ' with iJump 0, and runs that are not return-only are then moved on to 13.
                    Do While True
                        oFilesetup.FileNameIn1 = frmWiz11_FilenameFromBank.txtFilename1.Text
                        oFilesetup.FileNameIn2 = frmWiz11_FilenameFromBank.txtFilename2.Text
                        oFilesetup.FileNameIn3 = frmWiz11_FilenameFromBank.txtFilename3.Text

                        oFilesetup.BackupIn = CBool(frmWiz11_FilenameFromBank.chkBackup.CheckState)


                        'Bank
                        '-----------------
                        iValue = 1000 'To catch BankName "AutoGiro"
                        ' This is the same bank lookup as step 6: a matching name reuses its ID,
                        ' otherwise the new ID is max(1000, highest ID + 1).
                        For iItem = 0 To UBound(aBankArray, 2)  'Add a new bank, if the bank is not in the array of banks
                            If aBankArray(0, iItem) = frmWiz11_FilenameFromBank.cmbBankname.Text Then
                                iValue = aBankArray(1, iItem)
                                Exit For  'Bank is found, no need to add it
                            Else
                                If aBankArray(1, iItem) >= iValue Then
                                    iValue = CShort(aBankArray(1, iItem) + 1)
                                End If
                            End If
                        Next iItem
                        If iItem > UBound(aBankArray, 2) Then
                            'Bank not found in array of banks. Must add bank
                            If frmWiz11_FilenameFromBank.cmbBankname.Text = "" Then
                                iValue = 0
                                frmWiz11_FilenameFromBank.cmbBankname.Text = LRS(60008) ' Ukjent bank (UNKNOWN BANK)
                            End If
                            If iValue > 999 Then 'Add bank to list of banks
                                bAddBank = DatabaseUtils.SaveNewBankToDatabase(iValue, (frmWiz11_FilenameFromBank.cmbBankname.Text))
                            End If
                        End If
                        ' The bank ID goes to the setup just saved, before oFilesetup is moved on.
                        oFilesetup.Bank_ID = iValue

                        ' Finn neste profil og initialiser det for endringer '
                        iWiz11Run = CShort(iWiz11Run + 1)
                        iReturnProfile = oProfile.FileSetups.Setup_GoToNextReturn(Nothing)
                        If iReturnProfile = -1 Then
                            iJump = 0
                            iWizardStepNo = 12
                            Exit Do
                        Else
                            ' From here on, oFilesetup is the setup the dialog will show and the
                            ' next pass will save.
                            oFilesetup = oProfile.FileSetups.Item(iReturnProfile)
                        End If
                        iItem = UBound(aFormatsAndProfiles, 2)
                        iFormatIndex = 0
                        Do While iFormatIndex <= iItem
                            If aFormatsAndProfiles(11, iFormatIndex) = oFilesetup.Enum_ID Then               'Changed 26.02.2010
                                frmWiz11_FilenameFromBank.lblDescr.Text = LRS(60002) & " " + aFormatsAndProfiles(0, iFormatIndex)
                                Exit Do
                            End If
                            iFormatIndex = CShort(iFormatIndex + 1)
                        Loop
                        frmWiz11_FilenameFromBank.txtFilename1.Text = oFilesetup.FileNameIn1
                        frmWiz11_FilenameFromBank.txtFilename2.Text = oFilesetup.FileNameIn2
                        frmWiz11_FilenameFromBank.txtFilename3.Text = oFilesetup.FileNameIn3
                        ' An empty input name is filled with the folder of the output name,
                        ' including its trailing "\". For example, "C:\Out\pay.dat" gives
                        ' "C:\Out\". An output name with no "\" gives an empty text, and an output
                        ' name containing "..." is not used.
                        If oFilesetup.FileNameIn1 = "" And InStr(oFilesetup.FileNameOut1, "...") = 0 Then
                            frmWiz11_FilenameFromBank.txtFilename1.Text = Left(oFilesetup.FileNameOut1, InStrRev(oFilesetup.FileNameOut1, "\"))
                        End If
                        frmWiz11_FilenameFromBank.chkBackup.CheckState = vb_Utils.bVal(oFilesetup.BackupIn)

                        ' The dialog title adds the return profile name to the LRS text, so
                        ' sReturnProfileName must already be set when this runs.
                        frmWiz11_FilenameFromBank.Text = LRS(60001) & " " & sReturnProfileName
                        frmWiz11_FilenameFromBank.ShowDialog()
                    Loop
                End If
            ' Every selected entry and every repeat is written into the same current oFilesetup,
            ' and no setups are added here. As in step 5, the list index is used directly as the
            ' table column.
            Case 12

                If iJump > 0 Then
                    If oFilesetup.Format_ID = 999 Then
                        bReportGenerated = True
                    End If
                    If bOK And iJump <> 3 Then
                        For iItem = 0 To frmWiz12_FormatToAccount.lstFormats.Items.Count - 1
                            If frmWiz12_FormatToAccount.lstFormats.GetSelected(iItem) Then
                                i = 1
                                sTmp = frmWiz12_FormatToAccount.lstFormats.Items.Item(iItem).itemstring
                                If InStr(sTmp, "*") > 0 Then
                                    ' The same "*" repeat count as in step 5 is read from the
                                    ' entry text.
                                    i = CShort(Val(Mid(sTmp, InStr(sTmp, "*") + 1, 2)))
                                End If
                                For iReturnProfile = 1 To i
                                    ' The format ID is written on every pass. Rows 2 to 5, 18 to
                                    ' 20 and 26 are taken only for a new profile, while Enum_ID,
                                    ' version and the EDI flag are always written.
                                    oFilesetup.Format_ID = aFormatsAndProfiles(1, iItem)
                                    'Always add a NEW file?
                                    If bNewProfile Then

                                        If Not IsDBNull(aFormatsAndProfiles(18, iItem)) Then
                                            oFilesetup.FileNameOut1 = aFormatsAndProfiles(18, iItem)
                                        End If
                                        If Not IsDBNull(aFormatsAndProfiles(19, iItem)) Then
                                            oFilesetup.FileNameOut2 = aFormatsAndProfiles(19, iItem)
                                        End If
                                        If Not IsDBNull(aFormatsAndProfiles(20, iItem)) Then
                                            oFilesetup.FileNameOut3 = aFormatsAndProfiles(20, iItem)
                                        End If

                                        oFilesetup.InfoNewClient = aFormatsAndProfiles(2, iItem)
                                        oFilesetup.KeepBatch = aFormatsAndProfiles(3, iItem)
                                        oFilesetup.CtrlNegative = aFormatsAndProfiles(4, iItem)
                                        oFilesetup.CtrlZip = aFormatsAndProfiles(5, iItem)


                                        If Not IsNothing(aFormatsAndProfiles(26, iItem)) Then
                                            'This attribute is only used for Telepayments and are only returned under spesial circumstances (company by company)
                                            'Added inclusion of element setReturnMass in xml-schema for defining formats.
                                            oFilesetup.ReturnMass = aFormatsAndProfiles(26, iItem)
                                        Else
                                            'As default all Telepayments are returned as "Masseretur"
                                            oFilesetup.ReturnMass = True
                                        End If
                                    End If

                                    'Changed 07.05.2010. From this version, we use Enum_ID, not formatid for ReturnSpecifications
                                    'Note: FormatsID smay be the same, but not Enum_ID
                                    oFilesetup.Enum_ID = CShort(aFormatsAndProfiles(11, iItem))

                                    oFilesetup.Version = aFormatsAndProfiles(24, iItem)
                                    If aFormatsAndProfiles(25, iItem) = "EDI" Then
                                        oFilesetup.EDIFormat = True
                                    Else
                                        oFilesetup.EDIFormat = False
                                    End If

                                    ' With one selection, the setup is linked to the key returned
                                    ' by Setup_GotoInitReturn. With several, it gets -1.
                                    If frmWiz12_FormatToAccount.lstFormats.SelectedItems.Count > 1 Then
                                        oFilesetup.FileSetupOut = -1 '(reset value)
                                    Else
                                        oFilesetup.FileSetupOut = oProfile.FileSetups.Setup_GotoInitReturn()
                                    End If
                                Next iReturnProfile
                            End If
                        Next iItem

                    End If 'If bOK Then
                    ' Enum_ID 999 skips the next step. For example, 12+2 gives 14, and runs that
                    ' are not return-only leave 14 as it is.
                    If oFilesetup.Enum_ID = 999 Then
                        iJump = CShort(iJump + 1)
                    End If
                End If

            Case 13
                ' Only return-only runs walk the send setups here. Other runs save the form once
                ' into the current setup.
                If bReturnProfileOnly Then
                    If iJump <> -1 And iJump <> -99 Then
                        Do While True
                            ' Each pass stores the form into the send setup that was shown,
                            ' oFilesetup, starting with the init send setup.
                            oFilesetup.FileNameOut1 = frmWiz13_FilenameToAccount.txtFilename1.Text
                            oFilesetup.FileNameOut2 = frmWiz13_FilenameToAccount.txtFilename2.Text
                            oFilesetup.FileNameOut3 = frmWiz13_FilenameToAccount.txtFilename3.Text

                            ' As in step 6, each check box is turned into a Boolean by CBool.
                            oFilesetup.BackupOut = CBool(frmWiz13_FilenameToAccount.chkBackup.CheckState)
                            oFilesetup.OverWriteOut = CBool(frmWiz13_FilenameToAccount.chkOverwrite.CheckState)
                            oFilesetup.WarningOut = CBool(frmWiz13_FilenameToAccount.chkWarning.CheckState)

                            oFilesetup.RemoveOldOut = CBool(frmWiz13_FilenameToAccount.chkRemove.CheckState)


                            ' Bank '
                            '--------
                            iSendProfile = oFilesetup.FileSetup_ID
                            ' The setup is swapped to the initial return setup to read its
                            ' Bank_ID, then restored by its FileSetup_ID. This requires Item to
                            ' accept that ID as a key.
                            oFilesetup = oProfile.FileSetups.Item(oProfile.FileSetups.Setup_GotoInitReturn())
                            iBank_ID = oFilesetup.Bank_ID
                            oFilesetup = oProfile.FileSetups.Item(iSendProfile)
                            oFilesetup.Bank_ID = iBank_ID
                            ' KeepBatch is forced on for every other format and left unchanged for
                            ' 33.
                            If oFilesetup.Enum_ID <> 33 Then '33 = AutoGiro
                                oFilesetup.KeepBatch = True
                            End If

                            ' This is the same bank lookup as step 6. The ID found here is
                            ' assigned after the one copied from the return setup, so it replaces
                            ' it.
                            iValue = 1000 'To catch BankName "AutoGiro"
                            For iItem = 0 To UBound(aBankArray, 2)  'Add a new bank, if the bank is not in the array of banks
                                If aBankArray(0, iItem) = frmWiz13_FilenameToAccount.cmbBankname.Text Then
                                    iValue = aBankArray(1, iItem)
                                    Exit For  'Bank is found, no need to add it
                                Else
                                    If aBankArray(1, iItem) >= iValue Then
                                        iValue = CShort(aBankArray(1, iItem) + 1)
                                    End If
                                End If
                            Next iItem
                            If iItem > UBound(aBankArray, 2) Then
                                'Bank not found in array of banks. Must add bank
                                If frmWiz13_FilenameToAccount.cmbBankname.Text = "" Then
                                    iValue = 0
                                    frmWiz13_FilenameToAccount.cmbBankname.Text = LRS(60008) ' Ukjent bank (UNKNOWN BANK)
                                End If
                                If iValue > 999 Then 'Add bank to list of banks
                                    bAddBank = DatabaseUtils.SaveNewBankToDatabase(iValue, frmWiz13_FilenameToAccount.cmbBankname.Text)
                                End If
                            End If
                            oFilesetup.Bank_ID = iValue

                            ' Finn neste profil og initialiser det for endringer '
                            iWiz13Run = CShort(iWiz13Run + 1)
                            ' When Setup_GoToNextSend returns -1, the move ends on step 14 with
                            ' iJump 0. Otherwise the next send setup becomes current and is shown.
                            iSendProfile = oProfile.FileSetups.Setup_GoToNextSend(Nothing)
                            If iSendProfile = -1 Then
                                iJump = 0
                                iWizardStepNo = 14
                                Exit Do
                            Else
                                oFilesetup = oProfile.FileSetups.Item(iSendProfile)
                            End If
                            iItem = UBound(aFormatsAndProfiles, 2)
                            iFormatIndex = 0
                            Do While iFormatIndex <= iItem
                                If aFormatsAndProfiles(11, iFormatIndex) = oFilesetup.Enum_ID Then               'Changed 26.02.2010
                                    frmWiz13_FilenameToAccount.lblDescr.Text = LRS(60002) & " " + aFormatsAndProfiles(0, iFormatIndex)

                                    ' Columns 21–23 hold the label resource numbers of the three
                                    ' file fields. A 0 hides that field together with its label
                                    ' and browse button, and any other value shows them
                                    ' again.
                                    i = CInt(Val(aFormatsAndProfiles(21, iFormatIndex)))   ' 21-23
                                    If i = 0 Then
                                        frmWiz13_FilenameToAccount.lblFilename1.Visible = False
                                        frmWiz13_FilenameToAccount.txtFilename1.Visible = False
                                        frmWiz13_FilenameToAccount.cmdFileOpen1.Visible = False
                                    Else
                                        frmWiz13_FilenameToAccount.lblFilename1.Visible = True
                                        frmWiz13_FilenameToAccount.txtFilename1.Visible = True
                                        frmWiz13_FilenameToAccount.cmdFileOpen1.Visible = True
                                        frmWiz13_FilenameToAccount.lblFilename1.Text = LRS(i)
                                    End If
                                    i = CInt(Val(aFormatsAndProfiles(22, iFormatIndex)))   ' 21-23
                                    If i = 0 Then
                                        frmWiz13_FilenameToAccount.lblFilename2.Visible = False
                                        frmWiz13_FilenameToAccount.txtFilename2.Visible = False
                                        frmWiz13_FilenameToAccount.cmdFileOpen2.Visible = False
                                    Else
                                        frmWiz13_FilenameToAccount.lblFilename2.Visible = True
                                        frmWiz13_FilenameToAccount.txtFilename2.Visible = True
                                        frmWiz13_FilenameToAccount.cmdFileOpen2.Visible = True
                                        frmWiz13_FilenameToAccount.lblFilename2.Text = LRS(i)
                                    End If
                                    i = CInt(Val(aFormatsAndProfiles(23, iFormatIndex)))   ' 21-23
                                    If i = 0 Then
                                        frmWiz13_FilenameToAccount.lblFilename3.Visible = False
                                        frmWiz13_FilenameToAccount.txtFilename3.Visible = False
                                        frmWiz13_FilenameToAccount.cmdFileOpen3.Visible = False
                                    Else
                                        frmWiz13_FilenameToAccount.lblFilename3.Visible = True
                                        frmWiz13_FilenameToAccount.txtFilename3.Visible = True
                                        frmWiz13_FilenameToAccount.cmdFileOpen3.Visible = True
                                        frmWiz13_FilenameToAccount.lblFilename3.Text = LRS(i)
                                    End If

                                    Exit Do
                                End If
                                iFormatIndex = CShort(iFormatIndex + 1)
                            Loop
                            ' The fields are refilled from the next setup after their visibility
                            ' is set, so a hidden field still holds that setup's value and the
                            ' next pass saves it back.
                            frmWiz13_FilenameToAccount.txtFilename1.Text = oFilesetup.FileNameOut1
                            frmWiz13_FilenameToAccount.txtFilename2.Text = oFilesetup.FileNameOut2
                            frmWiz13_FilenameToAccount.txtFilename3.Text = oFilesetup.FileNameOut3
                            frmWiz13_FilenameToAccount.chkBackup.CheckState = vb_Utils.bVal(oFilesetup.BackupOut)
                            frmWiz13_FilenameToAccount.chkOverwrite.CheckState = vb_Utils.bVal(oFilesetup.OverWriteOut)
                            frmWiz13_FilenameToAccount.chkWarning.CheckState = vb_Utils.bVal(oFilesetup.WarningOut)
                            frmWiz13_FilenameToAccount.chkRemove.CheckState = vb_Utils.bVal(oFilesetup.RemoveOldOut)
                            ' The modal dialog returns only after the user closes it, and then the
                            ' next pass saves its contents.
                            frmWiz13_FilenameToAccount.ShowDialog()
                        Loop
                    End If
                Else
                    ' Outside return-only runs the form is saved once, with no loop and no bank
                    ' lookup, and the bank is cleared to 0.
                    oFilesetup.FileNameOut1 = frmWiz13_FilenameToAccount.txtFilename1.Text
                    oFilesetup.FileNameOut2 = frmWiz13_FilenameToAccount.txtFilename2.Text
                    oFilesetup.FileNameOut3 = frmWiz13_FilenameToAccount.txtFilename3.Text

                    oFilesetup.BackupOut = CBool(frmWiz13_FilenameToAccount.chkBackup.CheckState)
                    oFilesetup.OverWriteOut = CBool(frmWiz13_FilenameToAccount.chkOverwrite.CheckState)
                    oFilesetup.WarningOut = CBool(frmWiz13_FilenameToAccount.chkWarning.CheckState)
                    oFilesetup.RemoveOldOut = CBool(frmWiz13_FilenameToAccount.chkRemove.CheckState)
                    oFilesetup.Bank_ID = 0
                End If

            ' Step 131 stores nothing, and the move is just the shared addition below.
            Case 131

            Case 14
                ' Setup_GoToNextReturn is called with 0, as step 15 does before its walk, and the
                ' report forms are closed as in step 7.
                oProfile.FileSetups.Setup_GoToNextReturn(0)
                frmWiz_Report.Close()
                frmWiz_Report = Nothing
                frmReportAdvanced = Nothing
                frmReportPrinter = Nothing

            Case 15
                ' Name returnprofile
                '------------------
                sReturnProfileName = frmWiz15_NameReturn.txtProfilename.Text
                sDescription = Trim(frmWiz15_NameReturn.txtDescription.Text)
                ' The same reading and checks as step 8 apply to the return profile name. The
                ' duplicate check here looks at setups that are not return setups.
                bSilent = CBool(frmWiz15_NameReturn.chkSilent.CheckState)
                If iJump > 0 Then
                    'Check that return profile name is not used
                    If InStr(sReturnProfileName, " ") > 0 Then
                        MsgBox(LRS(60102), MsgBoxStyle.Exclamation)   'Sjekk navnet på profilen du kun velge en profilnavn.
                        bOK = False
                    End If

                    If bOK And InStr(sReturnProfileName, "\") > 0 Then
                        MsgBox(LRS(60102), MsgBoxStyle.Exclamation)   'Sjekk navnet på profilen du kun velge en profilnavn.
                        bOK = False
                    End If

                    If bOK And InStr(sReturnProfileName, "/") > 0 Then
                        MsgBox(LRS(60102), MsgBoxStyle.Exclamation)   'Sjekk navnet på profilen du kun velge en profilnavn.
                        bOK = False
                    End If

                    If UCase(Left(sReturnProfileName, 5)) = "RETUR" Or UCase(Left(sReturnProfileName, 4)) = "SEND" Or UCase(Left(sReturnProfileName, 3)) = "ALL" Then
                        MsgBox(LRS(60103), MsgBoxStyle.Exclamation)   'Profilnavnet kan ikke begynne på Send, Retur eller All.
                        bOK = False
                    End If

                    For Each oFilesetup In oProfile.FileSetups
                        If UCase(sReturnProfileName) = UCase(oFilesetup.ShortName) And Not oFilesetup.Setup_Return Then
                            MsgBox(LRS(60100), MsgBoxStyle.Exclamation) '"Det finnes allerede en returprofil med dette navnet." & vbCrLf & "Velg et annet navn på sendeprofilen.
                            bOK = False
                            Exit For
                        End If
                    Next

                    If bOK Then
                        ' All return FILESETUPS get the same profilename, are there more than one
                        oProfile.FileSetups.Setup_GoToNextReturn(0)
                        ' iCounter marks the first return setup of the walk, which is the only
                        ' pass that also updates the initial send setup.
                        iCounter = 1
                        Do While True
                            iReturnProfile = oProfile.FileSetups.Setup_GoToNextReturn(Nothing)
                            If iReturnProfile = -1 Then
                                Exit Do
                            End If

                            oFilesetup = oProfile.FileSetups.Item(iReturnProfile)

                            ' Every return setup gets the same name, description and silent flag.
                            oFilesetup.ShortName = sReturnProfileName
                            oFilesetup.Description = sDescription
                            oFilesetup.Silent = bSilent

                            ' Every return setup is linked to the initial send setup through
                            ' FileSetupOut.
                            oFilesetup.FileSetupOut = oProfile.FileSetups.Item(oProfile.FileSetups.Setup_GotoInitSend()).FileSetup_ID
                            If iCounter = 1 Then
                                oFilesetup = oProfile.FileSetups.Item(oProfile.FileSetups.Setup_GotoInitSend())
                                'Set linkproperty ONLY if there is no
                                'other profiles linked to the Send profile.
                                'This will avoid unwanted RL's when SEND profile should be "one to many"
                                If oProfile.FileSetups.Setup_NoOfReturns() = 1 Then
                                    ' The send setup points back at this return only when the
                                    ' profile has exactly one return. For example, with two
                                    ' returns it gets -1.
                                    oFilesetup.FileSetupOut = oProfile.FileSetups.Item(iReturnProfile).FileSetup_ID
                                Else
                                    oFilesetup.FileSetupOut = -1 '(reset value)
                                End If
                                'Added 13.03.2018 - Preset WR when at least one RETURN is added to a new SEND
                                If bReturnProfileOnly And oFilesetup.Setup_NewSend Then
                                    ' oFilesetup still refers to the initial send setup at this
                                    ' point, so these edits change that setup. For example, a
                                    ' return name "PAY" gives it the name "PAY2".
                                    oFilesetup.ShortName = sReturnProfileName & "2"
                                    'Optional added 26.03.2018 to clear any files inserted
                                    oFilesetup.FileNameIn1 = ""
                                    oFilesetup.FileNameIn2 = ""
                                    oFilesetup.FileNameIn3 = ""
                                End If
                            End If
                            ' The counter moves past 1 after the first pass, so later passes only
                            ' update the return setup itself.
                            iCounter = CShort(iCounter + 1)
                        Loop

                    End If
                End If

        End Select

        ' A rejected step (bOK False) keeps its step number. Otherwise iJump is added, for example
        ' 3+1 gives 4, and -99 and 99 replace the sum with 0 and 99.
        If bOK Then
            iWizardStepNo = CShort(iWizardStepNo + iJump)
            If iJump = -99 Then
                iWizardStepNo = 0
            End If
            If iJump = 99 Then
                iWizardStepNo = 99
            End If
        End If
        ' Runs that are not return-only skip steps 10 and 12. A forward move 9+1=10 becomes 11 and
        ' a back move 11-1=10 becomes 9. Step 12 becomes 13 for any jump except -1, which gives
        ' 11, so a step that stops itself on 12 with iJump 0 ends on 13.
        If Not bReturnProfileOnly Then
            'Skip next step if Accountsystem uses multiple filseset returns
            If iWizardStepNo = 10 Then
                iWizardStepNo = iWizardStepNo + iJump
            End If
            'Skip No_Returns prompt if using fastTrack import
            If iWizardStepNo = 12 Then
                iWizardStepNo = CShort(iWizardStepNo + IIf(iJump = -1, -1, 1))
            End If
        Else
            ' In return-only runs, Back from step 10 gives 9, which is redirected to step 2, so
            ' the user returns to the profile choice instead of the menu.
            If iWizardStepNo = 9 And iJump = -1 Then
                iWizardStepNo = 2
            End If
        End If

        ' iPreviousJump keeps the jump after the step's rewrites, not the value the caller passed.
        ' For example, it is 0 when a looping step set the step number itself.
        iPreviousJump = iJump
    End Sub


#End Region

End Module
