' Builds fixed-width BOLS export files and a semicolon-separated QUANERIA variant from the
' payments in a BabelFiles collection, appending to the named output file. WriteBolsFile and
' WriteQUANERIA_BOLSFile each scan every babel file, batch and payment. They pick payments by
' format ID, cancel flag and, in multi-file runs, account and own-reference suffix, and hand each
' one to a record builder. The builders share module-level state: a running sequence number,
' debit, credit and total amounts, and sSpecial, the Special value of the babel file being
' scanned. The BOLS builders must run in the order file start, batch start, payments, batch end,
' file end, because each later record reads the totals and sequence number left by the earlier
' ones.
Option Compare Text
Option Strict Off
Option Explicit On
Module WriteBols
    ''' <summary>
    ''' Holds the record most recently built by a builder, just before it is written; both writers
    ''' share it.
    ''' </summary>
    Dim sLine As String
	
	'********* START PROPERTY SETTINGS ***********************
	
    Private oBatch As Batch
	
	''' <summary>
	''' Sum of the absolute values of negative payment amounts since the last batch start;
	''' WriteBOLSBatchStart resets it and WriteBOLSBatchEnd adds it to nFileDebitAmount.
	''' </summary>
	Private nBatchDebitAmount As Double
	''' <summary>
	''' Sum of zero and positive payment amounts since the last batch start, reset and folded into
	''' the file total the same way as the debit total.
	''' </summary>
	Private nBatchCreditAmount As Double
	''' <summary>
	''' File-level totals, reset by WriteBOLSFileStart and printed in the file end record; they
	''' change only inside WriteBOLSBatchEnd.
	''' </summary>
	Private nFileDebitAmount As Double
	Private nFileCreditAmount As Double
	
    ''' <summary>
    ''' Sum of absolute amounts over QUANERIA payment lines, reset at the start of
    ''' WriteQUANERIA_BOLSFile and printed in the BOLSTOTAL line.
    ''' </summary>
    Private nFileAmount As Double
	
	''' <summary>
	''' Running record counter. In the BOLS layout every record takes the next number, starting at 1
	''' for the file start. In the QUANERIA layout it counts payment lines only and starts from 0.
	''' </summary>
	Private iSequenceNo As Double
	
    '********* END PROPERTY SETTINGS ***********************

	Private sSpecial As String
    ''' <summary>
    ''' Writes one BOLS file. A single file start and batch start come from the first babel file
    ''' that has a qualifying payment, then one payment record for each qualifying payment across
    ''' all babel files and batches, then one batch end and one file end. Returns True on success.
    ''' Any exception is rethrown as a PaymentException. When no payment qualifies, no records are
    ''' written, though the output file is still created if missing.
    ''' </summary>
    Public Function WriteBolsFile(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String, ByRef sAdditionalID As String) As Boolean
        '08.02.06 - Added some remarks

        Dim i As Double
        Dim x As Double
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim sDate As String
        Dim fs As Scripting.FileSystemObject
        Dim a As Scripting.TextStream

        Dim sTmp As String
		
		Dim iSpecialMUHID As Short
		Dim bFoundValidPayment As Boolean
        Dim bFoundValidBatch As Boolean
        Dim bWriteBolsFile As Boolean
		
        Try

            fs = New Scripting.FileSystemObject
            ' Opened in append mode with create set, so an existing file keeps its contents and
            ' the new records follow them.
            a = fs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            ' Must find total amount for all payments,
            ' i.e. only one pass is not enough
            For Each oBabelFile In oBabelFiles
                ' Reset per babel file; this first pass only asks whether the babel file holds at
                ' least one qualifying payment.
                bFoundValidPayment = False
                sSpecial = oBabelFile.Special
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If oPayment.Cancel = False Then
                                If bMultiFiles = False Then
                                    bFoundValidPayment = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        ' In multi-file runs the part of REF_Own after the marker
                                        ' "&?" must equal sOwnRef. For example "AB12&?K7" has
                                        ' length 8 and the marker at 5, so Right takes 8-5-1 = 2
                                        ' characters, giving "K7". Without a marker the part is
                                        ' empty and matches only an empty sOwnRef. Option Compare
                                        ' Text makes the comparison ignore case.
                                        If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                            sTmp = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                        Else
                                            sTmp = ""
                                        End If
                                        If sTmp = sOwnRef Then
                                            bFoundValidPayment = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' Leave both loops at the first hit; one qualifying payment is enough to
                        ' take the whole babel file.
                        If bFoundValidPayment Then
                            Exit For
                        End If
                    Next oPayment
                    If bFoundValidPayment Then
                        Exit For
                    End If
                Next oBatch

                If bFoundValidPayment Then

                    ' Write for each Batch
                    If Not bWriteBolsFile Then
                        ' Guarded by bWriteBolsFile, so the file start and the single batch start
                        ' are written once, from the first qualifying babel file; later babel
                        ' files add only payment records to that same batch.
                        sLine = WriteBOLSFileStart(oBabelFile)
                        a.WriteLine(sLine)
                        bWriteBolsFile = True
                        ' The batch start record uses the first batch of this babel file, even if
                        ' that batch has no qualifying payment itself.
                        sLine = WriteBOLSBatchStart(oBabelFile.Batches.Item(1))
                        a.WriteLine(sLine)

                        If Format(Date.Today, "yyyyMMdd").Substring(0, 8) = "20190612" Then
                            i = "KOKO"
                        End If

                    End If

                    i = 0
                    For Each oBatch In oBabelFile.Batches
                        ' Second pass, per batch: the batch is taken if any payment in it passes
                        ' the same tests as in the first pass.
                        bFoundValidBatch = False
                        ' Find out if this batch should be exported
                        ' according
                        ' to the client
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If oPayment.Cancel = False Then
                                    If bMultiFiles = False Then
                                        bFoundValidBatch = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                sTmp = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                            Else
                                                sTmp = ""
                                            End If
                                            If sTmp = sOwnRef Then
                                                bFoundValidBatch = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            If bFoundValidBatch Then
                                Exit For
                            End If
                        Next oPayment

                        If bFoundValidBatch Then
                            i = i + 1

                            x = 0

                            For Each oPayment In oBatch.Payments
                                ' Third pass decides each payment on its own; only qualifying
                                ' payments produce a record.
                                bFoundValidPayment = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If oPayment.Cancel = False Then
                                        If bMultiFiles = False Then
                                            bFoundValidPayment = True
                                        Else
                                            If oPayment.I_Account = sI_Account Then
                                                If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                    sTmp = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                Else
                                                    sTmp = ""
                                                End If
                                                If sTmp = sOwnRef Then
                                                    bFoundValidPayment = True
                                                End If
                                            End If
                                        End If
                                    Else
                                        ' A payment routed to this format but cancelled is marked
                                        ' exported without a record being written.
                                        oPayment.Exported = True
                                    End If
                                End If

                                If bFoundValidPayment Then
                                    x = x + 1
                                    ' Each payment record takes the next sequence number and adds
                                    ' its amount to the batch totals inside WriteBOLSPayment.
                                    sLine = WriteBOLSPayment(oPayment)
                                    a.WriteLine(sLine)
                                    oPayment.Exported = True
                                End If

                            Next oPayment
                        End If
                    Next oBatch
                End If

            Next oBabelFile

            ' ---- batch end
            If bWriteBolsFile Then
            ' The batch end folds the batch totals into the file totals, so it has to come before
            ' the file end record.
            sLine = WriteBOLSBatchEnd()
            a.WriteLine(sLine)

            ' End file
            sLine = WriteBOLSFileEnd()
            ' -----------------------
            ' Changed 29.10.02
            ' Changes made:
            ' Wrote LF together with all other records in the file for first file,
            '   but not for last file in the file for BOLSGIROFILE
            ' Not OK to change code until we have tested behaviour with
            ' the customer

            If oBabelFiles.Item(1).Special = "SGBOLS" Then
                ' The test reads the Special of the first babel file in the collection, not
                ' sSpecial. For SGBOLS the file end record gets no trailing line break; other
                ' variants get one.
                a.Write((sLine))
            Else
                a.WriteLine(sLine)
            End If
            ' ------------------------
            End If

            WriteBolsFile = True

        Catch exCall As Exception
            ' The message carries the output file name. oPayment is whichever payment a loop last
            ' assigned and may be Nothing if the failure came before any payment was read.
            Throw New valdeNia.Payment.PaymentException("Function: WriteBolsFile" & vbCrLf & exCall.Message, exCall, oPayment, "", sFilenameOut)

        Finally
            ' Runs after both success and failure, so the stream is closed on either path.
            If Not a Is Nothing Then
                a.Close()
                a = Nothing
            End If

            If Not fs Is Nothing Then
                fs = Nothing
            End If

        End Try
    End Function
    ''' <summary>
    ''' Builds the file start record and resets the file totals and the sequence number to 1, so it
    ''' must run before any other BOLS builder. Layout: "11", the sequence number padded to six with
    ''' zeros, "FACTOR", "000000", the production date, "010", then the production date again for
    ''' SGBOLS or six zeros otherwise, six more zeros, and the whole line is padded to 60 with "0"
    ''' by PadLine.
    ''' </summary>
    Public Function WriteBOLSFileStart(ByRef oBabelFile As BabelFile) As String
        'Returns a complete FileStart record

        Dim sDateProduction As String

        nFileDebitAmount = 0
        nFileCreditAmount = 0
        iSequenceNo = 1

        WriteBOLSFileStart = "11" & PadLeft(CStr(iSequenceNo), 6, "0")
        If sSpecial = "SGBOLS" Then
            WriteBOLSFileStart = WriteBOLSFileStart & "FACTOR"
        Else
            WriteBOLSFileStart = WriteBOLSFileStart & "FACTOR"
        End If

        WriteBOLSFileStart = WriteBOLSFileStart & "000" & "000"
        sDateProduction = oBabelFile.DATE_Production
        ' Reorders an eight-character yyyyMMdd date into ddMMyy: the last two characters, then
        ' positions 5-6, then positions 3-4.
        WriteBOLSFileStart = WriteBOLSFileStart & Right(sDateProduction, 2) & Mid(sDateProduction, 5, 2) & Mid(sDateProduction, 3, 2)
        WriteBOLSFileStart = WriteBOLSFileStart & "01" & "0"
        If sSpecial = "SGBOLS" Then
            WriteBOLSFileStart = WriteBOLSFileStart & Right(sDateProduction, 2) & Mid(sDateProduction, 5, 2) & Mid(sDateProduction, 3, 2)
        Else
            WriteBOLSFileStart = WriteBOLSFileStart & "000000"
        End If
        WriteBOLSFileStart = WriteBOLSFileStart & "000000"
        WriteBOLSFileStart = PadLine(WriteBOLSFileStart, 60, "0")

    End Function
    ''' <summary>
    ''' Starts a batch: resets the batch totals and takes the next sequence number, which is 2 right
    ''' after the file start. The four-character branch field is the fixed "8601" for SGBOLS.
    ''' Otherwise it is the first four characters of I_Branch padded left with zeros, or, when
    ''' I_Branch is empty, the profile's AdditionalNo padded right with zeros to four.
    ''' </summary>
    Public Function WriteBOLSBatchStart(ByRef oBatch As Batch) As String
        nBatchDebitAmount = 0
        nBatchCreditAmount = 0

        iSequenceNo = iSequenceNo + 1
        WriteBOLSBatchStart = "13" & PadLeft(CStr(iSequenceNo), 6, "0")
        If sSpecial = "SGBOLS" Then
            WriteBOLSBatchStart = WriteBOLSBatchStart & "8601"
        Else
            If Not EmptyString(oBatch.I_Branch) Then
                WriteBOLSBatchStart = WriteBOLSBatchStart & PadLeft(Left(oBatch.I_Branch, 4), 4, "0")
            Else
                WriteBOLSBatchStart = WriteBOLSBatchStart & PadRight(oBatch.VB_Profile.AdditionalNo, 4, "0")
            End If
        End If
        WriteBOLSBatchStart = PadLine(WriteBOLSBatchStart & "00" & "000", 60, "0")

    End Function
    ''' <summary>
    ''' Payment record: "15", the sequence number, E_Account padded left with zeros to 11, the
    ''' amount padded to 11, "000", the payment date as ddMMyy, 21 zeros, and the whole line padded
    ''' to 60. SGBOLS writes the amount with CStr; other variants pass it through
    ''' TranslateToSignedAmount first.
    ''' </summary>
    Public Function WriteBOLSPayment(ByRef oPayment As Payment) As String
        Dim sDatePayment As String

        iSequenceNo = iSequenceNo + 1
        WriteBOLSPayment = "15" & PadLeft(CStr(iSequenceNo), 6, "0")
        WriteBOLSPayment = WriteBOLSPayment & PadLeft(oPayment.E_Account, 11, "0")
        If sSpecial = "SGBOLS" Then
            WriteBOLSPayment = WriteBOLSPayment & PadLeft(CStr(oPayment.MON_InvoiceAmount), 11, "0")
        Else
            WriteBOLSPayment = WriteBOLSPayment & PadLeft(TranslateToSignedAmount(oPayment.MON_InvoiceAmount, ""), 11, "0")
        End If
        WriteBOLSPayment = WriteBOLSPayment & "000"
        sDatePayment = oPayment.DATE_Payment
        WriteBOLSPayment = WriteBOLSPayment & Right(sDatePayment, 2) & Mid(sDatePayment, 5, 2) & Mid(sDatePayment, 3, 2)
        ' Til instsjonsnr
        WriteBOLSPayment = WriteBOLSPayment & New String("0", 11)
        ' Til kontonr
        WriteBOLSPayment = WriteBOLSPayment & New String("0", 9)
        ' sporingsblanketten
        WriteBOLSPayment = WriteBOLSPayment & "0"

        ' Negative amounts count as debits by absolute value, and zero or positive amounts count
        ' as credits; for example, amounts -500 and 300 give debit 500 and credit 300.
        If oPayment.MON_InvoiceAmount < 0 Then
            nBatchDebitAmount = nBatchDebitAmount + Math.Abs(oPayment.MON_InvoiceAmount)
        Else
            nBatchCreditAmount = nBatchCreditAmount + oPayment.MON_InvoiceAmount
        End If
        WriteBOLSPayment = PadLine(WriteBOLSPayment, 60, "0")

    End Function
    ''' <summary>
    ''' Each call adds the current batch totals to the file totals, so it must run exactly once per
    ''' batch. With two payments the sequence runs 1 file start, 2 batch start, 3 and 4 payments, 5
    ''' batch end, 6 file end.
    ''' </summary>
    Public Function WriteBOLSBatchEnd() As String


        nFileDebitAmount = nFileDebitAmount + nBatchDebitAmount
        nFileCreditAmount = nFileCreditAmount + nBatchCreditAmount

        iSequenceNo = iSequenceNo + 1
        WriteBOLSBatchEnd = "17" & PadLeft(CStr(iSequenceNo), 6, "0")
        If sSpecial = "SGBOLS" Then
            ' Two 13-character amount fields follow, debit first and then credit.
            WriteBOLSBatchEnd = WriteBOLSBatchEnd & PadLeft(CStr(nBatchDebitAmount), 13, "0")
            WriteBOLSBatchEnd = WriteBOLSBatchEnd & PadLeft(CStr(nBatchCreditAmount), 13, "0")
        Else
            WriteBOLSBatchEnd = WriteBOLSBatchEnd & PadLeft(TranslateToSignedAmount(nBatchDebitAmount, ""), 13, "0")
            WriteBOLSBatchEnd = WriteBOLSBatchEnd & PadLeft(TranslateToSignedAmount(nBatchCreditAmount, ""), 13, "0")
        End If
        WriteBOLSBatchEnd = PadLine(WriteBOLSBatchEnd, 60, "0")

    End Function
    ''' <summary>
    ''' File end record with the file debit and credit totals; it sees only amounts already folded
    ''' in by WriteBOLSBatchEnd.
    ''' </summary>
    Public Function WriteBOLSFileEnd() As String

        iSequenceNo = iSequenceNo + 1
        WriteBOLSFileEnd = "19" & PadLeft(CStr(iSequenceNo), 6, "0")
        If sSpecial = "SGBOLS" Then
            WriteBOLSFileEnd = WriteBOLSFileEnd & PadLeft(CStr(nFileDebitAmount), 13, "0")
            WriteBOLSFileEnd = WriteBOLSFileEnd & PadLeft(CStr(nFileCreditAmount), 13, "0")
        Else
            WriteBOLSFileEnd = WriteBOLSFileEnd & PadLeft(TranslateToSignedAmount(nFileDebitAmount, ""), 13, "0")
            WriteBOLSFileEnd = WriteBOLSFileEnd & PadLeft(TranslateToSignedAmount(nFileCreditAmount, ""), 13, "0")
        End If
        WriteBOLSFileEnd = PadLine(WriteBOLSFileEnd, 60, "0")

    End Function
    ''' <summary>
    ''' Writes a semicolon-separated export with the same selection rules as WriteBolsFile but no
    ''' header records: one line per qualifying payment, followed by a BOLSTOTAL line. On error the
    ''' handler closes the stream and raises error 15022, with the LRS text followed by the original
    ''' description.
    ''' </summary>
    Public Function WriteQUANERIA_BOLSFile(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String, ByRef sAdditionalID As String) As Boolean
        Dim i As Double
        Dim x As Double
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim fs As New Scripting.FileSystemObject
        Dim a As Scripting.TextStream
        Dim sTmp As String
        Dim bFoundValidPayment As Boolean
        Dim bFoundValidBatch As Boolean
        Dim bBatchHeaderWritten As Boolean

        ' Reset here because this layout has no start record to do it; both values end up in the
        ' BOLSTOTAL line.
        iSequenceNo = 0
        nFileAmount = 0

        On Error GoTo errWriteQUANERIA_BOLSExport

        fs = New Scripting.FileSystemObject
        a = fs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)


        For Each oBabelFile In oBabelFiles
            bFoundValidPayment = False
            sSpecial = oBabelFile.Special
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                        If oPayment.Cancel = False Then
                            If bMultiFiles = False Then
                                bFoundValidPayment = True
                            Else
                                If oPayment.I_Account = sI_Account Then
                                    If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                        sTmp = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                    Else
                                        sTmp = ""
                                    End If

                                    If sTmp = sOwnRef Then
                                        bFoundValidPayment = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If bFoundValidPayment Then
                        Exit For
                    End If
                Next oPayment

            Next oBatch
            ' Write for each Batch
            If bFoundValidPayment Then
                i = 0
                For Each oBatch In oBabelFile.Batches
                    bFoundValidBatch = False
                    ' Find out if this batch should be exported
                    ' according
                    ' to the client
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If oPayment.Cancel = False Then
                                If bMultiFiles = False Then
                                    bFoundValidBatch = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                            sTmp = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                        Else
                                            sTmp = ""
                                        End If
                                        If sTmp = sOwnRef Then
                                            bFoundValidBatch = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        If bFoundValidBatch Then
                            Exit For
                        End If
                    Next oPayment

                    If bFoundValidBatch Then
                        i = i + 1

                        x = 0

                        For Each oPayment In oBatch.Payments
                            bFoundValidPayment = False
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If oPayment.Cancel = False Then
                                    If bMultiFiles = False Then
                                        bFoundValidPayment = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                sTmp = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                            Else
                                                sTmp = ""
                                            End If
                                            If sTmp = sOwnRef Then
                                                bFoundValidPayment = True
                                            End If
                                        End If
                                    End If
                                Else
                                    ' Cancelled payments routed to this format are marked exported
                                    ' with no line written.
                                    oPayment.Exported = True
                                End If
                            End If

                            If bFoundValidPayment Then
                                x = x + 1
                                sLine = WriteQUANERIA_BOLSPayment(oPayment)
                                a.WriteLine(sLine)
                                oPayment.Exported = True
                            End If

                        Next oPayment
                    End If
                Next oBatch
            End If

        Next oBabelFile

        ' End file
        sLine = WriteQUANERIA_BOLSFileEnd()
        ' The total line is written even when nothing qualified, and then shows a sum and a count
        ' of 0.
        a.WriteLine(sLine)

        ' The normal path closes the stream here, and the error path below repeats the same
        ' cleanup before raising.
        If Not a Is Nothing Then
            a.Close()
            a = Nothing
        End If

        If Not fs Is Nothing Then
            fs = Nothing
        End If
        WriteQUANERIA_BOLSFile = True

        Exit Function

errWriteQUANERIA_BOLSExport:

        If Not a Is Nothing Then
            a.Close()
            a = Nothing
        End If

        If Not fs Is Nothing Then
            fs = Nothing
        End If

        Err.Raise(15022, "WriteQUANERIA_BOLSFile", LRS(15022) & Err.Description)

    End Function
    ''' <summary>
    ''' Status "00" gives BOLS;date;account;signed amount. Any other status gives
    ''' BOLSRETURN;date;date;account;absolute amount;code, with "4010/0010" for positive and
    ''' "3010/0010" for zero or negative amounts. Str formats with a period as the decimal separator
    ''' and a leading space for non-negative values, which LTrim removes.
    ''' </summary>
    Public Function WriteQUANERIA_BOLSPayment(ByRef oPayment As Payment) As String
        Dim sDatePayment As String

        ' Incremented for every line, so the final count equals the number of payment lines
        ' written.
        iSequenceNo = iSequenceNo + 1

        If oPayment.StatusCode = "00" Then
            WriteQUANERIA_BOLSPayment = "BOLS" & ";"
            WriteQUANERIA_BOLSPayment = WriteQUANERIA_BOLSPayment & oPayment.DATE_Payment & ";"
            WriteQUANERIA_BOLSPayment = WriteQUANERIA_BOLSPayment & oPayment.E_Account & ";"
            WriteQUANERIA_BOLSPayment = WriteQUANERIA_BOLSPayment & LTrim(Str(oPayment.MON_InvoiceAmount))
        Else
            ' Return payment
            WriteQUANERIA_BOLSPayment = "BOLSRETURN" & ";"
            WriteQUANERIA_BOLSPayment = WriteQUANERIA_BOLSPayment & oPayment.DATE_Payment & ";"
            WriteQUANERIA_BOLSPayment = WriteQUANERIA_BOLSPayment & oPayment.DATE_Payment & ";"

            WriteQUANERIA_BOLSPayment = WriteQUANERIA_BOLSPayment & oPayment.E_Account & ";"
            WriteQUANERIA_BOLSPayment = WriteQUANERIA_BOLSPayment & LTrim(Str(Math.Abs(oPayment.MON_InvoiceAmount))) & ";"
            If oPayment.MON_InvoiceAmount > 0 Then
                WriteQUANERIA_BOLSPayment = WriteQUANERIA_BOLSPayment & "4010/0010"
            Else
                WriteQUANERIA_BOLSPayment = WriteQUANERIA_BOLSPayment & "3010/0010"
            End If
        End If
        ' Absolute value, so lines for 200 and -150 add 350 to the total.
        nFileAmount = nFileAmount + Math.Abs(oPayment.MON_InvoiceAmount)

    End Function
    ''' <summary>
    ''' Total line: BOLSTOTAL, then the sum of absolute amounts, then the number of payment lines,
    ''' separated by semicolons.
    ''' </summary>
    Public Function WriteQUANERIA_BOLSFileEnd() As String

        WriteQUANERIA_BOLSFileEnd = "BOLSTOTAL" & ";"
        WriteQUANERIA_BOLSFileEnd = WriteQUANERIA_BOLSFileEnd & LTrim(Str(nFileAmount)) & ";"
        WriteQUANERIA_BOLSFileEnd = WriteQUANERIA_BOLSFileEnd & LTrim(Str(iSequenceNo))

    End Function


End Module
