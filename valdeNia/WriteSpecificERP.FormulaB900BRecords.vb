' Builds fixed-width posting lines of three kinds (customer, unmatched and invoice) from a
' Payment, one of its Invoices and the Client settings, and adds a routine that only flags
' payments as exported. The three builders share the same 22-character header, the same amount
' block and the same blank tail fields. A change to column widths must therefore be made in all
' three, or the columns will no longer line up. Option Compare Text makes every string test here
' case-insensitive, including the placeholder-date checks and the sSpecial check.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.Xml.Serialization
Imports System.Type
Imports valdeNia.BabelFiles
Imports Scripting
Partial Module WriteSpecificERP

    ''' <summary>
    ''' Customer-side line: account code "KU" with the invoice's CustomerNo, a blank invoice-number
    ''' slot and payment terms "07".
    ''' </summary>
    Private Function WriteFormula_B900BCustomerRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sFreetext As String, ByRef sSpecial As String, ByRef iPostNo As Short) As String
        Dim sLine As String
        Dim sDate As String

        sLine = ""
        ' Picks the posting date: the value date unless it holds the placeholder literal, then the
        ' payment date, then today.
        If oPayment.DATE_Value <> "19900101" Then
            ' Use BOOKINGSDATO/VALUTA dato (postering)
            sDate = oPayment.DATE_Value
        ElseIf oPayment.DATE_Payment <> "19900101" Then
            ' Use PAYMENTDATE
            sDate = oPayment.DATE_Payment
        Else
            ' Use todays date
            sDate = DateToString(Date.Today)
        End If
        sDate = Mid(sDate, 3)

        sLine = PadRight(oPayment.VB_ClientNo, 4, " ")
        ' Division is read through xDelim with index 1 for this 2-character slot and with index 2
        ' for the 8-character slot below, so one client setting feeds two columns.
        sLine = sLine & PadRight(xDelim(oClient.Division, "-", 1, "", "", ""), 2, " ")
        sLine = sLine & Left(sDate, 2) 'YY
        sLine = sLine & PadRight(oClient.VoucherType, 2, " ")
        sLine = sLine & PadLeft(oPayment.VoucherNo, 6, " ")
        sLine = sLine & PadRight(sDate, 6, " ") 'MMDDTT

        ' Seven of these eight 8-character slots stay blank here; the unmatched record fills them
        ' from MATCH_ID.
        sLine = sLine & Space(8)
        sLine = sLine & Space(8)
        sLine = sLine & Space(8)
        sLine = sLine & PadRight(xDelim(oClient.Division, "-", 2, "", "", ""), 8, " ") ' 6 posisjoner, som innholder nevner/teller
        sLine = sLine & Space(8)
        sLine = sLine & Space(8)
        sLine = sLine & Space(8)
        sLine = sLine & Space(8)
        sLine = sLine & PadRight("PelnoVik", 12, " ")
        sLine = sLine & Space(2)
        sLine = sLine & PadRight(oPayment.MON_InvoiceCurrency, 4, " ")
        ' Writes the absolute amount in units divided by 100, zero-filled to 16 characters. A
        ' locale comma is swapped for a dot after padding, so the width stays the same. Then one
        ' sign character follows: a space when the amount is negative, "-" otherwise. Example:
        ' 12345 becomes "0000000000123.45" followed by "-", and -500 becomes "0000000000005.00"
        ' followed by a space.
        sLine = sLine & Replace(PadLeft(VB6.Format(System.Math.Abs(oInvoice.MON_InvoiceAmount) / 100, "##0.00"), 16, "0"), ",", ".") & IIf(oInvoice.MON_InvoiceAmount < 0, " ", "-") 'Kredit = minustegn
        ' Three zero amounts, each 17 characters wide like the amount-plus-sign field above.
        sLine = sLine & New String("0", 13) & ".00 "
        sLine = sLine & New String("0", 13) & ".00 "
        sLine = sLine & New String("0", 13) & ".00 "
        sLine = sLine & "VI"
        sLine = sLine & PadRight(sFreetext, 28, " ")
        ' Str puts a leading space before a non-negative number, and LTrim removes it before
        ' right-alignment. For example, 7 becomes five spaces and then "7".
        sLine = sLine & PadLeft(LTrim(Str(iPostNo)), 6, " ")
        sLine = sLine & "KU"
        sLine = sLine & PadRight(oInvoice.CustomerNo, 8, " ")
        sLine = sLine & Space(12) ' fakturanr;
        sLine = sLine & Space(6) 'Forfallsdato
        sLine = sLine & Space(16) 'KID
        sLine = sLine & "07" 'Betalingsbetingelser
        sLine = sLine & Space(30)
        sLine = sLine & Space(30)
        sLine = sLine & Space(2)
        sLine = sLine & Space(6)
        sLine = sLine & Space(60)
        sLine = sLine & Space(16) 'Periode
        sLine = sLine & Space(4)
        sLine = sLine & Space(4)

        WriteFormula_B900BCustomerRecord = sLine

    End Function

    ''' <summary>
    ''' Unmatched line: most middle columns come from the "-"-separated parts of MATCH_ID, and the
    ''' account layout depends on the no-match account type.
    ''' </summary>
    Private Function WriteFormula_B900BNotMatchedRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sFreetext As String, ByRef sSpecial As String, ByRef iPostNo As Short) As String
        Dim sLine As String
        Dim sDate As String
        Dim iNoMatchAccountType As Integer

        ' Looked up for each company and client. Value 2 moves the customer number into the first
        ' MATCH_ID slot, blanks the "KU" code and account, and sets terms to "99".
        iNoMatchAccountType = GetNoMatchAccountType(oPayment.VB_Profile.Company_ID, oClient.Client_ID)

        sLine = ""
        If oPayment.DATE_Value <> "19900101" Then
            ' Use BOOKINGSDATO/VALUTA dato (postering)
            sDate = oPayment.DATE_Value
        ElseIf oPayment.DATE_Payment <> "19900101" Then
            ' Use PAYMENTDATE
            sDate = oPayment.DATE_Payment
        Else
            ' Use todays date
            sDate = DateToString(Date.Today)
        End If
        sDate = Mid(sDate, 3)

        sLine = PadRight(oPayment.VB_ClientNo, 4, " ")
        sLine = sLine & PadRight(xDelim(oClient.Division, "-", 1, "", "", ""), 2, " ")
        sLine = sLine & Left(sDate, 2) 'YY
        sLine = sLine & PadRight(oClient.VoucherType, 2, " ")
        sLine = sLine & PadLeft(oPayment.VoucherNo, 6, " ")
        sLine = sLine & PadRight(sDate, 6, " ") 'MMDDTT

        If iNoMatchAccountType = 2 Then
            ' MATCH_ID part 1 is written here only for type 2. For other types, the whole MATCH_ID
            ' goes into the account slot further down.
            sLine = sLine & PadRight(xDelim(oInvoice.MATCH_ID, "-", 1, "", "", ""), 8, " ") ' Customer no from OCR
        Else
            sLine = sLine & Space(8)
        End If
        sLine = sLine & PadRight(xDelim(oInvoice.MATCH_ID, "-", 2, "", "", ""), 8, " ") ' 6 posisjoner, som innholder nevner/teller
        sLine = sLine & PadRight(xDelim(oInvoice.MATCH_ID, "-", 3, "", "", ""), 8, " ") ' Invoice no
        ' Part 4 falls back to Division part 2 when it is empty, which keeps this slot aligned
        ' with the customer and invoice records.
        If Not EmptyString(xDelim(oInvoice.MATCH_ID, "-", 4, "", "", "")) Then
            sLine = sLine & PadRight(xDelim(oInvoice.MATCH_ID, "-", 4, "", "", ""), 8, " ") ' Contract no
        Else
            sLine = sLine & PadRight(xDelim(oClient.Division, "-", 2, "", "", ""), 8, " ") ' 6 posisjoner, som innholder nevner/teller
        End If
        sLine = sLine & PadRight(xDelim(oInvoice.MATCH_ID, "-", 5, "", "", ""), 8, " ") ' Voucher
        sLine = sLine & PadRight(xDelim(oInvoice.MATCH_ID, "-", 6, "", "", ""), 8, " ") ' Originalt bilagsnr
        sLine = sLine & PadRight(xDelim(oInvoice.MATCH_ID, "-", 7, "", "", ""), 8, " ") ' Opprinnelig relevant belop (brutto inkl mva mv
        sLine = sLine & PadRight(xDelim(oInvoice.MATCH_ID, "-", 8, "", "", ""), 8, " ") ' Hvis kredt = Opprinnelig fakturanr.
        sLine = sLine & PadRight("PelnoVik", 12, " ")
        ' Applies only for this sSpecial value. A two-character "00" is written when MATCH_ID part
        ' 1 is numeric and above 29999; otherwise two spaces.
        If sSpecial = "ZENRITIX_MOSJOEN" Then
            If IsNumeric(xDelim(oInvoice.MATCH_ID, "-", 1, "", "", "")) Then
                ' Val reads MATCH_ID only up to the first character it can't parse, such as "-".
                ' So "30001-12" gives 30001 and writes "00", while "12000-5" writes spaces.
                If Val(oInvoice.MATCH_ID) > 29999 Then
                    sLine = sLine & "00"
                Else
                    sLine = sLine & Space(2)
                End If
            Else
                sLine = sLine & Space(2)
            End If
        Else
            sLine = sLine & Space(2)
        End If
        sLine = sLine & PadRight(oPayment.MON_InvoiceCurrency, 4, " ")
        sLine = sLine & Replace(PadLeft(VB6.Format(System.Math.Abs(oInvoice.MON_InvoiceAmount) / 100, "##0.00"), 16, "0"), ",", ".") & IIf(oInvoice.MON_InvoiceAmount < 0, " ", "-") 'Kredit = minustegn
        sLine = sLine & New String("0", 13) & ".00 "
        sLine = sLine & New String("0", 13) & ".00 "
        sLine = sLine & New String("0", 13) & ".00 "
        sLine = sLine & "VI"
        ' The 11-character prefix leaves 17 of the 28 columns for sFreetext.
        sLine = sLine & PadRight("Transtekst:" & sFreetext, 28, " ")
        sLine = sLine & PadLeft(LTrim(Str(iPostNo)), 6, " ")
        If iNoMatchAccountType = 2 Then
            sLine = sLine & Space(2)
        Else
            sLine = sLine & "KU"
        End If
        ' For type 2 the account slot is blank, because the customer number was already placed in
        ' the first MATCH_ID slot.
        If iNoMatchAccountType = 2 Then
            sLine = sLine & Space(8)
        Else
            ' The whole MATCH_ID string, not just part 1, fills the 8-character account slot.
            sLine = sLine & PadRight(oInvoice.MATCH_ID, 8, " ")
        End If
        sLine = sLine & Space(12) ' fakturanr ;
        sLine = sLine & Space(6) 'Forfallsdato
        sLine = sLine & Space(16) 'KID
        If iNoMatchAccountType = 2 Then
            sLine = sLine & "99"
        Else
            sLine = sLine & "07" 'Betalingsbetingelser
        End If

        sLine = sLine & Space(30)
        sLine = sLine & Space(30)
        sLine = sLine & Space(2)
        sLine = sLine & Space(6)
        sLine = sLine & Space(60)
        sLine = sLine & Space(16) 'Periode
        sLine = sLine & Space(4)
        sLine = sLine & Space(4)

        WriteFormula_B900BNotMatchedRecord = sLine

    End Function

    ''' <summary>
    ''' Invoice line: same as the customer line, except that InvoiceNo fills the 12-character
    ''' invoice slot and payment terms are "05".
    ''' </summary>
    Private Function WriteFormula_B900BInvoiceRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sFreetext As String, ByRef sSpecial As String, ByRef iPostNo As Short) As String
        Dim sLine As String
        Dim sDate As String

        sLine = ""
        If oPayment.DATE_Value <> "19900101" Then
            ' Use BOOKINGSDATO/VALUTA dato (postering)
            sDate = oPayment.DATE_Value
        ElseIf oPayment.DATE_Payment <> "19900101" Then
            ' Use PAYMENTDATE
            sDate = oPayment.DATE_Payment
        Else
            ' Use todays date
            sDate = DateToString(Date.Today)
        End If
        sDate = Mid(sDate, 3)

        sLine = PadRight(oPayment.VB_ClientNo, 4, " ")
        sLine = sLine & PadRight(xDelim(oClient.Division, "-", 1, "", "", ""), 2, " ")
        sLine = sLine & Left(sDate, 2) 'YY
        sLine = sLine & PadRight(oClient.VoucherType, 2, " ")
        sLine = sLine & PadLeft(oPayment.VoucherNo, 6, " ")
        sLine = sLine & PadRight(sDate, 6, " ") 'MMDDTT

        sLine = sLine & Space(8)
        sLine = sLine & Space(8)
        sLine = sLine & Space(8)
        sLine = sLine & PadRight(xDelim(oClient.Division, "-", 2, "", "", ""), 8, " ") ' 6 posisjoner, som innholder nevner/teller
        sLine = sLine & Space(8)
        sLine = sLine & Space(8)
        sLine = sLine & Space(8)
        sLine = sLine & Space(8)
        sLine = sLine & PadRight("PelnoVik", 12, " ")
        sLine = sLine & Space(2)
        sLine = sLine & PadRight(oPayment.MON_InvoiceCurrency, 4, " ")
        sLine = sLine & Replace(PadLeft(VB6.Format(System.Math.Abs(oInvoice.MON_InvoiceAmount) / 100, "##0.00"), 16, "0"), ",", ".") & IIf(oInvoice.MON_InvoiceAmount < 0, " ", "-") 'Kredit = minustegn
        sLine = sLine & New String("0", 13) & ".00 "
        sLine = sLine & New String("0", 13) & ".00 "
        sLine = sLine & New String("0", 13) & ".00 "
        sLine = sLine & "VI"
        sLine = sLine & PadRight(sFreetext, 28, " ")
        sLine = sLine & PadLeft(LTrim(Str(iPostNo)), 6, " ")
        sLine = sLine & "KU"
        sLine = sLine & PadRight(oInvoice.CustomerNo, 8, " ")
        ' This is the slot left as 12 spaces in the other two records.
        sLine = sLine & PadRight(oInvoice.InvoiceNo, 12, " ")

        sLine = sLine & Space(6) 'Forfallsdato
        sLine = sLine & Space(16) 'KID
        sLine = sLine & "05" 'Betalingsbetingelser
        sLine = sLine & Space(30)
        sLine = sLine & Space(30)
        sLine = sLine & Space(2)
        sLine = sLine & Space(6)
        sLine = sLine & Space(60)
        sLine = sLine & Space(16) 'Periode
        sLine = sLine & Space(4)
        sLine = sLine & Space(4)

        WriteFormula_B900BInvoiceRecord = sLine

    End Function
    ''' <summary>
    ''' Walks every payment in every batch of every file and sets Exported, without writing any
    ''' output. It returns True in all cases.
    ''' </summary>
    Public Function WriteRalnebexFakeExport(ByRef oBabelFiles As BabelFiles) As Boolean

        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    oPayment.Exported = True ' Will NOT be exported
                Next oPayment
            Next oBatch
        Next oBabelFile

        Return True

    End Function

End Module
