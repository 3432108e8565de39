' Parses single incoming-payment records from five bank import formats into the shared fields of
' the partial Payment class, with one reader per format. Each reader takes fields from the current
' record in sImportLineBuffer, by fixed character positions or by comma or semicolon columns. It
' fills payment-level fields such as accounts, amount, dates, currencies, pay type and pay code,
' then adds an Invoice to the payment's invoice collection. When a profile is in use,
' CheckAccountNo sets iFilenameOut_ID from the debit account and own reference. The Zennolor and
' Velrera readers fetch the next record themselves, the Swedbank reader gets it back from
' Invoice.Import, and the two CSV readers return the buffer unchanged.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Public Class Payment
    ''' <summary>
    ''' Reads one comma-delimited salary record into a GBP payment with a single invoice, then reads
    ''' ahead and returns the next record for the caller.
    ''' </summary>
    Private Function ReadZennolor_Oil() As String
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bFreetextExists As Boolean
        Dim sFreetext As String
        Dim bx As Boolean
        Dim sDateString As String

        bCancel = False
        bFreetextExists = False
        bx = True
        sFormatType = "Zennolor_Oil" 'New

        ' Account No
        sImportLineBuffer = Trim(sImportLineBuffer)
        ' The buffer was trimmed first, so leading blanks cannot shift the column count that
        ' xDelim uses for the debit account, sort code, beneficiary account, amount, name, date
        ' and freetext.
        sI_Account = Trim(xDelim(sImportLineBuffer, ",", 13, "", "", ""))
        eBANK_BranchType = BabelFiles.BankBranchType.SortCode
        sBANK_BranchNo = Trim(xDelim(sImportLineBuffer, ",", 25, "", "", ""))
        sE_Account = Trim(xDelim(sImportLineBuffer, ",", 31, "", "", ""))
        ' 18.09.2003 - Pad with leading 0
        sE_Account = PadLeft(sE_Account, 8, "0")
        nMON_InvoiceAmount = ConvertToAmount(Trim(Trim(xDelim(sImportLineBuffer, ",", 17, "", "", ""))), "", ".", True, False)
        sE_Name = Trim(xDelim(sImportLineBuffer, ",", 33, "", "", ""))
        sDateString = Trim(xDelim(sImportLineBuffer, ",", 19, "", "", ""))
        ' The date must be eight digits as day, month, year: the last four characters are the
        ' year, characters 3–4 the month and the first two the day. A separator such as "/" at
        ' position 3 would make CInt fail.
        dDate_Payment = DateSerial(CInt(VB.Right(sDateString, 4)), CInt(Mid(sDateString, 3, 2)), CInt(VB.Left(sDateString, 2)))
        ' The beneficiary name doubles as the own reference, so it is also what CheckAccountNo
        ' receives as the reference.
        sREF_Own = sE_Name
        sPayType = "M"
        sPayCode = "200"
        sFreetext = Trim(xDelim(sImportLineBuffer, ",", 37, "", "", ""))
        ' An empty freetext column falls back to "Salaries", so every invoice carries one freetext
        ' line.
        If EmptyString(sFreetext) Then
            sFreetext = "Salaries"
        End If
        sMON_TransferCurrency = "GBP"
        sMON_InvoiceCurrency = "GBP"
        sMON_AccountCurrency = "GBP"
        nMON_AccountExchRate = 100
        nMON_LocalExchRate = 100

        oInvoice = oInvoices.Add("")
        oInvoice.objFile = oFile
        oInvoice.VB_Profile = oProfile
        oInvoice.ImportFormat = iImportFormat
        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
        oInvoice.REF_Own = sREF_Own
        oFreetext = oInvoice.Freetexts.Add("")
        oFreetext.Text = sFreetext

        If bx Then
            If bProfileInUse Then
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If
        ' At end of stream the buffer becomes Nothing, and Len(Nothing) is 0, so the next check
        ' turns it into "". Any record shorter than 50 characters is returned as empty as well.
        If Not oFile.AtEndOfStream Then
            sImportLineBuffer = ReadGenericRecord(oFile, False)
        Else
            sImportLineBuffer = Nothing
        End If
        If Len(sImportLineBuffer) < 50 Then sImportLineBuffer = ""


        ' XNET 04.09.2011 - added the next line
        AddInvoiceAmountOnPayment()

        ReadZennolor_Oil = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads one fixed-width, 100-character BACS record into a GBP payment dated today, then reads
    ''' ahead like the Zennolor reader.
    ''' </summary>
    Private Function ReadVelreraBACS() As String
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bFreetextExists As Boolean
        Dim bx As Boolean

        bCancel = False
        bFreetextExists = False
        bx = True
        sFormatType = "VelreraBACS" 'New

        ' A record of any other length skips parsing and invoice creation. The account check and
        ' the read-ahead still run, using field values left from the previous record.
        If Len(sImportLineBuffer) = 100 Then

            ' Account No
            sI_Account = Trim(Mid(sImportLineBuffer, 24, 8))
            eBANK_BranchType = BabelFiles.BankBranchType.SortCode
            sBANK_BranchNo = Trim(Mid(sImportLineBuffer, 1, 6))
            sE_Account = Trim(Mid(sImportLineBuffer, 7, 8))
            ' 18.09.2003 - Pad with leading 0
            sE_Account = PadLeft(sE_Account, 8, "0")
            ' The converted amount is divided by 100, so if ConvertToAmount yields 12345, the
            ' payment holds 123.45.
            nMON_InvoiceAmount = CDbl(ConvertToAmount(Trim(Mid(sImportLineBuffer, 36, 11)), "", ".", True, False)) / 100
            sE_Name = Trim(Mid(sImportLineBuffer, 83, 18))
            ' The record carries no date, so the payment date is built from today's year, month
            ' and day, with the time dropped.
            dDate_Payment = DateSerial(Year(Now), Month(Now), Microsoft.VisualBasic.DateAndTime.Day(Now))
            sREF_Own = Trim(Mid(sImportLineBuffer, 32, 4))
            sPayType = "S"
            sPayCode = "203"

            sMON_TransferCurrency = "GBP"
            sMON_InvoiceCurrency = "GBP"
            sMON_AccountCurrency = "GBP"
            nMON_AccountExchRate = 100
            nMON_LocalExchRate = 100

        oInvoice = oInvoices.Add("")
        oInvoice.objFile = oFile
        oInvoice.VB_Profile = oProfile
        oInvoice.ImportFormat = iImportFormat
        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
        oInvoice.REF_Own = sREF_Own

        oFreetext = oInvoice.Freetexts.Add("")
        oFreetext.Text = Trim(Mid(sImportLineBuffer, 65, 18))
        End If

        If bx Then
            If bProfileInUse Then
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If

        If Not oFile.AtEndOfStream Then
            sImportLineBuffer = ReadGenericRecord(oFile, False)
        Else
            sImportLineBuffer = Nothing
        End If
        If Len(sImportLineBuffer) < 50 Then sImportLineBuffer = ""


        ' XNET 04.09.2011 - added the next line
        AddInvoiceAmountOnPayment()

        ReadVelreraBACS = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Loops over card reconciliation records and builds one payment from an F400 record plus
    ''' whatever Invoice.Import consumes after it. The loop stops at the next F400 or at an FT4
    ''' record and leaves that record in the buffer for the caller.
    ''' </summary>
    Private Function ReadSwedbank_CardReconciliation() As String
        Dim sDateString As String = ""
        Dim oInvoice As Invoice
        Dim bx As Boolean
        Dim bSensitive As Boolean
        Dim bFreetextExists As Boolean

        bx = False
        bCancel = False
        bFreetextExists = False
        bSensitive = False

        sFormatType = "Swedbank_CardReconciliation"

        Do While True
            bSensitive = False
            bx = False

            'BETALER
            Select Case Left(sImportLineBuffer, 4).Trim()

                Case "F400"
                    ' Once an invoice has been imported, a further F400 starts the next payment,
                    ' so the loop exits without consuming it.
                    If bFreetextExists Then
                        Exit Do
                    End If

                    ' The debit account and name come from oCargo, not from the record.
                    sI_Account = oCargo.I_Account
                    sI_Adr1 = oCargo.I_Name

                    sDateString = Mid(sImportLineBuffer, 76, 10)
                    ' The date at position 76 is read as year in characters 1–4, month in 6–7 and
                    ' day in 9–10, so any single separators at 5 and 8 are skipped.
                    dDate_Payment = DateSerial(CInt(Left(sDateString, 4)), CInt(Mid(sDateString, 6, 2)), CInt(Mid(sDateString, 9, 2)))

                    dDATE_Value = dDate_Payment

                    ' The 14-character amount at position 95 is scaled by 100. A "-" in the sign
                    ' column at 94 then makes it negative.
                    nMON_InvoiceAmount = ConvertToAmount(Mid(sImportLineBuffer, 95, 14), "", ".", True, False) * 100

                    If Mid(sImportLineBuffer, 94, 1) = "-" Then
                        nMON_InvoiceAmount = -1 * nMON_InvoiceAmount
                    End If

                    sMON_InvoiceCurrency = Mid(sImportLineBuffer, 110, 3)
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    sMON_TransferCurrency = sMON_InvoiceCurrency
                    sMON_OriginallyPaidCurrency = sMON_TransferCurrency
                    sREF_Own = Mid(sImportLineBuffer, 114, 12)
                    sREF_Bank1 = Mid(sImportLineBuffer, 127, 11)

                    sE_Name = "Swedbank"

                    sPayType = "D"
                    sPayCode = "601"

                    bSensitive = False
                    bx = True

                'FORDRINGEN
                Case "FT4"
                    bSensitive = False
                    bx = False
                    Exit Do
                Case Else
                    'Do nothing
            End Select


            If bSensitive Then
                sImportLineBuffer = ReadRecords.ReadSwedbank_CardReconciliationRecord(oFile, "")
            End If

            If bx Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                ' Invoice.Import receives the current record and returns the buffer that the next
                ' loop pass examines.
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                bFreetextExists = True
            End If

            ' This runs on every pass that does not exit, so it can run more than once per
            ' payment.
            If bProfileInUse Then
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        Loop

        ReadSwedbank_CardReconciliation = sImportLineBuffer
    End Function
    ''' <summary>
    ''' Maps one semicolon-separated incoming-statement line to a EUR debit payment with one
    ''' invoice. It returns the same line, so the caller must read the next one.
    ''' </summary>
    Private Function ReadCommerzbank_CSV_Incoming() As String
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bFreetextExists As Boolean
        Dim sFreetext As String
        Dim lCounter As Integer
        Dim s As String
        Dim sDateString As String = ""

        bFreetextExists = False

        ' Account No
        'Just retrieve the account no for each payment
        sI_Account = xDelim(sImportLineBuffer, ";", 2, "", "", "")

        sDateString = xDelim(sImportLineBuffer, ";", 4, "", "", "")

        ' An eight-character date is read as dd.mm.yy with "20" prefixed to the year, and a
        ' ten-character date as dd.mm.yyyy. Any other length leaves dDate_Payment at its previous
        ' value.
        If sDateString.Length = 8 Then
            dDate_Payment = DateSerial(CInt("20" & sDateString.Substring(6, 2)), CInt(sDateString.Substring(3, 2)), CInt(sDateString.Substring(0, 2)))
        ElseIf sDateString.Length = 10 Then
            dDate_Payment = DateSerial(CInt(sDateString.Substring(6, 4)), CInt(sDateString.Substring(3, 2)), CInt(sDateString.Substring(0, 2)))
        End If
        dDATE_Value = dDate_Payment

        sREF_Bank1 = xDelim(sImportLineBuffer, ";", 6, "", "", "")
        ' Only references longer than five characters are touched: "EREF+ABC" becomes "ABC". Any
        ' reference containing NOTPROVIDED, checked after the prefix is stripped, is cleared.
        If sREF_Bank1.Length > 5 Then
            If sREF_Bank1.Substring(0, 5) = "EREF+" Then
                sREF_Bank1 = sREF_Bank1.Substring(5)
            End If
            ' 06.07.2017 - added next check
            If sREF_Bank1.IndexOf("NOTPROVIDED") > -1 Then
                sREF_Bank1 = ""
            End If
        End If

        s = xDelim(sImportLineBuffer, ";", 7, "", "", "")
        ' The length test guards the four-character Substring. Text starting with "SEPA" gets code
        ' 500, other text 601, and shorter text leaves sPayCode unchanged.
        If s.Length > 3 Then
            If s.Substring(0, 4) = "SEPA" Then
                sPayCode = "500"
            Else
                sPayCode = "601"
            End If
        End If
        sPayType = "D"

        s = xDelim(sImportLineBuffer, ";", 10, "", "", "")
        If s.Length > 5 Then
            ' A reference starting with NONREF leaves sREF_Bank2 holding whatever it held before.
            If s.Substring(0, 6) = "NONREF" Then
                'Do nothing
            Else
                sREF_Bank2 = s
            End If
        End If

        ' Amount
        nMON_InvoiceAmount = System.Math.Round(CDbl(xDelim(sImportLineBuffer, ";", 11, "", "", "")) * 100, 0)
        sMON_InvoiceCurrency = "EUR"
        nMON_TransferredAmount = nMON_InvoiceAmount
        sMON_TransferCurrency = sMON_InvoiceCurrency
        sMON_OriginallyPaidCurrency = sMON_TransferCurrency

        'Check if name is included or not
        sE_Name = xDelim(sImportLineBuffer, ";", 30, "", "", "")
        ' sDateString is reused here for a second name column, which is appended after a space
        ' when present.
        sDateString = xDelim(sImportLineBuffer, ";", 31, "", "", "")
        If Not EmptyString(sDateString) Then
            sE_Name = sE_Name & " " & sDateString
        End If
        ' Beneficiarys Bank
        ' added 14.11.2017
        s = xDelim(sImportLineBuffer, ";", 32, "", "", "")
        ' A value vbIsNumeric accepts against the digit set is stored as a German bank code.
        ' Anything else, including an empty column, is stored as a SWIFT code.
        If vbIsNumeric(s, "0123456789") Then
            sBANK_BranchNo = s
            eBANK_BranchType = BabelFiles.BankBranchType.Bankleitzahl
        Else
            sBANK_SWIFTCode = s
        End If
        sE_Account = xDelim(sImportLineBuffer, ";", 33, "", "", "")

        oInvoice = Invoices.Add("")
        oInvoice.objFile = oFile
        oInvoice.VB_Profile = oProfile
        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
        oInvoice.MON_TransferredAmount = nMON_TransferredAmount
        oInvoice.ImportFormat = iImportFormat

        ' Columns 17 to 26 each become a separate freetext line, and empty ones are skipped.
        For lCounter = 17 To 26
            sFreetext = xDelim(sImportLineBuffer, ";", lCounter, "", "", "")
            If Not EmptyString(sFreetext) Then
                oFreetext = oInvoice.Freetexts.Add("")
                oFreetext.Text = sFreetext
            End If
        Next lCounter

        If bProfileInUse Then
            iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
        End If

        ReadCommerzbank_CSV_Incoming = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Maps one semicolon-separated incoming line to a debit payment whose currency comes from the
    ''' line. It returns the same line for the caller to advance.
    ''' </summary>
    Private Function ReadSG_CSV_Incoming() As String
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bFreetextExists As Boolean
        Dim sFreetext As String
        Dim lCounter As Integer
        Dim s As String
        Dim sDateString As String = ""

        Dim lPosition As Integer

        bFreetextExists = False

        ' Account No
        'Just retrieve the account no for each payment
        sI_Account = xDelim(sImportLineBuffer, ";", 2, "", "", "")
        sI_Name = xDelim(sImportLineBuffer, ";", 3, "", "", "")

        sDateString = xDelim(sImportLineBuffer, ";", 15, "", "", "")
        If sDateString.Length = 8 Then
            ' The value date is parsed before the payment date so it can serve as the fallback
            ' when column 11 has neither eight nor ten characters.
            dDATE_Value = DateSerial(CInt("20" & sDateString.Substring(6, 2)), CInt(sDateString.Substring(3, 2)), CInt(sDateString.Substring(0, 2)))
        ElseIf sDateString.Length = 10 Then
            dDATE_Value = DateSerial(CInt(sDateString.Substring(6, 4)), CInt(sDateString.Substring(3, 2)), CInt(sDateString.Substring(0, 2)))
        End If

        sDateString = xDelim(sImportLineBuffer, ";", 11, "", "", "")
        If sDateString.Length = 8 Then
            dDate_Payment = DateSerial(CInt("20" & sDateString.Substring(6, 2)), CInt(sDateString.Substring(3, 2)), CInt(sDateString.Substring(0, 2)))
        ElseIf sDateString.Length = 10 Then
            dDate_Payment = DateSerial(CInt(sDateString.Substring(6, 4)), CInt(sDateString.Substring(3, 2)), CInt(sDateString.Substring(0, 2)))
        Else
            dDate_Payment = dDATE_Value
        End If

        s = xDelim(sImportLineBuffer, ";", 12, "", "", "")
        ' Both branches set code 601 and type D, so the transaction type column does not change
        ' the result.
        If s = "TRF" Then
            ' A credit transfer.
            sPayCode = "601"
            sPayType = "D"
        Else
            ' IDR (a direct debit): FRF (a collection).
            sPayCode = "601"
            sPayType = "D"
        End If

        sREF_Bank1 = xDelim(sImportLineBuffer, ";", 17, "", "", "")

        sREF_Bank2 = xDelim(sImportLineBuffer, ";", 16, "", "", "")
        ' A second bank reference starting with NONREF is cleared, and any other value is kept as
        ' read.
        If sREF_Bank2.Length > 5 Then
            If sREF_Bank2.Substring(0, 6) = "NONREF" Then
                sREF_Bank2 = ""
            Else
                sREF_Bank2 = sREF_Bank2
            End If
        Else
            sREF_Bank2 = sREF_Bank2
        End If

        ' Amount
        nMON_InvoiceAmount = System.Math.Round(CDbl(xDelim(sImportLineBuffer, ";", 14, "", "", "")) * 100, 0)
        sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ";", 4, "", "", "")
        ' Any currency column that is not exactly three characters is replaced by "EUR".
        If sMON_InvoiceCurrency.Length = 3 Then
            'OK
        Else
            sMON_InvoiceCurrency = "EUR"
        End If
        nMON_TransferredAmount = nMON_InvoiceAmount
        sMON_TransferCurrency = sMON_InvoiceCurrency
        sMON_OriginallyPaidCurrency = sMON_TransferCurrency

        s = xDelim(sImportLineBuffer, ";", 13, "", "", "")
        lPosition = s.IndexOf("NAME/")
        ' The name is everything after "NAME/", so "ref NAME/xyz" gives "xyz". When the marker is
        ' absent or at index 0, sE_Name keeps its earlier value.
        If lPosition > 0 Then
            sE_Name = s.Substring(lPosition + 5)
        End If

        oInvoice = Invoices.Add("")
        oInvoice.objFile = oFile
        oInvoice.VB_Profile = oProfile
        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
        oInvoice.MON_TransferredAmount = nMON_TransferredAmount
        oInvoice.ImportFormat = iImportFormat

        ' Columns 19 to 21 each become a freetext line when not empty.
        For lCounter = 19 To 21
            sFreetext = xDelim(sImportLineBuffer, ";", lCounter, "", "", "")
            If Not EmptyString(sFreetext) Then
                oFreetext = oInvoice.Freetexts.Add("")
                oFreetext.Text = sFreetext
            End If
        Next lCounter

        If bProfileInUse Then
            iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
        End If

        ReadSG_CSV_Incoming = sImportLineBuffer

    End Function
End Class
