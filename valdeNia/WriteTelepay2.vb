' Writes payment batches from a BabelFiles collection as fixed-width Telepay 2 records. Each
' record is built as a 320-character string by a WriteBETFORxx function and written as four
' 80-character lines by WriteLine_Renamed into the module-level text stream. WriteTelepay2File
' walks files, batches and payments. It opens each batch with BETFOR00, writes BETFOR01-04 for
' international or TBIO payments and BETFOR21 with BETFOR22 or BETFOR23 for the rest, and closes
' the batch with BETFOR99. Every record begins with an ApplicationHeader whose type code reads the
' shared flags bDomestic, bCurrentIsTBIO and bLastWasTBIO, so those flags must be set before each
' record is built. The running sequence number goes up with each written record, and is read from
' and stored back to a profile, a client entry or a database table.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Imports valdeNia.BabelFiles
Imports valdeNia.Profile
''' <summary>
''' Module-level state shared by every function below; as a Module, these fields keep their values
''' from one call of WriteTelepay2File to the next.
''' </summary>
Module WriteTelepay2
    ''' <summary>
    ''' oFs and oFile are opened by WriteTelepay2File and written to by WriteLine_Renamed; a file
    ''' split replaces oFile with a new stream, and the Finally block closes whichever stream is
    ''' open last.
    ''' </summary>
    Private oFs As Scripting.FileSystemObject
    Private oFile As Scripting.TextStream
    ''' <summary>
    ''' Last record built. When a batch ends early, its BETFOR99 stays here unwritten until a later
    ''' change of domestic type or the end of the run writes it.
    ''' </summary>
    Private sLine As String
    ''' <summary>
    ''' Company number padded to 11 digits, used by every record writer whenever sCompanyNo is
    ''' empty.
    ''' </summary>
    Private sI_EnterpriseNo As String
    ''' <summary>
    ''' Month and day (four characters) put into each application header; ApplicationHeader falls
    ''' back to today's month-day when it is blank.
    ''' </summary>
    Private sTransDate As String
    Private bDomestic As Boolean
    Private bCurrentIsTBIO As Boolean
    ''' <summary>
    ''' Used instead of bCurrentIsTBIO for BETFOR99 headers, because a BETFOR99 closes the group
    ''' just written rather than describing the current payment.
    ''' </summary>
    Private bLastWasTBIO As Boolean
    ''' <summary>
    ''' Supplies the default status: an empty status becomes 02 when true and 00 when false, in
    ''' ApplicationHeader and in the amount and serial fields of BETFOR21 and BETFOR23.
    ''' </summary>
    Private bFileFromBank As Boolean
    ''' <summary>
    ''' Set to the matched client's number during the PerClient sequence lookup.
    ''' </summary>
    Private sClientNumber As String
    ''' <summary>
    ''' Input file name, quoted in the error messages raised by the record writers.
    ''' </summary>
    Private sImportFilename As String
    ''' <summary>
    ''' Set to -1 by each BETFOR21, then to 1 or 0 after each BETFOR23 depending on whether that
    ''' record held a structured reference (Unique_Id or invoice number) or free text. WriteBETFOR23
    ''' raises 35042 when one payment mixes the two, and the invoice loop leaves after one BETFOR23
    ''' unless the value is 0.
    ''' </summary>
    Private iStructuredPayment As Short
    Private iNoOfBETFOR22_23 As Integer 'To check if BETFOR22 and BETFOR23 is exceeded in file
    ''' <summary>
    ''' Free-text lines written in BETFOR23 records since the last BETFOR21; more than 25 on a
    ''' status 00 invoice raises 35045 when a profile is in use.
    ''' </summary>
    Private iNoOfTextLinesInBETFOR23 As Short
    ''' <summary>
    ''' Counts records for the file-split check. It is reset only when a split happens, not at the
    ''' start of each call.
    ''' </summary>
    Private lNoOfRecordsInFile As Integer
    ''' <summary>
    ''' Result of the integrator check made at the start of each run. When true, sequence numbers
    ''' are read from and saved to the database per batch, the domestic flags follow their own rule,
    ''' and BETFOR99 carries a different version tag.
    ''' </summary>
    Private bVismaIntegrator As Boolean
    ''' <summary>
    ''' Running application-header counter: a first-line header resets it to 1, every other header
    ''' increments it, and the +1 and -1 calls move it without output when a BETFOR99 is held back
    ''' or released.
    ''' </summary>
    Private gb As Double

    ''' <summary>
    ''' Writes every unexported payment routed to iFormat_ID into sFilenameOut and marks each
    ''' written payment Exported; with bMultiFiles a payment must also match sClientNo and the
    ''' own-reference part after &amp;?. ByRef outputs: nSequenceNumberEnd receives the next free
    ''' sequence number, and SurroundWith0099, sCompanyNo and nSequenceNumberStart may be changed
    ''' for the caller. Profiles whose counters changed are flagged with change statuses. The
    ''' function returns True when it completes, and any failure is rethrown as a PaymentException.
    ''' </summary>
    Function WriteTelepay2File(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String, ByRef iFilenameInNo As Short, ByRef sCompanyNo As String, ByRef sBranch As String, ByRef sVersion As String, ByRef SurroundWith0099 As Boolean, ByRef bUnix As Boolean, ByRef nSequenceNumberStart As Double, ByRef nSequenceNumberEnd As Double, ByRef sClientNo As String, ByRef sSpecial As String, ByRef eBank As BabelFiles.Bank, Optional ByVal oExternalUpdateConnection As valdeNia.DAL = Nothing, Optional ByVal oExternalReadConnection As valdeNia.DAL = Nothing) As Boolean

        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oClient As valdeNia.Client
        Dim oAccount As Account
        Dim oInvoice As Invoice
        Dim oMassPayment As Payment
        Dim oMassInvoice As Invoice
        Dim sNBCode As String
        Dim sNBText As String
        Dim bNewBatch As Boolean
        Dim bLastbatch As Boolean
        Dim bNewPayType As Boolean
        ' Serial number of invoice lines within the current payment or mass group. It is reset
        ' when a new payment record starts and is passed to the invoice writers.
        Dim iSerialNo As Double
        Dim iPaymentNo As Integer
        Dim sOldI_Account As String
        Dim iCount As Integer
        Dim sOwnRefBbseg3 As String
        Dim bFileStarted As Boolean = False
        Dim bPrematureEndOfBatch As Boolean
        Dim nAmount As Double 'Used with mass payments - sum of the invoices
        ' Payment_ID of the open mass group; a different id starts a new BETFOR21.
        Dim sLastREF_Bank1 As String
        Dim bNoExportOfPayment As Boolean
        Dim bAccountOK As Boolean
        Dim bBatchOK As Boolean
        Dim nSequenceNoTotal As Double
        Dim bWriteJUBackToStartPos As Boolean
        ' Records written since the last BETFOR00, counted by WriteLine_Renamed. It gives the
        ' BETFOR99 record count and prevents closing a batch that holds only its BETFOR00.
        Dim nBETFORNumber As Double
        Dim bDelBatch As Boolean
        Dim iClientPosition As Double
        Dim bClientFound As Boolean
        ' BETFOR04 and BETFOR23 records since the last file split, checked against the 899 limit.
        Dim nNoOfBETFORInBatch As Double
        Dim bFromAccountingSystem As Boolean
        Dim iNoOfTelepayFiles As Short
        Dim bLastWasDomestic As Boolean
        ' True when the previous payment's last invoice took the mass (BETFOR22) branch; read by
        ' the file-split test and by the batch close.
        Dim bIsBetfor99Line As Boolean
        Dim bWritePaymentLine As Boolean
        Dim bEndOk As Boolean

        Try

            ' Checked once per run; WriteBETFOR99 also reads the module field.
            bVismaIntegrator = valdeNia.bb_utils.IsThisVismaIntegrator()

            oFs = New Scripting.FileSystemObject
            ' start the actual file here
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)
            nNoOfBETFORInBatch = 0
            ' Suffix for the next split file: the first split writes to sFilenameOut_2, the next
            ' to _3, and so on.
            iNoOfTelepayFiles = 2
            bAccountOK = False
            ' bNewBatch forces a BETFOR00 and a fresh sequence start for the first exported batch;
            ' after the first BETFOR00 it stays False for the rest of the run.
            bDelBatch = True
            bPrematureEndOfBatch = False
            bNewBatch = True
            ' Default start when no source below sets one. Every written record increments it, and
            ' it wraps from 9999 to 0.
            nSequenceNoTotal = 1


            For Each oBabelFile In oBabelFiles
                ' SurroundWith0099 is ByRef, so forcing it here also changes the caller's value.
                ' It makes every change of debit account close the open batch and open a new one.
                If sSpecial = "ØKONOMISERVICE" Then SurroundWith0099 = True
                ' Only BabelFiles read from the input file number the caller asked for are
                ' written.
                If oBabelFile.VB_FilenameInNo = iFilenameInNo Then

                    ' Check if the file has *any* payments.
                    ' If not, then we don't need to create the file !!!
                    ' Important, need to use same logic all places !!!

                    bAccountOK = False
                    ' A first pass looks for at least one payment that will be written, so headers
                    ' are produced only for files that have one. The same test is repeated per
                    ' batch and per payment below, and all three copies must stay identical.
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID And Not oPayment.Exported Then
                                If Not bMultiFiles Then
                                    bAccountOK = True
                                Else
                                    If oPayment.VB_ClientNo = sClientNo Or (sSpecial = "ALRETIX_RETUR" And oPayment.I_Account = sI_Account) Then
                                        If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                            ' Own-reference part after the first &?. For REF_Own
                                            ' ABC&?12, InStr gives 4 and Right takes 7-4-1 = 2
                                            ' characters, giving 12. Without &? the part is empty,
                                            ' which then matches only an empty sOwnRef.
                                            sOwnRefBbseg3 = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                        Else
                                            sOwnRefBbseg3 = ""
                                        End If
                                        If sOwnRefBbseg3 = sOwnRef Then
                                            bAccountOK = True
                                        End If
                                    End If
                                End If
                            End If
                            ' SOLVETRO_LONN never exports OCB payments to SG. This check runs after
                            ' the match above, so it can clear a match for the same payment.
                            If sSpecial = "SOLVETRO_LONN" And oPayment.VoucherType = "OCB" And oPayment.I_CountryCode = "SG" Then
                                bAccountOK = False
                            End If
                            ' Scanning stops at the first payment that qualifies.
                            If bAccountOK Then Exit For
                        Next oPayment
                        If bAccountOK Then Exit For
                    Next oBatch

                    If bAccountOK Then
                        bFileFromBank = oBabelFile.FileFromBank
                        sImportFilename = oBabelFile.FilenameIn

                        ' Second pass, per batch: a batch is written only when one of its own
                        ' payments passes the same test.
                        For Each oBatch In oBabelFile.Batches
                            bBatchOK = False
                            For Each oPayment In oBatch.Payments
                                If oPayment.VB_FilenameOut_ID = iFormat_ID And Not oPayment.Exported Then
                                    If Not bMultiFiles Then
                                        bBatchOK = True
                                    Else
                                        If oPayment.VB_ClientNo = sClientNo Or (sSpecial = "ALRETIX_RETUR" And oPayment.I_Account = sI_Account) Then
                                            If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                sOwnRefBbseg3 = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                            Else
                                                sOwnRefBbseg3 = ""
                                            End If
                                            If sOwnRefBbseg3 = sOwnRef Then
                                                bBatchOK = True
                                            End If
                                        End If
                                    End If
                                End If
                                If sSpecial = "SOLVETRO_LONN" And oPayment.VoucherType = "OCB" And oPayment.I_CountryCode = "SG" Then
                                    bBatchOK = False
                                End If
                                If bBatchOK Then Exit For
                            Next oPayment
                            ' oPayment here is the qualifying payment left by Exit For, so the
                            ' PayType tests below look at that payment, not at the batch's first
                            ' one.
                            If bBatchOK Then

                                'Now find out which sequencestart and end to be used.
                                If oBatch.VB_ProfileInUse Then
                                    ' bFromAccountingSystem is False only when the setup is marked
                                    ' FromAccountingSystem and ReturnMass is off. In that case M
                                    ' or S payments produce no BETFOR21 or BETFOR22 records, and
                                    ' the batch close changes accordingly.
                                    If oBatch.VB_Profile.FileSetups(iFormat_ID).FromAccountingSystem Then
                                        bFromAccountingSystem = oBatch.VB_Profile.FileSetups(iFormat_ID).ReturnMass
                                    Else
                                        bFromAccountingSystem = True
                                    End If
                                Else
                                    bFromAccountingSystem = True
                                End If
                                ' bDelBatch decides whether this batch opens with its own
                                ' BETFOR00. The first batch always does. Later batches do only
                                ' when the profile's KeepBatch is set or no profile is used; for
                                ' unsummed mass payments only the first batch gets one.
                                If Not bFromAccountingSystem And (oPayment.PayType = "M" Or oPayment.PayType = "S") Then
                                    If bNewBatch Then
                                        bDelBatch = True
                                    Else
                                        bDelBatch = False
                                    End If
                                Else
                                    If oBatch.VB_ProfileInUse Then
                                        If bNewBatch Or oBatch.VB_Profile.FileSetups(iFormat_ID).KeepBatch Then
                                            ' lag BETFOR00
                                            bDelBatch = True
                                        Else
                                            bDelBatch = False
                                        End If
                                    Else
                                        bDelBatch = True
                                    End If
                                End If
                                If oBatch.VB_ProfileInUse Then
                                    ' Sequence source, in order of precedence. Accounting-system
                                    ' setups (except GARDAVEX) restart the header counter, and of
                                    ' these only ALBELIO_OCRTP takes a number from the profile.
                                    ' Other profiles use SeqnoType. Without a profile the caller's
                                    ' nSequenceNumberStart + 1 is used.
                                    If oBatch.VB_Profile.FileSetups(iFormat_ID).FromAccountingSystem And sSpecial <> "GARDAVEX" Then
                                        ' bWriteJUBackToStartPos becomes the bFirstLine argument
                                        ' of WriteBETFOR00, which restarts the header counter gb
                                        ' at 1.
                                        bWriteJUBackToStartPos = True
                                        If sSpecial = "ALBELIO_OCRTP" Then
                                            If bDelBatch Then
                                                If bNewBatch Then
                                                    ' Next number after the one stored in the setup: a
                                                    ' stored 41 gives 42 for the first BETFOR00, and a
                                                    ' stored 9999 wraps to 0.
                                                    nSequenceNoTotal = oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal + 1
                                                    If nSequenceNoTotal > 9999 Then
                                                        nSequenceNoTotal = 0
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Else
                                        Select Case oBatch.VB_Profile.FileSetups(iFormat_ID).SeqnoType
                                            Case BabelFiles.SeqnoType.FromImportfile
                                                ' -1 means the batch carries no start number, so the
                                                ' running counter continues. While a previous
                                                ' BETFOR99 is still held back, one less than the
                                                ' file's number is used.
                                                If oBatch.SequenceNoStart <> -1 Then
                                                    nSequenceNoTotal = oBatch.SequenceNoStart
                                                    If bPrematureEndOfBatch Then
                                                        nSequenceNoTotal = nSequenceNoTotal - 1
                                                    End If
                                                End If

                                            Case BabelFiles.SeqnoType.PerFilesetup
                                                If bDelBatch Then
                                                    If bNewBatch Then
                                                        nSequenceNoTotal = oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal + 1
                                                        If sSpecial = "TALVOVIK" Then
                                                            ' TALVOVIK reads, and later stores, its counter in
                                                            ' file setup 2 whatever iFormat_ID is.
                                                            nSequenceNoTotal = oBatch.VB_Profile.FileSetups(2).SeqNoTotal + 1
                                                        End If
                                                        If nSequenceNoTotal > 9999 Then
                                                            nSequenceNoTotal = 0
                                                        End If
                                                    End If
                                                End If
                                            Case BabelFiles.SeqnoType.PerClient
                                                bClientFound = False
                                                ' ZENLAVIA matches clients on company number,
                                                ' trimmed on both sides, against the batch's
                                                ' enterprise number.
                                                If sSpecial = "ZENLAVIA" Then
                                                    For Each oClient In oBatch.VB_Profile.FileSetups(iFormat_ID).Clients
                                                        If Trim$(oClient.CompNo) = Trim(oBatch.I_EnterpriseNo) Then
                                                            nSequenceNoTotal = oClient.SeqNoTotal + 1
                                                            If nSequenceNoTotal > 9999 Then
                                                                nSequenceNoTotal = 0
                                                            End If
                                                            ' iClientPosition records which client entry
                                                            ' receives the updated counter after the batch; it
                                                            ' keeps its previous value when no client matches.
                                                            iClientPosition = oClient.Index
                                                            bClientFound = True
                                                            Exit For
                                                        End If
                                                    Next oClient
                                                Else
                                                    'Search to see if you find the accountno in any of the accounts.
                                                    For Each oClient In oBatch.VB_Profile.FileSetups(iFormat_ID).Clients
                                                        If sSpecial = "DALDERIO" Then
                                                            ' DALDERIO matches on the client number of the
                                                            ' batch's first payment. Other setups compare that
                                                            ' payment's debit account with each client account,
                                                            ' both raw and converted.
                                                            If oClient.ClientNo = oBatch.Payments.Item(1).VB_ClientNo Then
                                                                nSequenceNoTotal = oClient.SeqNoTotal + 1
                                                                If nSequenceNoTotal > 9999 Then
                                                                    nSequenceNoTotal = 0
                                                                End If
                                                                iClientPosition = oClient.Index
                                                                sClientNumber = oClient.ClientNo
                                                                bClientFound = True
                                                                Exit For
                                                            End If
                                                        Else
                                                            For Each oAccount In oClient.Accounts
                                                                ' An account matches either the stored account or
                                                                ' its trimmed converted form. Only the first payment
                                                                ' of the batch is checked.
                                                                If oAccount.Account = oBatch.Payments.Item(1).I_Account Or Trim$(oAccount.ConvertedAccount) = oBatch.Payments.Item(1).I_Account Then
                                                                    nSequenceNoTotal = oClient.SeqNoTotal + 1
                                                                    If nSequenceNoTotal > 9999 Then
                                                                        nSequenceNoTotal = 0
                                                                    End If
                                                                    iClientPosition = oClient.Index
                                                                    sClientNumber = oClient.ClientNo
                                                                    bClientFound = True
                                                                    Exit For
                                                                End If
                                                            Next oAccount
                                                        End If
                                                        If bClientFound Then
                                                            Exit For
                                                        End If
                                                    Next oClient
                                                End If
                                        End Select
                                    End If
                                Else
                                    ' Without a profile, the caller's start number is used once,
                                    ' for the first written batch; later batches continue from the
                                    ' running counter.
                                    If bNewBatch Then
                                        nSequenceNoTotal = nSequenceNumberStart + 1
                                        If nSequenceNoTotal > 9999 Then
                                            nSequenceNoTotal = 0
                                        End If
                                    End If
                                    bWriteJUBackToStartPos = True
                                End If

                                If bVismaIntegrator Or sSpecial = "RETURNPAYMENTS" Then
                                    If bVismaIntegrator Then
                                        ' In integrator mode the database value replaces every
                                        ' other source for each batch, and it is also written into
                                        ' the ByRef nSequenceNumberStart. A missing row returns
                                        ' -1, so the counter starts at 0.
                                        nSequenceNumberStart = Visma_RetrieveSequenceNumber(oExternalReadConnection, oBatch.I_EnterpriseNo, oBatch.I_Branch, oBabelFile.Visma_ProfileID, "PelnoVik_" & oBabelFile.Visma_SystemDatabase)
                                        nSequenceNoTotal = nSequenceNumberStart + 1
                                        If nSequenceNoTotal > 9999 Then
                                            nSequenceNoTotal = 0
                                        End If
                                    End If
                                    bWriteJUBackToStartPos = True
                                End If

                                If oBatch.Payments.Count = 0 Then
                                    bDomestic = True
                                ElseIf Not oBatch.Payments(1).BANK_I_Domestic Then
                                    If oPayment.BANK_AccountCountryCode <> "NO" And oPayment.BANK_AccountCountryCode <> "" Then
                                        If oPayment.BANK_AccountCountryCode = oPayment.BANK_CountryCode Then
                                            bDomestic = True
                                        Else
                                            bDomestic = False
                                        End If
                                        bCurrentIsTBIO = True
                                    Else
                                        bCurrentIsTBIO = False
                                        If oBatch.Payments(1).PayType = "I" Then
                                            bDomestic = False
                                        Else
                                            bDomestic = True
                                        End If
                                    End If
                                Else
                                    If oBatch.Payments(1).PayType = "I" Then
                                        bDomestic = False
                                        bCurrentIsTBIO = False
                                    Else
                                        bDomestic = True
                                        bCurrentIsTBIO = False
                                    End If
                                End If
                                If bVismaIntegrator Then
                                    If oBatch.Payments(1).BANK_I_Domestic Then
                                        bDomestic = True
                                        bCurrentIsTBIO = True
                                    Else
                                        bCurrentIsTBIO = False
                                        If oBatch.Payments.Item(1).PayType = "I" Then
                                            bDomestic = False
                                        Else
                                            bDomestic = True
                                        End If
                                    End If
                                End If

                                ' SOLVETRO_LONN always uses the international, non-TBIO header
                                ' type.
                                If sSpecial = "SOLVETRO_LONN" Then
                                    bCurrentIsTBIO = False
                                    bDomestic = False
                                End If

                                ' bLastWasDomestic still describes the previous batch here. When
                                ' the type changes while a BETFOR99 is held, the +1 call re-counts
                                ' the header given back when it was held, and the held record in
                                ' sLine is written to close the old batch. A BETFOR00 is then
                                ' forced, except for unsummed M or S payments.
                                If bLastWasDomestic <> bDomestic Then
                                    If bPrematureEndOfBatch Then
                                        ApplicationHeader(False, "+1")
                                        bEndOk = WriteLine_Renamed(sLine, nBETFORNumber, nSequenceNoTotal, bUnix)
                                        nBETFORNumber = 0
                                    End If

                                    If Not bFromAccountingSystem And (oPayment.PayType = "M" Or oPayment.PayType = "S") Then
                                        bPrematureEndOfBatch = False
                                    Else
                                        bDelBatch = True
                                        bPrematureEndOfBatch = False
                                    End If

                                End If

                                ' Records this batch's type from its first payment, for the
                                ' comparison at the next batch and for the per-payment split test
                                ' below.
                                If oBatch.Payments.Count = 0 Then
                                    bLastWasDomestic = True
                                Else
                                    If oBatch.Payments.Item(1).PayType = "I" Then
                                        bLastWasDomestic = False
                                    Else
                                        bLastWasDomestic = True
                                    End If
                                End If


                                ' 19900101 is treated as no production date, and today is used
                                ' instead. The resulting month-day feeds every application header
                                ' of the batch.
                                If oBatch.DATE_Production <> "19900101" Then
                                    sTransDate = Right$(oBatch.DATE_Production, 4)
                                Else
                                    sTransDate = VB6.Format(Now(), "MMDD")
                                End If

                                bNewPayType = True

                                ' Applies only when a BETFOR00 will be written. For PerFilesetup
                                ' or accounting-system setups, and for runs without a profile,
                                ' only the first batch restarts the header counter; other profiles
                                ' restart it at every BETFOR00.
                                If bDelBatch Then
                                    nBETFORNumber = 0
                                    If oBatch.VB_ProfileInUse Then
                                        If oBatch.VB_Profile.FileSetups(iFormat_ID).SeqnoType = BabelFiles.SeqnoType.PerFilesetup Or oBatch.VB_Profile.FileSetups(iFormat_ID).FromAccountingSystem Then
                                            If bNewBatch Then
                                                bWriteJUBackToStartPos = True
                                            Else
                                                bWriteJUBackToStartPos = False
                                            End If
                                        Else
                                            bWriteJUBackToStartPos = True
                                        End If
                                    Else
                                        If bNewBatch Then
                                            bWriteJUBackToStartPos = True
                                        Else
                                            bWriteJUBackToStartPos = False
                                        End If
                                    End If
                                End If

                                ' A company number supplied by the caller takes precedence over
                                ' the batch's. SOLVETRO_LONN below takes the batch's number and
                                ' clears sCompanyNo, which WriteBETFOR00 then sets from the
                                ' profile through its ByRef parameter.
                                If sCompanyNo <> "" Then
                                    sI_EnterpriseNo = PadLeft(sCompanyNo, 11, "0")
                                Else
                                    sI_EnterpriseNo = PadLeft(oBatch.I_EnterpriseNo, 11, "0")
                                End If

                                If sSpecial = "SOLVETRO_LONN" Then
                                    sI_EnterpriseNo = PadLeft(oBatch.I_EnterpriseNo, 11, "0")
                                    sCompanyNo = ""
                                End If

                                If bDelBatch Then
                                    nBETFORNumber = 0
                                    ' Batch start. The header counter restarts when
                                    ' bWriteJUBackToStartPos is True, and sOldI_Account is seeded
                                    ' from the first payment, so SurroundWith0099 splits only on a
                                    ' real account change.
                                    sLine = WriteBETFOR00(oBatch, bWriteJUBackToStartPos, nSequenceNoTotal, sBranch, sCompanyNo, sSpecial)
                                    bEndOk = WriteLine_Renamed(sLine, nBETFORNumber, nSequenceNoTotal, bUnix)
                                    bNewBatch = False
                                    sOldI_Account = oBatch.Payments.Item(1).I_Account
                                End If


                                '-----------START PAYMENT -----------------
                                iSerialNo = 0
                                ' iPaymentNo is the 1-based cursor for summing mass payments. It
                                ' keeps its value across the payments of this batch, so each group
                                ' is summed only once.
                                iPaymentNo = 1
                                For Each oPayment In oBatch.Payments

                                    If SurroundWith0099 Then
                                        'Since we now use accountnumber for reports, we must check
                                        'sOldI_Account for each payment
                                        If oPayment.I_Account <> sOldI_Account Then
                                            'If Only zero or one BETFOR's then do not write BETFOR99
                                            If nBETFORNumber > 1 Then
                                                ' The BETFOR99 is written before the count is
                                                ' cleared, so its record count covers the old batch
                                                ' only; the new BETFOR00 becomes the first record of
                                                ' the next batch.
                                                sLine = WriteBETFOR99(oBatch, nBETFORNumber, nSequenceNoTotal, sCompanyNo, sVersion, sSpecial)
                                                bEndOk = WriteLine_Renamed(sLine, nBETFORNumber, nSequenceNoTotal, bUnix)
                                                nBETFORNumber = 0
                                                ' Added the VB_ClientNo as parameter
                                                sLine = WriteBETFOR00(oBatch, bWriteJUBackToStartPos, nSequenceNoTotal, sBranch, sCompanyNo, sSpecial, oPayment.VB_ClientNo)
                                                bEndOk = WriteLine_Renamed(sLine, nBETFORNumber, nSequenceNoTotal, bUnix)
                                            End If
                                            sOldI_Account = oPayment.I_Account
                                        End If
                                    End If

                                    ' Per-payment TBIO flag: a domestic-bank payment is never
                                    ' TBIO, and other payments are TBIO when their account country
                                    ' is set and is not NO. Records written for this payment take
                                    ' their header type from this flag.
                                    If oPayment.BANK_I_Domestic Then
                                        bCurrentIsTBIO = False
                                    Else
                                        If oPayment.BANK_AccountCountryCode <> "NO" And oPayment.BANK_AccountCountryCode <> "" Then
                                            bCurrentIsTBIO = True
                                        Else
                                            bCurrentIsTBIO = False
                                        End If
                                    End If

                                    If sSpecial = "SOLVETRO_LONN" Then
                                        bCurrentIsTBIO = False
                                    End If

                                    If bVismaIntegrator Then
                                        If oPayment.BANK_I_Domestic Then
                                            bDomestic = True
                                            bCurrentIsTBIO = True
                                        Else
                                            If oPayment.PayType = "I" Then
                                                bCurrentIsTBIO = False
                                                bDomestic = False
                                            Else
                                                bDomestic = True
                                            End If
                                        End If
                                    End If

                                    If bCurrentIsTBIO <> bLastWasTBIO Or (bLastWasDomestic And oPayment.PayType = "I") Or (Not bLastWasDomestic And Not oPayment.PayType = "I") Then

                                        '------------------ END BATCH ---------------------------
                                        If Not oPayment.Exported Then
                                            If nBETFORNumber > 1 Then
                                                sLine = WriteBETFOR99(oBatch, nBETFORNumber, nSequenceNoTotal, sCompanyNo, sVersion, sSpecial)
                                                bEndOk = WriteLine_Renamed(sLine, nBETFORNumber, nSequenceNoTotal, bUnix)
                                                nBETFORNumber = 0
                                                If Not bVismaIntegrator Then
                                                    If oPayment.PayType = "I" Then
                                                        bDomestic = False
                                                    Else
                                                        bDomestic = True
                                                    End If
                                                End If
                                                ' bLastWasDomestic now describes the new batch, so
                                                ' the next payment of the same type does not cause
                                                ' another split.
                                                bLastWasDomestic = bDomestic
                                                If sSpecial = "SOLVETRO_LONN" Then
                                                    If oBatch.Payments.Item(1).PayType = "I" Then
                                                        bDomestic = False
                                                    End If
                                                End If
                                                sLine = WriteBETFOR00(oBatch, bWriteJUBackToStartPos, nSequenceNoTotal, sBranch, sCompanyNo, sSpecial)
                                                bEndOk = WriteLine_Renamed(sLine, nBETFORNumber, nSequenceNoTotal, bUnix)
                                            End If
                                        End If
                                    End If

                                    bLastWasTBIO = bCurrentIsTBIO

                                    If eBank = BabelFiles.Bank.SEB_NO Then
                                        ' And binds tighter than Or. When the previous invoice was
                                        ' a mass line, the file splits after 25000 records;
                                        ' otherwise it splits after 899 BETFOR04 or BETFOR23
                                        ' records in the batch.
                                        If bIsBetfor99Line And lNoOfRecordsInFile > 25000 Or Not bIsBetfor99Line And nNoOfBETFORInBatch > 899 Then
                                            sLine = WriteBETFOR99(oBatch, nBETFORNumber, nSequenceNoTotal, sCompanyNo, sVersion)
                                            bEndOk = WriteLine_Renamed(sLine, nBETFORNumber, nSequenceNoTotal, bUnix)
                                            nBETFORNumber = 0

                                            ' The current file is closed with a BETFOR99, and
                                            ' writing continues in sFilenameOut_n with a fresh
                                            ' BETFOR00 while the sequence number keeps running.
                                            ' The counts tied to the old file are cleared, and
                                            ' bNewPayType forces a new BETFOR21 for mass payments.
                                            oFile.Close()
                                            oFile = oFs.OpenTextFile(sFilenameOut & "_" & Trim(Str(iNoOfTelepayFiles)), Scripting.IOMode.ForAppending, True)
                                            iNoOfTelepayFiles = iNoOfTelepayFiles + 1
                                            sLine = WriteBETFOR00(oBatch, bWriteJUBackToStartPos, nSequenceNoTotal, sBranch, sCompanyNo, sSpecial)
                                            bEndOk = WriteLine_Renamed(sLine, nBETFORNumber, nSequenceNoTotal, bUnix)

                                            nNoOfBETFORInBatch = 0
                                            iSerialNo = 0
                                            lNoOfRecordsInFile = 0
                                            bNewPayType = True

                                        End If
                                    End If

                                    '------------START BETFOR01-22-(23)--------------
                                    bNoExportOfPayment = False
                                    ' bNoExportOfPayment is set True when this payment is to be
                                    ' written. The test repeats the file and batch scans, and
                                    ' RETURNPAYMENTS also requires the debit account to equal
                                    ' sI_Account.
                                    bIsBetfor99Line = False
                                    If oPayment.VB_FilenameOut_ID = iFormat_ID And Not oPayment.Exported Then
                                        If Not bMultiFiles Then
                                            bNoExportOfPayment = True
                                        Else
                                            If oPayment.VB_ClientNo = sClientNo Or (sSpecial = "ALRETIX_RETUR" And oPayment.I_Account = sI_Account) Then
                                                If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                    sOwnRefBbseg3 = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                Else
                                                    sOwnRefBbseg3 = ""
                                                End If
                                                If sOwnRefBbseg3 = sOwnRef Then
                                                    bNoExportOfPayment = True
                                                    If sSpecial = "RETURNPAYMENTS" Then
                                                        ' Added the If to avoid exporting payments to other accounts
                                                        If oPayment.I_Account = sI_Account Then
                                                            bNoExportOfPayment = True
                                                        Else
                                                            bNoExportOfPayment = False
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' SOLVETRO_LONN skips OCB payments to SG and every payment
                                        ' whose I_CountryCode is US.
                                        If sSpecial = "SOLVETRO_LONN" And oPayment.VoucherType = "OCB" And oPayment.I_CountryCode = "SG" Then
                                            bNoExportOfPayment = False
                                        End If
                                        If sSpecial = "SOLVETRO_LONN" And oPayment.I_CountryCode = "US" Then
                                            bNoExportOfPayment = False
                                        End If
                                    End If

                                    If bNoExportOfPayment Then
                                        ' Any written payment prevents the output file from being
                                        ' deleted at the end.
                                        bFileStarted = True
                                        ' International or TBIO payments: BETFOR01-03 carry the
                                        ' transfer, bank and payee details, and the invoices
                                        ' follow as BETFOR04 records.
                                        If oPayment.PayType = "I" Or bCurrentIsTBIO Then
                                            sLine = WriteBETFOR01(oPayment, nSequenceNoTotal, sCompanyNo, iFormat_ID, sSpecial)
                                            bEndOk = WriteLine_Renamed(sLine, nBETFORNumber, nSequenceNoTotal, bUnix)
                                            sLine = WriteBETFOR02(oPayment, nSequenceNoTotal, sCompanyNo, sSpecial)
                                            bEndOk = WriteLine_Renamed(sLine, nBETFORNumber, nSequenceNoTotal, bUnix)
                                            sLine = WriteBETFOR03(oPayment, nSequenceNoTotal, sCompanyNo, sSpecial)
                                            bEndOk = WriteLine_Renamed(sLine, nBETFORNumber, nSequenceNoTotal, bUnix)
                                            oPayment.Exported = True ' To avoid exporting the payment again
                                            bNewPayType = True
                                            iSerialNo = 0
                                        ElseIf oPayment.PayType = "M" Or oPayment.PayType = "S" Then

                                            ' Store only 1 BETFOR21 pr Payment_ID
                                            If oPayment.Payment_ID <> sLastREF_Bank1 Then
                                                bNewPayType = True
                                            End If

                                            ' A new BETFOR21 is also forced once the serial
                                            ' counter passes 9998.
                                            If bNewPayType Or iSerialNo > 9998 Then
                                                If bFromAccountingSystem Then
                                                    nAmount = 0
                                                    sLastREF_Bank1 = oPayment.Payment_ID
                                                    ' For a status 00 file the summing loop is skipped
                                                    ' and the BETFOR21 amount stays 0. Otherwise the
                                                    ' loop adds up the invoice amounts of consecutive
                                                    ' payments that share the same Payment_ID.
                                                    If oBabelFile.StatusCode = "00" Then
                                                        bWritePaymentLine = False
                                                    Else
                                                        bWritePaymentLine = True
                                                    End If
                                                    iSerialNo = 0

                                                    ' Walks the batch from iPaymentNo while payments
                                                    ' belong to this format, are M or S, debit
                                                    ' sI_Account and share sLastREF_Bank1; the first
                                                    ' payment failing any test ends the group. Only
                                                    ' payments whose own-reference part equals sOwnRef
                                                    ' add to nAmount, but every matched payment moves
                                                    ' the cursor on.
                                                    Do While bWritePaymentLine
                                                        If iPaymentNo <= oBatch.Payments.Count Then
                                                            oMassPayment = oBatch.Payments.Item(iPaymentNo)
                                                            If oMassPayment.VB_FilenameOut_ID = iFormat_ID And (oMassPayment.PayType = "S" Or oMassPayment.PayType = "M") Then
                                                                If oMassPayment.I_Account = sI_Account Then
                                                                    If oMassPayment.Payment_ID = sLastREF_Bank1 Then
                                                                        If oMassPayment.REF_Own.Contains("&?") Then
                                                                            sOwnRefBbseg3 = Right(oMassPayment.REF_Own, Len(oMassPayment.REF_Own) - InStr(oMassPayment.REF_Own, "&?") - 1)
                                                                        Else
                                                                            sOwnRefBbseg3 = ""
                                                                        End If
                                                                        If sOwnRefBbseg3 = sOwnRef Then
                                                                            bLastbatch = True
                                                                        Else
                                                                            bLastbatch = False
                                                                        End If
                                                                    Else
                                                                        Exit Do
                                                                    End If
                                                                Else
                                                                    Exit Do
                                                                End If
                                                            Else
                                                                Exit Do
                                                            End If

                                                            If bLastbatch Then
                                                                For Each oMassInvoice In oMassPayment.Invoices
                                                                    nAmount = nAmount + oMassInvoice.MON_TransferredAmount
                                                                    ' Yields to the Windows Forms message loop every 500
                                                                    ' payments, so the UI keeps responding during long
                                                                    ' sums.
                                                                    If iPaymentNo / 500 = System.Math.Round(iPaymentNo / 500, 0) Then
                                                                        System.Windows.Forms.Application.DoEvents()
                                                                    End If
                                                                    If iPaymentNo > 9998 Then
                                                                        Exit For
                                                                    End If
                                                                Next oMassInvoice
                                                            End If
                                                            iPaymentNo = iPaymentNo + 1
                                                        Else
                                                            Exit Do
                                                        End If
                                                    Loop

                                                    ' One BETFOR21 per group carries the summed amount;
                                                    ' writing it also resets the BETFOR22/23 counters
                                                    ' and the structured-text state.
                                                    sLine = WriteBETFOR21Mass(oPayment, nSequenceNoTotal, sCompanyNo, nAmount, iFormat_ID)
                                                    sOldI_Account = oPayment.I_Account
                                                    bNewPayType = False
                                                    lNoOfRecordsInFile = lNoOfRecordsInFile + 1
                                                    bEndOk = WriteLine_Renamed(sLine, nBETFORNumber, nSequenceNoTotal, bUnix)
                                                    oPayment.Exported = True ' To avoid exporting the payment again

                                                End If

                                            End If
                                        Else

                                            ' Any other payment type: one BETFOR21 per payment,
                                            ' followed by BETFOR23 lines for its invoices.
                                            sLine = WriteBETFOR21Invoice(oPayment, nSequenceNoTotal, sCompanyNo, iFormat_ID, sSpecial)
                                            bNewPayType = True
                                            lNoOfRecordsInFile = lNoOfRecordsInFile + 1
                                            bEndOk = WriteLine_Renamed(sLine, nBETFORNumber, nSequenceNoTotal, bUnix)
                                            oPayment.Exported = True ' To avoid exporting the payment again
                                            iSerialNo = 0

                                        End If

                                        ' Own-account domestic transfers get no invoice records;
                                        ' international payments always do.
                                        If Not oPayment.ToOwnAccount Or oPayment.PayType = "I" Then
                                            For Each oInvoice In oPayment.Invoices
                                                If Not oInvoice.Exported Then

                                                    iSerialNo = iSerialNo + 1 'iSerialNo used as sequencenumber for lines BETFOR04, BETFOR22 and BETFOR23
                                                    lNoOfRecordsInFile = lNoOfRecordsInFile + 1

                                                    If oPayment.PayType = "I" Or bCurrentIsTBIO Then
                                                        sNBCode = ""
                                                        sNBText = ""
                                                        ' The central bank code and text default from the
                                                        ' file setup when it has an explanation and a code
                                                        ' other than -1. An invoice's own STATEBANK values
                                                        ' still take precedence inside WriteBETFOR04.
                                                        If oPayment.VB_ProfileInUse Then
                                                            If Not EmptyString(oPayment.VB_Profile.FileSetups(iFormat_ID).ExplanationNB) Then
                                                                If oPayment.VB_Profile.FileSetups(iFormat_ID).CodeNB <> -1 Then
                                                                    If oPayment.MON_InvoiceCurrency <> "NOK" And oPayment.VB_Profile.FileSetups(iFormat_ID).CodeNBCurrencyOnly Then
                                                                        sNBCode = oPayment.VB_Profile.FileSetups(iFormat_ID).CodeNB
                                                                        sNBText = oPayment.VB_Profile.FileSetups(iFormat_ID).ExplanationNB
                                                                    Else
                                                                        sNBCode = oPayment.VB_Profile.FileSetups(iFormat_ID).CodeNB
                                                                        sNBText = oPayment.VB_Profile.FileSetups(iFormat_ID).ExplanationNB
                                                                    End If
                                                                End If
                                                            End If
                                                        End If

                                                        sLine = WriteBETFOR04(oPayment, oInvoice, iSerialNo, nSequenceNoTotal, sCompanyNo, sNBCode, sNBText, sSpecial) ' invoice export
                                                        bEndOk = WriteLine_Renamed(sLine, nBETFORNumber, nSequenceNoTotal, bUnix)
                                                        nNoOfBETFORInBatch = nNoOfBETFORInBatch + 1
                                                    ElseIf oPayment.PayType = "M" Or oPayment.PayType = "S" Then

                                                        If bFromAccountingSystem Then

                                                            ' A change of debit account inside a mass group
                                                            ' writes another BETFOR21Mass, with the same summed
                                                            ' amount, before the BETFOR22.
                                                            If oPayment.I_Account <> sOldI_Account Then
                                                                sLine = WriteBETFOR21Mass(oPayment, nSequenceNoTotal, sCompanyNo, nAmount, iFormat_ID)
                                                                bNewPayType = False
                                                                lNoOfRecordsInFile = lNoOfRecordsInFile + 1
                                                                bEndOk = WriteLine_Renamed(sLine, nBETFORNumber, nSequenceNoTotal, bUnix)
                                                            End If
                                                            sOldI_Account = oPayment.I_Account

                                                            sLine = WriteBETFOR22(oPayment, oInvoice, iSerialNo, nSequenceNoTotal, sCompanyNo, iFormat_ID) ' Telepay 2
                                                            bEndOk = WriteLine_Renamed(sLine, nBETFORNumber, nSequenceNoTotal, bUnix)

                                                            oPayment.Exported = True ' To avoid exporting the payment again

                                                        End If

                                                        ' Flags a mass line for the file-split limit and for
                                                        ' how the batch is closed below.
                                                        bIsBetfor99Line = True
                                                    Else
                                                        ' BETFOR23
                                                        iCount = 0
                                                        ' WriteBETFOR23 advances iCount through ByRef by the
                                                        ' number of free texts it used, up to three. Example
                                                        ' with 7 texts: 1→4, 4→7, 7→8, giving three records
                                                        ' with 3, 3 and 1 texts. With no texts, one record
                                                        ' is written and the loop ends. Structured invoices
                                                        ' leave after one record through iStructuredPayment.
                                                        Do While iCount - 1 < oInvoice.Freetexts.Count

                                                            If iCount = 0 Then
                                                                iCount = 1
                                                            End If

                                                            ' A payment whose status is above 99 has it replaced
                                                            ' by 02 or 00, according to bFileFromBank, when its
                                                            ' invoices are written.
                                                            If Val(oPayment.StatusCode) > 99 Then

                                                                ' For this bank, an invoice with neither free text
                                                                ' nor Unique_Id gets no BETFOR23, and Exit For
                                                                ' leaves this payment's invoice loop. The BETFOR23
                                                                ' records written on this path are not added to
                                                                ' nNoOfBETFORInBatch.
                                                                If oBabelFile.BankByCode = BabelFiles.Bank.ZenmeTro Then
                                                                    ' Valvoro Norge
                                                                    If oInvoice.Freetexts.Count > 0 Or oInvoice.Unique_Id <> "" Then
                                                                        If bFileFromBank Then
                                                                            oPayment.StatusCode = "02"
                                                                        Else
                                                                            oPayment.StatusCode = "00"
                                                                        End If

                                                                        sLine = WriteBETFOR23(oPayment, oInvoice, iSerialNo, iCount, nSequenceNoTotal, sCompanyNo, iFormat_ID, sSpecial)
                                                                        bEndOk = WriteLine_Renamed(sLine, nBETFORNumber, nSequenceNoTotal, bUnix)
                                                                    Else
                                                                        Exit For
                                                                    End If
                                                                Else
                                                                    If bFileFromBank Then
                                                                        oPayment.StatusCode = "02"
                                                                    Else
                                                                        oPayment.StatusCode = "00"
                                                                    End If

                                                                    sLine = WriteBETFOR23(oPayment, oInvoice, iSerialNo, iCount, nSequenceNoTotal, sCompanyNo, iFormat_ID, sSpecial)
                                                                    bEndOk = WriteLine_Renamed(sLine, nBETFORNumber, nSequenceNoTotal, bUnix)
                                                                    nNoOfBETFORInBatch = nNoOfBETFORInBatch + 1
                                                                End If

                                                            Else
                                                                sLine = WriteBETFOR23(oPayment, oInvoice, iSerialNo, iCount, nSequenceNoTotal, sCompanyNo, iFormat_ID, sSpecial)
                                                                bEndOk = WriteLine_Renamed(sLine, nBETFORNumber, nSequenceNoTotal, bUnix)
                                                                nNoOfBETFORInBatch = nNoOfBETFORInBatch + 1
                                                            End If

                                                            If iStructuredPayment <> 0 Then Exit Do
                                                        Loop
                                                    End If


                                                End If
                                            Next oInvoice
                                        End If

                                    End If
                                Next oPayment


                                '------------------START BATCH BETFOR99---------------------------
                                If Not (Not bFromAccountingSystem And bIsBetfor99Line) Then
                                    sLine = WriteBETFOR99(oBatch, nBETFORNumber, nSequenceNoTotal, sCompanyNo, sVersion, sSpecial)
                                    If oBatch.VB_ProfileInUse Then
                                        ' Without KeepBatch the BETFOR99 is kept in sLine instead
                                        ' of being written, so the next batch continues in the
                                        ' same Telepay batch. The -1 call undoes the header count
                                        ' taken while building the record, and
                                        ' bPrematureEndOfBatch marks that the record is still
                                        ' owed.
                                        If oBatch.VB_Profile.FileSetups(iFormat_ID).KeepBatch Then
                                            bEndOk = WriteLine_Renamed(sLine, nBETFORNumber, nSequenceNoTotal, bUnix)
                                        Else
                                            bPrematureEndOfBatch = True
                                            ApplicationHeader(False, "-1")
                                        End If
                                    Else
                                        bEndOk = WriteLine_Renamed(sLine, nBETFORNumber, nSequenceNoTotal, bUnix)
                                    End If
                                Else
                                    If nBETFORNumber > 1 Then
                                        sLine = WriteBETFOR99(oBatch, nBETFORNumber, nSequenceNoTotal, sCompanyNo, sVersion)
                                        bEndOk = WriteLine_Renamed(sLine, nBETFORNumber, nSequenceNoTotal, bUnix)
                                    End If
                                End If

                                ' Stores the last used number back. After a written BETFOR99 the
                                ' counter is one past it, so nSequenceNoTotal - 1 is saved; with a
                                ' held BETFOR99 the counter itself is saved, because that record
                                ' will take it. Example: stored 41, records numbered 42 to 45,
                                ' counter ends at 46, and 45 is saved.
                                If oBatch.VB_ProfileInUse Then
                                    If oBatch.VB_Profile.FileSetups(iFormat_ID).FromAccountingSystem And sSpecial <> "GARDAVEX" Then
                                        If sSpecial = "ALBELIO_OCRTP" Then
                                            If bPrematureEndOfBatch Then
                                                oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal = nSequenceNoTotal
                                                ApplicationHeader(False, "-1")
                                            Else
                                                oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal = nSequenceNoTotal - 1
                                            End If
                                            ' The status values flag which parts of the profile
                                            ' hold a changed counter.
                                            oBatch.VB_Profile.Status = valdeNia.Profile.CollectionStatus.ChangeUnder
                                            oBatch.VB_Profile.FileSetups(iFormat_ID).Status = valdeNia.Profile.CollectionStatus.SeqNoChange
                                            bDelBatch = False
                                        End If
                                    Else
                                        Select Case oBatch.VB_Profile.FileSetups(iFormat_ID).SeqnoType
                                            Case BabelFiles.SeqnoType.FromImportfile

                                            Case BabelFiles.SeqnoType.PerFilesetup

                                                If bPrematureEndOfBatch Then
                                                    oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal = nSequenceNoTotal
                                                Else
                                                    oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal = nSequenceNoTotal - 1
                                                    If sSpecial = "TALVOVIK" Then
                                                        oBatch.VB_Profile.FileSetups(2).SeqNoTotal = nSequenceNoTotal - 1
                                                    End If
                                                End If
                                                oBatch.VB_Profile.Status = valdeNia.Profile.CollectionStatus.ChangeUnder
                                                oBatch.VB_Profile.FileSetups(iFormat_ID).Status = valdeNia.Profile.CollectionStatus.SeqNoChange
                                                bDelBatch = False

                                            Case BabelFiles.SeqnoType.PerClient
                                                ' PerClient saves the counter to the client found by
                                                ' the lookup at the start of the batch.
                                                oBatch.VB_Profile.FileSetups(iFormat_ID).Clients(iClientPosition).SeqNoTotal = nSequenceNoTotal - 1
                                                oBatch.VB_Profile.Status = valdeNia.Profile.CollectionStatus.ChangeUnder
                                                oBatch.VB_Profile.FileSetups(iFormat_ID).Status = valdeNia.Profile.CollectionStatus.ChangeUnder
                                                oBatch.VB_Profile.FileSetups(iFormat_ID).Clients(iClientPosition).Status = valdeNia.Profile.CollectionStatus.SeqNoChange
                                        End Select
                                    End If
                                End If
                                '------------------END BATCH BETFOR99---------------------------

                            End If
                            ' In integrator mode the last used number is saved to the database
                            ' after each written batch; the next batch reads it back from there.
                            If bVismaIntegrator And bBatchOK Then
                                nSequenceNoTotal = nSequenceNoTotal - 1
                                Visma_SaveSequenceNumber(oExternalUpdateConnection, oExternalReadConnection, oBatch.I_EnterpriseNo, oBatch.I_Branch, nSequenceNoTotal, oBabelFile.Visma_ProfileID, "PelnoVik_" & oBabelFile.Visma_SystemDatabase, oBabelFile.Visma_User)
                            End If
                        Next oBatch
                    End If
                End If

            Next oBabelFile

            ' A BETFOR99 still held after the last batch is written now, closing the final Telepay
            ' batch, and PerClient counters are saved again through the first file's profile.
            If bPrematureEndOfBatch Then
                bEndOk = WriteLine_Renamed(sLine, nBETFORNumber, nSequenceNoTotal, bUnix)

                If oBabelFiles.Count > 0 Then
                    If oBabelFiles.Item(1).VB_ProfileInUse Then
                        If Not oBabelFiles.Item(1).VB_Profile.FileSetups(iFormat_ID).FromAccountingSystem Then
                            If oBabelFiles.Item(1).VB_Profile.FileSetups(iFormat_ID).SeqnoType = BabelFiles.SeqnoType.PerClient Then
                                oBabelFiles.Item(1).VB_Profile.FileSetups(iFormat_ID).Clients(iClientPosition).SeqNoTotal = nSequenceNoTotal - 1
                                oBabelFiles.Item(1).VB_Profile.Status = valdeNia.Profile.CollectionStatus.ChangeUnder
                                oBabelFiles.Item(1).VB_Profile.FileSetups(iFormat_ID).Status = valdeNia.Profile.CollectionStatus.ChangeUnder
                                oBabelFiles.Item(1).VB_Profile.FileSetups(iFormat_ID).Clients(iClientPosition).Status = valdeNia.Profile.CollectionStatus.SeqNoChange
                            End If
                        End If
                    End If
                End If
            End If

            ' ByRef result: the next free sequence number.
            nSequenceNumberEnd = nSequenceNoTotal

            ' When no payment was written, the output file is deleted. This is skipped in both
            ' integrator modes, where several BabelFiles share one export cycle, and for the
            ' SOLVETRO_ specials.
            If Not bVismaIntegrator And Not bb_utils.IsThisZENMETROIntegrator() Then ' If from VismaIntegrator, can be several BabelFiles in one exportcycle
                If Left(sSpecial, 9) <> "SOLVETRO_" Then
                    If Not bFileStarted Then
                        If Not oFile Is Nothing Then
                            oFile.Close()
                            oFile = Nothing
                        End If
                        oFs.DeleteFile(sFilenameOut)
                    End If
                End If
            End If

        Catch ex As Exception

            ' The current payment, which may be Nothing, and the output file name are attached to
            ' the rethrown exception.
            Throw New Payment.PaymentException("Function: WriteTelepay2File" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' Runs on both success and failure, so any open stream is closed; after a split this
            ' is the last file opened.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Reached only when no exception was thrown, so a normal return is always True.
        WriteTelepay2File = True


    End Function
    ''' <summary>
    ''' Builds the 320-character batch start record: the application header, then company number,
    ''' branch, sequence number, production month-day, an optional profile value, the version
    ''' literal, operator id and own reference. sCompanyNo and sBranch are ByRef, so the overrides
    ''' for ISO 20022 return files, SOLVETRO_LONN, JALMELIO and GARDAVEX reach the caller and all
    ''' later records. bFirstLine restarts the header counter.
    ''' </summary>
    Private Function WriteBETFOR00(ByRef oBatch As Batch, ByRef bFirstLine As Boolean, ByRef nSequenceNoTotal As Double, ByRef sBranch As String, ByRef sCompanyNo As String, ByRef sSpecial As String, Optional ByRef sClientNo As String = "") As String


        Dim sLine As String

        sLine = ""

        ' oBatch.StatusCode is passed without parentheses, so a blank status that
        ' ApplicationHeader replaces with 00 or 02 is copied back into the batch property.
        sLine = ApplicationHeader(bFirstLine, oBatch.StatusCode)

        sLine = sLine & "BETFOR00"

        'If the file is based upon ISO-messages, use the companyno and branch number from the file
        If valdeNia.bb_utils.IsISO20022ReturnFile(oBatch.ImportFormat) Then
            sCompanyNo = oBatch.I_EnterpriseNo
            sBranch = oBatch.I_Branch
        End If

        If sSpecial = "SOLVETRO_LONN" Then
            'CompanyNo from Profile.
            sCompanyNo = oBatch.VB_Profile.CompanyNo
        End If

        ' Use the company no from the file
        If InStr(sSpecial, "JALMELIO") > 0 Then
            sCompanyNo = oBatch.I_EnterpriseNo
        End If

        ' An empty company number falls back to the padded value that WriteTelepay2File computed
        ' for the batch.
        If sCompanyNo <> "" Then
            sLine = sLine & PadLeft(sCompanyNo, 11, "0")
        Else
            sLine = sLine & sI_EnterpriseNo
        End If

        If sSpecial = "SOLVETRO_LONN" Or sSpecial = "GARDAVEX" Then
            ' A real branch is taken from the batch; an all-zero or empty branch becomes LONN.
            If oBatch.I_Branch <> "00000000000" And Not EmptyString(oBatch.I_Branch) Then
                sBranch = oBatch.I_Branch
            Else
                sBranch = "LONN"
            End If
        End If

        ' INGEN or BLANK, in any case, gives an 11-space branch field, and an empty sBranch takes
        ' the batch's branch.
        If sBranch <> "" Then
            If UCase(sBranch) = "INGEN" Or UCase(sBranch) = "BLANK" Then
                sBranch = Space(11)
            End If
            sLine = sLine & PadRight(sBranch, 11, " ")
        Else
            sLine = sLine & PadRight(oBatch.I_Branch, 11, " ")
        End If

        ' After the 40-character header, the field widths
        ' 8+11+11+4+6+4+10+10+10+11+1+26+1+143+15+9 add up to 280, making a 320-character record.
        sLine = sLine & PadLeft(Str(nSequenceNoTotal), 4, "0")

        sLine = sLine & Space(6)

        ' A full 8-character production date other than 19900101 supplies the month and day;
        ' otherwise today's month-day is used.
        If Len(oBatch.DATE_Production) = 8 And oBatch.DATE_Production <> "19900101" Then
            sLine = sLine & Right$(oBatch.DATE_Production, 4)
        Else
            sLine = sLine & VB6.Format(Now(), "MMDD")
        End If

        'Some specials want their own info from Custom3Value
        If sSpecial = "MISALIO" Or sSpecial = "MISALIOTELEPAY" Or sSpecial = "FJERNVARMETELEPAY" Or sSpecial = "GALLABEXTELEPAY" Then
            ' For the listed specials, the profile's Custom3Value fills the 10-character field
            ' after the date.
            sLine = sLine & PadRight(oBatch.VB_Profile.Custom3Value, 10, " ")
        Else
            sLine = sLine & Space(10)
        End If

        sLine = sLine & "VERSJON002"
        sLine = sLine & Space(10)

        sLine = sLine & PadRight(oBatch.OperatorID, 11, " ")

        sLine = sLine & Space(1)
        sLine = sLine & New String("0", 26)
        sLine = sLine & Space(1)
        sLine = sLine & Space(143)
        ' Own reference: the batch's own reference if present; otherwise, for ØKONOMISERVICE, the
        ' given client number or the first payment's client number.
        If Len(oBatch.REF_Own) > 0 Then
            sLine = sLine & PadRight(oBatch.REF_Own, 15, " ")
        Else
            If sSpecial = "ØKONOMISERVICE" Then
                If EmptyString(sClientNo) Then
                    sLine = sLine & PadRight(oBatch.Payments.Item(1).VB_ClientNo, 15, " ")
                Else
                    sLine = sLine & PadRight(sClientNo, 15, " ")
                End If
            Else
                sLine = sLine & Space(15)
            End If
        End If
        sLine = sLine & Space(9)

        WriteBETFOR00 = sLine

    End Function

    ''' <summary>
    ''' Builds the first record of an international or TBIO payment. It holds the debit account
    ''' (zeros for TBIO), payment id, payment date, own reference, currencies, charge bearers,
    ''' notification, and agreed-rate and forward-contract fields. For status 02 it also holds the
    ''' booked rates, amounts and value date. It may move DATE_Payment to a bank day, raises 35009
    ''' on a bad invoice currency, and returns the line in upper case.
    ''' </summary>
    Private Function WriteBETFOR01(ByRef oPayment As Payment, ByRef nSequenceNoTotal As Double, ByRef sCompanyNo As String, ByRef iFormat_ID As Short, ByRef sSpecial As String) As String

        Dim sLine As String
        Dim sMessage As String

        'To solve problem with printing EMPTY string
        sLine = ""

        sLine = ApplicationHeader(False, (oPayment.StatusCode))

        sLine = sLine & "BETFOR01"

        If sCompanyNo <> "" Then
            sLine = sLine & PadLeft(sCompanyNo, 11, "0")
        Else
            sLine = sLine & sI_EnterpriseNo
        End If


        If bCurrentIsTBIO Then
            sLine = sLine & "00000000000"
        Else
            ' FENTEDEX_RETURN keeps the account left-aligned with trailing blanks instead of
            ' leading zeros.
            If sSpecial = "FENTEDEX_RETURN" Then
                sLine = sLine & PadRight(oPayment.I_Account, 11, " ")
            Else
                sLine = sLine & PadLeft(oPayment.I_Account, 11, "0")
            End If

        End If

        sLine = sLine & PadLeft(Str(nSequenceNoTotal), 4, "0")

        ' The last six characters of Payment_ID identify the payment in the BETFOR01-04, 21 and 23
        ' records.
        sLine = sLine & PadRight(Right(oPayment.Payment_ID, 6), 6, " ")

        ' ChangeDateAll moves every payment to the GetBankday result for today, while
        ' ChangeDateDue moves only dates before today. Both write back to the payment, so later
        ' records see the new date.
        If oPayment.VB_ProfileInUse Then
            If oPayment.VB_Profile.FileSetups(iFormat_ID).ChangeDateAll Then
                oPayment.DATE_Payment = DateToString(GetBankday(System.DateTime.Today, "NO", 0))
            End If
        End If
        If StringToDate(oPayment.DATE_Payment) < System.DateTime.Today Then
            If oPayment.VB_ProfileInUse Then
                If oPayment.VB_Profile.FileSetups(iFormat_ID).ChangeDateDue Then
                    'Change past dates into bankday
                    oPayment.DATE_Payment = DateToString(GetBankday(System.DateTime.Today, "NO", 0))
                End If
            End If
        End If

        ' The right six characters of a yyyymmdd date give yymmdd.
        sLine = sLine & Right$(oPayment.DATE_Payment, 6)
        sLine = sLine & Left$(oPayment.REF_Own & Space(30), 30)

        ' The transfer currency is left blank unless it is a 3-letter code different from the
        ' invoice currency.
        If Len(Trim$(oPayment.MON_TransferCurrency)) <> 3 Or oPayment.MON_TransferCurrency = oPayment.MON_InvoiceCurrency Then
            sLine = sLine & "   "
        Else
            sLine = sLine & Trim$(oPayment.MON_TransferCurrency)
        End If

        ' An invoice currency that is not 3 characters after trimming stops the export with error
        ' 35009. The message lists the file, accounts, reference, amount and payee.
        If Len(Trim$(oPayment.MON_InvoiceCurrency)) <> 3 Then

            sMessage = LRS(35009, oPayment.MON_InvoiceCurrency, "Telepay2")
            sMessage = sMessage & vbCrLf & vbCrLf & LRS(35001, "") & sImportFilename
            sMessage = sMessage & vbCrLf & LRS(35030) & oPayment.I_Account
            sMessage = sMessage & vbCrLf & LRS(35032) & oPayment.REF_Own
            sMessage = sMessage & vbCrLf & LRS(35002, "") & CStr(oPayment.MON_InvoiceAmount)
            sMessage = sMessage & vbCrLf & LRS(35031) & oPayment.E_Account
            sMessage = sMessage & vbCrLf & LRS(35003, "") & oPayment.E_Name
            Err.Raise(35009, , sMessage)
        Else
            sLine = sLine & Trim$(oPayment.MON_InvoiceCurrency)
        End If

        If oPayment.MON_ChargeMeAbroad Then
            sLine = sLine & "OUR"
        Else
            sLine = sLine & "BEN"
        End If

        If oPayment.MON_ChargeMeDomestic Then
            sLine = sLine & "OUR"
        Else
            sLine = sLine & "BEN"
        End If
        ' The 30-character notification field is filled only when NOTI_NotificationParty is 2 or
        ' the payment goes to an own account. Own-account transfers get a /REC/ code:
        ' /REC/KONCERN/ for the listed specials or when requested, /REC/INTC/ otherwise.
        If oPayment.NOTI_NotificationParty = 2 Or oPayment.ToOwnAccount Then
            If oPayment.ToOwnAccount Then
                If (oPayment.NOTI_NotificationMessageToBank = "/REC/KONCERN") Then
                    sLine = sLine & PadRight("/REC/KONCERN/", 30, " ")
                Else
                    If sSpecial = "DORROREL" Or sSpecial = "DNBANOKK" Or sSpecial = "IXDELOR" Or sSpecial = "TORTATIA" Then
                        sLine = sLine & PadRight("/REC/KONCERN/", 30, " ")
                    Else
                        sLine = sLine & PadRight("/REC/INTC/", 30, " ")
                    End If
                End If
            Else
                ' Phone, telex and other notifications get a 6-character keyword followed by 24
                ' ident characters, and fax gets 4 and 26, so each variant fills exactly 30
                ' characters.
                Select Case oPayment.NOTI_NotificationType
                    Case "PHONE", "TELEFON"
                        sLine = sLine & "PHONE " & PadRight(oPayment.NOTI_NotificationIdent, 24, " ")
                    Case "TELEX"
                        sLine = sLine & "TELEX " & PadRight(oPayment.NOTI_NotificationIdent, 24, " ")
                    Case "FAX"
                        sLine = sLine & "FAX " & PadRight(oPayment.NOTI_NotificationIdent, 26, " ")
                    Case "OTHER"
                        sLine = sLine & "OTHER " & PadRight(oPayment.NOTI_NotificationIdent, 24, " ")
                    Case Else
                        sLine = sLine & PadRight(oPayment.NOTI_NotificationMessageToBank, 30, " ")

                End Select
            End If
        Else
            sLine = sLine & Space(30)
        End If

        If oPayment.Priority = True Then
            sLine = sLine & "J"
        Else
            sLine = sLine & " "
        End If

        ' The agreed rate is written as four integer digits and four decimal digits: 8.1234 gives
        ' 0008, then (81234 - 80000) = 1234.
        sLine = sLine & PadLeft(CStr(Int(oPayment.ERA_ExchRateAgreed)), 4, "0")
        sLine = sLine & PadLeft(CStr(((oPayment.ERA_ExchRateAgreed * 10000) - (Int(oPayment.ERA_ExchRateAgreed) * 10000))), 4, "0")

        sLine = sLine & PadRight(oPayment.FRW_ForwardContractNo, 6, " ")

        sLine = sLine & PadLeft(CStr(Int(oPayment.FRW_ForwardContractRate)), 4, "0")
        sLine = sLine & PadLeft(CStr(((oPayment.FRW_ForwardContractRate * 10000) - (Int(oPayment.FRW_ForwardContractRate) * 10000))), 4, "0")

        ' Cheque flag: blank for no cheque, 2 for send to payer, 1 for send to receiver.
        If oPayment.Cheque = BabelFiles.ChequeType.noCheque Then
            sLine = sLine & " "
        ElseIf oPayment.Cheque = BabelFiles.ChequeType.SendToPayer Then
            sLine = sLine & "2"
        ElseIf oPayment.Cheque = BabelFiles.ChequeType.SendToReceiver Then
            sLine = sLine & "1"
        End If

        sLine = sLine & "000000"
        sLine = sLine & Space(2)

        ' Exchange rates are filled only for status 02. When transfer and account currency match,
        ' the local rate is used unless the currency is NOK. Otherwise the account rate is used
        ' when it differs from the local rate, or always for DALTEFEN_RETURN.
        If oPayment.StatusCode <> "02" Then
            sLine = sLine & "000000000000"
        Else
            If oPayment.MON_TransferCurrency = oPayment.MON_AccountCurrency Then
                If oPayment.MON_TransferCurrency <> "NOK" Then
                    sLine = sLine & PadLeft(CStr(Int(oPayment.MON_LocalExchRate)), 4, "0")
                    ' Decimal part: the fraction is rounded to 8 places and turned into text,
                    ' commas are removed, the first character is dropped, and the result is
                    ' right-padded with zeros to 8. With a comma decimal separator, 9.5 gives 0009
                    ' and 50000000.
                    sLine = sLine & PadRight(Mid$((Replace(CStr(Math.Round(oPayment.MON_LocalExchRate - Int(oPayment.MON_LocalExchRate), 8)), ",", "")), 2), 8, "0")
                Else
                    sLine = sLine & "000000000000"
                End If
            ElseIf oPayment.MON_AccountExchRate <> oPayment.MON_LocalExchRate Or sSpecial = "DALTEFEN_RETURN" Then
                sLine = sLine & PadLeft(CStr(Int(oPayment.MON_AccountExchRate)), 4, "0")
                sLine = sLine & PadRight(Mid$((Replace(CStr(Math.Round(oPayment.MON_AccountExchRate - Int(oPayment.MON_AccountExchRate), 8)), ",", "")), 2), 8, "0")
            Else
                sLine = sLine & "000000000000"
            End If
        End If
        sLine = sLine & PadLeft(oPayment.REF_Bank2, 12, " ")

        ' The account amount is written as 16 digits, or zeros when it is 0. The transferred
        ' amount is filled only for status 02.
        If oPayment.MON_AccountAmount = 0 Then
            sLine = sLine & New String("0", 16)
        Else
            sLine = sLine & PadLeft(Str(oPayment.MON_AccountAmount), 16, "0")
        End If
        ' No amount in a return transaction unless the payment is sent to the bank
        If oPayment.MON_TransferredAmount = 0 Or oPayment.StatusCode <> "02" Then
            sLine = sLine & New String("0", 16)
        Else
            sLine = sLine & PadLeft(Str(oPayment.MON_TransferredAmount), 16, "0")
        End If

        ' I_Client is padded with spaces to 5, or written as 5 spaces when empty; BETFOR21 records
        ' write zeros in that case.
        If Len(oPayment.I_Client) > 0 Then
            sLine = sLine & PadRight(oPayment.I_Client, 5, " ")
        Else
            sLine = sLine & Space(5)
        End If

        ' REF_Bank1 is zero-padded to 6 characters.
        sLine = sLine & PadLeft(oPayment.REF_Bank1, 6, "0")
        sLine = sLine & PadRight(oPayment.ERA_DealMadeWith, 6, " ")

        If oPayment.Cancel = True Then
            sLine = sLine & "S"
        Else
            sLine = sLine & Space(1)
        End If

        sLine = sLine & Space(1)

        ' The value date is filled only for status 02, and only when it is not 19900101.
        If oPayment.DATE_Value = "19900101" Or oPayment.StatusCode <> "02" Then
            sLine = sLine & New String("0", 6)
        Else
            sLine = sLine & Right$(oPayment.DATE_Value, 6)
        End If
        ' Charges are formatted without decimals and zero-padded to 9.
        sLine = sLine & PadLeft(Format(oPayment.MON_ChargesAmount, "###0"), 9, "0")

        If oPayment.StatusCode <> "02" Then
            sLine = sLine & "000000000000"
        Else
            sLine = sLine & PadLeft(CStr(Int(oPayment.MON_LocalExchRate)), 4, "0")
            sLine = sLine & PadRight(Mid$((Replace(CStr(Math.Round(oPayment.MON_LocalExchRate - Int(oPayment.MON_LocalExchRate), 8)), ",", "")), 2), 8, "0")
        End If

        sLine = sLine & Space(1)
        sLine = sLine & Space(16)
        sLine = sLine & Space(1)
        sLine = sLine & Space(10)

        ' Upper-casing applies to the whole record, names and references included.
        WriteBETFOR01 = UCase(sLine)

    End Function
    ''' <summary>
    ''' Builds the bank record of an international or TBIO payment. It holds the beneficiary bank's
    ''' SWIFT code, name and three address lines, the correspondent bank, the country code, and the
    ''' branch code prefixed by its type.
    ''' </summary>
    Private Function WriteBETFOR02(ByRef oPayment As Payment, ByRef nSequenceNoTotal As Double, ByRef sCompanyNo As String, ByRef sSpecial As String) As String

        Dim sLine As String

        'To solve problem with printing EMPTY string
        sLine = ""

        sLine = ApplicationHeader(False, (oPayment.StatusCode))

        sLine = sLine & "BETFOR02"

        If sCompanyNo <> "" Then
            sLine = sLine & PadLeft(sCompanyNo, 11, "0")
        Else
            sLine = sLine & sI_EnterpriseNo
        End If

        If bCurrentIsTBIO Then
            sLine = sLine & "00000000000"
        Else
            If sSpecial = "FENTEDEX_RETURN" Then
                sLine = sLine & PadRight(oPayment.I_Account, 11, " ")
            Else
                sLine = sLine & PadLeft(oPayment.I_Account, 11, "0")
            End If
        End If

        sLine = sLine & PadLeft(Str(nSequenceNoTotal), 4, "0")
        sLine = sLine & PadRight(Right(oPayment.Payment_ID, 6), 6, " ")

        'Bank
        sLine = sLine & PadRight(oPayment.BANK_SWIFTCode, 11, " ")
        sLine = sLine & PadRight(oPayment.BANK_Name, 35, " ")
        sLine = sLine & PadRight(oPayment.BANK_Adr1, 35, " ")
        sLine = sLine & PadRight(oPayment.BANK_Adr2, 35, " ")
        sLine = sLine & PadRight(oPayment.BANK_Adr3, 35, " ")
        sLine = sLine & PadRight(oPayment.BANK_SWIFTCodeCorrBank, 11, " ")

        'Checking length of countrycode. If not then add two spaces
        If Len(oPayment.BANK_CountryCode) <> 2 Then
            sLine = sLine & "  "
        Else
            sLine = sLine & oPayment.BANK_CountryCode
        End If

        ' Branch numbers carry a two-letter type prefix (FW, SC, BL or CH) inside the 15-character
        ' field; other types are written without a prefix.
        Select Case oPayment.BANK_BranchType
            Case BabelFiles.BankBranchType.Fedwire
                sLine = sLine & PadRight("FW" & oPayment.BANK_BranchNo, 15, " ")
            Case BabelFiles.BankBranchType.SortCode
                sLine = sLine & PadRight("SC" & oPayment.BANK_BranchNo, 15, " ")
            Case BabelFiles.BankBranchType.Bankleitzahl
                sLine = sLine & PadRight("BL" & oPayment.BANK_BranchNo, 15, " ")
            Case BabelFiles.BankBranchType.Chips
                sLine = sLine & PadRight("CH" & oPayment.BANK_BranchNo, 15, " ")
            Case Else
                sLine = sLine & PadRight(oPayment.BANK_BranchNo, 15, " ")
        End Select

        ' TBIO payments carry the debit account here, 35 characters wide, because the 11-character
        ' account field above holds zeros for them.
        If bCurrentIsTBIO Then
            sLine = sLine & PadRight(Trim$(oPayment.I_Account), 35, " ")
        Else
            sLine = sLine & Space(35)
        End If
        sLine = sLine & Space(26)


        WriteBETFOR02 = UCase(sLine)

    End Function

    ''' <summary>
    ''' Builds the payee record: payee account, name and three address lines of 35 characters each,
    ''' a country code that falls back to the bank's, and a 41-character telex or fax notification
    ''' block for notification parties 1 and 3.
    ''' </summary>
    Private Function WriteBETFOR03(ByRef oPayment As Payment, ByRef nSequenceNoTotal As Double, ByRef sCompanyNo As String, ByRef sSpecial As String) As String

        Dim sLine As String

        sLine = ApplicationHeader(False, (oPayment.StatusCode))

        sLine = sLine & "BETFOR03"

        If sCompanyNo <> "" Then
            sLine = sLine & PadLeft(sCompanyNo, 11, "0")
        Else
            sLine = sLine & sI_EnterpriseNo
        End If


        If bCurrentIsTBIO Then
            sLine = sLine & "00000000000"
        Else
            If sSpecial = "FENTEDEX_RETURN" Then
                sLine = sLine & PadRight(oPayment.I_Account, 11, " ")
            Else
                sLine = sLine & PadLeft(oPayment.I_Account, 11, "0")
            End If
        End If

        sLine = sLine & PadLeft(Str(nSequenceNoTotal), 4, "0")

        sLine = sLine & PadRight(Right(oPayment.Payment_ID, 6), 6, " ")

        ' Payment Payee
        sLine = sLine & PadRight(oPayment.E_Account, 35, " ")
        sLine = sLine & PadRight(oPayment.E_Name, 35, " ")
        sLine = sLine & PadRight(oPayment.E_Adr1, 35, " ")
        sLine = sLine & PadRight(oPayment.E_Adr2, 35, " ")
        sLine = sLine & PadRight(oPayment.E_Adr3, 35, " ")

        'Checking length of countrycode. If not then add two spaces
        If Len(oPayment.E_CountryCode) <> 2 Then
            'Added Bankcountrycode if it is there
            If Len(oPayment.BANK_CountryCode) = 2 Then
                sLine = sLine & oPayment.BANK_CountryCode
            Else
                sLine = sLine & "  "
            End If
        Else
            sLine = sLine & oPayment.E_CountryCode
        End If

        ' The block is filled only when both ident and attention are present. Telex is T plus 20
        ' plus 20 characters; fax is F and two spaces plus 18 plus 20; both make 41.
        If oPayment.NOTI_NotificationParty = 1 Or oPayment.NOTI_NotificationParty = 3 Then

            'The telex for notification at creditor's
            If oPayment.NOTI_NotificationType = "TELEX" Then
                If oPayment.NOTI_NotificationIdent = "" Or oPayment.NOTI_NotificationAttention = "" Then
                    sLine = sLine & Space(41)
                Else
                    sLine = sLine & "T"
                    sLine = sLine & PadRight(oPayment.NOTI_NotificationIdent, 20, " ")
                    sLine = sLine & PadRight(oPayment.NOTI_NotificationAttention, 20, " ")
                End If
            ElseIf oPayment.NOTI_NotificationType = "FAX" Then
                ' Fax for notification at creditor's
                If oPayment.NOTI_NotificationIdent = "" Or oPayment.NOTI_NotificationAttention = "" Then
                    sLine = sLine & Space(41)
                Else
                    sLine = sLine & "F  "
                    sLine = sLine & PadRight(oPayment.NOTI_NotificationIdent, 18, " ")
                    sLine = sLine & PadRight(oPayment.NOTI_NotificationAttention, 20, " ")
                End If
            Else
                sLine = sLine & Space(41)
            End If

        Else
            sLine = sLine & Space(41)
        End If
        sLine = sLine & Space(22)

        ' µ becomes A and ^ becomes a space before the record is upper-cased.
        sLine = Replace(sLine, "µ", "A")
        sLine = Replace(sLine, "^", " ")

        WriteBETFOR03 = UCase(sLine)

    End Function

    ''' <summary>
    ''' Builds one invoice record of an international or TBIO payment. It holds the Unique_Id or
    ''' first free text (35 characters), own reference, absolute amount with K for negative and D
    ''' otherwise, and central bank code and text from the invoice or the given defaults. It adds J
    ''' for own account, K when a Unique_Id is present, and the invoice serial for status 02.
    ''' </summary>
    Private Function WriteBETFOR04(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef iSerialNo As Double, ByRef nSequenceNoTotal As Double, ByRef sCompanyNo As String, Optional ByRef sNBCode As String = "", Optional ByRef sNBText As String = "", Optional ByRef sSpecial As String = "") As String

        Dim sLine As String
        Dim oFreeText As Freetext
        Dim i As Short

        i = 0
        sLine = ""

        sLine = ApplicationHeader(False, (oInvoice.StatusCode))

        sLine = sLine & "BETFOR04"

        If sCompanyNo <> "" Then
            sLine = sLine & PadLeft(sCompanyNo, 11, "0")
        Else
            sLine = sLine & sI_EnterpriseNo
        End If

        If bCurrentIsTBIO Then
            sLine = sLine & "00000000000"
        Else
            If sSpecial = "FENTEDEX_RETURN" Then
                sLine = sLine & PadRight(oPayment.I_Account, 11, " ")
            Else
                sLine = sLine & PadLeft(oPayment.I_Account, 11, "0")
            End If
        End If

        sLine = sLine & PadLeft(Str(nSequenceNoTotal), 4, "0")

        sLine = sLine & PadRight(Right(oPayment.Payment_ID, 6), 6, " ")

        ' A Unique_Id takes precedence over free text. With neither, i stays 0 and 35 spaces are
        ' written, so the field is always 35 characters wide.
        For Each oFreeText In oInvoice.Freetexts

            i = i + 1

            'Only the first freetext is written here, the others are skipped
            If i <= 1 Then
                If Not EmptyString(oInvoice.Unique_Id) Then
                    sLine = sLine & Left(oInvoice.Unique_Id & Space(35), 35)
                Else
                    sLine = sLine & Left(oFreeText.Text & Space(35), 35)
                End If
            End If
        Next oFreeText
        If oInvoice.Freetexts.Count = 0 And Not EmptyString(oInvoice.Unique_Id) Then
            i = i + 1
            sLine = sLine & Left(oInvoice.Unique_Id & Space(35), 35)
        End If
        If i = 0 Then
            sLine = sLine & Space(35)
        End If

        sLine = sLine & Left(oInvoice.REF_Own & Space(35), 35)

        ' The absolute amount is zero-padded to 15, and the sign goes in the next character.
        sLine = sLine & PadLeft(Str(System.Math.Abs(oInvoice.MON_InvoiceAmount)), 15, "0")
        'Amount sign
        If oInvoice.MON_InvoiceAmount < 0 Then
            sLine = sLine & "K"
        Else
            sLine = sLine & "D"
        End If

        'Statebank-code and -text
        If Not EmptyString(oInvoice.STATEBANK_Code) Then
            sLine = sLine & PadRight(oInvoice.STATEBANK_Code, 6, " ")
        Else
            ' A code of -1 is treated as no code.
            If sNBCode <> "-1" Then
                sLine = sLine & PadRight(sNBCode, 6, " ")
            Else
                sLine = sLine & Space(6)
            End If
        End If
        If Not EmptyString(oInvoice.STATEBANK_Text) Then
            sLine = sLine & PadRight(oInvoice.STATEBANK_Text, 60, " ")
        Else
            If Not EmptyString(sNBText) Then
                sLine = sLine & PadRight(sNBText, 60, " ")
            Else
                sLine = sLine & Space(60)
            End If
        End If

        If oPayment.ToOwnAccount Then
            sLine = sLine & "J"
        Else
            sLine = sLine & Space(1)
        End If
        sLine = sLine & Space(1)
        sLine = sLine & Space(6)
        sLine = sLine & Space(1)
        sLine = sLine & Space(6)

        sLine = sLine & Space(45)

        If Not EmptyString(oInvoice.Unique_Id) Then
            sLine = sLine & "K"
        Else
            sLine = sLine & Space(1)
        End If

        ' The serial is written only for status 02; other statuses give 000.
        If oInvoice.StatusCode <> "02" Then
            sLine = sLine & "000"
        Else
            sLine = sLine & PadLeft(Str(iSerialNo), 3, "0")
        End If

        sLine = sLine & Space(16)
        sLine = sLine & Space(8)

        WriteBETFOR04 = UCase(sLine)

    End Function

    ''' <summary>
    ''' Builds the payment record for a domestic payment that is not a mass payment, and resets the
    ''' BETFOR22/23 counters and structured-text state for the invoices that follow. It maps PayCode
    ''' through bbGetPayCode and may move DATE_Payment to a bank day. It checks the payee account
    ''' and postcode when the profile asks, and fills the amount, client and value-date fields
    ''' according to status.
    ''' </summary>
    Private Function WriteBETFOR21Invoice(ByRef oPayment As Payment, ByRef nSequenceNoTotal As Double, ByRef sCompanyNo As String, ByRef iFormat_ID As Short, ByRef sSpecial As String) As String

        Dim sLine As String
        Dim sPayCode As String
        Dim sMessage As String
        Dim iCounter As Short
        Dim oInvoice As Invoice

        ' A value of -1 lets the first BETFOR23 of this payment decide between structured and free
        ' text.
        iStructuredPayment = -1 'This is the beginning of structured payment
        iNoOfBETFOR22_23 = 0
        iNoOfTextLinesInBETFOR23 = 0

        sPayCode = bb_utils.bbGetPayCode(Trim$(oPayment.PayCode), "TELEPAY", "", False, "", False)

        ' A missing or all-zero payee account forces pay code 603.
        If oPayment.E_Account = "00000000000" Or Len(oPayment.E_Account) = 0 Then
            sPayCode = "603"
        End If

        'To solve problem with printing EMPTY string
        sLine = ""

        sLine = ApplicationHeader(False, (oPayment.StatusCode))

        sLine = sLine & "BETFOR21"

        If sCompanyNo <> "" Then
            sLine = sLine & PadLeft(sCompanyNo, 11, "0")
        Else
            sLine = sLine & sI_EnterpriseNo
        End If

        sLine = sLine & PadLeft(oPayment.I_Account, 11, "0")

        sLine = sLine & PadLeft(Str(nSequenceNoTotal), 4, "0")

        sLine = sLine & PadRight(Right(oPayment.Payment_ID, 6), 6, " ")

        ' ZALVOTRO keeps the payment date from the file and skips the account and zip checks.
        If UCase(sSpecial) <> "ZALVOTRO" Then 'Currently setup to have "payment date" as date in the file.
            If oPayment.VB_ProfileInUse Then
                If oPayment.VB_Profile.FileSetups(iFormat_ID).ChangeDateAll Then
                    oPayment.DATE_Payment = DateToString(GetBankday(System.DateTime.Today, "NO", 0))
                End If
            End If
            If oPayment.VB_ProfileInUse Then
                ' Unlike in BETFOR01, a payment date equal to today also counts as due here.
                If StringToDate(oPayment.DATE_Payment) <= System.DateTime.Today Then
                    If oPayment.VB_Profile.FileSetups(iFormat_ID).ChangeDateDue Then
                        oPayment.DATE_Payment = DateToString(GetBankday(System.DateTime.Today, "NO", 0))
                    End If
                End If
            End If
        End If


        sLine = sLine & Right$(oPayment.DATE_Payment, 6)
        sLine = sLine & Left$(oPayment.REF_Own & Space(30), 30)

        sLine = sLine & Space(1) ' BLANK

        ' The same missing-account case, or PayCode 160, writes a fixed account value and pay code
        ' 603.
        If oPayment.E_Account = "00000000000" Or Len(oPayment.E_Account) = 0 Or oPayment.PayCode = "160" Then
            sLine = sLine & "00000000019"
            sPayCode = "603"
        Else
            sLine = sLine & PadRight(oPayment.E_Account, 11, " ")
        End If

        If UCase(sSpecial) <> "ZALVOTRO" Then
            If oPayment.VB_ProfileInUse Then
                If oPayment.VB_Profile.FileSetups(iFormat_ID).CtrlAccount Then
                    ' With CtrlAccount set, the payee account must pass CheckAccountNoNOR, or
                    ' error 35047 stops the export; the amount in the message is divided by 100.
                    If Not CheckAccountNoNOR(oPayment.E_Account) Then

                        sMessage = LRS(35047, oPayment.E_Account, "Telepay2")
                        sMessage = sMessage & vbCrLf & vbCrLf & LRS(35001, "") & sImportFilename
                        sMessage = sMessage & vbCrLf & LRS(35030) & oPayment.I_Account
                        sMessage = sMessage & vbCrLf & LRS(35032) & oPayment.REF_Own
                        sMessage = sMessage & vbCrLf & LRS(35002, "") & CStr(oPayment.MON_InvoiceAmount / 100)
                        sMessage = sMessage & vbCrLf & LRS(35031) & oPayment.E_Account
                        sMessage = sMessage & vbCrLf & LRS(35003, "") & oPayment.E_Name
                        Err.Raise(35047, , sMessage)
                    End If
                End If
            End If
        End If

        sLine = sLine & PadRight(oPayment.E_Name, 30, " ")
        sLine = sLine & PadRight(oPayment.E_Adr1, 30, " ")
        sLine = sLine & PadRight(oPayment.E_Adr2, 30, " ")

        ' A postcode that is not 4 characters, or is 0000, raises 35046 when CtrlZip is set;
        ' otherwise 9999 is written in its place.
        If Len(Trim(oPayment.E_Zip)) <> 4 Or oPayment.E_Zip = "0000" Then
            If UCase(sSpecial) <> "ZALVOTRO" Then
                If oPayment.VB_ProfileInUse Then
                    If oPayment.VB_Profile.FileSetups(iFormat_ID).CtrlZip Then
                        sMessage = LRS(35046, oPayment.E_Zip, "Telepay2")
                        sMessage = sMessage & vbCrLf & vbCrLf & LRS(35001, "") & sImportFilename
                        sMessage = sMessage & vbCrLf & LRS(35030) & oPayment.I_Account
                        sMessage = sMessage & vbCrLf & LRS(35032) & oPayment.REF_Own
                        sMessage = sMessage & vbCrLf & LRS(35002, "") & CStr(oPayment.MON_InvoiceAmount / 100)
                        sMessage = sMessage & vbCrLf & LRS(35031) & oPayment.E_Account
                        sMessage = sMessage & vbCrLf & LRS(35003, "") & oPayment.E_Name
                        Err.Raise(35046, , sMessage)
                    Else
                        sLine = sLine & "9999"
                    End If
                Else
                    sLine = sLine & "9999"
                End If
            Else
                sLine = sLine & "9999"
            End If
        Else
            sLine = sLine & PadRight(oPayment.E_Zip, 4, " ")
        End If


        ' An empty city is written as OSLO.
        If Len(Trim$(oPayment.E_City)) = 0 Then
            sLine = sLine & PadRight("OSLO", 26, " ")
        Else
            sLine = sLine & PadRight(oPayment.E_City, 26, " ")
        End If

        ' Own-account transfers carry the first invoice's amount and type E; other payments carry
        ' zeros and type F.
        If oPayment.ToOwnAccount Then
            'Amount from the first invoice only
            iCounter = 0
            For Each oInvoice In oPayment.Invoices
                iCounter = iCounter + 1
                If iCounter <= 1 Then
                    sLine = sLine & PadLeft(Str(oInvoice.MON_InvoiceAmount), 15, "0")
                End If
            Next oInvoice
        Else
            sLine = sLine & New String("0", 15)
        End If

        sLine = sLine & sPayCode

        If oPayment.ToOwnAccount Then
            ' BETFOR21 for own account
            sLine = sLine & "E"
        Else
            sLine = sLine & "F"
        End If

        If oPayment.Cancel = True Then
            sLine = sLine & "S"
        Else
            sLine = sLine & Space(1)
        End If


        ' Transferred amount: zeros for status 00; for an empty status, zeros unless the file came
        ' from a bank; otherwise the amount.
        If oPayment.StatusCode = "00" Then
            sLine = sLine & New String("0", 15)
        ElseIf oPayment.StatusCode = "" Then
            If bFileFromBank = False Then
                sLine = sLine & New String("0", 15)
            Else
                sLine = sLine & PadLeft(Str(oPayment.MON_TransferredAmount), 15, "0")
            End If
        Else
            sLine = sLine & PadLeft(Str(oPayment.MON_TransferredAmount), 15, "0")
        End If


        If Len(oPayment.I_Client) > 0 Then
            sLine = sLine & PadRight(oPayment.I_Client, 5, " ")
        Else
            sLine = sLine & New String("0", 5)
        End If


        ' The value date is filled only when it is set and the status is not 00.
        If oPayment.DATE_Value = "19900101" Or oPayment.StatusCode = "00" Then
            sLine = sLine & New String("0", 6)
        Else
            sLine = sLine & Right(oPayment.DATE_Value, 6)
        End If

        If oPayment.StatusCode = "00" Then
            sLine = sLine & New String("0", 6)
        Else
            sLine = sLine & New String("0", 6)
        End If


        ' The TORVILORRETUR specials set a D flag when the payment has a status text.
        If sSpecial = "TORVILORRETURUTBET" Or sSpecial = "TORVILORRETURINNBET" Then
            If Not EmptyString(oPayment.StatusText) Then
                sLine = sLine & "D"
            Else
                sLine = sLine & Space(1)
            End If
        Else
            sLine = sLine & Space(1)
        End If
        sLine = sLine & Space(9)

        sLine = sLine & New String("0", 10)

        WriteBETFOR21Invoice = UCase(sLine)

    End Function
    ''' <summary>
    ''' Builds the BETFOR21 that opens a group of M or S payments, carrying the summed
    ''' nTransferredAmount. The payee name and address fields are blank, and the type letter is L
    ''' for S and M otherwise. Like WriteBETFOR21Invoice, it resets the BETFOR22/23 counters and the
    ''' structured-text state.
    ''' </summary>
    Private Function WriteBETFOR21Mass(ByRef oPayment As Payment, ByRef nSequenceNoTotal As Double, ByRef sCompanyNo As String, ByRef nTransferredAmount As Double, ByRef iFormat_ID As Short) As String

        Dim sLine As String
        Dim sPayCode As String
        Dim sMessage As String

        iStructuredPayment = -1 'This is the beginning of structured payment
        iNoOfBETFOR22_23 = 0
        iNoOfTextLinesInBETFOR23 = 0

        'To solve problem with printing EMPTY string
        sLine = ""

        sLine = ApplicationHeader(False, (oPayment.StatusCode))

        sLine = sLine & "BETFOR21"

        If sCompanyNo <> "" Then
            sLine = sLine & PadLeft(sCompanyNo, 11, "0")
        Else
            sLine = sLine & sI_EnterpriseNo
        End If


        sPayCode = bb_utils.bbGetPayCode(Trim$(oPayment.PayCode), "TELEPAY", "M", False, "", False)
        ' For pay code 621, the payment's own reference is replaced by its statement text before
        ' it is written, and the change stays on the payment.
        If sPayCode = "621" Then
            If Len(oPayment.Text_E_Statement) > 0 Then
                oPayment.REF_Own = oPayment.Text_E_Statement
            End If
        End If

        sLine = sLine & PadLeft(oPayment.I_Account, 11, "0")

        sLine = sLine & PadLeft(Str(nSequenceNoTotal), 4, "0")
        sLine = sLine & PadRight(Right(oPayment.Payment_ID, 6), 6, " ")

        If oPayment.VB_ProfileInUse Then
            If oPayment.VB_Profile.FileSetups(iFormat_ID).ChangeDateAll Then
                oPayment.DATE_Payment = DateToString(GetBankday(System.DateTime.Today, "NO", 0))
            End If
        End If
        If oPayment.VB_ProfileInUse Then
            If StringToDate(oPayment.DATE_Payment) <= System.DateTime.Today Then
                If oPayment.VB_Profile.FileSetups(iFormat_ID).ChangeDateDue Then
                    oPayment.DATE_Payment = DateToString(GetBankday(System.DateTime.Today, "NO", 0))
                End If
            End If
        End If
        sLine = sLine & Right$(oPayment.DATE_Payment, 6)
        sLine = sLine & Left$(oPayment.REF_Own & Space(30), 30)

        sLine = sLine & Space(1)

        ' An 11-character payee account gives blanks here; any other length gives zeros.
        If Len(Trim$(oPayment.E_Account)) = 11 Then
            sLine = sLine & Space(11)
        Else
            sLine = sLine & "00000000000"
        End If

        If oPayment.VB_ProfileInUse Then
            If oPayment.VB_Profile.FileSetups(iFormat_ID).CtrlAccount Then
                If Not CheckAccountNoNOR(oPayment.E_Account) Then
                    sMessage = LRS(35047, oPayment.E_Account, "Telepay2")
                    sMessage = sMessage & vbCrLf & vbCrLf & LRS(35001, "") & sImportFilename
                    sMessage = sMessage & vbCrLf & LRS(35030) & oPayment.I_Account
                    sMessage = sMessage & vbCrLf & LRS(35032) & oPayment.REF_Own
                    sMessage = sMessage & vbCrLf & LRS(35002, "") & CStr(oPayment.MON_InvoiceAmount / 100)
                    sMessage = sMessage & vbCrLf & LRS(35031) & oPayment.E_Account
                    sMessage = sMessage & vbCrLf & LRS(35003, "") & oPayment.E_Name
                    Err.Raise(35047, , sMessage)
                End If
            End If
        End If
        sLine = sLine & Space(30)
        sLine = sLine & Space(30)
        sLine = sLine & Space(30)
        sLine = sLine & "0000"

        sLine = sLine & Space(26)
        sLine = sLine & New String("0", 15)
        sLine = sLine & sPayCode

        If oPayment.PayType = "S" Then
            sLine = sLine & "L"
        Else
            sLine = sLine & "M"
        End If

        If oPayment.Cancel = True Then
            sLine = sLine & "S"
        Else
            sLine = sLine & Space(1)
        End If

        ' The summed amount is written only for status 02.
        If oPayment.StatusCode <> "02" Then
            sLine = sLine & New String("0", 15)
        Else
            sLine = sLine & PadLeft(Str(nTransferredAmount), 15, "0")
        End If
        If Len(oPayment.I_Client) > 0 Then
            sLine = sLine & PadRight(oPayment.I_Client, 5, " ")
        Else
            sLine = sLine & New String("0", 5)
        End If

        If oPayment.DATE_Value = "19900101" Or oPayment.StatusCode = "00" Then
            sLine = sLine & New String("0", 6)
        Else
            sLine = sLine & Right(oPayment.DATE_Value, 6)
        End If

        If oPayment.StatusCode = "00" Then
            sLine = sLine & New String("0", 6)
        Else
            sLine = sLine & New String("0", 6)
        End If


        sLine = sLine & Space(1)
        sLine = sLine & Space(9)
        sLine = sLine & Space(10)

        WriteBETFOR21Mass = UCase(sLine)

    End Function
    ''' <summary>
    ''' Builds one mass-payment line per invoice: payee account and name, absolute amount, cancel
    ''' flag, own reference, Extra1 and serial. It counts BETFOR22 and BETFOR23 records since the
    ''' last BETFOR21 and raises 35044 past 9999, unless a profile is in use and its RejectWrong is
    ''' off.
    ''' </summary>
    Private Function WriteBETFOR22(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef iSerialNo As Double, ByRef nSequenceNoTotal As Double, ByRef sCompanyNo As String, ByRef iFormat_ID As Short) As String

        Dim sLine As String
        Dim sMessage As String

        iNoOfBETFOR22_23 = iNoOfBETFOR22_23 + 1 ' Add one more BETFOR22 or BETFOR23
        If iNoOfBETFOR22_23 > 9999 Then
            sMessage = LRS(35044, oPayment.MON_InvoiceCurrency, "Telepay2")
            sMessage = sMessage & vbCrLf & vbCrLf & LRS(35001, "") & sImportFilename
            sMessage = sMessage & vbCrLf & LRS(35030) & oPayment.I_Account
            sMessage = sMessage & vbCrLf & LRS(35032) & oPayment.REF_Own
            sMessage = sMessage & vbCrLf & LRS(35002, "") & CStr(oPayment.MON_InvoiceAmount / 100)
            sMessage = sMessage & vbCrLf & LRS(35031) & oPayment.E_Account
            sMessage = sMessage & vbCrLf & LRS(35003, "") & oPayment.E_Name
            If oPayment.VB_ProfileInUse Then
                If oPayment.VB_Profile.FileSetups(iFormat_ID).RejectWrong Then
                    Err.Raise(35044, , sMessage)
                End If
            Else
                Err.Raise(35044, , sMessage)
            End If
        End If

        'To solve problem with printing EMPTY string
        sLine = ""

        sLine = ApplicationHeader(False, (oInvoice.StatusCode))

        sLine = sLine & "BETFOR22"

        If sCompanyNo <> "" Then
            sLine = sLine & PadLeft(sCompanyNo, 11, "0")
        Else
            sLine = sLine & sI_EnterpriseNo
        End If
        sLine = sLine & PadLeft(oPayment.I_Account, 11, "0")
        sLine = sLine & PadLeft(Str(nSequenceNoTotal), 4, "0")
        ' Status 00 leaves the invoice id blank, and status 00 or an empty status writes serial
        ' 0000.
        If oInvoice.StatusCode = "00" Then
            sLine = sLine & Space(6)
        Else
            sLine = sLine & PadLeft(oInvoice.Invoice_ID, 6, " ")
        End If
        sLine = sLine & PadRight(oPayment.E_Account, 11, " ")
        sLine = sLine & PadRight(oPayment.E_Name, 30, " ")
        sLine = sLine & PadLeft(Str(System.Math.Abs(oInvoice.MON_InvoiceAmount)), 15, "0")
        If oPayment.Cancel Then
            sLine = sLine & "S"
        Else
            sLine = sLine & Space(1)
        End If
        sLine = sLine & Left(oInvoice.REF_Own & Space(35), 35)
        sLine = sLine & Space(110)
        sLine = sLine & PadRight(oInvoice.Extra1, 10, " ")
        If oInvoice.StatusCode = "00" Or Len(Trim$(oInvoice.StatusCode)) = 0 Then
            sLine = sLine & "0000"
        Else
            sLine = sLine & PadLeft(Str(iSerialNo), 4, "0")
        End If
        sLine = sLine & Space(1)
        sLine = sLine & Space(23)

        WriteBETFOR22 = UCase(sLine)

    End Function

    ''' <summary>
    ''' Builds one invoice text record for a domestic payment. A Unique_Id is written as a
    ''' 27-character structured reference, and an invoice number as the EM case with invoice number,
    ''' customer number and date. Otherwise up to three 40-character free texts are written,
    ''' starting at iCount, and iCount is advanced for the caller's loop. It enforces the 999-record
    ''' limit, the 25-line text limit and the rule against mixing structured and free-text records
    ''' within one payment.
    ''' </summary>
    Private Function WriteBETFOR23(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef iSerialNo As Double, ByRef iCount As Integer, ByRef nSequenceNoTotal As Double, ByRef sCompanyNo As String, ByRef iFormat_ID As Short, ByRef sSpecial As String) As String

        Dim sLine As String
        Dim sMessage As String
        Dim i As Short
        Dim bFreeTextAdded As Boolean

        iNoOfBETFOR22_23 = iNoOfBETFOR22_23 + 1 ' Add one more BETFOR22 or BETFOR23
        ' Shares its counter with BETFOR22 but has a lower limit; a profile with RejectWrong off
        ' lets the record through.
        If iNoOfBETFOR22_23 > 999 Then
            sMessage = LRS(35043, oPayment.MON_InvoiceCurrency, "Telepay2")
            sMessage = sMessage & vbCrLf & vbCrLf & LRS(35001, "") & sImportFilename
            sMessage = sMessage & vbCrLf & LRS(35030) & oPayment.I_Account
            sMessage = sMessage & vbCrLf & LRS(35032) & oPayment.REF_Own
            sMessage = sMessage & vbCrLf & LRS(35002, "") & CStr(oPayment.MON_InvoiceAmount / 100)
            sMessage = sMessage & vbCrLf & LRS(35031) & oPayment.E_Account
            sMessage = sMessage & vbCrLf & LRS(35003, "") & oPayment.E_Name
            If oPayment.VB_ProfileInUse Then
                If oPayment.VB_Profile.FileSetups(iFormat_ID).RejectWrong Then
                    Err.Raise(35043, , sMessage)
                End If
            Else
                Err.Raise(35043, , sMessage)
            End If
        End If

        'To solve problem with printing EMPTY string
        sLine = ""

        sLine = ApplicationHeader(False, (oInvoice.StatusCode))

        sLine = sLine & "BETFOR23"

        If sCompanyNo <> "" Then
            sLine = sLine & PadLeft(sCompanyNo, 11, "0")
        Else
            sLine = sLine & sI_EnterpriseNo
        End If

        sLine = sLine & PadLeft(oPayment.I_Account, 11, "0")

        sLine = sLine & PadLeft(Str(nSequenceNoTotal), 4, "0")
        If oInvoice.StatusCode = "00" Then
            sLine = sLine & Space(6)
        Else
            sLine = sLine & PadRight(Right(oPayment.Payment_ID, 6), 6, " ")
        End If
        i = 0

        If Not EmptyString(oInvoice.Unique_Id) Then
            sLine = sLine & Space(120)
            sLine = sLine & PadRight(oInvoice.Unique_Id, 27, " ")
            ' Setting iCount past the text count ends the caller's loop after this record.
            iCount = oInvoice.Freetexts.Count + 2
            bFreeTextAdded = True
        Else
            If Not EmptyString(oInvoice.InvoiceNo) Then ' The EM-case
                sLine = sLine & Space(147)
                bFreeTextAdded = True
            Else
                ' Up to three texts are written, each cut to 40 characters. PadLine then fills the
                ' record to 227 characters: 40 for the header, 40 for the fixed fields and 147 for
                ' the text.
                If oInvoice.Freetexts.Count >= iCount Then
                    For i = 1 To 3 Step 1
                        If oInvoice.Freetexts.Count >= iCount Then
                            sLine = sLine & PadRight(Left(oInvoice.Freetexts.Item(iCount).Text, 40), 40, " ")
                            iCount = iCount + 1
                            iNoOfTextLinesInBETFOR23 = iNoOfTextLinesInBETFOR23 + 1
                        End If
                    Next i
                    sLine = resource.PadLine(sLine, 227, " ")
                    If iNoOfTextLinesInBETFOR23 > 25 And oInvoice.StatusCode = "00" Then
                        sMessage = LRS(35045, oPayment.MON_InvoiceCurrency, "Telepay2")
                        sMessage = sMessage & vbCrLf & vbCrLf & LRS(35001, "") & sImportFilename
                        sMessage = sMessage & vbCrLf & LRS(35030) & oPayment.I_Account
                        sMessage = sMessage & vbCrLf & LRS(35032) & oPayment.REF_Own
                        sMessage = sMessage & vbCrLf & LRS(35002, "") & CStr(oPayment.MON_InvoiceAmount / 100)
                        sMessage = sMessage & vbCrLf & LRS(35031) & oPayment.E_Account
                        sMessage = sMessage & vbCrLf & LRS(35003, "") & oPayment.E_Name
                        If oPayment.VB_ProfileInUse Then
                            If oPayment.VB_Profile.FileSetups(iFormat_ID).RejectWrong Then
                                Err.Raise(35045, , sMessage)
                            Else
                                Err.Raise(35045, , sMessage)
                            End If
                        End If
                    End If
                Else
                    ' When no text is left, a single dot marks the text field.
                    sLine = sLine & "." & Space(146)
                End If
                bFreeTextAdded = False
            End If
        End If

        'Control that we have no mix of structured and unstructured records pr invoice
        '(iStructuredPayment = 0 means unstructured in previous BETFOR23-record)
        If iStructuredPayment > -1 Then
            If (iStructuredPayment = 0 And bFreeTextAdded) Or (iStructuredPayment = 1 And Not bFreeTextAdded) Then
                sMessage = LRS(35042, oPayment.MON_InvoiceCurrency, "Telepay2")
                sMessage = sMessage & vbCrLf & vbCrLf & LRS(35001, "") & sImportFilename
                sMessage = sMessage & vbCrLf & LRS(35030) & oPayment.I_Account
                sMessage = sMessage & vbCrLf & LRS(35032) & oPayment.REF_Own
                sMessage = sMessage & vbCrLf & LRS(35002, "") & CStr(oPayment.MON_InvoiceAmount / 100)
                sMessage = sMessage & vbCrLf & LRS(35031) & oPayment.E_Account
                sMessage = sMessage & vbCrLf & LRS(35003, "") & oPayment.E_Name
                If oPayment.VB_ProfileInUse Then
                    If oPayment.VB_Profile.FileSetups(iFormat_ID).RejectWrong Then
                        Err.Raise(35042, , sMessage)
                    End If
                Else
                    Err.Raise(35042, , sMessage)
                End If
            End If
        End If
        If bFreeTextAdded Then
            iStructuredPayment = 1
        Else
            iStructuredPayment = 0
        End If

        sLine = sLine & Left$(oInvoice.REF_Own & Space(30), 30)

        ' An iCount above 4 means at least three texts were used before this record, so it is a
        ' continuation record. It carries amount 0 and sign D, so only the first record of a
        ' free-text invoice holds the amount.
        If iCount > 4 And Len(Trim$(oInvoice.Unique_Id)) = 0 Then
            sLine = sLine & New String("0", 15)
        Else
            sLine = sLine & PadLeft(Str(System.Math.Abs(oInvoice.MON_InvoiceAmount)), 15, "0")
        End If

        ' A cancelled invoice that is marked for a special report gets a minus sign instead of D
        ' or K.
        If oInvoice.Cancel And oInvoice.ToSpecialReport Then
            sLine = sLine & "-"
        Else
            If iCount > 4 And Len(Trim$(oInvoice.Unique_Id)) = 0 Then
                sLine = sLine & "D"
            ElseIf oInvoice.MON_InvoiceAmount < 0 Then
                sLine = sLine & "K"
            Else
                sLine = sLine & "D"
            End If
        End If

        If Len(Trim$(oInvoice.InvoiceNo)) > 0 And Len(Trim$(oInvoice.Unique_Id)) = 0 Then
            'EM
            sLine = sLine & PadRight(oInvoice.InvoiceNo, 20, " ")
        Else
            'E.g. Freetext
            sLine = sLine & Space(20)
        End If
        ' The serial is written for status 01 and 02; other statuses give 000.
        If oInvoice.StatusCode <> "02" And oInvoice.StatusCode <> "01" Then
            sLine = sLine & "000"
        Else
            If oInvoice.StatusCode = "" Then
                If bFileFromBank = False Then
                    sLine = sLine & "000"
                Else
                    sLine = sLine & PadLeft(Str(iSerialNo), 3, "0")
                End If
            Else
                sLine = sLine & PadLeft(Str(iSerialNo), 3, "0")
            End If
        End If
        ' Same D-flag rule as in WriteBETFOR21Invoice.
        If sSpecial = "TORVILORRETURUTBET" Or sSpecial = "TORVILORRETURINNBET" Then
            If Not EmptyString(oPayment.StatusText) Then
                sLine = sLine & "D"
            Else
                sLine = sLine & Space(1)
            End If
        Else
            sLine = sLine & Space(1)
        End If
        If Len(Trim$(oInvoice.CustomerNo)) > 0 And Len(Trim$(oInvoice.Unique_Id)) = 0 Then
            sLine = sLine & PadRight(oInvoice.CustomerNo, 15, " ")
        Else
            sLine = sLine & Space(15)
        End If
        If Len(Trim$(oInvoice.InvoiceNo)) > 0 And Len(Trim$(oInvoice.Unique_Id)) = 0 Then
            sLine = sLine & PadLeft(oInvoice.InvoiceDate, 8, " ")
        Else
            sLine = sLine & Space(8)
        End If

        WriteBETFOR23 = UCase(sLine)

    End Function

    ''' <summary>
    ''' Builds the batch end record: header with the BETFOR99 flag, company number, sequence number,
    ''' production month-day, record count and version stamp. nBETFORnumber counts the records
    ''' written since the BETFOR00, and the +1 includes this record.
    ''' </summary>
    Private Function WriteBETFOR99(ByRef oBatch As Batch, ByRef nBETFORnumber As Double, ByRef nSequenceNoTotal As Double, ByRef sCompanyNo As String, ByRef sVersion As String, Optional ByVal sSpecial As String = "") As String

        Dim sLine As String

        sLine = ""

        ' The TBIO letter follows the group just written (bLastWasTBIO), not the current payment.
        If bLastWasTBIO Then
            sLine = ApplicationHeader(False, oBatch.StatusCode, True, True)
        Else
            sLine = ApplicationHeader(False, oBatch.StatusCode, True, False)
        End If

        sLine = sLine & "BETFOR99"

        If sCompanyNo <> "" Then
            sLine = sLine & PadLeft(sCompanyNo, 11, "0")
        Else
            sLine = sLine & sI_EnterpriseNo
        End If

        sLine = sLine & Space(11)
        sLine = sLine & PadLeft(Str(nSequenceNoTotal), 4, "0")
        sLine = sLine & Space(6)

        If oBatch.DATE_Production <> "19900101" Then
            sLine = sLine & Right$(oBatch.DATE_Production, 4)
        Else
            sLine = sLine & VB6.Format(Now(), "MMDD")
        End If

        sLine = sLine & Space(4)
        sLine = sLine & Space(15)
        ' Example: BETFOR00, BETFOR21 and two BETFOR23 leave nBETFORnumber at 4, so 00005 is
        ' written.
        sLine = sLine & PadLeft((Str(nBETFORnumber + 1)), 5, "0")
        sLine = sLine & Space(163)
        sLine = sLine & Space(4)
        sLine = sLine & Space(1)
        sLine = sLine & Space(1)
        sLine = sLine & Space(1)
        sLine = sLine & Space(18)
        ' Version stamp: a fixed tag chosen by integrator mode, followed by sVersion with its dots
        ' removed, padded to 16.
        If bVismaIntegrator Then
            sLine = sLine & PadRight("VISMABABELB" & Replace(sVersion, ".", ""), 16, " ")
        Else
            sLine = sLine & PadRight("PELNOVIKP" & Replace(sVersion, ".", ""), 16, " ")
        End If
        ' Pads the record to 320 characters, the length that WriteLine_Renamed splits into four
        ' lines.
        sLine = PadRight(sLine, 320, " ")

        WriteBETFOR99 = sLine

    End Function
    ''' <summary>
    ''' Builds the 40-character header at the start of every record and maintains the header counter
    ''' gb. A status of -1 or +1 only moves gb and returns an empty string. Otherwise it returns
    ''' AH2, the status, a four-letter type code, the month-day, gb as six digits and fixed filler.
    ''' An empty status becomes 00 or 02 according to bFileFromBank and is written back through
    ''' ByRef.
    ''' </summary>
    Function ApplicationHeader(ByRef bFirstLine As Boolean, ByRef sStatusCode As String, Optional ByRef bISBetfor99 As Boolean = False, Optional ByRef TBIOfor99 As Boolean = False) As String

        Dim sLine As String
        If sStatusCode = "-1" Then
            gb = gb - 1
            sLine = ""
        ElseIf sStatusCode = "+1" Then
            gb = gb + 1
            sLine = ""
        Else
            ' A first line restarts counting at 1, and every other header takes the next number.
            ' So when a built record is not written, gb must be given back with -1.
            If bFirstLine Then
                gb = 1
            Else
                gb = gb + 1
            End If

            If sStatusCode = "" Then
                If bFileFromBank = False Then
                    sStatusCode = "00"
                Else
                    sStatusCode = "02"
                End If

            End If

            sLine = ""

            sLine = "AH2"
            sLine = sLine & sStatusCode
            If sStatusCode = "00" Then
                If bISBetfor99 Then
                    If TBIOfor99 Then
                        sLine = sLine & "TBIO"
                    Else
                        If bDomestic Then
                            sLine = sLine & "TBII"
                        Else
                            sLine = sLine & "TBIU"
                        End If
                    End If
                Else
                    If bCurrentIsTBIO Then
                        sLine = sLine & "TBIO"
                    Else
                        If bDomestic Then
                            sLine = sLine & "TBII"
                        Else
                            sLine = sLine & "TBIU"
                        End If
                    End If
                End If
            ElseIf Val(sStatusCode) > 2 Then
                If bISBetfor99 Then
                    If TBIOfor99 Then
                        sLine = sLine & "TBMO"
                    Else
                        If bDomestic Then
                            sLine = sLine & "TBMI"
                        Else
                            sLine = sLine & "TBMU"
                        End If
                    End If
                Else
                    If bCurrentIsTBIO Then
                        sLine = sLine & "TBMO"
                    Else
                        If bDomestic Then
                            sLine = sLine & "TBMI"
                        Else
                            sLine = sLine & "TBMU"
                        End If
                    End If
                End If
            Else
                If bISBetfor99 Then
                    If TBIOfor99 Then
                        sLine = sLine & "TBRO"
                    Else
                        If bDomestic Then
                            sLine = sLine & "TBRI"
                        Else
                            sLine = sLine & "TBRU"
                        End If
                    End If
                Else
                    If bCurrentIsTBIO Then
                        sLine = sLine & "TBRO"
                    Else
                        If bDomestic Then
                            sLine = sLine & "TBRI"
                        Else
                            sLine = sLine & "TBRU"
                        End If
                    End If
                End If
            End If
            ' sTransDate is set per batch, and a blank value means today's month-day.
            If Trim$(sTransDate) = "" Then
                sLine = sLine & VB6.Format(Now(), "MMDD")
            Else
                sLine = sLine & sTransDate
            End If
            sLine = sLine & PadLeft(Str(gb), 6, "0")

            sLine = sLine & Space(8)
            sLine = sLine & Space(11)
            sLine = sLine & "04"

        End If
        ApplicationHeader = sLine

    End Function

    ''' <summary>
    ''' Writes one 320-character record as four 80-character lines, ending each with LF for Unix or
    ''' with the stream's WriteLine terminator otherwise. It then counts the record in nNoOfBETFOR
    ''' and advances the sequence number, so each record is numbered one higher than the one before.
    ''' </summary>
    Private Function WriteLine_Renamed(ByRef sLine As String, ByRef nNoOfBETFOR As Double, ByRef nSequenceNoTotal As Double, ByRef bUnix As Boolean) As Boolean

        Try

            If bUnix Then
                oFile.Write(Mid(sLine, 1, 80) & vbLf)
                oFile.Write(Mid(sLine, 81, 80) & vbLf)
                oFile.Write(Mid(sLine, 161, 80) & vbLf)
                oFile.Write(Mid(sLine, 241, 80) & vbLf)
            Else
                oFile.WriteLine(Mid(sLine, 1, 80))
                oFile.WriteLine(Mid(sLine, 81, 80))
                oFile.WriteLine(Mid(sLine, 161, 80))
                oFile.WriteLine(Mid(sLine, 241, 80))

            End If
            nNoOfBETFOR = nNoOfBETFOR + 1

            nSequenceNoTotal = nSequenceNoTotal + 1
            ' Example: a record written with 9999 leaves the counter at 0 for the next record.
            If nSequenceNoTotal > 9999 Then
                nSequenceNoTotal = 0
            End If


        Catch ex As Exception

            Throw New Payment.PaymentException("Function: WriteLine_Renamed" & vbCrLf & ex.Message & vbCrLf & sLine, ex)

        End Try

    End Function

    ''' <summary>
    ''' Reads the stored sequence number for an enterprise/branch pair from the bbParameter table of
    ''' sBBDatabase. It reads under read-uncommitted isolation and scans the SEQ# rows of the
    ''' profile id passed in as iFilenameInNo. It returns the Value of the first row whose second
    ''' and third #-separated BB_ID parts equal the enterprise and branch, or -1 when none match.
    ''' Isolation is set back to read committed before it returns.
    ''' </summary>
    Private Function Visma_RetrieveSequenceNumber(ByVal oExternalReadConnection As valdeNia.DAL, ByVal sI_EnterpriseNo As String, ByVal sI_Branch As String, ByVal iFilenameInNo As Integer, ByVal sBBDatabase As String) As Integer
        Dim sMySQL As String
        Dim sErrorString As String


        sErrorString = "Find sequence from database for " & sI_EnterpriseNo & "/" & sI_Branch

        oExternalReadConnection.SQL = "set transaction isolation level read uncommitted"
        ' A failed execute, or an affected-row count other than -1 from the SET statement, is
        ' treated as an error.
        If oExternalReadConnection.ExecuteNonQuery Then
            If oExternalReadConnection.RecordsAffected <> -1 Then
                Throw New System.Exception("Visma_RetrieveSequenceNumber" & vbNewLine & LRS(35307, "'uncomitted'"))
            End If
        Else
            Throw New System.Exception(LRSCommon(45002) & vbNewLine & oExternalReadConnection.ErrorMessage)
        End If

        ' Use schema when accessing all PelnoVik tables
        sMySQL = "SELECT BB_ID,Value FROM " & sBBDatabase & ".dbo.bbParameter " & _
                        "WHERE SubString(BB_ID,1,4) = 'SEQ#' AND ProfileID =" & Str(iFilenameInNo)
        sErrorString = "Select sequencenumber"

        oExternalReadConnection.SQL = sMySQL

        If oExternalReadConnection.Reader_Execute Then
            If oExternalReadConnection.Reader_HasRows Then
                Visma_RetrieveSequenceNumber = -1
                While oExternalReadConnection.Reader_ReadRecord

                    ' BB_ID has the form SEQ#enterprise#branch#, as written by
                    ' Visma_SaveSequenceNumber.
                    If xDelim(oExternalReadConnection.Reader_GetString("BB_Id", True), "#", 2, "", "", "") = sI_EnterpriseNo And xDelim(oExternalReadConnection.Reader_GetString("BB_Id", True), "#", 3, "", "", "") = sI_Branch Then
                        Visma_RetrieveSequenceNumber = CInt(oExternalReadConnection.Reader_GetString("Value", True))
                        Exit While
                    End If
                End While
            Else
                Visma_RetrieveSequenceNumber = -1
            End If
        Else
            Visma_RetrieveSequenceNumber = -1
        End If
        ' The reader is closed before isolation is reset on the same connection.
        oExternalReadConnection.Reader_Close()

        oExternalReadConnection.SQL = "set transaction isolation level read committed"
        If oExternalReadConnection.ExecuteNonQuery Then
            If oExternalReadConnection.RecordsAffected <> -1 Then
                Throw New System.Exception("Visma_RetrieveSequenceNumber" & vbNewLine & LRS(35307, "'uncomitted'"))
            End If
        Else
            Throw New System.Exception(LRSCommon(45002) & vbNewLine & oExternalReadConnection.ErrorMessage)
        End If

    End Function

    ''' <summary>
    ''' Stores iSequenceNo for an enterprise/branch pair. It computes the next free ParameterID
    ''' under read-uncommitted isolation, then updates the SEQ#enterprise#branch# row of the profile
    ''' id with change date, time and user. When the update affects no row, it inserts a new row
    ''' with that ParameterID.
    ''' </summary>
    Private Sub Visma_SaveSequenceNumber(ByVal oExternalUpdateConnection As valdeNia.DAL, oExternalReadConnection As valdeNia.DAL, ByVal sI_EnterpriseNo As String, ByVal sI_Branch As String, ByVal iSequenceNo As Double, ByVal iFilenameInNo As Integer, ByVal sBBDatabase As String, ByVal sUser As String)
        Dim sMySQL As String
        Dim sErrorString As String

        ' To avoid problems due to holding locks, set isolation-level to uncommitted within global transactions
        oExternalReadConnection.SQL = "set transaction isolation level read uncommitted"
        If oExternalReadConnection.ExecuteNonQuery Then
            If oExternalReadConnection.RecordsAffected <> -1 Then
                Throw New System.Exception("Visma_SaveSequenceNumber" & vbNewLine & LRS(35307, "'uncomitted'"))
            End If
        Else
            Throw New System.Exception(LRSCommon(45002) & vbNewLine & oExternalReadConnection.ErrorMessage)
        End If

        sMySQL = "SELECT MAX(ParameterID) AS MaxID FROM " & sBBDatabase & ".dbo.bbParameter"

        sErrorString = "Select MaxID"
        oExternalReadConnection.SQL = sMySQL
        Dim lParameterID As Long
        If oExternalReadConnection.Reader_Execute() Then
            If oExternalReadConnection.Reader_HasRows Then
                ' The next ParameterID is MAX + 1, or 1 when the query fails or returns no rows.
                lParameterID = CLng(Val(oExternalReadConnection.Reader_GetString("MaxID", True)) + 1)
            Else
                lParameterID = 1
            End If
        Else
            lParameterID = 1
        End If

        oExternalReadConnection.SQL = "set transaction isolation level read committed"
        If oExternalReadConnection.ExecuteNonQuery Then
            If oExternalReadConnection.RecordsAffected <> -1 Then
                Throw New System.Exception("Visma_SaveSequenceNumber" & vbNewLine & LRS(35307, "'uncomitted'"))
            End If
        Else
            Throw New System.Exception(LRSCommon(45002) & vbNewLine & oExternalReadConnection.ErrorMessage)
        End If

        ' Single quotes in the user, enterprise and branch are doubled inside the SQL literals.
        ' CONVERT style 112 gives ChDt as yyyymmdd, and style 114 cut to five characters, with the
        ' colon removed, gives ChTm as hhmm.
        sMySQL = "UPDATE " & sBBDatabase & ".dbo.bbParameter SET Value = '" & LTrim(Str(iSequenceNo)) & _
            "', ChDt = CONVERT(VARCHAR(8), SYSDATETIME(), 112), ChTm = REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), ChUsr = '" & Replace(sUser, "'", "''") & "'"

        sMySQL = sMySQL & " WHERE BB_ID = 'SEQ#" & Replace(Trim$(sI_EnterpriseNo), "'", "''") & "#" & Replace(Trim$(sI_Branch), "'", "''") & "#' AND ProfileID =" & Str(iFilenameInNo)

        sErrorString = "UPDATE " & sBBDatabase & ".dbo.bbParameter " & vbCrLf & sMySQL

        oExternalUpdateConnection.SQL = sMySQL


        oExternalUpdateConnection.ExecuteNonQuery()

        ' Zero rows updated means this pair has no row yet, so one is inserted with the
        ' precomputed ParameterID.
        If oExternalUpdateConnection.RecordsAffected = 0 Then
            'The record do not exists, so insert it instead
            sErrorString = "INSERT INTO " & sBBDatabase & ".dbo.bbParameter "
            sMySQL = "INSERT INTO " & sBBDatabase & ".dbo.bbParameter (ParameterID, BB_ID, LRS_ID, Value, ProfileID, AllowedValues, ParameterType, DataType, ChDt, ChTm, ChUsr) "
            sMySQL = sMySQL & "VALUES (" & lParameterID & ", 'SEQ#" & Replace(Trim$(sI_EnterpriseNo), "'", "''") & "#" & Replace(Trim$(sI_Branch), "'", "''") & "#'" & ", 36363,'" & LTrim(Str(iSequenceNo)) & "'," & Str(iFilenameInNo) & ", '', 3, 1"
            sMySQL = sMySQL & ", CONVERT(VARCHAR(8), SYSDATETIME(), 112), REPLACE(CONVERT(VARCHAR(5), SYSDATETIME(), 114), ':', ''), '" & Replace(sUser, "'", "''") & "')"

            oExternalUpdateConnection.SQL = sMySQL

            oExternalUpdateConnection.ExecuteNonQuery()

            ' Any result other than one inserted row raises an error that includes the SQL text.
            If oExternalUpdateConnection.RecordsAffected <> 1 Then
                Err.Raise(Err.Number, "Visma_SaveSequenceNumber" & vbNewLine & "SQL : " & sMySQL, sErrorString & vbNewLine & Err.Description)
            End If
        End If

    End Sub


End Module
