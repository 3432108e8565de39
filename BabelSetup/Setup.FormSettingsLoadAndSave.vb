' Moves settings between the shared oProfile and oFilesetup objects and the setup dialogs, and
' works out which file setups a profile links together. The Load routines fill a form's controls
' from a file setup and then open it with ShowDialog, so control only returns after the user
' closes it. The matching Save routines read those same controls back into a file setup, and
' several values make the round trip through the same encoding. FindOutFormats,
' MarkInvolvedFileSetups and aReorganize follow either oFilesetup.FileSetupOut or the
' FormatIn/FormatOut of its non-deleted clients to reach the other setups. CheckNoOfFormats counts
' distinct formats against the license limit.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility
Imports valdeNia.BabelFiles

Partial Module Setup

    ''' <summary>
    ''' Fills the module-level aFormatsAndProfiles from bb_utils.ArrayFormat and returns a copy of
    ''' it made by VB6.CopyArray. DnBNORTBI is passed ByRef straight through to ArrayFormat.
    ''' </summary>
    Function LoadFormatsAndProfiles(ByVal bFromAccountingSystem As Boolean, ByVal bIncludeSpecialFormats As Boolean, Optional ByRef DnBNORTBI As Boolean = False) As Object(,)

        ' Any earlier contents are discarded first, although the next line replaces the array
        ' anyway.
        ReDim aFormatsAndProfiles(0, 0)
        aFormatsAndProfiles = bb_utils.ArrayFormat(bFromAccountingSystem, "", bIncludeSpecialFormats, DnBNORTBI)

        LoadFormatsAndProfiles = VB6.CopyArray(aFormatsAndProfiles)

    End Function

    ''' <summary>
    ''' Copies the e-mail page into oProfile, trimming every text field. EmailSMTP comes from the
    ''' optSMTP radio button rather than a checkbox.
    ''' </summary>
    Sub SaveEMailSettings(ByVal frm As frmEmail)

        ' Lagre Emailinnstillinger
        oProfile.EmailSMTP = frm.optSMTP.Checked
        oProfile.EmailSender = Trim(frm.txtSender.Text)
        oProfile.EmailDisplayName = Trim(frm.txtDisplayName.Text)
        oProfile.EmailAutoSender = Trim(frm.txtAutoSender.Text)
        oProfile.EmailAutoDisplayName = Trim(frm.txtAutoDisplayName.Text)
        oProfile.EmailAutoReceiver = Trim(frm.txtAutoReceiver.Text)
        oProfile.EmailReplyAdress = Trim(frm.txtReplyAdress.Text)
        oProfile.EmailSMTPHost = Trim(frm.txtSMTPHost.Text)
        oProfile.EmailSupport = Trim(frm.txtSupport.Text)
        oProfile.EmailCCSupport = Trim(frm.txtCCSupport.Text)

    End Sub


    ''' <summary>
    ''' Shows frmSecurity for the current oFilesetup and returns only after the dialog closes.
    ''' </summary>
    Sub LoadfrmSecurity()

        frmSecurity.txtfilenamePublicKey.Text = oFilesetup.secFileNamePublicKey
        ' Boolean flags reach the checkboxes through bVal.
        frmSecurity.chkEncrypt.CheckState = bVal(oFilesetup.secEncrypt)
        frmSecurity.chkSign.CheckState = bVal(oFilesetup.secSign)
        frmSecurity.chkConfidential.CheckState = bVal(oFilesetup.secConfidential)
        ' SelectedText is set here, before the lists are filled, and the SelectedIndex lines below
        ' override it.
        frmSecurity.cmbCypher.SelectedText = oFilesetup.secCypher
        frmSecurity.cmbHash.SelectedText = oFilesetup.secHash
        frmSecurity.txtFilenameBankPublicKey.Text = oFilesetup.secFileNameBankPublicKey
        frmSecurity.cmbCompression.SelectedText = oFilesetup.secCompression
        frmSecurity.txtUserid.Text = oFilesetup.secUserID
        ' The creation-date line is only written when a date is stored, so otherwise the label
        ' keeps its existing text.
        If Not EmptyString(oFilesetup.secKeyCreationDate) Then
            frmSecurity.lblKeyCreationDate.Text = LRS(60662) & " " & StringToDate(oFilesetup.secKeyCreationDate).ToString
        End If

        ' Each list is rebuilt from scratch and the stored value is then looked up in it.
        ' FindString returns -1 when there is no match, and a SelectedIndex of -1 leaves the box
        ' with no selection. For example, a stored cypher of "AES_256" selects index 0, while an
        ' empty or unknown value selects nothing.
        frmSecurity.cmbCypher.Items.Clear()
        frmSecurity.cmbCypher.Items.Add("AES_256")
        frmSecurity.cmbCypher.SelectedIndex = frmSecurity.cmbCypher.FindString(oFilesetup.secCypher)
        frmSecurity.cmbHash.Items.Clear()
        frmSecurity.cmbHash.Items.Add("SHA256")
        frmSecurity.cmbHash.SelectedIndex = frmSecurity.cmbHash.FindString(oFilesetup.secHash)

        frmSecurity.cmbCompression.Items.Clear()
        frmSecurity.cmbCompression.Items.Add("ZIP")
        frmSecurity.cmbCompression.Items.Add("UNCOMPRESSED")
        frmSecurity.cmbCompression.SelectedIndex = frmSecurity.cmbCompression.FindString(oFilesetup.secCompression)

        ' The setup is handed to the form just before it is shown modally.
        frmSecurity.PassFilesetupTofrmSecurity(oFilesetup)
        frmSecurity.ShowDialog()

    End Sub

    Sub LoadfrmSecureEnvelope()

        ' Any non-empty secCompression ticks the GZIP box, not only "GZIP". This matches
        ' SavefrmSecureEnvelope, which writes either "GZIP" or "".
        frmSecureEnvelope.chkSecureEnvelope.CheckState = bVal(oFilesetup.secSecureEnvelope)
        If Not EmptyString(oFilesetup.secCompression) Then
            frmSecureEnvelope.chkGZIP.CheckState = System.Windows.Forms.CheckState.Checked
        End If
        frmSecureEnvelope.txtSenderID.Text = oFilesetup.secUserID
        frmSecureEnvelope.PassFilesetupTofrmSecureEnvelope(oFilesetup)
        frmSecureEnvelope.txtfilenamePublicKey.Text = oFilesetup.secFileNamePublicKey
        ' vil vise passordet (???)
        frmSecureEnvelope.txtPassword.Text = BBDecrypt(oFilesetup.secPassword, 8197, False)
        frmSecureEnvelope.ShowDialog()

    End Sub

    ''' <summary>
    ''' Opens frmSecurity in return-profile mode. Return files are covered by the profile's security
    ''' settings rather than by a single format.
    ''' </summary>
    Sub LoadfrmSecurityReturn()

        Dim oFSSec As valdeNia.FileSetup
        Dim oFS As valdeNia.FileSetup

        ' Hvis det finnes noen FS med security i profilen, vil denne benyttes
        ' Ellers settes defaultverdier, som vel kun vil være det først definerte
        ' som vi setter verdier i for å bruke i frmSecurity

        oFSSec = Nothing

        ' Takes the first file setup in the profile that has encryption, signing or a secure
        ' envelope switched on. Later matches are ignored.
        For Each oFS In oProfile.FileSetups
            If oFS.secEncrypt = True Or oFS.secSign = True Or oFS.secSecureEnvelope = True Then
                oFSSec = oFS
                Exit For
            End If
        Next oFS


        If Not oFSSec Is Nothing Then
            frmSecurity.txtfilenamePublicKey.Text = oFSSec.secFileNamePublicKey
            frmSecurity.chkEncrypt.CheckState = bVal(oFSSec.secEncrypt)
            frmSecurity.chkSign.CheckState = bVal(oFSSec.secSign)
            frmSecurity.chkConfidential.CheckState = bVal(oFSSec.secConfidential)
            frmSecurity.cmbCypher.SelectedText = oFSSec.secCypher
            frmSecurity.cmbHash.SelectedText = oFSSec.secHash
            frmSecurity.txtFilenameBankPublicKey.Text = oFSSec.secFileNameBankPublicKey
            frmSecurity.cmbCompression.SelectedText = oFSSec.secCompression
            frmSecurity.txtUserid.Text = oFSSec.secUserID
            If Not EmptyString(oFSSec.secKeyCreationDate) Then
                frmSecurity.lblKeyCreationDate.Text = LRS(60662) & " " & StringToDate(oFSSec.secKeyCreationDate).ToString
            End If
        Else
            ' If no setup uses security, the current oFilesetup supplies the values and becomes
            ' the setup passed to the form. If oFilesetup is Nothing as well, oFSSec stays Nothing
            ' and no list selection is made below.
            If Not oFilesetup Is Nothing Then
                frmSecurity.txtfilenamePublicKey.Text = oFilesetup.secFileNamePublicKey
                frmSecurity.chkEncrypt.CheckState = bVal(oFilesetup.secEncrypt)
                frmSecurity.chkSign.CheckState = bVal(oFilesetup.secSign)
                frmSecurity.chkConfidential.CheckState = bVal(oFilesetup.secConfidential)
                frmSecurity.cmbCypher.SelectedText = oFilesetup.secCypher
                frmSecurity.cmbHash.SelectedText = oFilesetup.secHash
                frmSecurity.txtFilenameBankPublicKey.Text = oFilesetup.secFileNameBankPublicKey
                frmSecurity.cmbCompression.SelectedText = oFilesetup.secCompression
                frmSecurity.txtUserid.Text = oFilesetup.secUserID
                oFSSec = oFilesetup
            End If
        End If

        ' laste info for FS med security ?
        frmSecurity.cmbCypher.Items.Clear()
        ' The lists are rebuilt here, but items are only selected after the form has received the
        ' setup and the return flag.
        frmSecurity.cmbCypher.Items.Add("AES_256")
        frmSecurity.cmbHash.Items.Clear()
        frmSecurity.cmbHash.Items.Add("SHA256")

        frmSecurity.cmbCompression.Items.Clear()
        frmSecurity.cmbCompression.Items.Add("ZIP")
        frmSecurity.cmbCompression.Items.Add("UNCOMPRESSED")

        ' Rekkefolge:
        frmSecurity.PassFilesetupTofrmSecurity(oFSSec)
        ' The selections that follow are made after PassFilesetupTofrmSecurity and
        ' IsReturnProfile, so the stored values are what the combo boxes show when the dialog
        ' opens.
        frmSecurity.IsReturnProfile(True)
        If Not oFSSec Is Nothing Then
            frmSecurity.cmbCypher.SelectedIndex = frmSecurity.cmbCypher.FindString(oFSSec.secCypher)
            frmSecurity.cmbHash.SelectedIndex = frmSecurity.cmbHash.FindString(oFSSec.secHash)
            frmSecurity.cmbCompression.SelectedIndex = frmSecurity.cmbCompression.FindString(oFSSec.secCompression)
        End If

        frmSecurity.ShowDialog()

    End Sub

    ''' <summary>
    ''' Labels frmAdvancedReturn, enables the options that apply to the current format, loads values
    ''' from oFilesetup and shows the dialog modally.
    ''' </summary>
    Sub LoadFormatAdvancedReturn()

        ' kun for retur:
        frmAdvancedReturn.chkRejectWrong.Text = LRS(60240) ' Kun for retur, OCR ol.

        'Lbl/Txt pair of Registration No
        frmAdvancedReturn.lblCompanyNo.Text = LRS(60241)
        frmAdvancedReturn.chkCompanyNoOnClient.Text = LRS(60242) 'Fill in CompanyNo on client level
        'cmdCancel any cancel button
        frmAdvancedReturn.CmdCancel.Text = LRS(55002)

        ' Mass payments for return
        frmAdvancedReturn.chkReturnMass.Text = LRS(60246) 'Mass payments

        frmAdvancedReturn.lblAdditionalNo.Text = LRS(60243) ' Firm No
        frmAdvancedReturn.lblDelDays.Text = LRS(60046) ' Days to save backup
        frmAdvancedReturn.lblBackupPath.Text = LRS(60047)
        frmAdvancedReturn.chkNegativeAmount.Text = LRS(60234) ' Reverse amounts (negative to positive)
        frmAdvancedReturn.chkExtractFromKID.Text = LRS(60503) 'Extract Division and Reskontro from KID
        frmAdvancedReturn.chkKeepClients.Text = LRS(60239) 'Do not split clients into separate payments

        ' New 23.05.2009
        frmAdvancedReturn.chkRejectWrong.Enabled = True ' Kun for retur, OCR ol.

        ' Mass payments for return
        frmAdvancedReturn.chkReturnMass.Enabled = True

        ' Both checkboxes are filled for every format, even when one of them is hidden further
        ' down.
        frmAdvancedReturn.chkRejectWrong.CheckState = bVal(oFilesetup.RejectWrong)
        frmAdvancedReturn.chkReturnMass.CheckState = bVal(oFilesetup.ReturnMass)

        Select Case oFilesetup.Enum_ID
            ' Only these Enum_ID values enable the negative-amount option.
            Case 1, 1061, 1090, 1092
                ' May process OCR-postings:
                frmAdvancedReturn.chkNegativeAmount.Enabled = True
        End Select

        ' But, no return mass for ZenmeTro return, so we must handle this!
        If oFilesetup.Enum_ID = 1 Then

            ' For Enum_ID 1 the mass-payment box is hidden and disabled. chkSplitFBO takes its tab
            ' position, and its twip coordinates are converted to pixels so it lands in the freed
            ' space.
            frmAdvancedReturn.chkReturnMass.Visible = False
            frmAdvancedReturn.chkReturnMass.Enabled = False
            With frmAdvancedReturn.chkSplitFBO
                .TabIndex = frmAdvancedReturn.chkReturnMass.TabIndex
                .Left = VB6.TwipsToPixelsX(2655)
                .Top = VB6.TwipsToPixelsY(1515)
                .Width = VB6.TwipsToPixelsX(6375)
                .Text = LRS(60468) 'Split OCR and FBO orders from ZenmeTro NOR to separate files
                .CheckState = bVal(oFilesetup.SplitOCRandFBO)
                .Visible = True
                .Enabled = True
            End With

        ElseIf oFilesetup.Enum_ID = 33 Then
            ' Enum_ID 33 is the only format that enables the keep-clients option.
            frmAdvancedReturn.chkKeepClients.Enabled = True
        End If

        ' Company no
        If oFilesetup.CompanyNo <> "" Then
            ' An empty file-setup value falls back to the profile's value. The fallback is only
            ' shown in the dialog: after saving, the file setup holds whatever the text box
            ' contains.
            frmAdvancedReturn.txtCompanyNo.Text = oFilesetup.CompanyNo
        Else
            frmAdvancedReturn.txtCompanyNo.Text = oProfile.CompanyNo
        End If

        ' A value of zero or less leaves the text box untouched. Val then turns an empty box back
        ' into 0 when the dialog is saved.
        If oFilesetup.DelDays > 0 Then
            frmAdvancedReturn.txtDelDays.Text = CStr(oFilesetup.DelDays)
        End If
        frmAdvancedReturn.chkNegativeAmount.CheckState = bVal(oFilesetup.CtrlNegative)
        frmAdvancedReturn.chkExtractFromKID.CheckState = bVal(oFilesetup.ExtractInfofromKID)
        frmAdvancedReturn.txtBackupPath.Text = oFilesetup.BackupPath
        frmAdvancedReturn.chkKeepClients.CheckState = bVal(oFilesetup.KeepBatch)

        ' Additional no
        If oFilesetup.AdditionalNo <> "" Then
            frmAdvancedReturn.txtAdditionalNo.Text = oFilesetup.AdditionalNo
        Else
            frmAdvancedReturn.txtAdditionalNo.Text = oProfile.AdditionalNo
        End If


        frmAdvancedReturn.ShowDialog()

    End Sub

    ''' <summary>
    ''' Writes frmSecurity back into oFS. Both cmbHash and cmbCypher must have an item selected,
    ''' because SelectedItem is read directly, while compression is only written when an item is
    ''' selected.
    ''' </summary>
    Sub SavefrmSecurity(ByVal oFS As valdeNia.FileSetup)
        Dim i As Short
        Dim bOK As Boolean
        Dim oKeystore As DidiSoft.Pgp.KeyStore
        Dim oKeyInfo As DidiSoft.Pgp.KeyPairInformation

        ' Opens the "local.keystore" key store, which is used only when a bank public key is
        ' imported.
        oKeystore = New DidiSoft.Pgp.KeyStore("local.keystore", "<KEYSTORE_PASSWORD>")

        oFS.secFileNamePublicKey = frmSecurity.txtfilenamePublicKey.Text.Trim
        oFS.secHash = frmSecurity.cmbHash.SelectedItem.ToString.Trim
        oFS.secCypher = frmSecurity.cmbCypher.SelectedItem.ToString.Trim
        ' CStr of a CheckState gives its number and Val turns that into a Boolean. For example,
        ' Checked becomes "1", then 1, then True, and Unchecked becomes "0", then 0, then False.
        oFS.secEncrypt = Val(CStr(frmSecurity.chkEncrypt.CheckState))
        oFS.secSign = Val(CStr(frmSecurity.chkSign.CheckState))
        oFS.secConfidential = Val(CStr(frmSecurity.chkConfidential.CheckState))
        oFS.secFileNameBankPublicKey = frmSecurity.txtFilenameBankPublicKey.Text.Trim
        If frmSecurity.cmbCompression.SelectedIndex > -1 Then
            oFS.secCompression = frmSecurity.cmbCompression.SelectedItem.ToString.Trim
        End If
        ' The password is re-encrypted from the text box on every save, so an empty box is stored
        ' in encrypted form as well.
        oFS.secPassword = BBEncrypt(frmSecurity.txtPassword.Text, 8197, False)

        ' Import banks publickey
        If frmSecurity.ImportBankPublicKey Then
            ' Only runs when the form reports ImportBankPublicKey. The key file is imported into
            ' the key store, and the key exported as a string is then saved on the file setup.
            oKeyInfo = oKeystore.ImportPublicKey(frmSecurity.txtFilenameBankPublicKey.Text)

            ' 11.02.05 Lagre key i stede for filnavn
            oFS.secBANKPublicKey = oKeystore.ExportPublicKeyAsString("")
        End If

    End Sub

    ''' <summary>
    ''' Saves the secure-envelope dialog into oFS. Compression is stored as "GZIP" or "", which is
    ''' the value LoadfrmSecureEnvelope tests for emptiness.
    ''' </summary>
    Sub SavefrmSecureEnvelope(ByVal oFS As valdeNia.FileSetup)
        Dim i As Short
        Dim bOK As Boolean
        Dim objKeyStore As DidiSoft.Pgp.KeyStore

        ' The sender ID is stored without trimming, and it is the same secUserID field that
        ' frmSecurity shows.
        oFS.secUserID = frmSecureEnvelope.txtSenderID.Text
        oFS.secSecureEnvelope = Val(CStr(frmSecureEnvelope.chkSecureEnvelope.CheckState))
        If Val(CStr(frmSecureEnvelope.chkGZIP.CheckState)) Then
            oFS.secCompression = "GZIP"
        Else
            oFS.secCompression = ""
        End If
        oFS.secFileNamePublicKey = frmSecureEnvelope.txtfilenamePublicKey.Text.Trim

        ' lagre passord kryptert
        oFS.secPassword = BBEncrypt(frmSecureEnvelope.txtPassword.Text, 8197, False)

    End Sub

    ''' <summary>
    ''' Copies the send-side advanced options from frmAdvanced into oFilesetup.
    ''' </summary>
    Sub SaveFormatAdvanced()
        oFilesetup.ChangeDateDue = Val(CStr(frmAdvanced.chkDateDue.CheckState))
        oFilesetup.ChangeDateAll = Val(CStr(frmAdvanced.chkDateAll.CheckState))
        oFilesetup.CtrlNegative = Val(CStr(frmAdvanced.chkNegativeAmount.CheckState))

        ' CtrlZip is taken from the chkNoCity checkbox.
        oFilesetup.CtrlZip = Val(CStr(frmAdvanced.chkNoCity.CheckState))
        oFilesetup.RejectWrong = Val(CStr(frmAdvanced.chkRejectWrong.CheckState))
        oFilesetup.RedoWrong = Val(CStr(frmAdvanced.chkRedoWrong.CheckState))
        oFilesetup.CtrlAccount = Val(CStr(frmAdvanced.chkAccount.CheckState))
        oFilesetup.KeepBatch = Val(CStr(frmAdvanced.chkKeepClients.CheckState))
        ' Division, company number and additional number are stored in upper case.
        oFilesetup.Division = UCase(frmAdvanced.txtDivision.Text)
        oFilesetup.CompanyNo = UCase(frmAdvanced.txtCompanyNo.Text)
        oFilesetup.AdditionalNo = UCase(frmAdvanced.txtAdditionalNo.Text)

        ' ShowCorrections is 0 for none, 1 for errors only and 2 for all. It falls to 2 whenever
        ' neither of the first two options is checked.
        If frmAdvanced.optNone.Checked Then
            oFilesetup.ShowCorrections = 0 'None
        ElseIf frmAdvanced.optErrorsOnly.Checked Then
            oFilesetup.ShowCorrections = 1 'Errors only
        Else
            oFilesetup.ShowCorrections = 2 'All
        End If
        oFilesetup.SplitAfter450 = Val(CStr(frmAdvanced.chkSplitAfter450.CheckState))

        oFilesetup.BackupPath = Trim(frmAdvanced.txtBackupPath.Text)

        ' The encoding is stored as the combo box index, so the order of the list items fixes the
        ' stored value, and no selection stores -1.
        oFilesetup.FileEncoding = frmAdvanced.cmbEncoding.SelectedIndex

    End Sub

    ''' <summary>
    ''' Saves frmAdvancedReturn into oFilesetup, mirroring the fields that LoadFormatAdvancedReturn
    ''' fills.
    ''' </summary>
    Sub SaveFormatAdvancedReturn()

        oFilesetup.RejectWrong = Val(CStr(frmAdvancedReturn.chkRejectWrong.CheckState))

        oFilesetup.ReturnMass = Val(CStr(frmAdvancedReturn.chkReturnMass.CheckState))

        oFilesetup.CompanyNo = UCase(frmAdvancedReturn.txtCompanyNo.Text)
        oFilesetup.AdditionalNo = UCase(frmAdvancedReturn.txtAdditionalNo.Text)

        ' Val reads leading digits and ignores the rest. For example, "30 days" gives 30 and an
        ' empty box gives 0.
        oFilesetup.DelDays = Val(frmAdvancedReturn.txtDelDays.Text)
        ' The split flag is saved for every format, including ones where LoadFormatAdvancedReturn
        ' never showed the checkbox.
        oFilesetup.SplitOCRandFBO = Val(CStr(frmAdvancedReturn.chkSplitFBO.CheckState))

        oFilesetup.CtrlNegative = Val(CStr(frmAdvancedReturn.chkNegativeAmount.CheckState))
        oFilesetup.ExtractInfofromKID = Val(CStr(frmAdvancedReturn.chkExtractFromKID.CheckState))
        oFilesetup.KeepBatch = Val(CStr(frmAdvancedReturn.chkKeepClients.CheckState))
        oFilesetup.BackupPath = Trim(frmAdvancedReturn.txtBackupPath.Text)

    End Sub

    ''' <summary>
    ''' Starts a Sequence for the current profile and file setup. Because oSequence is declared as
    ''' Object and Option Strict is Off, Profile, Filesetup_ID and Start are resolved at run time.
    ''' The Boolean returned by Start is not checked afterwards.
    ''' </summary>
    Sub SetupSequence()
        Dim oSequence As Object
        Dim bOK As Boolean

        oSequence = New Sequence
        oSequence.Profile = oProfile
        oSequence.Filesetup_ID = oFilesetup.FileSetup_ID
        bOK = oSequence.Start

    End Sub

    ''' <summary>
    ''' Returns a 2-row array with one column per linked file setup. Row 0 holds the Format_ID and
    ''' row 1 holds the file setup index.
    ''' </summary>
    Function FindOutFormats(Optional ByRef lReturnProfile As Boolean = False) As Short()
        Dim aFileSetupsToProcessOld(,) As Integer
        Dim oClient As Object
        Dim iSetupOut, iSetupOut_ID, iTempSetupOut, iTempSetupOut_ID As Short
        Dim iSetupToProcess_ID, iSetupToProcessOld, iTempSetupToProcess, iTempSetupToProcess_ID As Short
        Dim i As Short
        Dim lSetupCounter As Short
        Dim bAlreadyFound As Boolean

        lSetupCounter = -1
        ' Starts with one zero-filled column. If no client qualifies, that column comes back as
        ' (0,0).
        ReDim aFileSetupsToProcessOld(1, 0)

        If oFilesetup.FileSetupOut <> -1 Then
            ' 29.05.2009
            ' OBS!! Send profile
            ' Out should always be the Origin System
            If lReturnProfile Then
                ' For a return profile, row 1 holds the current setup's own ID, while row 0 holds
                ' the format of the FileSetupOut setup.
                aFileSetupsToProcessOld(1, 0) = oFilesetup.FileSetup_ID
                aFileSetupsToProcessOld(0, 0) = oProfile.FileSetups.Item(oFilesetup.FileSetupOut).Format_ID
            Else
                ' Send
                ' Like the code below. Two lines need to be switched.
                aFileSetupsToProcessOld(1, 0) = oFilesetup.FileSetupOut
                aFileSetupsToProcessOld(0, 0) = oProfile.FileSetups.Item(aFileSetupsToProcessOld(1, 0)).Format_ID

            End If
        Else
            ' Without a direct FileSetupOut, each non-deleted client's FormatOut setup is
            ' collected once.
            For Each oClient In oFilesetup.Clients

                ' Only check for not deleted clients
                iSetupOut = oClient.FormatOut
                If oClient.Status <> valdeNia.Profile.CollectionStatus.Deleted Then

                    ' Check om FileSetupOut er med i FilesetupsToOpen fra før
                    bAlreadyFound = False
                    ' The duplicate check scans row 1 only after at least one column has been
                    ' filled.
                    If lSetupCounter >= 0 Then
                        For iSetupToProcess_ID = 0 To UBound(aFileSetupsToProcessOld, 2)
                            If iSetupOut = aFileSetupsToProcessOld(1, iSetupToProcess_ID) Then
                                bAlreadyFound = True
                                Exit For
                            End If
                        Next iSetupToProcess_ID
                    Else
                        bAlreadyFound = False
                    End If

                    ' If not found, Add the new Set-up
                    If Not bAlreadyFound Then
                        iSetupOut_ID = oProfile.FileSetups.Item(iSetupOut).Format_ID

                        ' The first dimension always has an upper bound of 1, so each new setup
                        ' grows the array by one column.
                        If UBound(aFileSetupsToProcessOld, 1) > 0 Then
                            lSetupCounter = lSetupCounter + 1
                            ReDim Preserve aFileSetupsToProcessOld(1, lSetupCounter)
                        End If

                        ' On the first insert, iSetupToProcess_ID is still 0, because the search
                        ' loop above has not run yet.
                        If lSetupCounter = 0 Then
                            aFileSetupsToProcessOld(0, iSetupToProcess_ID) = iSetupOut_ID
                            aFileSetupsToProcessOld(1, iSetupToProcess_ID) = iSetupOut
                        Else
                            ' Looks for the first existing column whose Format_ID is greater than
                            ' the new one. The new, still-empty last column is excluded. If no
                            ' column is greater, the index ends at that empty last column.
                            For iSetupToProcess_ID = 0 To UBound(aFileSetupsToProcessOld, 2) - 1
                                If aFileSetupsToProcessOld(0, iSetupToProcess_ID) > iSetupOut_ID Then
                                    Exit For
                                End If
                            Next

                            iTempSetupOut = iSetupOut_ID
                            iTempSetupOut_ID = iSetupOut
                            ' Inserts the new pair at the found column and shifts the later
                            ' columns right by one, which keeps row 0 sorted in ascending order.
                            ' For example, with [(5,2)] and a new format 3 on setup 4, the array
                            ' grows to [(5,2),(0,0)], the search stops at column 0, and the result
                            ' is [(3,4),(5,2)].
                            For iSetupToProcess_ID = iSetupToProcess_ID To UBound(aFileSetupsToProcessOld, 2)

                                iTempSetupToProcess = aFileSetupsToProcessOld(0, iSetupToProcess_ID)
                                iTempSetupToProcess_ID = aFileSetupsToProcessOld(1, iSetupToProcess_ID)

                                aFileSetupsToProcessOld(0, iSetupToProcess_ID) = iTempSetupOut
                                aFileSetupsToProcessOld(1, iSetupToProcess_ID) = iTempSetupOut_ID

                                iTempSetupOut = iTempSetupToProcess
                                iTempSetupOut_ID = iTempSetupToProcess_ID

                            Next
                        End If

                    End If
                End If
            Next oClient
        End If

        FindOutFormats = VB6.CopyArray(aFileSetupsToProcessOld)

    End Function

    ''' <summary>
    ''' Flags the file setups linked to oFilesetup as send or return setups and sets their Status to
    ''' Changed so that they are saved.
    ''' </summary>
    Public Sub MarkInvolvedFileSetups()
        Dim oClient As Object
        Dim i As Short
        Dim iFilesetupIn, iLastSetupReturn As Short
        Dim bSendInFile As Boolean

        bSendInFile = oFilesetup.FromAccountingSystem

        iLastSetupReturn = -1

        If oFilesetup.FileSetupOut <> -1 Then
            ' oFilesetup is not changed before save!
            If oFilesetup.FromAccountingSystem Then
                ' A setup coming from the accounting system marks its FileSetupOut as a return
                ' setup. Otherwise FileSetupOut is marked as a send setup. In both cases the Init
                ' flag is set as well.
                oProfile.FileSetups(oFilesetup.FileSetupOut).Setup_Return = True
                oProfile.FileSetups(oFilesetup.FileSetupOut).Setup_InitReturn = True
                oProfile.FileSetups(oFilesetup.FileSetupOut).Status = valdeNia.Profile.CollectionStatus.Changed
            Else
                oProfile.FileSetups(oFilesetup.FileSetupOut).Setup_Send = True
                oProfile.FileSetups(oFilesetup.FileSetupOut).Setup_InitSend = True
                oProfile.FileSetups(oFilesetup.FileSetupOut).Status = valdeNia.Profile.CollectionStatus.Changed
            End If
        Else
            For Each oClient In oFilesetup.Clients
                ' Only check for not deleted clients
                If oClient.Status <> valdeNia.Profile.CollectionStatus.Deleted Then
                    If bSendInFile Then
                        ' Return setups are reached through each client's FormatOut, while send
                        ' setups use FormatIn instead.
                        iFilesetupIn = oClient.FormatOut
                        oProfile.FileSetups(iFilesetupIn).Setup_Return = True
                        oProfile.FileSetups(iFilesetupIn).Status = valdeNia.Profile.CollectionStatus.Changed

                        ' The Init flag is set whenever an index is lower than every index seen so
                        ' far, and flags set earlier are not cleared. For example, clients
                        ' pointing to 5, 3 and 7 mark both 5 and 3 as initializers, but not 7.
                        If iLastSetupReturn = -1 Or iFilesetupIn < iLastSetupReturn Then
                            ' Initializer on lowest level
                            oProfile.FileSetups(iFilesetupIn).Setup_InitReturn = True
                            iLastSetupReturn = iFilesetupIn
                        End If

                    Else
                        iFilesetupIn = oClient.FormatIn
                        oProfile.FileSetups(iFilesetupIn).Setup_Send = True
                        oProfile.FileSetups(iFilesetupIn).Status = valdeNia.Profile.CollectionStatus.Changed
                        If iLastSetupReturn = -1 Or iFilesetupIn < iLastSetupReturn Then
                            ' Initializer on lowest level
                            oProfile.FileSetups(iFilesetupIn).Setup_InitSend = True
                            iLastSetupReturn = iFilesetupIn
                        End If
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Copies the columns of a 2-row array whose row 0 is not -1 into a new compact array, keeping
    ''' their order. For example, [(3,1),(-1,2),(4,5)] becomes [(3,1),(4,5)]. If no column is kept,
    ''' the 1x1 array (0) is returned.
    ''' </summary>
    Public Function aReorganize(ByRef aInArray(,) As Short) As Object
        Dim to_array(,) As Integer = New Integer(0, 0) {}
        Dim iCounter As Short
        Dim iSource_ID_1 As Short
        Dim iSource_ID_2 As Short
        Dim iIndex As Short

        iCounter = 0

        For iIndex = 0 To UBound(aInArray, 2)
            If aInArray(0, iIndex) <> -1 Then
                iSource_ID_1 = aInArray(0, iIndex)
                iSource_ID_2 = aInArray(1, iIndex)

                If iCounter = 0 Then
                    ' A plain ReDim is needed for the first column because the array starts with
                    ' only one row. ReDim Preserve can only resize the last dimension, so it
                    ' cannot add the second row.
                    ReDim to_array(1, iCounter)
                Else
                    ReDim Preserve to_array(1, iCounter)
                End If

                to_array(0, iCounter) = iSource_ID_1
                to_array(1, iCounter) = iSource_ID_2

                iCounter = iCounter + 1
            End If
        Next iIndex

        aReorganize = VB6.CopyArray(to_array)
    End Function

    ''' <summary>
    ''' Counts the distinct formats in the profile and returns False, with a message, when the count
    ''' exceeds a positive license limit. A limit of zero or less always returns True.
    ''' </summary>
    Private Function CheckNoOfFormats() As Boolean
        Dim aLicensedFormats() As Short
        Dim iEnumId As Short
        Dim bFoundEnumIdAlready As Boolean
        Dim iLicense As valdeNia.License
        Dim i As Short

        'Check if total no of formats is licensed...
        iLicense = New valdeNia.License

        ' The loop assigns each file setup in turn to the module-level oFilesetup, so that shared
        ' variable changes during this call.
        For Each oFilesetup In oProfile.FileSetups
            iEnumId = oFilesetup.Enum_ID


            'OBS!!
            'Add any checks needed to prevent the counting of the same format
            'more than once
            If iEnumId <> 999 Then


                ' Must handle the clearing stream differently
                ' We must be aware that a return profile may be licensed
                ' for formats 4 AND 33 because a system may have both
                ' non-cleared and cleared payments.
                ' But, if the license is SELECTIVE, and the license
                ' does NOT include both 4 and 33, we do not know any limit!
                ' We will let this go, and return a warning later if a checking
                ' for a company account reveals an error.
                ' However, if 2 or more formats is licensed for THIS customer,
                ' there is no danger.
                bFoundEnumIdAlready = False
                If Not vb_Utils.Array_IsEmpty(aLicensedFormats) Then
                    For i = 0 To UBound(aLicensedFormats)
                        ' Formats 4 and 33 count as one format. For example, setups with formats
                        ' 4, 33 and 12 produce the list [4,12], a count of 2.
                        If aLicensedFormats(i) = iEnumId Or (aLicensedFormats(i) = 4 And iEnumId = 33) Or (aLicensedFormats(i) = 33 And iEnumId = 4) Then
                            bFoundEnumIdAlready = True
                            Exit For
                        End If
                    Next i
                Else
                    bFoundEnumIdAlready = False
                End If

                ' List of formats so far
                If Not bFoundEnumIdAlready Then
                    If vb_Utils.Array_IsEmpty(aLicensedFormats) Then
                        ReDim aLicensedFormats(0)
                        aLicensedFormats(0) = iEnumId
                    Else
                        ReDim Preserve aLicensedFormats(UBound(aLicensedFormats) + 1)
                        aLicensedFormats(UBound(aLicensedFormats)) = iEnumId
                    End If
                End If
            End If
        Next oFilesetup

        ' For example, with a limit of 2 and formats 1, 5 and 12, the count is 3, which is greater
        ' than 2, so the function returns False.
        If UBound(aLicensedFormats) + 1 > iLicense.LicLimitFormats Then
            If iLicense.LicLimitFormats > 0 Then
                CheckNoOfFormats = False
                MsgBox(LRS(10061), MsgBoxStyle.Exclamation)
            Else
                CheckNoOfFormats = True
            End If
        Else
            CheckNoOfFormats = True
        End If

        iLicense = Nothing

    End Function

End Module
