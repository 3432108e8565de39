Option Compare Text
Option Strict Off
Option Explicit On

Imports vbLog
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module WriteSpecificERP

    ''' <summary>
    ''' Returns one export line for an unmatched invoice: record type U, then fields in fixed order
    ''' separated by semicolons. The amount is negated with a comma decimal, so 150.00 becomes
    ''' -150,00.
    ''' </summary>
    Private Function WriteGarnoto_K90_NotMatchedRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sFreetext As String, ByRef nVoucherNo As Double, ByRef oaccount As Account) As String

        Dim sLine As String = ""

        ' Name, address and city have semicolons swapped for commas so the column positions hold.
        sLine = sLine & "U;" 'Skal være U

        '1. Konto
        sLine = sLine & oPayment.I_Account & ";"

        '2. Motkonto
        If Len(oPayment.E_Account) > 5 Then
            ' Accounts of five characters or fewer, all zeros, or blank are written as an empty
            ' field.
            If oPayment.E_Account <> "00000000000" Then
                If EmptyString(oPayment.E_Account) Then
                    'E_Account is empty
                    sLine = sLine & ";"
                Else
                    'Not empty
                    sLine = sLine & Trim(oPayment.E_Account) & ";"
                End If

            Else
                ' Keeps the column so later fields stay in place.
                sLine = sLine & ";"
            End If
        Else
            sLine = sLine & ";"
        End If

        '3. dato B_transdate
        sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Value), "YYYYMMDD") & ";"
        '4. dato adm.utbetalingsdato
        sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Payment), "YYYYMMDD") & ";"

        '5. beløp
        sLine = sLine & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount * -1, "", ",") & ";"

        '6. Valuta - spesialharkode - inngående og utgående satser
        sLine = sLine & ";"

        '7. Tekst - spesialkode for denne satsen - Kontoens navn
        sLine = sLine & ";"

        '8. Momskode -  (Gir faktura + logistikk) - kontoens momskode
        sLine = sLine & ";"

        '9. Korrigeringskonto - koststed (gir avdeling-prosjekt)
        sLine = sLine & ";"

        '10. navn på motkonto
        sLine = sLine & Replace(Trim(oPayment.E_Name), ";", ",") & ";"

        '11. Adresse
        sLine = sLine & Replace(Trim(oPayment.E_Adr1), ";", ",") & ";"

        '12. Adresse - andrelinje for adressen på motkontoen
        sLine = sLine & Replace(Trim(oPayment.E_Adr2), ";", ",") & ";"

        '13. Postnummer - postnummer på motkonto
        sLine = sLine & Trim(oPayment.E_Zip) & ";"

        '14. Poststed- poststed på motkonto
        sLine = sLine & Replace(Trim(oPayment.E_City), ";", ",") & ";"

        '15. landkode på motkonto
        If oPayment.PayType = "D" Then
            'Norwegian - params =NO
            sLine = sLine & "NO" & ";"
        Else
            'Foreign payment - send country
            sLine = sLine & Trim(oPayment.E_CountryCode) & ";"
        End If

        'Matchreferanse
        sLine = sLine & oInvoice.MATCH_ID & ";"

        '17. OCR-nr / Fakturanr
        sLine = sLine & oPayment.REF_Bank1 & ";"

        '18- Bilagsnr
        sLine = sLine & Trim(Str(nVoucherNo)) & ";"

        '19. Matchfelt  - kreditnotanr eller matchet referanse
        sLine = sLine & Right(Replace(oPayment.MATCH_HowMatched, vbCrLf, " - "), 60) & ";"

        '20. Filinfo;Bygges opp slik: <Produktkode>;<Produktversjon>;<Filversjon>
        sLine = sLine & Left$(sFreetext, 200)

        ' The last field carries no trailing semicolon. The match field keeps only its last 60
        ' characters.
        Return sLine

    End Function

End Module
