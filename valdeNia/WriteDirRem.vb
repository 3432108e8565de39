' Builds an 80-character fixed-record direct-remittance text file from BabelFiles and appends it
' to the output path. WriteDirRemFile picks the payments to export by format ID and cancel flag,
' and also by client number and own-reference suffix when bMultiFiles is set. It writes one file
' start record, then for each batch a start record, two records per payment with optional address
' and detail records, and a batch end, then a file end. The record writers share module-level
' counters, so the order of calls matters: WriteDirRemFileStart and WriteDirRemBatchStart reset
' them, the payment and detail writers add to the batch totals, WriteDirRemBatchEnd rolls those
' into the file totals, and WriteDirRemFileEnd reports them.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module WriteDirRem
    Private sLine As String
    Private oBatch As Batch
    ''' <summary>
    ''' Batch totals. WriteDirRemBatchStart resets them, with records starting at 1 for the header.
    ''' The payment, address and detail writers raise them, and WriteDirRemBatchEnd writes them and
    ''' adds them to the file totals.
    ''' </summary>
    Private BatchSumAmount As Decimal
    Private BatchNoRecords As Double
    Private BatchNoTransactions As Double
    ''' <summary>
    ''' Range of payment dates in the current batch. Both start at sentinel dates 1000 days either
    ''' side of now, so the first payment replaces both.
    ''' </summary>
    Private dBatchLastDate As Date
    Private dBatchFirstDate As Date
    ''' <summary>
    ''' File totals. WriteDirRemFileStart resets them, with records at 1 for the start record; only
    ''' WriteDirRemBatchEnd feeds them and WriteDirRemFileEnd reports them. As module fields they
    ''' keep their values between calls.
    ''' </summary>
    Private nFileNoRecords As Double
    Private nFileSumAmount As Double
    Private nFileNoTransactions As Double
    ''' <summary>
    ''' Earliest payment date in the file. WriteDirRemPaymentOne lowers it and the file end record
    ''' prints it.
    ''' </summary>
    Private dFileFirstDate As Date

    ''' <summary>
    ''' Returns True once all records are written. Any failure is rethrown as a PaymentException
    ''' that carries the payment being processed and the file name. The file is opened for
    ''' appending, so repeated calls with the same name add to one file.
    ''' </summary>
    Function WriteDirRemFile(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String, ByRef sAdditionalID As String, ByRef sClientNo As String) As Boolean
        Dim oFs As Scripting.FileSystemObject
        Dim oFile1 As Scripting.TextStream
        Dim i As Double
        Dim l As Double
        Dim oBabel As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim lPaymentCounter As Double
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim sOldI_Account As String = ""
        Dim bFilesetupOut As Boolean
        Dim bExportoBatch As Boolean
        Dim o As Double
        Dim s As Double

        Dim sOwnRefBabelFile As String
        Dim bWriteBatch As Boolean
        Dim bWriteFile As Boolean
        Dim iCol As Short
        Dim iRow As Short

        Try

            oFs = New Scripting.FileSystemObject
            ' Opens in ASCII text mode (TristateFalse); the True argument creates the file when it
            ' does not exist.
            oFile1 = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)

            For Each oBabel In oBabelFiles

                ' A BabelFile is exported only if at least one of its payments passes the filter
                ' that the batch and payment loops below use again. The flag is reset for each
                ' BabelFile.
                bExportoBatch = False
                'Determine IF it's an original Babelfile, not only an
                ' imported BabelFile
                If (oBabel.StatusCode = "00" And Not oBabel.FileFromBank) Or oBabel.StatusCode = "02" Then
                    'This part of the function treats all payments as new (not from bank)

                    'Loop through all batches, to find out if any batches are for the present company
                    ' (and if multicompany is used at all)
                    For Each oBatch In oBabel.Batches
                        For Each oPayment In oBatch.Payments
                            ' This filter is shared by all three loops. The payment's output file
                            ' ID must match iFormat_ID and it must not be cancelled. With
                            ' bMultiFiles it must also belong to sClientNo and carry sOwnRef after
                            ' "&?" in REF_Own; a REF_Own without "&?" matches only an empty
                            ' sOwnRef.
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not oPayment.Cancel Then
                                    If bMultiFiles Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            'New 06.06.06
                                            'NB! This must be changed when/if more than 1 ownref per client is used
                                            If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                ' Takes the text after the first "&?". For REF_Own
                                                ' "ABC&?XY", Len 7 minus InStr 4 minus 1 gives Right
                                                ' of 2 characters, "XY".
                                                sOwnRefBabelFile = Right$(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                            Else
                                                sOwnRefBabelFile = ""
                                            End If

                                            ' Must also match with ownref
                                            If sOwnRefBabelFile = sOwnRef Then
                                                bExportoBatch = True
                                            End If
                                        End If
                                    Else
                                        bExportoBatch = True
                                    End If
                                End If
                            End If

                            If bExportoBatch Then
                                ' One matching payment is enough, so the scan stops at the first.
                                Exit For
                            End If
                        Next 'payment
                        If bExportoBatch Then
                            Exit For
                        End If
                    Next 'batch

                Else
                    'This part of the function treats all payments as paymentfiles read from the bank in
                    '   some way (check status code)
                    For Each oBatch In oBabel.Batches
                        ' Payments in files that are not new are marked exported, and no records
                        ' are written for them.
                        For Each oPayment In oBatch.Payments
                            oPayment.Exported = True
                        Next oPayment
                    Next oBatch

                End If


                If bExportoBatch Then
                    ' Only the first exporting BabelFile writes a file start record. Later ones
                    ' continue the same file, so the file totals span all of them.
                    If Not bFilesetupOut Then

                        sLine = WriteDirRemFileStart(oBabel, sAdditionalID)

                        oFile1.WriteLine(sLine)
                        bFilesetupOut = True
                    End If

                    l = 0 'Batchcounter
                    ' Transaction numbers restart at 1 for each BabelFile and run on across its
                    ' batches.
                    lPaymentCounter = 0

                    '******* BATCH LOOP ***********
                    For Each oBatch In oBabel.Batches

                        ' Pre-scan: a batch gets header and end records only if one of its
                        ' payments passes the filter.
                        bWriteBatch = False

                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not oPayment.Cancel Then

                                    If bMultiFiles Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            'New 06.06.06
                                            'NB! This must be changed when/if more than 1 ownref per client is used
                                            If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                sOwnRefBabelFile = Right$(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                            Else
                                                sOwnRefBabelFile = ""
                                            End If

                                            ' Must also match with ownref
                                            If sOwnRefBabelFile = sOwnRef Then
                                                bWriteBatch = True
                                            End If
                                        End If
                                    Else
                                        bWriteBatch = True
                                    End If
                                End If
                            End If
                            If bWriteBatch Then
                                Exit For
                            End If
                        Next 'payment
                        If bWriteBatch Then
                            'Write BatchHeader if matching payments are found
                            l = l + 1

                            If oBatch.Payments.Count > 0 Then
                                ' The header takes its account from the batch's first payment,
                                ' even when that payment is filtered out. sOldI_Account is set to
                                ' match, so the split check below compares against it.
                                sLine = WriteDirRemBatchStart(oBatch, oBatch.Payments.Item(1))
                                oFile1.WriteLine(sLine)
                                sOldI_Account = oBatch.Payments.Item(1).I_Account
                            End If

                            o = 0 'Payment counter

                            '******* PAYMENT LOOP ******
                            For Each oPayment In oBatch.Payments
                                ' Same filter again, now applied per payment. Only payments that
                                ' pass it get records and the Exported flag.
                                bWriteFile = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not oPayment.Cancel Then

                                        If bMultiFiles Then

                                            If oPayment.VB_ClientNo = sClientNo Then
                                                'New 06.06.06
                                                'NB! This must be changed when/if more than 1 ownref per client is used
                                                If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                    sOwnRefBabelFile = Right$(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                Else
                                                    sOwnRefBabelFile = ""
                                                End If

                                                ' Must also match with ownref
                                                If sOwnRefBabelFile = sOwnRef Then
                                                    bWriteFile = True
                                                End If
                                            End If
                                        Else
                                            bWriteFile = True
                                        End If
                                    Else
                                        ' Cancelled payments of this format are marked exported
                                        ' without being written, except in TORVILOR files.
                                        If oBabel.Special <> "TORVILOR" Then
                                            oPayment.Exported = True
                                        End If
                                    End If
                                End If

                                If bWriteFile Then
                                    o = o + 1

                                    'New check, 11.03.2011
                                    If sOldI_Account <> oPayment.I_Account Then
                                        ' When a written payment's I_Account differs from the
                                        ' current header's, the batch is closed and reopened with
                                        ' this payment's account, so each batch section covers one
                                        ' account. WriteDirRemBatchEnd rolls the totals into the
                                        ' file totals before WriteDirRemBatchStart resets them.
                                        sLine = WriteDirRemBatchEnd()
                                        oFile1.WriteLine(sLine)
                                        sLine = WriteDirRemBatchStart(oBatch, oPayment)
                                        oFile1.WriteLine(sLine)
                                        sOldI_Account = oPayment.I_Account
                                    End If

                                    'Write TransactionInfo
                                    lPaymentCounter = lPaymentCounter + 1


                                    'Write Payment
                                    sLine = WriteDirRemPaymentOne(oPayment, lPaymentCounter)
                                    'Write to file
                                    oFile1.WriteLine(sLine)

                                    'Write Payment

                                    sLine = WriteDirRemPaymentTwo(oPayment, lPaymentCounter)

                                    ' WriteDirRemPaymentOne already counted both payment records
                                    ' in BatchNoRecords, so this second record adds nothing to the
                                    ' counters.
                                    oFile1.WriteLine(sLine)

                                    ' Set only after both payment records are written, so a
                                    ' failure while writing them leaves the payment unmarked.
                                    oPayment.Exported = True

                                    ' Address and detail records are written only for files not
                                    ' from the bank. For files from the bank nothing follows the
                                    ' two payment records.
                                    If Not oBabel.FileFromBank Then
                                        'Added 10.08.2009
                                        Dim sPayCode As String = bbGetPayCode(Trim$(oPayment.PayCode), "DIRREM", "", False, "", False)
                                        If sPayCode = "03" Or sPayCode = "04" Then
                                            'Write AdresseInfo
                                            sLine = WriteDirRemAdressOne(oPayment, lPaymentCounter)
                                            'Write to file
                                            oFile1.WriteLine(sLine)
                                            sLine = WriteDirRemAdressTwo(oPayment, lPaymentCounter)
                                            oFile1.WriteLine(sLine)
                                        End If

                                        'Write Details
                                        If sPayCode = "16" Or sPayCode = "17" Or sPayCode = "03" Or sPayCode = "04" Then
                                            i = 0
                                            For Each oInvoice In oPayment.Invoices
                                                i = i + 1
                                                'Write Details
                                                If sPayCode = "16" Or sPayCode = "17" Then
                                                    ' Utenlands betaling
                                                    'Write Details 1 to file
                                                    sLine = WriteDirRemUnderSpesifikasjon(oPayment, oInvoice, lPaymentCounter)
                                                    oFile1.WriteLine(sLine)
                                                ElseIf sPayCode = "03" Or sPayCode = "04" Then
                                                    ' s counts freetexts, so at most 42 lines go out per
                                                    ' invoice: rows 1-21 in column 1, then rows 1-21 in
                                                    ' column 2. After the 42nd line s is 43 and the loop
                                                    ' stops. Row and column restart for each invoice.
                                                    s = 1
                                                    iCol = 1
                                                    iRow = 1
                                                    For Each oFreetext In oInvoice.Freetexts
                                                        s = s + 1

                                                        'Write Spesifikasjons to file
                                                        sLine = WriteDirRemSpesifikasjon(oPayment, oFreetext, lPaymentCounter, iCol, iRow)
                                                        oFile1.WriteLine(sLine)
                                                        If iRow = 21 Then
                                                            iCol = 2
                                                            iRow = 1
                                                        Else
                                                            iRow = iRow + 1
                                                        End If

                                                        If s > 42 Then
                                                            Exit For
                                                        End If
                                                    Next oFreetext
                                                End If
                                            Next oInvoice
                                        End If
                                    Else
                                        ' Needs information from FromBank to be correct
                                    End If
                                End If 'If bWriteFile Then
                            Next oPayment
                            ' Closes the last section of the batch and adds its counts to the file
                            ' totals.
                            sLine = WriteDirRemBatchEnd()
                            oFile1.WriteLine(sLine)

                        End If
                    Next oBatch
                End If
            Next oBabel

            ' nFileNoRecords stays 0 until a file header sets it to 1, so for MISALIO with
            ' nothing written no end record is added.
            If UCase(oBabelFiles.Item(1).Special) = "MISALIO" And nFileNoRecords = 0 Then
                'Don't write any endrecord
            Else
                ' Also written when nothing was exported, except in the MISALIO case above. The
                ' end record then reports the file totals as the module fields currently hold
                ' them.
                sLine = WriteDirRemFileEnd()
                oFile1.WriteLine(sLine)
            End If

        Catch ex As Exception

            ' oPayment is the payment last assigned by a loop, or Nothing if the failure came
            ' before any loop reached a payment.
            Throw New Payment.PaymentException("Function: WriteDirRemFile" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' Runs on success and on failure, so the stream is closed even when the exception is
            ' rethrown.
            If Not oFile1 Is Nothing Then
                oFile1.Close()
                oFile1 = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Reached only when no exception was thrown, since the Catch rethrows.
        WriteDirRemFile = True

    End Function
    ''' <summary>
    ''' Builds the file start record and resets the file totals. Records start at 1 to count this
    ''' record itself, and the first date starts 1000 days ahead so any payment date lowers it.
    ''' </summary>
    Function WriteDirRemFileStart(ByRef oBabelFile As BabelFile, ByRef sAdditionalID As String) As String
        Dim sLine As String

        nFileSumAmount = 0
        nFileNoRecords = 1
        nFileNoTransactions = 0
        dFileFirstDate = System.DateTime.FromOADate(Now.ToOADate + 1000) 'FileFirstDate should be ???

        '1 Startdata
        sLine = "NY000010"

        ' Field order depends on direction. New files write sender ID, file ID, receiver ID; files
        ' from the bank write receiver ID, file ID, sender ID. A non-empty sAdditionalID replaces
        ' IDENT_Sender, and each ID is cut to its field width and passed through PadLeft with '0'.
        If Not oBabelFile.FileFromBank Then
            If sAdditionalID <> "" Then
                sLine = sLine & PadLeft(sAdditionalID, 8, "0") '8 - 15
            Else
                sLine = sLine & PadLeft((Mid(oBabelFile.IDENT_Sender, 1, 8)), 8, "0") '8 - 15
            End If
            sLine = sLine & PadLeft((Mid(oBabelFile.File_id, 1, 7)), 7, "0") ' 16 - 22
            ' TORVILOR files always get the fixed receiver value. Otherwise an empty
            ' IDENT_Receiver is replaced by the fixed default used in both branches.
            If oBabelFile.Special = "TORVILOR" Then
                sLine = sLine & "00001212"
            Else
                If Len(oBabelFile.IDENT_Receiver) = 0 Then
                    sLine = sLine & "00008080"
                Else
                    sLine = sLine & PadLeft((Mid(oBabelFile.IDENT_Receiver, 1, 8)), 8, "0") ' 23 - 30
                End If
            End If
        Else
            If Len(oBabelFile.IDENT_Receiver) = 0 Then
                sLine = sLine & "00008080"
            Else
                sLine = sLine & PadLeft((Mid(oBabelFile.IDENT_Receiver, 1, 8)), 8, "0") ' 23 - 30
            End If
            sLine = sLine & PadLeft((Mid(oBabelFile.File_id, 1, 7)), 7, "0") ' 16 - 22
            If sAdditionalID <> "" Then
                sLine = sLine & PadLeft(sAdditionalID, 8, "0") '8 - 15
            Else
                sLine = sLine & PadLeft((Mid(oBabelFile.IDENT_Sender, 1, 8)), 8, "0") '8 - 15
            End If

        End If
        ' resource.PadLine brings the record to 80 characters with '0' as fill, as in every other
        ' record writer.
        sLine = resource.PadLine(sLine, 80, "0")

        WriteDirRemFileStart = sLine

    End Function
    ''' <summary>
    ''' Builds the first payment record (group 30) and is the only writer that adds to the batch
    ''' amount and transaction count. It counts 2 records to cover WriteDirRemPaymentTwo, which
    ''' counts none. It also updates the batch and file date ranges from the raw payment date.
    ''' </summary>
    Function WriteDirRemPaymentOne(ByRef oPayment As Payment, ByRef iTransactionNo As Double) As String
        Dim sLine As String
        Dim sPayCode As String

        BatchSumAmount = BatchSumAmount + oPayment.MON_InvoiceAmount
        BatchNoRecords = BatchNoRecords + 2
        BatchNoTransactions = BatchNoTransactions + 1

        If StringToDate(oPayment.DATE_Payment) > dBatchLastDate Then
            dBatchLastDate = StringToDate(oPayment.DATE_Payment)
        End If
        If StringToDate(oPayment.DATE_Payment) < dBatchFirstDate Then
            dBatchFirstDate = StringToDate(oPayment.DATE_Payment)
        End If
        If StringToDate(oPayment.DATE_Payment) < dFileFirstDate Then
            dFileFirstDate = StringToDate(oPayment.DATE_Payment)
        End If

        '3 Leverandørdata
        'Blankett 1
        sLine = "NY04"
        'Kode Type
        'New implementation 29Sep20111
        sPayCode = bbGetPayCode(Trim$(oPayment.PayCode), "DIRREM", "", False, "", False)
        ' A mapped code 04 becomes 05 here when StatusCode is numerically above 0.
        ' WriteDirRemPaymentTwo and the other records keep 04.
        If sPayCode = "04" And Val(oPayment.StatusCode) > 0 Then  '04 = Kontoinfo
            sPayCode = "05"
        End If
        sLine = sLine & sPayCode '2: 06 - 07
        'Transaksjonsgruppen
        sLine = sLine & "30" '2: '08 - 09
        'Transaksjonsnummer
        sLine = sLine & PadLeft((Str(iTransactionNo)), 7, "0") '7 : 10 - 16
        'Oppgjørsdato / forfallsdato
        If StringToDate(oPayment.DATE_Payment) > System.DateTime.FromOADate(Now.ToOADate - 100) And StringToDate(oPayment.DATE_Payment) < System.DateTime.FromOADate(Now.ToOADate + 365) Then
            ' The payment date is used only when it lies strictly between 100 days ago and 365
            ' days ahead; otherwise today's date is written. The batch and file date ranges above
            ' still use the real date.
            sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Payment), "ddmmyy")
            ' 17 - 22 (DinGiro 5 => Nofalttegn)
        Else
            sLine = sLine & VB6.Format(Now, "ddmmyy") '08.07.2019: NB! CORRECTION
        End If

        'Delbeløp/Kontonr/brukernr
        If oPayment.PayCode = "160" Then
            ' Compares the raw PayCode, not the mapped code. PayCode 160 writes REF_Bank1
            ' space-padded on the right; all other codes write E_Account zero-padded on the left.
            sLine = sLine & PadRight(oPayment.REF_Bank1, 11, " ") '11 : 23 - 33
        Else
            sLine = sLine & PadLeft(oPayment.E_Account, 11, "0")  '11 : 23 - 33
        End If

        'Beløp
        sLine = sLine & PadLeft((Str(oPayment.MON_InvoiceAmount)), 17, "0") '17 : 34 - 50
        ' For mapped code 12 the first invoice's Unique_Id fills the 25-character field, so such
        ' payments need at least one invoice.
        If sPayCode = "12" Then
            'Avregningsnr
            sLine = sLine & PadLeft(oPayment.Invoices(1).Unique_Id, 25, " ") 'Fakturanr '25
        Else
            'Blank
            sLine = sLine & New String(" "c, 25) '25
        End If

        sLine = resource.PadLine(sLine, 80, "0")

        WriteDirRemPaymentOne = sLine

    End Function

    ''' <summary>
    ''' Builds the second payment record (group 31) with the same transaction number as the first.
    ''' It changes no counters, since WriteDirRemPaymentOne already counted it.
    ''' </summary>
    Function WriteDirRemPaymentTwo(ByRef oPayment As Payment, ByRef iTransactionNo As Double) As String
        Dim sLine As String
        Dim sPayCode As String
        '3 Leverandørdata
        'Blankett 2
        sLine = "NY04"
        'Kode Type
        'New implementation 08.17.2019
        sPayCode = bbGetPayCode(Trim$(oPayment.PayCode), "DIRREM", "", False, "", False)
        sLine = sLine & sPayCode '2: 06 - 07
        'Transaksjonsgruppen
        sLine = sLine & "31" '2: '08 - 09
        'Transaksjonsnummer
        sLine = sLine & PadLeft((Str(iTransactionNo)), 7, "0") '7 : 10 - 16
        'Leverandøridentifikator
        sLine = sLine & PadRight(Left(oPayment.E_Name, 10), 10, " ") '10 : 17 - 26
        'KundeRef. BEDRIFT: FakturaNr. PERSON: Fra
        If oPayment.Invoices.Count > 0 Then
            ' Uses the first invoice's own reference untrimmed, or 25 spaces when the payment has
            ' no invoices. The name before it takes at most 10 characters.
            sLine = sLine & PadRightWithoutTrim(oPayment.Invoices(1).REF_Own, 25, " ") '25 : 27 - 51
        Else
            sLine = sLine & Space(25)
        End If
        sLine = sLine & PadRight(oPayment.Text_E_Statement, 25, " ") '25 : 52 - 76
        sLine = resource.PadLine(sLine, 80, "0")

        WriteDirRemPaymentTwo = sLine

    End Function

    ''' <summary>
    ''' First address record (group 40): name, the first 4 characters of the zip, 3 spaces, then the
    ''' city. It adds one record to the batch count, as does WriteDirRemAdressTwo.
    ''' </summary>
    Function WriteDirRemAdressOne(ByRef oPayment As Payment, ByRef iTransactionNo As Double) As String
        Dim sLine As String
        Dim sPayCode As String

        BatchNoRecords = BatchNoRecords + 1

        '3 Leverandørdata
        'Blankett 4 (Adresse)
        sLine = "NY04"
        'Kode Type
        'New implementation 08.17.2019
        sPayCode = bbGetPayCode(Trim$(oPayment.PayCode), "DIRREM", "", False, "", False)
        sLine = sLine & sPayCode '2: 06 - 07
        'Transaksjonsgruppen
        sLine = sLine & "40" '2: '08 - 09

        'Transaksjonsnummer
        sLine = sLine & PadLeft((Str(iTransactionNo)), 7, "0") '7 : 10 - 16

        sLine = sLine & PadRight((oPayment.E_Name), 30, " ") '30 
        sLine = sLine & Left(oPayment.E_Zip, 4) '4
        sLine = sLine & New String(" "c, 3) '3
        sLine = sLine & PadRight((oPayment.E_City), 25, " ") '25

        sLine = resource.PadLine(sLine, 80, "0")

        WriteDirRemAdressOne = sLine

    End Function

    ''' <summary>
    ''' Second address record (group 41): both address lines followed by the country code.
    ''' </summary>
    Function WriteDirRemAdressTwo(ByRef oPayment As Payment, ByRef iTransactionNo As Double) As String
        Dim sLine As String
        Dim sPayCode As String

        BatchNoRecords = BatchNoRecords + 1

        '3 Leverandørdata
        'Blankett 4 (Adresse)
        sLine = "NY04"
        'Kode Type
        'New implementation 08.17.2019
        sPayCode = bbGetPayCode(Trim$(oPayment.PayCode), "DIRREM", "", False, "", False)
        sLine = sLine & sPayCode '2: 06 - 07
        'Transaksjonsgruppen
        sLine = sLine & "41" '2: '08 - 09

        'Transaksjonsnummer
        sLine = sLine & PadLeft((Str(iTransactionNo)), 7, "0") '7 : 10 - 16

        sLine = sLine & PadRight((oPayment.E_Adr1), 30, " ") '30 
        sLine = sLine & PadRight((oPayment.E_Adr2), 30, " ") '30 
        sLine = sLine & PadRight((oPayment.E_CountryCode), 3, " ") '3

        sLine = resource.PadLine(sLine, 80, "0")

        WriteDirRemAdressTwo = sLine

    End Function

    ''' <summary>
    ''' Freetext detail record (group 49). It adds one batch record and carries the caller's
    ''' transaction number.
    ''' </summary>
    Function WriteDirRemSpesifikasjon(ByRef oPayment As Payment, ByRef oFreeText As Freetext, ByRef iTransactionNo As Double, ByRef nCol As Short, ByRef nLine As Short) As String
        Dim sLine As String
        Dim sPayCode As String

        BatchNoRecords = BatchNoRecords + 1

        '3 Leverandørdata
        'Blankett 4 (Spesifikasjon)
        sLine = "NY04"
        'Kode Type
        'New implementation 08.17.2019
        sPayCode = bbGetPayCode(Trim$(oPayment.PayCode), "DIRREM", "", False, "", False)
        sLine = sLine & sPayCode '2: 06 - 07
        'Transaksjonsgruppen
        sLine = sLine & "49" '2: '08 - 09

        'Transaksjonsnummer
        sLine = sLine & PadLeft((Str(iTransactionNo)), 7, "0") '7 : 10 - 16

        Dim s As String
        ' The position comes from the Freetext's own Row and Col when both are positive, otherwise
        ' from nLine and nCol supplied by WriteDirRemFile. The row goes through PadLeft to three
        ' characters with '0' and is followed by the column digit.
        If oFreeText.Row > 0 And oFreeText.Col > 0 Then
            s = PadLeft((Str(oFreeText.Row)), 3, "0")
            s = s & Trim(Str(oFreeText.Col)) '6
        Else
            s = PadLeft((Str(nLine)), 3, "0")
            s = s & Trim(Str(nCol)) '6
        End If

        sLine = sLine & s

        ' Appending 40 spaces and then taking the left 40 characters makes the text field exactly
        ' 40 characters, whether the text is short or long.
        sLine = sLine & Left(oFreeText.Text & New String(" "c, 40), 40) '6+40 = 46
        sLine = resource.PadLine(sLine, 80, "0") '46 + 34 (space)

        WriteDirRemSpesifikasjon = sLine

    End Function

    ''' <summary>
    ''' Detail record (group 50) for one invoice of a 16/17 payment. The code type follows the
    ''' invoice's sign, not the payment's code: zero or positive gives 16 with the amount as is, and
    ''' negative gives 17 with the amount negated, so -250 is written as 250.
    ''' </summary>
    Function WriteDirRemUnderSpesifikasjon(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef iTransactionNo As Double) As String
        Dim sLine As String
        Dim sPayCode As String

        BatchNoRecords = BatchNoRecords + 1

        '3 Leverandørdata
        'Blankett 4 (Spesifikasjon)
        sLine = "NY04"
        'Kode Type
        'New implementation 08.17.2019
        sPayCode = bbGetPayCode(Trim$(oPayment.PayCode), "DIRREM", "", False, "", False)
        If oInvoice.MON_InvoiceAmount >= 0 Then
            sLine = sLine & "16" '16 = Debet + '"SG", '17 = Credit , added 26.09.2017
        Else
            sLine = sLine & "17" '16 = Debet + '"SG", '17 = Credit , added 26.09.2017
        End If

        'Transaksjonsgruppen
        sLine = sLine & "50" '50: '08 - 09

        'Transaksjonsnummer
        sLine = sLine & PadLeft((Str(iTransactionNo)), 7, "0") '7 : 10 - 16

        If oInvoice.MON_InvoiceAmount >= 0 Then
            sLine = sLine & PadLeft((oInvoice.Unique_Id), 25, " ") '25 : 17 - 41
            sLine = sLine & PadLeft((Str(oInvoice.MON_InvoiceAmount)), 17, "0") '17 : 42 -58
        Else
            ' A credit without a Unique_Id uses the first freetext as its reference, or 25 spaces
            ' when there is none.
            If Not EmptyString(oInvoice.Unique_Id) Then
                sLine = sLine & PadLeft((oInvoice.Unique_Id), 25, " ") '25 : 17 - 41
            Else
                If oInvoice.Freetexts.Count > 0 Then
                    sLine = sLine & PadLeft(oInvoice.Freetexts.Item(1).Text, 25, " ") '25
                Else
                    sLine = sLine & Space(25) '25
                End If
            End If
            sLine = sLine & PadLeft((Str(oInvoice.MON_InvoiceAmount * -1)), 17, "0") '17 : 42 -58
        End If
        sLine = resource.PadLine(sLine, 80, "0")

        WriteDirRemUnderSpesifikasjon = sLine

    End Function
    ''' <summary>
    ''' Counts itself into the file records. For a file with one batch of 8 records the total is 1
    ''' start + 8 + 1 end = 10. Transactions and amount come only from batch end records.
    ''' </summary>
    Function WriteDirRemFileEnd() As String
        Dim sLine As String

        nFileNoRecords = nFileNoRecords + 1

        '8 Sluttdata
        sLine = "NY000089"
        'Antall transaksjoner totalt
        sLine = sLine & PadLeft(Str(nFileNoTransactions), 8, "0") '8 : 08 - 15
        'Antall poster totalt
        sLine = sLine & PadLeft(Str(nFileNoRecords), 8, "0") '8 : 16 - 23
        'Totalbeløp
        sLine = sLine & PadLeft(Str(nFileSumAmount), 17, "0") '17 : 24 - 40
        'Disketteutstedelsesdato
        sLine = sLine & VB6.Format(dFileFirstDate, "ddmmyy") '6 : 41 - 46
        sLine = resource.PadLine(sLine, 80, "0")

        WriteDirRemFileEnd = sLine

    End Function

    ''' <summary>
    ''' Resets the batch totals, so any open batch must first be closed with WriteDirRemBatchEnd.
    ''' Batch REF_Own, Batch_ID and the payment's I_Account are cut to 9, 7 and 11 characters and
    ''' left-padded with '0'.
    ''' </summary>
    Function WriteDirRemBatchStart(ByRef oBatch As Batch, ByRef oPayment As Payment) As String
        Dim sLine As String

        BatchSumAmount = 0
        BatchNoRecords = 1
        BatchNoTransactions = 0
        ' Last date starts 1000 days back and first date 1000 days ahead, so the first payment
        ' sets both. A batch end with no payment since its start reports these values.
        dBatchLastDate = System.DateTime.FromOADate(Now.ToOADate - 1000)
        dBatchFirstDate = System.DateTime.FromOADate(Now.ToOADate + 1000) 'BatchFirstDate should be ???

        '2 Firmadata
        sLine = "NY040020"

        'KundeID
        sLine = sLine & PadLeft(Mid(oBatch.REF_Own, 1, 9), 9, "0") '9 - 17

        'Avtalenr
        sLine = sLine & PadLeft(Mid(oBatch.Batch_ID, 1, 7), 7, "0") '23 - 29
        'Kundekonto
        sLine = sLine & PadLeft(Mid(oPayment.I_Account, 1, 11), 11, "0") 'Notat 01132034 = KundeDebetKtoNr

        sLine = resource.PadLine(sLine, 80, "0")

        WriteDirRemBatchStart = sLine

    End Function

    ''' <summary>
    ''' Adds itself to the batch records before rolling the batch into the file totals. A batch with
    ''' one payment of mapped code 03 and two freetext lines counts 1 header + 2 payment + 2 address
    ''' + 2 detail + 1 end = 8 records and one transaction.
    ''' </summary>
    Function WriteDirRemBatchEnd() As String
        Dim sLine As String

        BatchNoRecords = BatchNoRecords + 1

        nFileSumAmount = nFileSumAmount + BatchSumAmount
        nFileNoRecords = nFileNoRecords + BatchNoRecords
        nFileNoTransactions = nFileNoTransactions + BatchNoTransactions

        '7 Avslutning
        sLine = "NY040088"
        'Antall transaksjoner
        sLine = sLine & PadLeft(Str(BatchNoTransactions), 8, "0") '8 : 08 - 15
        'Antall poster
        sLine = sLine & PadLeft(Str(BatchNoRecords), 8, "0") '8 : 16 - 23
        'Beløp
        sLine = sLine & PadLeft(Str(BatchSumAmount), 17, "0") '17 : 24 - 40
        'Forfallsdato/oppgjørsdato (første)
        sLine = sLine & VB6.Format(dBatchFirstDate, "ddmmyy") '6 : 41 - 46
        'Forfallsdato/oppgjørsdato (siste)
        sLine = sLine & VB6.Format(dBatchLastDate, "ddmmyy") '6 : 47 - 52

        sLine = resource.PadLine(sLine, 80, "0")

        WriteDirRemBatchEnd = sLine

    End Function

End Module
