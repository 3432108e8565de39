Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

Partial Module WriteSpecificERP

    ''' <summary>
    ''' Builds one general-ledger line. MATCH_ID holds up to six semicolon-separated account
    ''' dimensions. The amount is written with its sign reversed, so 250 becomes -250. The
    ''' HANDS/ADVANIA layout dates the line by the value date, while the other layout uses the
    ''' payment date.
    ''' </summary>
    Private Function WriteAxapta_ColumbusIT_GLRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sQ4Text As String, ByRef sFreetext As String, ByRef nVoucherNo As Double, ByRef sVoucherSerial As String, ByRef sVoucherType As String, ByRef sSupplier As String) As String
        Dim sLine As String = ""
        Dim iPos As Short

        ' With Option Compare Text this supplier test is case-insensitive. ADVANIA lines leave out
        ' fields 4 to 8 entirely, so every later field sits five columns earlier than for HANDS.
        If sSupplier = "HANDS" Or sSupplier = "ADVANIA" Then

            'Field 1 - Datatype
            sLine = "F;"

            'Field 2 - VoucherNumber
            sLine = sLine & Trim(Str(nVoucherNo)) & ";"

            'Field 3 - Main account number
            sLine = sLine & Trim(xDelim(oInvoice.MATCH_ID, ";", 1)) & ";"

            ' 08.03.2019 - disabled for Advania
            If sSupplier <> "ADVANIA" Then
                'Field 4 - CostUnitResponsibilityArea
                sLine = sLine & Trim(xDelim(oInvoice.MATCH_ID, ";", 2)) & ";"

                'Field 5 - CostObject-CostObjectNumber
                sLine = sLine & Trim(xDelim(oInvoice.MATCH_ID, ";", 3)) & ";"

                'Field 6 - CostObject-CostObjectSubNumber
                sLine = sLine & Trim(xDelim(oInvoice.MATCH_ID, ";", 4)) & ";"

                'Field 7 - LedgerDimensionSegmentNo
                sLine = sLine & Trim(xDelim(oInvoice.MATCH_ID, ";", 5)) & ";"

                'Field 8 - LedgerDimensionSegmentSubNo
                sLine = sLine & Trim(xDelim(oInvoice.MATCH_ID, ";", 6)) & ";"
            End If

            'Field 9 - Date
            sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Value), "DDMMYYYY") & ";"

            'Field 10 - Currency code
            sLine = sLine & ";" ' Not in use

            'Field 11 - AmountInCurrency
            sLine = sLine & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount * -1, , ".") & ";"

            ' An empty invoice currency is written as NOK, so the currency column is never left
            ' blank.
            If Not EmptyString(oPayment.MON_InvoiceCurrency) Then
                sLine = sLine & oPayment.MON_InvoiceCurrency & ";"
            Else
                sLine = sLine & "NOK;"
            End If

            'Field 12 - Exchangerate
            sLine = sLine & "100;"

            'Field 13 - Cash discount code
            sLine = sLine & ";" 'Cash discount percent

            'Field 14 - Text
            If Not EmptyString(sQ4Text) Then sFreetext = sQ4Text & " - " & sFreetext
            ' The caller's sFreetext is changed, because it is passed ByRef and the Q4 text was
            ' prefixed above. The text is cut to 70 characters, and this variant ends the line
            ' without a trailing semicolon.
            sLine = sLine & Left(sFreetext, 70)
        Else

            'Field 1 - VoucherNumber
            sLine = sLine & Trim(Str(nVoucherNo)) & ";"

            'Field 2 - Account
            'Skal inneholde saksnummer.
            'Inneholder perioden : BD06-804
            iPos = InStr(1, oInvoice.MATCH_ID, "-", CompareMethod.Text)
            ' The account keeps the hyphen itself. For example, "BD06-804" gives account "BD06-"
            ' and suffix "804". Without a hyphen the whole MATCH_ID is the account and the suffix
            ' is blank.
            If iPos > 0 Then
                'Skal delena i Account og Suffix
                'Account

                sLine = sLine & Left(oInvoice.MATCH_ID, iPos) & ";"

                'Suffix
                sLine = sLine & Trim(Mid(oInvoice.MATCH_ID, iPos + 1)) & ";"
            Else
                'Account
                sLine = sLine & oInvoice.MATCH_ID & ";"

                'Suffix
                sLine = sLine & ";" 'Blank
            End If

            'Field 3 - CostUnitResponsibilityArea
            sLine = sLine & ";" 'Blank

            'Field 4 - CostObject-CostObjectNumber
            sLine = sLine & ";"

            'Field 5 - CostObject-CostObjectSubNumber
            sLine = sLine & ";"

            'Field 6 - Date
            sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Payment), "DDMMYYYY") & ";"

            'Field 7 - Currency code
            sLine = sLine & ";" 'Not used

            'Field 8 - AmountInCurrency
            sLine = sLine & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount * -1, , ".") & ";"

            If Not EmptyString(oPayment.MON_InvoiceCurrency) Then
                sLine = sLine & oPayment.MON_InvoiceCurrency & ";"
            Else
                sLine = sLine & "NOK;"
            End If

            'Field 9 - Cash discount code
            sLine = sLine & ";"

            'Field 10 - Text
            If Not EmptyString(sQ4Text) Then sFreetext = sQ4Text & " - " & sFreetext
            ' sFreetext is passed ByRef, so the caller also sees the Q4 prefix added above. Only
            ' the first 70 characters are written.
            sLine = sLine & Left(sFreetext, 70) & ";"

            'Field 11 - Direction Credit/DEbet
            sLine = sLine & "F"
        End If

        WriteAxapta_ColumbusIT_GLRecord = sLine

    End Function
    ''' <summary>
    ''' Builds one customer line. In the HANDS/ADVANIA layout the free text and the Q4 text go into
    ''' separate columns, each cut to 70 characters. In the other layout the Q4 text is used as the
    ''' account.
    ''' </summary>
    Private Function WriteAxapta_ColumbusIT_CustomerRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sQ4Text As String, ByRef sFreetext As String, ByRef nVoucherNo As Double, ByRef sVoucherSerial As String, ByRef sVoucherType As String, ByRef sSupplier As String) As String

        Dim sLine As String = ""

        Dim sMyInvoiceNo As String
        Dim sMyInvoiceSuf As String

        ' The customer number becomes the main account here. Dimensions 4 to 8 come from MyField,
        ' split on semicolons, and not from MATCH_ID.
        If sSupplier = "HANDS" Or sSupplier = "ADVANIA" Then
            If InStr(oInvoice.CustomerNo, "-") > 0 Then
                sMyInvoiceNo = xDelim(oInvoice.CustomerNo, "-", 1)
                sMyInvoiceSuf = oInvoice.CustomerNo
            Else
                sMyInvoiceNo = oInvoice.CustomerNo
                sMyInvoiceSuf = ""
            End If

            ' Customer and not-matched lines start with "K", and general-ledger lines start with
            ' "F".
            sLine = "K;"

            'Field 2 - VoucherNumber
            sLine = sLine & Trim(Str(nVoucherNo)) & ";"

            'Field 3 - Main account number
            sLine = sLine & Trim(xDelim(oInvoice.CustomerNo, ";", 1)) & ";"

            ' 08.03.2019 - disabled for Advania
            If sSupplier <> "ADVANIA" Then
                'Field 4 - CostUnitResponsibilityArea
                sLine = sLine & xDelim(oInvoice.MyField, ";", 1) & ";"

                'Field 5 - CostObject-CostObjectNumber
                sLine = sLine & xDelim(oInvoice.MyField, ";", 2) & ";"

                'Field 6 - CostObject-CostObjectSubNumber
                sLine = sLine & xDelim(oInvoice.MyField, ";", 3) & ";"

                'Field 7 - LedgerDimensionSegmentNo
                sLine = sLine & xDelim(oInvoice.MyField, ";", 4) & ";"

                'Field 8 - LedgerDimensionSegmentSubNo
                sLine = sLine & xDelim(oInvoice.MyField, ";", 5) & ";"
            End If

            'Field 9 - Date
            sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Payment), "DDMMYYYY") & ";"

            'Field 10 - Currency code
            sLine = sLine & ";"

            'Field 11 - AmountInCurrency
            sLine = sLine & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount * -1, , ".") & ";"

            If Not EmptyString(oPayment.MON_InvoiceCurrency) Then
                sLine = sLine & oPayment.MON_InvoiceCurrency & ";"
            Else
                sLine = sLine & "NOK;"
            End If

            ' The rate is 100 when the invoice currency is NOK or empty (written as NOK). Otherwise it is the
            ' account amount divided by the originally paid amount, e.g. 1050 / 100 gives 10.5.
            ' When the paid and account currencies are equal it is written as 0.
            If oPayment.MON_InvoiceCurrency = "NOK" Or EmptyString(oPayment.MON_InvoiceCurrency) Then
                sLine = sLine & "100;"
            Else
                If oPayment.MON_OriginallyPaidCurrency <> oPayment.MON_AccountCurrency Then
                    sLine = sLine & ConvertFromAmountToString(oPayment.MON_AccountAmount / oPayment.MON_OriginallyPaidAmount, , ".") & ";"
                Else
                    sLine = sLine & "0;"
                End If
            End If

            'Field 12 - Cash disc code
            sLine = sLine & ";"

            'Field 13 - text
            sLine = sLine & Left(sFreetext, 70) & ";"

            'Field 14 - text
            sLine = sLine & Left(sQ4Text, 70) & ";"
        Else

            'Field 1 - VoucherNumber
            sLine = sLine & Trim(Str(nVoucherNo)) & ";"

            'Field 2 - Account
            sLine = sLine & Left(sQ4Text, 70) & ";"

            'Field 3 - Customer
            sLine = sLine & oInvoice.CustomerNo & ";"

            'Field 4 - Business group
            sLine = sLine & ";"

            'Field 5 - Department no
            sLine = sLine & ";"

            'Field 6 - Task no
            sLine = sLine & ";"

            'Field 7 - Result no
            sLine = sLine & ";"

            'Field 8 - Mainbook no
            sLine = sLine & ";"

            'Field 9 - Facility no
            sLine = sLine & ";"

            'Field 10 - Product no
            sLine = sLine & ";"

            'Field 11 - Debit
            sLine = sLine & ";"

            'Field 12 - credit
            sLine = sLine & ";"

            'Field 13 - Amount
            sLine = sLine & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount * -1, , ".") & ";"

            'Field 14 - Text
            sLine = sLine & Left(sFreetext, 70) & ";"

            'Field 15 - Date 2
            sLine = sLine & ";"

            'Field 16 - Debet/Credit
            sLine = sLine & "K"

        End If

        WriteAxapta_ColumbusIT_CustomerRecord = sLine

    End Function
    ''' <summary>
    ''' Builds the line for a payment that is not matched. The account is taken from
    ''' oaccount.GLResultsAccount when it is set, otherwise from MATCH_ID.
    ''' </summary>
    Private Function WriteAxapta_ColumbusIT_NotMatchedRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sQ4Text As String, ByRef sFreetext As String, ByRef nVoucherNo As Double, ByRef sVoucherSerial As String, ByRef sVoucherType As String, ByRef oaccount As Account, ByRef sSupplier As String) As String

        Dim sLine As String = ""
        Dim sAccountNo As String

        ' A configured GL results account takes precedence over MATCH_ID. Either value may carry
        ' semicolon-separated dimensions.
        If sSupplier = "HANDS" Or sSupplier = "ADVANIA" Then
            If Not EmptyString(oaccount.GLResultsAccount) Then
                sAccountNo = sLine & Trim(oaccount.GLResultsAccount)
            Else
                sAccountNo = oInvoice.MATCH_ID
            End If

            ' This record type is written as a customer "K" line, like matched customer payments.
            sLine = "K;"

            'Field 2 - VoucherNumber
            sLine = sLine & Trim(Str(nVoucherNo)) & ";"

            'Field 3 - MainAccount
            sLine = sLine & Trim(xDelim(sAccountNo, ";", 1)) & ";"

            ' 08.03.2019 - disabled for Advania
            If sSupplier <> "ADVANIA" Then
                'Field 4 - CostUnitResponsibilityArea
                sLine = sLine & Trim(xDelim(sAccountNo, ";", 2)) & ";"

                'Field 5 - CostObject-CostObjectNumber
                sLine = sLine & Trim(xDelim(sAccountNo, ";", 3)) & ";"

                'Field 6 - CostObject-CostObjectSubNumber
                sLine = sLine & Trim(xDelim(sAccountNo, ";", 1)) & "-" & Trim(xDelim(sAccountNo, ";", 4)) & ";"

                'Field 7 - LedgerDimensionSegmentNo
                sLine = sLine & Trim(xDelim(sAccountNo, ";", 5)) & ";"

                'Field 8 - LedgerDimensionSegmentSubNo
                sLine = sLine & Trim(xDelim(sAccountNo, ";", 6)) & ";"
            End If

            'Field 9 - Date
            sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Payment), "DDMMYYYY") & ";"

            'Field 10 - Currency code
            sLine = sLine & ";" 'Not used

            'Field 11 - AmountInCurrency
            sLine = sLine & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount * -1, , ".") & ";"

            If Not EmptyString(oPayment.MON_InvoiceCurrency) Then
                sLine = sLine & oPayment.MON_InvoiceCurrency & ";"
            Else
                sLine = sLine & "NOK;"
            End If

            ' Same rate rule as the customer record. It is 100 for NOK or empty, account amount /
            ' originally paid amount when the currencies differ (1050 / 100 = 10.5), and otherwise
            ' 0.
            If oPayment.MON_InvoiceCurrency = "NOK" Or EmptyString(oPayment.MON_InvoiceCurrency) Then
                sLine = sLine & "100;"
            Else
                If oPayment.MON_OriginallyPaidCurrency <> oPayment.MON_AccountCurrency Then
                    sLine = sLine & ConvertFromAmountToString(oPayment.MON_AccountAmount / oPayment.MON_OriginallyPaidAmount, , ".") & ";"
                Else
                    sLine = sLine & "0;"
                End If
            End If

            'Field 12 - Cash disc code
            sLine = sLine & ";" 'Cash discount percent

            'Field 13 - Text
            sLine = sLine & Left(sFreetext, 70) & ";"

            'Field 14 - Text
            sLine = sLine & Left(sQ4Text, 70) & ";"
        Else

            'Field 1 - VoucherNumber
            sLine = sLine & Trim(Str(nVoucherNo)) & ";"

            'Field 2 - Account
            sLine = sLine & Left(sQ4Text, 70) & ";"

            'Field 3 - Customer
            If Not EmptyString(oaccount.GLResultsAccount) Then
                ' For the other supplier the results account, or otherwise MATCH_ID, goes into the
                ' customer column unsplit.
                sLine = sLine & Trim(oaccount.GLResultsAccount) & ";"
            Else
                sLine = sLine & oInvoice.MATCH_ID & ";"
            End If

            'Field 4 - Business group
            sLine = sLine & ";"

            'Field 5 - Department no
            sLine = sLine & ";"

            'Field 6 - Task no
            sLine = sLine & ";"

            'Field 7 - Result no
            sLine = sLine & ";"

            'Field 8 - Mainbook no
            sLine = sLine & ";"

            'Field 9 - Facility no
            sLine = sLine & ";"

            'Field 10 - Product no
            sLine = sLine & ";"

            'Field 11 - Debit
            sLine = sLine & ";"

            'Field 12 - credit
            sLine = sLine & ";"

            'Field 13 - Amount
            sLine = sLine & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount * -1, , ".") & ";"

            'Field 14 - Text
            sLine = sLine & Left(sFreetext, 70) & ";"

            'Field 15 - Date 2
            sLine = sLine & ";"

            'Field 16 - Debet/Credit
            sLine = sLine & "K"

        End If

        WriteAxapta_ColumbusIT_NotMatchedRecord = sLine

    End Function

End Module
