' Parses one payment record from the shared sImportLineBuffer in each of several bank and
' collection formats: fixed-column, semicolon-delimited and comma-delimited layouts. Each reader
' fills the Payment fields, adds one Invoice to oInvoices, usually with Freetext lines, and
' returns the next unconsumed line so the caller can pass it to the next call. The buffer must
' already hold the record when a reader is called. oFile, oProfile and oCargo are shared with the
' invoices created here, and oCargo supplies format-specific settings. Most readers read the next
' line themselves. In ReadFlyWire_Incoming, Invoice.Import does the reading ahead instead.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Public Class Payment
    'Local variable(s) to hold property value(s)
    'Local variable(s) to hold property value(s)
    'Local variable(s) to hold property value(s)
    'Local variable(s) to hold property value(s)
    'Local variable(s) to hold property value(s)
    'Local variable(s) to hold property value(s)

    Private Function ReadLindorff_Incoming() As String

        Dim oBabel As Invoice
        Dim oFreeText As Freetext
        Dim bEOFClient As Boolean
        Dim bEOFFile As Boolean
        Dim bFirstClient As Boolean
        Dim sTempLine As String

        bEOFFile = False
        bCancel = False
        bEOFClient = False
        bFirstClient = True

        sFormatType = "Lindorff"

        ' Trimmed so that every Mid column below counts from the first non-blank character; a
        ' leading space would shift all fields by one.
        sImportLineBuffer = VB.Trim(sImportLineBuffer)

        ' The first character selects the layout: an "F" record has its amounts starting at column
        ' 62 and a 10-character date, while any other record has amounts from column 42 and an
        ' 8-character date.
        sTempLine = VB.Left(sImportLineBuffer, 1)
        sI_Account = "00000000000"

        If sTempLine = "F" Then
            ' Each amount is a 10-character column converted with comma as the decimal mark and
            ' then divided by 100, so a converted value of 12550 becomes 125.50.
            nMON_InvoiceAmount = ConvertToAmount(VB.Mid(sImportLineBuffer, 62, 10).Trim, "", ",", True, False) / 100
            nMON_ChargesAmount = ConvertToAmount(VB.Mid(sImportLineBuffer, 72, 10).Trim, "", ",", True, False) / 100
            nMON_LocalAmount = ConvertToAmount(VB.Mid(sImportLineBuffer, 82, 10).Trim, "", ",", True, False) / 100
            nMON_AccountAmount = ConvertToAmount(VB.Mid(sImportLineBuffer, 92, 10).Trim, "", ",", True, False) / 100

            ' 31.01.2021 - Due to 49131, must set nMON_TransferredAmount = nMON_InvoiceAmount for this Special
            ' Until now we have assumed that Amount paid = Invoice amount + ChargesAmount + LocalAmount + Account Amount
            ' 50104 (and others) however pays (the partly paid) invoice amount (the two transfers 1-2 (usually),
            ' but handle this Special separately
            If oCargo.Special = "TORSATIA" Then
                ' For TORSATIA only the invoice part counts as transferred, not the fees.
                nMON_TransferredAmount = nMON_InvoiceAmount
            Else
                ' The payment's transferred amount is the sum of all four parts, for example 1000
                ' + 25 + 0 + 0 = 1025.
                nMON_TransferredAmount = nMON_InvoiceAmount + nMON_ChargesAmount + nMON_LocalAmount + nMON_AccountAmount
            End If

            dDate_Payment = StringToDate(VB.Mid(sImportLineBuffer, 102, 10))
            sREF_Own = VB.Mid(sImportLineBuffer, 34, 8).Trim
            sMON_InvoiceCurrency = "NOK"
            sMON_TransferCurrency = "NOK"
        Else
            nMON_InvoiceAmount = ConvertToAmount(VB.Mid(sImportLineBuffer, 42, 10).Trim, "", ",", True, False) / 100
            nMON_ChargesAmount = ConvertToAmount(VB.Mid(sImportLineBuffer, 52, 10).Trim, "", ",", True, False) / 100
            nMON_LocalAmount = ConvertToAmount(VB.Mid(sImportLineBuffer, 62, 10).Trim, "", ",", True, False) / 100
            nMON_AccountAmount = ConvertToAmount(VB.Mid(sImportLineBuffer, 72, 10).Trim, "", ",", True, False) / 100
            nMON_TransferredAmount = nMON_InvoiceAmount + nMON_ChargesAmount + nMON_LocalAmount + nMON_AccountAmount
            dDate_Payment = StringToDate(VB.Mid(sImportLineBuffer, 82, 8))
            sREF_Own = VB.Mid(sImportLineBuffer, 34, 8).Trim
            ' The non-"F" layout carries its own currency code at columns 112-114 and uses it for
            ' both currencies.
            sMON_InvoiceCurrency = VB.Mid(sImportLineBuffer, 112, 3)
            sMON_TransferCurrency = sMON_InvoiceCurrency
        End If

        sPayType = "D"
        ' The pay code depends only on the special setting, not on the record layout.
        If oCargo.Special = "TORSATIA" Then
            sPayCode = "510"
        Else
            sPayCode = "751"
        End If

        oBabel = oInvoices.Add("")
        oBabel.objFile = oFile
        oBabel.VB_Profile = oProfile

        oBabel.ImportFormat = iImportFormat
        oBabel.MON_InvoiceAmount = nMON_InvoiceAmount
        ' The invoice's transferred amount is set to the invoice amount alone, not to the
        ' four-part sum held on the payment.
        oBabel.MON_TransferredAmount = nMON_InvoiceAmount
        oBabel.REF_Own = sREF_Own
        oBabel.CustomerNo = VB.Mid(sImportLineBuffer, 2, 12).Trim
        ' In the special case, columns 42-61 become Unique_Id instead of InvoiceNo, and the free
        ' text comes from columns 14-33 whatever the layout.
        If oCargo.Special = "TORSATIA" Then
            oFreeText = oBabel.Freetexts.Add("")
            oBabel.Unique_Id = VB.Mid(sImportLineBuffer, 42, 20).Trim
            oBabel.REF_Bank = VB.Mid(sImportLineBuffer, 34, 8).Trim
            oFreeText.Text = VB.Mid(sImportLineBuffer, 14, 20).Trim
        Else
            oFreeText = oBabel.Freetexts.Add("")
            If sTempLine = "F" Then
                oBabel.InvoiceNo = VB.Mid(sImportLineBuffer, 42, 20).Trim
                oBabel.REF_Bank = VB.Mid(sImportLineBuffer, 34, 8).Trim
                oFreeText.Text = VB.Mid(sImportLineBuffer, 112, 20).Trim
            Else
                ' In the non-"F" layout, columns 34-41 serve as invoice number and own reference
                ' and also start the free text. The outer Trim removes the joining space when
                ' columns 92-111 are blank.
                oBabel.InvoiceNo = VB.Mid(sImportLineBuffer, 34, 8).Trim
                oFreeText.Text = VB.Trim(VB.Mid(sImportLineBuffer, 34, 8).Trim & " " & VB.Mid(sImportLineBuffer, 92, 20).Trim)
            End If
        End If

        ' bFirstClient is always True at this point, so the account check runs on every call
        ' whenever a profile is in use.
        If (bFirstClient) Then
            If bProfileInUse Then
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If

        ' Reads ahead; Nothing tells the caller that the stream has no more records.
        If Not oFile.AtEndOfStream Then
            sImportLineBuffer = ReadGenericRecord(oFile, False)
        Else
            sImportLineBuffer = Nothing
        End If

        ' Runs only after the invoice has been added and the next line read.
        AddInvoiceAmountOnPayment()
        AddTransferredAmountOnPayment()

        ReadLindorff_Incoming = sImportLineBuffer

    End Function
    Private Function ReadLindorff_Gebyr() As String
        Dim oBabel As Invoice
        Dim oFreeText As Freetext
        Dim bEOFClient As Boolean
        Dim bEOFFile As Boolean
        Dim bFirstClient As Boolean
        Dim sDelimiter As String
        Dim sQuoteChar As String
        Dim sTempString As String

        ' Fields are separated by semicolons and may be enclosed in double quotes.
        sDelimiter = ";"
        sQuoteChar = ControlChars.Quote

        bEOFFile = False
        bCancel = False
        bEOFClient = False
        bFirstClient = True

        sFormatType = "Lindorff"

        sImportLineBuffer = VB.Trim(sImportLineBuffer)
        sPayType = "D"

        Select Case VB.Left(sImportLineBuffer, 1)
            Case "C"
                sPayCode = "648"
                sE_Name = "GEBYR EGENINKASSO"
            Case "I"
                sPayCode = "637"
                sE_Name = "RENTER EGENINKASSO"
            Case "R"
                sPayCode = "638"
                sE_Name = "AVRUNDING EGENINKASSO"
        End Select

        ' The name gets "-" plus the cargo reference appended, e.g. "RENTER EGENINKASSO-" followed
        ' by oCargo.REF.
        sE_Name = sE_Name & "-" & oCargo.REF
        sI_Account = oCargo.I_Account

        ' Field 4 is the amount with comma decimals; unlike the fixed-column reader, it is not
        ' divided by 100.
        nMON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, sDelimiter, 4, sQuoteChar, "", ""), "", ",", True, False)

        ' One amount fills the local, account and transferred amounts alike.
        nMON_LocalAmount = nMON_InvoiceAmount
        nMON_AccountAmount = nMON_InvoiceAmount
        nMON_TransferredAmount = nMON_InvoiceAmount
        sMON_InvoiceCurrency = "NOK"
        sMON_TransferCurrency = "NOK"
        ' The payment date comes from the cargo, while the value date is taken from field 3 of the
        ' record.
        dDate_Payment = StringToDate(oCargo.DATE_Payment)
        sTempString = ""
        'Can return 20060227 for an incoming payment. Not sure yet if this applies to outgoing payments
        sTempString = xDelim(sImportLineBuffer, sDelimiter, 3, sQuoteChar, "", "")
        'New 08.08.05 as the layout has changed on the above line
        If Not sTempString Is Nothing Then
            ' A 10-character date in DD.MM.YYYY form is rearranged into YYYYMMDD by taking
            ' characters 7-10, then 4-5, then 1-2. Other lengths are passed to StringToDate
            ' unchanged.
            If sTempString.Length = 10 Then
                sTempString = sTempString.Substring(6, 4) & sTempString.Substring(3, 2) & sTempString.Substring(0, 2)
            End If
        End If
        dDATE_Value = StringToDate(sTempString)
        ' Assume that the  Oure referanse and Kunde referanse fields are the same
        '  and that we control this (with as400 programs linked to Spectra/Lindorff
        If oCargo.REF = xDelim(sImportLineBuffer, sDelimiter, 2, sQuoteChar, "", "") Then
            sREF_Own = oCargo.REF
            sREF_Bank1 = oCargo.REF
        Else
            ' Field 2 must equal oCargo.REF. Otherwise error 2834 is raised with the offending
            ' line, and no invoice is created.
            Err.Raise(2834, , "Ikke samsvar mellom referansene i filen." & vbCrLf & "Linje lest: " & sImportLineBuffer)
        End If

        'Create Invoice
        oBabel = oInvoices.Add("")
        oBabel.objFile = oFile
        oBabel.VB_Profile = oProfile

        oBabel.ImportFormat = iImportFormat

        oBabel.MON_InvoiceAmount = nMON_InvoiceAmount
        oBabel.MON_TransferredAmount = nMON_InvoiceAmount
        oBabel.REF_Own = sREF_Own

        ' Reads the following lines as detail. A line starting with "C;", "I;", "R;" or "E;" ends
        ' the loop and stays in the buffer as the next record to return.
        Do
            sImportLineBuffer = Trim(ReadGenericRecord(oFile, False))
            If Left(sImportLineBuffer, 2) <> "C;" And Left(sImportLineBuffer, 2) <> "I;" And Left(sImportLineBuffer, 2) <> "R;" And Left(sImportLineBuffer, 2) <> "E;" Then
                sTempString = ""
                ' The first four fields of a detail line are joined with "-" into one text.
                sTempString = xDelim(sImportLineBuffer, sDelimiter, 1, sQuoteChar, "", "") & "-" & xDelim(sImportLineBuffer, sDelimiter, 2, sQuoteChar, "", "") & "-" & xDelim(sImportLineBuffer, sDelimiter, 3, sQuoteChar, "", "") & "-" & xDelim(sImportLineBuffer, sDelimiter, 4, sQuoteChar, "", "")
                sTempString = sTempString.Trim
                ' Texts of up to 70 characters take one Freetext. Longer ones are split after 70
                ' characters, so a 95-character text gives a 70-character line and a 25-character
                ' line.
                If sTempString.Length < 71 Then
                    oFreeText = oBabel.Freetexts.Add("")
                    oFreeText.Text = sTempString
                Else
                    oFreeText = oBabel.Freetexts.Add("")
                    oFreeText.Text = sTempString.Substring(0, 70)
                    oFreeText = oBabel.Freetexts.Add("")
                    oFreeText.Text = sTempString.Substring(70)
                End If
            Else
                Exit Do
            End If
        Loop

        If (bFirstClient) Then
            If bProfileInUse Then iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
        End If

        ' Returns the record-type line that stopped the detail loop.
        Return sImportLineBuffer

    End Function
    Private Function ReadFlyWire_Incoming() As String
        Dim oBabel As Invoice
        Dim sDelimiter As String
        Dim sQuoteChar As String
        Dim bEOFFile As Boolean
        Dim bFirstFile As Boolean
        Dim bFirstClient As Boolean

        ' Fields are comma-separated, with double quotes as the quote character.
        sDelimiter = ","
        sQuoteChar = ControlChars.Quote

        bEOFFile = False
        ' The body runs exactly once: bFirstFile is set True in the first pass, and the import
        ' branch then sets bEOFFile.
        Do While Not bEOFFile
            bFirstFile = False
            bFirstClient = False
            If Not bEOFFile Then

                sFormatType = "FlyWire"
                sPayType = "D"
                sPayCode = "601"

                sI_Account = "101932"

                ' Field 3 is used both as the payer name and as the bank reference.
                sE_Name = xDelim(sImportLineBuffer, sDelimiter, 3, sQuoteChar, "", "")
                sREF_Bank1 = sE_Name

                Dim sTemp As String
                ' Takes the first 10 characters of field 10 as year, month and day. Positions 1-4
                ' give the year, 6-7 the month and the last two the day; characters 5 and 8 are
                ' skipped as separators. A non-numeric part makes CInt throw.
                sTemp = Left(xDelim(sImportLineBuffer, sDelimiter, 10, sQuoteChar, "", ""), 10)
                dDate_Payment = DateSerial(CInt(Left(sTemp, 4)), CInt(Mid(sTemp, 6, 2)), CInt(Right(sTemp, 2)))

                sTemp = Left(xDelim(sImportLineBuffer, sDelimiter, 8, sQuoteChar, "", ""), 10)
                dDATE_Value = DateSerial(CInt(Left(sTemp, 4)), CInt(Mid(sTemp, 6, 2)), CInt(Right(sTemp, 2)))

                ' The transfer and invoice currency come from field 6, while the originally paid
                ' currency and amount come from fields 4 and 5. The amounts use a point as the
                ' decimal mark.
                sMON_TransferCurrency = xDelim(sImportLineBuffer, sDelimiter, 6, sQuoteChar, "", "")
                sMON_InvoiceCurrency = sMON_TransferCurrency
                sMON_AccountCurrency = "NOK"
                sMON_OriginallyPaidCurrency = xDelim(sImportLineBuffer, sDelimiter, 4, sQuoteChar, "", "")

                nMON_OriginallyPaidAmount = ConvertToAmount(xDelim(sImportLineBuffer, sDelimiter, 5, sQuoteChar, "", ""), "", ".", True, False)
                nMON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, sDelimiter, 7, sQuoteChar, "", ""), "", ".", True, False)

                nMON_TransferredAmount = nMON_InvoiceAmount

                bFirstClient = True
                bFirstFile = True

            End If

            If bFirstClient Then
                If bProfileInUse Then iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If

            If bFirstFile Then

                oBabel = oInvoices.Add("")
                oBabel.objFile = oFile
                oBabel.VB_Profile = oProfile

                oBabel.ImportFormat = iImportFormat
                ' Here the Invoice parses the line itself, and its return value replaces the
                ' buffer as the line to hand back.
                sImportLineBuffer = oBabel.Import(sImportLineBuffer)
                bEOFFile = True

            End If

        Loop

        AddInvoiceAmountOnPayment()
        ' Copied after AddInvoiceAmountOnPayment so that the transferred amount matches the
        ' invoice amount as it stands after that call.
        nMON_TransferredAmount = nMON_InvoiceAmount

        ReadFlyWire_Incoming = sImportLineBuffer

    End Function

    Private Function ReadSkyBridge_BACS() As String
        ' Any runtime error jumps to SetError, which raises it again with this function named as
        ' the source.
        On Error GoTo SetError

        Dim oBabel As Invoice
        Dim oFreeText As Freetext
        Dim bFirstclientexist As Boolean
        Dim bFirstBatch As Boolean
        Dim bFirstPayment As Boolean

        bFirstclientexist = False
        bCancel = False
        bFirstBatch = False
        bFirstPayment = True

        sFormatType = "Skybridge_BACS"

        sImportLineBuffer = Trim(sImportLineBuffer)

        ' Comma fields used: 1 name, 2 sort code, 3 account, 4 amount, 5 free text, 6 own account.
        sI_Account = Trim(xDelim(sImportLineBuffer, ",", 6, """", "", ""))
        eBANK_BranchType = BabelFiles.BankBranchType.SortCode
        sBANK_BranchNo = Trim(xDelim(sImportLineBuffer, ",", 2, """", "", ""))
        ' The sort code and account number go through PadLeft with "0" to lengths 6 and 8.
        sBANK_BranchNo = PadLeft(sBANK_BranchNo, 6, "0")

        sE_Account = Trim(xDelim(sImportLineBuffer, ",", 3, """", "", ""))
        sE_Account = PadLeft(sE_Account, 8, "0")
        nMON_InvoiceAmount = ConvertToAmount(Trim(Trim(xDelim(sImportLineBuffer, ",", 4, """", "", ""))), "", ".", True, False)
        sE_Name = Trim(Trim(xDelim(sImportLineBuffer, ",", 1, """", "", "")))

        ' DateSerial rebuilds today's date from its parts, giving the date without a time portion.
        dDate_Payment = DateSerial(Year(Date.Today), Month(Date.Today), Day(Date.Today))
        sREF_Own = sE_Name
        sPayType = "M"
        sPayCode = "200"
        sMON_TransferCurrency = "GBP"
        sMON_InvoiceCurrency = "GBP"
        sMON_AccountCurrency = "GBP"
        ' Both exchange rates are fixed at 100, since all three currencies are GBP.
        nMON_AccountExchRate = 100
        nMON_LocalExchRate = 100

        oBabel = oInvoices.Add("")
        oBabel.objFile = oFile
        oBabel.VB_Profile = oProfile

        oBabel.ImportFormat = iImportFormat
        oBabel.MON_InvoiceAmount = nMON_InvoiceAmount
        oBabel.REF_Own = sREF_Own

        oFreeText = oBabel.Freetexts.Add("")
        oFreeText.Text = Trim(xDelim(sImportLineBuffer, ",", 5, """", "", ""))

        ' Pick up ClientInfo the first time around
        If bFirstPayment Then
            If bProfileInUse = True Then
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If

        If Not oFile.AtEndOfStream Then
            sImportLineBuffer = ReadGenericRecord(oFile, False)
        Else
            sImportLineBuffer = Nothing
        End If

        AddInvoiceAmountOnPayment()

        ReadSkyBridge_BACS = sImportLineBuffer
        ' Keeps the normal path from falling into the error handler.
        Exit Function

SetError:
        Err.Raise(Err.Number, "ReadSkyBridge_BACS - Payment", Err.Description)

    End Function
    Private Function ReadRENLENEX_SG_Giro_Return() As String

        Dim oBabel As Invoice
        Dim oFreeText As Freetext
        Dim bFirstclientexist As Boolean
        Dim bFirstBatch As Boolean
        Dim bFirstPayment As Boolean

        bFirstclientexist = False
        bCancel = False
        bFirstBatch = False
        bFirstPayment = True
        sFormatType = "RENLENEX SG Giro Return"

        ' Fields are parsed only from a line of exactly 425 characters. With any other length, the
        ' payment fields keep their earlier values, but an invoice is still added and the next
        ' line read.
        If Len(sImportLineBuffer) = 425 Then
            sI_Account = Trim(Mid(sImportLineBuffer, 2, 34))
            sMON_AccountCurrency = Trim(Mid(sImportLineBuffer, 36, 3))
            dDate_Payment = CDate(Trim(Mid(sImportLineBuffer, 39, 8)))
            dDATE_Value = dDate_Payment
            sREF_Own = Trim(Mid(sImportLineBuffer, 59, 16))
            sBANK_SWIFTCode = Trim(Mid(sImportLineBuffer, 75, 11))
            sE_Name = Trim(Mid(sImportLineBuffer, 86, 140))
            sE_Account = Trim(Mid(sImportLineBuffer, 226, 34))
            ' Val reads the leading numeric part of the 17 columns and stops at the first
            ' character it cannot use; it yields 0 if there is none.
            nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 260, 17))
            sMON_InvoiceCurrency = Trim(Mid(sImportLineBuffer, 277, 3))
            sPurposeCode = Trim(Mid(sImportLineBuffer, 280, 4))

            sStatusCode = Trim(Mid(sImportLineBuffer, 354, 35))
            ' A status of "0000" is stored as "02"; any other status text is kept as read.
            If sStatusCode = "0000" Then
                sStatusCode = "02"
            End If

            If oCargo.PayCode = "10" Then
                sPayType = "I"
                sPayCode = "150"
            Else
                sPayType = "S"
                sPayCode = "203"
            End If

        End If

        oBabel = oInvoices.Add("")
        oBabel.objFile = oFile
        oBabel.VB_Profile = oProfile

        oBabel.ImportFormat = iImportFormat
        oBabel.MON_InvoiceAmount = nMON_InvoiceAmount
        oBabel.REF_Own = sREF_Own
        oFreeText = oBabel.Freetexts.Add("")
        ' The free text comes from columns 319-353 even when the line was not 425 characters long.
        oFreeText.Text = Trim(Mid(sImportLineBuffer, 319, 35))

        ' Pick up ClientInfo the first time around
        If bFirstPayment = True Then
            If bProfileInUse = True Then
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If
        If Not oFile.AtEndOfStream Then
            sImportLineBuffer = ReadGenericRecord(oFile, False)
        Else
            sImportLineBuffer = Nothing
        End If

        AddInvoiceAmountOnPayment()

        ReadRENLENEX_SG_Giro_Return = sImportLineBuffer

    End Function
End Class
