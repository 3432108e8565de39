' Exports unexported, uncancelled payments for one output format into a comma-separated text file
' with one FH header line, one TR line per invoice and one FT trailer line. WriteJPMorgan_Norway
' walks BabelFiles, batches, payments and invoices and picks what belongs to this export. It calls
' the header, transaction and trailer builders in that order. The builders share module-level
' counters for records, transactions and the amount sum: the header resets them, each transaction
' record adds to them and the trailer reads them. Option Compare Text makes the = and InStr string
' tests in this module case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports Scripting

Module WriteJPMorgan
    Dim sLine As String
    Dim oBatch As valdeNia.Batch
    Dim sPayNumber, sHeaderAccount As String
    ''' <summary>
    ''' Signed running total of invoice amounts since the last header; the trailer writes its
    ''' absolute value.
    ''' </summary>
    Dim nFileSumAmount As Double = 0
    ''' <summary>
    ''' Counts lines written. The header sets it to 1, each transaction adds 1 and the trailer adds
    ''' 1 for itself, so a header plus three transactions gives 5.
    ''' </summary>
    Dim nFileNoRecords As Double = 0
    ''' <summary>
    ''' Counts TR lines only; the header resets it to 0.
    ''' </summary>
    Dim nFileNoTransactions As Double = 0
    ''' <summary>
    ''' Ensures the header is written once per call, even when several BabelFiles contribute
    ''' payments.
    ''' </summary>
    Dim bFileStartWritten As Boolean = False

    ''' <summary>
    ''' Returns True when the export finishes; any failure is rethrown as a PaymentException
    ''' instead. iFormat_ID always filters payments, while sClientNo and sOwnRef filter them only
    ''' when bMultiFiles is True.
    ''' </summary>
    Public Function WriteJPMorgan_Norway(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sCompanyID As String, ByRef sClientNo As String, ByRef sOwnRef As String) As Boolean
        Dim oFs As Scripting.FileSystemObject = New Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext
        Dim nNoOfBabelFiles As Double
        Dim nNoOfBatchesInThisFile, nNoOfPaymentsInThisFile, nNoOfInvoicesInThisFile As Double
        Dim bFileFromBank As Boolean
        Dim sDummy As String
        Dim bExportoBabel, bExportoBatch, bExportoPayment As Boolean

        Try

            ' Reset here so that a trailer is written only if this call wrote a header; the header
            ' itself resets the other counters.
            nFileNoRecords = 0
            bFileStartWritten = False

            ' Opens in append mode and creates the file if it is missing, so new lines follow any
            ' existing content.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            ' Then we must find out if a payment is for this format at all !!!!!

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.Cancel = False And oPayment.Exported = False Then
                            Exit For
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile


            For Each oBabelFile In oBabelFiles

                bExportoBabel = False

                ' Only files with status 00 that did not come from the bank, or files with status
                ' 02, are scanned for payments to write; every other file goes to the Else branch.
                If ((oBabelFile.StatusCode = "00" And oBabelFile.FileFromBank = False) Or oBabelFile.StatusCode = "02") Then
                    ' Export from imported batches only
                    ' Must check if any payments for various reasons shall not be exported
                    ' 1. Wrong client (when export from one og more clients)
                    ' 2. Ref_Own used as multifilename (Export to multiple files)

                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments

                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If oPayment.Exported = False Then
                                    If oPayment.Cancel = False Then
                                        If bMultiFiles = False Then
                                            bExportoBabel = True
                                        Else
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                ' Have to use correct sOwnRef too
                                                If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                    ' Keeps the text after the first "&?" marker. For
                                                    ' REF_Own "ABC&?X1", InStr gives 4 and Right keeps
                                                    ' 7-4-1 = 2 characters, "X1". Without the marker
                                                    ' sDummy is empty, so only an empty sOwnRef matches.
                                                    sDummy = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                Else
                                                    sDummy = ""
                                                End If
                                                If sDummy = sOwnRef Then
                                                    bExportoBabel = True
                                                End If
                                            End If
                                        End If
                                    Else
                                        ' Canceled
                                    End If
                                End If
                            End If
                            ' Stops at the first eligible payment, since one is enough to require
                            ' the header. The test after Next repeats this to leave the batch loop
                            ' too, because Exit For only leaves the inner loop.
                            If bExportoBabel Then Exit For
                        Next oPayment
                        If bExportoBabel Then Exit For
                    Next
                Else
                    ' Export from manually made payments
                    ' Set Exported = True for ALL payments in this file at once
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            ' Marking these Exported now means the batch loop below finds nothing
                            ' eligible in this file and writes no lines for it.
                            oPayment.Exported = True
                        Next oPayment
                    Next oBatch
                End If

                ' The batch loop uses the same eligibility test, so the header is always on file
                ' before any TR line that follows it.
                If bExportoBabel Then
                    ' Write filerecord
                    If bFileStartWritten = False Then
                        sLine = WriteJPMorganFileHeader(sCompanyID)
                        oFile.WriteLine(sLine)
                    End If
                    bFileStartWritten = True
                End If

                nNoOfBatchesInThisFile = 0
                For Each oBatch In oBabelFile.Batches

                    bExportoBatch = False

                    ' Repeats the eligibility test for each batch, so a batch without any eligible
                    ' payment is skipped entirely.
                    For Each oPayment In oBatch.Payments
                        ' Must check if any payments for various reasons shall not be exported
                        ' 1. Wrong client (when export from one og more clients)
                        ' 2. Ref_Own used as multifilename (Export to multiple files)
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If oPayment.Exported = False Then
                                If oPayment.Cancel = False Then
                                    If bMultiFiles = False Then
                                        bExportoBatch = True
                                    Else
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            ' Have to us correct sOwnRef too
                                            If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                sDummy = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                            Else
                                                sDummy = ""
                                            End If
                                            If sDummy = sOwnRef Then
                                                bExportoBatch = True
                                            End If
                                        End If
                                    End If
                                Else
                                    ' Canceled
                                End If
                            End If
                        End If

                        If bExportoBatch Then Exit For
                    Next oPayment
                    If bExportoBatch Then
                        nNoOfBatchesInThisFile = nNoOfBatchesInThisFile + 1
                        ' Reset payment-counter for each batch
                        nNoOfPaymentsInThisFile = 0
                        ' Each payment is tested again because the batch test stopped at the first
                        ' eligible one. Others in the batch may be cancelled, already exported, or
                        ' for another format, client or own reference.
                        For Each oPayment In oBatch.Payments

                            bExportoPayment = False
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If oPayment.Exported = False Then
                                    If oPayment.Cancel = False Then
                                        If bMultiFiles = False Then
                                            bExportoPayment = True
                                        Else
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                ' Have to us correct sOwnRef too
                                                If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                    sDummy = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                Else
                                                    sDummy = ""
                                                End If
                                                If sDummy = sOwnRef Then
                                                    bExportoPayment = True
                                                End If
                                            End If
                                        End If
                                    Else
                                        ' Canceled
                                    End If
                                End If
                            End If
                            If bExportoPayment Then
                                nNoOfPaymentsInThisFile = nNoOfPaymentsInThisFile + 1
                                ' Invoices already marked Exported are skipped but stay flagged.
                                ' Each written invoice becomes one TR line and updates the shared
                                ' counters.
                                For Each oInvoice In oPayment.Invoices
                                    If Not oInvoice.Exported Then
                                        sLine = WriteJPMorganTransactionRecord(oBatch, oPayment, oInvoice)
                                        oFile.WriteLine(sLine)
                                    End If
                                    oInvoice.Exported = True
                                Next oInvoice
                                ' Marking the payment Exported makes later scans in this call and
                                ' in later calls skip it.
                                oPayment.Exported = True
                            Else
                                ' Not to be included in this export
                            End If
                        Next oPayment

                    End If
                Next oBatch
            Next oBabelFile
            ' nFileNoRecords stays 0 unless the header ran, so a call that exported nothing writes
            ' no trailer either.
            If nFileNoRecords > 0 Then
                ' Write footer for file
                sLine = WriteJPMorganFileTrailer()
                oFile.WriteLine(sLine)
            End If

        Catch ex As Exception

            ' oPayment is the last payment the loops reached, or Nothing if the failure came
            ' before any payment loop.
            Throw New Payment.PaymentException("Function: WriteJPMorgan_Norway" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' Runs on success and on failure so the stream opened above is closed in both cases.
            If Not oFile Is Nothing Then
                oFile.Close()
            End If

            oFile = Nothing
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        Return True

    End Function
    ''' <summary>
    ''' Builds the FH line as FH,&lt;company ID&gt;,&lt;today as yyyyMMdd&gt;,&lt;current time as
    ''' HHmmss&gt;,01100. It also zeroes the sum and transaction count and counts itself as record
    ''' 1. It must run before the transaction records of a file, because those records add to the
    ''' values it resets.
    ''' </summary>
    Public Function WriteJPMorganFileHeader(ByVal sCompanyID As String) As String
        ' Dette er ny tekstfil
        nFileSumAmount = 0
        nFileNoRecords = 1
        nFileNoTransactions = 0

        WriteJPMorganFileHeader = "FH,"

        ' Company ID
        WriteJPMorganFileHeader = WriteJPMorganFileHeader & sCompanyID & ","


        ' dato
        WriteJPMorganFileHeader = WriteJPMorganFileHeader & Format(Date.Today, "yyyyMMdd") & ","

        'Time
        WriteJPMorganFileHeader = WriteJPMorganFileHeader & Format(Now, "HHmmss") & ","
        WriteJPMorganFileHeader = WriteJPMorganFileHeader & "01100"

    End Function
    ''' <summary>
    ''' Builds one TR line for one invoice and adds the invoice's signed amount to the running sum
    ''' and 1 to both counters. Each value's column is fixed only by the number of commas before it,
    ''' so adding or removing an appended field shifts every later column.
    ''' </summary>
    Public Function WriteJPMorganTransactionRecord(ByVal oBatch As valdeNia.Batch, ByVal oPayment As valdeNia.Payment, ByVal oInvoice As valdeNia.Invoice) As String

        ' Dette er posteringsposter
        Dim oFreetext As valdeNia.Freetext
        Dim sMessage As String = ""

        nFileSumAmount = nFileSumAmount + oInvoice.MON_InvoiceAmount
        nFileNoRecords = nFileNoRecords + 1
        nFileNoTransactions = nFileNoTransactions + 1

        ' Free texts form the message only when vb_Utils.EmptyString reports Unique_Id as empty;
        ' otherwise the message stays empty, apart from the salary default below.
        If vb_Utils.EmptyString(oInvoice.Unique_Id) Then
            For Each oFreetext In oInvoice.Freetexts
                ' Each text is trimmed and joined with one space. The leading space added before
                ' the first text is removed by the Trim that follows the loop.
                sMessage = sMessage & " " & Trim(oFreetext.Text)
            Next oFreetext
        End If

        sMessage = Trim(sMessage)

        ' Start new recordline
        WriteJPMorganTransactionRecord = "TR,"

        ' Sender account, filtered by CheckForValidCharacters with the listed punctuation allowed
        ' and cut to 16 characters.
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & Left(bb_utils.CheckForValidCharacters(oPayment.E_Account, True, True, False, True, "/-?:().,'+", False, "", False), 16) & ","

        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & oPayment.DATE_Payment & ","

        ' Transaksjonart - NO = Overføring B2C Norge
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & "NO,"

        ' Landkode for utlandssaker. Tomt i ellers
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","

        ' Legg inn Clearingkode og Kontonr hvis tilgjengelig. Hvis ikke, legg det i feltene Clearingkode og Kontonr i feltene Transaktørens kontonr
        If oPayment.E_Account.Length = 11 Then
            ' An 11-character account is split into a 4-character clearing code and the remaining
            ' 7 characters, so 12345678901 gives 1234 and 5678901. Any other length leaves the
            ' clearing field empty and writes the whole account unfiltered.
            WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & oPayment.E_Account.Substring(0, 4) & ","
            WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & oPayment.E_Account.Substring(4, 7) & ","
        Else
            WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
            WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & oPayment.E_Account & ","
        End If

        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","

        ' Str uses a period as the decimal separator and puts a leading space before non-negative
        ' values, which Trim removes. Abs drops the sign, so -250.5 is written as 250.5.
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & Str(Math.Abs(oInvoice.MON_InvoiceAmount)).Trim & ","

        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & "NOK,"

        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & "GIR,"
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & "01,"
        ' PayType S gets the PRL code, and an otherwise empty message becomes Salary.
        If oPayment.PayType = "S" Then
            WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & "PRL,"
            If VB.Len(sMessage) = 0 Then
                sMessage = "Salary"
            End If
        Else
            WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        End If

        ' Kontonr Mottaker
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & oPayment.I_Account & ","

        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","

        ' Receiver name, filtered like the sender account and cut to 70 characters.
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & Left(bb_utils.CheckForValidCharacters(oPayment.E_Name, True, True, False, True, "/-?:().,'+", False, "", False), 70) & ","

        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","

        ' The message is split into 70-character slices: characters 1-70, 71-140, 141-210 and
        ' 211-280. Mid returns an empty string past the end, so a 100-character message fills the
        ' first slice, puts 30 characters in the second and leaves the last two empty. PayCode 301
        ' writes four empty fields here instead.
        If Not oPayment.PayCode = "301" Then
            WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & Left(bb_utils.CheckForValidCharacters(sMessage, True, True, False, True, "/-?:().,'+", False, "", False), 70) & ","
            WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & Mid(bb_utils.CheckForValidCharacters(sMessage, True, True, False, True, "/-?:().,'+", False, "", False), 71, 70) & ","
            WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & Mid(bb_utils.CheckForValidCharacters(sMessage, True, True, False, True, "/-?:().,'+", False, "", False), 141, 70) & ","
            WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & Mid(bb_utils.CheckForValidCharacters(sMessage, True, True, False, True, "/-?:().,'+", False, "", False), 211, 70) & ","
        Else
            WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
            WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
            WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
            WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        End If
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","

        ' A fifth slice, characters 281-350, follows ten empty fields. It sits outside the PayCode
        ' test above, so it is filled for PayCode 301 as well when the message is long enough.
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & Mid(bb_utils.CheckForValidCharacters(sMessage, True, True, False, True, "/-?:().,'+", False, "", False), 281, 70) & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & ","
        ' The trimmed Unique_Id ends the line, with no trailing comma.
        WriteJPMorganTransactionRecord = WriteJPMorganTransactionRecord & Trim(oInvoice.Unique_Id)

    End Function
    ''' <summary>
    ''' Builds the FT line from the shared counters after adding one record for the trailer itself.
    ''' With a header and three transactions it writes 3 transactions and 5 records. Each value goes
    ''' through Str and vb_Utils.PadLeft with zero fill to widths of 10, 10 and 25.
    ''' </summary>
    Public Function WriteJPMorganFileTrailer() As String

        nFileNoRecords = nFileNoRecords + 1

        WriteJPMorganFileTrailer = "FT,"
        WriteJPMorganFileTrailer = WriteJPMorganFileTrailer & vb_Utils.PadLeft(Str(nFileNoTransactions), 10, "0") & ","
        WriteJPMorganFileTrailer = WriteJPMorganFileTrailer & vb_Utils.PadLeft(Str(nFileNoRecords), 10, "0") & ","
        ' The sum is netted by sign before Abs is applied. Invoices of 100 and -30 therefore give
        ' a trailer total of 70, while their TR lines show 100 and 30.
        WriteJPMorganFileTrailer = WriteJPMorganFileTrailer & vb_Utils.PadLeft(Str(Math.Abs(nFileSumAmount)), 25, "0")

    End Function

End Module
