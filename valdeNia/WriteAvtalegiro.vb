' Writes payments as fixed-width 80-character records whose codes begin with NY, either into a new
' file or added to an existing file just before its NY000089 end record. Payments are chosen by
' output format ID and, in multi-file mode, by client number. WriteAvtalegiroFile drives the run
' and calls the Wr_ builders in a fixed order: the file start record once, then for each batch a
' batch start, two transaction records per invoice plus its specification records, and a batch
' end, and last a file end. The builders share module-level running totals. The batch start resets
' them, the transaction and specification builders add to them, the batch end folds them into the
' file totals, and the file end writes those totals, so the calls must keep this order.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Module WriteAvtalegiro
	
	Private sLine As String
	Private i As Double
    Private oBatch As Batch
    ''' <summary>
    ''' Running totals for the batch being written. Wr_AvtalegiroBatchStart resets them, and
    ''' Wr_AvtalegiroBatchEnd writes them and adds them into the file totals.
    ''' </summary>
    Private nBatchSumAmount As Double
    Private nBatchNoRecords As Double
    Private nBatchNoTransactions As Double
    ''' <summary>
    ''' Latest and earliest payment dates among the invoices of the current batch.
    ''' Wr_AvtalegiroBatchStart sets them 1000 days before and after now, so the first payment
    ''' replaces both.
    ''' </summary>
    Private dBatchLastDate As Date
    Private dBatchFirstDate As Date
    ''' <summary>
    ''' File-wide totals for the NY000089 end record. They are started by Wr_AvtalegiroFileStart, or
    ''' taken from the end record of an existing file when appending.
    ''' </summary>
    Private nFileSumAmount As Double
    Private nFileNoRecords As Double
    Private nFileNoTransactions As Double
    ''' <summary>
    ''' Returns True after writing, or False when an existing output file has no NY000089 end record
    ''' in its last two lines. Failures are rethrown as PaymentException. A payment is written only
    ''' if its VB_FilenameOut_ID equals iFormat_ID and, when bMultiFiles is set, its VB_ClientNo
    ''' equals sClientNo (case-insensitively, under Option Compare Text). Each payment written is
    ''' flagged Exported.
    ''' </summary>
    Public Function WriteAvtalegiroFile(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sAdditionalID As String, ByVal sClientNo As String) As Object

        Dim oFs As Scripting.FileSystemObject = New Scripting.FileSystemObject
        Dim tsOut As Scripting.TextStream = Nothing
        Dim sLine As String
        Dim nTransactionNo As Double
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment = Nothing
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim iTransactionNo As Double
        Dim bOKToExportBatch As Boolean
        Dim bOKToExportBatchInFile As Boolean
        Dim bOKToExportPayment As Boolean
        Dim bFileExists As Boolean
        Dim nNoOfLines As Double
        Dim tsIn As Scripting.TextStream
        Dim tsTemp As Scripting.TextStream
        Dim bAppendFile As Boolean
        Dim sTempFile As String
        Dim nCounter As Double
        Dim iLineCounter As Integer
        Dim bWriteFileStart As Boolean
        Dim dProductionDate As Date
        Dim sContractNo As String
        Dim lCounter As Long
        Dim nCol As Long
        Dim nLine As Long

        ' Initialize variables for this file:
        nBatchSumAmount = 0
        ' These totals are module-level and keep their values between calls, so they are cleared
        ' before an existing end record or a file start sets them again.
        nBatchNoRecords = 0
        nBatchNoTransactions = 0
        dBatchLastDate = Date.MinValue
        dBatchFirstDate = Date.MinValue
        nFileSumAmount = 0
        nFileNoRecords = 0
        nFileNoTransactions = 0

        Try

            bFileExists = False
            bWriteFileStart = False
            ' Starting floor for the latest production date among exported batches; each exported
            ' batch may raise it before it is passed to Wr_AvtalegiroFileEnd.
            dProductionDate = DateSerial("1990", "01", "01")
            sContractNo = CStr(Nothing)

            If oFs.FileExists(sFilenameOut) Then

                ' File already exists and new transactions to be added to this file

                bFileExists = True
                bAppendFile = False
                nNoOfLines = 0

                ' Mode 1 opens for reading and format 0 as ASCII; this first pass only counts the
                ' lines.
                tsOut = oFs.OpenTextFile(sFilenameOut, 1, False, 0)

                ' The temporary copy goes in the folder of the output file, so sFilenameOut must
                ' contain a backslash.
                sTempFile = Left(sFilenameOut, InStrRev(sFilenameOut, "\") - 1) & "\BBFile.tmp"

                ' First find no of lines in file (i.e. no of last line);
                Do Until tsOut.AtEndOfStream
                    nNoOfLines = nNoOfLines + 1
                    tsOut.SkipLine()
                Loop
                tsOut.Close()
                tsOut = Nothing

                tsOut = oFs.OpenTextFile(sFilenameOut, 1, False, 0)

                ' Reopens the file and skips to the second-to-last line, so only the last two
                ' lines are checked for the end record; this tolerates one trailing line after it.
                Do Until tsOut.Line >= (nNoOfLines - 1) Or tsOut.AtEndOfStream
                    tsOut.SkipLine()
                Loop

                iLineCounter = 1
                Do While iLineCounter >= 0 And Not tsOut.AtEndOfStream

                    sLine = tsOut.ReadLine

                    If Len(sLine) > 8 Then
                        If Left(sLine, 8) = "NY000089" Then
                            ' Found lineno of last line in file
                            nNoOfLines = nNoOfLines - iLineCounter
                            bAppendFile = True
                            Exit Do
                        End If
                    End If
                    iLineCounter = iLineCounter - 1
                Loop

                tsOut.Close()
                tsOut = Nothing

                ' Without an end record the existing file is left as it was and nothing is
                ' written.
                If Not bAppendFile Then
                    MsgBox("The existing file is not a BBS-file")
                    Return False
                Else
                    ' Rename current file and then re-create it during processing of batches, before
                    ' finally deleting the temporary file
                    oFs.CopyFile(sFilenameOut, sTempFile, True)
                    oFs.DeleteFile(sFilenameOut)
                    tsIn = oFs.OpenTextFile(sTempFile, 1, False, 0)
                    ' Recreated in ASCII, with overwriting allowed.
                    tsTemp = oFs.CreateTextFile(sFilenameOut, True, False)

                    Do Until tsIn.Line > (nNoOfLines - 1)
                        sLine = tsIn.ReadLine
                        tsTemp.WriteLine(sLine)
                    Loop

                    ' Then read & save (and later rewrite) recordinfo in last record in file
                    sLine = tsIn.ReadLine

                    ' Initialize by using last record in file:
                    nFileNoTransactions = Val(Mid(sLine, 9, 8))
                    nFileNoRecords = Val(Mid(sLine, 17, 8)) - 1 ' Remove last record (FileEnd)
                    ' These positions are the ones Wr_AvtalegiroFileEnd writes, so the totals
                    ' carry on across appends. No file start record is added in this case, because
                    ' bFileExists stays True.
                    nFileSumAmount = Val(Mid(sLine, 25, 17))

                    tsIn.Close()
                    tsIn = Nothing
                    tsTemp.Close()
                    tsTemp = Nothing
                    oFs.DeleteFile(sTempFile)

                End If
            End If

            ' Mode 8 appends and creates the file if it is absent. For an existing file, writing
            ' continues right after the copied lines.
            tsOut = oFs.OpenTextFile(sFilenameOut, 8, True, 0)

            For Each oBabelFile In oBabelFiles
                ' First pass: a BabelFile takes part only if at least one of its payments matches
                ' the format and client, is not yet exported and has PayCode 670.
                bOKToExportBatch = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID And oPayment.Exported = False Then
                            If oPayment.PayCode = "670" Then
                                If Not bMultiFiles Then
                                    bOKToExportBatch = True
                                Else
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bOKToExportBatch = True
                                            End If
                                        Else
                                            bOKToExportBatch = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' Stops at the first qualifying payment.
                        If bOKToExportBatch Then
                            Exit For
                        End If
                    Next oPayment
                    If bOKToExportBatch Then
                        Exit For
                    End If
                Next oBatch

                If bOKToExportBatch Then

                    ' The file start record is written once, before the first exported batch, and
                    ' only for a new file.
                    If Not bFileExists And Not bWriteFileStart Then
                        bWriteFileStart = True
                        ' write file start
                        sLine = Wr_AvtalegiroFileStart(oBabelFile, sAdditionalID)
                        tsOut.WriteLine(sLine)
                    End If

                    nTransactionNo = 0
                    For Each oBatch In oBabelFile.Batches

                        ' Second pass: a batch is written if any of its payments matches the
                        ' format and client. Exported and PayCode are not tested here or in the
                        ' payment filter below.
                        bOKToExportBatchInFile = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bOKToExportBatchInFile = True
                                Else
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bOKToExportBatchInFile = True
                                            End If
                                        Else
                                            bOKToExportBatchInFile = True
                                        End If
                                    End If
                                End If
                            End If
                            If bOKToExportBatchInFile Then
                                Exit For
                            End If
                        Next oPayment

                        If bOKToExportBatchInFile Then

                            ' Transaction numbers restart at 1 in each batch and count invoices,
                            ' not payments.
                            iTransactionNo = 0
                            nTransactionNo = nTransactionNo + 1

                            'Write BatchStart
                            sLine = Wr_AvtalegiroBatchStart(oBatch, sContractNo)
                            tsOut.WriteLine(sLine)

                            nCounter = 0

                            For Each oPayment In oBatch.Payments

                                bOKToExportPayment = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not bMultiFiles Then
                                        bOKToExportPayment = True
                                    Else
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bOKToExportPayment = True
                                                End If
                                            Else
                                                bOKToExportPayment = True
                                            End If
                                        End If
                                    End If
                                End If

                                If bOKToExportPayment Then

                                    nCounter = nCounter + 1

                                    ' Each invoice is one transaction: records 30 and 31 with the
                                    ' same transaction number, followed by its specification
                                    ' lines.
                                    For Each oInvoice In oPayment.Invoices

                                        iTransactionNo = iTransactionNo + 1

                                        sLine = Wr_AvtalegiroPayOne(oPayment, oInvoice, iTransactionNo)
                                        tsOut.WriteLine(sLine)

                                        sLine = Wr_AvtalegiroPayTwo(oPayment, iTransactionNo)
                                        tsOut.WriteLine(sLine)

                                        oPayment.Exported = True

                                        lCounter = 1
                                        nCol = 1
                                        nLine = 1

                                        For Each oFreeText In oInvoice.Freetexts

                                            lCounter = lCounter + 1
                                            sLine = WriteAvtalegiroSpesifikasjon(oPayment, oFreeText, iTransactionNo, nCol, nLine)
                                            tsOut.WriteLine(sLine)

                                            ' Max 21 lines in each column
                                            If nLine = 21 Then
                                                nCol = nCol + 1
                                                nLine = 1
                                            Else
                                                nLine = nLine + 1
                                            End If

                                            ' In max 84 lines
                                            If lCounter > 84 Then
                                                ' lCounter reaches 85 after the 84th line, so at
                                                ' most 84 specification lines (four full columns of
                                                ' 21) are written per invoice; any further free
                                                ' texts are not written.
                                                Exit For
                                            End If

                                        Next oFreeText

                                    Next oInvoice

                                End If
                            Next oPayment

                            ' Write BatchEnd
                            sLine = Wr_AvtalegiroBatchEnd()
                            tsOut.WriteLine(sLine)

                            ' dProductionDate keeps the latest production date among the batches
                            ' written.
                            If StringToDate(oBatch.DATE_Production) > dProductionDate Then
                                dProductionDate = StringToDate(oBatch.DATE_Production)
                            End If

                        End If 'Batch to export

                    Next oBatch
                End If
            Next oBabelFile


            ' After a file start, nFileNoRecords is at least 1, so an end record follows. If it is
            ' still 0, nothing went into a new file, and the empty file created by the append-open
            ' is deleted.
            If nFileNoRecords > 0 Then

                ' write FileEnd:
                sLine = Wr_AvtalegiroFileEnd(dProductionDate)

                tsOut.WriteLine(sLine)

                tsOut.Close()
                tsOut = Nothing

            Else

                tsOut.Close()
                tsOut = Nothing

                oFs.DeleteFile(sFilenameOut)

            End If

            oFs = Nothing

        Catch ex As Exception
            ' Passes on the last payment reached, to help locate the failure.
            Throw New Payment.PaymentException("Function: WriteAvtalegiroFile" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            If Not tsOut Is Nothing Then
                tsOut.Close()
                tsOut = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

        ' Reached only when no exception occurs; the earlier Return False path skips it.
        WriteAvtalegiroFile = True

    End Function
    ''' <summary>
    ''' Builds the NY000010 file start record and restarts the file totals, counting this record as
    ''' the first. Layout: code (1-8), sender ID (9-16) from sAdditionalID if given or else the
    ''' first 8 characters of IDENT_Sender, a 7-character file ID (17-23) and the receiver ID
    ''' (24-31), zero-filled to 80 characters.
    ''' </summary>
    Function Wr_AvtalegiroFileStart(ByVal oBabelFile As BabelFile, ByVal sAdditionalID As String) As String
        Dim sLine As String

        nFileSumAmount = 0
        nFileNoRecords = 1 '13.02.2018 - = 1 because we write a record after the loop
        nFileNoTransactions = 0

        sLine = "NY000010"

        If sAdditionalID <> vbNullString Then
            sLine = sLine & PadLeft(sAdditionalID, 8, "0")
        Else
            sLine = sLine & PadLeft(Mid(oBabelFile.IDENT_Sender, 1, 8), 8, "0")
        End If

        If Len(oBabelFile.File_id) = 0 Then
            ' Without a file ID, seven characters are built from the clock: the last digit of the
            ' month, the two-digit day, the last digit of the hour, the two-digit minute and the
            ' last digit of the second. For example, month 11, day 5, 14:07:38 gives 1054078.
            sLine = sLine & Right(Str(Month(Now)), 1) & Right("0" & Trim(Str(Day(Now))), 2) & Right(CStr(Hour(Now)), 1) & Right("0" & Trim(Str(Minute(Now))), 2) & Right(CStr(Second(Now)), 1)
        Else
            ' IDs shorter than 8 characters are zero-padded to 7; IDs of 8 or more keep their last
            ' 7 characters.
            If Len(oBabelFile.File_id) < 8 Then
                sLine = sLine & PadLeft(Mid(oBabelFile.File_id, 1, 7), 7, "0")
            Else
                sLine = sLine & Right(oBabelFile.File_id, 7)
            End If
        End If

        If Len(oBabelFile.IDENT_Receiver) = 0 Then
            ' A fixed receiver ID is used when none is set.
            sLine = sLine & "00008080"
        Else
            sLine = sLine & PadLeft(Mid(oBabelFile.IDENT_Receiver, 1, 8), 8, "0")
        End If

        sLine = PadLine(sLine, 80, "0")
        Wr_AvtalegiroFileStart = sLine

    End Function
    ''' <summary>
    ''' Builds the NY212130 amount record for one invoice and adds one transaction and two records
    ''' to the batch totals. Two records are counted because Wr_AvtalegiroPayTwo always follows and
    ''' does not count itself. It also widens the batch's first and last payment dates.
    ''' </summary>
    Function Wr_AvtalegiroPayOne(ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal nTransactionNo As Double) As String
        Dim sLine As String

        nBatchSumAmount = nBatchSumAmount + oInvoice.MON_InvoiceAmount
        nBatchNoRecords = nBatchNoRecords + 2
        nBatchNoTransactions = nBatchNoTransactions + 1

        sLine = "NY21" ' TRANS TYPE  (01 - 04)
        sLine = sLine & "21" ' STANDARD CLASS 05 - 06
        sLine = sLine & "30" ' TRANS CODE TYPE 07 - 08

        sLine = sLine & PadLeft(Str(nTransactionNo), 7, "0") ' 09 - 15 TRANSACTION INDEX NO

        ' Takes characters 7-8, 5-6 and 3-4 of DATE_Payment, so a yyyyMMdd value becomes ddMMyy in
        ' positions 16-21.
        sLine = sLine & Right(oPayment.DATE_Payment, 2) & Mid(oPayment.DATE_Payment, 5, 2) & Mid(oPayment.DATE_Payment, 3, 2) '16 - 21 PAYMENTDATE

        '### Because we cannot read IDENT_CUSTOMER without creating subnumber (customer, subcustomer)
        '### We ignore this customer information in the file
        sLine = sLine & New String("0"c, 11) ' KID-Customer

        ' Positions 33-49 hold MON_InvoiceAmount and positions 50-74 hold the KID, right-aligned.
        ' With no KID, the field is blank.
        sLine = sLine & PadLeft(Str(oInvoice.MON_InvoiceAmount), 17, "0") 'AMOUNT

        If Len(Trim(oInvoice.Unique_Id)) > 0 Then
            sLine = sLine & PadLeft(oInvoice.Unique_Id, 25, " ") 'KID
        Else
            sLine = sLine & Space(25) 'KID
        End If

        sLine = PadLine(sLine, 80, "0")
        Wr_AvtalegiroPayOne = sLine

        ' Check for Batch's Lastdate
        If StringToDate(oPayment.DATE_Payment) > dBatchLastDate Then
            dBatchLastDate = StringToDate(oPayment.DATE_Payment)
        End If
        If StringToDate(oPayment.DATE_Payment) < dBatchFirstDate Then
            dBatchFirstDate = StringToDate(oPayment.DATE_Payment)
        End If

    End Function
    ''' <summary>
    ''' Builds the NY212131 record that follows record 30 with the same transaction number. It
    ''' changes no totals, since Wr_AvtalegiroPayOne already counted both records.
    ''' </summary>
    Function Wr_AvtalegiroPayTwo(ByVal oPayment As Payment, ByVal nTransactionNo As Double) As String
        Dim sLine As String

        sLine = "NY21" ' TRANS TYPE  (01 - 04)
        sLine = sLine & "21" ' STANDARD CLASS 05 - 06
        sLine = sLine & "31" ' TRANS CODE TYPE 07 - 08

        sLine = sLine & PadLeft(Str(nTransactionNo), 7, "0") ' 09 - 15 TRANSACTION INDEX NO

        ' E_Name fills positions 16-25 with zero fill on the left. The statement text is cut to 25
        ' characters and space-filled on the right.
        sLine = sLine & PadLeft(oPayment.E_Name, 10, "0") ' 16 - 25

        sLine = sLine & New String("0"c, 25) ' 26 - 50

        sLine = sLine & PadRight(Mid(oPayment.Text_E_Statement, 1, 25), 25, " ") ' 51 - 75

        sLine = PadLine(sLine, 80, "0")
        Wr_AvtalegiroPayTwo = sLine

    End Function
    ''' <summary>
    ''' Builds the NY000089 end record from the file totals, counting itself as one more record. For
    ''' a new file with one batch holding one invoice with three free texts, start 1 + batch 7 + end
    ''' 1 gives 9 records, matching the 9 lines written.
    ''' </summary>
    Function Wr_AvtalegiroFileEnd(ByVal dProductionDate As Date) As String
        Dim sLine As String

        nFileNoRecords = nFileNoRecords + 1
        sLine = "NY000089" 'RecordCode ANVISNING 01-08
        sLine = sLine & PadLeft(Str(nFileNoTransactions), 8, "0")   'NoOfTransactions   09 - 16
        sLine = sLine & PadLeft(Str(nFileNoRecords), 8, "0")   'NoOfRecords    17 - 24
        sLine = sLine & PadLeft(Str(nFileSumAmount), 17, "0")   'Amount          25 - 41

        ' Every batch start resets dBatchFirstDate, so here it is the earliest payment date of the
        ' last batch written. If no batch was written, it is still Date.MinValue and today's date
        ' is used instead.
        If System.DateTime.Compare(dBatchFirstDate, DateSerial(1999, 12, 1)) > 0 Then
            ' Date based on first payment date = duedate
            sLine = sLine & Format(dBatchFirstDate, "ddMMyy")      ' Date          42 - 47
        Else
            sLine = sLine & Format(Now, "ddMMyy")      ' Date          42 - 47
        End If

        sLine = PadLine(sLine, 80, "0")
        Wr_AvtalegiroFileEnd = sLine

    End Function
    ''' <summary>
    ''' Builds the NY210020 batch start record and resets the batch totals. Layout: code (1-8), nine
    ''' zeros (9-17), a 7-character batch ID (18-24) and the first 11 characters of the first
    ''' payment's I_Account (25-35), zero-filled to 80 characters.
    ''' </summary>
    Function Wr_AvtalegiroBatchStart(ByVal oBatch As Batch, ByVal sContractNo As String) As String
        Dim sLine As String

        nBatchSumAmount = 0
        nBatchNoRecords = 1 ' Start with 1 because record 88 (BatchEnd) is part of the batch
        nBatchNoTransactions = 0
        dBatchLastDate = Now.AddDays(-1000) ' Must be smaller than first payment
        dBatchFirstDate = Now.AddDays(1000) ' Must be higher than first payment

        sLine = "NY210020"
        sLine = sLine & New String("0"c, 9)
        If oBatch.Batch_ID = vbNullString Then
            ' When the batch has no ID, this uses the same clock-based seven characters as
            ' Wr_AvtalegiroFileStart.
            sLine = sLine & Right(Str(Month(Now)), 1) & Right("0" & Trim(Str(Day(Now))), 2) & Right(CStr(Hour(Now)), 1) & Right("0" & Trim(Str(Minute(Now))), 2) & Right(CStr(Second(Now)), 1)
        Else
            sLine = sLine & PadLeft(Mid(oBatch.Batch_ID, 1, 7), 7, "0")
        End If

        ' Item(1) is the batch's first payment, whether or not it passed the export filter, so the
        ' batch must contain at least one payment.
        sLine = sLine & PadLeft(Mid(oBatch.Payments.Item(1).I_Account, 1, 11), 11, "0")

        sLine = PadLine(sLine, 80, "0")
        Wr_AvtalegiroBatchStart = sLine

    End Function
    ''' <summary>
    ''' Builds the NY210088 batch end record, counting itself, and adds the batch totals into the
    ''' file totals. For example, one invoice with three free texts gives 1 (start) + 2 + 3 + 1
    ''' (end) = 7 records and 1 transaction.
    ''' </summary>
    Private Function Wr_AvtalegiroBatchEnd() As String
        Dim sLine As String

        nBatchNoRecords = nBatchNoRecords + 1
        nFileSumAmount = nFileSumAmount + nBatchSumAmount
        nFileNoRecords = nFileNoRecords + nBatchNoRecords
        nFileNoTransactions = nFileNoTransactions + nBatchNoTransactions

        sLine = "NY210088"

        sLine = sLine & PadLeft(Str(nBatchNoTransactions), 8, "0")   'NoOfTransactions    09 - 16
        sLine = sLine & PadLeft(Str(nBatchNoRecords), 8, "0")        'NoOfRecords    17 - 24
        sLine = sLine & PadLeft(Str(nBatchSumAmount), 17, "0")       'Amount          25 - 41
        ' First and last payment dates of the batch, as tracked by Wr_AvtalegiroPayOne.
        sLine = sLine & Format(dBatchFirstDate, "ddMMyy")            ' Date          42 - 47
        sLine = sLine & Format(dBatchLastDate, "ddMMyy")             ' Date          48 - 53

        sLine = PadLine(sLine, 80, "0")
        Wr_AvtalegiroBatchEnd = sLine

    End Function
    ''' <summary>
    ''' Builds one NY212149 specification record for a free-text line of the current transaction and
    ''' counts it as a batch record. Position 16 holds 4, positions 17-19 the line number and
    ''' position 20 the column, followed by the text cut or space-filled to 40 characters.
    ''' </summary>
    Function WriteAvtalegiroSpesifikasjon(ByVal oPayment As Payment, ByVal oFreetext As Freetext, ByVal iTransactionNo As Double, ByVal nCol As Long, ByVal nLine As Long) As String
        Dim sLine As String

        nBatchNoRecords = nBatchNoRecords + 1

        sLine = "NY21" ' TRANS TYPE  (01 - 04)
        sLine = sLine & "21" ' STANDARD CLASS 05 - 06
        sLine = sLine & "49" ' TRANS CODE TYPE 07 - 08

        sLine = sLine & PadLeft(Str(iTransactionNo), 7, "0") ' 09 - 15 TRANSACTION INDEX NO

        sLine = sLine & "4" ' Spesifikasjon 16
        ' A Freetext with its own positive Row and Col keeps that position; otherwise the running
        ' nLine and nCol from the caller are used.
        If (oFreetext.Row > 0) And (oFreetext.Col > 0) Then
            sLine = sLine & PadLeft(Str(oFreetext.Row), 3, "0") ' 17 - 19
            sLine = sLine & Trim(Str(oFreetext.Col)) ' 20 -
        Else
            sLine = sLine & PadLeft(Str(nLine), 3, "0") ' 17 - 19
            sLine = sLine & Trim(Str(nCol)) ' 20 -
        End If

        sLine = sLine & Left(oFreetext.Text & New String(CChar(" "), 40), 40)

        sLine = PadLine(sLine, 80, "0")
        WriteAvtalegiroSpesifikasjon = sLine

    End Function

End Module
