' Checks payments before a TBI XML export and records or raises the problems it finds. The charge
' rule looks at the ordering country, the receiving bank country and the invoice currency.
' Zero-amount invoices are removed from a payment, but their free texts are moved onto a remaining
' invoice. Each problem either becomes a column in the shared aErrorArray for a correction form
' or, when no form is used, is raised at once as an error. The module fields hold the current
' payment, invoice, position indexes, payment type and display flags, and the caller must set them
' because AddToErrorArray reads them instead of parameters. Option Compare Text makes every string
' comparison below case-insensitive, including the currency test and the Select Case on payment
' type.
Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.BabelFiles

Module WriteTBIXML

    ''' <summary>
    ''' Current payment and invoice; AddToErrorArray reads both when it builds the raised error
    ''' message, so they must point at the payment being checked.
    ''' </summary>
    Dim oPayment As Payment
    Dim oInvoice As Invoice
    ''' <summary>
    ''' Shared loop variable for the free-text loop in RemoveZeroAmounts.
    ''' </summary>
    Dim oFreeText As Freetext
    ''' <summary>
    ''' These four positions are joined into the index string of each aErrorArray entry, so they
    ''' must describe the payment being checked when AddToErrorArray runs.
    ''' </summary>
    Dim lBabelIndex As Integer
    Dim lBatchIndex As Integer
    Dim lPaymentIndex As Integer
    Dim lInvoiceIndex As Integer
    ''' <summary>
    ''' Payment type code; it chooses the row-5 label in aErrorArray and makes TOACCOUNT always
    ''' editable for FIK.
    ''' </summary>
    Dim sPaymentType As String
    ''' <summary>
    ''' Flags that steer AddToErrorArray: whether to fill the form array or raise, whether every
    ''' payment or only errors are listed, whether warnings are dropped, and whether the mostly
    ''' read-only fields become editable.
    ''' </summary>
    Dim bUseFrmCorrect As Boolean
    Dim bShowJustErrors As Boolean
    Dim bShowAllPaymentsInfrmCorrect As Boolean
    Dim bEditAllInfrmCorrect As Boolean

    ''' <summary>
    ''' Returns False when the charge split is not allowed, and True in every other case. Only
    ''' payments whose ordering country sets the flag are checked; for the rest it returns True at
    ''' once.
    ''' </summary>
    Private Function SEPA_Charges(ByRef oPayment As Payment, ByRef bChargesOwn As Boolean, ByRef bChargesAbroad As Boolean) As Boolean
        ' For SEPA-payments, and where BANK_CountryCode
        ' is the same as I_CountryCode
        ' we can't handle Charges in Pelnovik
        ' This code is changed to be generally applicable for SEPA-Currencies, and not
        ' only for SEPA countries.
        Dim bReturnValue As Boolean, bForeignSEPACharges As Boolean

        bReturnValue = True

        bForeignSEPACharges = False
        ' The return value is ignored; the flag is read from the second argument right after the
        ' call.
        bb_utils.FindDomesticCurrency(oPayment.I_CountryCode, bForeignSEPACharges)

        If bForeignSEPACharges Then
            ' Neither charge flag set. For a SEPA currency the receiving bank country is tested;
            ' for other currencies the split is accepted.
            If Not bChargesOwn And Not bChargesAbroad Then
                ' Neither
                If bb_utils.IsSEPACurrency(oPayment.MON_InvoiceCurrency) Then
                    bb_utils.FindDomesticCurrency(oPayment.BANK_CountryCode, bForeignSEPACharges)
                    If bForeignSEPACharges Then
                        ' Sending to non-SEPA country must be OUR
                        bReturnValue = False
                    Else
                        ' ok, allow SHA
                        bReturnValue = True
                    End If
                Else
                    ' not SEPA Currency
                    bReturnValue = True
                End If
            ElseIf (bChargesOwn And bChargesAbroad) Or (Not bChargesOwn And bChargesAbroad) Then
                ' Both
                If oPayment.MON_InvoiceCurrency = "EUR" Then
                    ' This branch runs whenever bChargesAbroad is True, because (Own And Abroad)
                    ' Or (Not Own And Abroad) reduces to Abroad. Example: Own=False, Abroad=True
                    ' lands here, while Own=True, Abroad=False goes to the final Else.
                    bb_utils.FindDomesticCurrency(oPayment.BANK_CountryCode, bForeignSEPACharges)
                    If bForeignSEPACharges Then
                        ' Sending to non-SEPA country must be OUR
                        bReturnValue = False
                    Else
                        ' ok, allow SHA
                        bReturnValue = True
                    End If
                End If
                ' Together with the EUR block above, this makes every currency get the same
                ' bank-country test in this branch.
                If oPayment.MON_InvoiceCurrency <> "EUR" Then
                    bb_utils.FindDomesticCurrency(oPayment.BANK_CountryCode, bForeignSEPACharges)
                    If bForeignSEPACharges Then
                        ' Sending to non-SEPA country must be OUR
                        bReturnValue = False
                    Else
                        ' ok, allow SHA
                        bReturnValue = True
                    End If
                End If
            Else
                ' Just one charge
                bReturnValue = True
            End If
        Else
            ' Domestic payment
            bReturnValue = True
        End If
        ' Only the two bank-country tests can produce False; every other path leaves True.
        SEPA_Charges = bReturnValue

    End Function


    ''' <summary>
    ''' Maps a field name to a database field and an editable flag, then either appends a column to
    ''' aErrorArray or raises an error. aErrorArray grows along its second dimension, because ReDim
    ''' Preserve may only change the last one, so each entry is one column of six rows. A name with
    ''' no Case leaves sDBField and sEditable unset. Returns True whenever it returns.
    ''' </summary>
    Private Function AddToErrorArray(ByVal sVariableName As String, ByVal sErrorText As String, ByVal sErrorType As String) As Boolean
        Dim sDBField As String
        Dim sEditable As String
        Dim lCounter As Long

        ' Build an array for the FixedXMLError-form
        ' array used in frmCorrection is
        ' Index-string,aErrorArray(0,i) holds:   "Robins_index" all payments
        ' DBField,      aErrorArray(1,i) holds:   DBField name
        ' ErrorText,    aErrorArray(2,i) holds:   Error-notification
        ' ErrorType,    aErrorArray(3,i) holds " Warning/"Error"
        ' Editable ,    aErrorArray(4,i) holds  1/0
        ' PaymentType,    aErrorArray(5,i) holds  ACH, FIK, LOCALLOW, LOCALHIGH, LOCALCHECK, General

        ' Check if we should make the field editable or not
        Select Case UCase(sVariableName)
            ' The type is forced to "1" (error), so this problem is never dropped as a warning and
            ' is raised when no form is used. sErrorType is ByVal, so the caller's value is
            ' unchanged.
            Case "ENTERPRISENUMBER"
                sDBField = "Babel_CompanyNo"
                sErrorType = "1"
                sEditable = "0"
            Case "TOTALAMOUNT"
                sDBField = "Babel_MON_InvoiceAmount"
                sEditable = "0"
            Case "AMOUNT"
                sDBField = "Payment_MON_InvoiceAmount"
                ' Fields written this way are editable in the form only when bEditAllInfrmCorrect
                ' is set.
                If bEditAllInfrmCorrect Then sEditable = "1" Else sEditable = "0"
            Case "BANKREFERENCE"
                sDBField = "Payment_REF_Bank1"
                If bEditAllInfrmCorrect Then sEditable = "1" Else sEditable = "0"
            Case "CHARGESCORRBANK"
                sDBField = "Payment_MON_ChargeMeAbroad"
                sEditable = "1"
            Case "CHARGESDEBITBANK"
                sDBField = "Payment_MON_ChargeMeDomestic"
                sEditable = "1"
            Case "CHECK"
                sDBField = "Payment_Cheque"
                sEditable = "1"
            Case "CURRENCYCODE"
                sDBField = "Payment_MON_InvoiceCurrency"
                If bEditAllInfrmCorrect Then sEditable = "1" Else sEditable = "0"
            Case "EXCHANGEDATE"
                sDBField = "Payment_ERA_Date"
                sEditable = "1"
            Case "EXCHANGEDEALER"
                sDBField = "Payment_ERA_DealMadeWith"
                sEditable = "1"
            Case "EXCHANGERATEACTUAL"
                sDBField = "Payment_MON_AccountExchRate"
                If bEditAllInfrmCorrect Then sEditable = "1" Else sEditable = "0"
            Case "EXCHANGERATEAGREED"
                sDBField = "Payment_ERA_ExchRateAgreed"
                sEditable = "1"
            Case "EXCHANGEREF"
                sDBField = "Payment_FRW_ForwardContractNo"
                sEditable = "1"
            Case "FROMACCOUNT"
                sDBField = "Payment_I_Account"
                sEditable = "0"
            Case "FROMACCOUNTSWIFTADDR"
                sDBField = "Payment_Bank_I_SWIFTCode"
                sEditable = "0"
            Case "INFOTODNB"
                sDBField = "Payment_NOTI_NotificationMessageToBank"
                sEditable = "1"
            Case "NATIONALCODE"
                sDBField = "Invoice_STATEBANK_Code"
                sEditable = "1"
            Case "NATIONALNARR"
                sDBField = "Invoice_STATEBANK_Text"
                sEditable = "1"
            Case "ORDERINGCUSTOMER"
                sDBField = "Ordering_Customer"
                sEditable = "1"
            Case "PAYERSREFERENCE"
                sDBField = "Payment_REF_Own"
                sEditable = "1"
            Case "PAYMENTDATE"
                sDBField = "Payment_DATE_Payment"
                sEditable = "1"
            Case "PAYMENTTYPE"
                sDBField = "Payment_Paytype"
                sEditable = "0"
            Case "URGENT"
                sDBField = "Payment_Priority"
                sEditable = "1"
            Case "VALUEDATE"
                sDBField = "Payment.DATE_Value"
                If bEditAllInfrmCorrect Then sEditable = "1" Else sEditable = "0"

            Case "ACHACCOUNTNAME"
                sDBField = "Payment_E_Name"
                sEditable = "1"
            Case "ACHBANKID"
                sDBField = "Payment_Bank_Swiftcode"
                sEditable = "1"
            Case "ACHPAYERSREF"
                sDBField = "Invoice_REF_Own"
                sEditable = "1"
            Case "ACHBENEFICIARYREF"
                sDBField = "Freetext"
                sEditable = "1"
            Case "AMOUNTDETAILS"
                sDBField = "Invoice_MON_InvoiceAmount"
                If bEditAllInfrmCorrect Then sEditable = "1" Else sEditable = "0"
            Case "BENBANKID"
                sDBField = "Payment_BANK_SWIFTCode"
                sEditable = "1"
            Case "BENBANKID_BRANCH"
                sDBField = "Payment_BANK_BranchNo"
                sEditable = "1"
            Case "BENBANKIDTYPE"
                sDBField = "Payment_BANK_BranchType"
                sEditable = "1"
            Case "BENEFICIARYADDRESS1"
                sDBField = "Payment_E_Name"
                sEditable = "1"
            Case "BENEFICIARYADDRESS2"
                sDBField = "Payment_E_Adr1"
                sEditable = "1"
            Case "BENEFICIARYADDRESS3"
                sDBField = "Payment_E_Adr2"
                sEditable = "1"
            Case "BENEFICIARYADDRESS4"
                sDBField = "Payment_E_Adr3"
                sEditable = "1"
            Case "BENEFICIARYBANKADDRESS1"
                sDBField = "Payment_BANK_Name"
                sEditable = "1"
            Case "BENEFICIARYBANKADDRESS2"
                sDBField = "Payment_BANK_Adr1"
                sEditable = "1"
            Case "BENEFICIARYBANKADDRESS3"
                sDBField = "Payment_BANK_Adr2"
                sEditable = "1"
            Case "BENEFICIARYBANKADDRESS4"
                sDBField = "Payment_BANK_Adr3"
                sEditable = "1"
            Case "INFOBENBANKCODE"
                sDBField = "Payment_NOTI_NotificationParty"
                sEditable = "1"
            Case "INFOTOBENBANK"
                sDBField = "Payment_NOTI_NotificationMessageToBank"
                sEditable = "1"
            Case "INFOTOBENEFICIARY"
                sDBField = "Freetext"
                sEditable = "1"
            Case "INTBANKID"
                sDBField = "Payment_BANK_SWIFTCodeCorrBank"
                sEditable = "1"
            Case "INTBANKID_BRANCH"
                sDBField = "Payment_BANK_BranchNoCorrBank"
                sEditable = "1"
            Case "INTBANKIDTYPE"
                sDBField = "Payment_BANK_BranchTypeCorrBank"
                sEditable = "1"
            Case "INTBANKNAMEADDRESS1"
                sDBField = "Payment_BANK_NameAddressCorrBank1"
                sEditable = "1"
            Case "INTBANKNAMEADDRESS2"
                sDBField = "Payment_BANK_NameAddressCorrBank2"
                sEditable = "1"
            Case "INTBANKNAMEADDRESS3"
                sDBField = "Payment_BANK_NameAddressCorrBank3"
                sEditable = "1"
            Case "INTBANKNAMEADDRESS4"
                sDBField = "Payment_BANK_NameAddressCorrBank4"
                sEditable = "1"
            Case "TOACCOUNT"
                sDBField = "Payment_E_Account"
                ' FI payments may always fix the receiving account; other payment types follow the
                ' edit-all flag.
                If sPaymentType = "FIK" Then
                    sEditable = "1"
                Else
                    If bEditAllInfrmCorrect Then sEditable = "1" Else sEditable = "0"
                End If

            ' ISO 20022
            Case "INVOICE_STATEBANK_CODE" ' ISO: RegulatoryReporting
                sDBField = "INVOICE_STATEBANK_CODE"
                sEditable = "1"
            Case "INVOICE_STATEBANK_TEXT" ' ISO: RegulatoryReporting
                sDBField = "INVOICE_STATEBANK_TEXT"
                sEditable = "1"
            Case "PURPOSECODE" ' ISO: Purp/Cd
                sDBField = "PURPOSECODE"
                sEditable = "0"
            Case "REF_ENDTOEND" ' ISO: EndToEndId
                sDBField = "REF_ENDTOEND"
                sEditable = "0"
            Case "E_COUNTRYCODE" ' ISO: CtryOfRes
                sDBField = "E_COUNTRYCODE"
                sEditable = "1"
        End Select

        ' Without the form, the Else branch raises errors; warnings then have no effect.
        If bUseFrmCorrect Then
            If bShowAllPaymentsInfrmCorrect Then
                ' All payments are sent to frmCorrection
                If aErrorArray(0, 0) = Nothing Then
                    ' first time into array;
                Else
                    ' An empty first slot is reused instead of growing the array, so the first
                    ' entry lands in column 0.
                    ReDim Preserve aErrorArray(5, UBound(aErrorArray, 2) + 1)
                End If
                lCounter = UBound(aErrorArray, 2)
                ' In this mode only the index row is filled. Str puts a leading space before
                ' positive numbers and Trim removes it, so indexes 1, 2, 3, 0 give "1,2,3,0".
                aErrorArray(0, lCounter) = Trim(Str(lBabelIndex)) & "," & Trim(Str(lBatchIndex)) & "," & Trim(Str(lPaymentIndex)) & "," & Trim(Str(lInvoiceIndex))
            Else
                ' All errors are sent to frmCorrection,
                ' the array-content depends on bShowJustErrors
                If bShowJustErrors And CDbl(sErrorType) = 0 Then
                    ' don't send warnings to frmCorrection
                Else
                    ' Reached for errors, and for warnings when bShowJustErrors is off. A type of
                    ' "0" counts as a warning; CDbl would fail on a non-numeric type.
                    If aErrorArray(0, 0) = Nothing Then
                        ' first time into array;
                    Else
                        ReDim Preserve aErrorArray(5, UBound(aErrorArray, 2) + 1)
                    End If
                    lCounter = UBound(aErrorArray, 2)
                    aErrorArray(0, lCounter) = Trim(Str(lBabelIndex)) & "," & Trim(Str(lBatchIndex)) & "," & Trim(Str(lPaymentIndex)) & "," & Trim(Str(lInvoiceIndex))
                    aErrorArray(1, lCounter) = sDBField
                    ' Line breaks are removed so the text fits a single cell of the form.
                    sErrorText = Replace(Replace(sErrorText, vbLf, Nothing), vbCr, Nothing)
                    ' A numeric five-character prefix is treated as an error number and cut off
                    ' with the two characters after it. Example: "12345: Missing account" becomes
                    ' "Missing account".
                    If IsNumeric(Left$(sErrorText, 5)) Then
                        sErrorText = Mid$(sErrorText, 8)
                    End If
                    aErrorArray(2, lCounter) = sErrorText
                    aErrorArray(3, lCounter) = sErrorType
                    aErrorArray(4, lCounter) = sEditable
                    ' Payment types not listed here leave row 5 empty for this entry.
                    Select Case sPaymentType
                        Case "GEN"
                            aErrorArray(5, lCounter) = "General Payment"
                        Case "FIK"
                            aErrorArray(5, lCounter) = "FI Payment"
                        Case "ACH"
                            aErrorArray(5, lCounter) = "ACH Payment"
                        Case "SAL"
                            aErrorArray(5, lCounter) = "Salary"
                        Case "LOCALLOW"
                            aErrorArray(5, lCounter) = "Local low"
                        Case "LOCALHIGH"
                            aErrorArray(5, lCounter) = "Local high"
                        Case "LOCALCHECK"
                            aErrorArray(5, lCounter) = "Local check"
                        Case "IPBLOW"
                            aErrorArray(5, lCounter) = "IPBLow"
                        Case "IPBHIGH"
                            aErrorArray(5, lCounter) = "IPBHigh"
                    End Select
                End If
            End If
        Else

            ' Raise the error:
            If CDbl(sErrorType) = 1 Then

                ' sEditable is reused here as a buffer for the payment details shown with the
                ' error.
                sEditable = "From account: " & oPayment.I_Account & vbCrLf
                sEditable = sEditable & "Due date: " & vb_Utils.StringToDate(oPayment.DATE_Payment) & vbCrLf
                sEditable = sEditable & "To: " & oPayment.E_Name & vbCrLf
                sEditable = sEditable & "To account: " & oPayment.E_Account & vbCrLf
                ' The amount is divided by 100 before formatting, so 123456 is shown as 1,234.56
                ' with the locale's separators.
                sEditable = sEditable & "Amount: " & Format(oInvoice.MON_InvoiceAmount / 100, "##,##0.00")
                If IsNumeric(Left$(sErrorText, 5)) Then
                    ' The error number is read from the text's first five characters, for example
                    ' 12345 from "12345: ..."; text without such a prefix gets 15107. The message
                    ' includes the full text, the payment details and the text LRS gives for
                    ' 15060.
                    Err.Raise(Val(Left$(sErrorText, 5)), "EDI2xml", sErrorText & vbCrLf & sEditable & vbCrLf & vbCrLf & LRS(15060))
                Else
                    Err.Raise(15107, "EDI2xml", sErrorText & vbCrLf & sEditable & vbCrLf & vbCrLf & LRS(15060))
                End If

            End If
        End If
        ' Raising leaves the function before this line, so the True result only means the problem
        ' was queued or ignored.
        AddToErrorArray = True

    End Function

    ''' <summary>
    ''' With two or more invoices, each zero-amount invoice is removed and its free texts are moved
    ''' to a remaining invoice, so no text is lost. It returns 1 if at least one invoice was
    ''' removed, not the number removed. A single zero invoice is left in place and only reported as
    ''' -2.
    ''' </summary>
    Private Function RemoveZeroAmounts(ByRef oPayment As Payment) As Integer
        ' Returns 1 if invoices were removed, -1 if no invoice is left, -2 if the only invoice has zero amount, otherwise 0

        Dim lNoOfDeletedInvoices As Integer
        Dim i As Integer, k As Integer
        Dim oInvoice As Invoice
        Dim arrFreeText() As String
        ReDim arrFreeText(0)

        lNoOfDeletedInvoices = 0

        ' No invoices: -1. A single invoice is never removed, so an amount other than zero gives 0
        ' here.
        If oPayment.Invoices.Count = 0 Then
            lNoOfDeletedInvoices = -1
        ElseIf oPayment.Invoices.Count = 1 Then
            If oPayment.Invoices.Item(1).MON_InvoiceAmount = 0 Then
                lNoOfDeletedInvoices = -2
            End If
        Else
            ' Loop in reverse
            For i = oPayment.Invoices.Count To 1 Step -1

                ' The loop runs backwards so that removing an item does not shift the items still
                ' to be visited.
                oInvoice = oPayment.Invoices.Item(i)

                ' Texts are buffered in the order they are met, so with invoices 1 (100), 2 (0,
                ' "A") and 3 (0, "B") the buffer becomes "B","A". Both invoices are removed, then
                ' both texts go to invoice 1 in that order, and the result is 1.
                If oInvoice.MON_InvoiceAmount = 0 Then
                    ' Be aware that there can be freetexts alone with a zeroinvoice:
                    For Each oFreeText In oInvoice.Freetexts
                        ' ReDim arrFreeText and add text;
                        If UBound(arrFreeText, 1) > 0 Or arrFreeText(0) <> "" Then
                            ' Each text is appended after those already collected.
                            ReDim Preserve arrFreeText(UBound(arrFreeText, 1) + 1)
                        End If
                        ' One slot holding no text counts as an empty buffer, so the first text
                        ' fills slot 0 and later ones grow the array.
                        arrFreeText(UBound(arrFreeText, 1)) = oFreeText.Text
                    Next
                    ' Remove this invoice
                    oPayment.Invoices.Remove(oInvoice.Index)

                    ' Set to 1, not incremented, so several removals still return 1.
                    lNoOfDeletedInvoices = 1
                Else
                    ' The invoice is valid. Move recent collected freetexts
                    ' to current invoice
                    If UBound(arrFreeText, 1) > 0 Or arrFreeText(0) <> "" Then
                        ' Buffered texts go after the valid invoice's own free texts. Because the
                        ' loop runs backwards, this is the nearest lower-numbered invoice with an
                        ' amount.
                        For k = 0 To UBound(arrFreeText, 1)
                            oInvoice.Freetexts.Add()
                            oInvoice.Freetexts.Item(oInvoice.Freetexts.Count).Text = arrFreeText(k)
                        Next
                    End If
                    ' The buffer is cleared so these texts are not added again to an earlier
                    ' invoice.
                    ReDim arrFreeText(0)

                End If
            Next i
            ' Texts still buffered came from zero invoices before the first valid one, so they go
            ' to invoice 1.
            If Not oPayment.Invoices.Count = 0 Then
                ' Valid payment
                If UBound(arrFreeText, 1) > 0 Or arrFreeText(0) <> "" Then
                    ' Add the freetexts to the first invoice
                    oInvoice = oPayment.Invoices.Item(1)
                    ' Each Add creates an empty free text, and the last item is then filled in.
                    For k = 0 To UBound(arrFreeText, 1)
                        oInvoice.Freetexts.Add()
                        oInvoice.Freetexts.Item(oInvoice.Freetexts.Count).Text = arrFreeText(k)
                    Next
                End If
            Else
                ' no payment
                lNoOfDeletedInvoices = -1
            End If

        End If

        oInvoice = Nothing
        ' -1 is also returned when every invoice had a zero amount and all were removed.
        RemoveZeroAmounts = lNoOfDeletedInvoices

    End Function

    ''' <summary>
    ''' The TBI XML writer that CEdi2Xml.Export calls for its TBI formats: neither it nor the layout
    ''' of the file it makes stands in the files, so such an export raises 10019, the error of a
    ''' format without a writer.
    ''' </summary>
    Public Function WriteTBIXMLFile(ByVal oBabelFiles As BabelFiles, ByVal sOutputPath As String, ByVal sVB_Version As String, ByVal sFormat As String) As Boolean
        ' Always raises, so its parameters are never read and no True result is ever returned.
        Err.Raise(10019, "WriteTBIXMLFile", LRS(10019))
    End Function

End Module
