' Builds fixed-width text records, one line per function, each starting with a three-digit record
' tag followed by space-padded fields taken from a Batch, Payment or Invoice. Amounts are written
' with a comma as the decimal separator, and several records switch their content on PayType "I"
' or on the payment's import format. The two private summing functions walk the payment
' collections from the current payment onward. They total invoice amounts while account, payment
' date and currency stay the same, then point the caller's ByRef references back at the starting
' items. Option Compare Text makes every string comparison in the module case-insensitive, so
' PayType "i" also matches "I".
Option Compare Text
Option Strict Off
Option Explicit On

Partial Module WriteSpecial

    Public Function WriteValrobex_040_FINSTA(ByRef oBatch As Batch, ByRef oPayment As Payment) As String
        Dim sLine As String

        sLine = "040"
        ' The amount field is 18 wide and left-aligned. For example, 1234.5 comes out like
        ' "1234,50" followed by spaces if ConvertFromAmountToString keeps two decimals.
        sLine = sLine & PadRight(ConvertFromAmountToString(oPayment.MON_AccountAmount, "", ","), 18, " ")
        If oPayment.PayType = "I" Then
            ' For incoming payments with no own reference, the date stands in for it. If
            ' DATE_Payment holds eight characters, Mid from position 3 leaves six, and the eight
            ' spaces bring this field to 14, the same width as the REF_Own branch.
            If EmptyString(oPayment.REF_Own) Then
                sLine = sLine & Mid(oPayment.DATE_Payment, 3)
                sLine = sLine & Space(8)
            Else
                sLine = sLine & PadRight(oPayment.REF_Own, 14, " ")
            End If
        Else
            sLine = sLine & Mid(oPayment.DATE_Payment, 3)
            sLine = sLine & Space(8)
        End If
        sLine = sLine & oPayment.MON_AccountCurrency
        sLine = sLine & Space(26)
        ' REF_Own appears again here at width 36, even when it was already written in the 14-wide
        ' field above.
        sLine = sLine & PadRight(oPayment.REF_Own, 36, " ")
        WriteValrobex_040_FINSTA = sLine

    End Function
    ''' <summary>
    ''' nAmount is passed in rather than read from the payment, so the caller chooses which total
    ''' this record carries.
    ''' </summary>
    Public Function WriteValrobex_CREMUL_020(ByRef oBatch As Batch, ByRef oPayment As Payment, ByRef nAmount As Double) As String
        Dim sLine As String

        sLine = "020"
        sLine = sLine & Space(8)
        sLine = sLine & Space(35)

        If oPayment.PayCode = "801" Then
            ' Overføring til hovedbok
            sLine = sLine & "230"
        Else
            sLine = sLine & bbGetPayCode(oPayment.PayCode, "CREMUL", "", False, "", False)
        End If
        ' Unlike most amounts in this module, this one uses PadLeft, so it is right-aligned within
        ' its 18 characters.
        sLine = sLine & PadLeft(ConvertFromAmountToString(nAmount, "", ","), 18, " ")

        ' The 3-character currency is followed by three 3-character blank fields.
        sLine = sLine & PadRight(oPayment.MON_InvoiceCurrency, 3, " ")
        sLine = sLine & Space(3)
        sLine = sLine & Space(3)
        sLine = sLine & Space(3)

        WriteValrobex_CREMUL_020 = sLine

    End Function
    Public Function WriteValrobex_021(ByRef oBatch As Batch, ByRef oPayment As Payment, Optional ByRef sDocumentType As String = "") As String
        Dim sLine As String

        sLine = "021"
        ' Both dates are appended without padding, so the positions of every later field depend on
        ' these dates having a fixed length.
        sLine = sLine & oPayment.DATE_Payment
        sLine = sLine & oPayment.DATE_Value

        ' Because of Option Compare Text, lowercase "i" also selects "IN ". Every other PayType
        ' value, including an empty one, gives "DO ".
        If oPayment.PayType = "I" Then
            sLine = sLine & "IN "
        Else
            sLine = sLine & "DO "
        End If

        sLine = sLine & Space(21)
        ' Only a CREMUL caller gets a bank or batch reference here. Any other document type writes
        ' the first 10 characters of REF_Own, padded to 35.
        If sDocumentType = "CREMUL" Then
            If oPayment.ImportFormat = valdeNia.BabelFiles.FileType.CREMUL_OCR_IN And oPayment.PayType = "I" Then
                ' Only if from export from Valrobex
                sLine = sLine & PadRight(Trim(oPayment.REF_Bank1), 35, " ")
            Else
                ' The batch's own reference is preferred, and the bank reference is the fallback
                ' when REF_Own is empty.
                If EmptyString(oBatch.REF_Own) Then
                    sLine = sLine & PadRight(Trim(oBatch.REF_Bank), 35, " ")
                Else
                    sLine = sLine & PadRight(Trim(oBatch.REF_Own), 35, " ")
                End If
            End If
        Else
            sLine = sLine & PadRight(Left(oPayment.REF_Own, 10), 35, " ")
        End If

        sLine = sLine & Space(16)

        WriteValrobex_021 = sLine

    End Function
    Public Function WriteValrobex_030(ByRef oBatch As Batch, ByRef oPayment As Payment) As String
        Dim sLine As String

        sLine = "030"
        sLine = sLine & PadRight(oPayment.I_Account, 35, " ")

        WriteValrobex_030 = sLine

    End Function
    Public Function WriteValrobex_040(ByRef oPayment As Payment) As String
        Dim sLine As String

        sLine = "040"
        sLine = sLine & Space(18) ' TotalamountOrg
        sLine = sLine & PadRight(oPayment.REF_Own, 35, " ")
        sLine = sLine & Space(1) ' Typetype
        sLine = sLine & Space(1)
        sLine = sLine & Space(3) ' ?
        sLine = sLine & Space(3) ' ?
        If oPayment.PayType = "I" Then
            ' Both references are trimmed before they are joined, so no spaces end up between them
            ' inside the 35-character field.
            sLine = sLine & PadRight(Trim(oPayment.REF_Bank1) & Trim(oPayment.REF_Bank2), 35, " ")
        Else
            ' Outgoing payments replace REF_Bank2 with REF_Own in the joined reference.
            sLine = sLine & PadRight(Trim(oPayment.REF_Bank1) & Trim(oPayment.REF_Own), 35, " ")
        End If
        sLine = sLine & Space(3) ' Antall poster
        sLine = sLine & Space(6) ' total posteringsbeløp

        WriteValrobex_040 = sLine

    End Function
    Public Function WriteValrobex_CREMUL_040(ByRef oBatch As Batch, ByRef oPayment As Payment) As String
        Dim sLine As String

        sLine = "040"
        sLine = sLine & Space(18) ' TotalamountOrg
        ' This is the reverse of WriteValrobex_021. There, incoming CREMUL OCR payments take the
        ' payment's REF_Bank1. Here, they take the batch reference (own first, bank as fallback),
        ' while all other payments take REF_Bank1.
        If oPayment.ImportFormat = valdeNia.BabelFiles.FileType.CREMUL_OCR_IN And oPayment.PayType = "I" Then
            If EmptyString(oBatch.REF_Own) Then
                sLine = sLine & PadRight(Trim(oBatch.REF_Bank), 35, " ")
            Else
                sLine = sLine & PadRight(Trim(oBatch.REF_Own), 35, " ")
            End If
        Else
            sLine = sLine & PadRight(oPayment.REF_Bank1, 35, " ")
        End If
        ' A 57-space tail keeps this record's layout aligned with the other 040 variants.
        sLine = sLine & Space(57)

        WriteValrobex_CREMUL_040 = sLine

    End Function
    Public Function WriteValrobex_041(ByRef oPayment As Payment) As String
        Dim sLine As String

        sLine = "041"
        ' REF_Bank2 is the only data in this record; the two 35-character fields after it are
        ' always blank.
        sLine = sLine & PadRight(oPayment.REF_Bank2, 35, " ")
        sLine = sLine & Space(35) ' Ubuktet
        sLine = sLine & Space(35) ' Oppgjørsreferanse

        WriteValrobex_041 = sLine

    End Function
    Public Function WriteValrobex_042_36(ByRef oPayment As Payment) As String
        Dim sLine As String
        Dim nAmount As Double
        Dim sTmp As String

        sLine = "042"
        sLine = sLine & "36 "
        ' The transferred amount is written, followed by the literal "NOK" and then the transfer
        ' currency.
        sLine = sLine & PadRight(ConvertFromAmountToString(oPayment.MON_TransferredAmount, "", ","), 18, " ")
        sLine = sLine & "NOK"

        sLine = sLine & oPayment.MON_TransferCurrency

        ' Math.Round uses banker's rounding by default, so a fifth decimal of exactly 5 rounds to
        ' the even fourth digit.
        nAmount = CalculateCurrencyUnits(oPayment.MON_AccountExchRate, oPayment.MON_TransferCurrency, 1, 1)
        nAmount = System.Math.Round(nAmount, 4)
        ' Str always uses a period and adds a leading space for non-negative numbers. Trim removes
        ' the space and Replace turns the period into a comma, so 8.12345 becomes 8.1234 after
        ' rounding and is written as "8,1234".
        sTmp = Trim(Str(nAmount))
        sTmp = Replace(sTmp, ".", ",")
        sLine = sLine & PadRight(sTmp, 12, " ")

        sLine = sLine & oPayment.MON_TransferCurrency

        sLine = sLine & Space(11) ' TotalDiscountOrco

        WriteValrobex_042_36 = sLine

    End Function
    Private Function WriteValrobex_CREMUL_042_98(ByRef oPayment As Payment) As String
        Dim sLine As String
        Dim nAmount As Double
        Dim sTmp As String

        sLine = "042"
        sLine = sLine & "98 "
        sLine = sLine & PadRight(ConvertFromAmountToString(oPayment.MON_TransferredAmount, "", ","), 18, " ")

        ' Only incoming payments carry currencies and an exchange rate. Other payments get
        ' 3+3+12+3 = 21 spaces, the same width the incoming branch has when both currency codes
        ' are three characters.
        If oPayment.PayType = "I" Then
            sLine = sLine & oPayment.MON_InvoiceCurrency

            sLine = sLine & oPayment.MON_TransferCurrency

            nAmount = CalculateCurrencyUnits(oPayment.MON_AccountExchRate, oPayment.MON_TransferCurrency, 1, 1)
            nAmount = System.Math.Round(nAmount, 4)
            sTmp = Trim(Str(nAmount))
            sTmp = Replace(sTmp, ".", ",")
            sLine = sLine & PadRight(sTmp, 12, " ")

            sLine = sLine & oPayment.MON_TransferCurrency
        Else
            sLine = sLine & Space(3)
            sLine = sLine & Space(3)
            sLine = sLine & Space(12)
            sLine = sLine & Space(3)
        End If
        ' The fixed code "203" comes right before the payment date that ends the line.
        sLine = sLine & "203"

        ' 27.10.2021
        ' Must use DATE_Payment to check also from accounts from Valrobex
        sLine = sLine & oPayment.DATE_Payment

        WriteValrobex_CREMUL_042_98 = sLine

    End Function
    Private Function WriteValrobex_CREMUL_042_119(ByRef oPayment As Payment) As String
        Dim sLine As String
        Dim nAmount As Double
        Dim sTmp As String

        sLine = "042"
        sLine = sLine & "119"
        ' This record carries the originally paid amount and currency instead of the transferred
        ' amount.
        sLine = sLine & PadRight(ConvertFromAmountToString(oPayment.MON_OriginallyPaidAmount, "", ","), 18, " ")
        sLine = sLine & PadRight(oPayment.MON_OriginallyPaidCurrency, 3, " ")

        If Not Len(oPayment.MON_AccountCurrency) = 3 Then
            sLine = sLine & PadRight(oPayment.MON_InvoiceCurrency, 3, " ")
        Else
            sLine = sLine & PadRight(oPayment.MON_InvoiceCurrency, 3, " ")
        End If


        ' Incoming payments use the account exchange rate. All others pass a rate of 1, so the
        ' exchange-rate field is still filled for outgoing payments.
        If oPayment.PayType = "I" Then
            nAmount = CalculateCurrencyUnits(oPayment.MON_AccountExchRate, oPayment.MON_TransferCurrency, 1, 1)
        Else
            nAmount = CalculateCurrencyUnits(1, oPayment.MON_TransferCurrency, 1, 1)
        End If
        nAmount = System.Math.Round(nAmount, 4)
        sTmp = Trim(Str(nAmount))
        sTmp = Replace(sTmp, ".", ",")
        ' The exchange rate is formatted exactly as in WriteValrobex_042_36.
        sLine = sLine & PadRight(sTmp, 12, " ")
        sLine = sLine & PadRight(oPayment.MON_OriginallyPaidCurrency, 3, " ")
        sLine = sLine & "203"

        ' Must use DATE_Payment to allow changes in dates
        sLine = sLine & oPayment.DATE_Payment

        WriteValrobex_CREMUL_042_119 = sLine

    End Function
    Public Function WriteValrobex_042_60(ByRef oPayment As Payment, Optional ByRef nAmountToUse As Double = 0) As String
        Dim sLine As String

        sLine = "042"
        sLine = sLine & "60 "
        ' A zero nAmountToUse, which is also the default when the argument is omitted, means "use
        ' the payment's own amount". For example, passing 0 with MON_AccountAmount 0 and
        ' MON_InvoiceAmount 500 writes 500; passing 750 writes 750 regardless of the payment.
        If IsEqualAmount(nAmountToUse, 0) Then
            ' This is an exact comparison against zero, unlike the IsEqualAmount check above, so
            ' the invoice amount is used only when the account amount is exactly 0.
            If oPayment.MON_AccountAmount <> 0 Then
                sLine = sLine & PadRight(ConvertFromAmountToString(oPayment.MON_AccountAmount, "", ","), 18, " ")
            Else
                sLine = sLine & PadRight(ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", ","), 18, " ")
            End If
        Else
            sLine = sLine & PadRight(ConvertFromAmountToString(nAmountToUse, "", ","), 18, " ")
        End If
        sLine = sLine & Space(3) ' ?
        sLine = sLine & Space(3) ' ?
        sLine = sLine & Space(12)
        sLine = sLine & "NOK" 'Currency
        sLine = sLine & Space(11)

        WriteValrobex_042_60 = sLine

    End Function
    Public Function WriteValrobex_042_98(ByRef oPayment As Payment) As String
        Dim sLine As String

        sLine = "042"
        sLine = sLine & "98 "
        ' Only the invoice amount and invoice currency are filled; the exchange-rate columns stay
        ' blank.
        sLine = sLine & PadRight(ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", ","), 18, " ")
        sLine = sLine & Space(3)
        sLine = sLine & Space(3)
        sLine = sLine & Space(12) ' Exchrate
        ' 15.03.2016
        ' Wrong currency in some EDI-files
        sLine = sLine & oPayment.MON_InvoiceCurrency
        sLine = sLine & Space(11)

        WriteValrobex_042_98 = sLine

    End Function
    Private Function WriteValrobex_043(ByRef oPayment As Payment) As String
        Dim sLine As String
        Dim i, j As Integer

        sLine = "043"
        ' When REF_Bank1 is empty, the line is just the three-character tag with no padding.
        If Not EmptyString(oPayment.REF_Bank1) Then
            sLine = sLine & PadRight(oPayment.REF_Bank1, 35, " ")
        End If

        WriteValrobex_043 = sLine

    End Function
    Public Function WriteValrobex_050(ByRef oPayment As Payment) As String
        Dim sLine As String

        sLine = "050"
        ' When the beneficiary account equals this fixed value, the account field is written blank
        ' and the name is still written.
        If oPayment.E_Account = "00000000019" Then
            sLine = sLine & Space(35)
        Else
            sLine = sLine & PadRight(oPayment.E_Account, 35, " ")
        End If
        sLine = sLine & PadRight(oPayment.E_Name, 35, " ")
        sLine = sLine & Space(35)

        WriteValrobex_050 = sLine

    End Function
    Public Function WriteValrobex_052(ByRef oPayment As Payment) As String
        Dim sLine As String

        sLine = "052"
        ' SWIFT code, branch number and a blank 35-character field are written, with widths 11, 17
        ' and 35.
        sLine = sLine & PadRight(oPayment.BANK_SWIFTCode, 11, " ")
        sLine = sLine & PadRight(oPayment.BANK_BranchNo, 17, " ")
        sLine = sLine & Space(35)

        WriteValrobex_052 = sLine

    End Function
    Public Function WriteValrobex_053(ByRef oPayment As Payment) As String
        Dim sLine As String

        sLine = "053"
        ' The bank name gets a 70-character field, the same width that 060 and 071 use for their
        ' text.
        sLine = sLine & PadRight(oPayment.BANK_Name, 70, " ")

        WriteValrobex_053 = sLine

    End Function
    Private Function WriteValrobex_060(ByRef sE_Name As String) As String
        Dim sLine As String

        sLine = "060"
        ' The whole line, tag included, is padded to 70, so the name has 67 characters of room. In
        ' 071, by contrast, the payload alone is padded to 70.
        sLine = sLine & Trim(sE_Name)
        sLine = PadRight(sLine, 70, " ")

        WriteValrobex_060 = sLine

    End Function
    Private Function WriteValrobex_061(ByRef oPayment As Payment) As String
        Dim sLine As String

        sLine = "061"
        ' At most two of the three address lines are written, taking the first two non-empty ones
        ' in order. For example, Adr1 with Adr3 (no Adr2) gives Adr1+Adr3, and only Adr3 gives
        ' Adr3 alone.
        If Not EmptyString(oPayment.E_Adr1) Then
            sLine = sLine & PadRight(Trim(oPayment.E_Adr1), 35, " ")
            If Not EmptyString(oPayment.E_Adr2) Then
                sLine = sLine & PadRight(Trim(oPayment.E_Adr2), 35, " ")
            ElseIf Not EmptyString(oPayment.E_Adr3) Then
                sLine = sLine & PadRight(Trim(oPayment.E_Adr3), 35, " ")
            End If
        Else
            If Not EmptyString(oPayment.E_Adr2) Then
                sLine = sLine & PadRight(Trim(oPayment.E_Adr2), 35, " ")
                If Not EmptyString(oPayment.E_Adr3) Then
                    sLine = sLine & PadRight(Trim(oPayment.E_Adr3), 35, " ")
                End If
            Else
                If Not EmptyString(oPayment.E_Adr3) Then
                    sLine = sLine & PadRight(Trim(oPayment.E_Adr3), 35, " ")
                End If
            End If
        End If
        ' Padding the whole line to 73 (the tag plus two 35-character fields) gives it the same
        ' length whether zero, one or two address lines were written.
        sLine = PadRight(sLine, 73, " ")

        WriteValrobex_061 = sLine

    End Function
    Private Function WriteValrobex_062(ByRef oPayment As Payment) As String
        Dim sLine As String

        sLine = "062"
        sLine = sLine & PadRight(Trim(oPayment.E_City), 35, " ")
        sLine = sLine & PadRight(Trim(oPayment.E_Zip), 9, " ")
        sLine = sLine & PadRight(Trim(oPayment.E_CountryCode), 3, " ")
        ' The tag plus 35+9+3 already makes 50 when each field is exactly its width. This final
        ' pad only matters if a helper returns a shorter string.
        sLine = PadRight(sLine, 50, " ")

        WriteValrobex_062 = sLine

    End Function
    Private Function WriteValrobex_071(ByRef sString As String) As String
        Dim sLine As String

        sLine = "071"
        sLine = sLine & PadRight(sString, 70, " ")

        WriteValrobex_071 = sLine

    End Function
    Public Function WriteValrobex_072(ByRef oPayment As Payment) As String
        Dim sLine As String
        Dim oInvoice As Invoice

        sLine = "072"
        sLine = sLine & Space(10)
        ' Val returns 0 for non-numeric text, so a payment status of "02" or a non-numeric status
        ' falls through to the invoices. The first invoice with a positive numeric status supplies
        ' the code.
        If Val(oPayment.StatusCode) > 2 Then
            sLine = sLine & oPayment.StatusCode
        Else
            For Each oInvoice In oPayment.Invoices
                If Val(oInvoice.StatusCode) > 0 Then
                    ' If neither the payment nor any invoice qualifies, the line ends after the
                    ' tag and 10 spaces.
                    sLine = sLine & oInvoice.StatusCode
                    Exit For
                End If
            Next
        End If

        WriteValrobex_072 = sLine

    End Function
    Public Function WriteValrobex_073(ByRef oPayment As Payment) As String
        Dim sLine, sStatusCode, sFirstPartOfStatus, sSecondPartOfStatus As String
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bUseInvoice As Boolean
        Dim iPos As Integer


        ' Must find both first and second part of status
        ' Default values:
        sFirstPartOfStatus = ""
        sSecondPartOfStatus = ""
        sStatusCode = ""
        iPos = 0
        ' BBS imports skip the freetext scan, so their second part comes only from StatusText
        ' further down.
        If oPayment.ImportFormat <> BabelFiles.FileType.BBS Then
            ' 05.11.2018
            ' moved from below, must find status with array for Miderel-format
            For Each oInvoice In oPayment.Invoices
                bUseInvoice = False
                ' An invoice qualifies if its status is non-numeric or numeric and positive. Only
                ' the first qualifying invoice's freetexts are joined.
                If Not IsNumeric(oInvoice.StatusCode) Then
                    bUseInvoice = True
                ElseIf Val(oInvoice.StatusCode) > 0 Then
                    bUseInvoice = True
                End If
                If bUseInvoice Then
                    For Each oFreetext In oInvoice.Freetexts
                        sStatusCode = sStatusCode & oFreetext.Text
                    Next
                    ' Statuscode may be returned from BBS in different manners
                    iPos = InStr(sStatusCode, "  ", CompareMethod.Text)
                    If iPos > 0 Then
                        sFirstPartOfStatus = Left(sStatusCode, iPos - 1)
                        sSecondPartOfStatus = Trim(Mid(sStatusCode, iPos + 1))
                    Else
                        sFirstPartOfStatus = ""
                        sSecondPartOfStatus = sStatusCode
                    End If
                    Exit For
                End If
            Next oInvoice
            If EmptyString(sSecondPartOfStatus) Then
                sSecondPartOfStatus = oPayment.StatusText
            End If
        End If

        sLine = "073"
        ' For this output format, a 75-character status block is written only when the payment
        ' status is above 2. One block is written per invoice, each with the same values, and an
        ' empty first part defaults to "99".
        If oPayment.ImportFormat = BabelFiles.FileType.Output_Bergen_Sparebank_Avstemming_Coda Then
            If Val(oPayment.StatusCode) > 2 Then
                For Each oInvoice In oPayment.Invoices
                    If EmptyString(sFirstPartOfStatus) Then
                        sFirstPartOfStatus = "99"
                    End If
                    sLine = sLine & PadRight(sFirstPartOfStatus, 10, " ")
                    sLine = sLine & PadRight(sSecondPartOfStatus, 65, " ")
                Next oInvoice
            End If
        Else

            ' The first part from the freetext scan survives only when no branch below assigns a
            ' new one. That happens when the payment status is numeric and at most 2 and no
            ' invoice matches.
            If IsNumeric(oPayment.StatusCode) Then
                If Val(oPayment.StatusCode) > 2 Then
                    sFirstPartOfStatus = oPayment.StatusCode.Trim
                Else
                    For Each oInvoice In oPayment.Invoices
                        If IsNumeric(oInvoice.StatusCode) Then
                            If Val(oInvoice.StatusCode) > 0 Then
                                sFirstPartOfStatus = oInvoice.StatusCode.Trim
                                Exit For
                            End If
                        Else
                            ' A non-numeric invoice status sets "99" but does not leave the loop.
                            ' A later invoice with a positive numeric status still replaces it.
                            sFirstPartOfStatus = "99"
                        End If
                    Next
                End If
            Else
                sFirstPartOfStatus = "99"
            End If
            If EmptyString(sSecondPartOfStatus) Then
                sSecondPartOfStatus = oPayment.StatusText
            End If

            sLine = sLine & PadRight(sFirstPartOfStatus, 10, " ")
            sLine = sLine & PadRight(sSecondPartOfStatus, 65, " ")
        End If

        WriteValrobex_073 = sLine

    End Function
    Private Function WriteValrobex_080(ByRef oInvoice As Invoice, ByRef sDocumentType As String) As String
        Dim sLine As String
        Dim sTmp As String

        sLine = "080"
        sLine = sLine & Space(35) ' Årsaksnummer
        ' The invoice's Unique_Id fills the second 35-character field; the first stays blank.
        sLine = sLine & PadRight(oInvoice.Unique_Id, 35, " ")
        ' The code field is always "999", whatever the invoice holds, followed by three spaces.
        sLine = sLine & "999" ' Endret 01.03.2018
        sLine = sLine & Space(3)

        WriteValrobex_080 = sLine

    End Function
    Private Function WriteValrobex_083(ByRef oInvoice As Invoice) As String
        Dim sLine As String

        sLine = "083"
        ' The invoice amount is followed by a blank 35-character field, the fixed code "12 " and
        ' three spaces.
        sLine = sLine & PadRight(ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ","), 18, " ")
        sLine = sLine & Space(35) ' Årsaksnummerverdi
        sLine = sLine & "12 "

        sLine = sLine & Space(3)

        WriteValrobex_083 = sLine

    End Function
    Private Function CalculateValrobexBatchAmount(ByRef oBatch As Batch, ByRef oPayment As Payment) As Double
        Dim nSum As Double
        Dim sI_Account As String
        Dim sDate_Payment As String
        Dim sMON_InvoiceCurrency As String
        Dim i As Integer
        Dim iCurrentPaymentIndex As Integer

        iCurrentPaymentIndex = CInt(oPayment.Index)
        ' oPayment is ByRef, so reassigning it here and in the loop changes the caller's variable.
        ' The last line of the function points it back at the starting item.
        oPayment = oBatch.Payments.Item(iCurrentPaymentIndex)
        sI_Account = oPayment.I_Account
        sDate_Payment = oPayment.DATE_Payment
        sMON_InvoiceCurrency = oPayment.MON_InvoiceCurrency
        nSum = 0
        ' Summing starts at the current payment and stops at the first later payment in this batch
        ' whose account, date or invoice currency differs. For example, if payments 3 to 5 share
        ' all three and payment 6 does not, a start at 3 returns the sum of 3, 4 and 5.
        For i = iCurrentPaymentIndex To oBatch.Payments.Count
            oPayment = oBatch.Payments.Item(i)
            ' Under Option Compare Text these comparisons ignore letter case, so "nok" and "NOK"
            ' count as the same currency.
            If oPayment.I_Account <> sI_Account Or oPayment.DATE_Payment <> sDate_Payment Or oPayment.MON_InvoiceCurrency <> sMON_InvoiceCurrency Then
                Exit For
            End If
            nSum = nSum + oPayment.MON_InvoiceAmount
        Next i
        oPayment = oBatch.Payments.Item(iCurrentPaymentIndex)

        CalculateValrobexBatchAmount = nSum

    End Function
    Private Function CalculateValrobex_BatchAmount(ByRef oBabelFiles As BabelFiles, ByRef oBabelFile As BabelFile, ByRef oBatch As Batch, ByRef oPayment As Payment) As Double
        Dim nSum As Double
        Dim sI_Account As String
        Dim sDate_Payment As String
        Dim sMON_InvoiceCurrency As String
        Dim i As Integer
        Dim iCurrentPaymentIndex, iCurrentBatchIndex, iCurrentBabelFileIndex As Integer
        Dim bStartAdding As Boolean
        Dim bExitFor As Boolean

        iCurrentBabelFileIndex = CInt(oBabelFile.Index)
        iCurrentBatchIndex = CInt(oBatch.Index)
        iCurrentPaymentIndex = CInt(oPayment.Index)
        bStartAdding = False
        sI_Account = oPayment.I_Account
        sDate_Payment = oPayment.DATE_Payment
        sMON_InvoiceCurrency = oPayment.MON_InvoiceCurrency
        nSum = 0
        bExitFor = False
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' Payments before the current position are walked but not counted; adding
                    ' begins once the stored file, batch and payment indexes all match.
                    If oBabelFile.Index = iCurrentBabelFileIndex And oBatch.Index = iCurrentBatchIndex And oPayment.Index = iCurrentPaymentIndex Then
                        bStartAdding = True
                    End If

                    If bStartAdding Then
                        ' A matching payment adds to the sum only if its status is "02" and it is
                        ' not cancelled. Matching payments with another status are skipped but do
                        ' not end the run.
                        If oPayment.I_Account = sI_Account And oPayment.DATE_Payment = sDate_Payment And oPayment.MON_InvoiceCurrency = sMON_InvoiceCurrency Then
                            If oPayment.StatusCode = "02" Then
                                If Not oPayment.Cancel Then
                                    nSum = nSum + oPayment.MON_InvoiceAmount
                                End If
                            End If

                        Else
                            ' The first payment whose account, date or currency differs ends all
                            ' three loops through bExitFor. A run can therefore span batch and
                            ' file boundaries until that happens.
                            bExitFor = True
                            Exit For
                        End If
                    End If
                Next oPayment
                If bExitFor Then
                    Exit For
                End If
            Next oBatch
            If bExitFor Then
                Exit For
            End If
        Next oBabelFile
        ' The For Each loops reuse the caller's ByRef variables. These lines restore them by the
        ' stored indexes so the caller continues from the same file, batch and payment.
        oBabelFile = oBabelFiles.Item((iCurrentBabelFileIndex))
        oBatch = oBabelFile.Batches.Item((iCurrentBatchIndex))
        oPayment = oBatch.Payments.Item((iCurrentPaymentIndex))

        CalculateValrobex_BatchAmount = nSum

    End Function
End Module
