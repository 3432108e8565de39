' Reads several import formats into one batch. Each reader repeatedly adds a Payment to oPayments,
' hands it the shared input (a text stream or worksheet), the profile, the import format and the
' status code, and calls Payment.Import. Import consumes lines starting from sImportLineBuffer and
' returns the next unread line, so that buffer carries the look-ahead line between the batch and
' its payments. A loop ends at end of input or when Import returns empty or "ERROR". The NCL
' reader also checks the report's stated payment count and total against what was imported, and
' some readers ask the user for a debit account on the first pass.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Linq
Imports Microsoft.Office.Interop
Imports Scripting

Partial Public Class Batch

        ''' <summary>
        ''' Walks an Excel worksheet row by row and treats field 7 of the semicolon-joined row as
        ''' the amount. A row with an amount starts a payment. A row without one starts a gap, and
        ''' blank rows in that gap are skipped. The buffer must already hold the first row when this
        ''' is called.
        ''' </summary>
        Private Function ReadCyroraExcelXLS() As String
            Dim oBabel As BabelFile
            Dim lCounter As Long
            Dim oPayment As Payment
            Dim bFileFromBank As Boolean
            Dim lCount As Long
            Dim sDiskID As String
            Dim bLoop As Boolean
            Dim dAmount As Double
            Dim bOK As Boolean
            Dim bUserCancel As Boolean = False
            Dim sAmount As String

            sFormatType = "CyroraExcelXLS"

            ' XNET 07.06.2011
            Do While True

                ' The amount text is cut to at most two digits after the comma, so it is compared
                ' at two decimals. For example "1234,5678" gives InStr = 5 and Left(…, 7) =
                ' "1234,56".
                sAmount = xDelim(sImportLineBuffer, ";", 7, "", "", "")
                sAmount = Left(sAmount, InStr(sAmount, ",") + 2)

                ' A row becomes a payment only when its converted amount is above 0.01. Blank,
                ' zero or negative amounts fall through to the skipping branch instead.
                If ConvertToAmount(sAmount, ".", ",", True, False) > 0.01 Then
                    oPayment = oPayments.Add("")
                    ' The payment is given the worksheet rather than a file stream, so Import
                    ' reads further rows from the same sheet position the batch uses.
                    oPayment.objXLSheet = oXLWSheet
                    oPayment.VB_Profile = oProfile
                    oPayment.ImportFormat = iImportFormat
                    oPayment.StatusCode = sStatusCode
                    sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                    bFileFromBank = True

                    ' An empty or "ERROR" buffer from Import ends the whole sheet. No totals row
                    ' is looked for.
                    If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then
                        Exit Do
                    End If
                Else
                    ' Skip empty lines
                    sImportLineBuffer = ReadRecords.ReadLineFromExcel(oXLWSheet, 17, 99999999)
                    lCounter = 0
                    Do While EmptyString(xDelim(sImportLineBuffer, ";", 1, "", "", "")) And EmptyString(xDelim(sImportLineBuffer, ";", 3, "", "", ""))
                        ' lCounter is reset before each gap, so the limit of 100 covers skipped
                        ' rows per gap, not across the whole sheet.
                        lCounter = lCounter + 1
                        sImportLineBuffer = ReadRecords.ReadLineFromExcel(oXLWSheet, 17, 99999999)
                        ' More than 100 consecutive blank rows are taken as the end of the sheet.
                        ' At 101 skipped rows lCounter is 101, so this inner loop exits and the
                        ' check below ends the outer loop as well.
                        If lCounter > 100 Then
                            Exit Do
                        End If
                    Loop
                    If lCounter > 100 Then
                        Exit Do
                    End If
                End If
            Loop

            ' Batch totals are worked out by AddInvoiceAmountOnBatch only when the run was not
            ' cancelled. Otherwise error 10000 is raised to the caller.
            If Not bUserCancel Then
                bOK = AddInvoiceAmountOnBatch()
            Else
                Err.Raise(10000, "ReadCyroraExcelXLS", "User has cancelled process")
            End If

        End Function
        ''' <summary>
        ''' Reads a text file by creating a payment on every pass without looking at the line first.
        ''' Each step forward depends on Import consuming at least one line.
        ''' </summary>
        Private Function ReadIxvaLio() As String
            Dim oBabel As BabelFile
            Dim lCounter As Long
            Dim oPayment As Payment
            Dim bFileFromBank As Boolean
            Dim bLoop As Boolean
            Dim bOK As Boolean

            sFormatType = "IxvaLio"

            ' XNET 07.06.2011
            Do While True
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)

                bFileFromBank = True
                ' The function's return value is refreshed on every pass, so the caller gets the
                ' last look-ahead line left by Import.
                ReadIxvaLio = sImportLineBuffer

                ' Both conditions are needed to stop. If the stream is at its end but the buffer
                ' still holds a line, one more payment is created to consume it.
                If oFile.AtEndOfStream And (sImportLineBuffer = "" Or sImportLineBuffer = "ERROR") Then
                    Exit Do
                End If
            Loop

            bOK = AddInvoiceAmountOnBatch()

        End Function
        ''' <summary>
        ''' Reads NCL report printouts in one of two layouts chosen by oCargo.Special, "AP-PA026" or
        ''' "NCPHR114". Imported amounts are summed in nUserCancel, and both the sum and the payment
        ''' count are checked against the report's totals lines. When a totals section is found,
        ''' reading stops at the next report header, so the caller can call again for a following
        ''' batch in the same file.
        ''' </summary>
        Private Function ReadNCLFile() As String
            Dim oBabel As BabelFile
            Dim oPayment As Payment
            Dim bFileFromBank As Boolean
            Dim bLoop As Boolean
            Dim lCount As Long
            Dim nUserCancel As Double = 0
            Dim bUserCancel As Boolean
            Dim dAmount As Double
            Dim sDebitAccount As String
            Dim sCustomerName As String
            Dim dImportPaymentDate As Date
            Dim sNewAccount As String

            ' XNET 07.06.2011
            'We will not add up the different opdrags to one batch

            sFormatType = "NCL"

            ' For NCPHR114 the line already in the buffer is the report header. Its characters 11
            ' to 40 give the customer name, and the text after "acct#:" gives the debit account
            ' that every payment in the batch will get.
            If oCargo.Special = "NCPHR114" Then
                sCustomerName = Trim(Mid$(sImportLineBuffer, 11, 30))
                ' Find the debit account
                Dim intPos As Short
                intPos = InStr(1, sImportLineBuffer, "acct#:", CompareMethod.Text)
                If intPos = 0 Then
                    Err.Raise(10999, "ReadNCLFile", "Unable to find a debit account on the report 'NCPHR114'." & vbCrLf & "Last line read:" & vbCrLf & sImportLineBuffer & vbCrLf & "Filename: " & oCargo.FilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates!")
                Else
                    ' The account is the 13 characters after the 6-character marker. If "acct#:"
                    ' starts at position 50, the account is read from position 56.
                    sDebitAccount = Trim$(Mid$(sImportLineBuffer, intPos + 6, 13))
                    ' When CheckAccountNoNOR rejects the account, the user is asked again until a
                    ' valid number is given. Empty input, which InputBox also returns on Cancel,
                    ' sets bUserCancel.
                    If Not CheckAccountNoNOR(Trim$(sDebitAccount)) Then
                        ' Some bastard has put the text "acct#:" on the report - but not given any number
                        ' Let the user give the accountnumber
                        Do
                            sNewAccount = InputBox("Invalid debit account for company: " & sCustomerName & vbCrLf & "Please enter a valid accountnumber.", "Invalid account", sDebitAccount)
                            If Len(sNewAccount) = 0 Then
                                ' Get out of this evil housetrap
                                bUserCancel = True
                                Exit Do
                            Else
                                If CheckAccountNoNOR(Trim$(sNewAccount)) Then
                                    ' Thank God, a valid accountno!
                                    sDebitAccount = Trim$(sNewAccount)
                                    Exit Do
                                Else
                                    ' Answering No to the abort question keeps the rejected entry
                                    ' as the default text for the next prompt.
                                    If MsgBox("Feil belastningskonto oppgitt: " & sNewAccount & vbCrLf & "Ønsker du å avbryte?", MsgBoxStyle.YesNo, "Feil kontonummer") = MsgBoxResult.Yes Then
                                        ' Get out of this evil housetrap
                                        bUserCancel = True
                                        Exit Do
                                    End If
                                    sDebitAccount = Trim$(sNewAccount)
                                End If
                            End If
                        Loop

                    End If
                End If
            End If


            ' With bUserCancel set this loop never runs, and the Else branch at the end raises the
            ' cancel error.
            Do While Not bUserCancel
                Select Case oCargo.Special

                    ' AP-PA026 needs no header handling. The payment is imported straight from the
                    ' current buffer.
                    Case "AP-PA026" 'Standard til nå
                        ' Read line by line

                    Case "NCPHR114"
                        ' Read 2 first lines to get payment date
                        Dim intPos As Short
                        Dim sDateString As String
                        Dim sDay As String
                        Dim sMonth As String
                        Dim sYear As String
                        Dim nCount As Integer

                        ' Only run these lines ONCE!
                        If Not bFileFromBank Then
                            ' One string after another
                            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, True)
                            ' The next line must start with "LOCATION" (compared
                            ' case-insensitively). Any other line raises the missing-date error
                            ' below.
                            If UCase(Left(Trim(sImportLineBuffer), 8)) = "LOCATION" Then
                                ' Get the payment date
                                ' It is never needed to read in the first line (dealing with company number XXXXX)
                                ' LOCATION 1600 ACCOUNT PAYABLES DALLAS                As of: 05/06/02   All currency
                                ' Must find this text and possition in the string. Then extract the date as string
                                intPos = InStr(1, sImportLineBuffer, "as of:", CompareMethod.Text)
                                If intPos = 0 Then
                                    Err.Raise(10999, "ReadNCLFile", "Unable to find payment date on the report 'NCPHR114'." & vbCrLf & "Last line read:" & vbCrLf & sImportLineBuffer & vbCrLf & "Filename: " & oCargo.FilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates!")
                                Else
                                    ' The date is the 8 characters starting 7 past the 6-character
                                    ' "as of:" marker, which skips the space after the colon. The
                                    ' text is read as MM/DD/YY.
                                    sDateString = Trim$(Mid$(sImportLineBuffer, intPos + 7, 8))
                                    ' Must have Y2K tip on years: Pick out day, month, year, and test for zero
                                    ' This clumsy way to start, due to lack of knowledge in string-handling in VB
                                    'sDateString is 05/06/02
                                    'sDay is 06
                                    'sMonth is 05
                                    'sYear is 02
                                    sDay = Mid(sDateString, 4, 2)
                                    sMonth = Left(sDateString, 2)
                                    ' The century is always taken as 20, so the range check below
                                    ' rejects year 00. "05/06/02" passes as 2002, but "05/06/00"
                                    ' becomes 2000 and raises the year error.
                                    sYear = "20" & Right(sDateString, 2)
                                    If Val(sYear) < 2001 Or Val(sYear) > 2099 Then
                                        Err.Raise(10999, "ReadNCLFile", "Unable to retrieve a correct year from the paymentdate on the report 'NCPHR114'." & vbCrLf & "The paymentdate must be on the format MM/DD/YY." & vbCrLf & "Last line read:" & vbCrLf & sImportLineBuffer & vbCrLf & "Filename: " & oCargo.FilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates!")
                                    End If
                                    If Val(sMonth) < 1 Or Val(sMonth) > 12 Then
                                        Err.Raise(10999, "ReadNCLFile", "Unable to retrieve a correct month from the paymentdate on the report 'NCPHR114'." & vbCrLf & "The paymentdate must be on the format MM/DD/YY." & vbCrLf & "Last line read:" & vbCrLf & sImportLineBuffer & vbCrLf & "Filename: " & oCargo.FilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates!")
                                    End If
                                    If Val(sDay) < 1 Or Val(sDay) > 31 Then
                                        Err.Raise(10999, "ReadNCLFile", "Unable to retrieve a correct day from the paymentdate on the report 'NCPHR114'." & vbCrLf & "The paymentdate must be on the format MM/DD/YY." & vbCrLf & "Last line read:" & vbCrLf & sImportLineBuffer & vbCrLf & "Filename: " & oCargo.FilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates!")
                                    End If
                                    ' Day 31 is rejected for April, June, September and November.
                                    ' February is accepted up to day 29 for any year.
                                    If Val(sMonth) = 4 Or Val(sMonth) = 6 Or Val(sMonth) = 9 Or Val(sMonth) = 11 Then
                                        If Val(sDay) > 30 Then
                                            Err.Raise(10999, "ReadNCLFile", "Unable to retrieve a correct day from the paymentdate on the report 'NCPHR114'." & vbCrLf & "The paymentdate must be on the format MM/DD/YY." & vbCrLf & "Last line read:" & vbCrLf & sImportLineBuffer & vbCrLf & "Filename: " & oCargo.FilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates!")
                                        End If
                                    End If
                                    If Val(sMonth) = 2 Then
                                        If Val(sDay) > 29 Then
                                            Err.Raise(10999, "ReadNCLFile", "Unable to retrieve a correct day from the paymentdate on the report 'NCPHR114'." & vbCrLf & "The paymentdate must be on the format MM/DD/YY." & vbCrLf & "Last line read:" & vbCrLf & sImportLineBuffer & vbCrLf & "Filename: " & oCargo.FilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates!")
                                        End If
                                    End If
                                    ' The checked parts are combined into the payment date that is
                                    ' put on every payment of this batch.
                                    dImportPaymentDate = DateSerial(CInt(sYear), CInt(sMonth), CInt(sDay))
                                    ' Then read the rest
                                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, True)
                                    ' Read ACCOUNT PAYABLES DALLAS...
                                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, True)
                                    ' Read COMPANY NO: xxxxx
                                    'The next line(s?) (with payments) is in the Do without exit criteria (loop below)

                                End If
                            Else
                                Err.Raise(10999, "ReadNCLFile", "Unable to find payment date on the report 'NCPHR114'." & vbCrLf & "Last line read:" & vbCrLf & sImportLineBuffer & vbCrLf & "Filename: " & oCargo.FilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates!")
                            End If

                        Else
                            ' Do nothing
                        End If

                End Select 'select oCargo.Special

                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                ' For NCPHR114 the payment date and debit account are set before Import, because
                ' this report carries them only in its header.
                If oCargo.Special = "NCPHR114" Then
                    oPayment.DATE_Payment = DateToString(dImportPaymentDate)
                    oPayment.I_Account = sDebitAccount
                End If
                ' Import receives the current buffer as the payment's first line. It returns the
                ' first line that does not belong to the payment.
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)


                ' Summerer pr innbetalingsfil
                nUserCancel = nUserCancel + oPayment.MON_InvoiceAmount

                bFileFromBank = True
                ReadNCLFile = sImportLineBuffer

                ' After each payment, the look-ahead line is tested to see whether the payment
                ' list has ended and the report's totals section has begun.
                Select Case oCargo.Special
                    Case "AP-PA026"
                        ' The AP-PA026 count line starts, after leading spaces, with "TOTAL NUMBER
                        ' OF PRINT". Val reads the stated count from column 50 onward. That count
                        ' must equal Me.Payments.Count, which counts every payment in this batch.
                        If Left(LTrim(sImportLineBuffer), 21) = "TOTAL NUMBER OF PRINT" Then
                            Dim nCountRead As Integer = 0
                            ' Reports with totals
                            nCountRead = Val(Mid(sImportLineBuffer, 50))
                            If nCountRead <> Me.Payments.Count Then
                                Err.Raise(10999, "ReadNCLFile", "The number of payments stated differs from the number of payments imported." & vbCrLf & "The number of payments stated:     " & Str(nCountRead) & vbCrLf & "The number of payments imported: " & Str(Me.Payments.Count) & vbCrLf & "Filename:   " & oCargo.FilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates")
                            End If
                            ' XokNET - 06.10.2010 - fixed endoffile-problem
                            ' After the check on number of, deposit is found as
                            ' TOTAL AMOUNT OF CHECKS IN NATIVE
                            '            NO   TOTAL AMOUNT OF CHECKS IN NATIVE      77,000.00
                            Do Until Left(LTrim(sImportLineBuffer), 32) = "TOTAL AMOUNT OF CHECKS IN NATIVE" Or oFile.AtEndOfStream
                                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, True)
                            Loop

                            ' Check sum
                            dAmount = ConvertToAmount(Trim(Mid(sImportLineBuffer, 50)), ".", ",", True, False)
                            If nUserCancel <> dAmount Then
                                ' Deposit found; Validate sum
                                Err.Raise(10999, "ReadNCLFile", "The total amount of payments stated differs from the total amount of payments imported." & vbCrLf & "The total amount stated:     " & ConvertFromAmountToString(dAmount, ".", ",") & vbCrLf & "The total amount imported: " & ConvertFromAmountToString(nUserCancel, ".", ",") & vbCrLf & "Filename:   " & oCargo.FilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates")
                            End If

                            ' After the totals, lines are read until end of file or a line holding
                            ' both "REPORT ID" and "AP-PA026". That line stays in the buffer and
                            ' is returned, so the next batch starts from its header.
                            Do While True
                                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, True)
                                If oFile.AtEndOfStream Then
                                    Exit Do
                                End If

                                ' XNET 31.10.2011
                                ' Sometimes we have more than one batch in a file.
                                ' Find out if we have more than one batch
                                If InStr(1, sImportLineBuffer, "REPORT ID") <> 0 Then
                                    If InStr(1, sImportLineBuffer, "AP-PA026") <> 0 Then
                                        Exit Do
                                    End If
                                End If
                            Loop  'Inner loop: Search for the next batch on this file

                            'Return to calling sub
                            Exit Do

                        End If
                    Case "NCPHR114"
                        ' For NCPHR114 one more line is read after the line Import left in the
                        ' buffer. Only that new line is tested for a totals row.
                        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, True)
                        ' The first 10 characters, after leading spaces and in upper case, select
                        ' the totals row. Any other line goes on to the next payment.
                        Select Case Left(UCase(LTrim(sImportLineBuffer)), 10)
                            Case "TOTALS FOR"
                                Dim nCountRead As Integer = 0
                                ' Totalsum CHECK FOR RR/SART
                                nCountRead = Val(Mid(sImportLineBuffer, 109))
                                If nCountRead <> Me.Payments.Count Then
                                    Err.Raise(10999, "ReadNCLFile", "The number of payments stated differs from the number of payments imported." & vbCrLf & "The number of payments stated:     " & Str(nCountRead) & vbCrLf & "The number of payments imported: " & Str(Me.Payments.Count) & vbCrLf & "Filename:   " & oCargo.FilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates")
                                End If
                                dAmount = ConvertToAmount(Trim(Mid(sImportLineBuffer, 45, 20)), ",", ".", True, False)
                                If nUserCancel <> dAmount Then
                                    ' Deposit found; Validate sum
                                    Err.Raise(10999, "ReadNCLFile", "The total amount of payments stated differs from the total amount of payments imported." & vbCrLf & "The total amount stated:     " & ConvertFromAmountToString(dAmount, ".", ",") & vbCrLf & "The total amount imported: " & ConvertFromAmountToString(nUserCancel, ".", ",") & vbCrLf & "Filename:   " & oCargo.FilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates")
                                End If
                                ' Lines are skipped up to the next "REPORT ID" header or end of
                                ' file, so the returned buffer can start another batch.
                                Do Until InStr(1, sImportLineBuffer, "REPORT ID") > 0 Or oFile.AtEndOfStream
                                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, True)
                                Loop

                                'Return to calling sub
                                Exit Do
                        End Select
                End Select

                ' This end test applies only to lines that are not a totals section, for example a
                ' report with no totals at the end.
                If oFile.AtEndOfStream And (sImportLineBuffer = "" Or sImportLineBuffer = "ERROR") Then
                    Exit Do
                End If
            Loop

            ' On success the batch amount is the sum gathered in the loop, not the result of
            ' AddInvoiceAmountOnBatch, and the last buffer is returned.
            If Not bUserCancel Then
                ' Not cancelled batch - add invoiceamount
                nMON_InvoiceAmount = nUserCancel
                ReadNCLFile = sImportLineBuffer
            Else
                Err.Raise(10999, "ReadNCLFile", "The user has cancelled the process.")
            End If

        End Function
        ''' <summary>
        ''' Reads payments from the text stream oFile after asking once for a debit account. That
        ''' account is set on every payment of the batch.
        ''' </summary>
        Private Function ReadCyraTorExcelFile() As String
            Dim oBabel As BabelFile
            Dim lCounter As Long
            Dim oPayment As Payment
            Dim bFileFromBank As Boolean
            Dim bLoop As Boolean
            Dim bOK As Boolean
            Dim strDebitAccount As String

            sFormatType = "CyraTorExcel"
            ' Add fixed debitaccount
            strDebitAccount = "71770552081"

            ' XNET 07.06.2011
            Do While True

                If Not bFileFromBank Then

                    ' The prompt repeats until exactly 11 characters that IsNumeric accepts are
                    ' entered. An empty answer or Cancel fails the test, so the dialog cannot be
                    ' left without an account.
                    Do While True
                        ' Debitaccount
                        strDebitAccount = InputBox("Legg inn konto for belastning", "Belastningskonto", strDebitAccount)
                        If Len(strDebitAccount) = 11 And IsNumeric(strDebitAccount) Then
                            'OK
                            Exit Do
                        Else
                            MsgBox("Feil belastningskonto oppgitt: " & strDebitAccount & vbCrLf & "Prøv på nytt!", vbOKOnly, "Feil kontonummer")
                        End If
                    Loop

                End If

                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                ' The account is set before Import so the payment starts with it. Import itself
                ' may still overwrite it.
                oPayment.I_Account = strDebitAccount
                ' XNET - 05.10.11 - added missing param
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)

                bFileFromBank = True
                ReadCyraTorExcelFile = sImportLineBuffer

                ' Ends only when the stream is exhausted and Import returned empty or "ERROR". A
                ' line left in the buffer at end of stream still becomes a payment.
                If oFile.AtEndOfStream And (sImportLineBuffer = "" Or sImportLineBuffer = "ERROR") Then
                    Exit Do
                End If
            Loop

            bOK = AddInvoiceAmountOnBatch()

        End Function
        ''' <summary>
        ''' Same flow as the reader above, but the debit prompt has no default. Any numeric entry
        ''' longer than 7 characters is accepted: "12345678" passes and "1234567" is asked for
        ''' again.
        ''' </summary>
        Private Function ReadZenmeTroStockholmExcelFile() As String
            Dim oBabel As BabelFile
            Dim lCounter As Long
            Dim oPayment As Payment
            Dim bFileFromBank As Boolean
            Dim bLoop As Boolean
            Dim bOK As Boolean
            Dim sDebitAccount As String

            sFormatType = "ZenmeTroStockholmExcel"

            ' XNET 07.06.2011
            Do While True

                If Not bFileFromBank Then

                    ' Only the first pass prompts, because bFileFromBank is set after the first
                    ' payment. Cancel returns an empty string, which fails the length test and
                    ' repeats the prompt.
                    Do While True
                        ' Debitaccount
                        sDebitAccount = InputBox("Hvilken konto skal det betales FRA ?", "Belastningskonto", "")

                        If Len(sDebitAccount) > 7 And IsNumeric(sDebitAccount) Then
                            'OK
                            Exit Do
                        Else
                            MsgBox("Feil belastningskonto oppgitt: " & sDebitAccount & vbCrLf & "Prøv på nytt!", vbOKOnly, "Feil kontonummer")
                        End If
                    Loop

                End If

                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                ' Every payment in this call gets the account entered on the first pass.
                oPayment.I_Account = sDebitAccount
                ' XNET - 05.10.11 - added missing param
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)

                bFileFromBank = True
                ReadZenmeTroStockholmExcelFile = sImportLineBuffer

                If oFile.AtEndOfStream And (sImportLineBuffer = "" Or sImportLineBuffer = "ERROR") Then
                    Exit Do
                End If
            Loop

            ' Batch totals are computed from the imported payments after the loop, as in the other
            ' single-pass readers.
            bOK = AddInvoiceAmountOnBatch()

        End Function
End Class
