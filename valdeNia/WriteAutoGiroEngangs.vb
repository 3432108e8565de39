' Writes payment orders to a fixed-width text file of 80-character records. The file has a start
' record, then for each batch a start record, two records per invoice and an end record, and
' finally a file end record carrying totals. WriteAutogiroEngangsFile walks BabelFiles, batches,
' payments and invoices and calls the Wr_ builders. Each builder returns one line and, as a side
' effect, updates the module-level batch and file counters. The call order matters: BatchStart
' resets the batch counters, PayOne adds to them, BatchEnd rolls them into the file totals, and
' FileEnd writes those totals. When the target file already exists, its end record is stripped and
' its totals are reloaded, so new batches are appended and the file is closed again with combined
' totals.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.IO
Imports valdeNia.BabelFiles

Module WriteAutoGiroEngangs
	Private sLine As String
	Private i As Double
	Private oBatch As Batch
	''' <summary>
	''' Running totals for the batch being written: reset by Wr_AutogiroEngangsBatchStart, increased
	''' by Wr_AutogiroEngangsPayOne and added into the file totals by Wr_AutogiroEngangsBatchEnd.
	''' </summary>
	Private nBatchNoRecords, nBatchSumAmount, nBatchNoTransactions As Double
	''' <summary>
	''' Latest and earliest payment date in the current batch, printed in the batch end record;
	''' BatchStart seeds them so that the first payment replaces both.
	''' </summary>
	Private dBatchLastDate As Date
	Private dBatchFirstDate As Date
	''' <summary>
	''' File totals for the end record; the record count includes the start and end records and is
	''' set to 1 by FileStart or reloaded from an existing file.
	''' </summary>
	Private nFileNoRecords, nFileSumAmount, nFileNoTransactions As Double

    Public Function WriteAutogiroEngangsFile(ByRef oBabelFiles As BabelFiles, _
    ByRef bMultiFiles As Boolean, _
    ByRef sFilenameOut As String, _
    ByRef iFormat_ID As Short, ByRef sI_Account As String, _
    ByRef sAdditionalID As String, ByRef sClientNo As String) As Object

        Dim oFs As Scripting.FileSystemObject
        Dim oTempFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oReadFile As Scripting.TextStream
        Dim oWriteFile As Scripting.TextStream
        Dim sLine As String
        Dim i, j, k, l As Double
        Dim oBabel As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim nTransactionNo As Double
        Dim bFileStartWritten As Boolean
        Dim bExportedFile As Boolean
        Dim bCorrectFormat As Boolean
        Dim nFileCounter As Double
        Dim sFilename As String
        Dim iPos As Short
        Dim sLine1 As String
        Dim bExportoBabel As Boolean
        Dim bExportoBatch As Boolean
        Dim bx As Boolean
        Dim bPaymentExported As Boolean
        Dim bExportedBatch As Boolean
        Dim bFileStart As Boolean
        ' Latest batch production date seen. It starts at 1 Jan 1990, below the 1 Dec 1999
        ' threshold in Wr_AutogiroEngangsFileEnd, so with no later batch date the end record gets
        ' today's date.
        Dim dProductionDate As Date = DateSerial(CInt("1990"), CInt("01"), CInt("01"))
        ' Stays empty here, so BatchStart takes each contract number from the batch's REF_Own.
        Dim sFileSetting As String = ""

        Try


            ' The module keeps these counters between calls, so values from a previous run must be
            ' cleared first.
            nBatchSumAmount = 0
            nBatchNoRecords = 0
            nBatchNoTransactions = 0
            dBatchLastDate = Nothing
            dBatchFirstDate = Nothing
            nFileSumAmount = 0
            nFileNoRecords = 0
            nFileNoTransactions = 0

            oFs = New Scripting.FileSystemObject
            bFileStartWritten = False
            bFileStart = False

            ' When appending to an existing file, its end record must be removed and its totals
            ' carried over, and no new start record is written.
            If oFs.FileExists(sFilenameOut) Then
                bFileStartWritten = True
                bCorrectFormat = False
                nFileCounter = 0
                oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForReading, False)
                ' The temporary copy goes in the output file's folder; a path without a backslash
                ' gives Left a length of -1 and raises an error, which the Catch rewraps.
                sFilename = VB.Left(sFilenameOut, InStrRev(sFilenameOut, "\") - 1) & "\BBFile.tmp"
                ' This first pass only counts lines, so the end record can then be looked for near
                ' the bottom.
                Do While Not oFile.AtEndOfStream
                    nFileCounter = nFileCounter + 1
                    oFile.SkipLine()
                Loop
                oFile.Close()
                oFile = Nothing

                oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForReading, False)
                ' Stop with line nFileCounter-1 as the next to read, because the end record may be
                ' the last line or the one before it.
                Do While oFile.Line < nFileCounter - 1
                    oFile.SkipLine()
                Loop
                iPos = 1
                Do
                    If oFile.AtEndOfStream Then Exit Do
                    sLine = oFile.ReadLine()
                    If VB.Len(sLine) > 8 Then
                        If VB.Left(sLine, 8) = "NY000089" Then
                            nFileCounter = nFileCounter - iPos
                            bCorrectFormat = True
                            Exit Do
                        End If
                    End If
                    iPos = iPos - 1
                Loop Until iPos < 0
                oFile.Close()

                oFile = Nothing

                If Not bCorrectFormat Then
                    MsgBox("The existing file is not a BBS-file", MsgBoxStyle.OkOnly)
                    WriteAutogiroEngangsFile = False
                    Exit Function
                Else
                    ' Copy the file aside, recreate it and copy back every line before the end
                    ' record, leaving that record out so a new one can be written at the end.
                    oFs.CopyFile(sFilenameOut, sFilename, True)
                    oFs.DeleteFile(sFilenameOut)
                    oReadFile = oFs.OpenTextFile(sFilename, Scripting.IOMode.ForReading, False)
                    oWriteFile = oFs.CreateTextFile(sFilenameOut, True)
                    Do While oReadFile.Line <= nFileCounter - 1
                        sLine = oReadFile.ReadLine
                        oWriteFile.WriteLine(sLine)
                    Loop

                    'Here we must add end_of_batch and end-of-file
                    sLine = oReadFile.ReadLine
                    ' Reload totals from the dropped end record at the positions FileEnd writes
                    ' them: transactions 9-16, records 17-24, sum 25-41. One record is taken off
                    ' because FileEnd adds one for the new end record.
                    nFileNoTransactions = Val(Mid(sLine, 9, 8))
                    nFileNoRecords = Val(Mid(sLine, 17, 8)) - 1
                    nFileSumAmount = Val(Mid(sLine, 25, 17))
                    oReadFile.Close()
                    oReadFile = Nothing
                    oWriteFile.Close()
                    oWriteFile = Nothing
                    oFs.DeleteFile(sFilename)

                End If

            End If
            ' open file
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)

            ' A BabelFile is exported if it holds a payment with the matching output id, not yet
            ' exported, pay code 611 or 612, and, with bMultiFiles, a client number equal to
            ' sClientNo (compared case-insensitively; two empty values are equal).
            For Each oBabel In oBabelFiles
                bExportoBabel = False
                For Each oBatch In oBabel.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If Not oPayment.Exported Then
                                If oPayment.PayCode = "611" Or oPayment.PayCode = "612" Then
                                    If Not bMultiFiles Then
                                        bExportoBabel = True
                                    Else
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bExportoBabel = True
                                                End If
                                            Else
                                                bExportoBabel = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        If bExportoBabel Then
                            Exit For
                        End If
                    Next oPayment
                    If bExportoBabel Then
                        Exit For
                    End If
                Next oBatch
                If bExportoBabel Then
                    ' The start record is written once per run and only for a new file; when
                    ' appending, the existing start record stays and the reloaded counters remain
                    ' in force.
                    If Not bFileStartWritten And Not bFileStart Then
                        bFileStart = True
                        sLine = Wr_AutogiroEngangsFileStart(oBabel, sAdditionalID)
                        oFile.WriteLine((sLine))
                    End If

                    i = 0
                    ' Here a batch is picked, and its payments are written, on output id and
                    ' client number alone.
                    For Each oBatch In oBabel.Batches
                        bExportedBatch = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bExportedBatch = True
                                Else
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bExportedBatch = True
                                            End If
                                        Else
                                            bExportedBatch = True
                                        End If
                                    End If
                                End If
                            End If
                            If bExportedBatch Then
                                Exit For
                            End If
                        Next oPayment

                        If bExportedBatch Then
                            ' j restarts for each batch, so transaction numbers begin at 1 in
                            ' every batch and tie together the two records of each invoice.
                            j = 0      'Transaction no
                            i = i + 1  'Contractno
                            sLine = Wr_AutogiroEngangsBatchStart(oBatch, sFileSetting)
                            oFile.WriteLine((sLine))

                            k = 0
                            For Each oPayment In oBatch.Payments
                                bx = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not bMultiFiles Then
                                        bx = True
                                    Else
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bx = True
                                                End If
                                            Else
                                                bx = True
                                            End If

                                        End If
                                    End If
                                End If

                                If bx Then
                                    k = k + 1
                                    ' Each invoice becomes one transaction of two records sharing
                                    ' number j; a payment without invoices writes nothing and is
                                    ' not marked exported.
                                    For Each oInvoice In oPayment.Invoices

                                        j = j + 1
                                        sLine = Wr_AutogiroEngangsPayOne(oPayment, oInvoice, j)
                                        oFile.WriteLine((sLine))
                                        sLine = Wr_AutogiroEngangsPayTwo(oPayment, j)
                                        oFile.WriteLine((sLine))
                                        ' mark as exported
                                        oPayment.Exported = True

                                    Next oInvoice

                                End If
                            Next oPayment

                            ' BatchEnd must come after the payments, since it moves the finished
                            ' batch counters into the file totals.
                            sLine = Wr_AutogiroEngangsBatchEnd()
                            oFile.WriteLine((sLine))

                            ' Keep the latest production date over all written batches for the
                            ' file end record.
                            If StringToDate(oBatch.DATE_Production) > CDate(dProductionDate) Then
                                dProductionDate = StringToDate(oBatch.DATE_Production)
                            End If

                        End If
                    Next oBatch

                End If
            Next oBabel

            ' nFileNoRecords stays 0 when no start record was written and no file was appended to,
            ' meaning nothing was exported; the empty file just opened is then deleted.
            If nFileNoRecords > 0 Then
                sLine = Wr_AutogiroEngangsFileEnd(dProductionDate)
                oFile.WriteLine((sLine))

                oFile.Close()
                oFile = Nothing
            Else
                oFile.Close()
                oFile = Nothing
                oFs.DeleteFile(sFilenameOut)
            End If

        Catch ex As Exception

            ' The payment being handled when the error occurred is passed on with the output file
            ' name.
            Throw New Payment.PaymentException("Function: WriteAutogiroEngangsFile" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' Closes the file if an error left it open; the normal paths above have already
            ' released it.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Reached after normal completion; the early False return leaves before this line.
        WriteAutogiroEngangsFile = True

    End Function

    ''' <summary>
    ''' Builds the file start record and starts the file counters at one record, the start record
    ''' itself. The layout is NY000010, an 8-digit assignment number, a 7-character shipment number
    ''' and an 8-digit receiver id, then padding to 80.
    ''' </summary>
    Function Wr_AutogiroEngangsFileStart(ByRef oBabelFile As BabelFile, ByRef sAdditionalID As String) As String

        Dim sLine As String

        nFileSumAmount = 0
        nFileNoRecords = 1
        nFileNoTransactions = 0

        sLine = "NY000010"

        ' Oppdragsnr
        If sAdditionalID <> "" Then
            ' sAdditionalID takes precedence; otherwise only the first 8 characters of the sender
            ' ident are used.
            sLine = sLine & vb_Utils.PadLeft(sAdditionalID, 8, "0")
        Else
            sLine = sLine & vb_Utils.PadLeft(Mid(oBabelFile.IDENT_Sender, 1, 8), 8, "0")
        End If


        ' NB: File_Id is now 7 positions wide

        ' Løpenr
        ' ------
        If Len(oBabelFile.File_id) = 0 Then
            ' Seven characters built from the clock. Example: 14 Nov at 15:07:38 gives month 11 →
            ' "1", day "14", hour 15 → "5", minute "07", second 38 → "8", which makes "1145078";
            ' it is shown to the user.
            sLine = sLine & VB.Right(Str(VB.Month(Now)), 1) & VB.Right("0" & Trim(Str(VB.DateAndTime.Day(Now))), 2) & VB.Right(VB.DateAndTime.Hour(Now), 1) & VB.Right("0" & Trim(Str(VB.DateAndTime.Minute(Now))), 2) & VB.Right(VB.DateAndTime.Second(Now), 1)
            MsgBox("Forsendelsesnr." & VB.Right(sLine, 7), MsgBoxStyle.OkOnly, "Autogiro")
        ElseIf Len(oBabelFile.File_id) < 8 Then
            sLine = sLine & vb_Utils.PadLeft(Mid(oBabelFile.File_id, 1, 7), 7, "0")
        Else
            sLine = sLine & (VB.Right(oBabelFile.File_id, 7))
        End If


        If Len(oBabelFile.IDENT_Receiver) = 0 Then
            ' Receiver value used when the file has none.
            sLine = sLine & "00008080"
        Else
            sLine = sLine & vb_Utils.PadLeft(Mid(oBabelFile.IDENT_Receiver, 1, 8), 8, "0")
        End If
        Return PadLine(sLine, 80, "0")


    End Function
    ''' <summary>
    ''' Builds the type 30 record of a transaction and adds the invoice amount, two records and one
    ''' transaction to the batch totals, because every transaction is followed by its
    ''' Wr_AutogiroEngangsPayTwo record.
    ''' </summary>
    Function Wr_AutogiroEngangsPayOne(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef nTransactionNo As Double) As String

        Dim ssLine As String

        nBatchSumAmount = nBatchSumAmount + oInvoice.MON_InvoiceAmount
        nBatchNoRecords += 2
        nBatchNoTransactions = nBatchNoTransactions + 1


        ssLine = "NY02"
        ssLine = ssLine & "02"
        ssLine = ssLine & "30"

        ssLine = ssLine & vb_Utils.PadLeft(Str(nTransactionNo), 7, "0")

        'Changed 11.03.2013 - if date ahead more than 1 year...
        If StringToDate(oPayment.DATE_Payment) > Now Then
            If StringToDate(oPayment.DATE_Payment) > Date.FromOADate(Now.ToOADate + 393) Then
                oPayment.DATE_Payment = DateToString(Date.FromOADate(Now.ToOADate + 393))
            End If
            ssLine = ssLine & VB6.Format(StringToDate(oPayment.DATE_Payment), "ddmmyy")
        Else
            ssLine = ssLine & VB6.Format(Now, "ddmmyy")
            oPayment.DATE_Payment = DateToString(Now)
        End If
        ' E_Account is appended without padding, so the position of every later field shifts with
        ' its length.
        ssLine = ssLine & oPayment.E_Account

        ssLine = ssLine & vb_Utils.PadLeft(Str(oInvoice.MON_InvoiceAmount), 17, "0")

        ' dd 45 - 69 : Kid
        If Len(Trim$(oInvoice.Unique_Id)) > 0 Then
            ssLine = ssLine & vb_Utils.PadLeft(oInvoice.Unique_Id, 25, " ")
        Else
            ssLine = ssLine & Space(25) 'no Unique_Id

        End If

        ssLine = PadLine(ssLine, 80, "0")

        ' Widen the batch date range with the possibly adjusted date; the sentinels from
        ' BatchStart make the first payment set both ends.
        If StringToDate(oPayment.DATE_Payment) > dBatchLastDate Then dBatchLastDate = StringToDate(oPayment.DATE_Payment)
        If StringToDate(oPayment.DATE_Payment) < dBatchFirstDate Then dBatchFirstDate = StringToDate(oPayment.DATE_Payment)
        Return ssLine

    End Function

    ''' <summary>
    ''' Builds the type 31 record with the same transaction number; it changes no counters because
    ''' PayOne already counted both records. The name is zero-padded to 10 characters; the own
    ''' reference and statement text are cut to 25 and padded with spaces.
    ''' </summary>
    Function Wr_AutogiroEngangsPayTwo(ByRef oPayment As Payment, ByRef nTransactionNo As Double) As String

        Dim sLine As String

        sLine = "NY02"
        sLine = sLine & "02"
        sLine = sLine & "31"

        sLine = sLine & vb_Utils.PadLeft(Str(nTransactionNo), 7, "0")
        sLine = sLine & vb_Utils.PadLeft(oPayment.E_Name, 10, "0")
        sLine = sLine & PadRight(Mid$(oPayment.REF_Own, 1, 25), 25, " ")
        sLine = sLine & PadRight(Mid$(oPayment.Text_E_Statement, 1, 25), 25, " ")

        Return PadLine(sLine, 80, "0")

    End Function
    ''' <summary>
    ''' Adds one record for itself before writing the totals. Example: a start record, one batch
    ''' with 3 invoices (1 + 6 + 1 = 8 records) and this end record give 10.
    ''' </summary>
    Function Wr_AutogiroEngangsFileEnd(ByRef dProductionDate As Date) As String

        Dim sLine As String

        nFileNoRecords = nFileNoRecords + 1

        sLine = "NY000089"

        sLine = sLine & vb_Utils.PadLeft(Str(nFileNoTransactions), 8, "0")

        ' 190226 removed + 1 from No of records before writing
        sLine = sLine & vb_Utils.PadLeft(Str(nFileNoRecords), 8, "0")

        sLine = sLine & vb_Utils.PadLeft(Str(nFileSumAmount), 17, "0")
        ' Production dates up to 1 Dec 1999, including the 1990 starting value from the caller,
        ' are replaced by today's date.
        If dProductionDate > DateSerial(1999, 12, 1) Then  '99 but not 1899
            sLine = sLine & VB6.Format(dProductionDate, "DDMMYY")
        Else
            sLine = sLine & VB6.Format(Now, "ddmmyy")
        End If

        Return PadLine(sLine, 80, "0")


    End Function

    ''' <summary>
    ''' Resets the batch counters with one record for this start record. It seeds the last date 1000
    ''' days back and the first date 1000 days ahead, so the first PayOne date replaces both.
    ''' </summary>
    Function Wr_AutogiroEngangsBatchStart(ByRef oBatch As Batch, ByRef sContractNo As String) As String

        Dim sLine As String

        nBatchSumAmount = 0
        nBatchNoRecords = 1
        nBatchNoTransactions = 0
        dBatchLastDate = Date.FromOADate(Now.ToOADate - 1000)
        dBatchFirstDate = Date.FromOADate(Now.ToOADate + 1000)

        sLine = "NY020020"

        ' avtalenr
        If sContractNo <> "" Then
            ' The contract number is zero-padded to 9 characters, from sContractNo when given,
            ' otherwise from the batch's REF_Own.
            sLine = sLine & vb_Utils.PadLeft(sContractNo, 9, "0")
        Else
            sLine = sLine & vb_Utils.PadLeft(oBatch.REF_Own, 9, "0")
        End If

        If oBatch.Batch_ID = "" Then

            ' Without a batch id, the same clock-based 7 characters as in the file start record
            ' are used.
            sLine = sLine & VB.Right(Str(VB.Month(Now)), 1) & VB.Right("0" & Trim(Str(VB.DateAndTime.Day(Now))), 2) & VB.Right(VB.DateAndTime.Hour(Now), 1) & VB.Right("0" & Trim(Str(VB.DateAndTime.Minute(Now))), 2) & VB.Right(VB.DateAndTime.Second(Now), 1)
        Else
            sLine = sLine & vb_Utils.PadLeft(Mid(oBatch.Batch_ID, 1, 7), 7, "0")
        End If

        ' Item(1) is safe to read because the caller starts a batch only after finding a matching
        ' payment in it.
        sLine = sLine & vb_Utils.PadLeft(Mid(oBatch.Payments.Item(1).I_Account, 1, 11), 11, "0")

        Return PadLine(sLine, 80, "0")

    End Function
    ''' <summary>
    ''' Adds one record for itself and rolls the batch totals into the file totals. Example: 3
    ''' invoices give 3 transactions and 1 + 6 + 1 = 8 records. If no invoice was written, the
    ''' seeded sentinel dates are printed.
    ''' </summary>
    Private Function Wr_AutogiroEngangsBatchEnd() As String

        Dim sLine As String

        nBatchNoRecords += 1
        nFileSumAmount = nFileSumAmount + nBatchSumAmount
        nFileNoRecords = nFileNoRecords + nBatchNoRecords
        nFileNoTransactions = nFileNoTransactions + nBatchNoTransactions

        sLine = "NY020088"
        sLine = sLine & vb_Utils.PadLeft(Str(nBatchNoTransactions), 8, "0")
        sLine = sLine & vb_Utils.PadLeft(Str(nBatchNoRecords), 8, "0")
        sLine = sLine & vb_Utils.PadLeft(Str(nBatchSumAmount), 17, "0")
        sLine = sLine & VB6.Format(dBatchFirstDate, "ddmmyy") ' FromDate
        sLine = sLine & VB6.Format(dBatchLastDate, "ddmmyy") ' ToDate

        Return (PadLine(sLine, 80, "0"))

    End Function

End Module
