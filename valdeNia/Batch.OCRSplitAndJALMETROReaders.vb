' Reads payment batches from several import formats and splits OCR batches into one payment per
' invoice. Each reader sets sFormatType, then adds a Payment to oPayments and gives it the shared
' file or worksheet, profile, import format and status code. Payment.Import then consumes records
' from the shared sImportLineBuffer until that buffer is empty or holds "ERROR". After the loop,
' batch totals come from AddInvoiceAmountOnBatch. Option Compare Text makes every string
' comparison here ignore case, including record-type letters, "ERROR", "TORSATIA" and the KID
' markers. SplitPaymentsWithOCR works on a batch whose Payments collection is already filled.
Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.BabelFiles
Imports Scripting

Partial Public Class Batch

    '********* START PROPERTY SETTINGS ***********************



    '********* END PROPERTY SETTINGS *************************

    Private Function ReadZENMETROSingapore_Standard() As String
        'UPGRADED 11 SEP 2014
        Dim bContinue, bReturnValue As Boolean
        Dim oPayment As Payment
        Dim sLine As String
        bContinue = False

        sFormatType = " RECSingapore"

        Do While True

            oPayment = oPayments.Add
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            ' Import must move sImportLineBuffer on to the record after this payment, because the
            ' exit test below reads only that buffer. sLine holds whatever the last Import
            ' returned.
            sLine = oPayment.Import(sImportLineBuffer)
            bContinue = True

            ' An empty buffer marks the end of input and "ERROR" marks a failed import; either
            ' ends the batch, and the payment already added stays in oPayments.
            If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then
                Exit Do
            End If
        Loop
        ' New 30.12.2016, need to add the InvoiceAmount
        bReturnValue = AddInvoiceAmountOnBatch()

        ' The result is the last Import's return value, not the remaining buffer;
        ' ReadRENLENEX_SG_Giro_Return and the Excel readers return the buffer instead.
        ReadZENMETROSingapore_Standard = sLine

    End Function

    ''' <summary>
    ''' For each payment whose invoices all carry a Unique_Id, appends one new payment per invoice
    ''' and verifies that their invoice amounts add up to the original. With bISOSplitOCR set and
    ''' bISOSplitOCRWithCredits False, a payment holding any negative invoice is left whole.
    ''' </summary>
    Public Sub SplitPaymentsWithOCR(bISOSplitOCR As Boolean, bISOSplitOCRWithCredits As Boolean)
        ' NB must be completed on batchlevel
        ' updated 21.08.2019 for supporting bISOSplitOCRWithCredits = FALSE, Also check amounts on invoices
        Dim oBatch As Payment
        Dim bSplit As Boolean
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim i As Integer
        Dim j As Integer

        bSplit = True
        Dim nInvoiceCount = 0
        Dim nPayment_TransferredAmount = 0.0
        Dim nInvoice_TransferredAmount = 0.0
        Dim oInvoices As Invoices
        Dim nPaymentCount = Payments.Count ' Must use new variable for counter, since collection is merged together
        ' Counting down from the count taken before the loop means that payments appended during a
        ' split sit above index i and are never visited again.
        For i = nPaymentCount To 1 Step -1
            oBatch = Payments.Item(i)
            nInvoiceCount = oBatch.Invoices.Count
            ' Keeps the original payment's invoice amount as the total that the split copies must
            ' reproduce at the end.
            nPayment_TransferredAmount = oBatch.MON_InvoiceAmount
            bSplit = True
            ' Test if we have OCR on any of the invoices:
            For Each oInvoice In oBatch.Invoices
                ' A single invoice without a Unique_Id blocks the split. A payment with no
                ' invoices keeps bSplit True, but the Count > 1 test below still skips it.
                If EmptyString(oInvoice.Unique_Id) Then
                    bSplit = False
                    Exit For
                End If
            Next oInvoice

            ' Credits are checked only in this combination; when bISOSplitOCR is False, negative
            ' invoices do not stop a split.
            If bISOSplitOCR And bISOSplitOCRWithCredits = False Then
                For Each oInvoice In oBatch.Invoices
                    If oInvoice.MON_InvoiceAmount < 0 Then ' negative amount, don't split
                        bSplit = False
                        Exit For
                    End If
                Next

            End If

            ' Example: a payment with three OCR invoices of 100, 200 and 300 becomes three new
            ' payments of 100, 200 and 300. The original, marked KIDorig, stays in Payments with
            ' no invoices.
            If bSplit And oBatch.Invoices.Count > 1 Then

                ' Treat each invoice as a separate payment, but with same sum of payments

                ' Add new payments:
                oInvoices = oBatch.Invoices
                ' The invoices are detached before copying, so the original keeps none; the list
                ' stays reachable through oInvoices for handing out below.
                oBatch.Invoices = Nothing
                oBatch.MATCH_MyField3 = "KIDorig" ' To identify "original" KID's
                oPayment = Nothing
                ' Makes one copy of the original for each invoice. Each copy is appended to the
                ' end of Payments and tagged KIDsplit so the next loop can find it.
                For j = oInvoices.Count To 1 Step -1
                    oPayment = New Payment
                    CopyPaymentObject(oBatch, oPayment, -1)
                    ' The reference returned by VB_AddWithObject is the one tagged, so the marker
                    ' sits on the instance stored in Payments.
                    oPayment = Payments.VB_AddWithObject(oPayment)
                    oPayment.MATCH_MyField3 = "KIDsplit" ' To identify split KID's
                    oPayment = Nothing
                Next j

                j = 0
                For Each oPayment In Payments
                    If oPayment.MATCH_MyField3 = "KIDsplit" Then
                        ' Every copy of one original gets the same merge key, built from the
                        ' original's accounts, name and payment date.
                        oPayment.MergeCriteria = oBatch.I_Account & oBatch.E_Account & oBatch.E_Name & "S""/d" & oBatch.DATE_Payment
                        j = j + 1
                        oPayment.Invoices = New Invoices()
                        oInvoice = oPayment.Invoices.VB_AddWithObject(oInvoices(j))
                        oInvoice.MATCH_Final = False
                        ' Each copy's amounts come from its single invoice, so the copies together
                        ' carry the original's sum.
                        oPayment.MON_InvoiceAmount = oInvoice.MON_InvoiceAmount
                        oPayment.MON_TransferredAmount = oInvoice.MON_TransferredAmount

                    End If
                Next
                oPayment = Nothing
                oBatch = Nothing

                ' Test amount, since we don't know what support for credit
                nInvoice_TransferredAmount = 0.0
                ' Re-sums the invoice amounts of the new copies, as a check that no amount was
                ' lost or changed when the invoices were handed out.
                For Each oPayment In Payments
                    If oPayment.MATCH_MyField3 = "KIDsplit" Then
                        nInvoice_TransferredAmount = nInvoice_TransferredAmount + oPayment.MON_InvoiceAmount
                        ' The tag is cleared here so that a later split in this same loop does not
                        ' take these copies as its own.
                        oPayment.MATCH_MyField3 = ""
                    End If
                Next
                ' Example: an original of 600 whose copies add up to 550 raises error 62098, with
                ' the 600 passed to LRS for the message.
                If nInvoice_TransferredAmount <> nPayment_TransferredAmount Then
                    Err.Raise(62098, , LRS(62098, (nPayment_TransferredAmount.ToString), Nothing, Nothing))
                End If

            End If

            oPayment = Nothing
            oBatch = Nothing
        Next i
        oBatch = Nothing
    End Sub
    '********* START BATCH READING FUNCTIONS ***********************
    Private Function ReadJALMETRO_Supplier() As String
        'UPGRADED 11 SEP 2014
        Dim bContinue, bReturnValue As Boolean
        Dim oPayment As Payment
        Dim sLine As String
        bContinue = False

        ' Only the format label differs from ReadJALMETRO_Salary and the other simple readers
        ' below; the loop and totals are the same.
        sFormatType = "JALMETRO Supplier"

        Do While True

            oPayment = oPayments.Add
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sLine = oPayment.Import(sImportLineBuffer)
            bContinue = True

            ' The loop has no other exit, so a Payment.Import that leaves the buffer unchanged
            ' would keep adding payments forever.
            If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then
                Exit Do
            End If
        Loop
        ' New 30.12.2016, need to add the InvoiceAmount
        bReturnValue = AddInvoiceAmountOnBatch()

        ReadJALMETRO_Supplier = sLine

    End Function
    Private Function ReadJALMETRO_Salary() As String
        'UPGRADED 11 SEP 2014
        Dim bContinue, bReturnValue As Boolean
        Dim oPayment As Payment
        Dim sLine As String
        bContinue = False

        ' Same single-loop pattern as ReadJALMETRO_Supplier, under the salary label.
        sFormatType = "JALMETRO Salary"

        Do While True

            oPayment = oPayments.Add
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sLine = oPayment.Import(sImportLineBuffer)
            bContinue = True

            If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then
                Exit Do
            End If
        Loop
        ' New 30.12.2016, need to add the InvoiceAmount
        bReturnValue = AddInvoiceAmountOnBatch()

        ReadJALMETRO_Salary = sLine

    End Function
    Private Function ReadEvdarel_Incoming() As String
        'UPGRADED 02.10.2015
        Dim bContinue, bReturnValue As Boolean
        Dim oPayment As Payment
        Dim sLine As String
        bContinue = False

        ' Unlike the simple readers, this one filters records by their first character before
        ' creating a payment.
        sFormatType = "Evdarel"

        Do While True
            ' With the TORSATIA special, only "F" records start a payment. Otherwise both "I" and
            ' "F" records do. Any other line is skipped by reading the next record, and end of
            ' file empties the buffer to stop the loop.
            If oCargo.Special = "TORSATIA" Then
                If Left(sImportLineBuffer, 1) = "F" Then
                    oPayment = oPayments.Add
                    oPayment.objFile = oFile
                    oPayment.VB_Profile = oProfile
                    oPayment.ImportFormat = iImportFormat
                    oPayment.StatusCode = sStatusCode
                    sLine = oPayment.Import(sImportLineBuffer)
                    bContinue = True
                Else
                    ' The end of stream is tested before reading, and emptying the buffer at the
                    ' end lets the exit test below stop the loop.
                    If Not oFile.AtEndOfStream Then
                        sImportLineBuffer = ReadGenericRecord(oFile, False) 'NB! ReadGenericRecord can change the value of FileObject !!!
                    Else
                        sImportLineBuffer = vbNullString
                    End If

                End If
            Else
                ' Any line starting with "I" or "F" starts a payment, in either case because of
                ' Option Compare Text.
                If Left(sImportLineBuffer, 1) = "I" Or Left(sImportLineBuffer, 1) = "F" Then
                    oPayment = oPayments.Add
                    oPayment.objFile = oFile
                    oPayment.VB_Profile = oProfile
                    oPayment.ImportFormat = iImportFormat
                    oPayment.StatusCode = sStatusCode
                    sLine = oPayment.Import(sImportLineBuffer)
                    bContinue = True
                Else
                    If Not oFile.AtEndOfStream Then
                        sImportLineBuffer = ReadGenericRecord(oFile, False) 'NB! ReadGenericRecord can change the value of FileObject !!!
                    Else
                        sImportLineBuffer = vbNullString
                    End If

                End If
            End If

            If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then
                Exit Do
            End If
        Loop

        ' New 30.12.2016, need to add the InvoiceAmount
        bReturnValue = AddInvoiceAmountOnBatch()

        ' If no "I" or "F" record was ever seen, sLine was never assigned and the result is
        ' Nothing.
        ReadEvdarel_Incoming = sLine

    End Function
    Private Function ReadEvdarel_Gebyr() As String
        'UPGRADED 02.10.2015
        Dim bContinue, bReturnValue As Boolean
        Dim oPayment As Payment
        Dim sLine As String
        bContinue = False
        sFormatType = "Evdarel_Gebyr"

        Do While True

            ' Only records starting with "C;", "I;" or "R;" start a payment; the semicolon keeps a
            ' letter that merely begins a longer word from matching.
            If Left(sImportLineBuffer, 2) = "C;" Or Left(sImportLineBuffer, 2) = "I;" Or Left(sImportLineBuffer, 2) = "R;" Then
                oPayment = oPayments.Add
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sLine = oPayment.Import(sImportLineBuffer)
                bContinue = True
            ElseIf Left(sImportLineBuffer, 1) = "E" Then
                Exit Do
            Else
                ' Other records are skipped one at a time until a payment record, an "E" record or
                ' the end of stream is reached.
                If Not oFile.AtEndOfStream Then
                    sImportLineBuffer = ReadGenericRecord(oFile, False) 'NB! ReadGenericRecord can change the value of FileObject !!!
                Else
                    sImportLineBuffer = vbNullString
                End If

            End If
            If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then
                Exit Do
            End If
        Loop

        ' New 30.12.2016, need to add the InvoiceAmount
        bReturnValue = AddInvoiceAmountOnBatch()
        ' After the invoice total is built, the transferred total of this batch is set to that
        ' same value.
        nMON_TransferredAmount = nMON_InvoiceAmount

        ReadEvdarel_Gebyr = sLine

    End Function
    Private Function ReadFlyWire_Incoming() As String
        'UPGRADED 15.05.2023
        Dim bContinue, bReturnValue As Boolean
        Dim oPayment As Payment
        Dim sLine As String
        bContinue = False

        sFormatType = "FlyWire"

        Do While True

            oPayment = oPayments.Add
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sLine = oPayment.Import(sImportLineBuffer)
            bContinue = True

            If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then
                Exit Do
            End If
        Loop
        ' New 30.12.2016, need to add the InvoiceAmount
        bReturnValue = AddInvoiceAmountOnBatch()
        ' As in ReadEvdarel_Gebyr, the batch's transferred amount is copied from the invoice
        ' amount that was just computed.
        nMON_TransferredAmount = nMON_InvoiceAmount
        ReadFlyWire_Incoming = sLine

    End Function
    Private Function ReadSkyBridge_BACS() As String
        'UPGRADED 11 SEP 2014
        Dim bContinue, bReturnValue As Boolean
        Dim oPayment As Payment
        Dim sLine As String
        bContinue = False

        ' Same simple loop as the other plain readers, under the SkyBridge label.
        sFormatType = "SkyBridge_BACS"

        Do While True

            oPayment = oPayments.Add
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sLine = oPayment.Import(sImportLineBuffer)
            bContinue = True

            If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then
                Exit Do
            End If
        Loop
        ' New 30.12.2016, need to add the InvoiceAmount
        bReturnValue = AddInvoiceAmountOnBatch()

        ReadSkyBridge_BACS = sLine

    End Function
    Private Function ReadRENLENEX_SG_Giro_Return() As String
        'UPGRADED 16.05.2016
        Dim bSeekingEOF, bEOF, bContinue, bReturnValue, bMultiFiles As Boolean
        Dim oPayment As Payment
        Dim sLine As String

        bContinue = False

        ' The loop walks header and trailer records until a "1" record starts a batch; after that
        ' single payment import it ends.
        Do Until bContinue

            bSeekingEOF = False
            ' The record type is the first character; sImportLineBuffer is trimmed on every read
            ' inside this loop.
            Select Case Left(sImportLineBuffer, 1)
                Case "0"
                    'Start header
                    dDATE_Production = StringToDate(Mid(sImportLineBuffer, 8, 8))
                    oCargo.PayType = Mid(sImportLineBuffer, 2, 2)

                    bEOF = False
                    bContinue = False
                    bSeekingEOF = True

                Case "1"
                    'Start Batch
                    bEOF = False
                    ' bSeekingEOF stays False here, so the "1" record itself is the one handed to
                    ' Payment.Import below.
                    bContinue = True

                Case "8"
                    'Start Credit
                    bEOF = False
                    bContinue = False
                    bMultiFiles = False
                    ' A "8" record always aborts the import with error 2836.
                    Err.Raise(2836, , "RENLENEX Creditfiles are not implemented & sImportLineBuffer)")

                Case "9"
                    'Start Sum
                    nMON_InvoiceAmount = Val(RemoveLeadingCharacters(Mid(sImportLineBuffer, 39, 11), "0"))
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    bAmountSetInvoice = True
                    bAmountSetTransferred = True
                    nNo_Of_Transactions = Val(Mid(sImportLineBuffer, 34, 5))
                    bEOF = False
                    bContinue = False
                    bSeekingEOF = True

                Case Else
                    ' Unknown record types are reported through BabelImportError with code
                    ' 10010-006, and the loop then goes on to the checks below.
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-006", "", "", "", 0)
            End Select

            ' This check runs before the next read, so a header or trailer on the last line of the
            ' file ends the loop without reading further.
            If oFile.AtEndOfStream Or EmptyString(sImportLineBuffer) Then
                Exit Do
            End If

            'Read in next record
            If bSeekingEOF Then
                sImportLineBuffer = Trim(ReadGenericRecord(oFile, False)) 'NB! ReadGenericRecord can change the value of FileObject !!!
            End If

            ' Import starts from the "1" record. bContinue stays True afterwards, so Do Until ends
            ' the loop after this one payment.
            If bContinue Then
                oPayment = oPayments.Add
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.StatusCode = oCargo.StatusCode
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sLine = oPayment.Import(sImportLineBuffer)
                bContinue = True
            End If
        Loop
        ' bMultiFiles is only ever set False, so the totals are skipped just when Import returned
        ' "EOF".
        If sLine <> "EOF" Or bMultiFiles = True Then 'If is EOF, we have reached last batch/payment
            bReturnValue = AddInvoiceAmountOnBatch()
        End If
        ' Returns the remaining buffer, which Import has left at the record after this batch.
        ReadRENLENEX_SG_Giro_Return = sImportLineBuffer

    End Function
    Private Function ReadGarlavia_BACS() As String
        'UPGRADED 01.11.2019
        Dim bContinue, bReturnValue As Boolean
        Dim oPayment As Payment
        Dim sLine As String
        bContinue = False

        ' Same simple file loop as the other BACS readers.
        sFormatType = "Garlavia_BACS"

        Do While True

            oPayment = oPayments.Add
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sLine = oPayment.Import(sImportLineBuffer)
            bContinue = True

            If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then
                Exit Do
            End If
        Loop
        ' New 30.12.2016, need to add the InvoiceAmount
        bReturnValue = AddInvoiceAmountOnBatch()

        ReadGarlavia_BACS = sLine

    End Function
    Private Function ReadConfide_Excel() As String
        'UPGRADED 03.02.2017
        Dim bContinue, bReturnValue As Boolean
        Dim oPayment As Payment
        Dim sLine As String
        'Open the excelsheet
        '(must be opened from ReadFromFile where formatname is known

        Try


            bContinue = False
            sFormatType = "Confide_Excel"

            ' bContinue is set True inside the body, so this loop imports exactly one payment from
            ' the worksheet.
            Do Until bContinue
                'Read paymentdata
                oPayment = oPayments.Add
                oPayment.objXLSheet = oXLWSheet
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                oPayment.objFile = oFile
                sLine = oPayment.Import(sImportLineBuffer)
                bContinue = True

                ' On an empty or "ERROR" buffer, the function leaves before the totals are
                ' computed and returns Nothing.
                If sImportLineBuffer.Length = 0 Or sImportLineBuffer = "ERROR" Then
                    Exit Function
                End If
            Loop

            bReturnValue = AddInvoiceAmountOnBatch() ' add number of transactions and monetary sum
            ' Both invoice and transferred totals are built here, unlike the file readers, which
            ' compute only the invoice total.
            bReturnValue = AddTransferredAmountOnBatch() ' add number of transactions and monetary sum

            ReadConfide_Excel = sImportLineBuffer

        Catch ex As Exception
            ' Only the message is kept, with a prefix naming this reader; the original exception
            ' is not attached as an inner exception.
            Throw New System.Exception("(BB)Source: ReadConfide_Excel" & vbNewLine & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Works like ReadConfide_Excel: one payment imported from the worksheet, early exit on an
    ''' empty or "ERROR" buffer, and both totals built after that.
    ''' </summary>
    Private Function ReadVipps_Nets() As String
        'UPGRADED 24.01.2024
        Dim bContinue, bReturnValue As Boolean
        Dim oPayment As Payment
        Dim sLine As String
        'Open the excelsheet
        '(must be opened from ReadFromFile where formatname is known

        Try


            bContinue = False
            sFormatType = "Vipps_Nets"

            Do Until bContinue
                'Read paymentdata
                oPayment = oPayments.Add
                oPayment.objXLSheet = oXLWSheet
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                oPayment.objFile = oFile
                sLine = oPayment.Import(sImportLineBuffer)
                bContinue = True

                If sImportLineBuffer.Length = 0 Or sImportLineBuffer = "ERROR" Then
                    Exit Function
                End If
            Loop

            bReturnValue = AddInvoiceAmountOnBatch() ' add number of transactions and monetary sum
            bReturnValue = AddTransferredAmountOnBatch() ' add number of transactions and monetary sum

            ReadVipps_Nets = sImportLineBuffer

        Catch ex As Exception
            ' The wrapping message names ReadVipps_Nets, so errors can be told apart from those of
            ' ReadConfide_Excel.
            Throw New System.Exception("(BB)Source: ReadVipps_Nets" & vbNewLine & ex.Message)
        End Try

    End Function
    Private Function ReadQuatavia() As String
        'UPGRADED 17.10.2023
        Dim bContinue, bReturnValue As Boolean
        Dim oPayment As Payment
        Dim sLine As String

        bContinue = False

        sFormatType = "Quatavia"

        Do While True
            'Read paymentdata
            oPayment = oPayments.Add
            ' Quatavia payments get the worksheet but no objFile.
            oPayment.objXLSheet = oXLWSheet
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            ' Unlike the other Excel readers, this loop keeps running until Import empties the
            ' buffer or sets it to "ERROR".
            sLine = oPayment.Import(sImportLineBuffer)
            bContinue = True

            If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then
                Exit Do
            End If
        Loop
        ' New 30.12.2016, need to add the InvoiceAmount
        bReturnValue = AddInvoiceAmountOnBatch() ' add number of transactions and monetary sum

        ' Only the invoice total is built here, and the result is the last Import's return value
        ' rather than the buffer.
        ReadQuatavia = sLine

    End Function
    Private Function ReadBelbefen_BACS() As String
        'UPGRADED 11 SEP 2014
        Dim bContinue, bReturnValue As Boolean
        Dim oPayment As Payment
        Dim sLine As String
        bContinue = False

        ' The last of the simple file readers; it differs from the others only in its format
        ' label.
        sFormatType = "Belbefen_BACS"

        Do While True

            oPayment = oPayments.Add
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sLine = oPayment.Import(sImportLineBuffer)
            bContinue = True

            If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then
                Exit Do
            End If
        Loop
        ' New 30.12.2016, need to add the InvoiceAmount
        bReturnValue = AddInvoiceAmountOnBatch()

        ReadBelbefen_BACS = sLine

    End Function
    '********* END BATCH READING FUNCTIONS ***********************

End Class
