' Three readers turn the current delimited line in sImportLineBuffer into this payment's fields
' and invoices. The OBSADEX reader is tab-delimited, the PayEx reader uses semicolons, and the
' PayPal reader uses quoted commas. Each reader fills the payment-level fields first, then adds
' invoices to oInvoices that share oFile and oProfile, then calls AddInvoiceAmountOnPayment once
' the invoices exist. Each reader returns the line left in sImportLineBuffer for the caller to
' process next. With Option Compare Text, plain "=" and "<>" string comparisons ignore case.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Public Class Payment

    Private Function ReadOBSADEX_ExcelUtbetaling() As String
        Dim sString As String
        Dim bContinue As Boolean
        Dim oInvoice As Invoice
        Dim bReturnValue As Boolean
        Dim bMatchOK As Boolean
        Dim bAmountsAdded As Boolean

        bContinue = False
        bMatchOK = False

        sFormatType = "OBSADEX ExcelUtbetaling"
        sPayType = "D"

        sString = VB.Trim(xDelim(sImportLineBuffer, vbTab, 4, "", "", ""))
        ' The date in field 4 is read by position as dd?mm?yyyy: characters 1-2 are the day, 4-5
        ' the month and 7-10 the year. The separator characters are never looked at.
        dDate_Payment = DateSerial(Val(Mid$(sString, 7, 4)), Val(Mid$(sString, 4, 2)), Val(VB.Left(sString, 2)))
        dDATE_Value = dDate_Payment

        sE_Name = xDelim(sImportLineBuffer, vbTab, 2, "", "", "")
        sE_Adr1 = xDelim(sImportLineBuffer, vbTab, 16, "", "", "")
        sE_Adr2 = xDelim(sImportLineBuffer, vbTab, 17, "", "", "")
        sE_Zip = xDelim(sImportLineBuffer, vbTab, 18, "", "", "")
        sE_City = xDelim(sImportLineBuffer, vbTab, 19, "", "", "")
        ' Only the _C variant checks the status in field 6. Any value other than KVITTERT marks
        ' the payment ProposedMatched, which zeroes the invoice amounts further down.
        If iImportFormat = BabelFiles.FileType.OBSADEX_ExcelUtbetaling_C Then
            If UCase(VB.Trim(xDelim(sImportLineBuffer, vbTab, 6, "", "", ""))) <> "KVITTERT" Then
                eMATCH_Matched = BabelFiles.MatchStatus.ProposedMatched
            End If
        End If

        sREF_Own = xDelim(sImportLineBuffer, vbTab, 14, "", "", "")
        sREF_Bank1 = xDelim(sImportLineBuffer, vbTab, 1, "", "", "")
        sREF_Bank2 = xDelim(sImportLineBuffer, vbTab, 13, "", "", "")
        sMON_TransferCurrency = "NOK"
        sMON_InvoiceCurrency = "NOK"
        sMON_AccountCurrency = "NOK"
        nMON_AccountExchRate = 100
        nMON_LocalExchRate = 100
        bReturnValue = False
        If IsNumeric(sE_Zip) Then
            bReturnValue = True
        End If
        ' A short zip code is padded only when the city starts with OSL. For example, "150"
        ' becomes "0150" and "50" becomes "0050"; any other length except 4 leaves the zip
        ' unchanged.
        If Len(sE_Zip) <> 4 Then
            If Len(sE_Zip) = 3 And UCase(VB.Left(sE_City, 3)) = "OSL" Then
                sE_Zip = "0" & sE_Zip
                bReturnValue = True
            ElseIf Len(sE_Zip) = 2 And UCase(VB.Left(sE_City, 3)) = "OSL" Then
                sE_Zip = "00" & sE_Zip
                bReturnValue = True
            Else
                bReturnValue = False
            End If
        Else
            bReturnValue = True
        End If
        ' Spaces and dots are stripped from the account, so "1234 56.78901" becomes "12345678901".
        sE_Account = Replace(Replace(xDelim(sImportLineBuffer, vbTab, 3, "", "", ""), " ", ""), ".", "")

        bMatchOK = True
        bContinue = True

        If bMatchOK Then
            If bProfileInUse Then
                ' When a profile is active, the output file id is chosen from I_Account and
                ' sREF_Own.
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If
        If bContinue Then
            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile
            oInvoice.ImportFormat = iImportFormat
            ' Invoice.Import reads from the current line and returns the next buffer. That
            ' returned buffer is what this function hands back to the caller.
            sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
        End If
        ' A ProposedMatched payment has every invoice amount set to zero before the totals are
        ' summed.
        If eMATCH_Matched = BabelFiles.MatchStatus.ProposedMatched Then
            For Each oInvoice In Me.Invoices
                oInvoice.MON_InvoiceAmount = 0
                oInvoice.MON_TransferredAmount = 0
            Next oInvoice
        End If
        bAmountsAdded = AddInvoiceAmountOnPayment()
        ' The transferred amount is copied from the invoice total just computed, so the two values
        ' are always equal here.
        nMON_TransferredAmount = nMON_InvoiceAmount
        ReadOBSADEX_ExcelUtbetaling = sImportLineBuffer

    End Function
    Private Function ReadPayEx_CSV() As String
        Dim bContinue As Boolean
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim bFoundInvoice As Boolean
        Dim sTmp As String
        Dim bContinuePayment As Boolean
        Dim bFoundI_Account As Boolean
        Dim bPaymentOK As Boolean
        bFoundI_Account = False
        bFoundInvoice = False

        ' Each pass of this loop turns one line into one invoice on this same payment. The
        ' payment-level fields are reassigned from each new line, so the last line read sets the
        ' final date and currency.
        Do
            bContinue = False
            bContinuePayment = False
            sPayType = "D"
            sPayCode = "629"
            Me.dDate_Payment = StringToDateAdvanced(xDelim(sImportLineBuffer, ";", 4, "", "", ""), "", False, True)
            dDATE_Value = dDate_Payment
            sFormatType = "PayEx_SDV"
            sE_Name = "PayEx"
            sI_Account = "00000000019"
            sE_Account = "00000000019"
            sMON_TransferCurrency = xDelim(sImportLineBuffer, ";", 9, "", "", "")
            sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ";", 9, "", "", "")
            sMON_AccountCurrency = xDelim(sImportLineBuffer, ";", 9, "", "", "")
            nMON_AccountExchRate = 100
            nMON_LocalExchRate = 100
            bPaymentOK = False
            bPaymentOK = True
            bContinuePayment = True
            bContinue = True
            If bFoundInvoice Then
                'Setting EndOfFile to True
                Do While Not oFile.AtEndOfStream
                    oFile.SkipLine()
                Loop
                sImportLineBuffer = "ERROR"
                Exit Do
            End If

            If bContinuePayment Then
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bContinue Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                ' Field 8 is converted using "." as the decimal separator.
                oInvoice.MON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, ";", 8, "", "", ""), "", ".", True, False)
                oInvoice.InvoiceNo = xDelim(sImportLineBuffer, ";", 1, "", "", "")
                oInvoice.REF_Bank = xDelim(sImportLineBuffer, ";", 6, "", "", "")
                oInvoice.REF_Own = xDelim(sImportLineBuffer, ";", 7, "", "", "")
                oFreeText = oInvoice.Freetexts.Add("")
                oFreeText.Text = xDelim(sImportLineBuffer, ";", 10, "", "", "")
                ' The raw amount text is appended to the free text with ".00" removed. For
                ' example, field 10 "Order", amount "250.00" and field 11 "X" give "Order 250;X".
                sTmp = VB.Trim(xDelim(sImportLineBuffer, ";", 8, "", "", ""))
                sTmp = Replace(sTmp, ".00", "")

                oFreeText.Text = oFreeText.Text & " " & sTmp
                oFreeText.Text = oFreeText.Text & ";" & xDelim(sImportLineBuffer, ";", 11, "", "", "")
                bFoundI_Account = True
            End If

            ' This read-ahead discards lines whose field 12 equals the fixed value. The first
            ' other line ends the inner loop and becomes the next invoice.
            sImportLineBuffer = ""
            Do While Not oFile.AtEndOfStream
                sImportLineBuffer = ReadGenericRecord(oFile, False)
                If xDelim(sImportLineBuffer, ";", 12, "", "", "") = "12958498" Then
                    sImportLineBuffer = ""
                Else
                    Exit Do
                End If
            Loop

            ' An empty buffer means the end of the stream was reached with no further usable line.
            ' In that case this function returns "".
            If sImportLineBuffer = "" Then
                Exit Do
            End If
        Loop
        ' Totals are summed only once, after every line has been added as an invoice.
        AddInvoiceAmountOnPayment()
        ReadPayEx_CSV = sImportLineBuffer
    End Function
    Private Function ReadPayPal_EvriTor() As String
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim bContinuePayment As Boolean
        Dim bFoundI_Account As Boolean
        Dim bReturnValue As Boolean
        Dim bFoundInvoice As Boolean
        Dim bContinue As Boolean
        Dim sTmp As String
        Dim sDefaultDelim As String

        sDefaultDelim = ","
        bContinuePayment = False
        bReturnValue = False
        sI_Account = "1565"
        ' Field 1 holds the date as day/month/year separated by "/". The three parts are converted
        ' with CInt, so a non-numeric part raises an error.
        sTmp = xDelim(sImportLineBuffer, sDefaultDelim, 1, """", "", "")
        If Len(sTmp) = 9 Then sTmp = "0" & sTmp
        Me.dDate_Payment = DateSerial(CInt(xDelim(sTmp, "/", 3, "", "", "")), CInt(xDelim(sTmp, "/", 2, "", "", "")), CInt(xDelim(sTmp, "/", 1, "", "", "")))
        sFormatType = "Excel"
        sPayType = "D"
        sPayCode = 851
        sE_Name = xDelim(sImportLineBuffer, sDefaultDelim, 4, """", "", "")
        sMON_TransferCurrency = xDelim(sImportLineBuffer, sDefaultDelim, 7, """", "", "")
        sMON_InvoiceCurrency = xDelim(sImportLineBuffer, sDefaultDelim, 7, """", "", "")
        ' An underscore is turned into a minus sign before conversion, so "_12.50" becomes
        ' "-12.50". Spaces and commas are passed as the separator characters and "." as the
        ' decimal mark.
        nMON_InvoiceAmount = ConvertToAmount(Replace(xDelim(sImportLineBuffer, sDefaultDelim, 8, """", "", ""), "_", "-"), " ,", ".", True, False)
        nMON_TransferredAmount = ConvertToAmount(Replace(xDelim(sImportLineBuffer, sDefaultDelim, 10, """", "", ""), "_", "-"), " ,", ".", True, False)
        ' The originally paid amount keeps the gross invoice figure from field 8. The transferred
        ' amount comes from field 10.
        nMON_OriginallyPaidAmount = nMON_InvoiceAmount
        bContinue = False
        oInvoice = oInvoices.Add("")
        oInvoice.objFile = oFile
        oInvoice.VB_Profile = oProfile
        oInvoice.Cargo = oCargo
        oInvoice.ImportFormat = iImportFormat
        oInvoice.StatusCode = Me.sStatusCode
        oInvoice.InvoiceNo = xDelim(sImportLineBuffer, sDefaultDelim, 43, """", "", "")
        ' A numeric invoice number is left-padded with zeros to 8 characters, so "12345" becomes
        ' "00012345". A non-numeric invoice number is kept as it is.
        If IsNumeric(oInvoice.InvoiceNo) Then
            oInvoice.InvoiceNo = PadLeft(oInvoice.InvoiceNo, 8, "0")
        End If
        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
        oInvoice.MON_TransferredAmount = nMON_TransferredAmount
        oInvoice.MON_Currency = sMON_InvoiceCurrency
        ' Four free texts are added in order: the invoice number, field 5, field 6, and the part
        ' of field 32 before its first colon.
        oFreeText = oInvoice.Freetexts.Add("")
        oFreeText.Text = oInvoice.InvoiceNo
        oFreeText = oInvoice.Freetexts.Add("")
        oFreeText.Text = xDelim(sImportLineBuffer, sDefaultDelim, 5, """", "", "")
        oFreeText = oInvoice.Freetexts.Add("")
        oFreeText.Text = xDelim(sImportLineBuffer, sDefaultDelim, 6, """", "", "")
        oFreeText = oInvoice.Freetexts.Add("")
        oFreeText.Text = xDelim(xDelim(sImportLineBuffer, sDefaultDelim, 32, """", "", ""), ":", 1, "", "", "")

        bFoundInvoice = True
        bFoundI_Account = True
        If bProfileInUse Then
            iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
        End If

        ' Each line is one payment with one invoice. Only the next line is read, and it is
        ' returned as-is for the caller to process.
        sImportLineBuffer = ""
        If Not oFile.AtEndOfStream Then
            sImportLineBuffer = ReadGenericRecord(oFile, False)
        Else
            sImportLineBuffer = ""
        End If
        AddInvoiceAmountOnPayment()

        ReadPayPal_EvriTor = sImportLineBuffer

    End Function

End Class
