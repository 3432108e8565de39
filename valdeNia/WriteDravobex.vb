' Builds payment files of 320-character records, each written as four 80-character lines, and a
' separate semicolon-separated accounting export, both from a BabelFiles tree of files, batches,
' payments and invoices. WriteDravobexFile selects the qualifying payments and picks record
' builders by pay type: BETFOR01 to 04 for foreign payments, BETFOR21 with BETFOR22 for mass
' payments, and BETFOR21 with BETFOR23 for the rest. It wraps each group in a BETFOR00 header and
' a BETFOR99 trailer and hands every record to WriteLine_Renamed, which appends it and advances
' the shared record count and reference number. The builders read module fields that
' WriteDravobexFile sets for each batch, and they call ApplicationHeader, whose Static serial runs
' across calls. WriteDravobexCSV writes one batch line and invoice lines through
' WriteDravobexCSV_Record, and both writers rethrow failures as PaymentException.
Option Compare Text
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Module WriteDravobex
    ''' <summary>
    ''' File handle shared with WriteLine_Renamed. It is open only during WriteDravobexFile, and
    ''' overlapping calls would share it.
    ''' </summary>
    Dim oFs As Scripting.FileSystemObject
    ''' <summary>
    ''' Receives every record through WriteLine_Renamed. WriteDravobexFile opens it for appending
    ''' and creates the file if needed. Its Finally block closes the stream and sets it to Nothing,
    ''' so a record written outside that run has no open stream.
    ''' </summary>
    Dim oFile As Scripting.TextStream
    ''' <summary>
    ''' Holds the text of the last record built. Because it lives at module level, a BETFOR99
    ''' trailer built at the end of one batch and marked pending is still here when a later
    ''' domestic/foreign switch or the end of the run writes it, as long as no other record was
    ''' built in between.
    ''' </summary>
    Dim sLine As String
    ''' <summary>
    ''' These module fields are set per batch in WriteDravobexFile and read by the record builders
    ''' and ApplicationHeader, so they must be set before any record of a batch is built.
    ''' </summary>
    Dim sI_EnterpriseNo As String
    ''' <summary>
    ''' Four characters, month then day, taken from the batch production date or from today's date.
    ''' ApplicationHeader puts it in the date-sent field of every header and uses today's date when
    ''' it is blank.
    ''' </summary>
    Dim sTransDate As String
    Dim bDomestic As Boolean
    ''' <summary>
    ''' Copied from the BabelFile being written. ApplicationHeader uses it to turn a blank status
    ''' code into 02 (True) or 00 (False). WriteBETFOR21Invoice and WriteBETFOR23 use it to decide
    ''' whether a record with a blank status carries an amount or a serial.
    ''' </summary>
    Dim bFileFromBank As Boolean
    ''' <summary>
    ''' Writes every qualifying payment of the BabelFiles whose VB_FilenameInNo equals
    ''' iFilenameInNo. It returns True, or it throws a PaymentException. A payment qualifies when
    ''' its VB_FilenameOut_ID equals iFormat_ID and its StatusCode is not -1, and, with bMultiFiles,
    ''' when its VB_ClientNo equals sClientNo and the text after the first &amp;? in REF_Own equals
    ''' sOwnRef. Each exported batch gets an optional BETFOR00, its payment and invoice records, and
    ''' a BETFOR99 that is written at once or held back. Reference numbers come from the import, the
    ''' file setup or the client.
    ''' </summary>
    Function WriteDravobexFile(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String, ByRef iFilenameInNo As Short, ByRef sCompanyNo As String, ByRef sBranch As String, ByRef sVersion As String, ByRef SurroundWith0099 As Boolean, ByRef sClientNo As String, ByRef sSpecial As String) As Boolean
        ' These counters are kept per batch. nPaymentCounter counts exported payments.
        ' nInvoiceCounter numbers the final invoices written and is passed to the invoice builders
        ' as their serial.
        Dim nPaymentCounter, nBatchCounter, nInvoiceCounter As Double
        Dim bFirstLine As Boolean
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oClient As Client
        Dim oAccount As Account
        Dim oInvoice As Invoice
        Dim sNewOwnref As String
        Dim bWriteBETFOR00, bBETFOR99Pending, bLastDomestic, bFirstBatch, bWriteMassRecord, bLineWritten As Boolean
        Dim iCounter As Short
        ' nNoOfBETFOR counts the records written since the last group reset and feeds the count in
        ' BETFOR99. nSequenceNoTotal is the next reference number to print; WriteLine_Renamed
        ' advances it after each record.
        Dim nNoOfBETFOR, nSequenceNoTotal As Double
        Dim bExportBatch, bHeaderWritten, bExportPayment As Boolean
        ' Index of the client whose counter is used under PerClient, kept so that the last number
        ' used can be stored back on that same client after the batch.
        Dim nColl1_Index As Double
        Dim bAccountFound As Boolean
        Dim sAccountNo As String
        Dim bExportoBabel, bMassPayment As Boolean
        Dim sTmp, sGLAccount As String
        Dim oMassPayment As Payment
        Dim oMassInvoice As Invoice
        Dim bExportMassPayment As Boolean
        Dim nTotalTransfAmount As Double
        ' Payment_ID of the mass payment whose BETFOR21 was written last. When a payment's
        ' Payment_ID differs from it, a new mass header starts.
        Dim sPayId As String
        ' Position in oBatch.Payments where the mass-amount scan resumes. It restarts at 1 for
        ' each batch and only moves forward, so within a batch each payment is examined by the
        ' scan at most once.
        Dim iPaymentIndex As Integer
        Dim bContinue As Boolean

        Try
            oFs = New Scripting.FileSystemObject
            ' ForAppending with create set to True adds to an existing file rather than replacing
            ' it, so repeated calls with the same file name add more records. TristateFalse writes
            ' the file as ASCII.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)

            bHeaderWritten = False
            bWriteBETFOR00 = True
            bBETFOR99Pending = False
            ' Stays True until the first BETFOR00 of the run is written. It decides whether the
            ' header serial restarts at 1 and whether a PerFilesetup reference number is loaded.
            bFirstBatch = True
            ' Start value for runs without a profile. With a profile, the sequence step below may
            ' replace it for each batch.
            nSequenceNoTotal = 1
            bAccountFound = False

            For Each oBabelFile In oBabelFiles
                ' Only BabelFiles read from input file number iFilenameInNo take part; every other
                ' file is skipped whole.
                If oBabelFile.VB_FilenameInNo = iFilenameInNo Then
                    ' First pass over the file. bHeaderWritten becomes True at the first
                    ' qualifying payment, and the two Exit For statements stop both loops there. A
                    ' file with nothing to export writes no records.
                    bHeaderWritten = False
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID And oPayment.StatusCode <> "-1" Then 'Not deleted
                                If Not bMultiFiles Then
                                    bHeaderWritten = True
                                Else
                                    If oPayment.VB_ClientNo = sClientNo And oPayment.StatusCode <> "-1" Then
                                        If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                            ' Keeps the text after the first &?. For REF_Own
                                            ' ABC&?12, Len is 7 and InStr is 4, so Right takes 7 -
                                            ' 4 - 1 = 2 characters and gives 12.
                                            sNewOwnref = Right$(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                        Else
                                            sNewOwnref = ""
                                        End If
                                        If sNewOwnref = sOwnRef Then
                                            bHeaderWritten = True
                                        End If
                                    End If
                                End If
                            End If
                            If bHeaderWritten Then
                                Exit For
                            End If
                        Next
                        If bHeaderWritten Then
                            Exit For
                        End If
                    Next

                    If bHeaderWritten Then
                        ' Set once per file, before any record of it is built, because
                        ' ApplicationHeader and the BETFOR21 and BETFOR23 builders read it.
                        bFileFromBank = oBabelFile.FileFromBank

                        For Each oBatch In oBabelFile.Batches
                            ' Per-batch scan with the same qualifying test. When it succeeds,
                            ' oPayment is left on the first qualifying payment, and the BETFOR00
                            ' decision and the domestic/foreign switch below still read that
                            ' payment's PayType.
                            bExportBatch = False
                            For Each oPayment In oBatch.Payments
                                If oPayment.VB_FilenameOut_ID = iFormat_ID And oPayment.StatusCode <> "-1" Then 'Not deleted
                                    If Not bMultiFiles Then
                                        bExportBatch = True
                                    Else
                                        If oPayment.VB_ClientNo = sClientNo And oPayment.StatusCode <> "-1" Then
                                            If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                sNewOwnref = Right$(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                            Else
                                                sNewOwnref = ""
                                            End If
                                            If sNewOwnref = sOwnRef Then
                                                bExportBatch = True
                                            End If
                                        End If
                                    End If
                                End If
                                If bExportBatch Then
                                    Exit For
                                End If
                            Next

                            If bExportBatch Then

                                ' bExportoBabel decides whether mass payments (PayType M or S) are
                                ' written. For a file setup that comes from an accounting system
                                ' it follows ReturnMass; in every other case it is True.
                                If oBatch.VB_ProfileInUse Then
                                    If oBatch.VB_Profile.FileSetups(iFormat_ID).FromAccountingSystem Then
                                        bExportoBabel = oBatch.VB_Profile.FileSetups(iFormat_ID).ReturnMass
                                    Else
                                        bExportoBabel = True    'ok for bank
                                    End If
                                Else
                                    bExportoBabel = True
                                End If

                                ' Shall a BETFOR00 be written for this batch?
                                If Not (Not bExportoBabel And (oPayment.PayType = "M" Or oPayment.PayType = "S")) Then
                                    ' With a profile, KeepBatch gives every exported batch its own
                                    ' BETFOR00; otherwise only the first batch opens one and later
                                    ' batches continue inside it. A batch whose first qualifying
                                    ' payment is an unexported mass payment uses the
                                    ' first-batch-only rule in the Else branch.
                                    If oBatch.VB_ProfileInUse Then
                                        If bFirstBatch Or oBatch.VB_Profile.FileSetups(iFormat_ID).KeepBatch Then
                                            bWriteBETFOR00 = True
                                        Else
                                            bWriteBETFOR00 = False
                                        End If
                                    Else
                                        If bFirstBatch Then
                                            bWriteBETFOR00 = True
                                        Else
                                            bWriteBETFOR00 = False
                                        End If
                                    End If
                                Else
                                    If bFirstBatch Then
                                        bWriteBETFOR00 = True
                                    Else
                                        bWriteBETFOR00 = False
                                    End If
                                End If

                                ' -------- Sequence no -----------------------------------------------------------------------
                                If oBatch.VB_ProfileInUse Then
                                    ' The file setup's clients are searched for an account equal
                                    ' to the I_Account of the batch's first payment. The internal
                                    ' account printed in the foreign records is GLAccount, or
                                    ' ConvertedAccount when GLAccount is empty, or else the
                                    ' account number itself. oClient is left on the client where
                                    ' the account was found.
                                    bAccountFound = False
                                    If Not bAccountFound Then
                                        For Each oClient In oBatch.VB_Profile.FileSetups(iFormat_ID).Clients
                                            ' Need to find out which company charged
                                            For Each oAccount In oClient.Accounts
                                                ' Only the first payment of the batch is compared,
                                                ' so a batch that mixes accounts uses its first
                                                ' payment's GL account for all of its foreign
                                                ' records.
                                                If oAccount.Account = oBatch.Payments.Item(1).I_Account Then
                                                    If EmptyString(oAccount.GLAccount) Then
                                                        If Not EmptyString(oAccount.ConvertedAccount) Then
                                                            sGLAccount = Trim(oAccount.ConvertedAccount)
                                                        Else
                                                            sGLAccount = Trim(oAccount.Account)
                                                        End If
                                                    Else
                                                        sGLAccount = Trim(oAccount.GLAccount)
                                                    End If
                                                    bAccountFound = True
                                                    Exit For
                                                End If
                                            Next oAccount
                                            If bAccountFound Then
                                                Exit For
                                            End If
                                        Next oClient
                                    End If

                                    ' For a setup that comes from an accounting system,
                                    ' nSequenceNoTotal keeps its current value, and after the
                                    ' batch it is not stored back.
                                    If oBatch.VB_Profile.FileSetups(iFormat_ID).FromAccountingSystem Then
                                        bFirstLine = True
                                    Else
                                        Select Case oBatch.VB_Profile.FileSetups(iFormat_ID).SeqnoType
                                            Case BabelFiles.SeqnoType.FromImportfile
                                                ' When SequenceNoStart is -1 the counter is left
                                                ' unchanged and keeps counting on from the previous
                                                ' batch.
                                                If oBatch.SequenceNoStart = -1 Then
                                                Else
                                                    nSequenceNoTotal = oBatch.SequenceNoStart
                                                    ' Leaves one number free for the pending trailer.
                                                    ' With SequenceNoStart 50 the counter becomes 49; if
                                                    ' the trailer is written at a domestic/foreign
                                                    ' switch it takes 49 and the next header takes 50.
                                                    If bBETFOR99Pending Then
                                                        nSequenceNoTotal = nSequenceNoTotal - 1
                                                    End If
                                                End If
                                            Case BabelFiles.SeqnoType.PerFilesetup
                                                ' A PerFilesetup number is loaded only when the
                                                ' first BETFOR00 of the run is about to be written.
                                                ' It is the stored SeqNoTotal plus one and wraps to
                                                ' 0 past 9999, so a stored 41 gives 42 and a stored
                                                ' 9999 gives 0.
                                                If bWriteBETFOR00 Then
                                                    If bFirstBatch Then
                                                        nSequenceNoTotal = oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal + 1
                                                        If nSequenceNoTotal > 9999 Then
                                                            nSequenceNoTotal = 0
                                                        End If
                                                    End If
                                                End If
                                            Case BabelFiles.SeqnoType.PerClient
                                                ' PerClient searches again in oClient, the client
                                                ' found by the search above, for the batch's first
                                                ' account. It continues from that client's stored
                                                ' SeqNoTotal plus one, wrapping past 9999 to 0, and
                                                ' nColl1_Index records the client for the write-back
                                                ' after the batch.
                                                bAccountFound = False
                                                nBatchCounter = 0
                                                For Each oAccount In oClient.Accounts
                                                    If oAccount.Account = oBatch.Payments.Item(1).I_Account Then
                                                        nSequenceNoTotal = oClient.SeqNoTotal + 1
                                                        If nSequenceNoTotal > 9999 Then
                                                            nSequenceNoTotal = 0
                                                        End If
                                                        nColl1_Index = oClient.Index
                                                        Exit For
                                                    End If
                                                Next
                                        End Select
                                    End If
                                Else
                                    ' Without a profile, the reference number restarts at 1 for
                                    ' every exported batch.
                                    nSequenceNoTotal = 1
                                    bFirstLine = True
                                End If

                                If oBatch.Payments.Count = 0 Then
                                    bDomestic = True
                                ElseIf oBatch.Payments.Item(1).PayType = "I" Or oBatch.Payments.Item(1).PayType = "D" Then
                                    bDomestic = False
                                Else
                                    bDomestic = True
                                End If

                                ' At a change between domestic and foreign batches, a pending
                                ' trailer is written first, so it closes the old group before the
                                ' new group's BETFOR00. bLastDomestic starts False, so the first
                                ' domestic batch also counts as a change and forces a BETFOR00
                                ' unless its first qualifying payment is an unexported mass
                                ' payment.
                                If bLastDomestic <> bDomestic Then
                                    If bBETFOR99Pending Then
                                        ' Write the pending BETFOR99
                                        bLineWritten = WriteLine_Renamed(sLine, nNoOfBETFOR, nSequenceNoTotal)
                                        nNoOfBETFOR = 0
                                    End If
                                    If Not (Not bExportoBabel And (oPayment.PayType = "M" Or oPayment.PayType = "S")) Then
                                        bWriteBETFOR00 = True
                                        bBETFOR99Pending = False
                                    Else
                                        bBETFOR99Pending = False
                                    End If
                                End If

                                ' Keeps this batch's kind, by the same first-payment rule, for the
                                ' next batch's comparison.
                                If oBatch.Payments.Count = 0 Then
                                    bLastDomestic = True
                                ElseIf oBatch.Payments.Item(1).PayType = "I" Or oBatch.Payments.Item(1).PayType = "D" Then
                                    bLastDomestic = False
                                Else
                                    bLastDomestic = True
                                End If

                                '---- Group headers
                                ' Format MMDD
                                If oBatch.DATE_Production <> "19900101" Then
                                    ' When DATE_Production is not the fixed value tested here, its
                                    ' last four characters are used, which for an eight-character
                                    ' date are the month and day. For that fixed value, today's
                                    ' month and day are used instead.
                                    sTransDate = Right$(oBatch.DATE_Production, 4)
                                Else
                                    sTransDate = VB6.Format(Now, "MMDD")
                                End If
                                ' Every batch starts ready for a new mass header, so a mass
                                ' payment whose Payment_ID equals one from the previous batch
                                ' still gets its own BETFOR21.
                                bWriteMassRecord = True
                                ' When a new group starts, the record count restarts and
                                ' bFirstLine decides whether ApplicationHeader restarts its serial
                                ' at 1. For PerFilesetup setups, setups from an accounting system
                                ' and runs without a profile, only the first batch restarts it, so
                                ' the serial runs on through the file. Other setups restart it at
                                ' every BETFOR00.
                                If bWriteBETFOR00 Then
                                    nNoOfBETFOR = 0
                                    If oBatch.VB_ProfileInUse Then
                                        If oBatch.VB_Profile.FileSetups(iFormat_ID).SeqnoType = BabelFiles.SeqnoType.PerFilesetup Or oBatch.VB_Profile.FileSetups(iFormat_ID).FromAccountingSystem Then
                                            If bFirstBatch Then
                                                bFirstLine = True
                                            Else
                                                bFirstLine = False
                                            End If
                                        Else
                                            bFirstLine = True
                                        End If
                                    Else
                                        If bFirstBatch Then
                                            bFirstLine = True
                                        Else
                                            bFirstLine = False
                                        End If
                                    End If
                                End If
                                nBatchCounter = nBatchCounter + 1

                                ' Set at module level for the builders. sCompanyNo from the caller
                                ' wins over the batch's own enterprise number, and either one is
                                ' passed through PadLeft with zeros to 11 characters.
                                If sCompanyNo <> "" Then
                                    sI_EnterpriseNo = PadLeft(sCompanyNo, 11, "0")
                                Else
                                    sI_EnterpriseNo = PadLeft(oBatch.I_EnterpriseNo, 11, "0")
                                End If

                                If bWriteBETFOR00 Then
                                    ' WriteBETFOR00 runs before the counter moves, so the header
                                    ' shows the current nSequenceNoTotal. After WriteLine_Renamed
                                    ' the group count is 1 and the next record gets the next
                                    ' number.
                                    sLine = WriteBETFOR00(oBatch, bFirstLine, nSequenceNoTotal, sBranch, sCompanyNo)
                                    bLineWritten = WriteLine_Renamed(sLine, nNoOfBETFOR, nSequenceNoTotal)
                                    bFirstBatch = False
                                    ' The first payment's account opens the group that the
                                    ' SurroundWith0099 check compares later payments against.
                                    sAccountNo = oBatch.Payments.Item(1).I_Account
                                End If

                                '----- Payments
                                nPaymentCounter = 0
                                nInvoiceCounter = 0
                                iPaymentIndex = 1
                                For Each oPayment In oBatch.Payments
                                    ' With SurroundWith0099, a change of I_Account inside a batch
                                    ' closes the current group with a BETFOR99 and opens a new one
                                    ' with a BETFOR00, so each group covers a single account. If
                                    ' nothing has been counted since the last reset, no trailer or
                                    ' header is written and only the new account is taken over.
                                    If SurroundWith0099 = True Then
                                        If oPayment.I_Account <> sAccountNo Then
                                            'First write a BETFOR99
                                            If nNoOfBETFOR > 0 Then
                                                ' The trailer closes the group with the count so
                                                ' far. nNoOfBETFOR then restarts, and the new
                                                ' BETFOR00 is counted as the new group's first
                                                ' record.
                                                sLine = WriteBETFOR99(oBatch, nNoOfBETFOR, nSequenceNoTotal, sCompanyNo, sVersion)
                                                bLineWritten = WriteLine_Renamed(sLine, nNoOfBETFOR, nSequenceNoTotal)
                                                nNoOfBETFOR = 0
                                                ' Then write a BETFOR00
                                                sLine = WriteBETFOR00(oBatch, bFirstLine, nSequenceNoTotal, sBranch, sCompanyNo)
                                                ' bFirstLine is passed as it stands, so whether this
                                                ' extra header restarts the serial follows the
                                                ' batch's setting.
                                                bLineWritten = WriteLine_Renamed(sLine, nNoOfBETFOR, nSequenceNoTotal)
                                            End If
                                            sAccountNo = oPayment.I_Account
                                        End If
                                    End If
                                    ' -------- per payment -----------------------------------------------------------------------
                                    bExportPayment = False
                                    bMassPayment = False
                                    ' Same qualifying test as the two scans above, now applied to
                                    ' each payment in turn; a payment that fails it writes
                                    ' nothing.
                                    If oPayment.VB_FilenameOut_ID = iFormat_ID And oPayment.StatusCode <> "-1" Then 'Not deleted
                                        If Not bMultiFiles Then
                                            bExportPayment = True
                                        Else
                                            If oPayment.VB_ClientNo = sClientNo And oPayment.StatusCode <> "-1" Then
                                                If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                    sNewOwnref = Right$(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                Else
                                                    sNewOwnref = ""
                                                End If
                                                If sNewOwnref = sOwnRef Then
                                                    bExportPayment = True
                                                End If
                                            End If
                                        End If
                                    End If

                                    If bExportPayment Then
                                        nPaymentCounter = nPaymentCounter + 1

                                        If oPayment.PayType = "I" Or oBatch.Payments.Item(1).PayType = "D" Then
                                            sLine = WriteBETFOR01(oPayment, nSequenceNoTotal, sCompanyNo, sGLAccount, sSpecial)
                                            bLineWritten = WriteLine_Renamed(sLine, nNoOfBETFOR, nSequenceNoTotal)

                                            sLine = WriteBETFOR02(oPayment, nSequenceNoTotal, sCompanyNo, sGLAccount)
                                            bLineWritten = WriteLine_Renamed(sLine, nNoOfBETFOR, nSequenceNoTotal)

                                            sLine = WriteBETFOR03(oPayment, nSequenceNoTotal, sCompanyNo, sGLAccount)
                                            bLineWritten = WriteLine_Renamed(sLine, nNoOfBETFOR, nSequenceNoTotal)

                                            oPayment.Exported = True
                                            ' A foreign or single payment sets bWriteMassRecord
                                            ' again, so a mass payment that follows it starts a
                                            ' new BETFOR21 even when its Payment_ID was seen
                                            ' before.
                                            bWriteMassRecord = True

                                        ElseIf oPayment.PayType = "M" Or oPayment.PayType = "S" Then
                                            ' Consecutive mass payments (M or S) that share a
                                            ' Payment_ID form one transfer. Only the first of them
                                            ' writes a BETFOR21, which carries the summed amount,
                                            ' and each payment of the group then writes BETFOR22
                                            ' records for its invoices.
                                            If oPayment.Payment_ID <> sPayId Then
                                                'New mass payment
                                                bWriteMassRecord = True
                                            End If
                                            If bWriteMassRecord Then
                                                If bExportoBabel Then
                                                    nTotalTransfAmount = 0
                                                    sPayId = oPayment.Payment_ID
                                                    bContinue = True
                                                    nInvoiceCounter = 0
                                                    ' Sum amounts for all invoices until next payment
                                                    While bContinue
                                                        ' The scan starts at iPaymentIndex. It stops at the
                                                        ' end of the batch or at the first payment that is
                                                        ' not an M or S payment of this format, is on an
                                                        ' account other than the sI_Account parameter, or
                                                        ' has another Payment_ID. Payments it passes whose
                                                        ' own-ref suffix differs from sOwnRef add nothing.
                                                        ' Three payments with one Payment_ID whose invoices
                                                        ' transfer 100, 200 and 300 give 600 in one
                                                        ' BETFOR21.
                                                        If iPaymentIndex <= oBatch.Payments.Count Then
                                                            oMassPayment = oBatch.Payments.Item(iPaymentIndex)
                                                            bExportMassPayment = False

                                                            If oMassPayment.VB_FilenameOut_ID = iFormat_ID And (oMassPayment.PayType = "S" Or oMassPayment.PayType = "M") Then
                                                                If oMassPayment.I_Account = sI_Account Then
                                                                    If oMassPayment.Payment_ID = sPayId Then
                                                                        If InStr(oMassPayment.REF_Own, "&?") <> 0 Then
                                                                            sNewOwnref = Right$(oMassPayment.REF_Own, Len(oMassPayment.REF_Own) - InStr(oMassPayment.REF_Own, "&?") - 1)
                                                                        Else
                                                                            sNewOwnref = ""
                                                                        End If
                                                                        If sNewOwnref = sOwnRef Then
                                                                            bExportMassPayment = True
                                                                        End If
                                                                    Else
                                                                        ' New payment
                                                                        Exit While
                                                                    End If
                                                                Else
                                                                    'new account
                                                                    Exit While
                                                                End If
                                                            Else
                                                                Exit While
                                                            End If
                                                            If bExportMassPayment Then
                                                                For Each oMassInvoice In oMassPayment.Invoices
                                                                    ' Every invoice of the payment adds its transferred
                                                                    ' amount here, whether or not it is MATCH_Final;
                                                                    ' only MATCH_Final invoices get BETFOR22 records
                                                                    ' below.
                                                                    nTotalTransfAmount = nTotalTransfAmount + oMassInvoice.MON_TransferredAmount
                                                                Next oMassInvoice
                                                            End If
                                                            ' The index moves past each payment examined,
                                                            ' whether its amount was added or not, so the next
                                                            ' mass group in the batch starts its scan after this
                                                            ' one.
                                                            iPaymentIndex = iPaymentIndex + 1
                                                        Else
                                                            'End of payments
                                                            Exit While
                                                        End If
                                                    End While

                                                    ' The record is built from the group's first payment
                                                    ' and the summed total. Clearing bWriteMassRecord
                                                    ' stops the following payments with the same
                                                    ' Payment_ID from writing another header.
                                                    sLine = WriteBETFOR21Mass(oPayment, nSequenceNoTotal, sCompanyNo, nTotalTransfAmount)
                                                    bWriteMassRecord = False
                                                    bLineWritten = WriteLine_Renamed(sLine, nNoOfBETFOR, nSequenceNoTotal)
                                                    oPayment.Exported = True
                                                End If
                                            End If
                                        Else
                                            ' Any other pay type gets one BETFOR21 per payment,
                                            ' and its invoices follow as BETFOR23 records.
                                            sLine = WriteBETFOR21Invoice(oPayment, nSequenceNoTotal, sCompanyNo)
                                            bWriteMassRecord = True
                                            bLineWritten = WriteLine_Renamed(sLine, nNoOfBETFOR, nSequenceNoTotal)
                                            oPayment.Exported = True
                                        End If

                                        ' Payments to an own account write only their payment
                                        ' record and no invoice records.
                                        If Not oPayment.ToOwnAccount Then
                                            '------ Loop through all invoices, and write invoice information
                                            For Each oInvoice In oPayment.Invoices
                                                ' Only invoices marked MATCH_Final are written and
                                                ' numbered. nInvoiceCounter runs on through the
                                                ' batch and restarts only at a new batch or a new
                                                ' mass group.
                                                If oInvoice.MATCH_Final Then
                                                    nInvoiceCounter = nInvoiceCounter + 1

                                                    If oPayment.PayType = "I" Or oBatch.Payments.Item(1).PayType = "D" Then
                                                        sLine = WriteBETFOR04(oPayment.I_Account, oInvoice, nInvoiceCounter, nSequenceNoTotal, sCompanyNo, oPayment, sGLAccount, sSpecial)
                                                        bLineWritten = WriteLine_Renamed(sLine, nNoOfBETFOR, nSequenceNoTotal)
                                                    ElseIf oPayment.PayType = "M" Or oPayment.PayType = "S" Then
                                                        'Mass payments, BETFOR22
                                                        If bExportoBabel Then
                                                            ' Written only when mass payments are exported. When
                                                            ' bExportoBabel is False the invoice still sets
                                                            ' bMassPayment, which changes how the batch trailer
                                                            ' is handled.
                                                            sLine = WriteBETFOR22(oPayment, oInvoice, nInvoiceCounter, nSequenceNoTotal, sCompanyNo)
                                                            bLineWritten = WriteLine_Renamed(sLine, nNoOfBETFOR, nSequenceNoTotal)
                                                            oPayment.Exported = True
                                                        End If
                                                        bMassPayment = True
                                                    Else
                                                        ' WriteBETFOR23 advances iCounter by the number of
                                                        ' freetexts it uses, up to three. With 5 freetexts:
                                                        ' iCounter goes 0, then 1, the first call moves it
                                                        ' to 4, the second to 6, and 5 < 5 ends the loop
                                                        ' after two records. With no freetexts, one record
                                                        ' is written and iCounter stays 1, so 0 < 0 ends the
                                                        ' loop.
                                                        iCounter = 0
                                                        Do While iCounter - 1 < oInvoice.Freetexts.Count
                                                            If iCounter = 0 Then
                                                                iCounter = 1
                                                            End If
                                                            ' Val of a status code above 99 makes the code
                                                            ' replace the payment's StatusCode with 02 or 00,
                                                            ' following bFileFromBank, before the record is
                                                            ' written. WriteBETFOR23 builds its header from the
                                                            ' invoice's own status code.
                                                            If Val(oPayment.StatusCode) > 99 Then
                                                                ' For bank code 47001 an invoice with neither freetext
                                                                ' nor Unique_Id gets no record; others are written below.
                                                                If oBabelFile.BankByCode = BabelFiles.Bank.ZenmeTro And oInvoice.Freetexts.Count = 0 And oInvoice.Unique_Id = "" Then
                                                                    Exit Do
                                                                Else
                                                                    If bFileFromBank Then
                                                                        oPayment.StatusCode = "02"
                                                                    Else
                                                                        oPayment.StatusCode = "00"
                                                                    End If
                                                                    sLine = WriteBETFOR23(oPayment.I_Account, oInvoice, nInvoiceCounter, iCounter, nSequenceNoTotal, sCompanyNo)
                                                                    bLineWritten = WriteLine_Renamed(sLine, nNoOfBETFOR, nSequenceNoTotal)
                                                                End If
                                                            Else
                                                                sLine = WriteBETFOR23(oPayment.I_Account, oInvoice, nInvoiceCounter, iCounter, nSequenceNoTotal, sCompanyNo)
                                                                bLineWritten = WriteLine_Renamed(sLine, nNoOfBETFOR, nSequenceNoTotal)
                                                            End If
                                                        Loop
                                                    End If

                                                End If 'If oInvoice.MATCH_Final Then

                                            Next ' For each invoice
                                        End If
                                    End If
                                Next oPayment

                                ' A batch with unexported mass payments gets a trailer only if
                                ' records were counted since the last reset; every other batch
                                ' builds one here.
                                If Not (Not bExportoBabel And bMassPayment) Then
                                    sLine = WriteBETFOR99(oBatch, nNoOfBETFOR, nSequenceNoTotal, sCompanyNo, sVersion)
                                    ' Without KeepBatch the trailer is held in sLine and the group
                                    ' stays open, so the next batch continues under the same
                                    ' BETFOR00 unless a domestic/foreign switch writes the
                                    ' trailer.
                                    If oBatch.VB_ProfileInUse Then
                                        If oBatch.VB_Profile.FileSetups(iFormat_ID).KeepBatch Then
                                            bLineWritten = WriteLine_Renamed(sLine, nNoOfBETFOR, nSequenceNoTotal)
                                        Else
                                            ' Written later, when the batches end
                                            bBETFOR99Pending = True
                                        End If
                                    Else
                                        bLineWritten = WriteLine_Renamed(sLine, nNoOfBETFOR, nSequenceNoTotal)
                                    End If
                                Else
                                    If nNoOfBETFOR > 0 Then
                                        sLine = WriteBETFOR99(oBatch, nNoOfBETFOR, nSequenceNoTotal, sCompanyNo, sVersion)
                                        bLineWritten = WriteLine_Renamed(sLine, nNoOfBETFOR, nSequenceNoTotal)
                                    End If
                                End If

                                If oBatch.VB_ProfileInUse Then
                                    If oBatch.VB_Profile.FileSetups(iFormat_ID).FromAccountingSystem Then
                                        ' dont touch
                                    Else
                                        Select Case oBatch.VB_Profile.FileSetups(iFormat_ID).SeqnoType
                                            Case BabelFiles.SeqnoType.FromImportfile
                                            Case BabelFiles.SeqnoType.PerFilesetup
                                                ' Stores the last number used. If records 1 to 10
                                                ' were written, the counter stands at 11 and 10 is
                                                ' stored. If a trailer was built as 11 but is still
                                                ' pending, 11 is stored. The next run starts at the
                                                ' stored value plus one.
                                                If bBETFOR99Pending Then
                                                    oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal = nSequenceNoTotal
                                                    sTmp = ApplicationHeader(False, "-1")
                                                Else
                                                    oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal = nSequenceNoTotal - 1
                                                End If
                                                oBatch.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
                                                oBatch.VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.SeqNoChange
                                                bWriteBETFOR00 = False
                                            Case BabelFiles.SeqnoType.PerClient
                                                ' Stores the last number used on the client found
                                                ' for this batch, for example 17 when the counter
                                                ' stands at 18.
                                                oBatch.VB_Profile.FileSetups(iFormat_ID).Clients(nColl1_Index).SeqNoTotal = nSequenceNoTotal - 1
                                                oBatch.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
                                                oBatch.VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.ChangeUnder
                                                oBatch.VB_Profile.FileSetups(iFormat_ID).Clients(nColl1_Index).Status = Profile.CollectionStatus.SeqNoChange
                                        End Select
                                    End If
                                End If ' If oBatch.VB_ProfileInUse
                            End If

                        Next oBatch
                    End If ' If bHeaderWritten Then
                End If ' If oBabelFile.VB_FilenameInNo = iFilenameInNo Then
            Next oBabelFile

            ' A trailer still pending after the last file is written here, so the output ends with
            ' a BETFOR99 for the group that is still open.
            If bBETFOR99Pending Then
                bLineWritten = WriteLine_Renamed(sLine, nNoOfBETFOR, nSequenceNoTotal)
            End If

        Catch ex As Exception

            ' Any failure, including one thrown inside a builder, is rethrown as a
            ' PaymentException naming the current payment and the output file. The Finally block
            ' closes the stream as the exception leaves.
            Throw New Payment.PaymentException("Function: WriteDravobexFile" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' Runs whether or not an error occurred. It closes the module-level stream and leaves
            ' oFile Nothing for the next call.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        Return True

    End Function
    ''' <summary>
    ''' Builds the batch header. A 40-character application header is followed by company number,
    ''' branch, reference number, production month and day, the version marker, the operator and
    ''' reserved space; the field widths add up to 320. Passing bFirstLine True restarts the header
    ''' serial at 1.
    ''' </summary>
    Function WriteBETFOR00(ByRef oBatch As Batch, ByRef bFirstLine As Boolean, ByRef nSequenceNoTotal As Double, ByRef sBranch As String, ByRef sCompanyNo As String) As String
        ' Header record for a batch
        Dim sReturnString As String = ""

        'Write the ApplicationHeader
        sReturnString = ApplicationHeader(bFirstLine, (oBatch.StatusCode))

        'BETFOR00  '
        sReturnString = sReturnString & "BETFOR00"

        ' sI_EnterpriseNo already holds the padded sCompanyNo when one is given, so both branches
        ' give the same value in that case. Every builder below repeats this choice.
        If sCompanyNo <> "" Then
            'Own companyno
            sReturnString = sReturnString & PadLeft(sCompanyNo, 11, "0")
        Else
            'Companyno from import
            sReturnString = sReturnString & sI_EnterpriseNo
        End If

        ' A branch from the setup wins over the batch's own branch, and either is padded with
        ' spaces to 11 characters.
        If sBranch <> "" Then
            'Branch from setup
            sReturnString = sReturnString & PadRight(sBranch, 11, " ")
        Else
            'Branch from import
            sReturnString = sReturnString & PadRight(oBatch.I_Branch, 11, " ")
        End If

        '   Ref./Pos no.   Referencenummer
        sReturnString = sReturnString & PadLeft(Str(nSequenceNoTotal), 4, "0")
        'Reserved  Not used
        sReturnString = sReturnString & Space(6)
        ' Client date
        If Len(oBatch.DATE_Production) = 8 And oBatch.DATE_Production <> "19900101" Then
            ' Unlike the group date in WriteDravobexFile, this date must also have exactly eight
            ' characters. Any other length, or the fixed value tested, gives today's month and
            ' day.
            sReturnString = sReturnString & Right$(oBatch.DATE_Production, 4)
        Else
            sReturnString = sReturnString & VB6.Format(Now, "MMDD")
        End If
        ' Dispensasjonsnummer  Dispensation no.
        sReturnString = sReturnString & Space(10)

        '   Version level
        sReturnString = sReturnString & "VERSJON002"
        'Reserved  Not used
        sReturnString = sReturnString & Space(10)

        '   Operator's initials
        sReturnString = sReturnString & PadLeft(oBatch.OperatorID, 11, " ")

        'Reserved  '
        sReturnString = sReturnString & Space(1)
        'Serial no. Not used
        sReturnString = sReturnString & New String("0"c, 26)
        'Reserved
        sReturnString = sReturnString & Space(1)
        'Reserved  Not used
        sReturnString = sReturnString & Space(142)
        'Reserved  Not used
        sReturnString = sReturnString & Space(25)
        WriteBETFOR00 = sReturnString

    End Function
    ''' <summary>
    ''' Foreign payment record with currencies, charges, notification, exchange rates and amounts.
    ''' With sSpecial MIDERO or TEXT_TO_NAME it changes the payment itself: NOK becomes NKR in both
    ''' currencies and the account amount is set to the invoice amount, and later records see those
    ''' values.
    ''' </summary>
    Function WriteBETFOR01(ByRef oPayment As Payment, ByRef nSequenceNoTotal As Double, ByRef sCompanyNo As String, ByRef sInternalAccount As String, ByVal sSpecial As String) As String
        Dim sReturnString As String = ""
        Dim bFirstLine As Boolean

        '-------- BETFOR01 --------------------------------------------'
        bFirstLine = False

        'Write the ApplicationHeader
        sReturnString = ApplicationHeader(bFirstLine, (oPayment.StatusCode))

        sReturnString = sReturnString & "BETFOR01"

        '   Receiver's company no
        If sCompanyNo <> "" Then
            'Own companyno, from setup
            sReturnString = sReturnString & PadLeft(sCompanyNo, 11, "0")
        Else
            'Companyno from import
            sReturnString = sReturnString & sI_EnterpriseNo
        End If

        '   Internal account
        sReturnString = sReturnString & PadRight(sInternalAccount, 11, "0")
        '   Ref./Pos no.   Referencenummer
        sReturnString = sReturnString & PadLeft(Str(nSequenceNoTotal), 4, "0")
        '   Payment id
        sReturnString = sReturnString & PadRight(oPayment.Payment_ID, 6, " ")
        '   Payment date
        sReturnString = sReturnString & Right$(oPayment.DATE_Payment, 6)
        sReturnString = sReturnString & Space(30)
        If sSpecial = "MIDERO" Or sSpecial = "TEXT_TO_NAME" Then
            If oPayment.MON_InvoiceCurrency = "NOK" Then
                oPayment.MON_InvoiceCurrency = "NKR"
                oPayment.MON_TransferCurrency = "NKR"
            End If
        End If
        ' The second currency field gets the transfer currency in every branch below, because the
        ' Else branch uses the invoice currency only when it equals the transfer currency.
        sReturnString = sReturnString & PadRight(oPayment.MON_TransferCurrency, 3, " ")
        If Len(oPayment.MON_InvoiceCurrency) <> 3 Then
            sReturnString = sReturnString & PadRight(oPayment.MON_TransferCurrency, 3, " ")
        Else
            If oPayment.MON_InvoiceCurrency <> oPayment.MON_TransferCurrency Then
                '   Currency code
                sReturnString = sReturnString & PadRight(oPayment.MON_TransferCurrency, 3, " ")
            Else
                '   Currency code
                sReturnString = sReturnString & PadRight(oPayment.MON_InvoiceCurrency, 3, " ")
            End If
        End If

        '   Charges abroad
        If oPayment.MON_ChargeMeAbroad = True Then
            sReturnString = sReturnString & "OUR"
        Else
            sReturnString = sReturnString & "BEN"
        End If

        '   Charges domestic
        If oPayment.MON_ChargeMeDomestic = True Then
            sReturnString = sReturnString & "OUR"
        Else
            sReturnString = sReturnString & "BEN"
        End If
        ' A notification party below 2 gets a blank 30-character field. Higher parties get a
        ' five-letter type word plus the identifier padded to 25, which is also 30 characters. An
        ' unknown type stays blank.
        Select Case oPayment.NOTI_NotificationParty
            Case Is < 2
                'Notification
                sReturnString = sReturnString & Space(30)
            Case Else
                Select Case oPayment.NOTI_NotificationType
                    Case "PHONE"
                        sReturnString = sReturnString & "PHONE" & PadRight(oPayment.NOTI_NotificationIdent, 25, " ")
                    Case "TELEX"
                        sReturnString = sReturnString & "TELEX" & PadRight(oPayment.NOTI_NotificationIdent, 25, " ")
                    Case "OTHER"
                        sReturnString = sReturnString & "OTHER" & PadRight(oPayment.NOTI_NotificationIdent, 25, " ")
                    Case Else
                        sReturnString = sReturnString & Space(30)
                End Select
        End Select
        '   Priority
        If oPayment.Priority = True Then
            sReturnString = sReturnString & "J"
        Else
            sReturnString = sReturnString & " "
        End If
        '   Exchange rate
        sReturnString = sReturnString & PadLeft(Int(oPayment.ERA_ExchRateAgreed), 4, "0")
        ' The agreed rate is split with Int into a whole part of four characters and a fractional
        ' part of four characters; the forward contract rate below uses the same split.
        sReturnString = sReturnString & PadRight(oPayment.ERA_ExchRateAgreed - Int(oPayment.ERA_ExchRateAgreed), 4, "0")
        '    Forward exchange contr. No.
        sReturnString = sReturnString & PadRight(oPayment.FRW_ForwardContractNo, 6, " ")
        '    Fwd exch. rate
        sReturnString = sReturnString & PadLeft(Int(oPayment.FRW_ForwardContractRate), 4, "0")
        sReturnString = sReturnString & PadRight(oPayment.FRW_ForwardContractRate - Int(oPayment.FRW_ForwardContractRate), 4, "0")

        '   Cheque code
        If oPayment.Cheque = BabelFiles.ChequeType.noCheque Then
            sReturnString = sReturnString & " "
        ElseIf oPayment.Cheque = BabelFiles.ChequeType.SendToPayer Then
            sReturnString = sReturnString & "0"
        ElseIf oPayment.Cheque = BabelFiles.ChequeType.SendToReceiver Then
            sReturnString = sReturnString & "1"
        End If
        '   Filler
        sReturnString = sReturnString & New String("0"c, 6)
        sReturnString = sReturnString & Space(2)

        '   Exchange rate used
        If oPayment.StatusCode <> "02" Then
            ' Only a record with status 02 carries the exchange rate used; 00 and every other code
            ' get twelve zeros.
            sReturnString = sReturnString & "000000000000"
        Else
            If Len(oPayment.MON_InvoiceCurrency) = 3 And oPayment.MON_LocalExchRate <> 0 Then
                'Other currency and rate is set
                sReturnString = sReturnString & PadLeft(CStr(Int(oPayment.MON_LocalExchRate)), 4, "0")
                ' Example with a culture that uses a comma for decimals: a rate of 9.1234 gives
                ' 0009 for the whole part. The fraction, rounded to 8 places, prints as 0,1234.
                ' Removing the comma and taking the text from the second character leaves 1234,
                ' which PadRight fills with zeros to eight.
                sReturnString = sReturnString & PadRight(Mid(Replace(CStr(System.Math.Round(oPayment.MON_LocalExchRate - Int(oPayment.MON_LocalExchRate), 8)), ",", "", 1, -1, CompareMethod.Text), 2), 8, "0")
            Else
                sReturnString = sReturnString & "000000000000"
            End If
        End If
        '   Filler
        sReturnString = sReturnString & Space(12)

        '   Transfer amount
        If sSpecial = "MIDERO" Or sSpecial = "TEXT_TO_NAME" Then
            oPayment.MON_AccountAmount = oPayment.MON_InvoiceAmount
        End If
        ' The same account amount fills both the transfer amount and the transferred amount field,
        ' 16 characters each. A zero amount gives zeros in both.
        If oPayment.MON_AccountAmount = 0 Then
            sReturnString = sReturnString & New String("0"c, 16)
            'Transferred amount
            sReturnString = sReturnString & New String("0"c, 16)
        Else
            sReturnString = sReturnString & PadLeft(Str(oPayment.MON_AccountAmount), 16, "0")
            'Transferred amount
            sReturnString = sReturnString & PadLeft(Str(oPayment.MON_AccountAmount), 16, "0")
        End If
        '   Filler
        sReturnString = sReturnString & Space(5)
        '   Bank reference
        sReturnString = sReturnString & PadLeft(oPayment.REF_Bank1, 6, "0")
        '   Deal made with
        sReturnString = sReturnString & PadRight(oPayment.ERA_DealMadeWith, 6, " ")
        'Cancelled
        If oPayment.Cancel Then
            sReturnString = sReturnString & "S"
        Else
            sReturnString = sReturnString & Space(1)
        End If
        'Filler
        sReturnString = sReturnString & Space(1)
        '   Value date
        If oPayment.DATE_Value = "19900101" Then
            ' A value date equal to the fixed value tested is written as six zeros. Any other
            ' value date gives the last six characters of the eight-character date.
            sReturnString = sReturnString & New String("0"c, 6)
        Else
            sReturnString = sReturnString & Right$(oPayment.DATE_Value, 6)
        End If
        'No conversion
        If (oPayment.MON_TransferCurrency = oPayment.MON_InvoiceCurrency) Then
            ' When the two currencies match, the invoice amount minus the account amount is
            ' written in nine characters. The three sSpecial setups named in the test get zeros
            ' instead, and so do payments whose currencies differ.
            If sSpecial = "MIDERO" Or sSpecial = "TEXT_TO_NAME" Or sSpecial = "TORVIDEX" Then
                sReturnString = sReturnString & New String("0"c, 9)
            Else
                'Currency loss
                sReturnString = sReturnString & PadLeft(Str(CDbl(Trim$(oPayment.MON_InvoiceAmount - oPayment.MON_AccountAmount))), 9, "0")
            End If
        Else
            'Other currency
            sReturnString = sReturnString & New String("0"c, 9)
        End If
        '   Exchange rate
        If oPayment.StatusCode <> "02" Then
            ' The second exchange-rate field repeats the status 02 rule and the value of the first
            ' one.
            sReturnString = sReturnString & "000000000000"
        Else
            If Len(oPayment.MON_InvoiceCurrency) = 3 And oPayment.MON_LocalExchRate <> 0 Then
                'Other currency and rate is set
                sReturnString = sReturnString & PadLeft(CStr(Int(oPayment.MON_LocalExchRate)), 4, "0")
                sReturnString = sReturnString & PadRight(Mid(Replace(CStr(System.Math.Round(oPayment.MON_LocalExchRate - Int(oPayment.MON_LocalExchRate), 8)), ",", "", 1, -1, CompareMethod.Text), 2), 8, "0")
            Else
                sReturnString = sReturnString & "000000000000"
            End If
        End If

        'Filler
        sReturnString = sReturnString & Space(28)
        ' UCase runs over the whole record, so names, references and texts taken from the payment
        ' are written in upper case.
        WriteBETFOR01 = UCase(sReturnString)

    End Function
    ''' <summary>
    ''' Builds the bank record of a foreign payment. After the header and the identifying fields
    ''' shared with BETFOR01, it writes the receiving bank's SWIFT code, name, three address lines,
    ''' the correspondent bank's SWIFT code, the country code and the account with the receiving
    ''' bank, then filler.
    ''' </summary>
    Function WriteBETFOR02(ByRef oPayment As Payment, ByRef nSequenceNoTotal As Double, ByRef sCompanyNo As String, ByRef sInternalAccount As String) As String
        Dim sReturnString As String = ""
        Dim bFirstLine As Boolean

        '-------- BETFOR02 --------------------------------------------'
        bFirstLine = False

        'Write the ApplicationHeader
        sReturnString = ApplicationHeader(bFirstLine, (oPayment.StatusCode))

        sReturnString = sReturnString & "BETFOR02"

        '   Receiver's company no
        If sCompanyNo <> "" Then
            'Own companyno, from setup
            sReturnString = sReturnString & PadLeft(sCompanyNo, 11, "0")
        Else
            'Companyno from import
            sReturnString = sReturnString & sI_EnterpriseNo
        End If

        '   Internal account
        sReturnString = sReturnString & PadRight(sInternalAccount, 11, "0")
        '   Ref./Pos no.   Referencenummer
        sReturnString = sReturnString & PadLeft(Str(nSequenceNoTotal), 4, "0")
        '   Payment id
        sReturnString = sReturnString & PadRight(oPayment.Payment_ID, 6, " ")
        '   Bank's SWIFT address
        sReturnString = sReturnString & PadRight(oPayment.BANK_SWIFTCode, 11, " ")
        '   Bank's name
        sReturnString = sReturnString & PadRight(oPayment.BANK_Name, 35, " ")
        '   Bank's address
        sReturnString = sReturnString & PadRight(oPayment.BANK_Adr1, 35, " ")
        sReturnString = sReturnString & PadRight(oPayment.BANK_Adr2, 35, " ")
        sReturnString = sReturnString & PadRight(oPayment.BANK_Adr3, 35, " ")
        '   Correspondent bank's SWIFT
        sReturnString = sReturnString & PadRight(oPayment.BANK_SWIFTCodeCorrBank, 11, " ")
        '   Countrycode
        If Len(oPayment.BANK_CountryCode) <> 2 Then
            ' A country code that is not exactly two characters is replaced by two spaces, so the
            ' fields after it keep their positions.
            sReturnString = sReturnString & Space(2)
        Else
            sReturnString = sReturnString & oPayment.BANK_CountryCode
        End If
        '   Acc. with receiv. Bank
        sReturnString = sReturnString & PadRight(oPayment.BANK_BranchNo, 15, " ")
        '   Filler
        sReturnString = sReturnString & Space(20)
        sReturnString = sReturnString & Space(41)

        WriteBETFOR02 = UCase(sReturnString)

    End Function
    ''' <summary>
    ''' Builds the receiver record of a foreign payment: receiver account, name, three address
    ''' lines, country code and a 41-character telex or fax notification block, then filler.
    ''' </summary>
    Function WriteBETFOR03(ByRef oPayment As Payment, ByRef nSequenceNoTotal As Double, ByRef sCompanyNo As String, ByRef sInternalAccount As String) As String
        Dim sReturnString As String = ""
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim sFreeTextE_Name As String
        Dim bFirstLine As Boolean

        '-------- BETFOR03 --------------------------------------------'
        bFirstLine = False

        'Write the ApplicationHeader
        sReturnString = ApplicationHeader(bFirstLine, (oPayment.StatusCode))

        sReturnString = sReturnString & "BETFOR03"

        '   Receiver's company no
        If sCompanyNo <> "" Then
            'Own companyno, from setup
            sReturnString = sReturnString & PadLeft(sCompanyNo, 11, "0")
        Else
            'Companyno from import
            sReturnString = sReturnString & sI_EnterpriseNo
        End If

        '   Internal account
        sReturnString = sReturnString & PadRight(sInternalAccount, 11, "0")
        '   Ref./Pos no.   Referencenummer
        sReturnString = sReturnString & PadLeft(Str(nSequenceNoTotal), 4, "0")
        '   Payment id
        sReturnString = sReturnString & PadRight(oPayment.Payment_ID, 6, " ")
        '   Receiver's account
        sReturnString = sReturnString & PadRight(oPayment.E_Account, 35, " ")
        '   Receiver's name
        sFreeTextE_Name = ""
        ' The receiver name can be taken from a freetext with Qualifier 4 on any invoice. When
        ' several exist, the last one found wins, and it is written as that text, a dash and
        ' E_Name, padded by PadRight to 35.
        For Each oInvoice In oPayment.Invoices
            For Each oFreeText In oInvoice.Freetexts
                If oFreeText.Qualifier = 4 Then
                    sFreeTextE_Name = oFreeText.Text
                End If
            Next oFreeText
        Next oInvoice

        If Len(sFreeTextE_Name) > 0 Then
            sReturnString = sReturnString & PadRight(sFreeTextE_Name & " - " & oPayment.E_Name, 35, " ")
        Else
            If oPayment.E_Name = "" Then
                sReturnString = sReturnString & Space(35)
            Else
                sReturnString = sReturnString & PadRight(oPayment.E_Name, 35, " ")
            End If
        End If

        '   Customer's address
        sReturnString = sReturnString & PadRight(oPayment.E_Adr1, 35, " ")
        sReturnString = sReturnString & PadRight(oPayment.E_Adr2, 35, " ")
        sReturnString = sReturnString & PadRight(oPayment.E_Adr3, 35, " ")
        '   Countrycode
        If Len(oPayment.E_CountryCode) <> 2 Then
            sReturnString = sReturnString & Space(2)
        Else
            sReturnString = sReturnString & oPayment.E_CountryCode
        End If

        ' The notification block is 41 characters in every branch: T plus 20 plus 20, or F and two
        ' spaces plus 18 plus 20, or blanks. Both the identifier and the attention must be
        ' present; otherwise the block is blank.
        If oPayment.NOTI_NotificationParty = 3 Then
            If oPayment.NOTI_NotificationType = "TELEX" Then
                If oPayment.NOTI_NotificationIdent = "" Or oPayment.NOTI_NotificationAttention = "" Then
                    sReturnString = sReturnString & Space(41)
                Else
                    sReturnString = sReturnString & "T"
                    sReturnString = sReturnString & PadRight(oPayment.NOTI_NotificationIdent, 20, " ")
                    sReturnString = sReturnString & PadRight(oPayment.NOTI_NotificationAttention, 20, " ")
                End If
            ElseIf oPayment.NOTI_NotificationType = "FAX" Then
                If oPayment.NOTI_NotificationIdent = "" Or oPayment.NOTI_NotificationAttention = "" Then
                    sReturnString = sReturnString & Space(41)
                Else
                    sReturnString = sReturnString & "F  "
                    sReturnString = sReturnString & PadRight(oPayment.NOTI_NotificationIdent, 18, " ")
                    sReturnString = sReturnString & PadRight(oPayment.NOTI_NotificationAttention, 20, " ")
                End If
            Else
                sReturnString = sReturnString & Space(41)
            End If
        Else
            sReturnString = sReturnString & Space(41)
        End If
        '   Filler
        sReturnString = sReturnString & Space(22)

        WriteBETFOR03 = UCase(sReturnString)

    End Function
    ''' <summary>
    ''' Invoice record for foreign payments. It may change the invoice and the payment: a prompt can
    ''' replace MATCH_ID, and the EVSAREL, MIDERO, TEXT_TO_NAME and TORVIDEX setups rewrite the
    ''' matching reference before it is written.
    ''' </summary>
    Function WriteBETFOR04(ByRef sI_Account As String, ByRef oInvoice As Invoice, ByRef iSerialNo As Double, ByRef nSequenceNoTotal As Double, ByRef sCompanyNo As String, ByRef oPayment As Payment, ByRef sInternalAccount As String, ByRef sSpecial As String) As String
        Dim sReturnString As String
        Dim iCounter As Short
        Dim oFreetext As Freetext
        Dim sMyString, sManText, sMessage As String
        Dim bFirstLine As Boolean

        iCounter = 0
        sReturnString = ""
        '-------- BETFOR04 --------------------------------------------'
        bFirstLine = False

        'Write the ApplicationHeader
        sReturnString = ApplicationHeader(bFirstLine, (oInvoice.StatusCode))

        sReturnString = sReturnString & "BETFOR04"

        '   Receivers companyno
        If sCompanyNo <> "" Then
            'Own companyno, from setup
            sReturnString = sReturnString & PadLeft(sCompanyNo, 11, "0")
        Else
            'Companyno from import
            sReturnString = sReturnString & sI_EnterpriseNo
        End If

        '   Internal account
        sReturnString = sReturnString & PadRight(sInternalAccount, 11, "0")
        '   Ref./Pos no.   Referencenummer
        sReturnString = sReturnString & PadLeft(Str(nSequenceNoTotal), 4, "0")
        '   Invoice id
        sReturnString = sReturnString & PadRight(oInvoice.Invoice_ID, 6, " ")
        '   Customer's internal reference
        If oInvoice.Freetexts Is Nothing OrElse oInvoice.Freetexts.Count = 0 Then
            sReturnString = sReturnString & Space(35)
        Else
            ' Only the first freetext is used. Left$ of the text plus 35 spaces both pads and cuts
            ' it to exactly 35 characters, and later freetexts are counted but not written.
            For Each oFreetext In oInvoice.Freetexts
                iCounter = iCounter + 1
                If iCounter > 1 Then
                    'Only 1 freetext allowed
                Else
                    sReturnString = sReturnString & Left$(oFreetext.Text & Space(35), 35)
                End If
            Next
        End If

        ' The prompt appears only when the profile has RunTempCode set and the first character of
        ' MATCH_ID, upper-cased, does not have a character code from 65 to 89, which is A to Y.
        If oPayment.VB_Profile.RunTempCode Then
            ' Let the user correct a matching reference that does not start with a letter
            If Not (Asc(UCase$(Left$(oInvoice.MATCH_ID, 1))) > 64 And Asc(UCase$(Left$(oInvoice.MATCH_ID, 1))) < 90) Then
                sMessage = ""
                sMessage = sMessage & oPayment.E_Name & vbCrLf
                sMessage = sMessage & "Totalbeløp " & VB6.Format(oPayment.MON_InvoiceAmount / 100, "##,##0.00") & vbCrLf
                sMessage = sMessage & "Dato " & oPayment.DATE_Payment & vbCrLf
                sMessage = sMessage & "Fakturabeløp " & VB6.Format(oInvoice.MON_InvoiceAmount / 100, "##,##0.00") & vbCrLf
                sMessage = sMessage & sMyString & vbCrLf
                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer Then
                    sMyString = "Avstemt på kunde"
                ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                    sMyString = "Avstemt hovedbok"
                ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                    sMyString = "Avstemt på faktura"
                ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnSupplier Then
                    sMyString = "Avstemt på leverandør"
                Else
                    sMyString = "Uavstemt"
                End If
                sMessage = sMessage & sMyString & vbCrLf & vbCrLf
                sManText = oInvoice.MATCH_ID
                ' InputBox shows the payment and invoice details with the current reference as the
                ' default. An empty answer, which Cancel also gives, keeps MATCH_ID unchanged.
                sManText = InputBox(sMessage & "Legg inn ny avstemmingsref:", "FEIL I AVSTEMMINGSREF.!", sManText)
                If Not EmptyString(sManText) Then
                    oInvoice.MATCH_ID = sManText
                End If

            End If
        End If
        ' EVSAREL: a reference not starting with A to Y becomes a customer match, with
        ' MATCH_InvoiceAKontoID set to U-101- plus the reference. The customer branch below then
        ' writes that account.
        If sSpecial = "EVSAREL" Then
            If Not (Asc(UCase$(Left$(oInvoice.MATCH_ID, 1))) > 64 And Asc(UCase$(Left$(oInvoice.MATCH_ID, 1))) < 90) Then
                oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer
                oPayment.MATCH_InvoiceAKontoID = "U-101-" & oInvoice.MATCH_ID
            End If
        End If
        If sSpecial = "MIDERO" Or sSpecial = "TEXT_TO_NAME" Or sSpecial = "TORVIDEX" Then
            ' A reference whose second character is already a dash is left as it is, so a second
            ' call does not add a prefix again. For client 12 and reference 4711 the first call
            ' gives U-12-4711, and a later call sees the dash and keeps it.
            If Not Mid$(oInvoice.MATCH_ID, 2, 1) = "-" Then
                If oPayment.VB_ClientNo = "FAC" And sSpecial = "TORVIDEX" Then
                    oInvoice.MATCH_ID = "U-100-" & oInvoice.MATCH_ID
                ElseIf oPayment.VB_ClientNo = "FAC" And sSpecial = "TEXT_TO_NAME" Then
                    oInvoice.MATCH_ID = "U-101-" & oInvoice.MATCH_ID
                Else
                    oInvoice.MATCH_ID = "U-" & oPayment.VB_ClientNo & "-" & oInvoice.MATCH_ID
                End If
            End If
        End If

        '   Internal customer account no
        If oInvoice.MATCH_PartlyPaid = False Then
            ' For an invoice that is not partly paid and is a customer match with an on-account
            ' id, that id fills the 35 characters instead of MATCH_ID.
            If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer And Not EmptyString(oPayment.MATCH_InvoiceAKontoID) Then
                sReturnString = sReturnString & Left$(oPayment.MATCH_InvoiceAKontoID & Space(35), 35)
                oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer
            Else
                sReturnString = sReturnString & Left$(oInvoice.MATCH_ID & Space(35), 35)
            End If
        Else
            'Partly paid: a reference starting with A is written with B instead
            If Left$(oInvoice.MATCH_ID, 1) = "A" Then
                ' A123 is written as B123: the B plus 34 padded characters keeps the field at 35.
                sReturnString = sReturnString & "B" & Left$(Mid$(oInvoice.MATCH_ID, 2) & Space(35), 34)
            Else
                sReturnString = sReturnString & Left$(oInvoice.MATCH_ID & Space(35), 35)
            End If
        End If

        ' Matching currencies use the invoice amount and differing ones the transferred amount,
        ' both written without sign. In both cases the sign letter comes from the invoice amount:
        ' K when it is negative, D otherwise.
        If oPayment.MON_TransferCurrency = oPayment.MON_InvoiceCurrency Then
            '   Transaction amount
            sReturnString = sReturnString & PadLeft(Str(System.Math.Abs(oInvoice.MON_InvoiceAmount)), 15, "0")
            If oInvoice.MON_InvoiceAmount < 0 Then
                sReturnString = sReturnString & "K" 'Negative amount
            Else
                sReturnString = sReturnString & "D" 'debet
            End If

        Else
            '   Transaction amount
            sReturnString = sReturnString & PadLeft(Str(System.Math.Abs(oInvoice.MON_TransferredAmount)), 15, "0")
            If oInvoice.MON_InvoiceAmount < 0 Then
                sReturnString = sReturnString & "K" 'Negative amount
            Else
                sReturnString = sReturnString & "D" 'debet
            End If
        End If
        '   Statebank code
        sReturnString = sReturnString & PadRight(oInvoice.STATEBANK_Code, 6, " ")
        '   Free text
        If Not EmptyString(oPayment.REF_Bank1) Then
            ' REF_Bank1 fills the 60-character free text; when it is empty, REF_Bank2 is used, and
            ' when both are empty the field is blank.
            sReturnString = sReturnString & PadRight(Trim(oPayment.REF_Bank1), 60, " ")
        Else
            If Not EmptyString(oPayment.REF_Bank2) Then
                sReturnString = sReturnString & PadRight(Trim(oPayment.REF_Bank2), 60, " ")
            Else
                sReturnString = sReturnString & Space(60)
            End If
        End If
        '   Filler
        sReturnString = sReturnString & Space(1)
        '   Contra type
        sReturnString = sReturnString & Space(1)
        '   Contra serial no.
        sReturnString = sReturnString & New String("0"c, 6)
        '   Filler
        sReturnString = sReturnString & Space(1)
        sReturnString = sReturnString & New String("0"c, 6)
        sReturnString = sReturnString & Space(46)

        ' An invoice with status 00 carries serial 000. Any other status carries iSerialNo, the
        ' running invoice number from WriteDravobexFile.
        If oInvoice.StatusCode = "00" Then
            sReturnString = sReturnString & "000"
        Else
            sReturnString = sReturnString & PadLeft(Str(iSerialNo), 3, "0")
        End If

        '   Filler
        sReturnString = sReturnString & Space(24)

        WriteBETFOR04 = UCase(sReturnString)

    End Function
    ''' <summary>
    ''' Builds a BETFOR04 for the charge part of a payment. It has a fixed 02 status, sI_Account as
    ''' internal account, no invoice id or reference, and the charges account in the 35-character
    ''' account field. The amount is the gap between account and invoice amount: invoice 1000 and
    ''' account 970 give -30, written as 30 with K, and account 1030 gives 30 with D.
    ''' </summary>
    Function WriteBETFOR04Charges(ByRef sI_Account As String, ByRef oPayment As Payment, ByRef iSerialNo As Double, ByRef nSequenceNoTotal As Double, ByRef sCompanyNo As String, ByRef sChargesAccount As String) As String
        ' Make a BETFOR04 for the charges part
        Dim sReturnString As String
        Dim iCounter As Short

        iCounter = 0
        sReturnString = ""
        '-------- BETFOR04 --------------------------------------------'
        Dim bFirstLine As Boolean = False

        'Write the ApplicationHeader
        sReturnString = ApplicationHeader(bFirstLine, "02")

        ' The fixed 02 status passed to the header makes the direction code TBRI or TBRU, whatever
        ' the payment's own status.
        sReturnString = sReturnString & "BETFOR04"

        '   Receivers companyno
        If sCompanyNo <> "" Then
            'Own companyno, from setup
            sReturnString = sReturnString & PadLeft(sCompanyNo, 11, "0")
        Else
            'Companyno from import
            sReturnString = sReturnString & sI_EnterpriseNo
        End If

        '   Internal account
        sReturnString = sReturnString & PadRight(sI_Account, 11, "0")
        '   Ref./Pos no.   Referencenummer
        sReturnString = sReturnString & PadLeft(Str(nSequenceNoTotal), 4, "0")
        '   Invoice id
        sReturnString = sReturnString & Space(6)
        '   Invoices reference
        sReturnString = sReturnString & Space(35)

        '   Charges account
        sReturnString = sReturnString & PadRight(Trim(sChargesAccount), 35, " ")
        '   Amount
        If oPayment.MON_AccountAmount - oPayment.MON_InvoiceAmount < 0 Then
            sReturnString = sReturnString & PadLeft(Trim(Str(System.Math.Abs(oPayment.MON_AccountAmount - oPayment.MON_InvoiceAmount))), 15, "0")
            sReturnString = sReturnString & "K" 'Negative amount
        Else
            sReturnString = sReturnString & PadLeft(Trim(Str(System.Math.Abs(oPayment.MON_InvoiceAmount - oPayment.MON_AccountAmount))), 15, "0")
            sReturnString = sReturnString & "D" 'debet
        End If
        '   Statebank code
        sReturnString = sReturnString & Space(6)
        '   Free text
        If Not EmptyString(oPayment.REF_Bank1) Then
            sReturnString = sReturnString & PadRight(Trim(oPayment.REF_Bank1), 60, " ")
        Else
            If Not EmptyString(oPayment.REF_Bank2) Then
                sReturnString = sReturnString & PadRight(Trim(oPayment.REF_Bank2), 60, " ")
            Else
                sReturnString = sReturnString & Space(60)
            End If
        End If
        '   Filler
        sReturnString = sReturnString & Space(1)
        '   Contra type
        sReturnString = sReturnString & Space(1)
        '   Contra serial no.
        sReturnString = sReturnString & New String("0"c, 6)
        '   Filler
        sReturnString = sReturnString & Space(1)
        sReturnString = sReturnString & New String("0"c, 6)
        ' After this filler the serial is written whatever the status, while WriteBETFOR04 writes
        ' 000 for status 00.
        sReturnString = sReturnString & Space(46)
        '   Serial no.
        sReturnString = sReturnString & PadLeft(Str(iSerialNo), 3, "0")
        '   Filler
        sReturnString = sReturnString & Space(24)

        WriteBETFOR04Charges = UCase(sReturnString)

    End Function
    ''' <summary>
    ''' Builds the BETFOR21 payment record for a payment that is neither foreign nor mass: payer
    ''' fields, receiver account and address, amount, pay code, type letter, cancellation flag,
    ''' transferred amount and value date.
    ''' </summary>
    Function WriteBETFOR21Invoice(ByRef oPayment As Payment, ByRef nSequenceNoTotal As Double, ByRef sCompanyNo As String) As String
        Dim sReturnString As String
        Dim iCounter As Short
        Dim oInvoice As Invoice
        Dim bFirstLine As Boolean
        Dim PayCode As String

        ' bbGetPayCode translates the payment's pay code for the format named in the call. The
        ' result is then forced to 603 when the receiver account is empty or all zeros.
        PayCode = bb_utils.bbGetPayCode(Trim(oPayment.PayCode), "TELEPAY", "", False, "", False)
        If oPayment.E_Account = "00000000000" Or Len(oPayment.E_Account) = 0 Then
            PayCode = "603"
        End If

        sReturnString = ""
        '-------- BETFOR21 --------------------------------------------'
        bFirstLine = False

        'Write the ApplicationHeader
        sReturnString = ApplicationHeader(bFirstLine, (oPayment.StatusCode))

        sReturnString = sReturnString & "BETFOR21"

        '   Receivers companyno
        If sCompanyNo <> "" Then
            'Own companyno, from setup
            sReturnString = sReturnString & PadLeft(sCompanyNo, 11, "0")
        Else
            'Companyno from import
            sReturnString = sReturnString & sI_EnterpriseNo
        End If

        '   Internal account
        sReturnString = sReturnString & PadRight(oPayment.I_Account, 11, "0")
        '   Ref./Pos no.   Referencenummer
        sReturnString = sReturnString & PadLeft(Str(nSequenceNoTotal), 4, "0")
        '   Payment id
        sReturnString = sReturnString & PadRight(oPayment.Payment_ID, 6, " ")
        '   Payment date
        sReturnString = sReturnString & Right$(oPayment.DATE_Payment, 6)
        ' Payers ref
        sReturnString = sReturnString & Left$(oPayment.REF_Own & Space(30), 30)
        '   Account type
        sReturnString = sReturnString & Space(1)

        ' A missing or all-zero receiver account, or the payment's own PayCode 160, writes the
        ' fixed account 00000000019. Missing zip code and city are filled with fixed values below.
        If oPayment.E_Account = "00000000000" Or Len(oPayment.E_Account) = 0 Or oPayment.PayCode = "160" Then
            ' Memo posting
            sReturnString = sReturnString & "00000000019"
        Else
            '   Receiver's account no.
            sReturnString = sReturnString & PadRight(oPayment.E_Account, 11, " ")
        End If
        ' E-Name
        sReturnString = sReturnString & PadRight(oPayment.E_Name, 30, " ")
        ' E_Adr1
        sReturnString = sReturnString & PadRight(oPayment.E_Adr1, 30, " ")
        ' E_Adr2
        sReturnString = sReturnString & PadRight(oPayment.E_Adr2, 30, " ")

        ' E_Zip
        If Len(Trim(oPayment.E_Zip)) = 0 Then
            'Dummy for memo posting
            sReturnString = sReturnString & "0579"
        Else
            sReturnString = sReturnString & PadRight(oPayment.E_Zip, 4, " ")
        End If
        ' E_City
        If Len(Trim(oPayment.E_City)) = 0 Then
            'Dummy for memo posting
            sReturnString = sReturnString & PadRight("OSLO", 26, " ")
        Else
            sReturnString = sReturnString & PadRight(oPayment.E_City, 26, " ")
        End If

        ' Amount
        If oPayment.ToOwnAccount Then
            ' Only transfers to an own account carry an amount here, and it is taken from the
            ' first invoice. Other payments write 15 zeros, and their invoice amounts appear in
            ' the BETFOR23 records.
            iCounter = 0
            For Each oInvoice In oPayment.Invoices
                iCounter = iCounter + 1
                If iCounter > 1 Then
                    'Only the first invoice
                Else
                    sReturnString = sReturnString & PadLeft(Str(oInvoice.MON_InvoiceAmount), 15, "0")
                End If
            Next oInvoice

        Else
            sReturnString = sReturnString & New String("0"c, 15)
        End If
        sReturnString = sReturnString & PayCode
        ' Filetype: E for own account, else F
        If oPayment.PayType = "" Then
            ' An empty PayType always gives F; otherwise E marks a transfer to an own account and
            ' F everything else.
            sReturnString = sReturnString & "F"
        Else
            If oPayment.ToOwnAccount Then
                sReturnString = sReturnString & "E"
            Else
                sReturnString = sReturnString & "F"
            End If
        End If

        ' Cancellation
        If oPayment.Cancel Then
            ' After S is added, the status code in characters 4 and 5 of the header, right after
            ' AH1, is overwritten with 02 or 00 following bFileFromBank. The direction code was
            ' chosen from the original status when the header was built, so it stays as it was.
            sReturnString = sReturnString & "S"
            If bFileFromBank Then
                sReturnString = Left$(sReturnString, 3) & "02" & Mid$(sReturnString, 6)
            Else
                sReturnString = Left$(sReturnString, 3) & "00" & Mid$(sReturnString, 6)
            End If
        Else
            sReturnString = sReturnString & Space(1)
        End If
        ' Transferred amount
        If oPayment.StatusCode = "00" Then
            ' Status 00 writes a zero transferred amount. A blank status writes zero too unless
            ' the file came from the bank. Any other status writes MON_TransferredAmount.
            sReturnString = sReturnString & New String("0"c, 15)
        ElseIf oPayment.StatusCode = "" Then
            If Not bFileFromBank Then
                sReturnString = sReturnString & New String("0"c, 15)
            Else
                '   Payment total amount
                sReturnString = sReturnString & PadLeft(Str(oPayment.MON_TransferredAmount), 15, "0")
            End If
        Else
            '   Payment total amount
            sReturnString = sReturnString & PadLeft(Str(oPayment.MON_TransferredAmount), 15, "0")
        End If

        ' Filler
        sReturnString = sReturnString & New String("0"c, 5)

        ' VALUEDATE
        If oPayment.DATE_Value = "19900101" Then
            sReturnString = sReturnString & New String("0"c, 6)
        Else
            sReturnString = sReturnString & Right$(oPayment.DATE_Value, 6)
        End If

        ' Filler
        sReturnString = sReturnString & Space(26)

        WriteBETFOR21Invoice = UCase(sReturnString)

    End Function
    ''' <summary>
    ''' Builds the BETFOR21 that heads a group of mass payments. Receiver fields are blank, and
    ''' nTransferredAmount, the total summed by WriteDravobexFile, is written as the transferred
    ''' amount only when the status is 02.
    ''' </summary>
    Function WriteBETFOR21Mass(ByRef oPayment As Payment, ByRef nSequenceNoTotal As Double, ByRef sCompanyNo As String, ByRef nTransferredAmount As Double) As String
        Dim sReturnString As String = ""
        Dim PayCode As String
        Dim bFirstLine As Boolean

        '-------- BETFOR21 --------------------------------------------'
        bFirstLine = False

        'Write the ApplicationHeader
        sReturnString = ApplicationHeader(bFirstLine, (oPayment.StatusCode))

        sReturnString = sReturnString & "BETFOR21"

        '   Receivers companyno
        If sCompanyNo <> "" Then
            'Own companyno, from setup
            sReturnString = sReturnString & PadLeft(sCompanyNo, 11, "0")
        Else
            'Companyno from import
            sReturnString = sReturnString & sI_EnterpriseNo
        End If

        ' For pay code 621, REF_Own on the payment is replaced by Text_E_Statement. This must
        ' happen before the own-reference field below is added, and the change stays on the
        ' payment object.
        PayCode = bb_utils.bbGetPayCode(Trim(oPayment.PayCode), "TELEPAY", "M", False, "", False)
        If PayCode = "621" Then
            oPayment.REF_Own = oPayment.Text_E_Statement
        End If

        '   Internal account
        sReturnString = sReturnString & PadRight(oPayment.I_Account, 11, "0")
        '   Ref./Pos no.   Referencenummer
        sReturnString = sReturnString & PadLeft(Str(nSequenceNoTotal), 4, "0")
        '   Payment id
        sReturnString = sReturnString & PadRight(oPayment.Payment_ID, 6, " ")
        '   Payment date
        sReturnString = sReturnString & Right$(oPayment.DATE_Payment, 6)
        ' Own reference
        sReturnString = sReturnString & Left$(oPayment.REF_Own & Space(30), 30)
        ' Filler
        sReturnString = sReturnString & Space(1)

        'If blank or wrong length use 00000000000
        If (Len(Trim$(oPayment.E_Account)) = 11) Then
            ' When the trimmed receiver account has exactly 11 characters, 11 spaces are written;
            ' otherwise 11 zeros. The account itself never appears in this record.
            sReturnString = sReturnString & Space(11)
        Else
            sReturnString = sReturnString & "00000000000"
        End If
        ' E-Name
        sReturnString = sReturnString & Space(30)
        sReturnString = sReturnString & Space(30)
        sReturnString = sReturnString & Space(30)
        ' E_Zip
        sReturnString = sReturnString & "0000"
        ' E_City
        sReturnString = sReturnString & Space(26)
        ' Amount
        sReturnString = sReturnString & New String("0"c, 15)
        sReturnString = sReturnString & PayCode

        ' The type letter is L for PayType S and M for anything else.
        If oPayment.PayType = "S" Then
            sReturnString = sReturnString & "L"
        Else
            sReturnString = sReturnString & "M"
        End If

        ' Cancellation
        If oPayment.Cancel Then
            sReturnString = sReturnString & "S"
        Else
            sReturnString = sReturnString & Space(1)
        End If

        ' Only status 02 carries the summed total; every other status writes 15 zeros.
        If oPayment.StatusCode <> "02" Then
            sReturnString = sReturnString & New String("0"c, 15)
        Else
            '   Payment total amount
            sReturnString = sReturnString & PadLeft(Str(nTransferredAmount), 15, "0")
        End If

        ' Filler
        sReturnString = sReturnString & Space(5)

        ' VALUEDATE
        If oPayment.DATE_Value = "19900101" Then
            ' A value date equal to the fixed value tested is written here as six spaces.
            sReturnString = sReturnString & Space(6)
        Else
            sReturnString = sReturnString & Right$(oPayment.DATE_Value, 6)
        End If

        ' Filler
        sReturnString = sReturnString & Space(26)
        WriteBETFOR21Mass = UCase$(sReturnString)

    End Function
    ''' <summary>
    ''' Builds one invoice text record. It takes up to three freetexts starting at position iCount
    ''' and advances iCount, which is passed by reference, by the number taken, so
    ''' WriteDravobexFile's loop knows where the next record starts. The header and identifying
    ''' fields take 80 characters, and the text area fills the record to 227, leaving 147
    ''' characters. The Unique_Id branch fills them with 120 + 27 and the empty branch with a dot
    ''' and 146 spaces.
    ''' </summary>
    Function WriteBETFOR23(ByRef sI_Account As String, ByRef oInvoice As Invoice, ByRef iSerialNo As Double, ByRef iCount As Short, ByRef nSequenceNoTotal As Double, ByRef sCompanyNo As String) As String
        Dim sReturnString As String = ""
        Dim iCounter As Short
        Dim bFirstLine As Boolean

        '-------- BETFOR23 --------------------------------------------'
        bFirstLine = False

        'Write the ApplicationHeader
        sReturnString = ApplicationHeader(bFirstLine, (oInvoice.StatusCode))

        sReturnString = sReturnString & "BETFOR23"

        '   Receivers companyno
        If sCompanyNo <> "" Then
            'Own companyno, from setup
            sReturnString = sReturnString & PadLeft(sCompanyNo, 11, "0")
        Else
            'Companyno from import
            sReturnString = sReturnString & sI_EnterpriseNo
        End If

        '   Internal account
        sReturnString = sReturnString & PadRight(sI_Account, 11, "0")
        '   Ref./Pos no.   Referencenummer
        sReturnString = sReturnString & PadLeft(Str(nSequenceNoTotal), 4, "0")
        '   Invoice id
        sReturnString = sReturnString & PadRight(oInvoice.Invoice_ID, 6, " ")
        '   Free texts, up to 3 per record
        iCounter = 0
        ' Not (Count < iCount) means some freetexts are left from iCount on. With 5 freetexts and
        ' iCount 1, this call takes texts 1 to 3 and returns 4; the next call takes 4 and 5 and
        ' returns 6.
        If Not (oInvoice.Freetexts.Count < iCount) Then
            For iCounter = 1 To 3
                If Not (oInvoice.Freetexts.Count < iCount) Then
                    sReturnString = sReturnString & oInvoice.Freetexts.Item(iCount).Text
                    iCount = iCount + 1
                End If
            Next iCounter
            ' PadLine brings the record so far to 227 characters, whatever the length of the
            ' freetexts taken.
            sReturnString = PadLine(sReturnString, 227, " ")
        ElseIf oInvoice.Unique_Id <> "" Then
            sReturnString = sReturnString & Space(120)
            sReturnString = sReturnString & PadRight(oInvoice.Unique_Id, 27, " ")
        Else
            sReturnString = sReturnString & "." & Space(146)
        End If

        'Customer's invoice reference
        sReturnString = sReturnString & Left$(oInvoice.MATCH_ID & Space(30), 30)
        ' iCount above 4 after the texts were taken means this record started at freetext 4 or
        ' later. Such a follow-on record gets 15 zeros with D, so only an invoice's first record
        ' carries its amount and sign.
        If iCount > 4 Then
            sReturnString = sReturnString & New String("0"c, 15)
        Else
            '   Transaction amount
            sReturnString = sReturnString & PadLeft(Str(System.Math.Abs(oInvoice.MON_InvoiceAmount)), 15, "0")
        End If
        If iCount > 4 Then
            sReturnString = sReturnString & "D"
        ElseIf oInvoice.MON_InvoiceAmount < 0 Then
            sReturnString = sReturnString & "K" 'Negative amount
        Else
            sReturnString = sReturnString & "D" 'debet
        End If
        '   Filler
        sReturnString = sReturnString & Space(20)

        ' Status 00 gives serial 000. A blank status gives 000 unless the file came from the bank.
        ' Any other status writes iSerialNo.
        If oInvoice.StatusCode = "00" Then
            sReturnString = sReturnString & "000"
        ElseIf oInvoice.StatusCode = "" Then
            If Not bFileFromBank Then
                sReturnString = sReturnString & "000"
            Else
                sReturnString = sReturnString & PadLeft(Str(iSerialNo), 3, "0")
            End If
        Else
            sReturnString = sReturnString & PadLeft(Str(iSerialNo), 3, "0")
        End If

        '   Filler
        sReturnString = sReturnString & Space(24)

        WriteBETFOR23 = UCase(sReturnString)

    End Function
    ''' <summary>
    ''' Builds one invoice record of a mass payment. It holds the receiver account and name from the
    ''' payment, the invoice amount without sign, a cancellation flag, the invoice's own reference,
    ''' Extra1 in a ten-character field and a four-digit serial.
    ''' </summary>
    Function WriteBETFOR22(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef iSerialNo As Double, ByRef nSequenceNoTotal As Double, ByRef sCompanyNo As String) As String
        Dim sReturnString As String = ""
        Dim bFirstLine As Boolean

        '-------- BETFOR22 --------------------------------------------'
        bFirstLine = False

        'Write the ApplicationHeader
        sReturnString = ApplicationHeader(bFirstLine, (oInvoice.StatusCode))

        sReturnString = sReturnString & "BETFOR22"
        '   Receivers companyno
        If sCompanyNo <> "" Then
            'Own companyno, from setup
            sReturnString = sReturnString & PadLeft(sCompanyNo, 11, "0")
        Else
            'Companyno from import
            sReturnString = sReturnString & sI_EnterpriseNo
        End If

        '   Internal account
        sReturnString = sReturnString & PadRight(oPayment.I_Account, 11, "0")
        '   Ref./Pos no.   Referencenummer
        sReturnString = sReturnString & PadLeft(Str(nSequenceNoTotal), 4, "0")
        '   Invoice id
        sReturnString = sReturnString & PadLeft(oInvoice.Invoice_ID, 6, " ")
        'Receiver's account
        sReturnString = sReturnString & PadRight(oPayment.E_Account, 11, " ")
        'Receiver's name
        sReturnString = sReturnString & PadRight(oPayment.E_Name, 30, " ")

        '   Amount
        sReturnString = sReturnString & PadLeft(Str(System.Math.Abs(oInvoice.MON_InvoiceAmount)), 15, "0")

        'Cancellation
        If oPayment.Cancel Then
            sReturnString = sReturnString & "S"
        Else
            sReturnString = sReturnString & Space(1)
        End If
        'Customer's reference
        sReturnString = sReturnString & Left$(oInvoice.REF_Own & Space(35), 35)

        'Filler
        sReturnString = sReturnString & Space(110)
        ' Filetype
        sReturnString = sReturnString & PadRight(oInvoice.Extra1, 10, " ")

        ' Serial no.
        If oInvoice.StatusCode = "00" Or Len(Trim(oInvoice.StatusCode)) = 0 Then
            ' A status of 00, or one that is blank after trimming, gives serial 0000; any other
            ' status writes iSerialNo in four digits.
            sReturnString = sReturnString & "0000"
        Else
            sReturnString = sReturnString & PadLeft(Str(iSerialNo), 4, "0")
        End If

        '   Filler
        sReturnString = sReturnString & Space(24)

        WriteBETFOR22 = UCase(sReturnString)

    End Function
    ''' <summary>
    ''' Builds the group trailer: company number, an empty account field, the current reference
    ''' number, production month and day, the record count and a marker for the exporting system and
    ''' version, padded by PadRight to 320.
    ''' </summary>
    Function WriteBETFOR99(ByRef oBatch As Batch, ByRef nBETFORnumber As Double, ByRef nSequenceNoTotal As Double, ByRef sCompanyNo As String, ByRef sVersion As String) As String
        ' Trailer record
        Dim sReturnString As String = ""
        Dim bFirstLine As Boolean

        'BETFOR99 -------------------------------------------------------------
        bFirstLine = False

        'Write the ApplicationHeader
        sReturnString = ApplicationHeader(bFirstLine, (oBatch.StatusCode))

        sReturnString = sReturnString & "BETFOR99"

        If sCompanyNo <> "" Then
            'Own companyno, from setup
            sReturnString = sReturnString & PadLeft(sCompanyNo, 11, "0")
        Else
            'Companyno from import
            sReturnString = sReturnString & sI_EnterpriseNo
        End If

        sReturnString = sReturnString & Space(11)
        sReturnString = sReturnString & PadLeft(Str(nSequenceNoTotal), 4, "0")

        '   Client date
        sReturnString = sReturnString & Space(6)
        ' Same rule as the group date in WriteDravobexFile: for the fixed value tested, today's
        ' month and day are used instead.
        If oBatch.DATE_Production <> "19900101" Then
            sReturnString = sReturnString & Right$(oBatch.DATE_Production, 4)
        Else
            sReturnString = sReturnString & VB6.Format(Now, "MMDD")
        End If

        ' The record count that follows includes the trailer itself. A group of one BETFOR00 and
        ' three payment records arrives with nBETFORnumber 4 and writes 5.
        sReturnString = sReturnString & Space(19)

        '   Number of records
        sReturnString = sReturnString & PadLeft(Str(nBETFORnumber + 1), 5, "0")

        ' After the 188 blanks come BABL and the first character and last three characters of
        ' sVersion with its dots removed, eight characters in all.
        sReturnString = sReturnString & Space(188)
        '   Exporting system and version
        sReturnString = sReturnString & "BABL" & Left$(Replace(sVersion, ".", ""), 1) & Right$(Replace(sVersion, ".", ""), 3)
        '   Filler
        sReturnString = PadRight(sReturnString, 320, " ")
        WriteBETFOR99 = sReturnString

    End Function
    ''' <summary>
    ''' Returns the 40-character header that starts every record. It holds AH1, a two-character
    ''' status code, a four-letter sector and direction code, month and day, a six-character serial,
    ''' 19 unused characters and 04.
    ''' </summary>
    Function ApplicationHeader(ByRef bFirstLine As Boolean, ByRef sStatusCode As String) As String

        '-------- Start record Application Header (AH1) ------------------'
        'AH1      Identifier
        'XX       Status code
        'TB       Sector
        'II       Direction code
        'MMDD     Date sent
        'XXXXXX   Serial no
        'Not used
        '04

        Static fw As Double

        ' fw is Static, so the serial survives between calls and between runs of WriteDravobexFile
        ' in the same process. It restarts at 1 only when a caller passes bFirstLine True, and
        ' every other header, including one whose text is discarded, adds one.
        If bFirstLine Then
            fw = 1
        Else
            fw = fw + 1
        End If

        ' A blank status code is replaced with 02 or 00 following bFileFromBank. sStatusCode is
        ' ByRef, but callers pass property values in parentheses, which hands over a copy, so the
        ' payment, invoice or batch keeps its own code.
        If sStatusCode = "" Then
            If Not bFileFromBank Then
                sStatusCode = "00"
            Else
                sStatusCode = "02"
            End If
        End If

        ApplicationHeader = ""
        ApplicationHeader = "AH1"
        ApplicationHeader = ApplicationHeader & sStatusCode
        If sStatusCode = "00" Then
            If bDomestic = True Then
                ApplicationHeader = ApplicationHeader & "TBII"
            Else
                ApplicationHeader = ApplicationHeader & "TBIU"
            End If
        Else
            If bDomestic = True Then
                ApplicationHeader = ApplicationHeader & "TBRI"
            Else
                ApplicationHeader = ApplicationHeader & "TBRU"
            End If
        End If

        ' sTransDate is blank only when no batch has set it yet in this process, and then today's
        ' month and day are used.
        If Trim$(sTransDate) = "" Then
            ApplicationHeader = ApplicationHeader & VB6.Format(Now, "MMDD") ' Date sent
        Else
            ApplicationHeader = ApplicationHeader & sTransDate  ' Date sent
        End If
        ApplicationHeader = ApplicationHeader & PadLeft(Str(fw), 6, "0") ' Serial no.
        ApplicationHeader = ApplicationHeader & Space(8) ' Not used
        ApplicationHeader = ApplicationHeader & Space(11)
        ApplicationHeader = ApplicationHeader & "04"

    End Function
    ''' <summary>
    ''' Writes one record as four lines of 80 characters (1-80, 81-160, 161-240 and 241-320), then
    ''' adds one to the caller's record count and reference number. A record shorter than 320
    ''' characters gives short or empty lines, because Mid$ past the end returns an empty string.
    ''' The counters are ByRef Object parameters, so with Option Strict Off the additions are late
    ''' bound and the callers' Double variables get the new values when the call returns.
    ''' </summary>
    Function WriteLine_Renamed(ByRef sLine As String, ByRef nNoOfBETFOR As Object, ByRef nSequenceNoTotal As Object) As Boolean
        'The BETFORs are split into 4*80 blocks with a linefeed
        'at the end of each 80 char-block.
        oFile.WriteLine(Mid$(sLine, 1, 80))
        oFile.WriteLine(Mid$(sLine, 81, 80))
        oFile.WriteLine(Mid$(sLine, 161, 80))
        oFile.WriteLine(Mid$(sLine, 241, 80))
        nNoOfBETFOR = nNoOfBETFOR + 1
        nSequenceNoTotal = nSequenceNoTotal + 1
        ' After reference 9999 the next record gets 0, not 10000, which keeps the number within
        ' the four-character field.
        If nSequenceNoTotal > 9999 Then
            nSequenceNoTotal = 0
        End If

    End Function
    ''' <summary>
    ''' Writes a semicolon-separated accounting export. Each qualifying batch gets one B line and
    ''' one line per final invoice with a non-zero amount, and the profile's sequence or voucher
    ''' data is updated afterwards. A payment qualifies when bMultiFiles is False, or when its
    ''' I_Account equals sI_Account and its VB_ClientNo is empty or equals sClientNo. The client and
    ''' GL account are looked up in the profile by account, and an account not found there ends the
    ''' run with an error.
    ''' </summary>
    Function WriteDravobexCSV(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByVal iVB_FilenameInNo As Integer, ByVal sSpecial As String) As Boolean
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim nCount, nLastSequenceno As Double
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim iCounter As Short
        Dim sFreetext, sInvoiceFreetext As String
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oAccount As Account
        Dim bBatchWritten, bHeaderWritten, bExportPayment, bFirstRecord As Boolean
        Dim sOutLine As String
        Dim nSequenceNoTotal As Double
        Dim bBatchRecordWritten As Boolean
        Dim sVoucherNo, sVoucherPrefix As String
        Dim iVoucherLength As Short
        Dim sGLAccount, sLastAccount As String
        Dim bFound As Boolean
        Dim oBabel As BabelFileHandling
        Dim bIncludeBatch As Boolean = False
        Dim sCompNo As String = String.Empty

        Try
            bFirstRecord = False
            bBatchRecordWritten = False
            sLastAccount = ""

            oFs = New Scripting.FileSystemObject
            ' This stream is local and separate from the module-level one; it appends to the file
            ' and creates it if needed, like WriteDravobexFile.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)

            For Each oBabelFile In oBabelFiles
                ' bHeaderWritten becomes True at the first qualifying payment of the file, and a
                ' file without one is skipped.
                bHeaderWritten = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If Not bMultiFiles Then
                            bHeaderWritten = True
                        Else
                            If oPayment.I_Account = sI_Account Then
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bHeaderWritten = True
                                    End If
                                Else
                                    bHeaderWritten = True
                                End If
                            End If
                        End If
                        If bHeaderWritten Then
                            Exit For
                        End If
                    Next
                    If bHeaderWritten Then
                        Exit For
                    End If
                Next
                If bHeaderWritten Then
                    nCount = 0
                    For Each oBatch In oBabelFile.Batches
                        bBatchWritten = False
                        ' Unlike WriteDravobexFile, this scan does not stop at the first match;
                        ' bBatchWritten ends up True if any payment of the batch qualifies.
                        For Each oPayment In oBatch.Payments
                            If Not bMultiFiles Then
                                bBatchWritten = True
                            Else
                                If oPayment.I_Account = sI_Account Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bBatchWritten = True
                                        End If
                                    Else
                                        bBatchWritten = True
                                    End If
                                End If
                            End If
                        Next oPayment

                        If bBatchWritten Then
                            bBatchRecordWritten = False
                            nLastSequenceno = 0
                            For Each oPayment In oBatch.Payments
                                bExportPayment = False
                                If Not bMultiFiles Then
                                    bExportPayment = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bExportPayment = True
                                            End If
                                        Else
                                            bExportPayment = True
                                        End If
                                    End If
                                End If

                                If bExportPayment Then
                                    ' Find client and GL account for a new account
                                    If oPayment.I_Account <> sLastAccount Then
                                        ' The profile search runs only when the account differs
                                        ' from the last one found, so sGLAccount, sCompNo, oClient
                                        ' and bFound carry over between payments on the same
                                        ' account. sI_Account is ByRef and is set here to the
                                        ' payment's account, which changes the caller's variable
                                        ' and the account that later payments are compared with.
                                        If oPayment.VB_ProfileInUse Then
                                            sI_Account = oPayment.I_Account
                                            bFound = False
                                            For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                                                For Each oClient In oFilesetup.Clients
                                                    For Each oAccount In oClient.Accounts
                                                        If sI_Account = oAccount.Account Then
                                                            sCompNo = oClient.CompNo
                                                            sGLAccount = Trim(oAccount.GLAccount)
                                                            sLastAccount = oPayment.I_Account
                                                            bFound = True
                                                            Exit For
                                                        End If
                                                    Next oAccount
                                                    If bFound Then
                                                        Exit For
                                                    End If
                                                Next oClient
                                                If bFound Then
                                                    Exit For
                                                End If
                                            Next oFilesetup
                                        End If
                                    End If

                                    ' bFound is False here when the account was searched for and
                                    ' not found, or when no search has succeeded yet in this run.
                                    ' The raised error is caught below and rethrown as a
                                    ' PaymentException.
                                    If Not bFound Then
                                        Err.Raise(12003, "WritePelnoVik_InnbetalingsFile", LRS(12003, Nothing, Nothing, Nothing))
                                    End If
                                    bIncludeBatch = True

                                    ' One batch record per batch
                                    If Not bBatchRecordWritten Then
                                        ' The batch line is written once per batch, before the
                                        ' invoice lines of its first exported payment, and is
                                        ' skipped when the batch total is zero. The flag is set
                                        ' either way. The B line reads no field of oInvoice, so
                                        ' the value left in that variable by earlier loops does
                                        ' not reach it.
                                        If oBatch.MON_InvoiceAmount <> 0 Then
                                            sOutLine = WriteDravobexCSV_Record("B", sGLAccount, oBatch, oPayment, oInvoice, oClient, oPayment.E_Name, sSpecial)
                                            oFile.WriteLine(sOutLine)
                                        End If
                                        bBatchRecordWritten = True
                                    End If

                                    ' Collect up to two freetexts from the original invoices
                                    iCounter = 0
                                    ' Up to two freetexts are collected from the invoices marked
                                    ' MATCH_Original, counted across all of them, and E_Name is
                                    ' added after them. Texts X and Y with name N give X Y N
                                    ' followed by a space.
                                    sFreetext = ""
                                    For Each oInvoice In oPayment.Invoices
                                        If oInvoice.MATCH_Original Then
                                            For Each oFreetext In oInvoice.Freetexts
                                                iCounter = iCounter + 1
                                                If iCounter = 1 Then
                                                    sFreetext = RTrim(oFreetext.Text)
                                                ElseIf iCounter = 2 Then
                                                    sFreetext = sFreetext & " " & RTrim(oFreetext.Text)
                                                Else
                                                    Exit For
                                                End If
                                            Next oFreetext
                                        End If
                                    Next oInvoice
                                    sFreetext = sFreetext & " " & Trim(oPayment.E_Name) & " "

                                    ' Each freetext with Qualifier above 2 is put in front of the
                                    ' shared text, each new one before the previous one, so the
                                    ' last such freetext ends up first.
                                    For Each oInvoice In oPayment.Invoices
                                        If oInvoice.MATCH_Final And oInvoice.MON_InvoiceAmount <> 0 Then
                                            sInvoiceFreetext = sFreetext
                                            For Each oFreetext In oInvoice.Freetexts
                                                If oFreetext.Qualifier > 2 Then
                                                    sInvoiceFreetext = RTrim(oFreetext.Text) & " " & sInvoiceFreetext
                                                End If
                                            Next oFreetext
                                            If oInvoice.MATCH_Matched Then
                                                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                                                    If Not IsEqualAmount(oInvoice.MON_InvoiceAmount, 0) Then
                                                        sOutLine = WriteDravobexCSV_Record("I", oInvoice.CustomerNo, oBatch, oPayment, oInvoice, oClient, sInvoiceFreetext, sSpecial)
                                                    End If
                                                ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.OpenInvoice Then
                                                    sOutLine = WriteDravobexCSV_Record("", oInvoice.CustomerNo, oBatch, oPayment, oInvoice, oClient, sInvoiceFreetext, sSpecial)
                                                ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                                                    sOutLine = WriteDravobexCSV_Record("", oInvoice.MATCH_ID, oBatch, oPayment, oInvoice, oClient, sInvoiceFreetext, sSpecial)
                                                Else
                                                    sOutLine = WriteDravobexCSV_Record("", oInvoice.CustomerNo, oBatch, oPayment, oInvoice, oClient, sInvoiceFreetext, sSpecial)
                                                End If
                                            Else
                                                sOutLine = WriteDravobexCSV_Record("", oInvoice.MATCH_ID, oBatch, oPayment, oInvoice, oClient, sInvoiceFreetext, sSpecial)
                                            End If
                                            oFile.WriteLine(sOutLine)
                                        End If
                                    Next oInvoice
                                    ' The payment is marked Exported even when none of its
                                    ' invoices produced a line.
                                    oPayment.Exported = True
                                End If
                            Next oPayment
                        End If

                        ' Runs for every batch of a qualifying file when the profile is in use,
                        ' whether or not the batch wrote lines. PerFilesetup reads SeqNoTotal,
                        ' stores the same value back and sets the status flags. PerClient sets
                        ' VoucherNo on oClient, the client last found by the account search. Any
                        ' other sequence type raises error 12002.
                        If oBatch.VB_ProfileInUse Then
                            Select Case oBatch.VB_Profile.FileSetups(iFormat_ID).SeqnoType
                                Case BabelFiles.SeqnoType.PerFilesetup
                                    nSequenceNoTotal = oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal
                                    oBatch.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal = nSequenceNoTotal
                                    oBatch.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
                                    oBatch.VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.SeqNoChange
                                Case BabelFiles.SeqnoType.PerClient
                                    sVoucherNo = sVoucherPrefix & PadLeft(Trim(Str(nSequenceNoTotal)), iVoucherLength, "0")
                                    oClient.VoucherNo = sVoucherNo
                                    oClient.Status = Profile.CollectionStatus.Changed
                                    oBatch.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
                                    oBatch.VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.ChangeUnder
                                Case Else
                                    Err.Raise(12002, "WriteDravobexCSV", LRS(12002, "Dravobex", sFilenameOut, Nothing))
                            End Select
                        End If
                    Next oBatch
                End If
            Next

        Catch ex As Exception

            ' Errors raised above, such as 12003 for an unknown account or 12002 for an
            ' unsupported sequence type, arrive here and are rethrown as a PaymentException with
            ' the current payment. The Finally block then closes the local stream.
            Throw New Payment.PaymentException("Function: WriteDravobexCSV" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        Return True

    End Function
    Private Function WriteDravobexCSV_Record(ByRef sType As String, ByRef sAccount As String, ByRef oBatch As Batch, ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sFreetext As String, ByRef sSpecial As String) As String
        Dim sReturnString As String
        Dim sTmp As String = ""

        sReturnString = ""
        ' Payment date, twice
        sReturnString = sReturnString & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & ";"
        sReturnString = sReturnString & Format(StringToDate(oPayment.DATE_Payment), "dd.MM.yyyy") & ";"
        sReturnString = sReturnString & "22;"
        sReturnString = sReturnString & "22;"
        sReturnString = sReturnString & Left$(sFreetext, 60) & ";"
        ' Debit or credit account
        If sType = "B" Then
            ' A batch line puts the account in the second column when the payment amount is
            ' negative and in the first otherwise, while invoice lines do the opposite. A positive
            ' payment and its positive invoices therefore land on opposite sides.
            If oPayment.MON_InvoiceAmount < 0 Then
                sReturnString = sReturnString & ";"
                sReturnString = sReturnString & sAccount & ";"
            Else
                sReturnString = sReturnString & sAccount & ";"
                sReturnString = sReturnString & ";"
            End If
        Else
            If oInvoice.MON_InvoiceAmount < 0 Then
                sReturnString = sReturnString & sAccount & ";"
                sReturnString = sReturnString & ";"
            Else
                sReturnString = sReturnString & ";"
                sReturnString = sReturnString & sAccount & ";"
            End If
        End If
        ' Amount
        If sType = "B" Then
            sReturnString = sReturnString & "0;"
            ' Amounts are held in hundredths and the minus sign is removed. -12345 becomes 123.45
            ' under a culture that uses a period for decimals, since CStr follows the current
            ' culture.
            sReturnString = sReturnString & Trim(Replace(CStr(oPayment.MON_InvoiceAmount / 100), "-", "")) & ";"
        Else
            sReturnString = sReturnString & "4;"
            sReturnString = sReturnString & Trim(Replace(CStr(oInvoice.MON_InvoiceAmount / 100), "-", "")) & ";"
        End If
        sReturnString = sReturnString & "0;"
        sReturnString = sReturnString & oPayment.MON_InvoiceCurrency & ";"
        ' Exchange rate with 8 decimals
        sTmp = Replace(Trim(Str(oPayment.MON_LocalExchRate)), ",", ".")
        ' Str always uses a period and adds a leading space, which Trim removes. The decimals are
        ' padded to eight, so 9.1234 becomes 9.12340000 and 10 becomes 10.00000000.
        If InStr(1, sTmp, ".") > 0 Then
            sTmp = Left$(sTmp, InStr(1, sTmp, ".") - 1) & PadRight(Mid$(sTmp, InStr(1, sTmp, ".")), 9, "0")
        Else
            sTmp = sTmp & ".00000000"
        End If
        sReturnString = sReturnString & sTmp & ";"
        ' Invoice lines write MyField here; the batch line leaves the field empty.
        If sType = "B" Then
            sReturnString = sReturnString & ";"
        Else
            sReturnString = sReturnString & oInvoice.MyField & ";"
        End If
        ' KID for matched invoices
        If sType = "I" Then
            ' The reference is the client number followed by the invoice number, with the digit
            ' that AddCDV10digit returns for that string added at the end.
            sTmp = oClient.ClientNo & oInvoice.InvoiceNo
            sTmp = sTmp & AddCDV10digit(sTmp)
            sReturnString = sReturnString & sTmp
        End If

        Return sReturnString

    End Function

End Module
