' Two Payment readers each parse one semicolon-delimited import line into the payment's fields,
' then pass the same buffer to a new Invoice, whose Import returns the next line; that line
' becomes the reader's result. ReadLansaliaSingapore decides domestic or international by whether
' field 13 is empty, and for international lines takes a prefixed bank code from field 9 or else a
' SWIFT code from field 10. ReadLansaliaSingapore_G3 reads the SWIFT code from field 7 and treats
' country "SG" as domestic. Under Option Compare Text, the prefix, "Salary" and "SG" comparisons
' ignore case.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment

    ''' <summary>
    ''' Fills the payment from the current line, checks the debit account against the profile when
    ''' one is in use, and adds one invoice built from the same line. Invoice amounts are then
    ''' summed onto the payment, and the line left by the invoice import is returned.
    ''' </summary>
    Private Function ReadLansaliaSingapore() As String
        Dim sTmp As String
        Dim sBankAddress As String
        Dim oInvoice As Invoice
        ' Not set before its first test, so it starts at the language default of False and becomes
        ' True only when field 9 has a recognised prefix.
        Dim bBankCodeFound As Boolean
        Dim bReadInvoice As Boolean
        Dim bCheckAccount As Boolean
        Dim bError As Boolean = False

        ' Starts False, so the payment section runs on this call and is followed by exactly one
        ' invoice import.
        Dim bx As Boolean
        bx = False

        ' Each path through the body ends in Exit Do, so the loop runs once; it exists so that
        ' Exit Do can skip the invoice section.
        Do While True ' loop thru not more than one time.
            bReadInvoice = False
            bCheckAccount = False

            ' Payments
            If Not bx Then
                ' this section of code is to retrieve the payment date from the string
                ' take the first 8 digits of the string and convert them to a date object
                sTmp = xDelim(sImportLineBuffer, ";", 1, """", "", "")
                ' A seven-character date is taken to have lost the leading zero of its day and is
                ' padded to eight characters; this happens before apostrophes are removed.
                If Len(sTmp) = 7 Then
                    ' Additional control of paymentdate
                    sTmp = "0" & sTmp
                End If
                sTmp = Replace(sTmp, "'", "")
                ' Rejects any value that is not exactly eight characters, and eight-character
                ' values containing a slash or dot, such as a DD/MM/YY form.
                If Not Len(sTmp) = 8 Or InStr(sTmp, "/") > 0 Or InStr(sTmp, ".") > 0 Then
                    Err.Raise(30010, , "Error in paymentdate - should be like 'DDMMYYYY' - this one is " & sTmp)
                End If
                ' Positions follow DDMMYYYY: characters 5 to 8 give the year, 3 to 4 the month and
                ' 1 to 2 the day. The substrings convert implicitly under Option Strict Off, and
                ' DateSerial rolls an out-of-range month or day forward instead of failing.
                dDate_Payment = DateSerial(Right(sTmp, 4), Mid(sTmp, 3, 2), Left(sTmp, 2))
                sFormatType = "LansaliaSingapore"

                ' Field 2 is the debit account, with apostrophes removed.
                sI_Account = Trim(Replace(xDelim(sImportLineBuffer, ";", 2, """", "", ""), "'", ""))
                ' Field 4 supplies both the transfer currency and the invoice currency.
                sMON_TransferCurrency = Trim(xDelim(sImportLineBuffer, ";", 4, """", "", ""))
                sMON_InvoiceCurrency = Trim(xDelim(sImportLineBuffer, ";", 4, """", "", "")) 'Use currency of invoice
                ' The account currency is fixed rather than read from the line.
                sMON_AccountCurrency = "SGD"
                sE_Name = Trim(xDelim(sImportLineBuffer, ";", 5, """", "", ""))
                ' Hyphens and apostrophes are stripped from the field 6 account, so "12-345'6"
                ' becomes "123456".
                sE_Account = Trim(Replace(Replace(xDelim(sImportLineBuffer, ";", 6, """", "", ""), "-", ""), "'", ""))
                ' A blank creditor account turns the payment into a cheque sent to the receiver.
                If Len(Trim(sE_Account)) = 0 Then
                    sPayCode = "160"  'Cheque
                    eCheque = valdeNia.BabelFiles.ChequeType.SendToReceiver 'Send to receiver
                End If
                sBANK_Name = Trim(xDelim(sImportLineBuffer, ";", 7, """", "", ""))
                ' An empty field 13 marks the line as domestic.
                If EmptyString(xDelim(sImportLineBuffer, ";", 13, """", "", "")) Then
                    sPayType = "D"
                    ' For domestic lines the branch number is fields 8 and 9 joined without
                    ' apostrophes, so "71" and "71234" give "7171234".
                    sBANK_BranchNo = Replace(Trim(xDelim(sImportLineBuffer, ";", 8, """", "", "")) & _
                                    Trim(xDelim(sImportLineBuffer, ";", 9, """", "", "")), "'", "")
                    eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.MEPS
                    ' Domestic lines take the own reference from field 11, while international
                    ' lines take it from field 12.
                    sREF_Own = Trim(xDelim(sImportLineBuffer, ";", 11, """", "", ""))
                    sBANK_CountryCode = "SG"
                Else
                    sPayType = "I"
                    Dim bSalaryPayment As Boolean
                    bSalaryPayment = False

                    ' Collect BankCode and CountryCode

                    If Not EmptyString(xDelim(sImportLineBuffer, ";", 9, """", "", "")) Then
                        ' The first two characters of field 9 choose the clearing type, and Mid
                        ' from position 3 removes that prefix, so "FW026009593" gives branch
                        ' "026009593" as Fedwire. Any other prefix leaves no bank code found.
                        Select Case Left(xDelim(sImportLineBuffer, ";", 9, """", "", ""), 2)
                            Case "SC"
                                sBANK_BranchNo = Trim(Mid(xDelim(sImportLineBuffer, ";", 9, """", "", ""), 3))
                                eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode
                                bBankCodeFound = True

                            Case "FW"
                                sBANK_BranchNo = Trim(Mid(xDelim(sImportLineBuffer, ";", 9, """", "", ""), 3))
                                eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.Fedwire
                                bBankCodeFound = True

                            Case "CH"
                                sBANK_BranchNo = Trim(Mid(xDelim(sImportLineBuffer, ";", 9, """", "", ""), 3))
                                eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.Chips
                                bSalaryPayment = True
                                bBankCodeFound = True

                        End Select
                    End If
                    ' When field 9 holds an unrecognised code, it replaces the bank name from
                    ' field 7, and field 7 moves into the address ahead of field 8.
                    If Not bBankCodeFound Then
                        If Not EmptyString(xDelim(sImportLineBuffer, ";", 9, """", "", "")) Then
                            sBANK_Name = "Bank ID: " & Trim(xDelim(sImportLineBuffer, ";", 9, """", "", ""))
                            sBankAddress = Trim(xDelim(sImportLineBuffer, ";", 7, """", "", "")) & " " & Trim(xDelim(sImportLineBuffer, ";", 8, """", "", ""))
                        Else
                            sBankAddress = Trim(xDelim(sImportLineBuffer, ";", 8, """", "", ""))
                        End If
                    Else
                        'Covers the version of the lay-out
                        sBankAddress = Trim(xDelim(sImportLineBuffer, ";", 8, """", "", ""))
                    End If
                    ' The address is cut into 30-character lines, so 70 characters give lines of
                    ' 30, 30 and 10, and anything past 90 characters is dropped.
                    sBANK_Adr1 = Left(sBankAddress, 30)
                    If Len(sBankAddress) > 30 Then sBANK_Adr2 = Mid(sBankAddress, 31, 30)
                    If Len(sBankAddress) > 60 Then sBANK_Adr3 = Mid(sBankAddress, 61, 30)

                    ' A SWIFT code is read only when no prefixed bank code was found, and a fixed
                    ' placeholder is used when it is empty.
                    If Not bBankCodeFound Then
                        sBANK_SWIFTCode = Trim(xDelim(sImportLineBuffer, ";", 10, """", "", ""))
                        If EmptyString(sBANK_SWIFTCode) Then
                            sBANK_SWIFTCode = "XXXXSGXX"
                        End If
                    End If
                    sREF_Own = Trim(xDelim(sImportLineBuffer, ";", 12, """", "", "")) ' This one is used to create REF
                    ' Field 11 is compared untrimmed; an exact "Salary" sets both charge flags.
                    If xDelim(sImportLineBuffer, ";", 11, """", "", "") = "Salary" Then
                        bMON_ChargeMeDomestic = True
                        bMON_ChargeMeAbroad = True
                    End If
                End If
                ' An empty own reference becomes "-", so the account check and later processing
                ' get a non-empty value.
                If EmptyString(sREF_Own) Then
                    sREF_Own = "-"
                End If
                bCheckAccount = True
                bReadInvoice = True
                If bError Then
                    sImportLineBuffer = "ERROR"
                    Exit Do
                End If
            Else
                If sImportLineBuffer = vbNullString Then Exit Do
                bReadInvoice = True
            End If

            If bCheckAccount Then
                If bProfileInUse Then
                    ' Runs only when a profile is in use, and stores the value returned by
                    ' CheckAccountNo for the account and reference in iFilenameOut_ID.
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            '-----------------------------------
            ' Invoices
            ' ---------------------------------
            If bReadInvoice Then
                ' The invoice is added with an empty key and receives the sheet, profile, file and
                ' format before Import, because Import reads the current buffer and returns the
                ' following line.
                oInvoice = oInvoices.Add("")
                oInvoice.objXLSheet = oXLWSheet
                oInvoice.VB_Profile = oProfile
                oInvoice.objFile = oFile
                oInvoice.ImportFormat = iImportFormat

                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)

                bx = True
            End If
            Exit Do

        Loop

        ' Runs after the loop on every path, so the invoice amount is summed onto the payment once
        ' the invoice exists.
        AddInvoiceAmountOnPayment() ' if Invoice belongs to Payment amount of the invoice is summed into the payment.MON_InvoiceAmount variable

        ' The caller gets the line that follows this payment's record.
        ReadLansaliaSingapore = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Reads the same date, account, currency and creditor fields as ReadLansaliaSingapore, but
    ''' takes the SWIFT code from field 7 and adds purpose code, end-to-end reference and ultimate
    ''' party names. It does not set the account currency, bank name, address or branch number.
    ''' </summary>
    Private Function ReadLansaliaSingapore_G3() As String
        Dim sTmp As String
        Dim oInvoice As Invoice
        Dim bReadInvoice As Boolean
        Dim bCheckAccount As Boolean
        Dim bError As Boolean = False

        Dim bx As Boolean
        bx = False

        Do While True ' loop thru not more than one time.
            bReadInvoice = False
            bCheckAccount = False

            ' Payments
            If Not bx Then
                ' this section of code is to retrieve the payment date from the string
                ' take the first 8 digits of the string and convert them to a date object
                sTmp = xDelim(sImportLineBuffer, ";", 1, """", "", "")
                If Len(sTmp) = 7 Then
                    ' Additional control of paymentdate
                    sTmp = "0" & sTmp
                End If
                sTmp = Replace(sTmp, "'", "")
                If Not Len(sTmp) = 8 Or InStr(sTmp, "/") > 0 Or InStr(sTmp, ".") > 0 Then
                    Err.Raise(30010, , "Error in paymentdate - should be like 'DDMMYYYY' - this one is " & sTmp)
                End If
                dDate_Payment = DateSerial(Right(sTmp, 4), Mid(sTmp, 3, 2), Left(sTmp, 2))
                sFormatType = "LansaliaSingapore"

                sI_Account = Trim(Replace(xDelim(sImportLineBuffer, ";", 2, """", "", ""), "'", ""))
                sMON_TransferCurrency = Trim(xDelim(sImportLineBuffer, ";", 4, """", "", ""))
                sMON_InvoiceCurrency = Trim(xDelim(sImportLineBuffer, ";", 4, """", "", "")) 'Use currency of invoice
                sE_Name = Trim(xDelim(sImportLineBuffer, ";", 5, """", "", ""))
                sE_Account = Trim(Replace(Replace(xDelim(sImportLineBuffer, ";", 6, """", "", ""), "-", ""), "'", ""))
                If Len(Trim(sE_Account)) = 0 Then
                    sPayCode = "160"  'Cheque
                    eCheque = valdeNia.BabelFiles.ChequeType.SendToReceiver 'Send to receiver
                End If
                sBANK_SWIFTCode = Trim(xDelim(sImportLineBuffer, ";", 7, """", "", ""))
                ' Characters 5 and 6 of a SWIFT code hold the country, so a code with "SG" there
                ' is treated as domestic MEPS, and any other code, including a blank one, is
                ' international.
                If Mid(sBANK_SWIFTCode, 5, 2) = "SG" Then ' SG = Domestic
                    sPayType = "D"
                    eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.MEPS
                    sBANK_CountryCode = "SG"
                Else
                    sPayType = "I"
                    ' Field 11 is compared untrimmed; only international lines whose field 11 is
                    ' exactly "Salary" set both charge flags.
                    If xDelim(sImportLineBuffer, ";", 11, """", "", "") = "Salary" Then
                        bMON_ChargeMeDomestic = True
                        bMON_ChargeMeAbroad = True
                    End If
                End If
                ' Fields 8 to 10 give the purpose code without apostrophes, the end-to-end
                ' reference and the own reference.
                sPurposeCode = Trim(Replace(xDelim(sImportLineBuffer, ";", 8, """", "", ""), "'", ""))
                sREF_EndToEnd = Trim(xDelim(sImportLineBuffer, ";", 9, """", "", ""))
                sREF_Own = Trim(xDelim(sImportLineBuffer, ";", 10, """", "", "")) ' This one is used to create REF
                ' Fields 12 to 14 give the debtor name and the ultimate debtor and creditor names.
                sI_Name = Trim(xDelim(sImportLineBuffer, ";", 12, """", "", ""))
                sUltimateI_Name = Trim(xDelim(sImportLineBuffer, ";", 13, """", "", ""))
                sUltimateE_Name = Trim(xDelim(sImportLineBuffer, ";", 14, """", "", ""))

                If EmptyString(sREF_Own) Then
                    sREF_Own = "-"
                End If
                bCheckAccount = True
                bReadInvoice = True
                If bError Then
                    sImportLineBuffer = "ERROR"
                    Exit Do
                End If
            Else
                If sImportLineBuffer = vbNullString Then Exit Do
                bReadInvoice = True
            End If

            If bCheckAccount Then
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            '-----------------------------------
            ' Invoices
            ' ---------------------------------
            If bReadInvoice Then
                oInvoice = oInvoices.Add("")
                oInvoice.objXLSheet = oXLWSheet
                oInvoice.VB_Profile = oProfile
                oInvoice.objFile = oFile
                oInvoice.ImportFormat = iImportFormat

                ' The next line returned by the invoice import becomes this function's result.
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)

                bx = True
            End If
            Exit Do

        Loop

        AddInvoiceAmountOnPayment() ' if Invoice belongs to Payment amount of the invoice is summed into the payment.MON_InvoiceAmount variable

        ReadLansaliaSingapore_G3 = sImportLineBuffer

    End Function

End Class
