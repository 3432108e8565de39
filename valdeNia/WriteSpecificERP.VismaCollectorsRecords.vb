Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Math
Partial Module WriteSpecificERP
    ''' <summary>
    ''' Builds an "L" line for one invoice of a payment. The amount and sign come from the invoice,
    ''' while the currency and exchange rate come from the payment.
    ''' </summary>
    Private Function WriteVismaCollectors_SupplierRecord(ByVal oPayment As valdeNia.Payment, ByVal oInvoice As valdeNia.Invoice, ByVal oClient As valdeNia.Client, ByVal sFreetext As String, ByVal sSpecial As String, ByVal sDivision As String, ByVal sGLAccount As String, ByVal sVoucherNo As String) As String

        Dim sLine As String
        Dim sTmp As String
        Dim sPayDate As String
        Dim sExRate As String

        sLine = ""

        sLine = "L;"

        ' 5 - ART
        sLine = sLine & " ;"

        ' 6 - KundeNr 
        sTmp = oClient.ClientNo
        sLine = sLine & PadRight(sTmp, 8) & ";"

        ' 7 - MatchKdNr
        If Len(oInvoice.MATCH_ClientNo) = 0 Then
            sLine = sLine & Space(8) & ";"
        Else
            sLine = sLine & PadRight(oInvoice.MATCH_ClientNo, 8) & ";"
        End If

        ' 8 - BilagsType
        sLine = sLine & PadRight(oClient.VoucherType, 10) & ";"

        ' 9 - Bilagsnr
        If EmptyString(sVoucherNo) Then
            ' A non-empty sVoucherNo passed in overrides the payment's own voucher number.
            sLine = sLine & PadRight(oPayment.VoucherNo, 20) & ";"
        Else
            sLine = sLine & PadRight(sVoucherNo, 20) & ";"
        End If

        ' 10 - RegDato - YYYYMMDD
        sPayDate = ""

        ' "19900101" is treated as an unset date. The registration date prefers the value date,
        ' then the payment date, and falls back to today.
        If oPayment.DATE_Value <> "19900101" Then
            sPayDate = oPayment.DATE_Value
        ElseIf oPayment.DATE_Payment <> "19900101" Then
            sPayDate = oPayment.DATE_Payment
        Else
            sPayDate = DateToString(Now())
        End If

        sLine = sLine & sPayDate & ";"

        ' 11 - Valørdato
        sPayDate = ""
        ' The value-date field uses the opposite order: payment date first, then value date, then
        ' today.
        If oPayment.DATE_Payment <> "19900101" Then
            sPayDate = oPayment.DATE_Payment
        ElseIf oPayment.DATE_Value <> "19900101" Then
            sPayDate = oPayment.DATE_Value
        Else
            sPayDate = DateToString(Now())
        End If

        sLine = sLine & sPayDate & ";"

        ' 12 - FakturaKundeNr
        sLine = sLine & PadRight(oInvoice.CustomerNo, 45) & ";"

        ' 13 - FakturaNr
        sLine = sLine & PadRight(oInvoice.InvoiceNo, 25) & ";"

        ' 14 - MatchId
        sLine = sLine & PadLeft(Left(oInvoice.MATCH_ID, Max(0, Len(oInvoice.MATCH_ID) - 3)), 15) & ";"
        ' MATCH_ID is split in two. The last three characters go right-aligned in a 9-wide field,
        ' and everything before them goes right-aligned in a 15-wide field. For example, "123456"
        ' gives "123" and "456". One or two characters are zero-filled to three, as in the
        ' customer record, so "7" gives "007"; an empty ID gives nine spaces.
        If Len(oInvoice.MATCH_ID) > 0 Then
            sLine = sLine & PadLeft(Right("00" & oInvoice.MATCH_ID, 3), 9) & ";"
        Else
            sLine = sLine & Space(9) & ";"
        End If

        ' 15 - ArkivRef 
        sLine = sLine & Space(30) & ";"

        ' 16 - Beløp
        sLine = sLine & PadLeft(Trim(Replace(oInvoice.MON_InvoiceAmount, "-", "")), 23) & ";"

        ' 17 - Kreditt / Debet
        If oInvoice.MON_InvoiceAmount < 0 Then
            ' The amount field holds only the magnitude, and the sign moves here. Negative gives
            ' D, while zero and positive give C. With Option Strict Off the Double becomes text in
            ' the current culture before "-" is stripped, so -150.5 is written as 150.5 with that
            ' culture's decimal mark.
            sLine = sLine & "D;"
        Else
            sLine = sLine & "C;"
        End If

        ' 18 - Valuta
        ' Valuta oppgis etter ISO 4217
        If Len(oPayment.MON_InvoiceCurrency) = 3 Then
            ' The supplier and out-payment records fall back to NOK when the currency code is not
            ' three characters long. Their currency-amount field is always blank.
            sLine = sLine & oPayment.MON_InvoiceCurrency & ";"
        Else
            sLine = sLine & "NOK;"
        End If

        ' 19 - Valutabeløp
        sLine = sLine & Space(23) & ";"

        ' 20 - Eksponeringskurs
        ' A forecast of the exchangerate to be used when converting the invoice in foreign 
        ' currency into native currency. The format for the forecast is given in the column, 
        'OriginalForecastFormat. 
        sExRate = Replace(Trim(Str(oPayment.MON_LocalExchRate)), ",", ".")
        If InStr(1, sExRate, ".") > 0 Then
            ' Str always writes a period as the decimal mark and puts a leading space before
            ' positive values, which Trim removes. The part from the period on is padded with
            ' zeros to nine characters, which gives eight decimals. For example, 9.5 becomes
            ' "9.50000000", and a whole rate of 10 becomes "10.00000000" in the Else branch.
            sExRate = Left(sExRate, InStr(1, sExRate, ".") - 1) & PadRight(Mid(sExRate, InStr(1, sExRate, ".")), 9, "0")
        Else
            sExRate = sExRate & ".00000000"
        End If

        ' 21 - Valutakilde
        'Enter the exchange rate used for the actual currency transaction. The format for the 
        '   exchange rate is given in the column, CurrencyRateFormat (9). 
        'Note that it is mandatory to informtheexchanegrate if the currency amount and 
        '   orig rate is used and the currency is not the native currency. 
        'This also applies to a payment that is to be settled against an open invoice or an open account.
        sLine = sLine & PadRight(sExRate, 15) & ";"

        '22 - Land kilde
        ' OBS. Ikke i bruk
        sLine = sLine & Space(3) & ";"

        ' 23 - BetalerNavn 
        sLine = sLine & PadRight(Replace(Replace(oPayment.E_Name, ";", ""), Chr(157), ""), 35) & ";"

        ' 24 - Fritekst 
        sLine = sLine & PadRight(Replace(Replace(sFreetext, ";", ""), Chr(157), ""), 80) & ";"

        ' 25 - TellerNumre
        sLine = sLine & Space(50)

        ' Fields are separated by ";" and the last field has no trailing separator. The payer name
        ' and free text have ";" removed so they cannot split a field, and Chr(157) is removed as
        ' well.
        WriteVismaCollectors_SupplierRecord = sLine

    End Function
    ''' <summary>
    ''' Builds an "X" or "K" line from values passed in rather than from an invoice object. The
    ''' customer-number and payer-name columns are always blank.
    ''' </summary>
    Private Function WriteVismaCollectors_CustomerRecord(ByVal oPayment As valdeNia.Payment, ByVal eMatchType As BabelFiles.MatchType, ByVal oClient As valdeNia.Client, ByVal sMatchClientNo As String, ByVal sCustomerNo As String, ByVal sInvoiceNo As String, ByVal sMATCH_ID As String, ByVal nAmount As Double, ByVal nInvoiceAmount As Double, ByVal sCurrency As String, ByVal sFreetext As String) As String

        Dim sLine As String
        Dim sPayDate As String
        Dim sExRate As String

        sLine = ""

        If eMatchType = BabelFiles.MatchType.MatchedOnCustomer Then
            ' "X" marks a match on customer only, and every other match type gives "K". With a
            ' customer match, the invoice number and MatchId are left blank below.
            sLine = "X;"
        Else
            sLine = "K;"
        End If

        ' 5 - ART
        sLine = sLine & " ;"

        ' 6 - KundeNr , kan være tom
        sLine = sLine & Space(8) & ";"

        ' 7 - MatchKdNr
        ' -------------
        If Len(sMatchClientNo) = 0 Then
            sLine = sLine & Space(8) & ";"
        Else
            sLine = sLine & PadRight(sMatchClientNo, 8) & ";"
        End If

        ' 8 - BilagsType
        sLine = sLine & PadRight(oClient.VoucherType, 10) & ";"

        ' 9 - Bilagsnr
        sLine = sLine & PadRight(oPayment.VoucherNo, 20) & ";"

        ' 10 - RegDato - YYYYMMDD
        sPayDate = ""

        If oPayment.DATE_Value <> "19900101" Then
            sPayDate = oPayment.DATE_Value
        ElseIf oPayment.DATE_Payment <> "19900101" Then
            sPayDate = oPayment.DATE_Payment
        Else
            sPayDate = DateToString(Now())
        End If

        sLine = sLine & sPayDate & ";"

        ' 11 - Valørdato
        sPayDate = ""
        If oPayment.DATE_Payment <> "19900101" Then
            sPayDate = oPayment.DATE_Payment
        ElseIf oPayment.DATE_Value <> "19900101" Then
            sPayDate = oPayment.DATE_Value
        Else
            sPayDate = DateToString(Now())
        End If

        sLine = sLine & sPayDate & ";"

        ' 12 - FakturaKundeNr
        sLine = sLine & PadRight(sCustomerNo, 45) & ";"

        ' 13 - FakturaNr
        If eMatchType = BabelFiles.MatchType.MatchedOnCustomer Then
            sLine = sLine & Space(25) & ";"
        Else
            sLine = sLine & PadRight(sInvoiceNo, 25) & ";"
        End If

        ' 14 - MatchId
        If eMatchType = BabelFiles.MatchType.MatchedOnCustomer Then
            sLine = sLine & Space(15) & ";"
            sLine = sLine & Space(9) & ";"
        Else
            ' An ID of three characters or fewer leaves the first field blank and goes zero-filled
            ' to three digits in the second field, so "7" becomes "007" and "42" becomes "042". An
            ' empty ID stays empty and yields nine spaces.
            If sMATCH_ID.Length > 3 Then
                sLine = sLine & PadLeft(Left(sMATCH_ID, Len(sMATCH_ID) - 3), 15) & ";"
                sLine = sLine & PadLeft(Right(sMATCH_ID, 3), 9) & ";"
            Else
                sLine = sLine & Space(15) & ";"
                If sMATCH_ID.Length = 1 Then
                    sMATCH_ID = "00" & sMATCH_ID
                ElseIf sMATCH_ID.Length = 2 Then
                    sMATCH_ID = "0" & sMATCH_ID
                End If
                sLine = sLine & PadLeft(sMATCH_ID, 9) & ";"
            End If
        End If

        ' 15 - ArkivRef 
        If oPayment.MATCH_Matched = BabelFiles.MatchStatus.NotMatched Then
            ' ArkivRef carries Unique_ERPID, right-aligned, only for payments that are not
            ' matched. Otherwise it is blank.
            sLine = sLine & PadLeft(oPayment.Unique_ERPID, 30) & ";"
        Else
            sLine = sLine & Space(30) & ";"
        End If

        ' 16 - Beløp
        sLine = sLine & PadLeft(Trim(Replace(nAmount, "-", "")), 23) & ";"

        ' 17 - Kreditt / Debet
        If nAmount < 0 Then
            sLine = sLine & "D;"
        Else
            sLine = sLine & "C;"
        End If

        ' 18 - Valuta
        ' Valuta oppgis etter ISO 4217
        If Len(sCurrency) = 3 Then
            ' Here a code that is not three characters long leaves both currency and currency
            ' amount blank, because the amount may only be given together with a code.
            sLine = sLine & sCurrency & ";"
            '  19 - Valutabeløp (Lengde 23,2), må oppgis sammen med valutakode.
            sLine = sLine & PadLeft(Trim(Replace(nInvoiceAmount, "-", "")), 23) & ";"
        Else
            ' Valuta og valutabeløp skal være tom, dvs. spaces
            sLine = sLine & "   ;"
            ' 19 - Valutabeløp
            sLine = sLine & Space(23) & ";"
        End If


        ' 20 - Eksponeringskurs
        ' A forecast of the exchangerate to be used when converting the invoice in foreign 
        ' currency into native currency. The format for the forecast is given in the column, 
        'OriginalForecastFormat. 
        sExRate = Replace(Trim(Str(oPayment.MON_LocalExchRate)), ",", ".")
        If InStr(1, sExRate, ".") > 0 Then
            ' This uses the same eight-decimal rate format as the supplier record, so 1.25 is
            ' written as "1.25000000".
            sExRate = Left(sExRate, InStr(1, sExRate, ".") - 1) & PadRight(Mid(sExRate, InStr(1, sExRate, ".")), 9, "0")
        Else
            sExRate = sExRate & ".00000000"
        End If

        ' 21 - Valutakilde
        'Enter the exchange rate used for the actual currency transaction. The format for the 
        '   exchange rate is given in the column, CurrencyRateFormat (9). 
        'Note that it is mandatory to informtheexchanegrate if the currency amount and 
        '   orig rate is used and the currency is not the native currency. 
        'This also applies to a payment that is to be settled against an open invoice or an open account.
        sLine = sLine & PadRight(sExRate, 15) & ";"

        '22 - Land kilde
        'OBS, Må være tom for drift. Ikke i bruk
        sLine = sLine & Space(3) & ";"

        ' 23 - BetalerNavn 
        sLine = sLine & Space(35) & ";"

        ' 24 - Fritekst 
        sLine = sLine & PadRight(Replace(Replace(sFreetext, ";", ""), Chr(157), ""), 80) & ";"

        ' 25 - TellerNumre
        sLine = sLine & Space(50)

        WriteVismaCollectors_CustomerRecord = sLine

    End Function
    ''' <summary>
    ''' Builds an "I" line for an incoming payment, including the currency amount, the batch
    ''' reference and two account fields.
    ''' </summary>
    Private Function WriteVismaCollectors_InPaymentRecord(ByVal oPayment As valdeNia.Payment, ByVal oClient As valdeNia.Client, ByVal sFreetext As String, ByVal sMatchedInvoiceNo As String, ByVal sClientNo As String, ByVal sCustomerNo As String, ByVal nAmount As Double, ByVal sE_Account As String, ByVal nInvoiceAmount As Double, ByVal sCurrency As String, ByVal sBatchRef As String) As String

        Dim sLine As String
        Dim sPayDate As String

        sLine = ""

        sLine = "I;"

        ' 5 - ART
        ' --------
        sLine = sLine & " ;"

        ' 6 - KundeNr 
        sLine = sLine & Space(8) & ";"
        ' There are two 8-wide fields. The customer-number column is left blank, and the client
        ' number goes into the next column, the one that holds MatchKdNr in the supplier and
        ' customer records.
        sLine = sLine & PadRight(sClientNo, 8) & ";"

        ' 7 - BilagsType
        sLine = sLine & PadRight(oClient.VoucherType, 10) & ";"

        ' 8 - Bilagsnr
        sLine = sLine & PadRight(oPayment.VoucherNo, 20) & ";"

        ' 9 - RegDato - YYYYMMDD
        ' ----------------------

        sPayDate = ""

        If oPayment.DATE_Value <> "19900101" Then
            sPayDate = oPayment.DATE_Value
        ElseIf oPayment.DATE_Payment <> "19900101" Then
            sPayDate = oPayment.DATE_Payment
        Else
            sPayDate = DateToString(Now())
        End If

        sLine = sLine & sPayDate & ";"

        ' 10 - Valørdato
        sPayDate = ""
        If oPayment.DATE_Payment <> "19900101" Then
            sPayDate = oPayment.DATE_Payment
        ElseIf oPayment.DATE_Value <> "19900101" Then
            sPayDate = oPayment.DATE_Value
        Else
            sPayDate = DateToString(Now())
        End If

        sLine = sLine & sPayDate & ";"

        ' 11 - FakturaKundeNr Customer no - bruker vår navn på kundeNo
        sLine = sLine & PadRight(sCustomerNo, 45) & ";"

        '12 - FakturaNr    
        sLine = sLine & Space(25) & ";"

        '13 - MatchId
        If Not EmptyString(sMatchedInvoiceNo) Then
            ' The matched invoice number is split the same way as MATCH_ID in the customer record,
            ' with the same zero-fill for one or two characters.
            If sMatchedInvoiceNo.Length > 3 Then
                sLine = sLine & PadLeft(Left(sMatchedInvoiceNo, Len(sMatchedInvoiceNo) - 3), 15) & ";"
                sLine = sLine & PadLeft(Right(sMatchedInvoiceNo, 3), 9) & ";"
            Else
                sLine = sLine & Space(15) & ";"
                If sMatchedInvoiceNo.Length = 1 Then
                    sMatchedInvoiceNo = "00" & sMatchedInvoiceNo
                ElseIf sMatchedInvoiceNo.Length = 2 Then
                    sMatchedInvoiceNo = "0" & sMatchedInvoiceNo
                End If
                sLine = sLine & PadLeft(sMatchedInvoiceNo, 9) & ";"

            End If
        Else
            sLine = sLine & Space(15) & ";"
            sLine = sLine & Space(9) & ";"
        End If

        '14 - ArkivRef (ID-nummer i BANK1-kandidattabell_ eller Batch ref.
        If Not EmptyString(sBatchRef) Then
            ' The batch reference is left-aligned in ArkivRef, unlike the right-aligned
            ' Unique_ERPID in the customer record.
            sLine = sLine & PadRight(sBatchRef, 30) & ";"
        Else
            sLine = sLine & Space(30) & ";"
        End If

        ' 16 - Beløp
        sLine = sLine & PadLeft(Trim(Replace(nAmount, "-", "")), 23) & ";"

        ' 17 - Kreditt / Debet
        If nAmount < 0 Then
            sLine = sLine & "D;"
        Else
            sLine = sLine & "C;"
        End If

        ' 18 - Valuta
        ' Valuta oppgis etter ISO 4217
        If sCurrency.Length = 3 Then
            sLine = sLine & sCurrency & ";"
            '  19 - Valutabeløp (Lengde 23,2), må oppgis sammen med valutakode.
            sLine = sLine & PadLeft(Trim(Replace(nInvoiceAmount, "-", "")), 23) & ";"
        Else
            ' Valuta og valutabeløp skal være tom, dvs. spaces
            sLine = sLine & "   ;"
            ' 19 - Valutabeløp
            sLine = sLine & Space(23) & ";"
        End If

        Dim sExRate As String
        sExRate = Replace(Trim(Str(oPayment.MON_LocalExchRate)), ",", ".")

        If InStr(1, sExRate, ".") > 0 Then
            ' This uses the same eight-decimal rate format as the other record types.
            sExRate = Left(sExRate, InStr(1, sExRate, ".") - 1) & PadRight(Mid(sExRate, InStr(1, sExRate, ".")), 9, "0")
        Else
            sExRate = sExRate & ".00000000"
        End If

        ' 21 - Valutakilde
        sLine = sLine & PadRight(sExRate, 15) & ";"

        '22 - Landkilde (For å illustrere kildetranskasjon) - 
        'OBS, Må være tom for drift
        sLine = sLine & Space(3) & ";"

        ' 23 - BetalerNavn 
        sLine = sLine & PadRight(Replace(Replace(oPayment.E_Name, ";", ""), Chr(157), ""), 35) & ";"

        ' 24 - Fritekst 
        sLine = sLine & PadRight(Replace(Replace(sFreetext, ";", ""), Chr(157), ""), 80) & ";"

        ' 25 - TellerNumre 
        If Len(sE_Account) = 11 And String.Compare(Mid(sE_Account, 5, 1), "9") <> 0 Then 'Visma don't like BBAN's with 9 at the 5th place
            ' The counter-account is written only when it is an 11-character number whose fifth
            ' character is not "9". Anything else gives 50 spaces.
            sLine = sLine & PadRight(sE_Account, 50) & ";"
        Else
            sLine = sLine & Space(50) & ";"
        End If

        ' In-payment lines carry a second 50-wide account field after TellerNumre, filled from
        ' I_Account when present. This makes these lines one field longer than the other record
        ' types.
        If EmptyString(oPayment.I_Account) = True Then
            sLine = sLine & Space(50)
        Else
            sLine = sLine & PadRight(oPayment.I_Account, 50)
        End If

        WriteVismaCollectors_InPaymentRecord = sLine

    End Function
    ''' <summary>
    ''' Builds an outgoing-payment line, which also starts with "I;". Its ArkivRef, currency amount
    ''' and TellerNumre are always blank.
    ''' </summary>
    Private Function WriteVismaCollectors_OutPaymentRecord(ByVal oPayment As valdeNia.Payment, ByVal oClient As valdeNia.Client, ByVal sFreetext As String, ByVal sMatchedInvoiceNo As String, ByVal sClientNo As String, ByVal sCustomerNo As String, ByVal nAmount As Double) As String

        Dim sLine As String
        Dim sPayDate As String

        sLine = ""

        sLine = "I;"

        ' 5 - ART
        ' --------
        sLine = sLine & " ;"

        ' 6 - KundeNr 
        sLine = sLine & Space(8) & ";"
        ' As in the in-payment record, the customer-number column is blank and the client number
        ' takes the following column.
        sLine = sLine & PadRight(sClientNo, 8) & ";"

        ' 7 - BilagsType
        sLine = sLine & PadRight(oClient.VoucherType, 10) & ";"

        ' 8 - Bilagsnr
        sLine = sLine & PadRight(oPayment.VoucherNo, 20) & ";"

        ' 9 - RegDato - YYYYMMDD
        sPayDate = ""

        If oPayment.DATE_Value <> "19900101" Then
            sPayDate = oPayment.DATE_Value
        ElseIf oPayment.DATE_Payment <> "19900101" Then
            sPayDate = oPayment.DATE_Payment
        Else
            sPayDate = DateToString(Now())
        End If

        sLine = sLine & sPayDate & ";"

        ' 10 - Valørdato
        sPayDate = ""
        If oPayment.DATE_Payment <> "19900101" Then
            sPayDate = oPayment.DATE_Payment
        ElseIf oPayment.DATE_Value <> "19900101" Then
            sPayDate = oPayment.DATE_Value
        Else
            sPayDate = DateToString(Now())
        End If

        sLine = sLine & sPayDate & ";"

        ' 11 - FakturaKundeNr 
        sLine = sLine & PadRight(sCustomerNo, 45) & ";"

        '12 - FakturaNr    
        sLine = sLine & Space(25) & ";"

        '13 - MatchId
        If Not EmptyString(sMatchedInvoiceNo) Then

            sLine = sLine & PadLeft(Left(sMatchedInvoiceNo, Max(0, Len(sMatchedInvoiceNo) - 3)), 15) & ";"
            sLine = sLine & PadLeft(Right("00" & sMatchedInvoiceNo, 3), 9) & ";"
        Else
            sLine = sLine & Space(15) & ";"
            sLine = sLine & Space(9) & ";"
        End If

        '14 - ArkivRef (ID-nummer i BANK1-kandidattabell_ eller Batch ref.
        sLine = sLine & Space(30) & ";"

        ' 15 - Beløp
        sLine = sLine & PadLeft(Trim(Replace(nAmount, "-", "")), 23) & ";"

        ' 16 - Kreditt / Debet
        If nAmount < 0 Then
            sLine = sLine & "D;"
        Else
            sLine = sLine & "C;"
        End If

        ' 18 - Valuta
        ' Valuta oppgis etter ISO 4217

        If Len(oPayment.MON_InvoiceCurrency) = 3 Then
            sLine = sLine & oPayment.MON_InvoiceCurrency & ";"
        Else
            sLine = sLine & "NOK;"
        End If

        '18 - Valutabeløp
        sLine = sLine & Space(23) & ";"

        Dim sExRate As String
        sExRate = Replace(Trim(Str(oPayment.MON_LocalExchRate)), ",", ".")
        If InStr(1, sExRate, ".") > 0 Then
            ' This uses the same eight-decimal rate format as the other record types.
            sExRate = Left(sExRate, InStr(1, sExRate, ".") - 1) & PadRight(Mid(sExRate, InStr(1, sExRate, ".")), 9, "0")
        Else
            sExRate = sExRate & ".00000000"
        End If

        ' 19 - Valutakilde
        sLine = sLine & PadRight(sExRate, 15) & ";"

        '20 - Landkilde (For å illustrere kildetranskasjon) - IKKE I BRUK

        sLine = sLine & Space(3) & ";"

        ' 21 - BetalerNavn Kundenummer i mottakende selskap
        sLine = sLine & PadRight(Replace(Replace(oPayment.E_Name, ";", ""), Chr(157), ""), 35) & ";"

        ' 22 - Fritekst
        sLine = sLine & PadRight(Replace(Replace(sFreetext, ";", Nothing), Chr(157), Nothing), 80) & ";"

        ' 23 - TellerNumre 
        sLine = sLine & Space(50)

        WriteVismaCollectors_OutPaymentRecord = sLine

    End Function

End Module
