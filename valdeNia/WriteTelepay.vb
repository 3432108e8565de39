' Writes the payments held in a BabelFiles collection to a text file as fixed-width BETFOR
' records. Each record is built as one string that starts with the header from ApplicationHeader,
' such as the 320 characters of a 00 record, and is written as four 80-character lines.
' WriteTelepayFile walks files, batches, payments and invoices, decides where a 00 opening record
' and a 99 closing record go, and picks a record builder by payment type. The builders and
' ApplicationHeader read module fields that WriteTelepayFile sets per batch: the open stream,
' enterprise number, transaction date and the domestic, TBIO and from-bank flags.
' WriteLine_Renamed advances a running sequence number after each record, and that number is
' written back into the profile at the end of each batch.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' The fields below carry state from WriteTelepayFile into the builders for the length of one call,
''' and ApplicationHeader also keeps a static counter between calls, so the builders only give
''' correct headers when called in the order WriteTelepayFile uses.
''' </summary>
Module WriteTelepay

    ''' <summary>
    ''' WriteTelepayFile sets these and closes them in its Finally block; WriteLine_Renamed writes
    ''' through oFile, so it only works while WriteTelepayFile has the file open.
    ''' </summary>
    Dim oFs As Scripting.FileSystemObject
    Dim oFile As Scripting.TextStream
    ''' <summary>
    ''' Holds the most recently built record. When a batch's 99 record is held back, this value is
    ''' what gets written later, either when the domestic/international type changes or after the
    ''' last BabelFile.
    ''' </summary>
    Dim sLine As String
    ''' <summary>
    ''' Filled per batch with the padded company number; the builders only use it when sCompanyNo is
    ''' empty, and then it comes from the batch's I_EnterpriseNo.
    ''' </summary>
    Dim sI_EnterpriseNo As String
    ''' <summary>
    ''' MMDD from the batch's production date or from today; ApplicationHeader puts it in every
    ''' header and falls back to today when it is blank.
    ''' </summary>
    Dim sTransDate As String
    ''' <summary>
    ''' Chooses the domestic or international code in ApplicationHeader; set per batch from the
    ''' first payment's PayType and bTBIO.
    ''' </summary>
    Dim bDomestic As Boolean
    ''' <summary>
    ''' Copy of the bThisIsTBIO argument; the builders use it to zero the own-account field and
    ''' ApplicationHeader uses it to choose AH2 and the TBIO/TBRO codes.
    ''' </summary>
    Dim bTBIO As Boolean
    ''' <summary>
    ''' Taken from the current BabelFile; decides whether a blank status becomes 00 or 02 and, in
    ''' several builders, whether amounts and serial numbers are filled in.
    ''' </summary>
    Dim bFileFromBank As Boolean

    ''' <summary>
    ''' Appends the qualifying payments of oBabelFiles to sFilenameOut and returns True when it
    ''' finishes; any exception is rethrown as a PaymentException. nSequenceNumberStart seeds the
    ''' running number when no profile is in use, and nSequenceNumberEnd receives the number the
    ''' next record would get. Payments are marked Exported, some payment fields are changed by the
    ''' builders, and profile sequence numbers and statuses are updated for the caller to save.
    ''' </summary>
    Public Function WriteTelepayFile(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String, ByRef iFilenameInNo As Short, ByRef sCompanyNo As String, ByRef sBranch As String, ByRef sVersion As String, ByRef SurroundWith0099 As Boolean, ByRef bThisIsTBIO As Boolean, ByRef bUnix As Boolean, ByRef nSequenceNumberStart As Double, ByRef nSequenceNumberEnd As Double, ByRef sClientNo As String, ByRef sSpecial As String) As Boolean

        ' Header = "AH1"
        Dim oBabel As BabelFile, oBatch As Batch
        Dim oClient As Client, oPayment As Payment
        Dim oInvoice As Invoice, oaccount As Account
        Dim oMassPayment As Payment, oMassInvoice As Invoice
        Dim sTemp As String
        Dim sOldBatchAccount As String
        Dim sMassOwnRef As String
        Dim sRefOwnPart As String
        ' nNoOfBETFORrecords counts records written since it was last reset, which happens when a
        ' 00 is opened or a 99 is written; WriteBETFOR99 stores this count plus one.
        Dim nPayments As Double, nNoOfBETFORrecords As Double, nMassTransferredAmount As Double
        Dim iInvCount As Short
        Dim nInvCount As Integer
        ' Running invoice number put into 04, 22 and 23 records; reset for each batch and for each
        ' new mass payment, and a Double so it can pass 999.
        Dim iSerialNo As Double
        ' nSequenceNoTotal is the four-digit number stamped into every record; WriteLine_Renamed
        ' adds one after each write and wraps from 9999 to 0.
        Dim nSequenceNoTotal As Double, nBatchBETFORnumber As Double
        Dim nPaymentIndex As Double
        ' bNewBatch stays True only until the first 00 record of the call is written, so it marks
        ' the start of the output rather than each batch; bFileOpenedNow is True while a built 99
        ' waits in sLine.
        Dim bNewBatch As Boolean, bNewPayment As Boolean, bFileOpenedNow As Boolean
        Dim bContinue As Boolean, bBatchContinue As Boolean, bAccountsOK As Boolean, bNewFileSetup As Boolean
        Dim bReturnMass As Boolean, bUseSpecial As Boolean, bNewClient As Boolean, bSwiftFound As Boolean
        Dim nClientIndex As Double
        Dim sI_Swift As String = "", sSwift As String
        ' bFirstRecordFound holds whether the previous batch was domestic. It starts False, so a
        ' first domestic batch counts as a change and a first international batch does not.
        Dim bMassPayInOwnAccount As Boolean, bMassFound As Boolean, bFirstRecordFound As Boolean, bMassRefFound As Boolean
        Dim bOK As Boolean

        Try

            oFs = New Scripting.FileSystemObject

            ' ForAppending with create set to True adds to an existing file or creates a new one,
            ' so records already in the file stay ahead of these.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)
            bTBIO = bThisIsTBIO

            bNewFileSetup = True
            bFileOpenedNow = False
            bNewBatch = True
            ' Starting value, kept only until one of the sequence rules below replaces it for the
            ' first batch.
            nSequenceNoTotal = 1

            For Each oBabel In oBabelFiles
                bContinue = False
                ' A BabelFile is used only when it holds qualifying payments; under the
                ' ALBELIO_OCRTP special it also needs at least one matched payment in any of its
                ' batches.
                If oBabel.BabelfileContainsPaymentsAccordingToQualifiers(iFilenameInNo, iFormat_ID, bMultiFiles, sClientNo, True, sOwnRef) Then
                    'Seems that the files was a mix, where both ECS and Telepay where within the same file.
                    'For now I will only skip batches, not import the mixed batches
                    If sSpecial = "ALBELIO_OCRTP" Then
                        bContinue = False
                        For Each oBatch In oBabel.Batches
                            For Each oPayment In oBatch.Payments
                                If oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched Then
                                    bContinue = True
                                End If
                            Next oPayment
                        Next oBatch
                    Else
                        bContinue = True
                    End If
                End If

                If bContinue Then

                    ' Pelnovik files and batches FromBank ?
                    bFileFromBank = oBabel.FileFromBank

                    For Each oBatch In oBabel.Batches
                        ' Empty batches are skipped entirely, so the code below can read
                        ' Payments.Item(1) without the collection being empty.
                        If oBatch.Payments.Count > 0 Then

                            bBatchContinue = False
                            ' Same filter as at file level, now per batch; the payment at
                            ' nPaymentIndex is what the mass-payment tests below look at.
                            If oBatch.BatchContainsPaymentsAccordingToQualifiers(iFormat_ID, bMultiFiles, sClientNo, nPaymentIndex, True, sOwnRef) Then
                                ' Seems that the files was a mix, where both ECS and Telepay where within the same file.
                                ' For now I will only skip batches, not import the mixed batches
                                If sSpecial = "ALBELIO_OCRTP" Then
                                    bBatchContinue = False
                                    For Each oPayment In oBatch.Payments
                                        If oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched Then
                                            bBatchContinue = True
                                        End If
                                    Next oPayment
                                Else
                                    bBatchContinue = True
                                End If
                            End If

                            If bBatchContinue Then
                                ' bMassPayInOwnAccount ends up False only when a profile is in
                                ' use, its file setup comes from an accounting system and
                                ' ReturnMass is False; every other case treats mass payments as
                                ' written to the own account.
                                If oBatch.VB_ProfileInUse Then
                                    If oBatch.VB_Profile.FileSetups(iFormat_ID).FromAccountingSystem Then
                                        bMassPayInOwnAccount = oBatch.VB_Profile.FileSetups(iFormat_ID).ReturnMass
                                    Else
                                        bMassPayInOwnAccount = True
                                    End If
                                Else
                                    bMassPayInOwnAccount = True
                                End If

                                ' Import file has formatname like Telepay A,mixed Telepay B, Telepay A+ or mixed Telepay B+
                                ' If True, there will be more than one file out (from the ImportfileB)
                                If bMassPayInOwnAccount = False And (oBatch.Payments.Item(nPaymentIndex).PayType = "M" Or oBatch.Payments.Item(nPaymentIndex).PayType = "S") Then
                                    If bNewBatch Then
                                        bNewFileSetup = True
                                    Else
                                        ' reset bNewFileSetup from last batch
                                        bNewFileSetup = False
                                    End If
                                Else
                                    If oBatch.VB_ProfileInUse Then
                                        'Se logikk for seqno nede i koden
                                        If bNewBatch Or oBatch.VB_Profile.FileSetups(iFormat_ID).KeepBatch Then
                                            bNewFileSetup = True
                                        Else
                                            ' reset bNewFileSetup from last batch
                                            bNewFileSetup = False
                                        End If
                                    Else
                                        ' without a profile every batch writes its own 99,
                                        ' so it also opens its own 00
                                        bNewFileSetup = True
                                    End If
                                End If

                                ' Picks the starting sequence number. Example for a per-file-setup
                                ' profile whose stored SeqNoTotal is 41: the first 00 of the
                                ' output gets 42, and a stored 9999 gives 10000, which wraps to 0.
                                If oBatch.VB_ProfileInUse Then

                                    If oBatch.VB_Profile.FileSetups(iFormat_ID).FromAccountingSystem Then
                                        bUseSpecial = True
                                        ' Accounting-system setups only take the stored number
                                        ' under the ALBELIO_OCRTP special, and only before the
                                        ' first 00; otherwise the running number carries on.
                                        If sSpecial = "ALBELIO_OCRTP" Then
                                            If bNewFileSetup Then
                                                If bNewBatch Then
                                                    nSequenceNoTotal = oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal + 1
                                                    If nSequenceNoTotal > 9999 Then
                                                        nSequenceNoTotal = 0
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Else

                                        Select Case oBatch.VB_Profile.FileSetups(iFormat_ID).SeqnoType

                                            ' Import file has formatname like Telepay A,mixed Telepay B, Telepay A+ or mixed Telepay B+
                                            ' If True, there will be more than one file out (from the ImportfileB). The seqno in Telepay A+ or mixed Telepay B+ differ from theany seqno in Telepay A or mixed Telepay B
                                            Case BabelFiles.SeqnoType.FromImportfile
                                                ' -1 on the batch means no number came from the
                                                ' import file, so the running number is kept as it
                                                ' is.
                                                If oBatch.SequenceNoStart = -1 Then
                                                    'No need for further action
                                                Else
                                                    nSequenceNoTotal = oBatch.SequenceNoStart
                                                    If bFileOpenedNow Then
                                                        ' One is taken off while the previous batch's 99
                                                        ' record is still held back unwritten.
                                                        nSequenceNoTotal = nSequenceNoTotal - 1
                                                    End If
                                                End If

                                            Case BabelFiles.SeqnoType.PerFilesetup
                                                If bNewFileSetup Then
                                                    If bNewBatch Then
                                                        nSequenceNoTotal = oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal + 1
                                                        If nSequenceNoTotal > 9999 Then
                                                            nSequenceNoTotal = 0
                                                        End If
                                                    End If
                                                End If

                                            Case BabelFiles.SeqnoType.PerClient
                                                ' PerClient numbering: the client is found by
                                                ' company number under the ZENLAVIA special and
                                                ' otherwise by account; bNewClient records a hit so
                                                ' that client's SeqNoTotal can be written back at
                                                ' batch end, and with no hit the running number is
                                                ' kept.
                                                bNewClient = False
                                                nBatchBETFORnumber = 0

                                                If sSpecial = "ZENLAVIA" Then
                                                    For Each oClient In oBatch.VB_Profile.FileSetups(iFormat_ID).Clients
                                                        If Trim$(oClient.CompNo) = Trim$(oBatch.I_EnterpriseNo) Then
                                                            nSequenceNoTotal = oClient.SeqNoTotal + 1
                                                            If nSequenceNoTotal > 9999 Then
                                                                nSequenceNoTotal = 0
                                                            End If
                                                            nClientIndex = oClient.Index
                                                            bNewClient = True
                                                            Exit For
                                                        End If
                                                    Next oClient
                                                Else
                                                    For Each oClient In oBatch.VB_Profile.FileSetups(iFormat_ID).Clients
                                                        For Each oaccount In oClient.Accounts
                                                            ' Only the first payment's own account is compared,
                                                            ' so a whole batch is tied to one client.
                                                            If oaccount.Account = oBatch.Payments.Item(1).I_Account Then
                                                                'finds the client based on Account
                                                                nSequenceNoTotal = oClient.SeqNoTotal + 1
                                                                If nSequenceNoTotal > 9999 Then
                                                                    nSequenceNoTotal = 0
                                                                End If
                                                                nClientIndex = oClient.Index
                                                                bNewClient = True
                                                                Exit For
                                                            End If
                                                        Next oaccount
                                                        ' Exit For above leaves only the account loop; this
                                                        ' check ends the client loop once a match is found.
                                                        If bNewClient Then
                                                            Exit For
                                                        End If
                                                    Next oClient
                                                End If
                                        End Select
                                    End If
                                Else
                                    ' Without a profile, nSequenceNumberStart plus one is used
                                    ' only before the first 00 of the output; later batches
                                    ' continue the running number.
                                    If bNewBatch Then
                                        nSequenceNoTotal = nSequenceNumberStart + 1
                                        If nSequenceNoTotal > 9999 Then '11.01.2018 - changed from 999
                                            nSequenceNoTotal = 0
                                        End If
                                    End If
                                    bUseSpecial = True
                                End If

                                If oBatch.Payments.Count = 0 Then
                                    bDomestic = True
                                ElseIf oBatch.Payments.Item(1).PayType = "I" Or bTBIO Then
                                    bDomestic = False
                                Else
                                    bDomestic = True
                                End If
                                ' Check if domestic/international changed from last batch,
                                ' then write 0099
                                If bFirstRecordFound <> bDomestic Then
                                    ' A held-back 99 is written here so the file is closed before
                                    ' the type changes and the next 00 can open a fresh one.
                                    If bFileOpenedNow Then
                                        bOK = WriteLine_Renamed(sLine, nNoOfBETFORrecords, nSequenceNoTotal, bUnix)
                                        nNoOfBETFORrecords = 0
                                    End If
                                    ' Returned mass batches keep the bNewFileSetup chosen above;
                                    ' every other batch is made to open a new 00 after a type
                                    ' change.
                                    If bMassPayInOwnAccount = False And (oBatch.Payments.Item(nPaymentIndex).PayType = "M" Or oBatch.Payments.Item(nPaymentIndex).PayType = "S") Then
                                        bFileOpenedNow = False
                                    Else
                                        bNewFileSetup = True
                                        bFileOpenedNow = False
                                    End If

                                End If

                                If oBatch.Payments.Count = 0 Then
                                    bFirstRecordFound = True
                                ElseIf oBatch.Payments.Item(1).PayType = "I" Or bTBIO Then
                                    bFirstRecordFound = False
                                Else
                                    bFirstRecordFound = True
                                End If

                                ' 19900101 stands for no date; otherwise the last four characters
                                ' of the production date give MMDD for the headers.
                                If Not oBatch.DATE_Production = "19900101" Then
                                    sTransDate = Right(oBatch.DATE_Production, 4) 'MMDD
                                Else
                                    sTransDate = VB6.Format(Now, "MMDD")
                                End If

                                bNewPayment = True

                                'Legger oppdragets egne batchdata
                                If bNewFileSetup Then

                                    ' The record count restarts with each 00 so the matching 99
                                    ' counts only its own records.
                                    nNoOfBETFORrecords = 0

                                    ' bUseSpecial reaches WriteBETFOR00 as bFirstLine and makes
                                    ' ApplicationHeader restart its counter at 1. It is True for
                                    ' the first 00 of the output, and for profiles using neither
                                    ' per-file-setup numbering nor an accounting-system setup it
                                    ' is True for every 00.
                                    If oBatch.VB_ProfileInUse Then
                                        If oBatch.VB_Profile.FileSetups(iFormat_ID).SeqnoType = BabelFiles.SeqnoType.PerFilesetup Or oBatch.VB_Profile.FileSetups(iFormat_ID).FromAccountingSystem Then
                                            If bNewBatch Then
                                                bUseSpecial = True
                                            Else
                                                bUseSpecial = False
                                            End If
                                        Else
                                            bUseSpecial = True
                                        End If
                                    Else
                                        If bNewBatch Then
                                            bUseSpecial = True
                                        Else
                                            bUseSpecial = False
                                        End If
                                    End If
                                End If

                                nBatchBETFORnumber = nBatchBETFORnumber + 1

                                ' A non-empty sCompanyNo takes the place of the batch's own
                                ' enterprise number.
                                If sCompanyNo <> "" Then
                                    sI_EnterpriseNo = PadLeft(sCompanyNo, 11, "0")
                                Else
                                    sI_EnterpriseNo = PadLeft(oBatch.I_EnterpriseNo, 11, "0")
                                End If

                                If bNewFileSetup Then
                                    'Legger inn linjen i filen
                                    sLine = WriteBETFOR00(oBatch, bUseSpecial, nSequenceNoTotal, sBranch, sCompanyNo)
                                    bOK = WriteLine_Renamed(sLine, nNoOfBETFORrecords, nSequenceNoTotal, bUnix)

                                    bNewBatch = False
                                    sOldBatchAccount = oBatch.Payments.Item(1).I_Account
                                End If

                                nPayments = 0
                                iSerialNo = 0
                                ' nInvCount is the next payment position the mass-summing loop
                                ' will read; resetting it per batch restarts the scan at the first
                                ' payment.
                                nInvCount = 1

                                For Each oPayment In oBatch.Payments
                                    ' Under that special with TBIO, the SWIFT address for the
                                    ' payment's own account is looked up among the profile
                                    ' clients' accounts into sI_Swift. sSwift remembers the
                                    ' account last found, so consecutive payments from one account
                                    ' skip the search; with no match sI_Swift keeps its earlier
                                    ' value.
                                    If sSpecial = "SEB" And bThisIsTBIO Then
                                        If sSwift <> oPayment.I_Account Then
                                            bSwiftFound = False
                                            For Each oClient In oBatch.VB_Profile.FileSetups(iFormat_ID).Clients
                                                For Each oaccount In oClient.Accounts
                                                    If oaccount.Account = oPayment.I_Account Then
                                                        sI_Swift = oaccount.SWIFTAddress
                                                        bSwiftFound = True
                                                        Exit For
                                                    End If
                                                Next oaccount
                                                If bSwiftFound Then
                                                    sSwift = oPayment.I_Account
                                                    Exit For
                                                End If
                                            Next oClient
                                        End If
                                    End If

                                    ' When the own account changes between payments, the records
                                    ' so far are closed with a 99 and a new 00 is opened, so each
                                    ' 00/99 pair covers one account; the new 00 reuses
                                    ' bUseSpecial, so the header counter may restart.
                                    If SurroundWith0099 Then
                                        If oPayment.I_Account <> sOldBatchAccount Then

                                            If nNoOfBETFORrecords > 0 Then
                                                '99- record skrives
                                                sLine = WriteBETFOR99(oBatch, nNoOfBETFORrecords, nSequenceNoTotal, sCompanyNo, sVersion)
                                                bOK = WriteLine_Renamed(sLine, nNoOfBETFORrecords, nSequenceNoTotal, bUnix)
                                                nNoOfBETFORrecords = 0

                                                'Legger inn linjen i filen
                                                sLine = WriteBETFOR00(oBatch, bUseSpecial, nSequenceNoTotal, sBranch, sCompanyNo)
                                                bOK = WriteLine_Renamed(sLine, nNoOfBETFORrecords, nSequenceNoTotal, bUnix)

                                            End If

                                            sOldBatchAccount = oPayment.I_Account

                                        End If
                                    End If

                                    bAccountsOK = False
                                    bReturnMass = False
                                    ' Payments that fail the qualifier check, or under
                                    ' ALBELIO_OCRTP are not matched, write no records at all.
                                    If oPayment.PaymentIsAccordingToQualifiers(iFormat_ID, bMultiFiles, sClientNo, True, sOwnRef) Then
                                        If sSpecial = "ALBELIO_OCRTP" Then
                                            bAccountsOK = False
                                            If oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched Then
                                                bAccountsOK = True
                                            End If
                                        Else
                                            bAccountsOK = True
                                        End If
                                    End If

                                    If bAccountsOK Then
                                        '-------------- start payment data for each payment ------
                                        nPayments = nPayments + 1
                                        ' International and TBIO payments get three records, 01,
                                        ' 02 and 03, and later one 04 per invoice.
                                        If oPayment.PayType = "I" Or bTBIO Then
                                            sLine = WriteBETFOR01(oPayment, nSequenceNoTotal, sCompanyNo, sSpecial)
                                            bOK = WriteLine_Renamed(sLine, nNoOfBETFORrecords, nSequenceNoTotal, bUnix)
                                            sLine = WriteBETFOR02(oPayment, nSequenceNoTotal, sCompanyNo, sSpecial, sI_Swift)
                                            bOK = WriteLine_Renamed(sLine, nNoOfBETFORrecords, nSequenceNoTotal, bUnix)
                                            sLine = WriteBETFOR03(oPayment, nSequenceNoTotal, sCompanyNo)
                                            bOK = WriteLine_Renamed(sLine, nNoOfBETFORrecords, nSequenceNoTotal, bUnix)
                                            oPayment.Exported = True

                                            bNewPayment = True
                                        ElseIf oPayment.PayType = "M" Or oPayment.PayType = "S" Then
                                            ' Consecutive mass payments sharing a Payment_ID
                                            ' produce one BETFOR21; a new 21 is only started when
                                            ' the ID changes or another payment type came in
                                            ' between.
                                            If oPayment.Payment_ID <> sMassOwnRef Then
                                                bNewPayment = True
                                            End If
                                            If bNewPayment = True Then
                                                ' Starting from nInvCount, consecutive payments are
                                                ' summed for the one 21 record. The scan stops at
                                                ' the first payment with another output format, a
                                                ' type other than M or S, another own account than
                                                ' sI_Account, or another Payment_ID. Invoices are
                                                ' only added once a payment's reference after "&?"
                                                ' equals sOwnRef, and bMassRefFound then stays True
                                                ' for the rest of the run.
                                                If bMassPayInOwnAccount Then
                                                    nMassTransferredAmount = 0
                                                    sMassOwnRef = oPayment.Payment_ID
                                                    bMassFound = True
                                                    bMassRefFound = False
                                                    iSerialNo = 0
                                                    Do While bMassFound
                                                        If nInvCount <= oBatch.Payments.Count Then
                                                            oMassPayment = oBatch.Payments.Item(nInvCount)
                                                            If oMassPayment.VB_FilenameOut_ID = iFormat_ID And (oMassPayment.PayType = "S" Or oMassPayment.PayType = "M") Then
                                                                If oMassPayment.I_Account = sI_Account Then
                                                                    If oMassPayment.Payment_ID = sMassOwnRef Then
                                                                        If InStr(oMassPayment.REF_Own, "&?") <> 0 Then
                                                                            ' Takes the text after the first "&?": for REF_Own
                                                                            ' "ABC&?X1", InStr gives 4 and Len 7, so Right$
                                                                            ' keeps 7-4-1 = 2 characters, "X1".
                                                                            sRefOwnPart = Right$(oMassPayment.REF_Own, Len(oMassPayment.REF_Own) - InStr(oMassPayment.REF_Own, "&?") - 1)
                                                                        Else
                                                                            sRefOwnPart = ""
                                                                        End If
                                                                        If sRefOwnPart = sOwnRef Then
                                                                            bMassRefFound = True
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
                                                            If bMassRefFound Then
                                                                'Summing amount per invoice
                                                                For Each oMassInvoice In oMassPayment.Invoices
                                                                    nMassTransferredAmount = nMassTransferredAmount + oMassInvoice.MON_TransferredAmount
                                                                Next oMassInvoice
                                                            End If
                                                            ' nInvCount is not reset between payments, so the
                                                            ' next mass payment's scan continues after the
                                                            ' payments already summed.
                                                            nInvCount = nInvCount + 1
                                                        Else
                                                            Exit Do
                                                        End If
                                                    Loop
                                                    ' If the very first payment scanned fails a test,
                                                    ' the loop exits at once and the 21 is still
                                                    ' written, with an amount of 0.
                                                    sLine = WriteBETFOR21Mass(oPayment, nSequenceNoTotal, sCompanyNo, nMassTransferredAmount)
                                                    bNewPayment = False
                                                    bOK = WriteLine_Renamed(sLine, nNoOfBETFORrecords, nSequenceNoTotal, bUnix)
                                                    oPayment.Exported = True
                                                End If
                                            End If
                                        Else
                                            ' Every other payment type gets one BETFOR21 of its
                                            ' own.
                                            sLine = WriteBETFOR21Invoice(oPayment, nSequenceNoTotal, sCompanyNo)
                                            bNewPayment = True
                                            bOK = WriteLine_Renamed(sLine, nNoOfBETFORrecords, nSequenceNoTotal, bUnix)
                                            oPayment.Exported = True
                                        End If

                                        'Legge til BETFOR22 for hver invoice
                                        If oPayment.ToOwnAccount = False Or oPayment.PayType = "I" Then
                                            For Each oInvoice In oPayment.Invoices
                                                '-------------- start invoice data for each invoice ------
                                                'iSerialNo is a Double to run through a SalaryPayment with
                                                ' more than 999 invoices.
                                                iSerialNo = iSerialNo + 1
                                                If oPayment.PayType = "I" Or bTBIO Then
                                                    sLine = WriteBETFOR04(oPayment, oInvoice, iSerialNo, nSequenceNoTotal, sCompanyNo)
                                                    bOK = WriteLine_Renamed(sLine, nNoOfBETFORrecords, nSequenceNoTotal, bUnix)
                                                ElseIf oPayment.PayType = "M" Or oPayment.PayType = "S" Then
                                                    If bMassPayInOwnAccount Then
                                                        sLine = WriteBETFOR22(oPayment, oInvoice, iSerialNo, nSequenceNoTotal, sCompanyNo)
                                                        bOK = WriteLine_Renamed(sLine, nNoOfBETFORrecords, nSequenceNoTotal, bUnix)
                                                        oPayment.Exported = True
                                                    End If
                                                    ' Marks that the batch held mass invoices; with
                                                    ' bMassPayInOwnAccount False this decides how the 99
                                                    ' record is written.
                                                    bReturnMass = True
                                                Else
                                                    'Use losp for betfor 23
                                                    iInvCount = 0
                                                    Do While iInvCount - 1 < oInvoice.Freetexts.Count
                                                        If iInvCount = 0 Then
                                                            iInvCount = 1
                                                        End If
                                                        ' A status above 99 is replaced on the payment by 02
                                                        ' or 00, depending on bFileFromBank, before writing,
                                                        ' so later loop passes skip this branch.
                                                        If Val(oPayment.StatusCode) > 99 Then
                                                            If oBabel.BankByCode = BabelFiles.Bank.ZenmeTro Then
                                                                'On TBIO there aren't 02-records, only 00-records   AH2TBIOkkmmdd   (dd=kreditdag)
                                                                If oInvoice.Freetexts.Count > 0 Or oInvoice.Unique_Id <> "" Then
                                                                    If bFileFromBank Then
                                                                        oPayment.StatusCode = "02"
                                                                    Else
                                                                        oPayment.StatusCode = "00"
                                                                    End If
                                                                    sLine = WriteBETFOR23((oPayment.I_Account), oInvoice, iSerialNo, iInvCount, nSequenceNoTotal, sCompanyNo)
                                                                    bOK = WriteLine_Renamed(sLine, nNoOfBETFORrecords, nSequenceNoTotal, bUnix)
                                                                Else
                                                                    'Write nothing
                                                                    Exit For
                                                                End If
                                                            Else
                                                                ' 08.02.2007- naa er det eget originale statuskode for individuelle linjer paa TBINT
                                                                If bFileFromBank Then
                                                                    oPayment.StatusCode = "02"
                                                                Else
                                                                    oPayment.StatusCode = "00"
                                                                End If
                                                                sLine = WriteBETFOR23((oPayment.I_Account), oInvoice, iSerialNo, iInvCount, nSequenceNoTotal, sCompanyNo)
                                                                bOK = WriteLine_Renamed(sLine, nNoOfBETFORrecords, nSequenceNoTotal, bUnix)
                                                            End If
                                                        Else
                                                            sLine = WriteBETFOR23((oPayment.I_Account), oInvoice, iSerialNo, iInvCount, nSequenceNoTotal, sCompanyNo)
                                                            bOK = WriteLine_Renamed(sLine, nNoOfBETFORrecords, nSequenceNoTotal, bUnix)
                                                        End If
                                                    Loop
                                                End If
                                            Next oInvoice
                                        End If
                                    End If
                                Next oPayment

                                ' Write line 99
                                If bMassPayInOwnAccount = False And bReturnMass = True Then
                                    If nNoOfBETFORrecords > 0 Then
                                        sLine = WriteBETFOR99(oBatch, nNoOfBETFORrecords, nSequenceNoTotal, sCompanyNo, sVersion)
                                        bOK = WriteLine_Renamed(sLine, nNoOfBETFORrecords, nSequenceNoTotal, bUnix)
                                    End If
                                Else
                                    sLine = WriteBETFOR99(oBatch, nNoOfBETFORrecords, nSequenceNoTotal, sCompanyNo, sVersion)

                                    ' With KeepBatch, or without a profile, the 99 goes out at
                                    ' once; otherwise it is held back in sLine and bFileOpenedNow
                                    ' lets the next batch carry on in the same file.
                                    If oBatch.VB_ProfileInUse Then
                                        If oBatch.VB_Profile.FileSetups(iFormat_ID).KeepBatch Then
                                            bOK = WriteLine_Renamed(sLine, nNoOfBETFORrecords, nSequenceNoTotal, bUnix)
                                        Else
                                            bFileOpenedNow = True
                                        End If
                                    Else
                                        bOK = WriteLine_Renamed(sLine, nNoOfBETFORrecords, nSequenceNoTotal, bUnix)
                                    End If
                                End If

                                'End of this batch
                                If oBatch.VB_ProfileInUse Then
                                    If oBatch.VB_Profile.FileSetups(iFormat_ID).FromAccountingSystem Then
                                        If sSpecial = "ALBELIO_OCRTP" Then
                                            If bFileOpenedNow Then
                                                oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal = nSequenceNoTotal
                                                ' Undoes the header-counter step taken when the
                                                ' held-back 99 was built; the returned empty string
                                                ' is not used.
                                                sTemp = ApplicationHeader(False, "-1")
                                            Else
                                                oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal = nSequenceNoTotal - 1
                                            End If
                                            ' The status values flag the profile and file setup as
                                            ' changed so the caller knows they need saving.
                                            oBatch.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder 'Changes
                                            oBatch.VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.SeqNoChange  'Changes
                                            bNewFileSetup = False
                                        End If

                                    Else
                                        Select Case oBatch.VB_Profile.FileSetups(iFormat_ID).SeqnoType

                                            Case BabelFiles.SeqnoType.FromImportfile
                                                ' Do nothing. Does not overwrite import sequenceno.
                                            Case BabelFiles.SeqnoType.PerFilesetup
                                                If bFileOpenedNow Then
                                                    oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal = nSequenceNoTotal
                                                    sTemp = ApplicationHeader(False, "-1")
                                                Else
                                                    oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal = nSequenceNoTotal - 1
                                                End If
                                                oBatch.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder 'Changes
                                                oBatch.VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.SeqNoChange  'Changes
                                                bNewFileSetup = False
                                            Case BabelFiles.SeqnoType.PerClient
                                                ' Only a client found earlier in this batch gets its
                                                ' number updated; the one subtracted matches a 99
                                                ' that has already been written.
                                                If bNewClient Then
                                                    oBatch.VB_Profile.FileSetups(iFormat_ID).Clients(nClientIndex).SeqNoTotal = nSequenceNoTotal - 1
                                                    oBatch.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder 'Changes
                                                    oBatch.VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.ChangeUnder 'Changes
                                                    oBatch.VB_Profile.FileSetups(iFormat_ID).Clients(nClientIndex).Status = Profile.CollectionStatus.SeqNoChange  'Changes
                                                End If
                                        End Select
                                    End If
                                End If

                            End If
                        End If

                    Next oBatch

                End If

            Next oBabel

            'Write the pending 99-record if we have a file:
            '-----------------------------------------
            If bFileOpenedNow Then
                ' Writes the 99 still held back from the last batch, so the output always ends
                ' closed.
                bOK = WriteLine_Renamed(sLine, nNoOfBETFORrecords, nSequenceNoTotal, bUnix)
                If oBabelFiles.Count > 0 Then
                    ' The per-client write-back here uses the first BabelFile's profile and the
                    ' client index found for the last batch.
                    If oBabelFiles(1).VB_ProfileInUse Then
                        If oBabelFiles(1).VB_Profile.FileSetups(iFormat_ID).FromAccountingSystem = False Then
                            If oBabelFiles(1).VB_Profile.FileSetups(iFormat_ID).SeqnoType = BabelFiles.SeqnoType.PerClient And bNewClient Then
                                oBabelFiles(1).VB_Profile.FileSetups(iFormat_ID).Clients(nClientIndex).SeqNoTotal = nSequenceNoTotal - 1
                                oBabelFiles(1).VB_Profile.Status = Profile.CollectionStatus.ChangeUnder 'Changes
                                oBabelFiles(1).VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.ChangeUnder 'Changes
                                oBabelFiles(1).VB_Profile.FileSetups(iFormat_ID).Clients(nClientIndex).Status = Profile.CollectionStatus.SeqNoChange  'Changes
                            End If
                        End If
                    End If
                End If
            End If

            ' Hands back the number the next record would get, one past the last one written.
            nSequenceNumberEnd = nSequenceNoTotal

            WriteTelepayFile = True

        Catch ex As Exception
            ' oPayment is the last payment the loops touched, so the exception points to the
            ' payment being processed when the error happened.
            Throw New Payment.PaymentException("Function: WriteTelepayFile" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)
        Finally
            ' The stream is closed on success and on failure alike, so every call ends with the
            ' file released.
            If oFile IsNot Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Builds the 00 opening record: header, company number, branch, sequence number, production
    ''' date, a version tag, operator ID and the batch's own reference. With the stated field widths
    ''' it adds up to 320 characters. bFirstLine restarts the header counter.
    ''' </summary>
    Private Function WriteBETFOR00(ByRef oBatch As Batch, ByRef bFirstLine As Boolean, ByRef nSequenceNoTotal As Double, ByRef sBranch As String, ByRef sCompanyNo As String) As String
        Dim sTxt As String

        sTxt = ""

        ' The parentheses pass a copy, so a blank status defaulted inside ApplicationHeader does
        ' not flow back into the batch.
        sTxt = ApplicationHeader(bFirstLine, (oBatch.StatusCode))

        sTxt = sTxt & "BETFOR00"
        If sCompanyNo <> "" Then
            sTxt = sTxt & PadLeft(sCompanyNo, 11, "0")
        Else
            sTxt = sTxt & sI_EnterpriseNo   'gammel
        End If

        If sBranch <> "" Then
            ' INGEN or BLANK, in any case, gives an 11-space branch; since sBranch is ByRef, the
            ' caller's value becomes spaces too for later batches.
            If UCase(sBranch) = ("INGEN") Or UCase(sBranch) = ("BLANK") Then
                sBranch = Space(11)
            End If
            sTxt = sTxt & PadRight(sBranch, 11, " ")
        Else
            sTxt = sTxt & PadRight(oBatch.I_Branch, 11, " ")
        End If

        ' Str of a positive number starts with a space, so Str(42) is " 42"; the result then goes
        ' through PadLeft to four places.
        sTxt = sTxt & PadLeft(Str(nSequenceNoTotal), 4, "0")
        sTxt = sTxt & Space(6)

        ' The production date is only used when it has eight characters and is not the 19900101
        ' no-date value; otherwise today's MMDD is used.
        If Len(oBatch.DATE_Production) = 8 And Not oBatch.DATE_Production = "19900101" Then
            sTxt = sTxt & Right(oBatch.DATE_Production, 4)  'MMDD
        Else
            sTxt = sTxt & VB6.Format(Now, "MMDD")
        End If

        sTxt = sTxt & Space(10)

        sTxt = sTxt & "VERSJON002"
        sTxt = sTxt & Space(10)
        sTxt = sTxt & PadLeft(oBatch.OperatorID, 11, " ")

        'Changed 06.02.2008
        sTxt = sTxt & Space(1)
        sTxt = sTxt & New String("0", 26)
        sTxt = sTxt & Space(1)

        sTxt = sTxt & Space(143)
        If Len(oBatch.REF_Own) > 0 Then
            sTxt = sTxt & PadRight(oBatch.REF_Own, 15, " ")
        Else
            sTxt = sTxt & Space(15)
        End If

        sTxt = sTxt & Space(9)

        Return sTxt

    End Function

    ''' <summary>
    ''' Builds the first record of an international payment: own reference, currencies, charge
    ''' codes, notification, agreed and forward rates, cheque type, amounts, value date, charges and
    ''' the exchange rates used. With the stated widths it adds up to 320 characters.
    ''' </summary>
    Private Function WriteBETFOR01(ByRef oPayment As Payment, ByRef nSequenceNoTotal As Double, ByRef sCompanyNo As String, ByRef sSpecial As String) As String
        Dim sTxt As String

        sTxt = ""

        sTxt = ApplicationHeader(False, (oPayment.StatusCode))

        sTxt = sTxt & "BETFOR01"
        If sCompanyNo <> "" Then
            sTxt = sTxt & PadLeft(sCompanyNo, 11, "0")
        Else
            sTxt = sTxt & sI_EnterpriseNo   'gammel
        End If
        ' TBIO runs put eleven zeros where the own account would go; the 02, 03 and 04 records do
        ' the same.
        If bTBIO Then
            sTxt = sTxt & "00000000000"
        Else
            sTxt = sTxt & PadRight(oPayment.I_Account, 11, "0")
        End If

        sTxt = sTxt & PadLeft(Str(nSequenceNoTotal), 4, "0")

        sTxt = sTxt & PadRight(oPayment.Payment_ID, 6, " ")

        ' Keeps the last six characters of the payment date, so an eight-digit year-month-day
        ' value gives its two-digit year, month and day.
        sTxt = sTxt & Right$(oPayment.DATE_Payment, 6)

        'Legger inn SEB SPESIAL 28.05.2014
        If sSpecial = "SEB" Then
            sTxt = sTxt & Left$(oPayment.REF_Own & Space(17), 17)    'aug
            sTxt = sTxt & Space(13)
        Else
            sTxt = sTxt & Left$(oPayment.REF_Own & Space(30), 30)    'aug
        End If

        sTxt = sTxt & PadRight(oPayment.MON_TransferCurrency, 3, " ")

        If Len(oPayment.MON_InvoiceCurrency) = 3 Then
            sTxt = sTxt & oPayment.MON_InvoiceCurrency
        Else
            sTxt = sTxt & Space(3)
        End If

        If oPayment.MON_ChargeMeAbroad = True Then
            sTxt = sTxt & "OUR"
        Else
            sTxt = sTxt & "BEN"
        End If

        If oPayment.MON_ChargeMeDomestic = True Then
            sTxt = sTxt & "OUR"
        Else
            sTxt = sTxt & "BEN"
        End If

        ' The 30-character notification field holds an own-account marker, or a five-letter type
        ' plus the ident when the notification party is 2; otherwise it is blank.
        If oPayment.NOTI_NotificationParty = 2 Or oPayment.ToOwnAccount = True Then
            If oPayment.ToOwnAccount = True Then
                If sSpecial = "DORROREL" Or sSpecial = "DNBANOKK" Or sSpecial = "BELVEREXKEYPARTNER" Or sSpecial = "IXDELOR" Then
                    sTxt = sTxt & PadRight("/REC/KONCERN/", 30, " ")
                Else
                    sTxt = sTxt & PadRight("/REC/INTC/", 30, " ")
                End If
            Else
                Select Case oPayment.NOTI_NotificationType
                    Case "PHONE"
                        sTxt = sTxt & "PHONE" & PadRight(oPayment.NOTI_NotificationIdent, 25, " ")
                    Case "TELEX"
                        sTxt = sTxt & "TELEX" & PadRight(oPayment.NOTI_NotificationIdent, 25, " ")
                    Case "OTHER"
                        sTxt = sTxt & "OTHER" & PadRight(oPayment.NOTI_NotificationIdent, 25, " ")
                    Case Else
                        sTxt = sTxt & Space(30)
                End Select
            End If
        Else
            sTxt = sTxt & Space(30)
        End If

        If oPayment.Priority = True Then
            sTxt = sTxt & "J"
        Else
            sTxt = sTxt & " "
        End If
        ' The agreed rate is split into integer and fraction digits: a rate of 8.5 gives Int 8 and
        ' (85000 - 80000) = 5000. CStr adds no leading space, unlike Str.
        sTxt = sTxt & PadLeft(CStr(Int(oPayment.ERA_ExchRateAgreed)), 4, "0")

        sTxt = sTxt & PadLeft(CStr((oPayment.ERA_ExchRateAgreed * 10000) - (Int(oPayment.ERA_ExchRateAgreed) * 10000)), 4, "0")

        sTxt = sTxt & PadRight(oPayment.FRW_ForwardContractNo, 6, " ")

        sTxt = sTxt & PadLeft(CStr(Int(oPayment.FRW_ForwardContractRate)), 4, "0")

        sTxt = sTxt & PadLeft(CStr((oPayment.FRW_ForwardContractRate * 10000) - (Int(oPayment.FRW_ForwardContractRate) * 10000)), 4, "0")

        ' No cheque gives a space, send to payer gives 2 and send to receiver gives 1.
        If oPayment.Cheque = BabelFiles.ChequeType.noCheque Then
            sTxt = sTxt & " "
        ElseIf oPayment.Cheque = BabelFiles.ChequeType.SendToPayer Then
            sTxt = sTxt & "2"
        ElseIf oPayment.Cheque = BabelFiles.ChequeType.SendToReceiver Then
            sTxt = sTxt & "1"
        End If

        sTxt = sTxt & New String("0", 6)
        sTxt = sTxt & Space(2)

        ' Exchange rates are only filled in for status 02; any other status gets twelve zeros.
        If oPayment.StatusCode <> "02" Then
            sTxt = sTxt & "000000000000"
        Else
            ' Same transfer and account currency uses the local rate unless the currency is NOK,
            ' which gets zeros; different currencies use the account rate.
            If oPayment.MON_TransferCurrency = oPayment.MON_AccountCurrency Then
                'Noone in foreign, add 00000
                If oPayment.MON_TransferCurrency <> "NOK" Then
                    sTxt = sTxt & PadLeft(CStr(Int(oPayment.MON_LocalExchRate)), 4, "0")
                    ' The rounded fraction is turned to text, commas are removed and Mid from
                    ' position 2 drops the leading zero: with a comma decimal separator 0,12345
                    ' becomes 12345, then it is padded on the right to 8 digits.
                    sTxt = sTxt & PadRight(Mid$(Replace(CStr(Math.Round((oPayment.MON_LocalExchRate - (Int(oPayment.MON_LocalExchRate))), 8)), ",", "", 1, -1, CompareMethod.Text), 2), 8, "0")
                Else
                    sTxt = sTxt & "000000000000"
                End If
            Else
                sTxt = sTxt & PadLeft(CStr(Int(oPayment.MON_AccountExchRate)), 4, "0")
                sTxt = sTxt & PadRight(Mid$(Replace(CStr(Math.Round((oPayment.MON_AccountExchRate - (Int(oPayment.MON_AccountExchRate))), 8)), ",", "", 1, -1, CompareMethod.Text), 2), 8, "0")

            End If
        End If

        sTxt = sTxt & Space(12)

        ' A zero amount is written as sixteen zeros directly rather than through Str and PadLeft.
        If oPayment.MON_AccountAmount = 0 Then
            sTxt = sTxt & New String("0", 16)
        Else
            sTxt = sTxt & PadLeft(Str(oPayment.MON_AccountAmount), 16, "0") 'Changed from 14 to 16
        End If

        If oPayment.MON_TransferredAmount = 0 Then
            sTxt = sTxt & New String("0", 16)
        Else
            sTxt = sTxt & PadLeft(Str(oPayment.MON_TransferredAmount), 16, "0") 'Changed from 14 to 16
        End If

        sTxt = sTxt & Space(5)

        sTxt = sTxt & PadLeft(oPayment.REF_Bank2, 6, "0")

        sTxt = sTxt & PadRight(oPayment.ERA_DealMadeWith, 6, " ")

        If oPayment.Cancel Then
            sTxt = sTxt & "S"
        Else
            sTxt = sTxt & Space(1)
        End If

        sTxt = sTxt & Space(1)
        ' 19900101 is the no-date value and becomes six zeros.
        If oPayment.DATE_Value = "19900101" Then
            sTxt = sTxt & New String("0", 6)
        Else
            sTxt = sTxt & Right$(oPayment.DATE_Value, 6)
        End If

        ' Format with "###0" writes the charges with no decimal places before they are padded to
        ' nine digits.
        sTxt = sTxt & PadLeft(Format(oPayment.MON_ChargesAmount, "###0"), 9, "0")

        If oPayment.StatusCode <> "02" Then
            sTxt = sTxt & "000000000000"
        Else
            '13.01.2008 - Checked 1.07,100 ; nok/valuta øres    -  OK
            '13.01.2008 - Checked 1.07,100 ; annet              -  OK
            If oPayment.MON_LocalExchRate = 100 And oPayment.MON_TransferCurrency <> "NOK" Or _
                oPayment.MON_LocalExchRate = 100 And oPayment.MON_TransferCurrency = "NOK" Then
                sTxt = sTxt & "000000000000"
            Else
                sTxt = sTxt & PadLeft(CStr(Int(oPayment.MON_LocalExchRate)), 4, "0")
                sTxt = sTxt & PadRight(Mid$(Replace(CStr(System.Math.Round((oPayment.MON_LocalExchRate - (Int(oPayment.MON_LocalExchRate))), 8)), ",", "", 1, -1, CompareMethod.Text), 2), 8, "0")

            End If
        End If

        sTxt = sTxt & Space(28)

        ' The whole record is upper-cased, including names and references.
        WriteBETFOR01 = UCase(sTxt)

    End Function
    ''' <summary>
    ''' Builds the bank record of an international payment: SWIFT codes, bank name and addresses,
    ''' country code, branch number and, for the SEB special or TBIO, an account field. With the
    ''' stated widths it adds up to 320 characters.
    ''' </summary>
    Private Function WriteBETFOR02(ByVal oPayment As Payment, ByVal nSequenceNoTotal As Double, ByVal sCompanyNo As String, Optional ByVal sSpecial As String = "", Optional ByVal sI_Swift As String = "") As String
        Dim sTxt, sTxt2 As String

        sTxt = Nothing
        ' Without parentheses the property is passed ByRef, so a blank status defaulted inside
        ' ApplicationHeader is written back into the payment.
        sTxt = ApplicationHeader(False, oPayment.StatusCode)

        sTxt = sTxt & "BETFOR02"
        If sCompanyNo <> vbNullString Then
            sTxt = sTxt & PadLeft(sCompanyNo, 11, "0")
        Else
            sTxt = sTxt & sI_EnterpriseNo   'gammel
        End If

        If bTBIO Then
            sTxt = sTxt & "00000000000"
        Else
            sTxt = sTxt & PadRight(oPayment.I_Account, 11, "0")
        End If
        sTxt = sTxt & PadLeft(Str(nSequenceNoTotal), 4, "0")
        sTxt = sTxt & PadRight(oPayment.Payment_ID, 6, " ")

        sTxt = sTxt & PadRight(oPayment.BANK_SWIFTCode, 11, " ")
        sTxt = sTxt & PadRight(oPayment.BANK_Name, 35, " ")
        sTxt = sTxt & PadRight(oPayment.BANK_Adr1, 35, " ")
        sTxt = sTxt & PadRight(oPayment.BANK_Adr2, 35, " ")
        sTxt = sTxt & PadRight(oPayment.BANK_Adr3, 35, " ")

        sTxt = sTxt & PadRight(oPayment.BANK_SWIFTCodeCorrBank, 11, " ")
        If Len(oPayment.BANK_CountryCode) = 2 Then
            sTxt = sTxt & oPayment.BANK_CountryCode
        Else
            sTxt = sTxt & "  "
        End If

        ' The branch-type prefix is stored into the payment object itself, not only into the
        ' record, so the payment keeps the prefixed branch number afterwards.
        Select Case oPayment.BANK_BranchType
            Case BabelFiles.BankBranchType.Fedwire
                oPayment.BANK_BranchNo = "FW" & oPayment.BANK_BranchNo
            Case BabelFiles.BankBranchType.SortCode
                oPayment.BANK_BranchNo = "SC" & oPayment.BANK_BranchNo
            Case BabelFiles.BankBranchType.Bankleitzahl
                oPayment.BANK_BranchNo = "BL" & oPayment.BANK_BranchNo
            Case BabelFiles.BankBranchType.Chips
                oPayment.BANK_BranchNo = "CH" & oPayment.BANK_BranchNo
        End Select

        sTxt = sTxt & PadRight(oPayment.BANK_BranchNo, 15, " ")

        ' Under that special the field holds the SWIFT address found in WriteTelepayFile, a slash
        ' and the own account; TBIO runs get the account alone.
        If sSpecial = "SEB" Then
            sTxt2 = Trim(oPayment.I_Account)
            sTxt2 = sI_Swift & "/" & sTxt2
            sTxt = sTxt & PadRight(sTxt2, 35, " ")    'Changed from padleft 23.03.2015
        ElseIf bTBIO Then
            sTxt2 = Trim(oPayment.I_Account)
            sTxt = sTxt & PadRight(sTxt2, 35, " ")    'Changed from padleft 23.03.2015
        Else
            sTxt = sTxt & Space(35)
        End If

        sTxt = sTxt & Space(26)

        WriteBETFOR02 = UCase(sTxt)

    End Function
    ''' <summary>
    ''' Builds the receiver record of an international payment: receiver account, name, three
    ''' address lines, country code and a 41-character notification field. With the stated widths it
    ''' adds up to 320 characters.
    ''' </summary>
    Private Function WriteBETFOR03(ByRef oPayment As Payment, ByRef nSequenceNoTotal As Double, ByRef sCompanyNo As String) As String
        Dim sTxt As String
        sTxt = Nothing

        sTxt = ApplicationHeader(False, oPayment.StatusCode)

        sTxt = sTxt & "BETFOR03"
        If sCompanyNo <> vbNullString Then
            sTxt = sTxt & PadLeft(sCompanyNo, 11, "0")
        Else
            sTxt = sTxt & sI_EnterpriseNo   'gammel
        End If

        If bTBIO Then
            sTxt = sTxt & "00000000000"
        Else
            sTxt = sTxt & PadRight(oPayment.I_Account, 11, "0")
        End If
        sTxt = sTxt & PadLeft(Str(nSequenceNoTotal), 4, "0")
        sTxt = sTxt & PadRight(oPayment.Payment_ID, 6, " ")
        sTxt = sTxt & PadRight(oPayment.E_Account, 35, " ")
        If oPayment.E_Name = vbNullString Then
            sTxt = sTxt & Space(35)
        Else
            sTxt = sTxt & PadRight(oPayment.E_Name, 35, " ")
        End If
        sTxt = sTxt & PadRight(oPayment.E_Adr1, 35, " ")
        sTxt = sTxt & PadRight(oPayment.E_Adr2, 35, " ")
        sTxt = sTxt & PadRight(oPayment.E_Adr3, 35, " ")

        ' The receiver's country code is used when it has two characters, otherwise the bank's,
        ' otherwise two spaces.
        If Len(oPayment.E_CountryCode) = 2 Then
            sTxt = sTxt & oPayment.E_CountryCode
        Else
            If Len(oPayment.BANK_CountryCode) = 2 Then
                sTxt = sTxt & oPayment.BANK_CountryCode
            Else
                sTxt = sTxt & "  "
            End If
        End If

        'Kommentarlinjen
        If oPayment.NOTI_NotificationParty = 1 Or oPayment.NOTI_NotificationParty = 3 Then
            If oPayment.NOTI_NotificationType = "TELEX" Then
                If oPayment.NOTI_NotificationIdent = vbNullString Or oPayment.NOTI_NotificationAttention = vbNullString Then
                    sTxt = sTxt & Space(41)
                Else
                    sTxt = sTxt & "T"
                    sTxt = sTxt & PadRight(oPayment.NOTI_NotificationIdent, 20, " ")
                    sTxt = sTxt & PadRight(oPayment.NOTI_NotificationAttention, 20, " ")

                End If
            Else
                If oPayment.NOTI_NotificationType = "FAX" Then
                    If oPayment.NOTI_NotificationIdent = vbNullString Or oPayment.NOTI_NotificationAttention = vbNullString Then
                        sTxt = sTxt & Space(41)
                    Else
                        sTxt = sTxt & "F  "
                        sTxt = sTxt & PadRight(oPayment.NOTI_NotificationIdent, 18, " ")
                        sTxt = sTxt & PadRight(oPayment.NOTI_NotificationAttention, 20, " ")

                    End If
                Else
                    sTxt = sTxt & Space(41)
                End If
            End If
        Else
            sTxt = sTxt & Space(41)
        End If

        sTxt = sTxt & Space(22)

        WriteBETFOR03 = UCase(sTxt)

    End Function
    ''' <summary>
    ''' Builds one invoice record for an international payment, holding the invoice text, own
    ''' reference, amount with a sign letter, state bank fields and a serial number. With the stated
    ''' widths it adds up to 320 characters.
    ''' </summary>
    Private Function WriteBETFOR04(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef iSerialNo As Double, ByRef nSequenceNoTotal As Double, ByRef sCompanyNo As String) As String
        Dim sTxt As String
        Dim iCount As Short
        Dim oFreetext As Freetext

        iCount = 0
        sTxt = ""

        sTxt = ApplicationHeader(False, (oInvoice.StatusCode))

        sTxt = sTxt & "BETFOR04"
        If sCompanyNo <> "" Then
            sTxt = sTxt & PadLeft(sCompanyNo, 11, "0")
        Else
            sTxt = sTxt & sI_EnterpriseNo   'gammel
        End If

        If bTBIO = True Then
            sTxt = sTxt & "00000000000"
        Else
            sTxt = sTxt & PadRight(oPayment.I_Account, 11, "0")
        End If
        sTxt = sTxt & PadLeft(Str(nSequenceNoTotal), 4, "0")
        sTxt = sTxt & PadRight(oInvoice.Invoice_ID, 6, " ")

        'Only the first freetext (or Unique_Id) is used for the invoiceno
        For Each oFreetext In oInvoice.Freetexts
            iCount = iCount + 1
            If iCount > 1 Then
                'Only the first line is used
            Else
                If Not EmptyString((oInvoice.Unique_Id)) Then
                    sTxt = sTxt & Left(oInvoice.Unique_Id & Space(35), 35)
                Else
                    sTxt = sTxt & Left(oFreetext.Text & Space(35), 35)
                End If
            End If
        Next oFreetext

        ' With no freetexts, a Unique_Id still fills the text field; if neither exists, iCount
        ' stays 0 and 35 spaces are written.
        If oInvoice.Freetexts.Count = 0 And Not EmptyString((oInvoice.Unique_Id)) Then
            iCount = iCount + 1
            sTxt = sTxt & Left(oInvoice.Unique_Id & Space(35), 35)
        End If

        If iCount = 0 Then
            sTxt = sTxt & Space(35)
        End If
        sTxt = sTxt & Left(oInvoice.REF_Own & Space(35), 35)
        ' The amount is written without its sign; a negative amount is marked K and anything else
        ' D.
        sTxt = sTxt & PadLeft(Str(Math.Abs(oInvoice.MON_InvoiceAmount)), 15, "0")


        If oInvoice.MON_InvoiceAmount < 0 Then
            sTxt = sTxt & "K"
        Else
            sTxt = sTxt & "D"
        End If

        If bTBIO Then
            sTxt = sTxt & Space(66)
        Else
            sTxt = sTxt & PadRight(oInvoice.STATEBANK_Code, 6, " ")
            sTxt = sTxt & PadRight(oInvoice.STATEBANK_Text, 60, " ")
        End If

        If oPayment.ToOwnAccount = True Then
            sTxt = sTxt & "J"
        Else
            sTxt = sTxt & Space(1)
        End If
        sTxt = sTxt & Space(1)
        sTxt = sTxt & New String("0", 6)
        sTxt = sTxt & Space(1)
        sTxt = sTxt & New String("0", 6)

        ' A Unique_Id also sets a K flag at the end of this area.
        If Not EmptyString((oInvoice.Unique_Id)) Then
            sTxt = sTxt & Space(45)
            sTxt = sTxt & "K"
        Else
            sTxt = sTxt & Space(46)
        End If

        ' Status 00 gives serial 000; any other status gives the running invoice number.
        If oInvoice.StatusCode = "00" Then
            sTxt = sTxt & "000"
        Else
            sTxt = sTxt & PadLeft(Str(iSerialNo), 3, "0")
        End If

        sTxt = sTxt & Space(24)

        WriteBETFOR04 = UCase(sTxt)

    End Function
    ''' <summary>
    ''' Builds one domestic payment record: own reference, receiver account, name and address, an
    ''' amount for own-account transfers, a pay code from bbGetPayCode, a cancel flag, the
    ''' transferred amount and the value date.
    ''' </summary>
    Private Function WriteBETFOR21Invoice(ByRef oPayment As Payment, ByRef nSequenceNoTotal As Double, ByRef sCompanyNo As String) As String
        Dim sTxt, sPaycode As String
        Dim iCount As Short
        Dim oInvoice As Invoice

        'Basically based on profile for import Telepay 2, other profiles may be necessary
        sPaycode = bb_utils.bbGetPayCode(Trim$(oPayment.PayCode), "TELEPAY", "", False, "", False)

        ' A missing or all-zero receiver account forces pay code 603, and the record then carries
        ' account 00000000019, as it also does for pay code 160.
        If oPayment.E_Account = "00000000000" Or Len(oPayment.E_Account) = 0 Then
            ' Changed 23.02.2016 - postgirobetalinger
            sPaycode = "603"
        End If

        sTxt = ""

        sTxt = ApplicationHeader(False, (oPayment.StatusCode))

        sTxt = sTxt & "BETFOR21"
        If sCompanyNo <> "" Then
            sTxt = sTxt & PadLeft(sCompanyNo, 11, "0")
        Else
            sTxt = sTxt & sI_EnterpriseNo   'gammel
        End If
        sTxt = sTxt & PadRight(oPayment.I_Account, 11, "0")
        sTxt = sTxt & PadLeft(Str(nSequenceNoTotal), 4, "0")

        sTxt = sTxt & PadRight(oPayment.Payment_ID, 6, " ")
        sTxt = sTxt & Right$(oPayment.DATE_Payment, 6)

        sTxt = sTxt & Left$(oPayment.REF_Own & Space(30), 30)    'aug

        sTxt = sTxt & Space(1)
        If oPayment.E_Account = "00000000000" Or Len(oPayment.E_Account) = 0 Or oPayment.PayCode = "160" Then
            sTxt = sTxt & "00000000019"
        Else
            sTxt = sTxt & PadRight(oPayment.E_Account, 11, " ")
        End If

        sTxt = sTxt & PadRight(oPayment.E_Name, 30, " ")
        sTxt = sTxt & PadRight(oPayment.E_Adr1, 30, " ")
        sTxt = sTxt & PadRight(oPayment.E_Adr2, 30, " ")
        sTxt = sTxt & PadRight(oPayment.E_Zip, 4, " ")
        sTxt = sTxt & PadRight(oPayment.E_City, 26, " ")

        ' Own-account transfers carry the first invoice's amount here; other payments get fifteen
        ' zeros.
        If oPayment.ToOwnAccount Then
            iCount = 0
            For Each oInvoice In oPayment.Invoices
                iCount = iCount + 1
                If iCount <= 1 Then
                    sTxt = sTxt & PadLeft(Str(oInvoice.MON_InvoiceAmount), 15, "0")   'Changed fromm 13 to 14
                End If
            Next oInvoice
        Else
            sTxt = sTxt & New String("0", 15)  'Changed fromm 13 to 14
        End If

        sTxt = sTxt & sPaycode

        If oPayment.ToOwnAccount Then
            sTxt = sTxt & "E"
        Else
            sTxt = sTxt & "F"
        End If
        ' A cancelled payment gets S, and its header status at characters 4 and 5, right after
        ' "AH1" or "AH2", is overwritten with 02 or 00.
        If oPayment.Cancel Then
            sTxt = sTxt & "S"
            'Many banks may have problems with an S-record whith status "00"
            'Overrides the paymentstatus
            If bFileFromBank Then
                sTxt = Left(sTxt, 3) & "02" & Mid(sTxt, 6) 'Changed from "00"
            Else
                sTxt = Left(sTxt, 3) & "00" & Mid(sTxt, 6)
            End If
        Else
            sTxt = sTxt & Space(1)
        End If

        'oInvoice.StatusCode is not set for payments, thus we have to
        'use the payment status.
        If oPayment.StatusCode = "00" Then
            sTxt = sTxt & New String("0", 15) 'Changed fromm 13 to 14
        ElseIf oPayment.StatusCode = "" Then
            If Not bFileFromBank Then
                sTxt = sTxt & New String("0", 15) 'Changed fromm 13 to 14
            Else
                sTxt = sTxt & PadLeft(Str(oPayment.MON_TransferredAmount), 15, "0") 'Changed fromm 13 to 14
            End If
        Else
            sTxt = sTxt & PadLeft(Str(oPayment.MON_TransferredAmount), 15, "0") 'Changed fromm 13 to 14
        End If

        sTxt = sTxt & New String("0", 5)  ' Avvikende valutakurs

        If oPayment.DATE_Value = "19900101" Then
            sTxt = sTxt & New String("0", 6)  ' DateValue
        Else
            sTxt = sTxt & Right$(oPayment.DATE_Value, 6) ' DateValue
        End If

        sTxt = sTxt & Space(26)

        WriteBETFOR21Invoice = UCase(sTxt)

    End Function
    ''' <summary>
    ''' Builds the single BETFOR21 that stands for a group of mass payments, using the amount summed
    ''' in WriteTelepayFile; receiver name and address fields are blank.
    ''' </summary>
    Private Function WriteBETFOR21Mass(ByRef oPayment As Payment, ByRef nSequenceNoTotal As Double, ByRef sCompanyNo As String, ByRef nTransferredAmount As Double) As String
        Dim sTxt, sPaycode As String

        sTxt = ""

        sTxt = ApplicationHeader(False, (oPayment.StatusCode))

        sTxt = sTxt & "BETFOR21"
        If sCompanyNo <> "" Then
            sTxt = sTxt & PadLeft(sCompanyNo, 11, "0")
        Else
            sTxt = sTxt & sI_EnterpriseNo   'gammel
        End If

        'Basically based on profile for import Telepay 2, other profiles may be necessary
        sPaycode = bb_utils.bbGetPayCode(Trim$(oPayment.PayCode), "TELEPAY", "M", False, "", False)
        ' For pay code 621 the payment's REF_Own is replaced by its statement text before being
        ' written, and the payment keeps the new value.
        If sPaycode = "621" Then
            oPayment.REF_Own = oPayment.Text_E_Statement
        End If

        sTxt = sTxt & PadRight(oPayment.I_Account, 11, "0")
        sTxt = sTxt & PadLeft(Str(nSequenceNoTotal), 4, "0")
        sTxt = sTxt & PadRight(oPayment.Payment_ID, 6, " ")
        sTxt = sTxt & Right$(oPayment.DATE_Payment, 6)
        sTxt = sTxt & Left$(oPayment.REF_Own & Space(30), 30)   ' ReceiverId or number 30 pos. "PayList"
        sTxt = sTxt & Space(1)
        ' An 11-character receiver account gives eleven spaces; anything else gives eleven zeros.
        If Len(Trim$(oPayment.E_Account)) = 11 Then
            sTxt = sTxt & Space(11)
        Else
            sTxt = sTxt & "00000000000"
        End If
        sTxt = sTxt & Space(30)
        sTxt = sTxt & Space(30)
        sTxt = sTxt & Space(30)
        sTxt = sTxt & "0000"
        sTxt = sTxt & Space(26)
        sTxt = sTxt & New String("0", 15)

        sTxt = sTxt & sPaycode
        ' PayType S is written as L and every other type as M.
        If oPayment.PayType = "S" Then
            sTxt = sTxt & "L"
        Else
            sTxt = sTxt & "M"
        End If
        If oPayment.Cancel Then
            sTxt = sTxt & "S"
        Else
            sTxt = sTxt & Space(1)
        End If

        ' Only status 02 carries the summed amount; other statuses get zeros.
        If oPayment.StatusCode <> "02" Then
            sTxt = sTxt & New String("0", 15)  'Changed fromm 13 to 14
        Else
            sTxt = sTxt & PadLeft(Str(nTransferredAmount), 15, "0")  'Changed fromm 13 to 14
        End If

        sTxt = sTxt & Space(5)
        If oPayment.DATE_Value = "19900101" Then
            sTxt = sTxt & Space(6)  ' DateValue
        Else
            sTxt = sTxt & Right$(oPayment.DATE_Value, 6) ' DateValue
        End If

        sTxt = sTxt & Space(26)

        WriteBETFOR21Mass = UCase(sTxt)

    End Function
    ''' <summary>
    ''' Builds one freetext record of an invoice with up to three 40-character lines. iCount is
    ''' ByRef and moves past the lines used, which is how the caller's loop knows when to stop.
    ''' </summary>
    Private Function WriteBETFOR23(ByRef sI_Account As String, ByRef oInvoice As Invoice, ByRef iSerialNo As Double, ByRef iCount As Short, ByRef nSequenceNoTotal As Double, ByRef sCompanyNo As String) As String
        Dim sTxt As String
        Dim i As Short

        sTxt = ""

        sTxt = ApplicationHeader(False, (oInvoice.StatusCode))

        sTxt = sTxt & "BETFOR23"
        If sCompanyNo <> "" Then
            sTxt = sTxt & PadLeft(sCompanyNo, 11, "0")
        Else
            sTxt = sTxt & sI_EnterpriseNo   'gammel
        End If
        sTxt = sTxt & PadRight(sI_Account, 11, "0")
        sTxt = sTxt & PadLeft(Str(nSequenceNoTotal), 4, "0")
        sTxt = sTxt & PadRight(oInvoice.Invoice_ID, 6, " ")

        '3 lines of freetext
        i = 0
        ' Both branches reach 227 characters: the freetext branch through PadLine, Unique_Id as
        ' 120 spaces plus 27, and the empty case as "." plus 146 spaces.
        If oInvoice.Freetexts.Count >= iCount Then
            For i = 1 To 3
                If oInvoice.Freetexts.Count >= iCount Then
                    sTxt = sTxt & PadRight(Left(oInvoice.Freetexts(iCount).Text, 40), 40, " ")
                    iCount = iCount + 1
                End If
            Next i
            sTxt = resource.PadLine(sTxt, 227, " ")
        Else
            If oInvoice.Unique_Id <> "" Then
                sTxt = sTxt & Space(120)
                sTxt = sTxt & PadRight(oInvoice.Unique_Id, 27, " ")
            Else
                sTxt = sTxt & "." & Space(146)
            End If
        End If

        sTxt = sTxt & Left(oInvoice.REF_Own & Space(30), 30)

        ' After the first record iCount is above 4, so continuation records carry a zero amount
        ' and D; the first record carries the full amount.
        If iCount > 4 Then
            sTxt = sTxt & New String("0", 15)
        Else
            sTxt = sTxt & PadLeft(Str(Math.Abs(oInvoice.MON_InvoiceAmount)), 15, "0")
        End If

        If iCount > 4 Then
            sTxt = sTxt & "D"
        Else
            If oInvoice.MON_InvoiceAmount < 0 Then
                sTxt = sTxt & "K"
            Else
                sTxt = sTxt & "D"
            End If
        End If

        sTxt = sTxt & Space(20)

        ' Status 00 gives 000; a blank status gives the serial only for files from the bank; any
        ' other status gives the serial.
        If oInvoice.StatusCode = "00" Then
            sTxt = sTxt & "000"
        ElseIf oInvoice.StatusCode = "" Then
            If Not bFileFromBank Then
                sTxt = sTxt & "000"
            Else
                sTxt = sTxt & PadLeft(Str(iSerialNo), 3, "0")
            End If
        Else
            sTxt = sTxt & PadLeft(Str(iSerialNo), 3, "0")
        End If

        sTxt = sTxt & Space(24)

        WriteBETFOR23 = UCase(sTxt)

    End Function
    ''' <summary>
    ''' Builds one invoice record of a mass payment: receiver account and name, unsigned amount,
    ''' cancel flag, own reference, Extra1 and a four-digit serial. With the stated widths it adds
    ''' up to 320 characters.
    ''' </summary>
    Private Function WriteBETFOR22(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef iSerialNo As Double, ByRef nSequenceNoTotal As Double, ByRef sCompanyNo As String) As String
        Dim sTxt As String

        sTxt = ""

        sTxt = ApplicationHeader(False, (oInvoice.StatusCode))

        sTxt = sTxt & "BETFOR22"
        If sCompanyNo <> "" Then
            sTxt = sTxt & PadLeft(sCompanyNo, 11, "0")
        Else
            sTxt = sTxt & sI_EnterpriseNo   'gammel
        End If
        sTxt = sTxt & PadRight(oPayment.I_Account, 11, "0")

        sTxt = sTxt & PadLeft(Str(nSequenceNoTotal), 4, "0")
        sTxt = sTxt & PadLeft(oInvoice.Invoice_ID, 6, " ")
        sTxt = sTxt & PadRight(oPayment.E_Account, 11, " ")
        sTxt = sTxt & PadRight(oPayment.E_Name, 30, " ")
        sTxt = sTxt & PadLeft(Str(Math.Abs(oInvoice.MON_InvoiceAmount)), 15, "0")
        If oPayment.Cancel = True Then
            sTxt = sTxt & "S"
        Else
            sTxt = sTxt & Space(1)
        End If
        sTxt = sTxt & Left$(oInvoice.REF_Own & Space(35), 35)
        sTxt = sTxt & Space(110)
        sTxt = sTxt & PadRight(oInvoice.Extra1, 10, " ")
        ' A status of 00 or blank gives 0000; any other status gives the running invoice number.
        If oInvoice.StatusCode = "00" Or Len(Trim$(oInvoice.StatusCode)) = 0 Then
            sTxt = sTxt & "0000"
        Else
            sTxt = sTxt & PadLeft(Str(iSerialNo), 4, "0")
        End If
        sTxt = sTxt & Space(24)

        WriteBETFOR22 = UCase(sTxt)

    End Function
    ''' <summary>
    ''' Builds the 99 closing record: company number, sequence number, production date, the record
    ''' count and a tag made from sVersion, then pads it to 320 characters.
    ''' </summary>
    Private Function WriteBETFOR99(ByRef oBatch As Batch, ByRef nBETFORnumber As Double, ByRef nSequenceNoTotal As Double, ByRef sCompanyNo As String, ByRef sVersion As String) As String
        Dim sTxt As String

        sTxt = ""

        sTxt = ApplicationHeader(False, (oBatch.StatusCode))

        sTxt = sTxt & "BETFOR99"
        If sCompanyNo <> "" Then
            sTxt = sTxt & PadLeft(sCompanyNo, 11, "0")
        Else
            sTxt = sTxt & sI_EnterpriseNo   'gammel
        End If
        sTxt = sTxt & Space(11)
        sTxt = sTxt & PadLeft(Str(nSequenceNoTotal), 4, "0") ' sequencenumber

        sTxt = sTxt & Space(6)
        If Not oBatch.DATE_Production = "19900101" Then
            sTxt = sTxt & Right$(oBatch.DATE_Production, 4)  'MMDD
        Else
            sTxt = sTxt & VB6.Format(Now(), "MMDD")
        End If
        sTxt = sTxt & Space(19)  'blanks

        ' Adds one so the count includes this 99 record itself, which WriteLine_Renamed has not
        ' yet counted: after a 00 and two payment records nBETFORnumber is 3 and 4 is written.
        sTxt = sTxt & PadLeft(Str(nBETFORnumber + 1), 5, "0") '11-15


        sTxt = sTxt & Space(188)   'blanks
        '03.07.2017 - ImportVersion in output..
        If Len(Replace$(sVersion, ".", "")) = 5 Then
            sTxt = sTxt & "BAB" & Replace$(sVersion, ".", "")
        Else
            sTxt = sTxt & "BABL" & Left$(Replace$(sVersion, ".", ""), 1) & Right$(Replace$(sVersion, ".", ""), 3)
        End If
        sTxt = PadRight(sTxt, 320, " ")
        Return sTxt

    End Function
    ''' <summary>
    ''' Builds the 40-character header that starts every record: AH1 or AH2, the status, a
    ''' four-letter code, MMDD, a six-digit counter, blanks and "04". The static counter ga lives
    ''' across calls, so headers number on from the previous record until bFirstLine resets it.
    ''' </summary>
    Public Function ApplicationHeader(ByRef bFirstLine As Boolean, ByRef sStatusCode As String) As String

        Static ga As Double
        Dim sAH As String
        ' The status value "-1" builds nothing and only takes one off the counter, to undo a
        ' header that was built but not written.
        If sStatusCode = "-1" Then
            ga = ga - 1
            sAH = ""
        Else
            If bFirstLine = True Then
                ga = 1
            Else
                ga = ga + 1
            End If

            ' A blank status becomes 00, or 02 when the file came from the bank; since sStatusCode
            ' is ByRef, a caller passing a variable or property receives this value too.
            If sStatusCode = "" Then
                If Not bFileFromBank Then
                    sStatusCode = "00"
                Else
                    sStatusCode = "02"
                End If
            End If
            sAH = ""
            If bTBIO Then
                sAH = "AH2"
            Else
                sAH = "AH1"
            End If
            sAH = sAH & sStatusCode
            ' Status 00 gives TBIO, TBII or TBIU; any other status gives TBRO, TBRI or TBRU,
            ' chosen by bTBIO and then bDomestic.
            If sStatusCode = "00" Then
                If bTBIO Then
                    sAH = sAH & "TBIO"
                Else
                    If bDomestic Then
                        sAH = sAH & "TBII"
                    Else
                        sAH = sAH & "TBIU"
                    End If
                End If
            Else
                If bTBIO Then
                    sAH = sAH & "TBRO"
                Else
                    If bDomestic Then
                        sAH = sAH & "TBRI"
                    Else
                        sAH = sAH & "TBRU"
                    End If
                End If
            End If

            If Trim$(sTransDate) = "" Then
                sAH = sAH & VB6.Format(Now, "MMDD") 'Nøkkel
            Else
                sAH = sAH & sTransDate   'Nøkkel
            End If
            ' Str(7) is " 7" before PadLeft to six; the header then totals 3 + 2 + 4 + 4 + 6 + 8 +
            ' 11 + 2 = 40 characters.
            sAH = sAH & PadLeft(Str(ga), 6, "0")     'Nøkkel
            sAH = sAH & Space(8)
            sAH = sAH & Space(11)
            sAH = sAH & "04"
        End If

        Return sAH

    End Function
    ''' <summary>
    ''' Writes a record as four 80-character lines, from characters 1, 81, 161 and 241, ending in a
    ''' bare line feed when bUnix is set and in WriteLine's usual ending otherwise. It then counts
    ''' the record and advances the sequence number through the ByRef arguments.
    ''' </summary>
    Private Function WriteLine_Renamed(ByRef sLine As String, ByRef nNoOfBETFOR As Double, ByRef nSequenceNoTotal As Double, ByRef bUnix As Boolean) As Boolean
        If bUnix Then
            oFile.Write(Mid$(sLine, 1, 80) & vbLf)
            oFile.Write(Mid$(sLine, 81, 80) & vbLf)
            oFile.Write(Mid$(sLine, 161, 80) & vbLf)
            oFile.Write(Mid$(sLine, 241, 80) & vbLf)
        Else
            oFile.WriteLine(Mid$(sLine, 1, 80))
            oFile.WriteLine(Mid$(sLine, 81, 80))
            oFile.WriteLine(Mid$(sLine, 161, 80))
            oFile.WriteLine(Mid$(sLine, 241, 80))
        End If
        nNoOfBETFOR = nNoOfBETFOR + 1
        nSequenceNoTotal = nSequenceNoTotal + 1
        ' The sequence number stays within four digits: after 9999 the next record gets 0.
        If nSequenceNoTotal > 9999 Then
            nSequenceNoTotal = 0
        End If

    End Function
End Module
