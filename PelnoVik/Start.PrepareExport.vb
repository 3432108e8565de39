Imports System.IO
Imports valdeNia
Imports Scripting
Imports vbLog
Imports Microsoft.VisualBasic.FileIO

Partial Module Start
    '
    ' UPPDRAG: Rutin som lager oversikt over alle outputfiler
    '          Midlertidig lagring i en array med 20 elementer pr. outputfil
    '============================================================================================
    Public Function PrepareExport(ByRef oProfile As Profile, ByRef oBabelFiles As BabelFiles, ByRef bJustKIDTransactions As Boolean, ByRef bSilent As Boolean, ByRef bUseLogging As Boolean, ByRef oLog As vbLog.vbLogging, Optional ByRef bKIDTransactionsAlreadyExported As Boolean = False, Optional ByRef bJustAutogiroTransactions As Boolean = False, Optional ByRef bAutogiroTransactionsAlreadyExported As Boolean = False) As String(,)
        ' Each column of sOutputArray describes one output file, and its 20 rows hold that
        ' file's fields. Row 0 is the output setup ID, 1 the output format, 2 "True"/"False"
        ' for split on client, 3 the file name, 4 the account (only when # was used), 5 the
        ' own reference, 6 overwrite, 7 warn, 8 the input file number, 9 the client number, 10
        ' the company number, 11 the additional number, 12 the contract number, 13 the
        ' division, 14 the EDI ident, 15 the status code, 17 the name to remove first, 18 the
        ' bank ID and 19 "True".
        Dim sOutputArray(,) As String
        ' The setup being examined, both in the search for the group's output setup and in the
        ' CREMULSPLIT/EFAKTURASPLIT branch at the end. Outside a loop it keeps the last value that
        ' loop left in it.
        Dim oFilesetup As FileSetup
        ' iFilesetupOut is the output format written to row 1 of a primary entry, and
        ' iFilesetupOut2 is the format of an extra FileNameOut2 or FileNameOut3 entry. Neither is
        ' cleared between groups, so a path that assigns nothing keeps the previous group's
        ' format.
        Dim iFilesetupOut, iFilesetupOut2 As Short
        ' bClientFound marks a client-number change and is cleared after each new-group
        ' evaluation. bExportBatch is decided once per batch. bSEBTelepay is set by the first
        ' format-33 entry on bank 47006 and stays set for the rest of the call.
        Dim bClientFound, bExportBatch, bSEBTelepay As Boolean
        ' The last ExtraD1 value that started a new output file in the US format-71 KeepBatch
        ' path. It starts unassigned and is changed nowhere else.
        Dim sOldExtraD1 As String
        ' Loop variables for the imported file, batch and payment levels. The payment variable is
        ' also the one whose fields fill the name and format choices during a new-group
        ' evaluation.
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        ' A client from the setup's client list, or in KID runs without placeholders the one
        ' FindClient returns.
        Dim oClient As Client
        Dim oAccount As Account
        ' iArrayPos is the next free column of sOutputArray, and so also the number of columns
        ' written. iClientPos is where the reuse search starts. The Old variables hold the key
        ' values of the last evaluated group.
        Dim iOldVB_FilenameOut_ID, iArrayPos, iClientPos, iVB_FilenameOut_ID As Short
        ' The account of the current payment and of the last evaluated group. A difference forces
        ' a new-group evaluation.
        Dim sOldI_Account, sI_Account As String
        Dim bSplitOnClient As Boolean
        ' sOutputFilename is the primary name being built and is not cleared between groups.
        ' sFilenameOut2 and sFilenameOut3 are the extra names; they are cleared after each
        ' evaluation, so an empty value means no extra entry. sREF_Own holds the text after "&?"
        ' in the own reference.
        Dim sOutputFilename, sFilenameOut2, sFilenameOut3, sOldREF_Own, sREF_Own As String
        ' The input file number of the current file (for bank 47002 files from the bank, the
        ' status code) and of the last group. A change forces a separate output entry for the same
        ' setup.
        Dim iOldVB_FilenameInNo, iVB_FilenameInNo As Short
        ' bPrepareAnotherFile stays True unless the reuse search finds an existing column.
        ' bMatchFound tells whether the setup search settled on a result. The other two carry the
        ' setup's overwrite and warn flags into rows 6 and 7.
        Dim bPrepareAnotherFile, bMatchFound, bDeleteOldFile, bWarningOldfile As Boolean
        ' Per-group values written to rows 9 to 14 and 17. sClientName is not among the values
        ' cleared after each evaluation, so it keeps the last matched client's name.
        Dim sClientNo, sOldClientno, RemoveOldOutputFile, sCompNo, sIDENT_EDI, sAdditionalNo, sDivision, sIDENT_BIC, sContractNo, sClientName As String
        ' A one-element array that holds the account of a payment without a matching profile
        ' client. It is passed to UpdateProfileWithClient.
        Dim aBeneName As String() = New String(0) {}
        ' sStatusCode is assigned only for bank 47002 files from the bank and is never cleared, so
        ' other payments keep whatever status an earlier payment left.
        Dim sOldStatusCode, sStatusCode, sOldFilenameIn, sFilenameIn As String
        Dim bOnlyChangeProfileOnceOnEachAccount, bNeedToChangeProfileCountrySpecific As Boolean
        ' The pay type of the current and of the previous output file, for the pay-type-split
        ' specials and format 71. It chooses the file name suffix and, for format 15, the output
        ' format.
        Dim sOldDnBNORTBIPayType, sDnBNORTBIPayType As String
        ' Set when the payment's pay type starts a new output file, and cleared after each
        ' evaluation.
        Dim bNewOutputFile As Boolean
        ' The position of the last dot in a file name, or 0 when there is none.
        Dim iSeparatorStart As Short
        Dim sVoucherCode, sBANK_BranchNo As String
        ' A 1-based index used to mark every payment of a batch as exported.
        Dim lCounter As Integer
        ' bSGSaldo_6401 tells that the bank-46005 OCR scan has already decided this batch.
        ' bIsThisRedEyeIntegrator is set by any format-60 primary entry and then blocks all
        ' post-processing splits.
        Dim bSGSaldo_6401, bIsThisRedEyeIntegrator As Boolean
        Dim bIsThisSEBIntegrator As Boolean = False
        Dim bIsThisZENMETROIntegrator As Boolean = False
        Dim bIsThisDNBXMLIntegrator As Boolean = False
        ' Set only where a # in a primary name is replaced by the account.
        Dim bAccountInFilename As Boolean = False

        ' The three integrator checks are made once per call. They steer the format choices and
        ' the company number handling below.
        bIsThisZENMETROIntegrator = bb_utils.IsThisZENMETROIntegrator()
        bIsThisSEBIntegrator = bb_utils.IsThisSEBIntegrator()
        bIsThisDNBXMLIntegrator = bb_utils.IsThisDNBXMLIntegrator()
        ' Starting True means that, with an empty array, the first evaluation always builds a new
        ' column. Only the reuse search clears it.
        bPrepareAnotherFile = True
        bIsThisRedEyeIntegrator = False
        iArrayPos = 0
        iClientPos = 0
        ' -1 marks that no payment has been seen yet. A "NOT FOUND" client on the first payment of
        ' the call inherits this -1 as its setup ID.
        iOldVB_FilenameOut_ID = -1
        iVB_FilenameOut_ID = -1
        sOldI_Account = ""
        sI_Account = ""
        sOldREF_Own = ""
        sREF_Own = ""
        ' -1 before the first group. After each evaluation it holds that group's input file
        ' number, which the reuse search compares with.
        iOldVB_FilenameInNo = -1
        bSplitOnClient = False
        bDeleteOldFile = False
        RemoveOldOutputFile = ""
        bWarningOldfile = False
        sClientNo = ""
        sOldClientno = ""
        sCompNo = ""
        sAdditionalNo = ""
        sDivision = ""
        sIDENT_BIC = ""
        sContractNo = ""
        sIDENT_EDI = ""
        sOldStatusCode = ""
        sStatusCode = ""
        sOldFilenameIn = ""
        sFilenameIn = ""
        ' False here, and then forced True at the start of each imported file.
        bNeedToChangeProfileCountrySpecific = False
        sBANK_BranchNo = ""
        sOldDnBNORTBIPayType = ""
        bNewOutputFile = False
        iSeparatorStart = 0
        sVoucherCode = ""
        ' Starts empty, and afterwards keeps its value from group to group, because the reset
        ' block does not clear it.
        sOutputFilename = ""
        sFilenameOut2 = ""
        sFilenameOut3 = ""
        sClientName = ""
        sDnBNORTBIPayType = ""

        ' With no imported files nothing is built, and the function returns Nothing.
        If oBabelFiles.Count > 0 Then
            ' CREMULSPLIT and EFAKTURASPLIT files, and import formats 99, 97 and 149, skip
            ' grouping and go to the branch at the end. Format 149 matches none of the calls
            ' there, so its result stays Nothing.
            If Not oBabelFiles.Item(1).Special = "CREMULSPLIT" _
            And Not oBabelFiles.Item(1).Special = "EFAKTURASPLIT" _
            And Not oBabelFiles.Item(1).ImportFormat = 99 _
            And Not oBabelFiles.Item(1).ImportFormat = 97 _
            And Not oBabelFiles.Item(1).ImportFormat = 149 Then

                ' Grouping state runs on across imported files. Only the forced evaluation set
                ' below marks where each file starts.
                For Each oBabelFile In oBabelFiles ' file
                    ' Forces a new-group evaluation for the first payment of every imported
                    ' file, even when all other keys are unchanged.
                    bNeedToChangeProfileCountrySpecific = True
                    ' The input file number chooses between FileNameOut1, 2 and 3 and is part of
                    ' the reuse key.
                    iVB_FilenameInNo = oBabelFile.VB_FilenameInNo
                    sOldFilenameIn = sFilenameIn
                    sFilenameIn = oBabelFile.FilenameIn
                    bOnlyChangeProfileOnceOnEachAccount = True

                    ' A file without a Batches collection is skipped whole.
                    If Not oBabelFile.Batches Is Nothing Then
                    For Each oBatch In oBabelFile.Batches ' Batch
                        ' Cleared for each batch, so that only a batch of a bank-46005, format-501
                        ' file in a KID run skips the first-payment test.
                        bSGSaldo_6401 = False
                        ' Empty batches are skipped. This also keeps the Payments(1) reads below
                        ' in range.
                        If oBatch.Payments.Count > 0 Then

                            ' For bank code 46005 with import format 501 in a KID-only run,
                            ' the batch is exported if any payment is OCR. This replaces the
                            ' first-payment test below.
                            If oBabelFile.BankByCode = 46005 Then
                                If oBabelFile.ImportFormat = 501 Then
                                    If bJustKIDTransactions Then
                                        'Force export if at least one transaction is KID
                                        bSGSaldo_6401 = True
                                        ' Starts False, so a batch with no OCR payment is left
                                        ' out.
                                        bExportBatch = False
                                        For Each oPayment In oBatch.Payments
                                            ' The scan stops at the first OCR payment. The
                                            ' PayCodes of the other payments do not matter.
                                            If vb_Utils.IsOCR(oPayment.PayCode) Then
                                                bExportBatch = True
                                                Exit For
                                            End If
                                        Next oPayment
                                    End If
                                End If
                            End If

                            ' When the 46005 rule did not apply, including 46005/501 files outside
                            ' KID runs, the first payment decides.
                            If Not bSGSaldo_6401 Then
                                ' Only the first payment's PayCode decides whether the whole
                                ' batch is exported. Autogiro runs accept codes starting with
                                ' "61".
                                If bJustKIDTransactions And Not vb_Utils.IsOCR(oBatch.Payments(1).PayCode) Then
                                    ' In a KID run whose first payment is not OCR the batch is
                                    ' skipped, even if later payments are OCR.
                                    bExportBatch = False
                                ElseIf bJustAutogiroTransactions And Left(oBatch.Payments(1).PayCode, 2) <> "61" Then
                                    ' Example: PayCode "612" passes an Autogiro run, while "601"
                                    ' does not.
                                    bExportBatch = False
                                Else
                                    ' The run is neither KID nor Autogiro, or the first payment
                                    ' fits the run, so every payment of the batch is considered.
                                    bExportBatch = True
                                End If
                            End If

                            If bExportBatch Then
                                ' Only payments that change a grouping key are recorded. The
                                ' others leave the array as it is.
                                For Each oPayment In oBatch.Payments
                                    ' For setups from an accounting system that are not
                                    ' ReturnMass, the first M or S payment marks every payment
                                    ' of the batch as exported. This includes payments already
                                    ' handled above, and it ends the batch without adding
                                    ' entries for the remaining payments.
                                    If Not oProfile.FileSetups(oPayment.VB_FilenameOut_ID).ReturnMass And oProfile.FileSetups(oPayment.VB_FilenameOut_ID).FromAccountingSystem Then
                                        If oPayment.PayType = "M" Or oPayment.PayType = "S" Then
                                            ' Payments are 1-based here and run from 1 to Count.
                                            For lCounter = 1 To oBatch.Payments.Count
                                                oBatch.Payments.Item(lCounter).Exported = True
                                            Next lCounter

                                            ' Ends the payment loop for this batch, so no column
                                            ' is added for the M or S payment itself or for
                                            ' anything after it.
                                            Exit For
                                        End If
                                    End If

                                    ' The payment's output setup ID is the main grouping key.
                                    ' FileSetups is indexed directly by this ID in the tests here,
                                    ' while the setup search further down compares FileSetup_ID.
                                    iVB_FilenameOut_ID = oPayment.VB_FilenameOut_ID
                                    ' For bank 47002 with formats 33 or 4 on files from the
                                    ' bank, the status code decides the output. It also
                                    ' overwrites the imported file's VB_FilenameInNo with the
                                    ' raw value, for example "05" becomes 5.
                                    If oProfile.FileSetups(oPayment.VB_FilenameOut_ID).EnumBank_ID = 47002 _
                                        And (oProfile.FileSetups(oPayment.VB_FilenameOut_ID).Enum_ID = 33 _
                                        Or oProfile.FileSetups(oPayment.VB_FilenameOut_ID).Enum_ID = 4) _
                                        And oBabelFile.FileFromBank = True Then
                                        ' The status code joins the grouping key only on this
                                        ' path.
                                        sStatusCode = oPayment.StatusCode
                                        ' Changing oBabelFile.VB_FilenameInNo alters the imported
                                        ' file object itself, and FindClient later receives that
                                        ' value in KID runs.
                                        oBabelFile.VB_FilenameInNo = CShort(Val(sStatusCode))
                                        iVB_FilenameInNo = oBabelFile.VB_FilenameInNo
                                        ' Making the old input file number equal to the new
                                        ' one stops the status-driven number change from
                                        ' forcing a new file on its own. The status code
                                        ' comparison decides instead.
                                        iOldVB_FilenameInNo = iVB_FilenameInNo
                                        ' Any status above 2 is grouped under "03", which
                                        ' selects FileNameOut3 below. Val("") is 0, so an
                                        ' empty status is left unchanged.
                                        If Val(sStatusCode) > 2 Then
                                            ' Example: status "07" becomes "03", while "01" and
                                            ' "02" keep their text.
                                            sStatusCode = "03"
                                        End If
                                    End If

                                    ' The account of a "NOT FOUND" payment is replaced just below.
                                    sI_Account = oPayment.I_Account
                                    ' The own reference used for grouping is the text after
                                    ' "&?". Example: "ABC&?123" has InStr 4 and length 8, and
                                    ' Right(…, 8 - 4 - 1) gives "123". Without the marker the
                                    ' reference is "".
                                    If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                        sREF_Own = Right$(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                    Else
                                        ' References without the marker all group together under
                                        ' an empty reference.
                                        sREF_Own = ""
                                    End If

                                    ' A client number of length 0 clears sClientNo for this
                                    ' payment.
                                    If Len(oPayment.VB_ClientNo) <> 0 Then
                                        ' A "NOT FOUND" client reuses the previous payment's
                                        ' output setup, account and reference, and keeps the
                                        ' previous client number, so it stays in the previous
                                        ' group.
                                        If oPayment.VB_ClientNo = "NOT FOUND" Then
                                            ' With these three values copied and bClientFound left
                                            ' alone, a "NOT FOUND" payment starts no evaluation
                                            ' unless its status, pay type or the start of a file
                                            ' forces one.
                                            iVB_FilenameOut_ID = iOldVB_FilenameOut_ID
                                            sI_Account = sOldI_Account
                                            sREF_Own = sOldREF_Own
                                        Else
                                            ' The number is compared with the one saved at the
                                            ' last evaluation.
                                            sClientNo = oPayment.VB_ClientNo
                                            ' bClientFound stays True until a new-group
                                            ' evaluation resets it. A client change therefore
                                            ' always triggers that evaluation.
                                            If sClientNo <> sOldClientno Then
                                                bClientFound = True
                                            End If
                                        End If
                                    Else
                                        ' With no client number on the payment, only the other
                                        ' keys can start a new group.
                                        sClientNo = ""
                                    End If

                                    ' Pay-type splitting applies when the first imported file's
                                    ' Special is one of these. The substring test admits any
                                    ' Special that contains TELEPAY_ISO20022.
                                    If oBabelFiles.Item(1).Special = "SOLVETRO_LONN" Or oBabelFiles.Item(1).Special = "NHSTXML_LONN" Or InStr(oBabelFiles.Item(1).Special, "TELEPAY_ISO20022") > 0 Then
                                        If oPayment.DnBNORTBIPayType = "OCB" Then
                                            oPayment.DnBNORTBIPayType = "OCB"
                                        End If
                                        'Check if the payment method has changed
                                        If oPayment.DnBNORTBIPayType <> sOldDnBNORTBIPayType Then
                                            ' sOldDnBNORTBIPayType is updated only in the
                                            ' format-71 path and in the ACH and OCB name branches.
                                            ' For other pay types, every payment whose type
                                            ' differs from the stored value therefore sets this
                                            ' flag again.
                                            bNewOutputFile = True
                                            ' The new pay type is kept for the name suffix and the
                                            ' format choice of this evaluation.
                                            sDnBNORTBIPayType = oPayment.DnBNORTBIPayType
                                        End If
                                    End If

                                    'Handle countryspecific OUT-files
                                    If oProfile.FileSetups(oPayment.VB_FilenameOut_ID).Enum_ID = 71 And oPayment.I_CountryCode = "US" Then
                                        ' Only setups that keep batches split US format-71
                                        ' payments by pay type and ExtraD1.
                                        If oProfile.FileSetups(oPayment.VB_FilenameOut_ID).KeepBatch Then
                                            'Only if new paymentmethod
                                            sDnBNORTBIPayType = oPayment.DnBNORTBIPayType
                                            ' And binds tighter than Or. The test is therefore
                                            ' (pay type changed And Enum_ID is 15, 71 or 88) Or
                                            ' ExtraD1 changed. Inside this block Enum_ID is
                                            ' always 71, so the format part always holds.
                                            If sDnBNORTBIPayType <> sOldDnBNORTBIPayType _
                                                And (oProfile.FileSetups(oPayment.VB_FilenameOut_ID).Enum_ID = 15 Or oProfile.FileSetups(oPayment.VB_FilenameOut_ID).Enum_ID = 71 _
                                                Or oProfile.FileSetups(oPayment.VB_FilenameOut_ID).Enum_ID = 88) _
                                                Or oPayment.ExtraD1 <> sOldExtraD1 Then
                                                bNewOutputFile = True
                                                ' Recording both values here means the next payment
                                                ' with the same pay type and ExtraD1 sets the flag
                                                ' back to False.
                                                sOldDnBNORTBIPayType = sDnBNORTBIPayType
                                                sOldExtraD1 = oPayment.ExtraD1
                                            Else
                                                ' This False overrides a True set above for the same
                                                ' payment by the pay-type-split specials.
                                                bNewOutputFile = False
                                            End If
                                        End If
                                    End If

                                    'If this is the first occurrence, or filename out/account/reference/client/status changes, get new filename etc
                                    If iVB_FilenameOut_ID <> iOldVB_FilenameOut_ID _
                                    Or sI_Account <> sOldI_Account _
                                    Or sREF_Own <> sOldREF_Own _
                                    Or bClientFound _
                                    Or sStatusCode <> sOldStatusCode _
                                    Or bNeedToChangeProfileCountrySpecific _
                                    Or bNewOutputFile Then
                                        ' Payments that match every key skip this whole block and
                                        ' leave the array and the Old values as they are. Clearing
                                        ' the flag here limits the forced evaluation to the first
                                        ' payment of each file.
                                        bNeedToChangeProfileCountrySpecific = False
                                        ' Before the first column exists there is nothing to
                                        ' reuse, so bPrepareAnotherFile stays True.
                                        If Not vb_Utils.Array_IsEmpty(sOutputArray) Then
                                            ' iClientPos is set to 0 after every new-group
                                            ' evaluation, so the search always starts at the
                                            ' first column.
                                            For iClientPos = iClientPos To UBound(sOutputArray, 2)
                                                ' Row 0 was written with Str, which puts a leading
                                                ' space before positive numbers. Val reads " 7" back
                                                ' as 7.
                                                If iVB_FilenameOut_ID = Val(sOutputArray(0, iClientPos)) Then
                                                    ' A different input file number forces a new entry.
                                                    ' The loop does not stop here, so later columns with
                                                    ' the same setup ID cannot switch reuse back on.
                                                    If iVB_FilenameInNo <> iOldVB_FilenameInNo Then
                                                        ' The previous group came from another input file
                                                        ' number, so this setup gets a fresh column.
                                                        bPrepareAnotherFile = True
                                                    Else
                                                        ' Entries not split on client (row 2 "False") are
                                                        ' reused by pay type when a new pay type started a
                                                        ' file, by status code when that changed, and
                                                        ' otherwise without any further test.
                                                        If sOutputArray(2, iClientPos) = "False" Then
                                                            ' Pay-type reuse looks for a column of this setup
                                                            ' whose name already carries the current pay type.
                                                            If bNewOutputFile Then
                                                                'Each paymentcode is recorded separately
                                                                iSeparatorStart = CShort(InStrRev(sOutputArray(3, iClientPos), "."))
                                                                ' The pay type was inserted just before the
                                                                ' extension, so its three characters sit right
                                                                ' before the last dot.
                                                                If iSeparatorStart > 0 Then
                                                                    ' LOCAL pay types such as LOCALLOW are longer than
                                                                    ' three characters, so the whole file name is
                                                                    ' searched instead of the fixed three-character
                                                                    ' slot.
                                                                    If InStr(sDnBNORTBIPayType, "LOCAL") > 0 Then
                                                                        ' Example: pay type LOCALLOW matches a name that
                                                                        ' contains LOCALLOW, but not one that contains
                                                                        ' LOCALHIGH.
                                                                        If InStr(sOutputArray(3, iClientPos), sDnBNORTBIPayType) > 0 Then
                                                                            bPrepareAnotherFile = False
                                                                            Exit For
                                                                        End If
                                                                    Else
                                                                        ' Example: "lonnSAL.txt" has its last dot at 8, and
                                                                        ' Mid from position 5 for 3 characters gives "SAL".
                                                                        If sDnBNORTBIPayType = Mid$(sOutputArray(3, iClientPos), iSeparatorStart - 3, 3) Then
                                                                            bPrepareAnotherFile = False
                                                                            Exit For
                                                                        End If
                                                                    End If
                                                                Else
                                                                    ' A name without a dot gets the pay type appended at
                                                                    ' the end, so the last three characters are
                                                                    ' compared.
                                                                    If sDnBNORTBIPayType = Right$(sOutputArray(3, iClientPos), 3) Then
                                                                        bPrepareAnotherFile = False
                                                                        Exit For
                                                                    End If
                                                                End If
                                                            ElseIf sStatusCode <> sOldStatusCode Then
                                                                ' Row 15 holds the status the column was created
                                                                ' with. A column for "03" serves every status above
                                                                ' 2.
                                                                If sStatusCode = sOutputArray(15, iClientPos) Then
                                                                    bPrepareAnotherFile = False
                                                                    Exit For
                                                                End If
                                                            Else
                                                                ' Same setup, same input file number, no new pay
                                                                ' type and no status change: the first such column
                                                                ' is reused.
                                                                bPrepareAnotherFile = False
                                                                Exit For
                                                            End If
                                                        Else
                                                            ' Split-on-client entries are reused only if client,
                                                            ' own reference, input file number and status code
                                                            ' all match. Once a # name has been seen, the
                                                            ' account must match as well.
                                                            If sClientNo = sOutputArray(9, iClientPos) Then    ' KLIENTNUMMER
                                                                ' Row 5 holds the text after "&?" in the own
                                                                ' reference, or an empty string.
                                                                If sREF_Own = sOutputArray(5, iClientPos) Then
                                                                    ' Row 8 was written with Str and so has a leading
                                                                    ' space, hence the Trim before Val.
                                                                    If iVB_FilenameInNo = Val(Trim$(sOutputArray(8, iClientPos))) Then
                                                                        If sStatusCode = sOutputArray(15, iClientPos) Then
                                                                            ' bAccountInFilename is set when a # placeholder is
                                                                            ' replaced and is never reset within a call. From
                                                                            ' then on every split-on-client comparison and every
                                                                            ' new entry also uses the account.
                                                                            If bAccountInFilename Then
                                                                                ' Row 4 holds the account only for columns written
                                                                                ' after the flag was set. Earlier columns hold an
                                                                                ' empty account and no longer match.
                                                                                If sI_Account = sOutputArray(4, iClientPos) Then
                                                                                    bPrepareAnotherFile = False
                                                                                    Exit For
                                                                                End If
                                                                            Else
                                                                                bPrepareAnotherFile = False
                                                                                Exit For
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Next iClientPos
                                        End If

                                        ' Cleared for each evaluation. The setup search below sets
                                        ' it once it settles on an output setup.
                                        bMatchFound = False
                                        ' A reused column needs no new entry, so only the Old
                                        ' values below are updated.
                                        If bPrepareAnotherFile Then
                                            ' The profile's company number is the default. A setup
                                            ' or a matching client may replace it.
                                            If Len(Trim(oProfile.CompanyNo)) <> 0 Then
                                                sCompNo = oProfile.CompanyNo
                                            Else
                                                sCompNo = ""
                                            End If
                                            ' Setups are searched by FileSetup_ID, not by
                                            ' collection index.
                                            For Each oFilesetup In oProfile.FileSetups

                                                ' Only setups whose ID equals the group's setup ID
                                                ' are examined. When none does, nothing is set, and
                                                ' the name and format keep their earlier values.
                                                If oFilesetup.FileSetup_ID = iVB_FilenameOut_ID Then

                                                    ' A blank company number on the setup keeps the
                                                    ' profile's value.
                                                    If Len(Trim(oFilesetup.CompanyNo)) <> 0 Then
                                                        sCompNo = oFilesetup.CompanyNo
                                                    End If

                                                    sDivision = oFilesetup.Division
                                                    sAdditionalNo = oFilesetup.AdditionalNo
                                                    ' A $ in the additional number is handed to
                                                    ' NewFilename together with the current client
                                                    ' number.
                                                    If InStr(sAdditionalNo, "$") > 0 Then
                                                        sAdditionalNo = NewFilename(sAdditionalNo, sClientNo)
                                                    End If

                                                    ' The bank enum ID as text goes into row 18 and is
                                                    ' compared with "47006" for SEB Telepay.
                                                    sBANK_BranchNo = CStr(oFilesetup.EnumBank_ID)

                                                    ' Without EDIFormat the EDI ident stays empty,
                                                    ' because it is cleared after each evaluation.
                                                    If oFilesetup.EDIFormat = True Then
                                                        sIDENT_EDI = Trim$(oFilesetup.Version)
                                                    End If

                                                    ' KID runs always use FileNameOut2 and Autogiro runs
                                                    ' FileNameOut3. Otherwise the status code, or
                                                    ' failing that the input file number, chooses: 1
                                                    ' picks Out1, 2 picks Out2, and 3 or status 0 picks
                                                    ' Out3.
                                                    If bJustKIDTransactions Then
                                                        sOutputFilename = oFilesetup.FileNameOut2
                                                    ElseIf bJustAutogiroTransactions Then
                                                        sOutputFilename = oFilesetup.FileNameOut3
                                                    Else
                                                        ' Use different output files, depending on statuscode
                                                        If sStatusCode = "" Then
                                                            ' For any other number sOutputFilename keeps
                                                            ' whatever it held before, since it is not cleared
                                                            ' between groups.
                                                            Select Case iVB_FilenameInNo
                                                                ' Input file 1 takes FileNameOut1.
                                                                Case 1
                                                                    sOutputFilename = oFilesetup.FileNameOut1
                                                                    ' Format 1032 falls back to FileNameOut2 when
                                                                    ' FileNameOut1 is empty.
                                                                    If vb_Utils.EmptyString(sOutputFilename) And oFilesetup.Enum_ID = 1032 Then
                                                                        ' Example: a 1032 setup with an empty FileNameOut1
                                                                        ' and input file 1 writes to FileNameOut2.
                                                                        sOutputFilename = oFilesetup.FileNameOut2
                                                                    End If
                                                                Case 2
                                                                    sOutputFilename = oFilesetup.FileNameOut2
                                                                Case 3
                                                                    sOutputFilename = oFilesetup.FileNameOut3
                                                            End Select
                                                        Else
                                                            ' Val reads "02" as 2 and "03" as 3. Text with no
                                                            ' leading digits reads as 0 and takes FileNameOut3.
                                                            Select Case Val(sStatusCode)
                                                                Case 1
                                                                    sOutputFilename = oFilesetup.FileNameOut1
                                                                Case 2
                                                                    sOutputFilename = oFilesetup.FileNameOut2
                                                                Case 3
                                                                    sOutputFilename = oFilesetup.FileNameOut3
                                                                Case 0
                                                                    sOutputFilename = oFilesetup.FileNameOut3
                                                                ' Any value outside 0 to 3 keeps the previous name,
                                                                ' because sOutputFilename is not cleared.
                                                                Case Else

                                                            End Select
                                                        End If
                                                    End If

                                                    'Add the paymentmethod to the filename
                                                    If bNewOutputFile And oPayment.ExtraD1 <> "TP+" Then
                                                        ' Without a dot, the pay type is appended at the end
                                                        ' instead.
                                                        iSeparatorStart = CShort(InStrRev(sOutputFilename, "."))
                                                        If iSeparatorStart > 0 Then
                                                            ' A name that already contains the pay type, in any
                                                            ' case, is left alone.
                                                            If InStr(UCase(sOutputFilename), UCase(sDnBNORTBIPayType)) = 0 Then
                                                                ' Example: "lonn.txt" with SAL has its last dot at
                                                                ' 5, so "lonn" & "SAL" & ".txt" gives "lonnSAL.txt".
                                                                sOutputFilename = Left$(sOutputFilename, iSeparatorStart - 1) & sDnBNORTBIPayType & Mid$(sOutputFilename, iSeparatorStart)
                                                            End If
                                                            ' For ACH under these specials, everything after the
                                                            ' first dot is replaced by "nacha". Example:
                                                            ' "lonnACH.txt" becomes "lonnACH.nacha".
                                                            If (oBabelFiles.Item(1).Special = "SOLVETRO_LONN" Or oBabelFiles.Item(1).Special = "SOLVETRO_SG_LONN" Or InStr(oBabelFiles.Item(1).Special, "TELEPAY_ISO20022") > 0) And sDnBNORTBIPayType = "ACH" Then
                                                                sOutputFilename = Left$(sOutputFilename, InStr(sOutputFilename, ".")) & "nacha"
                                                                ' Storing ACH as the old pay type means the next ACH
                                                                ' payment no longer sets bNewOutputFile on the
                                                                ' pay-type-split path.
                                                                sOldDnBNORTBIPayType = sDnBNORTBIPayType
                                                            ElseIf (oBabelFiles.Item(1).Special = "SOLVETRO_LONN" Or oBabelFiles.Item(1).Special = "NHSTXML_LONN") _
                                                                And oPayment.VoucherType = "OCB" Then
                                                                ' For OCB vouchers the first dot, the character
                                                                ' before it and everything after are dropped, and
                                                                ' "RENLENEX.txt" is appended.
                                                                sOutputFilename = Left$(sOutputFilename, InStr(sOutputFilename, ".") - 2) & "RENLENEX.txt"
                                                                ' Stores the current pay type, as in the ACH case.
                                                                sOldDnBNORTBIPayType = sDnBNORTBIPayType
                                                            End If
                                                        Else
                                                            If InStr(UCase(sOutputFilename), UCase(sDnBNORTBIPayType)) = 0 Then
                                                                ' This matches the last-three-characters test in the
                                                                ' reuse search.
                                                                sOutputFilename = sOutputFilename & sDnBNORTBIPayType
                                                            End If
                                                        End If

                                                    End If

                                                    'If this outputfile should be deleted before a new output file is generated
                                                    If oFilesetup.RemoveOldOut Then
                                                        ' The name is taken before *, %, ! and the client
                                                        ' placeholders are replaced, so row 17 holds the raw
                                                        ' template.
                                                        RemoveOldOutputFile = sOutputFilename
                                                    Else
                                                        RemoveOldOutputFile = ""
                                                    End If

                                                    ' If replace some parts of the filename take place
                                                    If InStr(sOutputFilename, "*") <> 0 Then
                                                        ' The * replacement is handed the imported file's
                                                        ' name.
                                                        sOutputFilename = ReplaceAsterix(sOutputFilename, oBabelFile.FilenameIn)
                                                    End If

                                                    ' Check for datechange
                                                    ' ---------------------
                                                    If Len(sOutputFilename) - Len(Replace(sOutputFilename, "%", "")) > 1 Then
                                                        ' A single % is left as it is. Two or more make
                                                        ' ReplaceDateTimeStamp rewrite the name. Example:
                                                        ' "ut%X%.txt" has 2.
                                                        sOutputFilename = vb_Utils.ReplaceDateTimeStamp(sOutputFilename, True)
                                                    End If

                                                    'Replace ! with the number taken from the filename of the imported file
                                                    If Not vb_Utils.EmptyString(sOutputFilename) Then
                                                        ' The ! count is the length difference after every !
                                                        ' is removed.
                                                        If Len(sOutputFilename) - Len(Replace(sOutputFilename, "!", "")) > 0 Then
                                                            ' The length test keeps Substring(0, 4) in range.
                                                            ' Names of four characters or fewer keep their !
                                                            ' characters.
                                                            If sOutputFilename.Length > 4 Then
                                                                ' Names starting with "DSN=" are connection strings,
                                                                ' not file names, and keep their ! characters.
                                                                If sOutputFilename.Substring(0, 4) <> "DSN=" Then 'only if file has a name
                                                                    Dim nCount As Integer = 0
                                                                    Dim nFrom1 As Integer = 0
                                                                    Dim nCount2 As Integer = 0

                                                                    Dim sFound As String = ""
                                                                    Dim sOrigInName As String = ""

                                                                    ' Example: output "ret!!!.txt" and input
                                                                    ' "inn042.dat" give nCount 3, nFrom1 7 and nCount2
                                                                    ' 7. sFound is Mid(input, 4, 3) = "042", and the
                                                                    ' result is "ret" & "042" & ".txt" = "ret042.txt".
                                                                    nCount = Len(sOutputFilename) - Len(Replace(sOutputFilename, "!", ""))
                                                                    ' get the number from InFilename
                                                                    nFrom1 = InStrRev(sOutputFilename, ".")

                                                                    ' The digits come from the imported file's name,
                                                                    ' right before its last dot.
                                                                    sOrigInName = oBabelFile.FilenameIn
                                                                    nCount2 = InStrRev(sOrigInName, ".")
                                                                    sFound = Mid$(sOrigInName, nCount2 - nCount, nCount)
                                                                    ' The ! characters must form one run that ends just
                                                                    ' before the output's last dot, because the cut
                                                                    ' counts back nCount characters from that dot.
                                                                    sOutputFilename = Left(sOutputFilename, nFrom1 - nCount - 1) & sFound & Mid(sOutputFilename, nFrom1)
                                                                End If
                                                            End If
                                                        End If
                                                    End If


                                                    ' § stands for the client number, £ for the client
                                                    ' name and # for the account. Any of them makes this
                                                    ' a split-on-client file and needs a client from
                                                    ' this setup. Only one kind is replaced per name,
                                                    ' with § first, then #, then £.
                                                    If InStr(sOutputFilename, "§") <> 0 _
                                                    Or InStr(sOutputFilename, "£") <> 0 _
                                                    Or InStr(sOutputFilename, "#") <> 0 Then
                                                        'The client and account is not to be found in the babelfile,
                                                        'we have to look for the account in the profile
                                                        bSplitOnClient = True

                                                        ' Only clients attached to this output setup are
                                                        ' candidates.
                                                        For Each oClient In oFilesetup.Clients
                                                            ' After a client change the client is matched by
                                                            ' client number. Otherwise it is matched through the
                                                            ' account list. The first matching client is used.
                                                            If bClientFound Then
                                                                ' When the client is matched by number, no account
                                                                ' is checked, and sContractNo stays empty from the
                                                                ' last reset.
                                                                If sClientNo = oClient.ClientNo Then
                                                                    bMatchFound = True
                                                                End If
                                                            Else
                                                                For Each oAccount In oClient.Accounts
                                                                    ' The first account equal to the payment's account
                                                                    ' supplies the contract number for row 12.
                                                                    If sI_Account = oAccount.Account Or bClientFound Then
                                                                        bMatchFound = True
                                                                        sContractNo = oAccount.ContractNo
                                                                        Exit For
                                                                    End If
                                                                Next
                                                            End If

                                                            If bMatchFound Then

                                                                'Replace § with Clientno
                                                                If InStr(sOutputFilename, "§") <> 0 Then
                                                                    ' When the payment's own reference has "&?", the
                                                                    ' trimmed text after it goes into the name instead
                                                                    ' of the client number. Example: "X&?77" gives "77".
                                                                    If InStr(oPayment.REF_Own, "&?") > 0 Then
                                                                        sOutputFilename = NewFilename(sOutputFilename, Trim(Mid(oPayment.REF_Own, InStr(oPayment.REF_Own, "&?") + 2)))
                                                                    Else
                                                                        ' Without "&?" the profile client's number fills §.
                                                                        sOutputFilename = NewFilename(sOutputFilename, oClient.ClientNo)
                                                                    End If
                                                                ElseIf InStr(sOutputFilename, "#") <> 0 Then
                                                                    'Replace # with accountno.
                                                                    bAccountInFilename = True
                                                                    ' The trimmed payment account replaces every #. The
                                                                    ' flag set here makes later split-on-client reuse
                                                                    ' tests compare accounts too.
                                                                    sOutputFilename = Replace(sOutputFilename, "#", sI_Account.Trim())
                                                                Else
                                                                    'Replace £ with clientname/companyname
                                                                    sOutputFilename = Replace(sOutputFilename, "£", oClient.Name.Trim())
                                                                End If

                                                                bMatchFound = True

                                                                ' KID runs use format 996, except client F14080
                                                                ' under SOLVETRO_INNBETALINGER, which gets 1047.
                                                                ' Autogiro runs use 2.
                                                                If bJustKIDTransactions Then
                                                                    ' KID runs ignore the setup's own format.
                                                                    iFilesetupOut = 996

                                                                    ' Special is compared in upper case here.
                                                                    If oBabelFiles.Item(1).Special.ToUpper = "SOLVETRO_INNBETALINGER" Then
                                                                        If oClient.ClientNo = "F14080" Then
                                                                            iFilesetupOut = 1047
                                                                        End If
                                                                    End If
                                                                ElseIf bJustAutogiroTransactions Then
                                                                    iFilesetupOut = 2
                                                                Else
                                                                    ' Normal runs start from the setup's format, which
                                                                    ' the mapping below may still change.
                                                                    iFilesetupOut = oFilesetup.Enum_ID

                                                                    ' Format 1099 becomes 1064 for input file 1. Formats
                                                                    ' 1064, 1080, 1097, 1101 and 1099 become 1070 for
                                                                    ' input file 2.
                                                                    If iFilesetupOut = 1099 Then
                                                                        bMatchFound = True
                                                                        If iVB_FilenameInNo = 1 Then
                                                                            iFilesetupOut = 1064
                                                                        End If
                                                                    End If

                                                                    ' Example: 1099 on input file 1 becomes 1064 above
                                                                    ' and stays 1064 here. On input file 2 it stays 1099
                                                                    ' above and becomes 1070 here.
                                                                    If iFilesetupOut = 1064 Or iFilesetupOut = 1080 _
                                                                    Or iFilesetupOut = 1097 Or iFilesetupOut = 1101 _
                                                                    Or iFilesetupOut = 1099 Then
                                                                        bMatchFound = True
                                                                        If iVB_FilenameInNo = 2 Then
                                                                            iFilesetupOut = 1070
                                                                        End If
                                                                    End If

                                                                End If

                                                                ' The overwrite and warn flags come from the setup
                                                                ' in which the client was found.
                                                                bDeleteOldFile = oFilesetup.OverWriteOut
                                                                bWarningOldfile = oFilesetup.WarningOut

                                                                ' From here the profile client's number, name,
                                                                ' company number (except for SEB integrators) and
                                                                ' division replace the values taken from the payment
                                                                ' and setup.
                                                                sClientNo = oClient.ClientNo
                                                                ' sClientName is not cleared after the evaluation,
                                                                ' so the next group without a match still sees this
                                                                ' name.
                                                                sClientName = Trim$(oClient.Name)
                                                                ' SEB integrators keep the profile or setup company
                                                                ' number.
                                                                If Not Trim$(oClient.CompNo) = "" Then
                                                                    If Not bIsThisSEBIntegrator Then
                                                                        sCompNo = oClient.CompNo
                                                                    End If
                                                                End If

                                                                ' An empty client division keeps the setup's
                                                                ' division.
                                                                If oClient.Division <> "" Then
                                                                    sDivision = oClient.Division
                                                                End If
                                                                ' The first matching client ends the client loop.
                                                                Exit For
                                                            End If
                                                        Next oClient

                                                        ' Without a matching client, setups other than 1064,
                                                        ' 1089, 1090, 1091 and 1092 stop the whole run. A
                                                        ' warning is shown unless the file is
                                                        ' ALRETIX_RETUR, iPelnoVikCancel is set to -1 and
                                                        ' the columns built so far are returned, skipping
                                                        ' the post-processing below.
                                                        If Not bMatchFound Then
                                                            'No match in Profile for clientno etc.
                                                            aBeneName(0) = sI_Account
                                                            ' This test reads the setup's Enum_ID, not the KID
                                                            ' or Autogiro format that may have been chosen
                                                            ' earlier.
                                                            If Not oFilesetup.Enum_ID = 1064 And Not oFilesetup.Enum_ID = 1090 And Not oFilesetup.Enum_ID = 1092 _
                                                                And Not oFilesetup.Enum_ID = 1089 And Not oFilesetup.Enum_ID = 1091 Then

                                                                If Not oBabelFile.Special = "ALRETIX_RETUR" Then
                                                                    ' With logging on, the warning also goes to oLog,
                                                                    ' using texts 60336 and 60334 from lrs_BBExe.LRS,
                                                                    ' the latter given the account, and 4 as the second
                                                                    ' argument.
                                                                    If bUseLogging Then
                                                                        oLog.Heading = "PelnoVik Warning: " & lrs_BBExe.LRS(60336)
                                                                        oLog.AddLogEvent(lrs_BBExe.LRS(60334, sI_Account), 4)
                                                                    End If
                                                                    If Not bSilent Then
                                                                        ' The message box waits for OK before the run is
                                                                        ' cancelled.
                                                                        MsgBox(lrs_BBExe.LRS(60334, sI_Account), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, lrs_BBExe.LRS(60336))
                                                                    End If
                                                                End If
                                                                ' iPelnoVikCancel is not a local, so the -1 stays
                                                                ' set after the return.
                                                                iPelnoVikCancel = -1
                                                                ' Returns the columns built so far, or Nothing if
                                                                ' there are none.
                                                                Return sOutputArray
                                                            End If

                                                            ' For the exempt formats a client is added to the
                                                            ' profile, and to its linked output setup when that
                                                            ' is a different setup. This is skipped for 1064,
                                                            ' 1090, the SG_REVISJON and SG_SALDO_6401 files and
                                                            ' ALRETIX_RETUR.
                                                            If iPelnoVikCancel > 0 Then
                                                                'Create a client in the profile to receive the transactions
                                                                If Not oFilesetup.Enum_ID = 1064 And Not oFilesetup.Enum_ID = 1090 Then
                                                                    ' These Specials get no new client, but the name
                                                                    ' substitution and the format assignment below still
                                                                    ' run.
                                                                    If oBabelFile.Special <> "SG_REVISJON_OPENITEMS" _
                                                                    And oBabelFile.Special <> "SG_REVISJON_SALDO" _
                                                                    And oBabelFile.Special <> "SG_SALDO_6401" _
                                                                    And oBabelFile.Special <> "ALRETIX_RETUR" Then
                                                                        ' UpdateProfileWithClient returns the profile, and
                                                                        ' because oProfile is ByRef the caller gets the
                                                                        ' updated one.
                                                                        oProfile = bb_utils.UpdateProfileWithClient(oProfile, oFilesetup, sClientNo, sClientName, aBeneName, "", "", "", "0", oFilesetup.FileSetupOut, True, -1, -1, -1, -1)

                                                                        ' The setup's FileSetupOut indexes FileSetups. When
                                                                        ' it points to a different setup, that setup also
                                                                        ' gets the client, with its own FileSetupOut and
                                                                        ' False in place of True.
                                                                        If Not oFilesetup.FileSetup_ID = oProfile.FileSetups(oFilesetup.FileSetupOut).FileSetup_ID Then
                                                                            oProfile = bb_utils.UpdateProfileWithClient(oProfile, oProfile.FileSetups(oFilesetup.FileSetupOut), sClientNo, sClientName, aBeneName, "", "", "", "0", oProfile.FileSetups(oFilesetup.FileSetupOut).FileSetupOut, False, -1, -1, -1, -1)
                                                                        End If
                                                                    End If
                                                                End If

                                                                If oBabelFile.Special <> "ALRETIX_RETUR" Then 'For Alretix_Retur the client usually is without name
                                                                    ' Here § takes the payment's client number, and £
                                                                    ' takes the last matched client name, which can be
                                                                    ' empty or left over from an earlier group.
                                                                    If InStr(sOutputFilename, "§") <> 0 Then
                                                                        sOutputFilename = NewFilename(sOutputFilename, sClientNo)
                                                                    Else
                                                                        sOutputFilename = Replace(sOutputFilename, "£", sClientName)
                                                                    End If
                                                                End If
                                                                ' The exempt path uses the setup's own format even
                                                                ' in KID and Autogiro runs.
                                                                iFilesetupOut = oFilesetup.Enum_ID
                                                                bDeleteOldFile = oFilesetup.OverWriteOut
                                                                bWarningOldfile = oFilesetup.WarningOut
                                                                ' Setting a match ends the setup search at this
                                                                ' setup.
                                                                bMatchFound = True
                                                            End If
                                                        End If
                                                    Else

                                                        ' Without placeholders, format 15 maps each new pay
                                                        ' type to its own output format. ACH maps to 57 only
                                                        ' for US accounts.
                                                        If bNewOutputFile And oPayment.ExtraD1 <> "TP+" And oProfile.FileSetups(oPayment.VB_FilenameOut_ID).Enum_ID = 15 Then
                                                            ' Pay types that are not listed leave iFilesetupOut
                                                            ' at its earlier value.
                                                            Select Case sDnBNORTBIPayType
                                                                Case "FIK"
                                                                    iFilesetupOut = 1502
                                                                Case "GEN"
                                                                    iFilesetupOut = 1501
                                                                Case "ACH"
                                                                    If oPayment.I_CountryCode = "US" Then
                                                                        iFilesetupOut = 57
                                                                    Else
                                                                        iFilesetupOut = 1503
                                                                    End If
                                                                Case "SAL"
                                                                    iFilesetupOut = 1504
                                                                Case "REF"
                                                                    iFilesetupOut = 1505
                                                                ' All three LOCAL pay types share format 1506.
                                                                Case "LOCALLOW", "LOCALHIGH", "LOCALCHECK"
                                                                    iFilesetupOut = 1506
                                                                Case "CHECK"
                                                                    iFilesetupOut = 1501
                                                            End Select
                                                        ElseIf bNewOutputFile And bIsThisZENMETROIntegrator And oProfile.FileSetups(oPayment.VB_FilenameOut_ID).Enum_ID = 71 Then
                                                            ' ZENMETRO integrators on format 71 give only ACH a
                                                            ' format of its own. US ACH maps to 57, and
                                                            ' everything else stays 71.
                                                            Select Case sDnBNORTBIPayType
                                                                Case "ACH"
                                                                    If oPayment.I_CountryCode = "US" Then
                                                                        iFilesetupOut = 57
                                                                    Else
                                                                        iFilesetupOut = 71
                                                                    End If
                                                                Case Else
                                                                    iFilesetupOut = 71
                                                            End Select
                                                        Else
                                                            If bJustKIDTransactions Then
                                                                ' A KID run without placeholders picks 995 for
                                                                ' clients with country code SE and 996 otherwise. If
                                                                ' no client is found, iFilesetupOut keeps its
                                                                ' earlier value.
                                                                oClient = FindClient(oProfile, oBabelFile.VB_FileSetupID, oPayment.I_Account, oBabelFile.FilenameIn, oBabelFile.VB_FilenameInNo, True)
                                                                ' When FindClient finds no client, the format is not
                                                                ' changed here.
                                                                If Not oClient Is Nothing Then
                                                                    If oClient.CountryCode = "SE" Then
                                                                        iFilesetupOut = 995
                                                                    Else
                                                                        iFilesetupOut = 996
                                                                    End If
                                                                End If
                                                                ' Clearing oClient keeps the looked-up client out of
                                                                ' any later use of the variable.
                                                                oClient = Nothing
                                                            ElseIf bJustAutogiroTransactions Then
                                                                ' Autogiro runs without placeholders always use
                                                                ' format 2.
                                                                iFilesetupOut = 2
                                                            Else
                                                                ' Normal
                                                                iFilesetupOut = oFilesetup.Enum_ID

                                                                ' For ZENMETRO integrators and SOLVETRO_LONN, US ACH
                                                                ' payments take 57 and other ACH payments take 71,
                                                                ' whatever the setup's format.
                                                                If bIsThisZENMETROIntegrator Or oBabelFiles.Item(1).Special = "SOLVETRO_LONN" Then
                                                                    'Handle outputformat according to each paymentmethod
                                                                    If sDnBNORTBIPayType = "ACH" Then
                                                                        If oPayment.I_CountryCode = "US" Then
                                                                            iFilesetupOut = 57
                                                                        Else
                                                                            iFilesetupOut = 71
                                                                        End If
                                                                    End If
                                                                End If

                                                                ' This applies to every Special that starts with
                                                                ' SOLVETRO_ unless the payment's setup is format 88.
                                                                ' It tests the payment's own pay type rather than
                                                                ' the tracked one.
                                                                If Left$(oBabelFiles.Item(1).Special, 9) = "SOLVETRO_" And Not oProfile.FileSetups(oPayment.VB_FilenameOut_ID).Enum_ID = 88 Then
                                                                    If oPayment.DnBNORTBIPayType = "ACH" And oPayment.I_CountryCode = "US" Then
                                                                        iFilesetupOut = 57
                                                                    ElseIf oPayment.VoucherType = "OCB" And oPayment.I_CountryCode = "SG" Then
                                                                        ' OCB vouchers for SG accounts take 142.
                                                                        iFilesetupOut = 142
                                                                    End If
                                                                End If
                                                                ' NHSTXML_LONN shares only the SG OCB rule.
                                                                If oBabelFiles.Item(1).Special = "NHSTXML_LONN" Then
                                                                    If oPayment.VoucherType = "OCB" And oPayment.I_CountryCode = "SG" Then
                                                                        iFilesetupOut = 142
                                                                    End If
                                                                End If

                                                                ' 1099 becomes 1064 for input file 1. 1064, 1099 and
                                                                ' 1080 become 1070 for input file 2.
                                                                If iFilesetupOut = 1099 Then
                                                                    bMatchFound = True
                                                                    If iVB_FilenameInNo = 1 Then
                                                                        iFilesetupOut = 1064
                                                                    End If
                                                                End If

                                                                ' Unlike the client-match path, 1097 and 1101 are
                                                                ' not mapped here.
                                                                If iFilesetupOut = 1064 Or iFilesetupOut = 1099 Or iFilesetupOut = 1080 Then
                                                                    If iVB_FilenameInNo = 2 Then
                                                                        iFilesetupOut = 1070
                                                                    End If
                                                                End If

                                                            End If

                                                        End If

                                                        ' Without placeholders, every setup with the right
                                                        ' ID counts as a match.
                                                        bMatchFound = True
                                                        bDeleteOldFile = oFilesetup.OverWriteOut
                                                        bWarningOldfile = oFilesetup.WarningOut

                                                    End If

                                                    ' The first output setup with this ID that produces
                                                    ' a match ends the search.
                                                    If bMatchFound Then
                                                        ' Later setups with the same ID are not examined
                                                        ' once a match is found.
                                                        Exit For
                                                    End If
                                                End If
                                            Next

                                            ' iPelnoVikCancel below 1, including the -1 set
                                            ' above, returns the columns collected so far
                                            ' without post-processing.
                                            If iPelnoVikCancel < 1 Then
                                                ' A value of 0 also returns here.
                                                Return sOutputArray
                                            End If

                                            ' An entry needs a file name, except for formats 999
                                            ' and 123, which are written even with an empty
                                            ' name.
                                            If Not sOutputFilename = "" Or iFilesetupOut = 999 Or iFilesetupOut = 123 Then

                                                ' Formats 1064 and 1070 get no primary entry when
                                                ' their path contains "\K\", ignoring case. The
                                                ' secondary files below are still considered.
                                                If Not (iFilesetupOut = 1064 And InStr(UCase(sOutputFilename), "\K\") > 0) _
                                                And Not (iFilesetupOut = 1070 And InStr(UCase(sOutputFilename), "\K\") > 0) Then
                                                    'Resize the OutputArray
                                                    ReDim Preserve sOutputArray(19, iArrayPos)
                                                    ' ReDim Preserve can only grow the last dimension.
                                                    ' That is why files run along the second index and
                                                    ' the 20 fields along the first.
                                                    sOutputArray(0, iArrayPos) = Str(iVB_FilenameOut_ID)
                                                    ' A TBIO batch turns format 33 into 8 before row 1
                                                    ' is written, so the SEB Telepay test below no
                                                    ' longer sees 33.
                                                    If iFilesetupOut = 33 And oBatch.ThisIsTBIO Then
                                                        ' The format change applies to this primary entry.
                                                        ' The extra-file tests below then see 8.
                                                        iFilesetupOut = 8
                                                    End If
                                                    ' Str puts a leading space before positive formats.
                                                    ' Readers of row 1 use Val.
                                                    sOutputArray(1, iArrayPos) = Str(iFilesetupOut)
                                                    ' Format 60 makes the post-processing skip any
                                                    ' further split.
                                                    If iFilesetupOut = 60 Then
                                                        ' Setting this flag prevents any post-processing
                                                        ' split for the whole result, not just this column.
                                                        bIsThisRedEyeIntegrator = True
                                                    End If
                                                    ' Format 33 on bank ID 47006 sends the result
                                                    ' through PrepareExportSEB_Telepay afterwards.
                                                    If iFilesetupOut = 33 And sBANK_BranchNo = CStr(47006) Then
                                                        ' Like the format-60 flag, this acts on the whole
                                                        ' result.
                                                        bSEBTelepay = True
                                                    End If
                                                    ' This "True"/"False" text is what the reuse check
                                                    ' reads back from row 2.
                                                    sOutputArray(2, iArrayPos) = Trim$(Str(bSplitOnClient))
                                                    sOutputArray(3, iArrayPos) = sOutputFilename
                                                    If bAccountInFilename Then
                                                        ' Once bAccountInFilename is set, even columns whose
                                                        ' name has no # record the account.
                                                        sOutputArray(4, iArrayPos) = sI_Account
                                                    Else
                                                        sOutputArray(4, iArrayPos) = ""
                                                    End If
                                                    sOutputArray(5, iArrayPos) = sREF_Own
                                                    ' CStr writes "True" or "False".
                                                    sOutputArray(6, iArrayPos) = CStr(bDeleteOldFile)
                                                    sOutputArray(7, iArrayPos) = CStr(bWarningOldfile)
                                                    ' Str leaves a leading space, which the reuse test
                                                    ' reads back with Val(Trim$()).
                                                    sOutputArray(8, iArrayPos) = Str(iVB_FilenameInNo)
                                                    sOutputArray(9, iArrayPos) = sClientNo
                                                    sOutputArray(10, iArrayPos) = sCompNo
                                                    sOutputArray(11, iArrayPos) = sAdditionalNo
                                                    sOutputArray(12, iArrayPos) = sContractNo
                                                    sOutputArray(13, iArrayPos) = sDivision
                                                    ' Format 123 marks its primary entry "TBRI" and its
                                                    ' secondary entry "TBMI" in row 14.
                                                    If iFilesetupOut = 123 Then
                                                        ' This mark is written only into format 123's
                                                        ' primary entry.
                                                        sOutputArray(14, iArrayPos) = "TBRI"
                                                    Else
                                                        sOutputArray(14, iArrayPos) = sIDENT_EDI
                                                    End If
                                                    ' Row 16 is skipped and is never written for any
                                                    ' column.
                                                    sOutputArray(15, iArrayPos) = sStatusCode
                                                    ' Row 17 holds the raw template when RemoveOldOut is
                                                    ' set, and is empty otherwise.
                                                    sOutputArray(17, iArrayPos) = RemoveOldOutputFile
                                                    sOutputArray(18, iArrayPos) = sBANK_BranchNo
                                                    sOutputArray(19, iArrayPos) = "True"
                                                    ' iArrayPos now equals the number of columns
                                                    ' written.
                                                    iArrayPos = iArrayPos + 1
                                                End If

                                                'Formats which also need separate files for FileNameOut2 and FileNameOut3
                                                If iFilesetupOut = 12 Or iFilesetupOut = 2 Or iFilesetupOut = 1014 _
                                                Or iFilesetupOut = 1022 Or iFilesetupOut = 1061 Or iFilesetupOut = 1064 _
                                                Or iFilesetupOut = 1090 Or iFilesetupOut = 1080 Or iFilesetupOut = 1092 _
                                                Or oBabelFile.Special = "SG_SALDO_6401" Or oBabelFile.Special = "TORVILOR" _
                                                Or oBabelFile.Special = "LORVEREN" Or oBabelFile.Special = "TELNOFEN" _
                                                Or oBabelFile.Special = "ZENMETOR_SE" _
                                                Or iFilesetupOut = 64 _
                                                Or iFilesetupOut = 123 Then
                                                    ' When KID transactions were already exported,
                                                    ' neither the FileNameOut2 nor the FileNameOut3
                                                    ' entry is added.
                                                    If Not bKIDTransactionsAlreadyExported Then
                                                        ' FileNameOut2 is used when it is set and differs
                                                        ' from the primary name, or always for
                                                        ' QUANERIA_LEASING. Only one placeholder kind is
                                                        ' replaced, and apart from % the ! and * are left as
                                                        ' they are.
                                                        If Len(oFilesetup.FileNameOut2) > 0 _
                                                        And (oFilesetup.FileNameOut2 <> sOutputFilename Or oBabelFile.Special = "QUANERIA_LEASING") Then
                                                            ' FileNameOut2 replaces only the first placeholder
                                                            ' kind found, in the order §, £, #. The primary name
                                                            ' uses the order §, #, £.
                                                            sFilenameOut2 = oFilesetup.FileNameOut2
                                                            If InStr(sFilenameOut2, "§") <> 0 Then
                                                                sFilenameOut2 = NewFilename(sFilenameOut2, sClientNo)
                                                            ElseIf InStr(sFilenameOut2, "£") <> 0 Then
                                                                sFilenameOut2 = Replace(sFilenameOut2, "£", sClientName)
                                                            ElseIf InStr(sFilenameOut2, "#") <> 0 Then
                                                                ' The account is not trimmed here, unlike in the
                                                                ' primary name.
                                                                sFilenameOut2 = Replace(sFilenameOut2, "#", sI_Account)
                                                            Else
                                                                'do nothing
                                                            End If
                                                            ' Check for datechange
                                                            ' ---------------------
                                                            If Len(sFilenameOut2) - Len(Replace(sFilenameOut2, "%", "")) > 1 Then
                                                                ' As for the primary name, two or more % characters
                                                                ' trigger the date-time replacement.
                                                                sFilenameOut2 = vb_Utils.ReplaceDateTimeStamp(sFilenameOut2, True)
                                                            End If

                                                            'Return the correct filesetup_id (filesetupout)
                                                            iFilesetupOut2 = 996
                                                            ' Example: a primary 1064 or 1080 gets a 1070 second
                                                            ' file, and a 1090 gets 993.
                                                            If iFilesetupOut = 1064 Or iFilesetupOut = 1080 Then
                                                                iFilesetupOut2 = 1070
                                                            ElseIf iFilesetupOut = 1090 Or oBabelFile.Special = "SG_SALDO_6401" Then
                                                                iFilesetupOut2 = 993
                                                            ElseIf iFilesetupOut = 1092 Then
                                                                iFilesetupOut2 = 1510
                                                            ElseIf iFilesetupOut = 64 Then
                                                                iFilesetupOut2 = 905
                                                            ElseIf iFilesetupOut = 3 And oBabelFile.Special = "TORVILOR" Then
                                                                ' TORVILOR maps format 3 to 2. Format 3 reaches this
                                                                ' block only through the TORVILOR Special.
                                                                iFilesetupOut2 = 2
                                                            ElseIf oBabelFile.Special = "TELNOFEN" Then
                                                                iFilesetupOut2 = 996
                                                            ElseIf oBabelFile.Special = "LORVEREN" Then
                                                                iFilesetupOut2 = 1132
                                                            ElseIf iFilesetupOut = 123 Then
                                                                ' Format 123 keeps 123 for its second file.
                                                                iFilesetupOut2 = 123
                                                            End If

                                                        ElseIf oBabelFile.Special = "ZENMETOR_SE" Then
                                                            ' ZENMETOR_SE writes a second file in format 10,
                                                            ' named as the primary file with "Sverige" appended,
                                                            ' when FileNameOut2 is empty or equal to the primary
                                                            ' name.
                                                            iFilesetupOut2 = 10
                                                            sFilenameOut2 = sOutputFilename & "Sverige"
                                                        Else

                                                        End If
                                                        ' A 1070 secondary file whose path contains "\F\",
                                                        ' ignoring case, is not written.
                                                        If Not (iFilesetupOut2 = 1070 And InStr(UCase(sFilenameOut2), "\F\") > 0) Then
                                                            ' An empty name, including the case where no
                                                            ' FileNameOut2 applied, adds no column.
                                                            If Not vb_Utils.EmptyString(sFilenameOut2) Then
                                                                'Resize the OutputArray
                                                                ReDim Preserve sOutputArray(19, iArrayPos)
                                                                ' The second entry copies every key of the primary
                                                                ' entry except the name, the format and row 14.
                                                                sOutputArray(0, iArrayPos) = Str(iVB_FilenameOut_ID)
                                                                sOutputArray(1, iArrayPos) = Str(iFilesetupOut2)
                                                                sOutputArray(2, iArrayPos) = Trim$(Str(bSplitOnClient))
                                                                sOutputArray(3, iArrayPos) = sFilenameOut2
                                                                If bAccountInFilename Then
                                                                    sOutputArray(4, iArrayPos) = sI_Account
                                                                Else
                                                                    sOutputArray(4, iArrayPos) = ""
                                                                End If
                                                                sOutputArray(5, iArrayPos) = sREF_Own
                                                                sOutputArray(6, iArrayPos) = CStr(bDeleteOldFile)
                                                                sOutputArray(7, iArrayPos) = CStr(bWarningOldfile)
                                                                sOutputArray(8, iArrayPos) = Str(iVB_FilenameInNo)
                                                                sOutputArray(9, iArrayPos) = sClientNo
                                                                sOutputArray(10, iArrayPos) = sCompNo
                                                                sOutputArray(11, iArrayPos) = sAdditionalNo
                                                                sOutputArray(12, iArrayPos) = sContractNo
                                                                sOutputArray(13, iArrayPos) = sDivision
                                                                If iFilesetupOut = 123 Then
                                                                    sOutputArray(14, iArrayPos) = "TBMI"
                                                                Else
                                                                    sOutputArray(14, iArrayPos) = sIDENT_EDI
                                                                End If
                                                                sOutputArray(15, iArrayPos) = sStatusCode
                                                                sOutputArray(17, iArrayPos) = RemoveOldOutputFile
                                                                sOutputArray(18, iArrayPos) = sBANK_BranchNo
                                                                sOutputArray(19, iArrayPos) = "True"
                                                                iArrayPos = iArrayPos + 1
                                                            End If
                                                        End If

                                                        ' The FileNameOut3 format is 901 for 1061, 994 for
                                                        ' 1090 or SG_SALDO_6401, 906 for 64 and 2 otherwise.
                                                        If Len(oFilesetup.FileNameOut3) > 0 And oFilesetup.FileNameOut3 <> sOutputFilename Then
                                                            ' Uses the same placeholder order as FileNameOut2.
                                                            sFilenameOut3 = oFilesetup.FileNameOut3
                                                            If InStr(sFilenameOut3, "§") <> 0 Then
                                                                sFilenameOut3 = NewFilename(sFilenameOut3, sClientNo)
                                                            ElseIf InStr(sFilenameOut3, "£") <> 0 Then
                                                                sFilenameOut3 = Replace(sFilenameOut3, "£", sClientName)
                                                            ElseIf InStr(sFilenameOut3, "#") <> 0 Then
                                                                sFilenameOut3 = Replace(sFilenameOut3, "#", sI_Account)
                                                            Else
                                                                'do nothing
                                                            End If

                                                            ' Check for datechange
                                                            ' ---------------------
                                                            If Len(sFilenameOut3) - Len(Replace(sFilenameOut3, "%", "")) > 1 Then
                                                                sFilenameOut3 = vb_Utils.ReplaceDateTimeStamp(sFilenameOut3, True)
                                                            End If

                                                            'Return the correct filesetup_id (filesetupout)
                                                            If iFilesetupOut = 1061 Then
                                                                ' BRAutogiro KID
                                                                iFilesetupOut2 = 901
                                                            ElseIf iFilesetupOut = 1090 Or oBabelFile.Special = "SG_SALDO_6401" Then
                                                                ' A 1090 setup or an SG_SALDO_6401 file takes 994
                                                                ' for its third file.
                                                                iFilesetupOut2 = 994
                                                            ElseIf iFilesetupOut = 64 Then
                                                                iFilesetupOut2 = 906
                                                            Else
                                                                ' Any other format, including 123, writes its third
                                                                ' file as format 2.
                                                                iFilesetupOut2 = 2
                                                            End If

                                                        Else
                                                            'DO nothing

                                                        End If

                                                        ' save outputarray
                                                        If sFilenameOut3 <> "" Then
                                                            'Resize the OutputArray
                                                            ReDim Preserve sOutputArray(19, iArrayPos)
                                                            ' The third entry is added whenever sFilenameOut3
                                                            ' was set above, that is, when FileNameOut3 is set
                                                            ' and differs from the primary name.
                                                            sOutputArray(0, iArrayPos) = Str(iVB_FilenameOut_ID)
                                                            sOutputArray(1, iArrayPos) = Str(iFilesetupOut2)
                                                            sOutputArray(2, iArrayPos) = Trim$(Str(bSplitOnClient))
                                                            ' SG_SALDO_6401 writes its third file under the
                                                            ' primary name with ".TAB" changed to ".DAT" instead
                                                            ' of FileNameOut3. Replace is case-sensitive here.
                                                            If oBabelFile.Special = "SG_SALDO_6401" Then
                                                                ' Example: "SALDO.TAB" becomes "SALDO.DAT", while a
                                                                ' name with ".tab" in lower case is left unchanged.
                                                                sOutputArray(3, iArrayPos) = Replace(sOutputFilename, ".TAB", ".DAT")
                                                            Else
                                                                sOutputArray(3, iArrayPos) = sFilenameOut3
                                                            End If
                                                            If bAccountInFilename Then
                                                                sOutputArray(4, iArrayPos) = sI_Account
                                                            Else
                                                                sOutputArray(4, iArrayPos) = ""
                                                            End If
                                                            sOutputArray(5, iArrayPos) = sREF_Own
                                                            sOutputArray(6, iArrayPos) = CStr(bDeleteOldFile)
                                                            sOutputArray(7, iArrayPos) = CStr(bWarningOldfile)
                                                            sOutputArray(8, iArrayPos) = Str(iVB_FilenameInNo)
                                                            sOutputArray(9, iArrayPos) = sClientNo
                                                            sOutputArray(10, iArrayPos) = sCompNo
                                                            sOutputArray(11, iArrayPos) = sAdditionalNo
                                                            sOutputArray(12, iArrayPos) = sContractNo
                                                            sOutputArray(13, iArrayPos) = sDivision
                                                            ' Unlike the primary and second entries, format 123
                                                            ' gets no TBRI or TBMI mark here.
                                                            sOutputArray(14, iArrayPos) = sIDENT_EDI
                                                            sOutputArray(15, iArrayPos) = sStatusCode
                                                            sOutputArray(17, iArrayPos) = RemoveOldOutputFile
                                                            sOutputArray(18, iArrayPos) = sBANK_BranchNo
                                                            sOutputArray(19, iArrayPos) = "True"
                                                            iArrayPos = iArrayPos + 1

                                                        End If

                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' This runs after every new-group evaluation, whether
                                        ' or not a column was added. The next payment is
                                        ' compared against this one, and the per-group values
                                        ' start empty again.
                                        iClientPos = 0
                                        ' The Old values now describe this group, so the next
                                        ' payment is compared with it.
                                        iOldVB_FilenameOut_ID = iVB_FilenameOut_ID
                                        sOldStatusCode = sStatusCode
                                        sOldI_Account = sI_Account
                                        sOldREF_Own = sREF_Own
                                        sOldClientno = sClientNo
                                        ' Back to True, so the next evaluation builds a column
                                        ' unless its search finds one to reuse.
                                        bPrepareAnotherFile = True
                                        bSplitOnClient = False
                                        bDeleteOldFile = False
                                        RemoveOldOutputFile = ""
                                        bWarningOldfile = False
                                        iOldVB_FilenameInNo = iVB_FilenameInNo
                                        ' Cleared so that a group without client or setup values
                                        ' does not inherit them from the previous group.
                                        sClientNo = ""
                                        sCompNo = ""
                                        sAdditionalNo = ""
                                        sDivision = ""
                                        sContractNo = ""
                                        sIDENT_EDI = ""
                                        sFilenameOut2 = ""
                                        sFilenameOut3 = ""
                                        ' Clearing the flag lets the next change of client number
                                        ' trigger a fresh evaluation.
                                        bClientFound = False
                                        bNewOutputFile = False
                                    End If

                                Next oPayment ' payment
                            Else
                                'The batch is not to be exported
                            End If
                        End If
                    Next oBatch 'batch
                    End If
                Next oBabelFile 'file

                ' Post-processing follows the first imported file's Special, compared in upper
                ' case. "GARTATRO UTBETALING" leaves the array as it is.
                If Not oBabelFiles Is Nothing Then
                    If oBabelFiles.Count > 0 Then
                        ' Only the first imported file's Special selects the routine. Each routine
                        ' receives the finished array and returns the one to use.
                        Select Case UCase(oBabelFiles.Item(1).Special)

                            Case "DRANONEX_RETURN"
                                sOutputArray = PrepareExportDranonexCamt054D(oProfile, oBabelFiles, sOutputArray)
                                bExportBatch = bExportBatch
                            Case "POWER_REFUND_SPAREBANK"
                                sOutputArray = PrepareExportPowerSparebank(oProfile, oBabelFiles, sOutputArray)
                            Case "SG FINANS"
                                sOutputArray = PrepareExportQuaneRia(oProfile, oBabelFiles, sOutputArray)
                            Case "TALROVO"
                                sOutputArray = PrepareExportTALROVO(oProfile, oBabelFiles, sOutputArray)
                                bExportBatch = bExportBatch
                            Case "BI"
                                sOutputArray = PrepareExportNorviraBI(oProfile, oBabelFiles, sOutputArray)
                            Case "SANTANDER"
                                sOutputArray = PrepareExportSantander(oProfile, oBabelFiles, sOutputArray)
                            Case "TORSATIA"
                                sOutputArray = PrepareExportTorsatia(oProfile, oBabelFiles, sOutputArray)
                            Case "NORLALIX"
                                sOutputArray = PrepareExportNORLALIX(oProfile, oBabelFiles, sOutputArray)
                            Case "ALRETIX_RETUR"
                                sOutputArray = PrepareExportALRETIXRetur(oProfile, oBabelFiles, sOutputArray)
                            Case "FIRST_SEC"
                                sOutputArray = PrepareExportFirst_Sec(oProfile, oBabelFiles, sOutputArray)
                            Case "GARDAVEX_AF"
                                sOutputArray = PrepareExportGardavex_AF(oProfile, oBabelFiles, sOutputArray)
                            Case "ZENNETRAUS"
                                sOutputArray = PrepareExportZenneTraUS(oProfile, oBabelFiles, sOutputArray)
                            Case "TELNOFEN"
                                sOutputArray = PrepareExportTelnoFen(oProfile, oBabelFiles, sOutputArray)
                            Case "DALNERIX"
                                sOutputArray = PrepareExportDalnerix(oProfile, oBabelFiles, sOutputArray)
                            Case "DORROREL_ISO20022"
                                sOutputArray = PrepareExportDorrorel_ISO20022(oProfile, oBabelFiles, sOutputArray)
                            Case "GARTATRO UTBETALING"
                                'No action here

                            Case "ENERGIKONTO_UTBET"
                                ' This routine receives only the array.
                                sOutputArray = PrepareExportEnergikonto_Utbet(sOutputArray)
                                bExportBatch = bExportBatch

                            Case Else
                                ' A format-60 entry anywhere in the array skips both SEB Telepay
                                ' and the DOIN routines.
                                If bIsThisRedEyeIntegrator Then
                                    'No further split
                                ElseIf bSEBTelepay Then
                                    ' SEB Telepay takes precedence over the format-based choice
                                    ' below.
                                    sOutputArray = PrepareExportSEB_Telepay(oProfile, oBabelFiles, sOutputArray)
                                Else
                                    ' Otherwise the format of the first column chooses. 1184
                                    ' and 1197 always use their Telepay routine, while 123
                                    ' does so only for GARTEVO_SIAN.
                                    If Not vb_Utils.Array_IsEmpty(sOutputArray) Then
                                        ' Only the first column's format is read.
                                        If Val(sOutputArray(1, 0)) = 1184 Then
                                            sOutputArray = PrepareExportTelepayDOIN(oProfile, oBabelFiles, sOutputArray, oBabelFiles.Item(1).Special)
                                        ElseIf Val(sOutputArray(1, 0)) = 123 Then
                                            If UCase(oBabelFiles.Item(1).Special) = "GARTEVO_SIAN" Then
                                                ' The Special is passed as the literal
                                                ' "GARTEVO_SIAN" rather than the file's own text,
                                                ' which can differ in case.
                                                sOutputArray = PrepareExportTelepayDOIN(oProfile, oBabelFiles, sOutputArray, "GARTEVO_SIAN")
                                            End If
                                        ElseIf Val(sOutputArray(1, 0)) = 1197 Then
                                            sOutputArray = PrepareExportTelepayDOINTBRITBMI(oProfile, oBabelFiles, sOutputArray, oBabelFiles.Item(1).Special)
                                        End If
                                    End If
                                End If

                        End Select
                    End If
                End If
            Else
                ' Within each setup the TreatSpecial test comes before the ID test. A
                ' CREMULSPLIT or EFAKTURASPLIT setup therefore wins if it appears first,
                ' whatever the import setup ID. If neither is found, iFilesetupOut stays 0.
                For Each oFilesetup In oProfile.FileSetups
                    ' A split setup ends the search at once, before its ID is checked.
                    If oFilesetup.TreatSpecial = "CREMULSPLIT" Or oFilesetup.TreatSpecial = "EFAKTURASPLIT" Then
                        iFilesetupOut = oFilesetup.FileSetupOut
                        Exit For
                    End If
                    If oFilesetup.FileSetup_ID = oBabelFiles.Item(1).VB_FileSetupID Then
                        ' Otherwise the import setup's FileSetupOut gives the output setup ID.
                        iFilesetupOut = oFilesetup.FileSetupOut
                        Exit For
                    End If
                Next

                For Each oFilesetup In oProfile.FileSetups
                    If oFilesetup.FileSetup_ID = iFilesetupOut Then
                        ' CREMULSPLIT ends the search at the first setup with this ID. The
                        ' other cases keep looping, so a later setup with the same ID would
                        ' overwrite the result.
                        If oBabelFiles.Item(1).Special = "CREMULSPLIT" Then
                            ' PrepareExportSplitCremul receives the profile and the matched setup,
                            ' not the imported files.
                            sOutputArray = PrepareExportSplitCremul(oProfile, oFilesetup)
                            Exit For
                        End If
                        If oBabelFiles.Item(1).Special = "EFAKTURASPLIT" Then
                            ' EFAKTURASPLIT keeps looping, so a later setup with the same ID
                            ' replaces this result.
                            sOutputArray = PrepareExportSpliteFaktura(oProfile, oFilesetup)
                        End If
                        If oBabelFiles.Item(1).ImportFormat = 99 Or oBabelFiles.Item(1).ImportFormat = 97 Then
                            ' Formats 99 and 97 also pass the imported files and the output setup
                            ' ID.
                            sOutputArray = PrepareExportGeneric(oProfile, oFilesetup, oBabelFiles, iFilesetupOut)
                        End If
                    End If
                Next
            End If
        End If

        ' Also returns Nothing when no file was imported or no column was ever added.
        PrepareExport = sOutputArray

    End Function

End Module
