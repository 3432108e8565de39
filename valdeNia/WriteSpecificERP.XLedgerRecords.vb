Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Math
Imports VB = Microsoft.VisualBasic
Partial Module WriteSpecificERP

    ''' <summary>
    ''' Builds one general ledger line for a matched invoice. It is posted on the payment date, in
    ''' the invoice currency, and carries both the original amount and the local amount.
    ''' </summary>
    Private Function WriteXLedger_GLRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sFreetext As String, ByRef sSpecial As String, ByRef nMON_AgioAmount As Double) As String
        Dim sLine As String = ""

        sLine = sLine & "PelnoVik" & ";" 'System (Kilden = 3, f.eks.)
        sLine = sLine & "XL_GLRecord" & ";" 'Grupperingsnavn (Batchnavn = Dagsnavn, f.eks.)
        sLine = sLine & Trim(oClient.ClientNo) & ";" 'Bruker-ID? Eller bilagsnr fra Visma? cShortNameERP
        sLine = sLine & "BA" & ";" 'Bilagstype
        ' The same payment date fills the accounting date, the due date and the registered date.
        sLine = sLine & Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "yyyyMMdd") & ";" 'Regnskapsdato (interval fra-til = RegnskapsÅr, f.eks.)
        sLine = sLine & ";" 'Journalnr (Journalnavn = Regnskapsperiode, f.eks.)
        ' The period and year are joined with no separator between them.
        sLine = sLine & oClient.BB_Period & oClient.BB_Year & ";" 'Periodenavn
        sLine = sLine & Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "yyyyMMdd") & ";" 'Forfallsdato
        ' The GL line carries the invoice MATCH_ID here. Customer and unmatched lines put
        ' sGLResultsAccount in this position instead.
        sLine = sLine & oInvoice.MATCH_ID & ";" 'Bilagsnummer (leverandørfakt)
        sLine = sLine & ";" 'Dimensjon navn (dkr = Fakturanr) 
        sLine = sLine & oInvoice.Dim1 & ";" 'Dimensjon verdi (5712 fra SimpleMatched, OCR fra klient3, resten ?)?
        sLine = sLine & oInvoice.Dim2 & ";" 'Dimensjon verdi (5712 fra SimpleMatched, OCR fra klient3, resten ?)?
        sLine = sLine & ";" 'Dimensjon navn (dkr = Fakturanr)
        sLine = sLine & Trim(oPayment.REF_Own) & ";" 'Selskapsnavn
        sLine = sLine & ";"  'sConavneMVA
        sLine = sLine & ";"  'sKontoMVA
        sLine = sLine & ";"  'sNavnMVA
        sLine = sLine & ";"  'sAgioAcc
        sLine = sLine & ";"  'sAgioAccName
        sLine = sLine & ";"  'sDisAgioAcc
        sLine = sLine & ";"  'sDisAgioAccName
        sLine = sLine & ";"  'Kontokurs
        sLine = sLine & Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "yyyyMMdd") & ";" 'datoRegistrert
        sLine = sLine & ";" 'datoMedHensyn4
        sLine = sLine & ";" 'sIBAN - Eller mva-type
        sLine = sLine & ";" 'sBankName  - eller mva-ref
        sLine = sLine & ";"  'sSWIFT
        sLine = sLine & ";"  'sKID 
        ' The text is cut to 255 characters before trimming, so the result can be shorter than
        ' 255.
        sLine = sLine & Left(sFreetext, 255).Trim & ";"  'Friteskt
        sLine = sLine & ";"  'Valutakode
        sLine = sLine & oPayment.MON_InvoiceCurrency & ";"  'Valutakode 
        '16 Debet (KONTANTER)
        ' XNET 10.12.2014 - added next If and the End If
        If oInvoice.MON_InvoiceAmount > 0 Then
            ' Amounts are held in hundredths. They are divided by 100, rounded to 2 decimals, and
            ' any comma decimal separator becomes a dot. The sign is flipped: an invoice amount of
            ' 12345 is written as -123.45, and -12345 is written as 123.45. A zero amount is
            ' written as 0 with no sign.
            sLine = sLine & "-" & Replace(Round(Math.Abs(oInvoice.MON_InvoiceAmount) / 100, 2), ",", ".") & ";"
        Else
            sLine = sLine & Replace(Round(Math.Abs(oInvoice.MON_InvoiceAmount) / 100, 2), ",", ".") & ";"
        End If
        ' Also changed on Debet and Kredit below
        ' 17. Debet i NOK
        If oInvoice.MON_InvoiceAmount > 0 Then
            ' The local amount is the invoice amount times MON_LocalExchRate, with the sign taken
            ' from the invoice amount alone. For example, 10000 at rate 10.5 is written as -1050.
            sLine = sLine & "-" & Replace(Round(Math.Abs(oInvoice.MON_InvoiceAmount * oPayment.MON_LocalExchRate) / 100, 2), ",", ".") & ";"
        Else
            sLine = sLine & Replace(Round(Math.Abs(oInvoice.MON_InvoiceAmount * oPayment.MON_LocalExchRate) / 100, 2), ",", ".") & ";"
        End If
        sLine = sLine & ";" 'Agio (kreditert beløp)
        sLine = sLine & ";"  'VAT
        sLine = sLine & ";"  'Agio valuta
        sLine = sLine & "0" & ";"  'Mva-udim
        ' Fill up with errorhandling, freeText etc
        sLine = sLine & ";;;;;;;;;;;;;;;;;;;;;;;"
        ' Every record ends with "*" directly after the last separator. The field count before it
        ' must match across all record types.
        sLine = sLine & "*"
        Return sLine

    End Function

    ''' <summary>
    ''' Builds the exchange gain or loss line. The account and dimension depend on the sign of
    ''' nMON_AgioAmount.
    ''' </summary>
    Private Function WriteXLedger_AgioRecord(ByRef oPayment As Payment, ByRef nMON_AgioAmount As Double, ByRef oClient As Client, ByRef sSpecial As String, ByRef sAgioAccount As String, ByRef sDisAgioAccount As String, ByRef sAgioDim1 As String, ByRef sDisAgioDim1 As String) As String
        Dim sLine As String = ""

        sLine = sLine & "PelnoVik" & ";" 'System (Kilden = 3, f.eks.)
        sLine = sLine & "XL_GLRecord" & ";" 'Grupperingsnavn (Batchnavn = Dagsnavn, f.eks.)
        sLine = sLine & Trim(oClient.ClientNo) & ";" 'Bruker-ID? Eller bilagsnr fra Visma? cShortNameERP
        sLine = sLine & "BA" & ";" 'Bilagstype
        sLine = sLine & Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "yyyyMMdd") & ";" 'Regnskapsdato (interval fra-til = RegnskapsÅr, f.eks.)
        sLine = sLine & ";" 'Journalnr (Journalnavn = Regnskapsperiode, f.eks.)
        sLine = sLine & oClient.BB_Period & oClient.BB_Year & ";" 'Periodenavn
        sLine = sLine & Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "yyyyMMdd") & ";" 'Forfallsdato
        'sConto AGIO eller DISAGIO
        If nMON_AgioAmount > 0 Then
            ' Agio
            If Not EmptyString(sAgioAccount) Then
                sLine = sLine & sAgioAccount & ";"
            Else
                sLine = sLine & "8060" & ";"
            End If
        Else
            ' Disagio
            If Not EmptyString(sDisAgioAccount) Then
                sLine = sLine & sDisAgioAccount & ";"
            Else
                sLine = sLine & "8160" & ";"
            End If
        End If
        sLine = sLine & ";" 'Dimensjon navn (dkr = Fakturanr)
        'sDimAGIO eller sDimDISAGIO
        If nMON_AgioAmount > 0 Then
            ' Agio
            If Not EmptyString(sAgioDim1) Then
                sLine = sLine & sAgioDim1 & ";"
            Else
                sLine = sLine & "7000" & ";"
            End If
        Else
            ' Disagio
            If Not EmptyString(sDisAgioDim1) Then
                sLine = sLine & sDisAgioDim1 & ";"
            Else
                sLine = sLine & "7000" & ";"
            End If
        End If
        sLine = sLine & ";" 'Dimensjon verdi (5712 fra SimpleMatched, OCR fra klient3, resten ?)
        sLine = sLine & ";" 'Dimensjon navn (dkr = Fakturanr)
        sLine = sLine & Trim(oPayment.REF_Own) & ";" 'Selskapsnavn
        sLine = sLine & ";"  'sConavneMVA
        sLine = sLine & ";"  'sKontoMVA
        sLine = sLine & ";"  'sNavnMVA
        sLine = sLine & ";"  'sAgioAcc
        sLine = sLine & ";"  'sAgioAccName
        sLine = sLine & ";"  'sDisAgioAcc
        sLine = sLine & ";"  'sDisAgioAccName
        sLine = sLine & ";"  'Kontokurs
        sLine = sLine & Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "yyyyMMdd") & ";" 'datoRegistrert
        sLine = sLine & ";" 'datoMedHensyn4
        sLine = sLine & ";" 'sIBAN - Eller mva-type
        sLine = sLine & ";" 'sBankName  - eller mva-ref
        sLine = sLine & ";"  'sSWIFT
        sLine = sLine & ";"  'sKID 

        sLine = sLine & Left("Agio", 255).Trim & ";"  'Friteskt
        sLine = sLine & ";"  'Valutakode
        'Kontrol av valutakode
        If oClient.ClientNo = "3389" Then
            ' GBP
            sLine = sLine & "GBP" & ";"  'Valutakode
        Else
            sLine = sLine & "NOK" & ";"  'Valutakode
        End If

        sLine = sLine & ";" '16 Debet (KONTANTER)
        ' Unlike invoice amounts, the agio amount keeps its own sign, with no Abs and no flip. It
        ' is written in the credit column after an empty debit field.
        sLine = sLine & Replace(Round(nMON_AgioAmount / 100, 2), ",", ".") & ";" '18 Kredit (FORDRINGER)
        sLine = sLine & ";" 'Agio (kreditert beløp)
        sLine = sLine & ";"  'VAT
        sLine = sLine & ";"  'Agio valuta
        sLine = sLine & "0" & ";"  'Mva-udim
        sLine = sLine & ";;;;;;;;;;;;;;;;;;;;;;;"
        sLine = sLine & "*"
        ' Clears the caller's agio amount through ByRef, so the same agio is not written a second
        ' time for this payment. Any code that reads the amount after this call sees 0.
        nMON_AgioAmount = 0
        Return sLine

    End Function

    ''' <summary>
    ''' Builds the customer posting for a matched invoice, using the customer number and name and
    ''' the same amount rules as the GL line.
    ''' </summary>
    Private Function WriteXLedger_CustomerRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sFreetext As String, ByRef sSpecial As String, ByRef sGLResultsAccount As String, ByRef nMON_AgioAmount As Double) As String
        Dim sLine As String = ""

        sLine = sLine & "PelnoVik" & ";" 'System (Kilden = 3, f.eks.)
        sLine = sLine & "XL_CustomerRecord" & ";" 'Grupperingsnavn (Batchnavn = Dagsnavn, f.eks.)
        sLine = sLine & Trim(oClient.ClientNo) & ";" 'Bruker-ID? Eller bilagsnr fra Visma? cShortNameERP
        sLine = sLine & "BA" & ";" 'Bilagstype
        sLine = sLine & Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "yyyyMMdd") & ";" 'Regnskapsdato (interval fra-til = RegnskapsÅr, f.eks.)
        sLine = sLine & ";" 'Journalnr (Journalnavn = Regnskapsperiode, f.eks.)
        sLine = sLine & oClient.BB_Period & oClient.BB_Year & ";" 'Periodenavn
        sLine = sLine & Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "yyyyMMdd") & ";" 'Forfallsdato
        sLine = sLine & sGLResultsAccount & ";" 'Bilagsnummer (leverandørfakt)
        sLine = sLine & ";" 'Dimensjon navn (dkr = Fakturanr)
        sLine = sLine & oInvoice.Dim1 & ";" 'Dimensjon verdi (5712 fra SimpleMatched, OCR fra klient3, resten ?)?
        sLine = sLine & oInvoice.Dim2 & ";" 'Dimensjon verdi (5712 fra SimpleMatched, OCR fra klient3, resten ?)?
        sLine = sLine & ";" 'Dimensjon navn (dkr = Fakturanr)
        sLine = sLine & ";" 'Selskapsnavn
        sLine = sLine & ";"  'sConavneMVA
        sLine = sLine & ";"  'sKontoMVA
        sLine = sLine & ";"  'sNavnMVA
        sLine = sLine & ";"  'sAgioAcc
        sLine = sLine & ";"
        sLine = sLine & ";"
        'CustomerNo
        If oInvoice.CustomerNo = "missing" Then
            oInvoice.CustomerNo = ""
        End If
        sLine = sLine & oInvoice.CustomerNo.Trim & ";" ' sDisAgioAcc
        'Kundenavn
        If Not EmptyString(oInvoice.MATCH_ERPName) Then
            sLine = sLine & Trim(oInvoice.MATCH_ERPName) & ";"
        Else
            sLine = sLine & Trim(oPayment.E_Name) & ";" ' sDisAgioAccName
        End If
        sLine = sLine & Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "yyyyMMdd") & ";" 'datoRegistrert
        sLine = sLine & ";" 'datoMedHensyn4
        sLine = sLine & ";" 'sIBAN - Eller mva-type
        sLine = sLine & ";" 'sBankName  - eller mva-ref
        sLine = sLine & ";"  'sSWIFT
        sLine = sLine & ";"  'sKID 
        sLine = sLine & Left(sFreetext, 255).Trim & ";"  'Friteskt
        sLine = sLine & ";"  'Valutakode
        sLine = sLine & oPayment.MON_InvoiceCurrency & ";"  'Valutakode
        ' XNET 10.12.2014 - added next If and the End If
        ' 17. Debet i NOK
        If oInvoice.MON_InvoiceAmount > 0 Then
            sLine = sLine & "-" & Replace(Round(Math.Abs(oInvoice.MON_InvoiceAmount) / 100, 2), ",", ".") & ";"
        Else
            sLine = sLine & Replace(Round(Math.Abs(oInvoice.MON_InvoiceAmount) / 100, 2), ",", ".") & ";"
        End If
        ' Also changed on Debet and Kredit below
        ' 17. Debet i NOK
        If oInvoice.MON_InvoiceAmount > 0 Then
            sLine = sLine & "-" & Replace(Round(Math.Abs(oInvoice.MON_InvoiceAmount) * oPayment.MON_LocalExchRate / 100, 2), ",", ".") & ";"
        Else
            sLine = sLine & Replace(Round(Math.Abs(oInvoice.MON_InvoiceAmount) * oPayment.MON_LocalExchRate / 100, 2), ",", ".") & ";"
        End If
        sLine = sLine & ";" 'Agio (kreditert beløp)
        sLine = sLine & ";"  'VAT
        sLine = sLine & ";"  'Agio valuta
        sLine = sLine & "0" & ";"  'Mva-udim

        ' In the CYVERIO layout, CustomerNo goes into the twentieth trailing field. The filler is
        ' split so that the total separator count matches the other branch and the columns stay
        ' aligned.
        If sSpecial = "CYVERIO" Then
            ' Different AccountAmount record for Visma.GVI
            sLine = sLine & ";;;;;;;;;;;;;;;;;;;"
            sLine = sLine & oInvoice.CustomerNo & ";"
            sLine = sLine & ";;;"
        Else
            sLine = sLine & ";;;;;;;;;;;;;;;;;;;;;;;"
        End If
        sLine = sLine & "*"
        Return sLine

    End Function

    ''' <summary>
    ''' Builds the posting for a payment with no matched customer, against sGLResultsAccount, with
    ''' the customer marked as unknown.
    ''' </summary>
    Private Function WriteXLedger_NotMatchedRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sFreetext As String, ByRef sSpecial As String, ByRef sGLResultsAccount As String) As String
        Dim sLine As String = ""

        sLine = sLine & "PelnoVik" & ";" 'System (Kilden = 3, f.eks.)
        sLine = sLine & "XL_NotMatchedRecord" & ";" 'Grupperingsnavn (Batchnavn = Dagsnavn, f.eks.)
        sLine = sLine & Trim(oClient.ClientNo) & ";" 'Bruker-ID? Eller bilagsnr fra Visma? cShortNameERP
        sLine = sLine & "BA" & ";" 'Bilagstype
        sLine = sLine & Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "yyyyMMdd") & ";" 'Regnskapsdato (interval fra-til = RegnskapsÅr, f.eks.)
        sLine = sLine & ";" 'Journalnr (Journalnavn = Regnskapsperiode, f.eks.)
        sLine = sLine & oClient.BB_Period & oClient.BB_Year & ";" 'Periodenavn
        sLine = sLine & Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "yyyyMMdd") & ";" 'Forfallsdato
        sLine = sLine & sGLResultsAccount & ";" 'Bilagsnummer (leverandørfakt)
        sLine = sLine & ";" 'Dimensjon navn (dkr = Fakturanr)
        sLine = sLine & oInvoice.Dim1 & ";" 'Dimensjon verdi (5712 fra SimpleMatched, OCR fra klient3, resten ?)?
        sLine = sLine & oInvoice.Dim2 & ";" 'Dimensjon verdi (5712 fra SimpleMatched, OCR fra klient3, resten ?)?
        sLine = sLine & ";" 'Dimensjon navn (dkr = Fakturanr)
        sLine = sLine & ";" 'Selskapsnavn
        sLine = sLine & ";"  'sConavneMVA
        sLine = sLine & ";"  'sKontoMVA
        sLine = sLine & ";"  'sNavnMVA
        sLine = sLine & ";"  'sAgioAcc
        sLine = sLine & ";"
        sLine = sLine & ";"
        ' An unmatched record puts "Ukjent" in the customer number and customer name positions. In
        ' a customer record, those positions carry CustomerNo and the customer name.
        sLine = sLine & "Ukjent" & ";"  'sAgioAccName
        sLine = sLine & "Ukjent" & ";"  'sDisAgioAcc
        sLine = sLine & Format(vb_Utils.StringToDate(oPayment.DATE_Payment), "yyyyMMdd") & ";" 'datoRegistrert
        sLine = sLine & ";" 'datoMedHensyn4
        sLine = sLine & ";" 'sIBAN - Eller mva-type
        sLine = sLine & ";" 'sBankName  - eller mva-ref
        sLine = sLine & ";"  'sSWIFT
        sLine = sLine & ";"  'sKID 
        sLine = sLine & Left(sFreetext, 255).Trim & ";"  'Friteskt
        sLine = sLine & ";"  'Valutakode
        sLine = sLine & oPayment.MON_InvoiceCurrency & ";"  'Valutakode
        '16 Debet (KONTANTER)
        ' XNET 10.12.2014 - added next If and the End If
        ' 17. Debet i NOK
        If oInvoice.MON_InvoiceAmount > 0 Then
            sLine = sLine & "-" & Replace(Round(Math.Abs(oInvoice.MON_InvoiceAmount) / 100, 2), ",", ".") & ";"
        Else
            sLine = sLine & Replace(Round(Math.Abs(oInvoice.MON_InvoiceAmount) / 100, 2), ",", ".") & ";"
        End If
        ' Also changed on Debet and Kredit below
        ' 17. Debet i NOK
        If oInvoice.MON_InvoiceAmount > 0 Then
            sLine = sLine & "-" & Replace(Round(Math.Abs(oInvoice.MON_InvoiceAmount) * oPayment.MON_LocalExchRate / 100, 2), ",", ".") & ";"
        Else
            sLine = sLine & Replace(Round(Math.Abs(oInvoice.MON_InvoiceAmount) * oPayment.MON_LocalExchRate / 100, 2), ",", ".") & ";"
        End If

        sLine = sLine & ";" 'Agio (kreditert beløp)
        sLine = sLine & ";"  'VAT
        sLine = sLine & ";"  'Agio valuta
        sLine = sLine & "0" & ";"  'Mva-udim

        If sSpecial = "CYVERIO" Then
            ' Different AccountAmount record for Visma.GVI
            sLine = sLine & ";;;;;;;;;;;;;;;;;;;"
            sLine = sLine & oInvoice.CustomerNo & ";"
            sLine = sLine & ";;;"
        Else
            sLine = sLine & ";;;;;;;;;;;;;;;;;;;;;;;"
        End If

        ' Fill up with errorhandling, freeText etc
        sLine = sLine & "*"
        Return sLine

    End Function

End Module
