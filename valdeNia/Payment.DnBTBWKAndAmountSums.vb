' Turns lines of bank files into one Payment with its Invoice children, and keeps payment and
' invoice amounts in step. Each Read function starts with the payment's first line already in
' sImportLineBuffer. It fills payment fields from fixed columns or from semicolon-separated
' fields, and hands the line to Invoice.Import whenever an invoice begins; Import reads on from
' the shared oFile and returns the next unread line. Each Read function returns the first line it
' did not consume, so the caller can start the next payment there. Option Compare Text makes every
' string comparison here, such as record and currency codes, ignore case.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment

    ''' <summary>
    ''' Reads one payment whose records start with a two-character code: the first "25" line is the
    ''' payment header, each "26" line starts an invoice, and a "25" after invoices marks the next
    ''' payment. The loop ends at a "27" line, an unknown code or end of file, and the current line
    ''' is returned.
    ''' </summary>
    Private Function ReadMiderel_Innbet_Ktoinf_utl() As String
        Dim oInvoice As Invoice
        Dim bFirstRecordRead As Boolean
        Dim bInvoiceRead As Boolean
        Dim bLastRecordRead As Boolean
        Dim bInvoicesAdded As Boolean
        Dim bDoInvoice As Boolean
        Dim sTempDate As String

        bInvoicesAdded = False
        bLastRecordRead = False

        Do While True
            bDoInvoice = False
            Select Case Left(sImportLineBuffer, 2)
                Case "25"
                    ' bFirstRecordRead becomes True only after an invoice is imported, so the
                    ' first "25" is parsed as the header and a later one ends this payment without
                    ' consuming the line.
                    If bFirstRecordRead = True Then
                        If bInvoicesAdded = True Then
                            Exit Do
                        End If
                        bInvoiceRead = False
                        bDoInvoice = True
                    Else
                        ' Beløp
                        sTempDate = Mid$(sImportLineBuffer, 19, 17)
                        ' A digit as the last of the 17 amount characters means a plain amount
                        ' read by Val; any other last character sends the field through
                        ' TranslateSignedAmount. All three amount fields get the same value.
                        If IsNumeric(Right$(sTempDate, 1)) Then
                            nMON_InvoiceAmount = Val(sTempDate)
                            nMON_TransferredAmount = nMON_InvoiceAmount
                            nMON_AccountAmount = nMON_InvoiceAmount
                        Else
                            nMON_InvoiceAmount = TranslateSignedAmount(sTempDate, BabelFiles.Bank.No_Bank_Specified, BabelFiles.FileType.Unknown)
                            nMON_TransferredAmount = nMON_InvoiceAmount
                            nMON_AccountAmount = nMON_InvoiceAmount
                        End If

                        ' Characters 3-8 hold a two-digit year, month and day; prefixing "20"
                        ' builds a yyyyMMdd string cut at positions 1-4, 5-6 and 7-8. The value
                        ' date uses characters 9-14 the same way.
                        sTempDate = "20" & Mid$(sImportLineBuffer, 3, 6)
                        dDate_Payment = DateSerial(CInt(Mid$(sTempDate, 1, 4)), CInt(Mid$(sTempDate, 5, 2)), CInt(Mid$(sTempDate, 7, 2)))

                        sTempDate = "20" & Mid$(sImportLineBuffer, 9, 6)
                        dDATE_Value = DateSerial(CInt(Mid$(sTempDate, 1, 4)), CInt(Mid$(sTempDate, 5, 2)), CInt(Mid$(sTempDate, 7, 2)))

                        sPayType = "D"
                        ' Characters 15-18 are mapped to the pay code with MT940 as the format.
                        sPayCode = bbSetPayCode(Mid(sImportLineBuffer, 15, 4), "D", "MT940", True, "", "", BabelFiles.CountryName.Unknown, "", BabelFiles.Bank.No_Bank_Specified)

                        sREF_Bank1 = Trim$(Mid(sImportLineBuffer, 36, 16))

                        ' Currency, debit account and the second bank reference are not in the
                        ' line; they come from oCargo.
                        sMON_InvoiceCurrency = oCargo.MONCurrency
                        sMON_TransferCurrency = oCargo.MONCurrency

                        sI_Account = oCargo.I_Account

                        sREF_Bank2 = oCargo.REF

                        ' Here bInvoiceRead only means "advance to the next line", and
                        ' bLastRecordRead makes the profile check below run for this header.
                        bInvoiceRead = True
                        bDoInvoice = False
                        bLastRecordRead = True
                    End If

                Case "26"
                    ' Volum
                    bInvoiceRead = False
                    ' The "26" line is not consumed here; it is passed unread to Invoice.Import
                    ' below.
                    bDoInvoice = True

                ' The "27" line stays in the buffer and is returned, so the caller sees it next.
                Case "27"
                    ' Gebyrer
                    Exit Do

                Case Else
                    ' Any other code is reported as import error 10010-001 and ends the payment,
                    ' with that line still in the buffer.
                    BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-001", "", "", "", 0)
                    Exit Do
            End Select

            If bLastRecordRead = True Then
                If bProfileInUse = True Then
                    iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bInvoiceRead = True Then
                ' At end of file the buffer is emptied instead of read.
                If oFile.AtEndOfStream Then sImportLineBuffer = "" Else sImportLineBuffer = oFile.ReadLine()
            End If
            If bDoInvoice Then
                bInvoicesAdded = True
                ' Each invoice gets the payment's current amounts before Import parses its lines;
                ' Import returns the first line after the invoice, which the loop examines next.
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                'New 26092016
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                oInvoice.MON_AccountAmount = nMON_AccountAmount
                oInvoice.ImportFormat = iImportFormat
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                bFirstRecordRead = True
            End If

            If oFile.AtEndOfStream = True Then Exit Do

        Loop

        '21.12.2005 - Added nMON_OriginallyPaidAmount = nMON_InvoiceAmount
        nMON_OriginallyPaidAmount = nMON_InvoiceAmount

        ReadMiderel_Innbet_Ktoinf_utl = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads one payment from fixed-width records keyed by their first eight characters: the first
    ''' 940SWI02 is the header, 940SWI03 adds name and address, 940SWI05 sets the currency and ends
    ''' the payment, 940SWI07 starts an invoice, and any other code ends it. Header and address
    ''' records are followed by ReadDnBTBWKRecord; invoice records go to Invoice.Import.
    ''' </summary>
    Private Function ReadDnBTBWK() As String
        Dim oInvoice As Invoice
        Dim sLine1 As String
        Dim bLastRecordRead As Boolean
        Dim bFirstRecordRead As Boolean
        Dim bInvoiceRead As Boolean
        Dim bInvoicesAdded As Boolean
        Dim sTempLine As String

        Do While True
            bInvoiceRead = False
            bLastRecordRead = False
            sTempLine = Left$(sImportLineBuffer, 8)
            If sTempLine = "940SWI02" Then
                ' A further 940SWI02 after invoices were added ends this payment, unless oInvoices
                ' is empty; then the line is imported as an invoice and the header fields keep
                ' their first values.
                If bInvoicesAdded = True Then
                    If oInvoices.Count = 0 Then
                        ' Vi har kommet til en ny betalingsoppdrag.
                        ' Vi sjekker en ekstra gang på evt FI02-records og legger disse på samme betaling
                        bInvoiceRead = True
                        bFirstRecordRead = False
                    Else
                        bLastRecordRead = False
                        bInvoiceRead = False
                        bFirstRecordRead = False
                        Exit Do
                    End If
                Else
                    sPayCode = bbSetPayCode(Mid$(sImportLineBuffer, 119, 4), "", "MT940", True, "", "", BabelFiles.CountryName.Unknown, "", BabelFiles.Bank.No_Bank_Specified)
                    sFormatType = "DnBTBWK"

                    sI_Account = Trim$(Mid$(sImportLineBuffer, 42, 35))

                    sLine1 = Mid$(sImportLineBuffer, 97, 4)
                    ' Only month and day (columns 97-100) are given, so the current year is
                    ' assumed; a result more than one day in the future moves back one year, e.g.
                    ' a December record read in January lands in the previous December.
                    dDate_Payment = DateSerial(Year(Now()), CInt(Mid$(sLine1, 1, 2)), CInt(Mid$(sLine1, 3, 2)))
                    ' 18.11.2015 - Can be problems at the end of the year Now-1
                    If dDate_Payment > Date.FromOADate(Now.ToOADate + 1) Then
                        dDate_Payment = DateSerial(Year(Now()) - 1, CInt(Mid$(sLine1, 1, 2)), CInt(Mid$(sLine1, 3, 2)))
                    End If

                    ' Columns 91-96 hold the value date as two-digit year, month and day, with
                    ' "20" prefixed to the year.
                    sLine1 = Mid$(sImportLineBuffer, 91, 6)
                    ' 26.10.2016 added Year Human 2000 ;-)
                    dDATE_Value = DateSerial(CInt("20" & Mid$(sLine1, 1, 2)), CInt(Mid$(sLine1, 3, 2)), CInt(Mid$(sLine1, 5, 2)))

                    sREF_Bank1 = Trim$(Mid$(sImportLineBuffer, 163, 28))
                    ' 04.02.2014 - added Trim
                    sREF_Bank2 = Trim$(Mid$(sImportLineBuffer, 157, 6))

                    ' Val reads the 15-character amount at column 104; a sign code of "D" or "RC"
                    ' in columns 101-102 makes it negative, e.g. 1500 with "D" becomes -1500.
                    nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 104, 15))

                    If Trim$(Mid$(sImportLineBuffer, 101, 2)) = "D" Or Trim$(Mid$(sImportLineBuffer, 101, 2)) = "RC" Then
                        nMON_InvoiceAmount = nMON_InvoiceAmount * -1
                    End If
                    nMON_AccountAmount = nMON_InvoiceAmount

                    ' Valuta kode
                    sMON_AccountCurrency = oCargo.MONCurrency
                    ' These oCargo currencies are replaced if a 940SWI05 record follows.
                    sMON_InvoiceCurrency = oCargo.MONCurrency
                    sMON_TransferCurrency = oCargo.MONCurrency

                    bLastRecordRead = True
                    bFirstRecordRead = True
                    bInvoiceRead = False
                End If
            ElseIf sTempLine = "940SWI03" Then
                ' Try to get name and address
                If (Mid$(sImportLineBuffer, 91, 1)) = "1" Then
                    ' A "1" in column 91 marks the name line; any other value is read as a second
                    ' address line with a 4-character zip and a city.
                    sE_Name = Trim$(Mid$(sImportLineBuffer, 92, 32))
                    sE_Adr1 = Trim$(Mid$(sImportLineBuffer, 124, 32))
                Else
                    sE_Adr2 = Trim$(Mid$(sImportLineBuffer, 92, 32))
                    sE_Zip = Trim$(Mid$(sImportLineBuffer, 124, 4))
                    sE_City = Trim$(Mid$(sImportLineBuffer, 129, 26))
                End If
                bFirstRecordRead = True
                bInvoiceRead = False
            ElseIf sTempLine = "940SWI05" Then
                ' Columns 98-100 give the currency; the loop exits without reading on, so this
                ' record is returned as the next line.
                sMON_InvoiceCurrency = Mid$(sImportLineBuffer, 98, 3)
                sMON_TransferCurrency = Mid$(sImportLineBuffer, 98, 3)
                sMON_AccountCurrency = Mid$(sImportLineBuffer, 98, 3)
                Exit Do
            ElseIf sTempLine = "940SWI07" Then
                ' The 940SWI07 line is not read past here; Invoice.Import starts from it.
                bInvoiceRead = True
                bFirstRecordRead = False
            Else
                Exit Do
            End If

            If bLastRecordRead = True Then
                ' Check if a profile exists for account myself
                If bProfileInUse = True Then
                    iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bFirstRecordRead = True Then
                ' The next record is read here only after header and address records, since
                ' Invoice.Import reads its own lines.
                sImportLineBuffer = ReadDnBTBWKRecord(oFile)
            End If

            If bInvoiceRead = True Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                'New 30.11.2015
                oInvoice.ImportFormat = iImportFormat
                ' Every invoice is given the header amount as both invoice and transferred amount.
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_AccountAmount = nMON_AccountAmount
                'NEW 14.04.2017
                oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                bInvoicesAdded = True
            End If

            If oFile.AtEndOfStream = True Then Exit Do
        Loop

        ' The payment amount comes from the header, so invoice amounts are summed only when the
        ' header amount was zero.
        Call AddInvoiceAmountOnPayment() 'Updated 25.10.2018

        nMON_TransferredAmount = nMON_InvoiceAmount  'Equal on Payment and Invoice

        ReadDnBTBWK = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Reads one payment from a single semicolon-separated line with double-quote text delimiters;
    ''' the loop body always runs once. Field 11 holds the currency, 12 a SWIFT code, 13 an account,
    ''' 14 a branch number and 15 a priority flag, and together they choose a domestic NOK payment
    ''' (type D) or an international one (type I).
    ''' </summary>
    Private Function ReadVelrizaOutgoing() As String
        Dim oInvoice As Invoice
        Dim bFirstRecordRead As Boolean
        Dim bInvoiceRead As Boolean
        Dim bInvoicesAdded As Boolean
        Dim sTempDate As String

        bInvoicesAdded = False

        Do While True
            bInvoiceRead = True
            bFirstRecordRead = True

            sFormatType = "VelrizaOutgoing"
            sPayCode = "150"
            sI_Account = Trim$(xDelim(sImportLineBuffer, ";", 1, """", "", ""))

            sTempDate = Trim$(xDelim(sImportLineBuffer, ";", 2, """", "", ""))
            ' Field 2 is read as yyyyMMdd: first four characters the year, characters 5-6 the
            ' month, the last two the day.
            dDate_Payment = DateSerial(CInt(Left$(sTempDate, 4)), CInt(Mid$(sTempDate, 5, 2)), CInt(Right$(sTempDate, 2)))

            sREF_Own = Trim$(xDelim(sImportLineBuffer, ";", 3, """", "", ""))
            ' Spaces are removed anywhere in the receiver account, not just trimmed.
            sE_Account = Replace(xDelim(sImportLineBuffer, ";", 4, """", "", ""), " ", "")
            sPayCode = "150"
            sE_Name = Trim$(xDelim(sImportLineBuffer, ";", 5, """", "", ""))
            sE_Adr1 = Trim$(xDelim(sImportLineBuffer, ";", 6, """", "", ""))
            sE_Zip = Trim$(xDelim(sImportLineBuffer, ";", 7, """", "", ""))
            sE_City = Trim$(xDelim(sImportLineBuffer, ";", 8, """", "", ""))
            sPayType = "D"
            sE_CountryCode = "NO"
            If Not EmptyString(xDelim(sImportLineBuffer, ";", 11, """", "", "")) Then
                ' With a currency present, the payment stays plain NOK only when fields 12 and 13
                ' are both empty and the currency is NOK; an empty currency also gives NOK.
                If Not EmptyString(xDelim(sImportLineBuffer, ";", 12, """", "", "")) Or Not EmptyString(xDelim(sImportLineBuffer, ";", 13, """", "", "")) Or xDelim(sImportLineBuffer, ";", 11, """", "", "") <> "NOK" Then
                    ' NOK with "NO" at characters 5-6 of field 12, the country position of a SWIFT
                    ' code, and field 13 starting with "NO" is still domestic.
                    If xDelim(sImportLineBuffer, ";", 11, """", "", "") = "NOK" And Mid(xDelim(sImportLineBuffer, ";", 12, """", "", ""), 5, 2) = "NO" And Mid(xDelim(sImportLineBuffer, ";", 13, """", "", ""), 1, 2) = "NO" Then
                        sPayType = "D"
                        sMON_TransferCurrency = "NOK"
                        sMON_InvoiceCurrency = "NOK"
                        sMON_AccountCurrency = "NOK"
                        nMON_AccountExchRate = 100
                        nMON_LocalExchRate = 100
                    Else
                        ' A USD payment with a branch number in field 14 becomes a Fedwire payment
                        ' to the US, using field 13 as the account when present.
                        If xDelim(sImportLineBuffer, ";", 11, """", "", "") = "USD" And Not EmptyString(xDelim(sImportLineBuffer, ";", 14, """", "", "")) Then
                            sBANK_BranchNo = xDelim(sImportLineBuffer, ";", 14, """", "", "")
                            eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
                            sE_CountryCode = "US"
                            If Not EmptyString(xDelim(sImportLineBuffer, ";", 13, """", "", "")) Then sE_Account = xDelim(sImportLineBuffer, ";", 13, """", "", "")
                            sPayType = "I"
                            sMON_TransferCurrency = "USD"
                            sMON_InvoiceCurrency = "USD"
                            sMON_AccountCurrency = "USD"
                        Else
                            ' Otherwise the currency comes from field 11 and the country from
                            ' characters 5-6 of the upper-cased SWIFT code; with field 12 empty
                            ' the country stays NO.
                            sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ";", 11, """", "", "")
                            sMON_TransferCurrency = sMON_InvoiceCurrency
                            sBANK_SWIFTCode = xDelim(sImportLineBuffer, ";", 12, """", "", "").ToUpper
                            If Not EmptyString(xDelim(sImportLineBuffer, ";", 13, """", "", "")) Then sE_Account = xDelim(sImportLineBuffer, ";", 13, """", "", "")
                            If Not EmptyString(sBANK_SWIFTCode) Then
                                sE_CountryCode = Mid(sBANK_SWIFTCode, 5, 2)
                            End If
                            sPayType = "I"
                        End If

                    End If
                    ' Priority is set only on this path when field 15 is "J"; nothing here clears
                    ' it.
                    If xDelim(sImportLineBuffer, ";", 15, """", "", "") = "J" Then bPriority = True
                Else
                    sMON_TransferCurrency = "NOK"
                    sMON_InvoiceCurrency = "NOK"
                    sMON_AccountCurrency = "NOK"
                    nMON_AccountExchRate = 100
                    nMON_LocalExchRate = 100
                End If
            Else
                sMON_TransferCurrency = "NOK"
                sMON_InvoiceCurrency = "NOK"
                sMON_AccountCurrency = "NOK"
                nMON_AccountExchRate = 100
                nMON_LocalExchRate = 100
            End If

            If bFirstRecordRead = True Then
                If bProfileInUse = True Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bInvoiceRead = True Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                bInvoicesAdded = True
            End If

            Exit Do
        Loop
        ' Zeroing the amount makes AddInvoiceAmountOnPayment rebuild it from the invoice, e.g. one
        ' invoice of 250 gives a payment of 250.
        nMON_InvoiceAmount = 0
        AddInvoiceAmountOnPayment()
        ReadVelrizaOutgoing = sImportLineBuffer

    End Function

#Region "New Amoalgamated Functions"

    ''' <summary>
    ''' Sums MON_TransferredAmount over all invoices only when the payment's transferred amount is
    ''' zero; a nonzero amount is kept. Example: zero with invoices of 100 and 250 gives 350.
    ''' bAmountSetInvoice is set either way and the result is always True.
    ''' </summary>
    Public Function AddTransferredAmountOnPayment() As Boolean
        Dim oInvoice As Invoice

        ' Add all invoiceamounts to payment
        If nMON_TransferredAmount = 0 Then
            ' 23.09.2010 added next For Each
            For Each oInvoice In Invoices
                nMON_TransferredAmount = nMON_TransferredAmount + oInvoice.MON_TransferredAmount
            Next oInvoice
        End If
        bAmountSetInvoice = True

        oInvoice = Nothing

        AddTransferredAmountOnPayment = True

    End Function
    ''' <summary>
    ''' Same rule for the invoice amount: summed from the invoices only when nMON_InvoiceAmount is
    ''' zero, so an amount read from a header is kept.
    ''' </summary>
    Public Function AddInvoiceAmountOnPayment() As Boolean
        Dim oInvoice As Invoice

        ' Add all invoiceamounts to payment
        If nMON_InvoiceAmount = 0 Then
            ' 23.09.2010 added next For Each
            For Each oInvoice In Invoices
                nMON_InvoiceAmount = nMON_InvoiceAmount + oInvoice.MON_InvoiceAmount
            Next oInvoice
        End If
        bAmountSetInvoice = True

        oInvoice = Nothing

        AddInvoiceAmountOnPayment = True

    End Function

#End Region

    ''' <summary>
    ''' Splits the payment's transferred amount across invoices. When transferred and invoice
    ''' amounts are equal, each invoice copies its own invoice amount; otherwise, if neither is
    ''' zero, only invoices with MATCH_Final get a share.
    ''' </summary>
    Private Function AddTransferedAmountOnInvoice() As Boolean

        Dim iCounter As Integer
        Dim iCounterInvoices As Integer
        Dim ndiff As Double
        Dim ntotalTransferredAmount As Double
        Dim nInvAmount_VS_PayAmount As Double
        Dim oInvoice As Invoice

        If nMON_TransferredAmount = nMON_InvoiceAmount Then
            For Each oInvoice In Invoices
                oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
            Next oInvoice
        Else
            ' this part uses Invoice.MATCH_Final

            If nMON_InvoiceAmount = 0 OrElse nMON_TransferredAmount = 0 Then
            Else
                ' Nothing changes when either payment amount is zero, which also keeps the
                ' division below from dividing by zero.
                For Each oInvoice In Invoices
                    If oInvoice.MATCH_Final Then
                        ' The share is measured against the payment's invoice amount, not the sum
                        ' of final invoices. Example: payment invoice amount 300, transferred 100,
                        ' three final invoices of 100 each get Round(33.33) = 33, total 99.
                        nInvAmount_VS_PayAmount = oInvoice.MON_InvoiceAmount / nMON_InvoiceAmount
                        ' Math.Round to 0 digits uses banker's rounding, so a share of 2.5 becomes
                        ' 2. The remainder step below makes the shares add up to the
                        ' rounded sum of the unrounded shares.
                        oInvoice.MON_TransferredAmount = System.Math.Round(nMON_TransferredAmount * nInvAmount_VS_PayAmount, 0)
                        ntotalTransferredAmount = ntotalTransferredAmount + oInvoice.MON_TransferredAmount
                        ' ndiff first collects the unrounded shares, 100 in the example, for
                        ' comparison with the rounded total.
                        ndiff = ndiff + nMON_TransferredAmount * nInvAmount_VS_PayAmount
                    End If
                Next oInvoice

                ' ndiff becomes rounded unrounded total minus rounded total: 100 - 99 = 1 in the
                ' example.
                ndiff = System.Math.Round(ndiff, 0) - ntotalTransferredAmount

                iCounterInvoices = 0
                ' The difference is spread one unit at a time from the first invoice onward,
                ' skipping non-final invoices by repeating the count; in the example the first
                ' invoice becomes 34 and the others stay 33. A negative ndiff subtracts instead.
                For iCounter = 1 To Math.Abs(ndiff)
                    iCounterInvoices = iCounterInvoices + 1
                    If Invoices.Item(iCounterInvoices).MATCH_Final Then
                        If ndiff < 0 Then
                            Invoices.Item(iCounterInvoices).MON_TransferredAmount = Invoices.Item(iCounterInvoices).MON_TransferredAmount - 1
                        Else
                            Invoices.Item(iCounterInvoices).MON_TransferredAmount = Invoices.Item(iCounterInvoices).MON_TransferredAmount + 1
                        End If
                    Else
                        ' Repeat for
                        iCounter = iCounter - 1
                    End If
                Next

            End If

        End If

        oInvoice = Nothing

        AddTransferedAmountOnInvoice = True

    End Function
End Class
