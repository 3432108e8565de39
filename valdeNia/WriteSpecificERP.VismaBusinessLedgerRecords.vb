' Builds one quoted, separator-delimited ledger line per call, in a fixed column order: voucher
' number, the date twice, voucher type, text, two account columns, amount, an optional EVRITOR
' amount, two empty fields, a VAT pair unless NO_TAX, currency, then an optional tail. The field
' separator comes from the module-level sSeparator, and special modes come from sSpecialHandling.
' Both must be set before any function here is called. Each function only returns the line, and
' the caller writes it and chooses the voucher number, type and text. The motpost function builds
' an extra line that carries a total on a fixed side. Option Compare Text makes every `=`, `<>`
' and `InStr` in this file ignore case, so "evritor" or "no_tax" also match.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports Microsoft.VisualBasic.Compatibility
Partial Module WriteSpecificERP
    
    
    ''' <summary>
    ''' Builds a ledger line that posts against the invoice's MATCH_ID. oInvoice.MyField is read
    ''' only in the SOLVETRO tail.
    ''' </summary>
    Private Function WriteVisma_Business_GLRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sFreetext As String, ByRef nVoucherNo As Double, ByRef sVoucherSerial As String, ByRef sVoucherType As String, ByVal sSpecial As String) As String
        Dim sLine As String
        ' Stays 0 unless EVRITOR handling fills it.
        Dim nAccountAmount As Double = 0
        
        sLine = ""

        ' Str puts a leading space before a non-negative number, and Trim removes it: 1234 becomes
        ' " 1234", then "1234".
        sLine = sLine & """" & Trim(Str(nVoucherNo)) & """" & sSeparator

        ' The payment date fills two consecutive date columns in the same YYYYMMDD form.
        sLine = sLine & """" & VB6.Format(StringToDate(oPayment.DATE_Payment), "YYYYMMDD") & """" & sSeparator
        sLine = sLine & """" & VB6.Format(StringToDate(oPayment.DATE_Payment), "YYYYMMDD") & """" & sSeparator
        sLine = sLine & """" & sVoucherType & """" & sSeparator
        ' Free text is cut to its first 50 characters.
        sLine = sLine & """" & Left(sFreetext, 50) & """" & sSeparator
        ' The sign picks the column for MATCH_ID, and the other column is left as an empty quoted
        ' field. A zero amount takes the Else branch, so its ID lands in the second column.
        If oInvoice.MON_InvoiceAmount < 0 Then
            sLine = sLine & """" & oInvoice.MATCH_ID & """" & sSeparator
            sLine = sLine & """""" & sSeparator
        Else
            sLine = sLine & """""" & sSeparator
            sLine = sLine & """" & oInvoice.MATCH_ID & """" & sSeparator
        End If
        ' Only the absolute value is written, because the column choice above carries the sign.
        ' Math.Round to two decimals uses banker's rounding by default. The other record builders
        ' in this file do not round.
        sLine = sLine & """" & ConvertFromAmountToString(System.Math.Round(System.Math.Abs(oInvoice.MON_InvoiceAmount), 2), "", ".") & """" & sSeparator
        ' Only EVRITOR adds this extra amount column, so every later field sits one column further
        ' right. A zero value counts as missing: local amount is used first, then account amount,
        ' then invoice amount.
        If sSpecialHandling = "EVRITOR" Then
            If Not oInvoice.MON_LocalAmount = 0 Then
                nAccountAmount = oInvoice.MON_LocalAmount
            ElseIf Not oInvoice.MON_AccountAmount = 0 Then
                nAccountAmount = oInvoice.MON_AccountAmount
            Else
                nAccountAmount = oInvoice.MON_InvoiceAmount
            End If
            ' The fallback amount is written unrounded. For example, LocalAmount 0 and
            ' AccountAmount -100.5 give 100.5.
            sLine = sLine & """" & ConvertFromAmountToString(System.Math.Abs(nAccountAmount), "", ".") & """" & sSeparator
        End If
        'Skipping the rest of the AP-entries
        'dbUtil/Batchsnr
        sLine = sLine & """""" & sSeparator
        '259-Reg.nr
        sLine = sLine & """""" & sSeparator
        ' With NO_TAX, both VAT columns are left out, so the line is two columns shorter.
        If sSpecialHandling <> "NO_TAX" Then
            ' The VAT code follows the same side as MATCH_ID, with "0" in the other column. An
            ' empty VAT code is written as "0", so -80 with no code gives "0","0".
            If oInvoice.MON_InvoiceAmount < 0 Then
                If EmptyString(oInvoice.MATCH_VATCode) Then
                    sLine = sLine & """0""" & sSeparator
                Else
                    sLine = sLine & """" & oInvoice.MATCH_VATCode & """" & sSeparator
                End If
                'Moms-%
                sLine = sLine & """0""" & sSeparator
            Else
                sLine = sLine & """0""" & sSeparator
                If EmptyString(oInvoice.MATCH_VATCode) Then
                    sLine = sLine & """0""" & sSeparator
                Else
                    sLine = sLine & """" & oInvoice.MATCH_VATCode & """" & sSeparator
                End If
            End If
        End If
        ' Currency closes the line with no trailing separator unless the SOLVETRO tail follows.
        sLine = sLine & """" & oPayment.MON_InvoiceCurrency & """"
        
      
        ' ToUpper fails on a Nothing sSpecial, so callers must pass a string. Without this mode
        ' the line ends at the currency field.
        If sSpecial.ToUpper = "SOLVETRO_INNBETALINGER" Then ' KID-nr
            ' InStr finds the client number anywhere in the joined list. Any substring of it,
            ' including an empty string, also returns a position above 0 and takes this branch.
            If InStr("F14005F14025F14035F14036F14037F14038", oPayment.VB_ClientNo) > 0 Then
                ' The values "1.000000", "0" and "0.000000" count as no reference here. Such a
                ' reference is written as empty quoted fields, and any other value is written
                ' twice.
                If xDelim(oInvoice.MyField, "|", 2, "", "", "") = "1.000000" Or xDelim(oInvoice.MyField, "|", 2, "", "", "") = "0" Or xDelim(oInvoice.MyField, "|", 2, "", "", "") = "0.000000" Then
                    sLine = sLine & sSeparator & """""" & sSeparator
                    sLine = sLine & """"""
                Else
                    sLine = sLine & sSeparator & """" & xDelim(oInvoice.MyField, "|", 2, "", "", "") & """" & sSeparator
                    sLine = sLine & """" & xDelim(oInvoice.MyField, "|", 2, "", "", "") & """"
                End If
                ' Clients in the list get a fixed quoted "47" as the last field.
                sLine = sLine & sSeparator & """" & "47" & """"
            Else
                If xDelim(oInvoice.MyField, "|", 2, "", "", "") = "1.000000" Or xDelim(oInvoice.MyField, "|", 2, "", "", "") = "0" Or xDelim(oInvoice.MyField, "|", 2, "", "", "") = "0.000000" Then
                    sLine = sLine & sSeparator & """""" & sSeparator
                Else
                    sLine = sLine & sSeparator & """" & xDelim(oInvoice.MyField, "|", 2, "", "", "") & """" & sSeparator
                End If
                ' For other clients, the reference value appears at most once, and the rest of the
                ' tail is padded with bare separators.
                sLine = sLine & sSeparator & sSeparator
            End If

        End If
        
        ' The line has no line terminator, so the caller must add one.
        WriteVisma_Business_GLRecord = sLine
        
    End Function
    
    ''' <summary>
    ''' Builds the same layout as the GL record, but posts against the customer number instead of
    ''' MATCH_ID.
    ''' </summary>
    Private Function WriteVisma_Business_CustomerRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sFreetext As String, ByRef nVoucherNo As Double, ByRef sVoucherSerial As String, ByRef sVoucherType As String, ByVal sSpecial As String) As String
        Dim sLine As String
        Dim nAccountAmount As Double = 0
        
        ' sLine starts as Nothing, and `&` treats Nothing as an empty string, so no initial
        ' assignment is needed.
        sLine = sLine & """" & Trim(Str(nVoucherNo)) & """" & sSeparator

        sLine = sLine & """" & VB6.Format(StringToDate(oPayment.DATE_Payment), "YYYYMMDD") & """" & sSeparator
        sLine = sLine & """" & VB6.Format(StringToDate(oPayment.DATE_Payment), "YYYYMMDD") & """" & sSeparator
        sLine = sLine & """" & sVoucherType & """" & sSeparator
        ' Free text is not truncated here. Empty text is replaced by the fixed word "Betaling".
        If Len(sFreetext) > 0 Then
            sLine = sLine & """" & sFreetext & """" & sSeparator
        Else
            sLine = sLine & """Betaling""" & sSeparator
        End If
        If oInvoice.MON_InvoiceAmount < 0 Then
            ' Client F14080 always gets the fixed account "15200" in place of the invoice's
            ' customer number, in whichever column the sign selects.
            If oClient.ClientNo = "F14080" Then
                sLine = sLine & """15200""" & sSeparator
            Else
                sLine = sLine & """" & oInvoice.CustomerNo & """" & sSeparator
            End If
            sLine = sLine & """""" & sSeparator
        Else
            sLine = sLine & """""" & sSeparator
            If oClient.ClientNo = "F14080" Then
                sLine = sLine & """15200""" & sSeparator
            Else
                sLine = sLine & """" & oInvoice.CustomerNo & """" & sSeparator
            End If
        End If
        ' The absolute amount is written without rounding.
        sLine = sLine & """" & ConvertFromAmountToString(System.Math.Abs(oInvoice.MON_InvoiceAmount), "", ".") & """" & sSeparator
        If sSpecialHandling = "EVRITOR" Then
            If Not oInvoice.MON_LocalAmount = 0 Then
                nAccountAmount = oInvoice.MON_LocalAmount
            ElseIf Not oInvoice.MON_AccountAmount = 0 Then
                nAccountAmount = oInvoice.MON_AccountAmount
            Else
                nAccountAmount = oInvoice.MON_InvoiceAmount
            End If
            sLine = sLine & """" & ConvertFromAmountToString(System.Math.Abs(nAccountAmount), "", ".") & """" & sSeparator
        End If
        'Skipping the rest of the AP-entries
        'dbUtil/Batchsnr
        sLine = sLine & """""" & sSeparator
        '259-Reg.nr
        sLine = sLine & """""" & sSeparator
        If sSpecialHandling <> "NO_TAX" Then
            If oInvoice.MON_InvoiceAmount < 0 Then
                If EmptyString(oInvoice.MATCH_VATCode) Then
                    sLine = sLine & """0""" & sSeparator
                Else
                    sLine = sLine & """" & oInvoice.MATCH_VATCode & """" & sSeparator
                End If
                'Moms-%
                sLine = sLine & """0""" & sSeparator
            Else
                sLine = sLine & """0""" & sSeparator
                If EmptyString(oInvoice.MATCH_VATCode) Then
                    sLine = sLine & """0""" & sSeparator
                Else
                    sLine = sLine & """" & oInvoice.MATCH_VATCode & """" & sSeparator
                End If
            End If
        End If
        sLine = sLine & """" & oPayment.MON_InvoiceCurrency & """"
        If sSpecial.ToUpper = "SOLVETRO_INNBETALINGER" Then ' KID-nr
            If InStr("F14005F14025F14035F14036F14037F14038", oPayment.VB_ClientNo) > 0 Then
                ' Only "1.000000" and "0" count as no reference here, so "0.000000" is written out
                ' as a value.
                If xDelim(oInvoice.MyField, "|", 2, "", "", "") = "1.000000" Or xDelim(oInvoice.MyField, "|", 2, "", "", "") = "0" Then
                    sLine = sLine & sSeparator & """""" & sSeparator
                    sLine = sLine & """"""
                Else
                    sLine = sLine & sSeparator & """" & xDelim(oInvoice.MyField, "|", 2, "", "", "") & """" & sSeparator
                    sLine = sLine & """" & xDelim(oInvoice.MyField, "|", 2, "", "", "") & """"
                End If
                sLine = sLine & sSeparator & """" & "47" & """"
            Else
                If xDelim(oInvoice.MyField, "|", 2, "", "", "") = "1.000000" Or xDelim(oInvoice.MyField, "|", 2, "", "", "") = "0" Then
                    sLine = sLine & sSeparator & """""" & sSeparator
                Else
                    sLine = sLine & sSeparator & """" & xDelim(oInvoice.MyField, "|", 2, "", "", "") & """" & sSeparator
                End If
                ' This padding is one separator longer than in the GL and unmatched records.
                sLine = sLine & sSeparator & sSeparator & sSeparator
            End If
        End If
        
        ' The line is returned without a terminator.
        WriteVisma_Business_CustomerRecord = sLine
        
    End Function
    
    ''' <summary>
    ''' Builds a line for a payment row with no customer match, using the same columns as the GL
    ''' record. MATCH_ID goes on the side chosen by the sign.
    ''' </summary>
    Private Function WriteVisma_Business_NotMatchedRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sFreetext As String, ByRef nVoucherNo As Double, ByRef sVoucherSerial As String, ByRef sVoucherType As String, ByVal sSpecial As String) As String
        Dim sLine As String
        Dim nAccountAmount As Double = 0
        
        sLine = ""

        sLine = sLine & """" & Trim(Str(nVoucherNo)) & """" & sSeparator

        sLine = sLine & """" & VB6.Format(StringToDate(oPayment.DATE_Payment), "YYYYMMDD") & """" & sSeparator
        sLine = sLine & """" & VB6.Format(StringToDate(oPayment.DATE_Payment), "YYYYMMDD") & """" & sSeparator
        sLine = sLine & """" & sVoucherType & """" & sSeparator
        ' Like the GL record, the text is capped at 50 characters.
        sLine = sLine & """" & Left(sFreetext, 50) & """" & sSeparator

        If oInvoice.MON_InvoiceAmount < 0 Then
            sLine = sLine & """" & oInvoice.MATCH_ID & """" & sSeparator
            sLine = sLine & """""" & sSeparator
        Else
            sLine = sLine & """""" & sSeparator
            sLine = sLine & """" & oInvoice.MATCH_ID & """" & sSeparator
        End If
        ' Unlike the GL record, the amount is not rounded before conversion.
        sLine = sLine & """" & ConvertFromAmountToString(System.Math.Abs(oInvoice.MON_InvoiceAmount), "", ".") & """" & sSeparator
        If sSpecialHandling = "EVRITOR" Then
            If Not oInvoice.MON_LocalAmount = 0 Then
                nAccountAmount = oInvoice.MON_LocalAmount
            ElseIf Not oInvoice.MON_AccountAmount = 0 Then
                nAccountAmount = oInvoice.MON_AccountAmount
            Else
                nAccountAmount = oInvoice.MON_InvoiceAmount
            End If
            sLine = sLine & """" & ConvertFromAmountToString(System.Math.Abs(nAccountAmount), "", ".") & """" & sSeparator
        End If
        'Skipping the rest of the AP-entries
        'dbUtil/Batchsnr
        sLine = sLine & """""" & sSeparator
        '259-Reg.nr
        sLine = sLine & """""" & sSeparator
        ' The VAT handling is the same as in the other record builders: the code goes on the
        ' MATCH_ID side and "0" fills the gap.
        If sSpecialHandling <> "NO_TAX" Then
            If oInvoice.MON_InvoiceAmount < 0 Then
                If EmptyString(oInvoice.MATCH_VATCode) Then
                    sLine = sLine & """0""" & sSeparator
                Else
                    sLine = sLine & """" & oInvoice.MATCH_VATCode & """" & sSeparator
                End If
                'Moms-%
                sLine = sLine & """0""" & sSeparator
            Else
                sLine = sLine & """0""" & sSeparator
                If EmptyString(oInvoice.MATCH_VATCode) Then
                    sLine = sLine & """0""" & sSeparator
                Else
                    sLine = sLine & """" & oInvoice.MATCH_VATCode & """" & sSeparator
                End If
            End If
        End If
        sLine = sLine & """" & oPayment.MON_InvoiceCurrency & """"
        If sSpecial.ToUpper = "SOLVETRO_INNBETALINGER" Then 'KID-nr
            If InStr("F14005F14025F14035F14036F14037F14038", oPayment.VB_ClientNo) > 0 Then
                ' The empty-reference test matches the customer record, so "0.000000" is kept as a
                ' value.
                If xDelim(oInvoice.MyField, "|", 2, "", "", "") = "1.000000" Or xDelim(oInvoice.MyField, "|", 2, "", "", "") = "0" Then
                    sLine = sLine & sSeparator & """""" & sSeparator
                    sLine = sLine & """"""
                Else
                    sLine = sLine & sSeparator & """" & xDelim(oInvoice.MyField, "|", 2, "", "", "") & """" & sSeparator
                    sLine = sLine & """" & xDelim(oInvoice.MyField, "|", 2, "", "", "") & """"
                End If
                sLine = sLine & sSeparator & """" & "47" & """"
            Else
                If xDelim(oInvoice.MyField, "|", 2, "", "", "") = "1.000000" Or xDelim(oInvoice.MyField, "|", 2, "", "", "") = "0" Then
                    sLine = sLine & sSeparator & """""" & sSeparator
                Else
                    sLine = sLine & sSeparator & """" & xDelim(oInvoice.MyField, "|", 2, "", "", "") & """" & sSeparator
                End If
                ' Non-listed clients get two trailing separators after the reference field.
                sLine = sLine & sSeparator & sSeparator
            End If
        End If
        
        WriteVisma_Business_NotMatchedRecord = sLine
        
    End Function
    
    ''' <summary>
    ''' Builds a single line that carries nTotalAmount against sGLAccount. Unlike the other
    ''' builders, its date, currency and client number come in as plain arguments rather than from a
    ''' payment.
    ''' </summary>
    Private Function WriteVisma_Business_SOLVETRO_MotpostRecord(ByVal nTotalAmount As Double, ByRef sDate As String, ByRef oClient As Client, ByRef nVoucherNo As Double, ByRef sVoucherSerial As String, ByRef sVoucherType As String, ByRef sGLAccount As String, ByVal sValuta As String, ByVal sClientNo As String, ByVal sSystem As String) As String
        ' This motpost is to be able to balance the file to zero ---
        Dim sLine As String = ""
        
        sLine = sLine & """" & Trim(Str(nVoucherNo)) & """" & sSeparator
        
        sLine = sLine & """" & VB6.Format(StringToDate(sDate), "YYYYMMDD") & """" & sSeparator
        sLine = sLine & """" & VB6.Format(StringToDate(sDate), "YYYYMMDD") & """" & sSeparator
        sLine = sLine & """" & sVoucherType & """" & sSeparator
        ' The text is sSystem, a space, then today's month and day. For example, system "X" run on
        ' 5 March gives "X 0305".
        sLine = sLine & """" & sSystem & " " & Format(Date.Today, "MMdd") & """" & sSeparator 'Text, Free Text

        'Customer/Supplier No
        sLine = sLine & """""" & sSeparator
        
        'GL-Account
        sLine = sLine & """" & sGLAccount & """" & sSeparator

        ' The total is always written as an absolute value in the second account column. Its side
        ' does not depend on the sign of nTotalAmount. No EVRITOR column is added here.
        sLine = sLine & """" & ConvertFromAmountToString(System.Math.Abs(nTotalAmount), "", ".") & """" & sSeparator
        'Skipping the rest of the AP-entries
        'dbUtil/Batchsnr
        sLine = sLine & """""" & sSeparator
        '259-Reg.nr
        sLine = sLine & """""" & sSeparator
        ' The VAT code and VAT percent are both fixed at "0" unless NO_TAX drops the pair.
        If sSpecialHandling <> "NO_TAX" Then
            'Mva-kode
            sLine = sLine & """0""" & sSeparator
            'Moms-%
            sLine = sLine & """0""" & sSeparator
        End If
        'Valuta
        sLine = sLine & """" & sValuta & """"
        ' This tail is added without checking sSpecial. Listed clients get "0","0","47", and
        ' others get three bare separators.
        If InStr("F14005F14025F14035F14036F14037F14038", sClientNo) > 0 Then
            sLine = sLine & sSeparator & """0""" & sSeparator
            sLine = sLine & """0"""
            sLine = sLine & sSeparator & """" & "47" & """"
        Else
            sLine = sLine & sSeparator & sSeparator & sSeparator
        End If
        
        ' Like the other builders, it returns the line without a terminator.
        WriteVisma_Business_SOLVETRO_MotpostRecord = sLine
        
    End Function
End Module
