Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment

#Region "API declares, enums. and constants for Scripting"
    ' Listed below are the variables used during the readfile-procedures.
    ' --------------------------------------------------------------------
                                              'Name is based on PelnoVik GUI online help
                                              'The amount that is transferred. This amount is used for splitting the payment into invoices
                                              '[ Each invoice then gets a MON_InvoiceAmount, which normally is multiplied by a
                                              '    MON_LocalExchRate to yield the MON_TransferredAmount]
    'REF_Own - Your own Ref. - Each transaction should ideally have an Invoice-number or something similar.
    '[REF_Bank - Bank's Ref for the transaction (Not necessarily unique)]
    '[   If you print a paymentconfirm some banks will print this ref. on the confirm)]
    ' Name of the E_Account that the transaction is Sender (incoming) or Receiver (outgoing)
    '[Even if names are to be sent int the SWIFT strukture they are usually only used for info]
    '[NB! This is the name then registrated on the account by the account owner, not necessarily the
    '     name that uses the payments]
    ' D = Domestic
    ' M = Diverse ("Miscellaneous")
    ' The amount in the currency that the transaction is drawn (faktureert)
    ' Currency code of the currency that the transaction is drawn in Invoice_Amount.
    ' Exchange rate on the purchase
#End Region

    ' ________________________________________________________________________________________________
#Region "Corporate Banking Interbancario  - Used in FIN app"
    ' ________________________________________________________________________________________________
    Private Function ReadCorporate_Banking_Interbancario() As String

        ' Skips lines until one " 62" movement line is parsed, then reads one further line and
        ' stops. The returned buffer therefore holds the line after that movement. A " 63" line
        ' only has its bank code checked.
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim lSupplierCounter As Integer
        Dim lCounter As Integer
        Dim bExitFor As Boolean
        Dim bFoundMatch As Boolean
        Dim bWriteSupplier, bWriteRemittance, bWriteRemittanceText, bSupplierProcessed As Boolean
        Dim bSupplierExists As Boolean
        Dim iCounter As Short
        Dim bFirstPaymentInFile As Boolean
        Dim bFoundUnlike As Boolean
        Dim sCorpBankCode As String = ""

        ' special classcodes
        Dim sRemittanceCode As String
        Dim sFilenameOut_ID As String

        ' Becomes True once a 62 line is parsed, and the loop ends after the next read.
        bFirstPaymentInFile = False
        sFormatType = "Corporate Banking Interbancario"

        Do While True

            'GET NEW RECORD
            bSupplierExists = False
            bWriteSupplier = False
            bWriteRemittance = False
            bWriteRemittanceText = False
            lSupplierCounter = 0

            'One transaction (invoice)
            '----------------------

            If Mid(sImportLineBuffer, 1, 3) = " 62" Then

                If bFirstPaymentInFile Then

                    bWriteSupplier = False
                    bWriteRemittance = False
                    bWriteRemittanceText = False

                Else

                    bWriteSupplier = True
                    bWriteRemittance = True
                    bWriteRemittanceText = True

                End If

                sCorpBankCode = Mid(sImportLineBuffer, 11, 3).Trim

                Dim sTxt As String
                sTxt = Mid(sImportLineBuffer, 14, 6).Trim
                If sTxt.Length = 6 Then
                    ' The date is DDMMYY. "150324" gives day 15, month 03 and year 24, and
                    ' DateSerial turns the two-digit year into 2024.
                    dDate_Value = DateSerial(CInt(sTxt.Substring(4, 2)), CInt(sTxt.Substring(2, 2)), CInt(sTxt.Substring(0, 2)))
                Else
                    ' A field that is not six characters after trimming, including a blank one,
                    ' falls back to today.
                    dDate_Value = CDate(Date.Today)
                End If

                sTxt = Mid(sImportLineBuffer, 20, 6).Trim
                If sTxt.Length = 6 Then
                    dDate_Payment = DateSerial(CInt(sTxt.Substring(4, 2)), CInt(sTxt.Substring(2, 2)), CInt(sTxt.Substring(0, 2)))
                Else
                    dDate_Payment = CDate(Date.Today)
                End If
                ' Commas are stripped before CDbl, which reads the rest under the current culture.
                ' A blank amount makes CDbl throw.
                nMON_InvoiceAmount = CDbl(Mid$(sImportLineBuffer, 27, 15).Trim.Replace(",", ""))

                ' "D" in column 84 makes the amount negative. The transferred and account amounts
                ' copy the signed value.
                If Mid(sImportLineBuffer, 84, 1) = "D" Then
                    nMON_InvoiceAmount = nMON_InvoiceAmount * -1
                End If
                nMON_TransferredAmount = nMON_InvoiceAmount
                nMON_AccountAmount = nMON_InvoiceAmount

                sTxt = Mid(sImportLineBuffer, 42, 2)
                ' The pay code follows the sign: 160 or 609 when the field at column 42 equals
                ' "13", and 150 or 601 otherwise. REF_Bank2 is read only in the "13" case.
                If sTxt = "13" Then
                    If nMON_InvoiceAmount < 0 Then
                        sPayCode = "160"
                    Else
                        sPayCode = "609"
                    End If
                    sREF_Bank2 = Mid(sImportLineBuffer, 46, 16).Trim
                Else
                    If nMON_InvoiceAmount < 0 Then
                        sPayCode = "150"
                    Else
                        sPayCode = "601"
                    End If
                End If

                sREF_Bank1 = Mid(sImportLineBuffer, 62, 16).Trim
                sREF_Own = Mid(sImportLineBuffer, 87, 34).Trim

                bFirstPaymentInFile = True

            ElseIf Mid(sImportLineBuffer, 1, 3) = " 63" Then

                ' sCorpBankCode is local and starts empty on each call. A 63 line is accepted only
                ' when its bank code matches the value held at that point. On a mismatch the
                ' import error is raised and the loop ends without reading on.
                If sCorpBankCode = Mid(sImportLineBuffer, 11, 3).Trim Then
                    'OK
                Else
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-128", "", "", "", 0)
                    Exit Do
                End If

            End If

            ' At end of stream the current line stays in the buffer and is returned unchanged.
            If ((oFile.AtEndOfStream)) Then
                Exit Do
            Else
                sImportLineBuffer = ReadRecords.ReadMT940Record(oFile, bFirstPaymentInFile)
            End If

            If bFirstPaymentInFile Then
                Exit Do
            End If

        Loop

        Return sImportLineBuffer

    End Function
#End Region ' Corporate Banking Interbancario  - Used in FIN app

    ' ________________________________________________________________________________________________
#Region "Navision SIData - Reskontro  - Used in Mamut"
    ' ________________________________________________________________________________________________
    Private Function ReadNavision_SIData_Reskontro() As String
        ' Turns one semicolon-separated line into one invoice. Field 1 is the account, 2 the date,
        ' 4 the reference, 5 the text and 6 the amount. It does not read the next line, so the
        ' same line is returned and the caller has to advance.
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim sDate As String
        Dim sClient As String

        Dim bFirstpayment, bContinue As Boolean

        bCancel = False
        bFirstpayment = False

        ' Paymentdate in field 2, format DD.MM.YY
        sDate = vb_Utils.xDelim(sImportLineBuffer, ";", 2, "", "", "")
        If Len(sDate) > 0 Then
            ' The date is DD.MM.YY with the century fixed to 20, so "07.11.23" gives 7 November
            ' 2023.
            dDate_Payment = DateSerial(CInt("20" & Right(sDate, 2)), CInt(Mid(sDate, 4, 2)), CInt(Left(sDate, 2)))
        Else
            ' With no date the payment date is tomorrow. DateSerial rolls a day past month end
            ' into the next month, so 31 January plus one gives 1 February.
            dDate_Payment = DateSerial(Year(Now()), Month(Now()), Day(Now()) + 1)
        End If

        sFormatType = "Navision SIData - Reskontro"
        sPayType = "D"
        sPayCode = "601"

        sE_Account = vb_Utils.xDelim(sImportLineBuffer, ";", 1, "", "", "")

        ' The same field fills both the own account and the other account.
        sI_Account = sE_Account
        sMON_TransferCurrency = "NOK"
        sMON_InvoiceCurrency = "NOK"
        sMON_AccountCurrency = "NOK"
        nMON_AccountExchRate = 100
        nMON_LocalExchRate = 100
        ' Changed to . instead of , - in new Navision SIData structures
        nMON_TransferredAmount = CDbl(vb_Utils.ConvertToAmount(vb_Utils.xDelim(sImportLineBuffer, ";", 6, "", "", ""), "., ", ",.", True, False)) * -1
        nMON_InvoiceAmount = nMON_TransferredAmount

        ' This financial application have no transnumber (linenumber), so we use invoicenumber
        sREF_Bank1 = vb_Utils.xDelim(sImportLineBuffer, ";", 4, "", "", "")

        ' Both flags are forced True, so the account check and the invoice always run.
        bContinue = True
        bFirstpayment = True

        If bContinue Then
            ' Same account as last payment ?
            If bProfileInUse Then
                iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If

        ' ------
        If bFirstpayment Then

            oInvoice = oInvoices.Add("")

            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile
            oInvoice.ImportFormat = iImportFormat
            oInvoice.MON_TransferredAmount = nMON_TransferredAmount
            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
            ' Ny 26.06.2006, for å få med tekst på fri tekst
            sClient = vb_Utils.xDelim(sImportLineBuffer, ";", 5, "", "", "")

            ' Free text is split at 40 characters, so 55 characters give lines of 40 and 15.
            ' Everything past 40 goes into the second line, which can therefore exceed 40.
            If Len(sClient) > 0 Then
                If Len(sClient) < 41 Then
                    oFreetext = oInvoice.Freetexts.Add("")
                    oFreetext.Text = sClient
                Else
                    oFreetext = oInvoice.Freetexts.Add("")
                    oFreetext.Text = Left(sClient, 40)
                    oFreetext = oInvoice.Freetexts.Add("")
                    oFreetext.Text = Mid(sClient, 41)
                End If
            End If

        End If

        ReadNavision_SIData_Reskontro = sImportLineBuffer

    End Function
#End Region

    ' ________________________________________________________________________________________________
#Region "BACS for Agresso"
    ' ________________________________________________________________________________________________
    Private Function ReadBACS_for_Agresso() As String

        ' Reads one fixed-width line into one payment with one invoice, then reads the next line.
        ' Payment-level amounts are not set here; only the invoice gets an amount before
        ' AddInvoiceAmountOnPayment runs.
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bFirstpayment As Boolean
        Dim bContinue As Boolean

        Dim bEndOfRecord As Boolean
        Dim sTmp As String

        bFirstpayment = False
        bCancel = False
        bEndOfRecord = False
        bContinue = False

        If Not bFirstpayment Then

            bContinue = True

            sFormatType = "BACS for Agresso"
            sPayType = "D"
            sPayCode = "150"

            ' Trim import-record
            sImportLineBuffer = Trim(sImportLineBuffer)

            ' Set fixed values for the Payment-object:
            sI_Account = Right$(sImportLineBuffer, 9)
            ' Trims account to not take number which is the start of every line
            sI_Account = Left$(sI_Account, 8)

            ' The date is DDMMYYYY in columns 20-27.
            dDate_Payment = DateSerial(CInt(Mid(sImportLineBuffer, 24, 4)), CInt(Mid(sImportLineBuffer, 22, 2)), CInt(Mid(sImportLineBuffer, 20, 2)))

            ' The name keeps its padding and is not trimmed.
            sE_Name = Left$(sImportLineBuffer, 18)
            sE_Account = Trim$(Mid$(sImportLineBuffer, 36, 8))

            eBANK_BranchType = BabelFiles.BankBranchType.SortCode
            sBANK_BranchNo = Mid(sImportLineBuffer, 29, 6)
            ' Agresso only pays in GBP
            sMON_TransferCurrency = "GBP"
            sMON_InvoiceCurrency = "GBP"
            sMON_AccountCurrency = "GBP"
            nMON_AccountExchRate = 100
            nMON_LocalExchRate = 100
            ' The amount is in columns 45-56, with leading blanks dropped.
            sTmp = LTrim$(Mid$(sImportLineBuffer, 45, 12))

            ' add invoicerecord
            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile
            oInvoice.ImportFormat = iImportFormat
            oInvoice.MON_InvoiceAmount = vb_Utils.ConvertToAmount(sTmp, "", ".,", True, False)

            oFreetext = oInvoice.Freetexts.Add("")
            sTmp = Mid(sImportLineBuffer, 58)
            ' The text runs from column 58 up to the first ".". If there is no ".", InStr returns
            ' 0, Left gets -1 and throws.
            sTmp = Left$(sTmp, InStr(sTmp, ".", CompareMethod.Text) - 1)
            oFreetext.Text = sTmp
            oInvoice.REF_Own = sTmp

        End If

        If bContinue Then
            ' Same account as last payment ?
            If bProfileInUse Then
                iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If

        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

        ' -------------
        ' Put special rules for adding/changing invoice/totalamount/currency here
        ' --------------
        AddInvoiceAmountOnPayment()

        ReadBACS_for_Agresso = sImportLineBuffer

    End Function
#End Region

    ' ________________________________________________________________________________________________
#Region "Elravia  - Scotland"
    ' ________________________________________________________________________________________________
    Private Function ReadElravia_Scotland() As String
        ' Reads one comma-separated line: field 1 is the sort code, 2 the account, 3 the name, 4
        ' the amount and 5 optional text. The own account and payment date come from oCargo, not
        ' the line.
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bFirstpayment As Boolean
        Dim bContinue As Boolean

        Dim bEndOfRecord As Boolean
        Dim sTmp As String

        bFirstpayment = False
        bCancel = False
        bEndOfRecord = False
        bContinue = False

        If Not bFirstpayment Then

            bContinue = True

            sFormatType = "Elravia_Scotland"
            sPayType = "M"
            sPayCode = "221"

            ' Trim import-record
            sImportLineBuffer = Trim$(sImportLineBuffer)

            ' Set fixed values for the Payment-object:
            sI_Account = oCargo.I_Account

            dDate_Payment = vb_Utils.StringToDate(oCargo.DATE_Payment)

            '********** MOTTAKER - COMPANY NAME IN FIELD THREE
            sE_Name = vb_Utils.xDelim(sImportLineBuffer, ",", 3, "", "", "")

            sE_Account = vb_Utils.xDelim(sImportLineBuffer, ",", 2, "", "", "")

            eBANK_BranchType = BabelFiles.BankBranchType.SortCode
            ' Dashes are removed from the sort code, so "12-34-56" becomes "123456".
            sBANK_BranchNo = Replace(vb_Utils.xDelim(sImportLineBuffer, ",", 1, "", "", ""), "-", "", 1, -1, CompareMethod.Text)

            sREF_Own = "Elravia Scotland"

            ' Always paid in GBP
            sMON_TransferCurrency = "GBP"
            sMON_InvoiceCurrency = "GBP"
            sMON_AccountCurrency = "GBP"
            nMON_AccountExchRate = 100
            nMON_LocalExchRate = 100

            sTmp = vb_Utils.xDelim(sImportLineBuffer, ",", 4, "", "", "")

            ' add invoicerecord
            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile
            oInvoice.ImportFormat = iImportFormat
            oInvoice.MON_InvoiceAmount = vb_Utils.ConvertToAmount(sTmp, "", ".,", True, False)

            oInvoice.REF_Own = "Elravia of Scotland"

            oFreetext = oInvoice.Freetexts.Add("")
            ' An empty text field falls back to a fixed text, so the invoice always gets one free
            ' text line.
            If vb_Utils.EmptyString(vb_Utils.xDelim(sImportLineBuffer, ",", 5, "", "", "")) Then
                oFreetext.Text = "Elravia Scotland"
            Else
                oFreetext.Text = Trim$(vb_Utils.xDelim(sImportLineBuffer, ",", 5, "", "", ""))
            End If

        End If ' If not bFirstPayment

        If bContinue Then
            ' Same account as last payment ?
            If bProfileInUse Then
                iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If

        ' At end of stream the buffer becomes "", and the caller receives that as the next line.
        If Not oFile.AtEndOfStream Then
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        Else
            sImportLineBuffer = ""
        End If

        ' -------------
        ' Put special rules for adding/changing invoice/totalamount/currency here
        ' --------------
        AddInvoiceAmountOnPayment()

        ReadElravia_Scotland = sImportLineBuffer

    End Function
#End Region

    ' ________________________________________________________________________________________________
#Region "Renberex"
    ' ________________________________________________________________________________________________
    Private Function Read_Renberex_UK() As String
        ' Only the amount in field 5 comes from the line. Name, accounts, sort code (oCargo.Temp),
        ' reference, text and date are taken from oCargo, so they stay the same for each line
        ' unless oCargo changes between calls.
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bFirstpayment As Boolean
        Dim bContinue As Boolean

        Dim bEndOfRecord As Boolean
        Dim sTmp As String

        bFirstpayment = False
        bCancel = False
        bEndOfRecord = False
        bContinue = False

        If Not bFirstpayment Then

            bContinue = True

            sFormatType = "Renberex_UK"
            sPayType = "D"
            sPayCode = "150"

            ' Set fixed values for the Payment-object:
            sE_Name = oCargo.E_Name
            sE_Account = oCargo.E_Account
            sI_Account = oCargo.I_Account
            eBANK_BranchType = BabelFiles.BankBranchType.SortCode
            sBANK_BranchNo = oCargo.Temp
            sREF_Own = oCargo.FreeText
            ' Always paid in GBP
            sMON_TransferCurrency = "GBP"
            sMON_InvoiceCurrency = "GBP"
            sMON_AccountCurrency = "GBP"
            nMON_AccountExchRate = 100
            nMON_LocalExchRate = 100

            sTmp = vb_Utils.xDelim(sImportLineBuffer, ",", 5, "", "", "")

            dDate_Payment = vb_Utils.StringToDate(oCargo.DATE_Payment)

            ' add invoicerecord
            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile
            oInvoice.ImportFormat = iImportFormat

            oInvoice.MON_InvoiceAmount = vb_Utils.ConvertToAmount(sTmp, "", ".,", True, False)

            oInvoice.REF_Own = oCargo.FreeText

            oFreetext = oInvoice.Freetexts.Add("")
            oFreetext.Text = oCargo.FreeText

        End If

        If bContinue Then
            ' Same account as last payment ?
            If bProfileInUse Then
                iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If

        If Not oFile.AtEndOfStream Then
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        Else
            sImportLineBuffer = ""
        End If

        ' -------------
        ' Put special rules for adding/changing invoice/totalamount/currency here
        ' --------------
        AddInvoiceAmountOnPayment()

        Read_Renberex_UK = sImportLineBuffer
    End Function
#End Region

End Class
