' Parses one payment from an NCL report-style text file into this Payment, with the layout chosen
' by oCargo.Special. "AP-PA026" builds the payment from labelled header lines followed by a list
' of invoice lines, while "NCPHR114" turns each payee line into a payment with a single invoice.
' The current line lives in the shared sImportLineBuffer field: the method starts on whatever line
' the caller left there, reads on from oFile with ReadRecords.ReadGenericRecord, and returns the
' buffer. The caller thereby receives the line that starts the next payment or ends the batch.
' Unreadable dates, invalid NCPHR114 accounts and mismatched totals raise error 10999.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Public Class Payment

    ''' <summary>
    ''' Loops line by line until a payment has been completed or a terminating line or the end of
    ''' the file is reached, then returns the line still in sImportLineBuffer.
    ''' </summary>
    Private Function ReadNCLFile() As String
        ' Holds the raw date text, while sPayDate below holds only the two-digit month number
        ' derived from it.
        Dim sPayDate_NCL As String
        Dim curInvoice As Invoice '08.06.2009 - Changed from Object to "Invoice"
        Dim bInvoicesImported As Boolean
        Dim sPayDate As String
        Dim bAddCashLine As Boolean
        Dim bAddChecquePaymentLine As Boolean
        Dim bReadNextLine As Boolean

        ' bInvoicesImported becomes True only just before an Exit Do, so each call builds at most
        ' one payment.
        bInvoicesImported = False
        bAddChecquePaymentLine = False

        ' The loop ends only through an Exit Do: a completed payment, an NCPHR114 totals line, or
        ' end of stream with an empty buffer.
        Do While True

            If Not bInvoicesImported Then

                ' A blank line carries no data, so it only triggers reading the next line.
                If EmptyString(sImportLineBuffer) Then
                    bAddCashLine = False
                    bAddChecquePaymentLine = False
                    bReadNextLine = True
                Else

                    ' The flags are reset for every non-blank line, so only the label on the
                    ' current line decides whether the profile lookup or the invoice import below
                    ' runs in this pass.
                    bReadNextLine = True
                    bAddChecquePaymentLine = False
                    bAddCashLine = False
                    Select Case oCargo.Special
                        Case "AP-PA026"
                            ' Labels are matched on the first 15 characters after leading blanks
                            ' are stripped, so shorter labels such as "BANK NAME:" must include
                            ' their trailing padding. Field values, by contrast, are cut from
                            ' fixed columns of the untrimmed line.
                            Select Case Left(UCase(LTrim(sImportLineBuffer)), 15)
                                Case "NCL PAYMENT NO:" 'Ok
                                    sFormatType = "NCL"
                                    sPayType = "D"
                                    sPayCode = "150"

                                    sMON_TransferCurrency = "NOK"
                                    sMON_InvoiceCurrency = "NOK"
                                    sMON_AccountCurrency = "NOK"
                                    nMON_AccountExchRate = 100
                                    nMON_LocalExchRate = 100
                                    sREF_Own = Trim(Mid(sImportLineBuffer, 28, 20))
                                Case "VENDOR NAME   :" 'Ok
                                    sE_Name = Trim(Mid(sImportLineBuffer, 28, 38))
                                Case "NCL PAYMENT DAT" 'Ok
                                    sPayDate_NCL = Trim(Mid(sImportLineBuffer, 28, 20))
                                    ' The date is expected as day, month abbreviation and year,
                                    ' e.g. "15-MAR-2009": characters 4 to 6 give "MAR", so the
                                    ' month is "03", Left 2 gives the day "15" and Right 4 gives
                                    ' the year "2009".
                                    Select Case Mid(sPayDate_NCL, 4, 3)
                                        Case "JAN"
                                            sPayDate = "01"
                                        Case "FEB"
                                            sPayDate = "02"
                                        Case "MAR"
                                            sPayDate = "03"
                                        Case "APR"
                                            sPayDate = "04"
                                        Case "MAY"
                                            sPayDate = "05"
                                        Case "JUN"
                                            sPayDate = "06"
                                        Case "JUL"
                                            sPayDate = "07"
                                        Case "AUG"
                                            sPayDate = "08"
                                        Case "SEP"
                                            sPayDate = "09"
                                        Case "OCT"
                                            sPayDate = "10"
                                        Case "NOV"
                                            sPayDate = "11"
                                        Case "DEC"
                                            sPayDate = "12"
                                        Case Else
                                            Err.Raise(10999, "ReadNCLFile", "PelnoVik can't interpret the payment date" & vbCrLf & "Paymentdate stated: " & sPayDate_NCL & vbCrLf & "Vendor name:      " & sE_Name & vbCrLf & "Filename:   " & oCargo.FilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates")
                                    End Select
                                    ' A non-numeric day or year makes CInt throw instead of
                                    ' raising the 10999 error.
                                    dDate_Payment = DateSerial(CInt(Right(sPayDate_NCL, 4)), CInt(sPayDate), CInt(Left(sPayDate_NCL, 2)))

                                Case "VENDOR ADDRESS:" 'Ok
                                    'Check if the next lines are address
                                    sE_Adr1 = Trim(Mid(sImportLineBuffer, 28, 38))
                                    ' Up to two following non-blank lines are consumed as extra
                                    ' address lines. The buffer ends on the last line read, and
                                    ' the normal read at the end of the loop moves past it.
                                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                                    If Not EmptyString(sImportLineBuffer) Then
                                        sE_Adr2 = Trim(Mid(sImportLineBuffer, 28, 38))
                                        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                                        If Not EmptyString(sImportLineBuffer) Then
                                            sE_Adr3 = Trim(Mid(sImportLineBuffer, 28, 38))
                                        End If
                                    End If

                                    ' Is NOK-zipcodes in either adr1 or adr2?
                                    If (Not EmptyString(sE_Adr1) And ((vbIsNumeric(Left(sE_Adr1, 4), "")) Or (Left(sE_Adr1, 2) = "N-" And vbIsNumeric(Mid(sE_Adr1, 3, 4), "")))) Then
                                        If Not vbIsNumeric(Left(sE_Adr1, 4), "") Then
                                            ' get position 4-x
                                            sE_Adr1 = Mid(sE_Adr1, 3)
                                        End If
                                        sE_Zip = Left(sE_Adr1, 4) 'Because we may have changed sE_Adr above
                                        sE_City = Trim(Mid(sE_Adr1, 5))
                                        sE_Adr1 = ""
                                    ElseIf (Not EmptyString(sE_Adr2) And ((vbIsNumeric(Left(sE_Adr2, 4), "")) Or (Left(sE_Adr2, 2) = "N-" And vbIsNumeric(Mid(sE_Adr2, 3, 4), "")))) Then
                                        If Not vbIsNumeric(Left(sE_Adr2, 4), "") Then
                                            ' get position 4-x
                                            sE_Adr2 = Mid(sE_Adr2, 3)
                                        End If
                                        sE_Zip = Left(sE_Adr2, 4) 'Because we may have changed sE_Adr above
                                        sE_City = Trim(Mid(sE_Adr2, 5))
                                        sE_Adr2 = ""
                                    ElseIf (Not EmptyString(sE_Adr3) And ((vbIsNumeric(Left(sE_Adr3, 4), "")) Or (Left(sE_Adr3, 2) = "N-" And vbIsNumeric(Mid(sE_Adr3, 3, 4), "")))) Then
                                        If Not vbIsNumeric(Left(sE_Adr3, 4), "") Then
                                            ' get position 4-x
                                            sE_Adr3 = Mid(sE_Adr3, 3)
                                        End If
                                        sE_Zip = Left(sE_Adr3, 4) 'Because we may have changed sE_Adr above
                                        sE_City = Trim(Mid(sE_Adr3, 5))
                                        sE_Adr3 = ""
                                    End If


                                Case "BANK NAME:     "
                                    ' Nm ska allt kollas som Cash-payment

                                Case "ACCOUNT NO:    "
                                    ' Everything from column 20 onward is taken, with hyphens and
                                    ' dots removed before the Norwegian account check.
                                    sE_Account = Trim(Replace(Replace(Mid(sImportLineBuffer, 20), "-", "", , , vbTextCompare), ".", "", , , vbTextCompare))
                                    Dim bAccountsOK As Boolean = False
                                    bAccountsOK = CheckAccountNoNOR(sE_Account) ' 15.03.2018 added .Replace(".", "").Replace("-", "")
                                    If Not bAccountsOK Then ' 15.03.2018
                                        Call MsgBox("An erroneus accountnumber is stated in the field 'ACCOUNT NO'" & vbCrLf & "Vendor name:      " & sE_Name & vbCrLf & _
                                            "Account no.:   " & sE_Account & vbCrLf & vbCrLf & "PelnoVik will generate a cash payment", MsgBoxStyle.OkOnly, "ERRONEUS ACCOUNT NUMBER")
                                        ' An invalid account does not stop the run; the user is
                                        ' told, and the payment is turned into a cash payment with
                                        ' pay code 160 instead of 150.
                                        sE_Account = "00000000019"  'Set the account to only "Cash"
                                        sPayCode = "160" 'Cash
                                    End If

                                Case "KRONER ACCT NUM" '29.10.2013 - Transfer account
                                    'Sometimes the "KRONER ACCT NUM" is present (instead of ACCOUNT NO, and we are not allowed to clearingcode
                                    ' to the transfer account. Used to create an IBAN from local account. So don't add 151 to clearingcode
                                    sI_Account = Trim(Replace(Mid(sImportLineBuffer, 23), "-", "", , , vbTextCompare))
                                    ' The transfer account only triggers the profile lookup below;
                                    ' it does not start an invoice import.
                                    bAddChecquePaymentLine = True

                                Case "REFERENCE NO.  " 'Ok
                                    ' The REFERENCE NO. line is the header of the invoice list, so
                                    ' it starts the invoice import for this payment.
                                    bAddCashLine = True

                                Case Else
                                    'Do nothing
                            End Select

                        Case "NCPHR114"
                            Select Case Left(UCase(LTrim(sImportLineBuffer)), 10)
                                Case "NAME      " 'New batch
                                    bAddCashLine = False
                                    bAddChecquePaymentLine = False
                                    bReadNextLine = True

                                ' The totals line ends the batch without creating a payment and is
                                ' returned to the caller.
                                Case "TOTALS FOR"
                                    Exit Do

                                ' Every other non-blank line is treated as one payee line carrying
                                ' name, amount and account.
                                Case Else
                                    sFormatType = "NCL"
                                    sPayType = "S"
                                    sPayCode = "203"

                                    sMON_TransferCurrency = "NOK"
                                    sMON_InvoiceCurrency = "NOK"
                                    sMON_AccountCurrency = "NOK"
                                    nMON_AccountExchRate = 100
                                    nMON_LocalExchRate = 100
                                    ' The name comes from the first 35 characters of the
                                    ' left-trimmed, upper-cased line, while the amount comes from
                                    ' column 45 of the untrimmed line.
                                    sE_Name = Trim(Left(UCase(LTrim(sImportLineBuffer)), 35))
                                    sREF_Own = sE_Name
                                    nMON_InvoiceAmount = ConvertToAmount(Trim(Mid(sImportLineBuffer, 45, 20)), ",", ".", True, False)
                                    ' The account is the last 15 characters with dots, hyphens and
                                    ' spaces removed, so "1234.56.78903" becomes "12345678903".
                                    sE_Account = Trim(Replace(Replace(Replace(Right(sImportLineBuffer, 15), ".", "", , , vbTextCompare), "-", "", , , vbTextCompare), " ", "", , , vbTextCompare))
                                    ' An empty account is rejected along with an invalid one, and
                                    ' either case stops the run.
                                    If Not CheckAccountNoNOR(sE_Account) Or Len(sE_Account) = 0 Then
                                        Err.Raise(10999, "ReadNCLFile", "The receivers accountnumber is not correct on the report 'NCPHR114'." & vbCrLf & "Accountnumber stated: " & sE_Account & vbCrLf & "Name:      " & sE_Name & vbCrLf & "Filename:   " & oCargo.FilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates!")
                                    End If

                                    bAddCashLine = True
                                    bAddChecquePaymentLine = True
                                    ' Not reading ahead keeps the payee line in the buffer when
                                    ' the method returns.
                                    bReadNextLine = False
                            End Select

                        Case Else 'UNKNOWN SPECIAL
                            'Do nothing

                    End Select
                End If
            Else
                Exit Do
            End If

            ' Runs in the same pass that set the flag and before any invoice import, so the output
            ' file id is known before the invoices are added.
            If bAddChecquePaymentLine Then
                If bProfileInUse Then
                    'Don't go back here if bProfileInUse, move on
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bAddCashLine Then
                Select Case oCargo.Special
                    Case "AP-PA026"
                        ' Steps past a separator row and the REFERENCE NO. header, so the loop
                        ' below starts on the first invoice row.
                        If Left(LTrim(sImportLineBuffer), 5) = "_____" Then
                            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, True)
                        End If
                        If Left(LTrim(sImportLineBuffer), 13) = "REFERENCE NO." Then
                            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, True)
                        End If

                        ' The running sum starts at zero for each payment and is checked against
                        ' the report's own total.
                        Dim nTotalOnInvoices As Double = 0
                        Do While True
                            ' The invoice list ends at the first blank line or underscore
                            ' separator, and each row before that becomes one Invoice.
                            If Not EmptyString(sImportLineBuffer) And Left(LTrim(sImportLineBuffer), 5) <> "_____" Then
                                curInvoice = oInvoices.Add("")
                                curInvoice.objFile = oFile

                                curInvoice.VB_Profile = oProfile
                                curInvoice.ImportFormat = iImportFormat
                                ' Each Invoice parses its own row; afterwards the loop reads the
                                ' next row itself.
                                sImportLineBuffer = curInvoice.Import(sImportLineBuffer)
                                'Using Double's when summing up or it will be inexact!
                                nTotalOnInvoices = nTotalOnInvoices + curInvoice.MON_InvoiceAmount
                                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                            Else
                                bInvoicesImported = True
                                Exit Do
                            End If

                        Loop

                        ' Skips ahead to the "Total Of" line. If the stream ends first, the last
                        ' line read is used as the total.
                        Do Until Left(LTrim(sImportLineBuffer), 8) = "Total Of" Or oFile.AtEndOfStream
                            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, True)
                        Loop
                        ' The decimal and thousands arguments are passed in the opposite order to
                        ' the NCPHR114 amount parse.
                        nMON_InvoiceAmount = ConvertToAmount(Trim(Mid(sImportLineBuffer, 50)), ".", ",", True, False)
                        'Check the total, NB Using Doubles when summing up.....
                        If nMON_InvoiceAmount <> nTotalOnInvoices Then
                            Err.Raise(10999, "ReadNCLFile", "The total amount stated differs from the sum of all invoices." & vbCrLf & "The total stated:       " & ConvertFromAmountToString(nMON_InvoiceAmount, ".", ",") & vbCrLf & "The sum of invoices: " & ConvertFromAmountToString(nTotalOnInvoices, ".", ",") & vbCrLf & "Vendor name:      " & sE_Name & vbCrLf & "Filename:   " & oCargo.FilenameIn & vbCrLf & vbCrLf & "PelnoVik terminates!")
                        End If

                        ' Leaves the buffer on the next payment header or the report trailer,
                        ' which is what the caller receives.
                        Do Until Left(LTrim(sImportLineBuffer), 15) = "NCL PAYMENT NO:" Or Left(LTrim(sImportLineBuffer), 21) = "TOTAL NUMBER OF PRINT" Or oFile.AtEndOfStream
                            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, True)
                        Loop

                        Exit Do

                    Case "NCPHR114"
                        ' Creates one invoice carrying the whole payee amount, because this layout
                        ' has no separate invoice lines.
                        curInvoice = oInvoices.Add("")
                        curInvoice.objFile = oFile

                        curInvoice.VB_Profile = oProfile
                        curInvoice.ImportFormat = iImportFormat
                        curInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                        ' The payee line stays in the buffer: Batch.ReadNCLFile reads the next line after each payment.
                        bInvoicesImported = True
                        Exit Do

                End Select

            End If


            ' Set to False only after an NCPHR114 payee line, so that line is never skipped.
            If bReadNextLine Then
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, True)
            End If

            ' At end of stream the loop stops only once the buffer is empty; a last non-blank line
            ' is still processed first.
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Then
                    Exit Do
                End If
            End If

        Loop

        ' Returns the pending line for the caller to inspect next.
        ReadNCLFile = sImportLineBuffer


    End Function

End Class
