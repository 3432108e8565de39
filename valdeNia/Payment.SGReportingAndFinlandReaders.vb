' Three readers fill the current Payment's own fields from sImportLineBuffer, the line the caller
' has already read, and add Invoice objects to oInvoices. Each returns the first line it did not
' consume, so the caller can start the next payment from it. The SG reader splits lines on
' semicolons and builds one invoice itself. The two Finnish readers use fixed columns, with the
' record type in column 5; Invoice.Import parses each invoice's own lines. Option Compare Text
' makes every string comparison here case-insensitive, including the record-type tests and the
' "false", "NORMELOR" and "J" checks.
Option Compare Text

Imports VB = Microsoft.VisualBasic
Imports valdeNia.BabelFiles
Imports valdeNia.DAL
Imports System.Linq

Partial Public Class Payment

    ''' <summary>
    ''' Builds one payment with exactly one invoice from a single "OCR" line, then reads the next
    ''' line before returning it. "OCRTOTAL" ends the payment without adding anything.
    ''' </summary>
    Private Function ReadSGClientReportingFile() As String

        Dim bFirstRecord As Boolean
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bInvoiceRecordFound As Boolean
        Dim bInvoiceAdded As Boolean = False
        Dim bCreateInvoice As Boolean
        Dim sTmpDate As String

        Const sDelimiter As String = ";"

        bFirstRecord = True
        ' At most one "OCR" line is taken per call, because a found invoice record reads ahead and
        ' leaves the loop at the bottom.
        Do While True

            bInvoiceRecordFound = False
            bCreateInvoice = False
            Dim bCheckProfile As Boolean = False

            Select Case xDelim(sImportLineBuffer, sDelimiter, 1, "", "", "")

                Case "OCR"
                    If bInvoiceAdded Then
                        Exit Do
                    Else
                        ' Only the rightmost 7 characters of field 2 are kept; the same value
                        ' stands in as the receiving account when field 3 is empty.
                        sVB_ClientNo = Right(xDelim(sImportLineBuffer, sDelimiter, 2, "", "", ""), 7)
                        sI_Account = xDelim(sImportLineBuffer, sDelimiter, 3, "", "", "")
                        If EmptyString(sI_Account) Then
                            sI_Account = Right(xDelim(sImportLineBuffer, sDelimiter, 2, "", "", ""), 7)
                        End If
                        ' Dates are read as yyyymmdd: the year is the first 4 characters, the
                        ' month the next 2 from position 5, and the day the last 2. If field 4 is
                        ' empty, field 5 gives the payment date.
                        sTmpDate = xDelim(sImportLineBuffer, sDelimiter, 4, "", "", "")
                        If EmptyString(sTmpDate) Then
                            sTmpDate = xDelim(sImportLineBuffer, sDelimiter, 5, "", "", "")
                            dDate_Payment = DateSerial(CInt(Left(sTmpDate, 4)), CInt(Mid(sTmpDate, 5, 2)), CInt(Right(sTmpDate, 2)))
                        Else
                            dDate_Payment = DateSerial(CInt(Left(sTmpDate, 4)), CInt(Mid(sTmpDate, 5, 2)), CInt(Right(sTmpDate, 2)))
                        End If
                        ' The value date falls back to the payment date when field 5 is empty.
                        sTmpDate = xDelim(sImportLineBuffer, sDelimiter, 5, "", "", "")
                        If EmptyString(sTmpDate) Then
                            dDATE_Value = dDate_Payment
                        Else
                            dDATE_Value = DateSerial(CInt(Left(sTmpDate, 4)), CInt(Mid(sTmpDate, 5, 2)), CInt(Right(sTmpDate, 2)))
                        End If
                        ' Both amounts change sign on import. For example, field 17 of "250" gives
                        ' -250. If field 18 flags a credit note, the amount is negated back to
                        ' 250, and that 250 is added to the cargo total.
                        nMON_InvoiceAmount = Val(xDelim(sImportLineBuffer, sDelimiter, 17, "", "", "")) * -1
                        nMON_OriginallyPaidAmount = Val(xDelim(sImportLineBuffer, sDelimiter, 9, "", "", "")) * -1
                        ' Under Option Compare Text, "False" or "FALSE" also count as not a credit
                        ' note. Any other value, including an empty field, counts as one.
                        If xDelim(sImportLineBuffer, sDelimiter, 18, "", "", "") <> "false" Then
                            'Credit note
                            nMON_InvoiceAmount = nMON_InvoiceAmount * -1
                            oCargo.MON_InvoiceAmount = oCargo.MON_InvoiceAmount + nMON_InvoiceAmount
                        End If
                        nMON_TransferredAmount = nMON_InvoiceAmount
                        sE_Name = xDelim(sImportLineBuffer, sDelimiter, 12, "", "", "")
                        sVoucherNo = xDelim(sImportLineBuffer, sDelimiter, 13, "", "", "")
                        sExtraD1 = xDelim(sImportLineBuffer, sDelimiter, 14, "", "", "")
                        sExtraD2 = xDelim(sImportLineBuffer, sDelimiter, 15, "", "", "")
                        ' The currencies are fixed regardless of the file contents; the originally
                        ' paid currency is left as "XXX".
                        sMON_OriginallyPaidCurrency = "XXX"
                        sMON_TransferCurrency = "NOK"
                        sMON_InvoiceCurrency = "NOK"

                        ' Code 510 applies only to an "OCR" line in field 19 that is not a credit
                        ' note. The exact text in field 10 about a credit note from another debtor
                        ' account, or any other combination, gives 603.
                        If xDelim(sImportLineBuffer, sDelimiter, 19, "", "", "") = "OCR" And xDelim(sImportLineBuffer, sDelimiter, 18, "", "", "") = "false" Then
                            If xDelim(sImportLineBuffer, sDelimiter, 10, "", "", "") = "Credit note used from another debtor account" Then
                                sPayCode = "603"
                            Else
                                sPayCode = "510"
                            End If
                        Else
                            sPayCode = "603"
                        End If
                        ' Marks both amounts as set, so later steps take them from this record.
                        bAmountSetInvoice = True
                        bAmountSetTransferred = True
                        sFormatType = "SG_ClientReporting"
                        bInvoiceRecordFound = True
                        bCreateInvoice = True
                        bCheckProfile = True

                    End If


                Case "OCRTOTAL"
                    Exit Do
                Case Else
                    ' Any other record type is reported with error code 10010-007, along with the
                    ' offending line.
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-007", "", "", "", 0)
            End Select

            ' The end-of-stream test runs before the invoice is created below.
            If oFile.AtEndOfStream = True Then
                Exit Do
            End If

            If bCheckProfile Then
                If bProfileInUse Then
                    ' When a profile is in use, the receiving account and own reference choose the
                    ' output file id.
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bCreateInvoice Then
                'Create  invoice-object
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                oInvoice.MON_AccountAmount = oInvoice.MON_InvoiceAmount
                ' Fields 7 and 8 carry the customer and invoice numbers.
                oInvoice.CustomerNo = xDelim(sImportLineBuffer, sDelimiter, 7, "", "", "")
                oInvoice.InvoiceNo = xDelim(sImportLineBuffer, sDelimiter, 8, "", "", "")
                oInvoice.ImportFormat = CShort(iImportFormat)

                oFreetext = oInvoice.Freetexts.Add("")
                ' Fields 10 and 11 are joined with a single space into one free-text line.
                oFreetext.Text = xDelim(sImportLineBuffer, sDelimiter, 10, "", "", "") & " " & xDelim(sImportLineBuffer, sDelimiter, 11, "", "", "")
                bInvoiceAdded = True
                bFirstRecord = True
            End If
            ' The next line is read now, so the caller receives a line that belongs to the
            ' following payment or the total record.
            If bInvoiceRecordFound Then
                'Read next
                sImportLineBuffer = ReadRecords.ReadSGClientReportingRecord(oFile)
                Exit Do
            End If
        Loop

        ReadSGClientReportingFile = sImportLineBuffer

    End Function


    ''' <summary>
    ''' Reads a Finnish domestic payment: a "1" record opens it, any "2" records add more invoices,
    ''' and a second "1" or a "9" closes it. The reader returns the line that stopped it.
    ''' </summary>
    Private Function ReadLM_Domestic_Finland() As String

        Dim oInvoice As Invoice
        Dim bContinue As Boolean
        Dim bInvoiceRecordFound As Boolean
        Dim bInvoiceAdded As Boolean = False
        Dim bFirstRecord As Boolean

        Do While True

            bInvoiceRecordFound = False
            bInvoiceAdded = False
            ' bFirstRecord is set True on every pass, so the profile account check below runs on
            ' each record while a profile is in use.
            bFirstRecord = True

            Select Case Mid$(sImportLineBuffer, 5, 1)
                Case "1"
                    'This record starts a new payment
                    If bContinue = True Then
                        Exit Do
                    Else
                        ' This is a string comparison, so a yyyymmdd cargo date later than 1990
                        ' overrides the date in the file. Otherwise columns 181-186 are prefixed
                        ' with "20" to form the date.
                        If oCargo.DATE_Payment > "19900101" Then
                            dDate_Payment = StringToDate(oCargo.DATE_Payment)
                        Else
                            dDate_Payment = StringToDate("20" & Mid$(sImportLineBuffer, 181, 6))
                        End If
                        ' Columns 7-20 hold the debit account; when they are blank, the cargo's
                        ' account is used.
                        sI_Account = Mid$(sImportLineBuffer, 7, 14)
                        If EmptyString(sI_Account) Then
                            sI_Account = oCargo.I_Account
                        End If
                        sE_Name = Mid$(sImportLineBuffer, 21, 30)
                        sE_Adr1 = Mid$(sImportLineBuffer, 51, 20)
                        sE_Adr2 = Mid$(sImportLineBuffer, 71, 20)
                        sE_Account = Mid$(sImportLineBuffer, 91, 14)
                        ' A payee account that is not already an IBAN is converted to a Finnish
                        ' IBAN.
                        If Not IsIBANNumber(sE_Account, False, False, "") Then
                            sE_Account = CalculateIBAN(sE_Account, "FI")
                        End If
                        sREF_Own = Mid$(sImportLineBuffer, 216, 20)
                        ' When columns 216-235 are blank, the own reference falls back to the
                        ' first 20 characters of the payee name.
                        If EmptyString(sREF_Own) Then
                            sREF_Own = Left(sE_Name, 20)
                        End If
                        sMON_TransferCurrency = "EUR"
                        sMON_InvoiceCurrency = "EUR"
                        sMON_AccountCurrency = "EUR"

                        sFormatType = "LM_Domestic_Finland"
                        sI_CountryCode = "FI"
                        ' Column 6 equal to "9" always gives 150. Otherwise column 108 "1" gives
                        ' 301, and "5" gives 301 only when oCargo.Special is NORMELOR.
                        If Mid$(sImportLineBuffer, 6, 1) <> "9" Then
                            If Mid$(sImportLineBuffer, 108, 1) = "1" Then
                                sPayCode = "301"
                            ElseIf Mid$(sImportLineBuffer, 108, 1) = "5" And oCargo.Special = "NORMELOR" Then
                                sPayCode = "301"
                            Else
                                sPayCode = "150"
                            End If
                        Else
                            sPayCode = "150"
                        End If
                        ' Every payment read here is domestic.
                        sPayType = "D"

                        bInvoiceAdded = True

                    End If

                ' Re-reads the same columns over the current payment, but without the account
                ' fallback, the IBAN conversion or the date. It also skips the bContinue test, so
                ' it always adds another invoice to the open payment.
                Case "2"
                    'This is a continuation record, just for some overlapping names, participants etc.
                    sI_Account = Mid$(sImportLineBuffer, 7, 14)
                    sE_Name = Mid$(sImportLineBuffer, 21, 30)
                    sE_Adr1 = Mid$(sImportLineBuffer, 51, 20)
                    sE_Adr2 = Mid$(sImportLineBuffer, 71, 20)
                    sE_Account = Mid$(sImportLineBuffer, 91, 14)
                    sREF_Own = Mid$(sImportLineBuffer, 216, 20)
                    sMON_TransferCurrency = "EUR"
                    sMON_InvoiceCurrency = "EUR"
                    sMON_AccountCurrency = "EUR"

                    sFormatType = "LM_Domestic_Finland"
                    If Mid$(sImportLineBuffer, 6, 1) <> "9" Then
                        If Mid$(sImportLineBuffer, 108, 1) = "1" Then
                            sPayCode = "301"
                        ElseIf Mid$(sImportLineBuffer, 108, 1) = "5" And oCargo.Special = "NORMELOR" Then
                            sPayCode = "301"
                        Else
                            sPayCode = "150"
                        End If
                    Else
                        sPayCode = "150"
                    End If
                    sPayType = "D"

                    bInvoiceAdded = True

                ' A "9" record ends the batch and is returned to the caller.
                Case "9"
                    bInvoiceRecordFound = False
                    bInvoiceAdded = False
                    Exit Do
                Case Else
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-007", "", "", "", 0)
            End Select

            If oFile.AtEndOfStream = True Then
                Exit Do
            End If
            If bFirstRecord Then
                If bProfileInUse Then
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If
            If bInvoiceAdded Then
                'Create  invoice-object
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.ImportFormat = CShort(iImportFormat)
                oInvoice.VB_Profile = oProfile
                ' The invoice import starts on the same line the payment fields came from. Its
                ' return value becomes the line examined on the next pass.
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                bContinue = True
            Else
                'Do not add invoice-object
            End If
            ' This stops once an invoice has been imported and the file has no more lines.
            If bContinue = True And oFile.AtEndOfStream = True Then
                Exit Do
            End If
        Loop

        ' This runs once, after every invoice of this payment is in oInvoices.
        AddInvoiceAmountOnPayment()

        ReadLM_Domestic_Finland = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Reads a Finnish international payment from a "1" record, skipping optional "L" records. A
    ''' second "1" or a "9" closes the payment. The invoices are parsed by Invoice.Import, just as
    ''' in the domestic reader.
    ''' </summary>
    Private Function ReadLUM_International_Finland() As String

        Dim oInvoice As Invoice
        Dim bContinue As Boolean
        Dim bInvoiceRecordFound As Boolean
        Dim bInvoiceAdded As Boolean = False
        Dim sTmpDATE_Payment As String
        Dim bFirstRecord As Boolean

        Do While True

            bInvoiceRecordFound = False
            bInvoiceAdded = False
            bFirstRecord = True

            Select Case Mid$(sImportLineBuffer, 5, 1)

                Case "1"
                    'This record starts a new payment
                    If bContinue = True Then
                        Exit Do
                    Else
                        sPayType = "I"
                        ' Columns 7-146 hold the payee name and three address lines, each 35
                        ' characters wide.
                        sE_Name = Mid$(sImportLineBuffer, 7, 35)
                        sE_Adr1 = Mid$(sImportLineBuffer, 42, 35)
                        sE_Adr2 = Mid$(sImportLineBuffer, 77, 35)
                        sE_Adr3 = Mid$(sImportLineBuffer, 112, 35)
                        sE_CountryCode = Mid$(sImportLineBuffer, 147, 2)
                        sBANK_SWIFTCode = Mid$(sImportLineBuffer, 149, 11)
                        sBANK_Name = Mid$(sImportLineBuffer, 160, 35)
                        ' A bank name starting with "//" carries a branch code instead. For
                        ' example, "//SC123456" gives type SortCode and branch "123456". The full
                        ' text stays in sBANK_Name.
                        If Mid$(sImportLineBuffer, 160, 2) = "//" Then
                            sBANK_BranchNo = Trim$(Mid$(sImportLineBuffer, 162, 33))
                            Select Case Left$(sBANK_BranchNo, 2)
                                Case "FW"
                                    'Fedwire
                                    eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
                                    sBANK_BranchNo = Mid$(sBANK_BranchNo, 3)
                                Case "SC"
                                    'SortCode
                                    eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                                    sBANK_BranchNo = Mid$(sBANK_BranchNo, 3)
                                Case "BL"
                                    'Bankleitzahl (only in Germany)
                                    sBANK_BranchNo = Mid$(sBANK_BranchNo, 3)
                                    eBANK_BranchType = BabelFiles.BankBranchType.Bankleitzahl
                                Case "CH"
                                    'Chips
                                    sBANK_BranchNo = Mid$(sBANK_BranchNo, 3)
                                    eBANK_BranchType = BabelFiles.BankBranchType.Chips
                                ' An unknown prefix clears the branch number, and the branch type
                                ' is left unchanged.
                                Case Else
                                    'No branchtype used
                                    sBANK_BranchNo = vbNullString
                            End Select

                        End If
                        ' The payee account in columns 300-333 is kept as given, without IBAN
                        ' conversion.
                        sBANK_Adr1 = Mid$(sImportLineBuffer, 195, 35)
                        sBANK_Adr2 = Mid$(sImportLineBuffer, 230, 35)
                        sBANK_Adr3 = Mid$(sImportLineBuffer, 265, 35)
                        sE_Account = Mid$(sImportLineBuffer, 300, 34)
                        sMON_InvoiceCurrency = Mid$(sImportLineBuffer, 489, 3)
                        sFRW_ForwardContractNo = Mid$(sImportLineBuffer, 495, 14)

                        ' "J" in column 510 (or "j", given Option Compare Text) sets only domestic
                        ' charges on the payer. Any other value sets both domestic and foreign
                        ' charges on the payer.
                        If Mid(sImportLineBuffer, 510, 1) = "J" Then
                            bMON_ChargeMeDomestic = True
                            bMON_ChargeMeAbroad = False
                        Else
                            bMON_ChargeMeDomestic = True
                            bMON_ChargeMeAbroad = True
                        End If
                        ' The cargo date wins, as in the domestic reader. Otherwise columns
                        ' 511-518 are read in ddmmyyyy order, and eight zeros mean today's date.
                        If oCargo.DATE_Payment > "19900101" Then
                            dDate_Payment = StringToDate(oCargo.DATE_Payment)
                        Else
                            sTmpDATE_Payment = Mid$(sImportLineBuffer, 511, 8)
                            If sTmpDATE_Payment = "00000000" Then
                                dDate_Payment = DateSerial(Year(Today), Month(Today), VB.Day(Today))
                            Else
                                ' This reorders ddmmyyyy into yyyymmdd: the last 4 characters,
                                ' then characters 3-4, then the first 2.
                                sTmpDATE_Payment = Right$(sTmpDATE_Payment, 4) & Mid$(sTmpDATE_Payment, 3, 2) & Left$(sTmpDATE_Payment, 2)
                                dDate_Payment = StringToDate(sTmpDATE_Payment)
                            End If
                        End If

                        ' The rate is stored as 5 integer digits followed by 6 decimals. For
                        ' example, "00010" and "500000" become "00010.500000", which Val reads as
                        ' 10.5.
                        If Len(Trim$(Mid$(sImportLineBuffer, 534, 11))) > 0 Then
                            nERA_ExchRateAgreed = Val(Trim$(Mid$(sImportLineBuffer, 534, 5) & "." & Mid$(sImportLineBuffer, 539, 6)))
                        End If

                        ' Leading zeros are stripped from the debit account in columns 545-558.
                        sI_Account = RemoveLeadingCharacters(Mid$(sImportLineBuffer, 545, 14), "0")
                        sMON_AccountCurrency = Mid$(sImportLineBuffer, 559, 3)
                        ' The account amount in columns 562-575 is converted as it stands.
                        nMON_AccountAmount = CDbl(Mid$(sImportLineBuffer, 562, 14))

                        bInvoiceAdded = True
                        bInvoiceRecordFound = False

                    End If

                ' Sets only the flag that makes the reader fetch the next line; no invoice is
                ' created for it.
                Case "L"
                    'This record is optional and is a continuation record for
                    'full payee name and address
                    bInvoiceRecordFound = True
                    bInvoiceAdded = False

                ' Ends the batch, leaving the "9" line for the caller.
                Case "9"
                    bInvoiceRecordFound = False
                    bInvoiceAdded = False
                    Exit Do
                Case Else
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-007", "", "", "", 0)
            End Select

            If oFile.AtEndOfStream = True Then
                Exit Do
            End If

            If bFirstRecord Then
                If bProfileInUse Then
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bInvoiceRecordFound Then
                ' The next line is fetched only after an "L" record; for a "1" record, the invoice
                ' import advances the buffer instead.
                sImportLineBuffer = ReadRecords.ReadLUM_International_FinlandRecord(oFile)
            End If

            If bInvoiceAdded Then
                'Create  invoice-object
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.ImportFormat = CShort(iImportFormat)
                oInvoice.VB_Profile = oProfile
                ' The invoice reads from the payment line onward and returns the next unconsumed
                ' line.
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                bContinue = True
            Else
                'Do not add invoice-object
            End If

        Loop

        ' This runs once, after the loop has added every invoice of the payment.
        AddInvoiceAmountOnPayment()

        ReadLUM_International_Finland = sImportLineBuffer

    End Function


End Class
