Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
''' <summary>
''' Option Compare Text makes every string = and InStr in this module ignore case. So
''' "BUTIKKDRIFT_Teller" matches "BUTIKKDRIFT_TELLER", and InStr(E_Name, "KLARNA") also finds
''' "Klarna". Each Write*Record function only builds and returns one semicolon-delimited line.
''' Fields are padded to fixed widths, and ";" is stripped from free text so it cannot shift the
''' columns.
''' </summary>
Module WritePelnoVik_Innbetaling
    Dim sBatchNo As String = ""

    ''' <summary>
    ''' Builds the bank-side line for a batch. The amount is sBankAmount when given; when it is
    ''' empty, the amount is the batch MON_InvoiceAmount less every payment with StatusCode "-1".
    ''' Which columns follow the text depends on sSpecial and sDivision.
    ''' </summary>
    Private Function WriteGLBankRecord(ByVal oBatch As Batch, ByVal oPayment As Payment, ByVal oClient As Client, ByVal sGLAccount As String, ByVal sSpecial As String, ByVal sDivision As String, ByVal sBankAmount As String, ByVal sVoucherNo As String) As String
        ' make sure data are padded correct and are in correct order
        Dim sDCCode, sMON_TransferredAmount, sDATE_Payment, sDueDate As String
        Dim nAmount As Double
        Dim i As Short
        Dim sTxt As String
        Dim sLine As String

        ' PAYPAL and KLARNA lines start with F; all other bank lines start with B.
        If sSpecial = "EVRITOR_PAYPAL" Or sSpecial = "EVRITOR_KLARNA" Or sSpecial = "EVRITOR_KLARNA" Then
            sLine = "F;"
        Else
            sLine = "B;"
        End If
        ' The application-type column is left blank on bank lines.
        sLine = sLine & " ;" 'b-m-tag

        If Len(oClient.Division) = 0 Then
            sLine = sLine & Space(8) & ";"
        Else
            sLine = sLine & PadRight(oClient.Division, 8, " ") & ";" 'Option 5
        End If

        ' For these specials the client column stays blank.
        If sSpecial = "DRAVOBEX" Or sSpecial = "COAST_TROMSO" Or sSpecial = "COAST" Or sSpecial = "EVRITOR" Or sSpecial = "EVRITOR_ADYEN" Then
            ' no regular clientnumber, plus many other accounts for the same company
            sLine = sLine & PadRight("", 8, " ") & ";"
        ElseIf sSpecial = "ZENRITIX" Then
            ' All payments gets same clientnumber even if they are mixed.
            ' Made Zenritix-solution to issue each Company with the clientnumber of the 1. client for this company in clients-list
            ' ======================================================================================================
            If sDivision = "M3" Then
                ' Total OU for Zenritix Metall Invoice;190 receivables
                sLine = sLine & PadRight("190", 8, " ") & ";"
            Else
                ' Norge OU, all other;090
                sLine = sLine & PadRight("090", 8, " ") & ";"
            End If
        ElseIf Trim(oClient.ClientNo) = "<>" Then
            ' No special client for CLIENTNO, use defaultvalue 090
            sLine = sLine & PadRight("090", 8, " ") & ";"
        ElseIf Trim(oClient.ClientNo) = "=" Then
            ' No special client for CLIENTNO, use defaultvalue 090
            sLine = sLine & PadRight("090", 8, " ") & ";"
        Else
            sLine = sLine & PadRight(oClient.ClientNo, 8, " ") & ";"
        End If

        sLine = sLine & PadRight(oClient.VoucherType, 10, " ") & ";"

        If EmptyString(sVoucherNo) Then
            sLine = sLine & PadRight(oPayment.VoucherNo, 20, " ") & ";"
        Else
            sLine = sLine & PadRight(sVoucherNo, 20, " ") & ";"
        End If

        ' Find correct date, some logic here
        ' ==================================
        sTxt = ""
        ' 19900101 marks an unset date. The processing date prefers the value date. For
        ' BUTIKKDRIFT_TELLER the batch production date comes next, and only then the payment date
        ' and finally today.
        If oPayment.DATE_Value <> "19900101" Then
            sTxt = oPayment.DATE_Value
        Else
            If sSpecial = "BUTIKKDRIFT_TELLER" Then
                sTxt = oBatch.DATE_Production
            ElseIf oPayment.DATE_Payment <> "19900101" Then
                sTxt = oPayment.DATE_Payment
            Else
                sTxt = DateToString(Now())
            End If
        End If

        sLine = sLine & sTxt & ";" 'Date for processing

        ' 2nd Date
        ' ================================
        sTxt = ""

        ' The 2nd date uses the opposite order: payment date, then value date, then today. When
        ' only one of the two dates is set, both columns carry it.
        If oPayment.DATE_Payment <> "19900101" Then
            sTxt = oPayment.DATE_Payment
        Else
            If oPayment.DATE_Value <> "19900101" Then
                sTxt = oPayment.DATE_Value
            Else
                sTxt = DateToString(Now())
            End If
        End If

        sLine = sLine & sTxt & ";" '2nd Date

        sLine = sLine & PadRight(sGLAccount, 45, " ") & ";" '45 characters GL_Account;

        sLine = sLine & Space(25) & ";" 'blank
        sLine = sLine & Space(25) & ";" 'blank

        sLine = sLine & Space(30) & ";" 'blank;

        ' ========== Amount ===========
        ' OK, First check if we shall use the basis from payment amount, or if we shall
        ' use some balanseplan, passed on to the function
        If sBankAmount = "" Then
            ' First, add transferredamounts for all payments in the batch where statuscode = "-1"
            nAmount = oBatch.MON_InvoiceAmount  ' The original amount
            ' This loop uses the oPayment parameter as its loop variable. When it ends, oPayment
            ' is the batch's last payment, so the currency, PayCode and E_Name read below come
            ' from that payment, not the one passed in. With an empty batch oPayment keeps the
            ' passed payment.
            For Each oPayment In oBatch.Payments
                If oPayment.StatusCode = "-1" Then
                    nAmount = nAmount - oPayment.MON_InvoiceAmount
                End If
            Next oPayment
            ' The amount column has no sign; the next column gives the side. On the bank line a
            ' negative total is C, and zero or positive is D. Example: a batch MON_InvoiceAmount
            ' of 10000 with one StatusCode "-1" payment of 2500 gives 7500 with D.
            sLine = sLine & PadLeft(Trim(Replace(nAmount, "-", vbNullString)), 23, " ") & ";" 'Price without decimalpoint, alignment and negativecode, is found before
            If nAmount < 0 Then
                sLine = sLine & "C;"
            Else
                sLine = sLine & "D;"
            End If
        Else
            ' sBankAmount is used as text. Its side is read from the first character and every "-"
            ' is removed, so "-4500" is written as 4500 with C.
            sLine = sLine & PadLeft(Replace(sBankAmount, "-", vbNullString), 23, " ") & ";" 'Price without decimalpoint, alignment and negativecode, is found before
            If Left(sBankAmount, 1) = "-" Then
                sLine = sLine & "C;"
            Else
                sLine = sLine & "D;"
            End If
        End If

        ' Any currency code that is not exactly 3 characters, including an empty one, falls back
        ' to NOK.
        If Len(oPayment.MON_InvoiceCurrency) = 3 Then
            sLine = sLine & oPayment.MON_InvoiceCurrency & ";" 'Valutakode
        Else
            sLine = sLine & "NOK;" 'Valutakode
        End If

        sLine = sLine & Space(23) & ";" 'constant 0
        sLine = sLine & Space(15) & ";" '14 pos constant = 0 + delimiter
        sLine = sLine & Space(3) & ";" ' numerisk 3 posisjoner
        sLine = sLine & Space(35) & ";" ' AlfaNum 35 posisjoner

        If sSpecial = "CALNETEC" Then
            sLine = sLine & PadRight("Innbetalinger uten KID", 80, " ")
        ElseIf oPayment.PayCode = "670" Then
            sLine = sLine & PadRight("Valutatermin", 80, " ")
        ElseIf sSpecial = "BUTIKKDRIFT_TELLER" Then
            ' Trim after PadRight removes the padding again, so this text field has no fixed
            ' width.
            sLine = sLine & Trim(PadRight(oPayment.E_Name, 22, " "))
        Else
            If IsOCR(oPayment.PayCode) Then
                ' The "OCR " prefix sits outside the 80-character padding, so this text field is
                ' 84 characters for OCR payments.
                sLine = sLine & "OCR " & PadRight(Trim(Replace(oBatch.REF_Bank, ";", vbNullString)), 80, " ")
            Else
                sLine = sLine & PadRight(Trim(Replace(oBatch.REF_Bank, ";", vbNullString)), 80, " ")
            End If
        End If

        ' No Care about Profileadjustments when special columns are added
        If sSpecial = "BUTIKKDRIFT_VIPPS" Or sSpecial = "BUTIKKDRIFT_TELLER" Or sSpecial = "EVRITOR_VIPPS" Then
            'Remove any Profileadjustment
            sLine = sLine.Trim
        End If

        ' The columns after the text exist only on these branches; every other combination ends
        ' the line at the text field with no trailing ";". Any Trim above only strips the text
        ' field's padding, so the columns added here keep their width.
        If sSpecial = "DRAVOBEX" Or sSpecial = "COAST_TROMSO" Or sSpecial = "COAST" Or sSpecial = "FONDET FOR REGIONALE" Then
            ' Remove all special additions
            sLine = sLine & ";" & Space(50)
        ElseIf sDivision = "M3" Then
            sLine = sLine & ";" & PadRight(xDelim(sGLAccount, "-", 1, "", "", ""), 50, " ")
        ElseIf sSpecial = "EVRITOR" Then
            sLine = sLine & ";"
            sLine = sLine & Space(10) & ";"
        End If

        WriteGLBankRecord = sLine

    End Function
    ''' <summary>
    ''' Builds an F/A GL line in the bank-line layout. The client column is blank only for EVRITOR.
    ''' The amount comes from sGLAmount, or from the batch total less StatusCode "-1" payments when
    ''' sGLAmount is empty.
    ''' </summary>
    Private Function WriteGLSpecialRecord(ByVal oBatch As Batch, ByVal oPayment As Payment, ByVal oClient As Client, ByVal sGLAccount As String, ByVal sSpecial As String, ByVal sDivision As String, ByVal sGLAmount As String, ByVal sVoucherNo As String) As String
        ' make sure data are padded correct and are in correct order
        Dim sDCCode, sMON_TransferredAmount, sDATE_Payment, sDueDate As String
        Dim nAmount As Double
        Dim i As Short
        Dim sTxt As String
        Dim sLine As String

        sLine = "F;"
        sLine = sLine & "A;"

        If Len(oClient.Division) = 0 Then
            sLine = sLine & Space(8) & ";"
        Else
            sLine = sLine & PadRight(oClient.Division, 8, " ") & ";" 'Option 5
        End If

        If sSpecial = "EVRITOR" Then
            ' no regular clientnumber, plus many other accounts for the same company
            sLine = sLine & PadRight("", 8, " ") & ";"
        Else
            sLine = sLine & PadRight(oClient.ClientNo, 8, " ") & ";"
        End If

        sLine = sLine & PadRight(oClient.VoucherType, 10, " ") & ";"

        If EmptyString(sVoucherNo) Then
            sLine = sLine & PadRight(oPayment.VoucherNo, 20, " ") & ";"
        Else
            sLine = sLine & PadRight(sVoucherNo, 20, " ") & ";"
        End If

        ' Find correct date, some logic here
        ' ==================================
        sTxt = ""
        If oPayment.DATE_Value <> "19900101" Then
            sTxt = oPayment.DATE_Value
        Else
            If oPayment.DATE_Payment <> "19900101" Then
                sTxt = oPayment.DATE_Payment
            Else
                sTxt = DateToString(Now())
            End If
        End If

        sLine = sLine & sTxt & ";" 'Date for processing

        ' 2nd Date
        ' ================================
        sTxt = ""

        If oPayment.DATE_Payment <> "19900101" Then
            sTxt = oPayment.DATE_Payment
        Else
            If oPayment.DATE_Value <> "19900101" Then
                sTxt = oPayment.DATE_Value
            Else
                sTxt = DateToString(Now())
            End If
        End If

        sLine = sLine & sTxt & ";" '2nd Date

        sLine = sLine & PadRight(sGLAccount, 45, " ") & ";" '45 characters GL_Account;

        sLine = sLine & Space(25) & ";" 'blank
        sLine = sLine & Space(25) & ";" 'blank

        sLine = sLine & Space(30) & ";" 'blank;

        ' ========== Amount ===========
        ' OK, First check if we shall use the basis from payment amount, or if we shall
        ' use some balanseplan, passed on to the function
        If sGLAmount = "" Then
            ' First, add transferredamounts for all payments in the batch where statuscode = "-1"
            nAmount = oBatch.MON_InvoiceAmount  ' The original amount
            ' This loop reuses the oPayment parameter as well, so the currency and E_Name read
            ' after it come from the batch's last payment.
            For Each oPayment In oBatch.Payments
                If oPayment.StatusCode = "-1" Then
                    nAmount = nAmount - oPayment.MON_InvoiceAmount
                End If
            Next oPayment
            sLine = sLine & PadLeft(Trim(Replace(nAmount, "-", vbNullString)), 23, " ") & ";" 'Price without decimalpoint, alignment and negativecode, is found before
            If nAmount < 0 Then
                sLine = sLine & "C;"
            Else
                sLine = sLine & "D;"
            End If
        Else
            sLine = sLine & PadLeft(Replace(sGLAmount, "-", vbNullString), 23, " ") & ";" 'Price without decimalpoint, alignment and negativecode, is found before
            If Left(sGLAmount, 1) = "-" Then
                sLine = sLine & "C;"
            Else
                sLine = sLine & "D;"
            End If
        End If

        If Len(oPayment.MON_InvoiceCurrency) = 3 Then
            sLine = sLine & oPayment.MON_InvoiceCurrency & ";" 'Valutakode
        Else
            sLine = sLine & "NOK;" 'Valutakode
        End If

        sLine = sLine & Space(23) & ";" 'constant 0
        sLine = sLine & Space(15) & ";" '14 pos constant = 0 + delimiter
        sLine = sLine & Space(3) & ";" ' numerisk 3 posisjoner
        sLine = sLine & Space(35) & ";" ' AlfaNum 35 posisjoner

        If sSpecial = "BUTIKKDRIFT_TELLER" Then
            sLine = sLine & Trim(PadRight(oPayment.E_Name, 22, " "))
        Else
            sLine = sLine & PadRight(Trim(Replace(oBatch.REF_Bank, ";", vbNullString)), 80, " ")
        End If

        ' No Care about Profileadjustments when special columns are added
        If sSpecial = "BUTIKKDRIFT_VIPPS" Or sSpecial = "BUTIKKDRIFT_TELLER" Then
            'Remove any Profileadjustment
            sLine = sLine.Trim
        End If

        ' Only EVRITOR_VIPPS gets the extra 10-character column here.
        If sSpecial = "EVRITOR_VIPPS" Then
            sLine = sLine & ";"
            sLine = sLine & Space(10) & ";"
        End If

        WriteGLSpecialRecord = sLine

    End Function
    ''' <summary>
    ''' Builds one line on account 1565 with the transferred total for one currency. The payments it
    ''' sums are marked in NOTI_NotificationAttention, and once every payment is marked the result
    ''' is empty. Both dates are today.
    ''' </summary>
    Private Function WriteGLSpecialEvriTorPayPal_1565_Record(ByVal oBatch As Batch, ByVal oClient As Client, ByVal sVoucherNo As String) As String

        Dim sLine As String
        Dim sTxt As String
        Dim nAmount As Double
        Dim sCurrency As String = ""
        Dim oPayment As Payment = Nothing

        sLine = ""

        sLine = "F;"
        sLine = sLine & "I;"

        sLine = sLine & PadRight(oClient.ClientNo, 8, " ") & ";"
        sLine = sLine & Space(8) & ";"
        sLine = sLine & Space(10) & ";"

        If EmptyString(sVoucherNo) Then
            ' Payments is indexed from 1. With an empty sVoucherNo the batch must hold at least
            ' one payment to supply the voucher number.
            sLine = sLine & PadRight(oBatch.Payments.Item(1).VoucherNo, 20, " ") & ";" 'Vouchernumber
        Else
            sLine = sLine & PadRight(sVoucherNo, 20, " ") & ";" 'Vouchernumber
        End If

        sTxt = ""
        sTxt = DateToString(Now())
        sLine = sLine & sTxt & ";" 'Date for processing
        sLine = sLine & sTxt & ";" 'Must be msg.Date ???? 2nd date ???

        sLine = sLine & PadRight("1565", 45, " ") & ";" '45 characters GL_Account;
        sLine = sLine & Space(25) & ";" 'blank
        sLine = sLine & Space(25) & ";" 'blank
        sLine = sLine & Space(30) & ";" 'blank;

        ' add transferredamounts for all payments in the batch where statuscode <> "-1"

        nAmount = 0
        sCurrency = ""

        ' Each call totals only payments not yet marked TOTALED that share the currency of the
        ' first unmarked payment, and then marks them. A batch with NOK and SEK payments therefore
        ' needs two calls, and a third call returns an empty line. Payments with StatusCode "-1"
        ' are marked but not added.
        For Each oPayment In oBatch.Payments
            If oPayment.NOTI_NotificationAttention <> "TOTALED" Then
                If sCurrency = "" Then
                    sCurrency = oPayment.MON_InvoiceCurrency
                End If
                If oPayment.MON_InvoiceCurrency = sCurrency Then
                    If oPayment.StatusCode <> "-1" Then  'Deleted 26.05.2020
                        nAmount = nAmount + oPayment.MON_TransferredAmount
                    End If
                    oPayment.NOTI_NotificationAttention = "TOTALED"
                End If
            End If
        Next oPayment

        sLine = sLine & PadLeft(Trim(Replace(nAmount, "-", vbNullString)), 23, " ") & ";" 'Price without decimalpoint, alignment and negativecode, is found before

        If nAmount < 0 Then
            sLine = sLine & "C;"  'Adjustments for Acc.balance will be made in the credit side
        Else
            sLine = sLine & "D;" 'Adjustments for Acc.balance will be made in the debit side
        End If

        sLine = sLine & sCurrency & ";" 'Valutakode
        sLine = sLine & Space(23) & ";" 'constant 0
        sLine = sLine & Space(15) & ";" '14 pos constant = 0 + delimiter
        sLine = sLine & Space(3) & ";" ' numerisk 3 posisjoner
        sLine = sLine & Space(35) & ";" ' AlfaNum 35 posisjoner

        ' The whole line is trimmed, so the text field keeps no padding.
        sLine = sLine & PadRight("PayPal/Klarna" & Trim(Replace(oBatch.REF_Bank, ";", vbNullString)), 80, " ")
        sLine = sLine.Trim
        ' An empty sCurrency means no unmarked payment was left, so no line is returned for this
        ' call.
        If sCurrency = "" Then ' - check if payments are added with the spesial GLAmount
            sLine = ""
        End If
        WriteGLSpecialEvriTorPayPal_1565_Record = sLine

    End Function
    ''' <summary>
    ''' Builds one line per currency with the invoiced-minus-transferred difference. It posts to
    ''' 7781, or to 80401 for the two profile names below. It marks payments with NETTO the same way
    ''' the 1565 routine uses TOTALED.
    ''' </summary>
    Private Function WriteGLSpecialEvriTorPayPal_7781_Record(ByVal oBatch As Batch, ByVal oClient As Client, ByVal sVoucherNo As String) As String

        Dim sLine As String
        Dim sTxt As String
        Dim nAmount As Double
        Dim sCurrency As String = ""
        Dim oPayment As Payment = Nothing

        sLine = ""

        sLine = "F;"
        sLine = sLine & "I;"

        sLine = sLine & PadRight(oClient.ClientNo, 8, " ") & ";"
        sLine = sLine & Space(8) & ";"
        sLine = sLine & Space(10) & ";"

        If EmptyString(sVoucherNo) Then
            sLine = sLine & PadRight(oBatch.Payments.Item(1).VoucherNo, 20, " ") & ";" 'Vouchernumber
        Else
            sLine = sLine & PadRight(sVoucherNo, 20, " ") & ";" 'Vouchernumber
        End If

        sTxt = ""
        sTxt = DateToString(Now())
        sLine = sLine & sTxt & ";" 'Date for processing
        sLine = sLine & sTxt & ";" 'Must be msg.Date ???? 2nd date ???


        ' These two profile names post to 80401 instead of 7781.
        If oBatch.VB_Profile.CompanyName = "EvriTor US" Or oBatch.VB_Profile.CompanyName = "ECom USA" Then
            sLine = sLine & PadRight("80401", 45, " ") & ";" '45 characters GL_Account;
            ' Changed too use 80401 for all US-companies
            ' line added 13.06.2017
        Else
            sLine = sLine & PadRight("7781", 45, " ") & ";" '45 characters GL_Account;
        End If
        sLine = sLine & Space(25) & ";" 'blank
        sLine = sLine & Space(25) & ";" 'blank
        sLine = sLine & Space(30) & ";" 'blank;

        ' add netto amounts for all payments in the batch where statuscode <> "-1"

        nAmount = 0
        sCurrency = ""

        ' NETTO and TOTALED share NOTI_NotificationAttention. Running this after the 1565 routine
        ' overwrites TOTALED on the payments it sums, and the 1565 routine would then see those
        ' payments as unmarked again.
        For Each oPayment In oBatch.Payments
            If oPayment.NOTI_NotificationAttention <> "NETTO" Then
                If sCurrency = "" Then
                    sCurrency = oPayment.MON_InvoiceCurrency
                End If
                If oPayment.MON_InvoiceCurrency = sCurrency Then
                    If oPayment.StatusCode <> "-1" Then  'Deleted 26.05.2020
                        ' This is the difference between invoiced and transferred amount. Invoice
                        ' 1000 with 970 transferred adds 30 and gives D. When more was transferred
                        ' than invoiced, the net is negative and goes to C.
                        nAmount = nAmount + oPayment.MON_InvoiceAmount - oPayment.MON_TransferredAmount
                    End If
                    oPayment.NOTI_NotificationAttention = "NETTO"
                End If
            End If
        Next oPayment

        ' Math.Abs already drops the sign, so the Replace changes nothing and only the C/D column
        ' below carries the direction.
        sLine = sLine & PadLeft(Trim(Replace(Math.Abs(nAmount), "-", vbNullString)), 23, " ") & ";" 'Price without decimalpoint, alignment and negativecode, is found before

        If nAmount < 0 Then
            sLine = sLine & "C;"          'Netto, reduced
        Else
            sLine = sLine & "D;" 'Adjustments for Acc.balance will be made in the debit side
        End If

        sLine = sLine & sCurrency & ";" 'Valutakode
        sLine = sLine & Space(23) & ";" 'constant 0
        sLine = sLine & Space(15) & ";" '14 pos constant = 0 + delimiter
        sLine = sLine & Space(3) & ";" ' numerisk 3 posisjoner
        sLine = sLine & Space(35) & ";" ' AlfaNum 35 posisjoner

        sLine = sLine & PadRight("WEBGebyr" & Trim(Replace(oBatch.REF_Bank, ";", vbNullString)), 80, " ")
        sLine = sLine.Trim
        If sCurrency = "" Then
            sLine = ""
        End If
        WriteGLSpecialEvriTorPayPal_7781_Record = sLine

    End Function
    ''' <summary>
    ''' Builds a GL line for one invoice, with MATCH_ID as the account. For DRAVOBEX and the COAST
    ''' specials the first column can be B, depending on MATCH_ID and MyField. Which columns follow
    ''' the text depends on sSpecial and sDivision.
    ''' </summary>
    Private Function WriteGLRecord(ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal oClient As Client, ByVal sFreetext As String, ByVal sSpecial As String, ByVal sDivision As String, ByVal sGLAccount As String, ByVal sVoucherNo As String) As String
        ' make sure data are padded correct and are in correct order
        Dim sLine As String
        Dim sTxt As String
        Dim sExchangeRate As String

        If sSpecial = "DRAVOBEX" Or sSpecial = "COAST_TROMSO" Or sSpecial = "COAST" Then
            ' Elsegment;
            If Len(Trim(oInvoice.MATCH_ID)) = 3 Then
                ' A 3-character MATCH_ID gives B. The next test looks for MATCH_ID anywhere in one
                ' run of concatenated four-digit accounts, so a fragment spanning two accounts
                ' also gives B. An empty MATCH_ID gives B too, since InStr returns 1 for an empty
                ' search string.
                sLine = "B;" 'd-m-tag (*Companynumber*)
            ElseIf InStr("23802381238223832384238523861590159315951596", oInvoice.MATCH_ID) > 0 Then
                ' These accounts shall post into Syvadex
                sLine = "B;" 'd-m-tag (*Accountingsnumber*)
            ElseIf oInvoice.MyField = "PELBEVIA_TERMIN" And oInvoice.MON_Currency <> "NOK" And oInvoice.MON_Currency <> "" Then
                ' PROD00257 - One of the foreign invoices in a Pelbevia Norge Invoice
                sLine = "B;" 'd-m-tag (*Accountingsnumber*)
            Else
                sLine = "F;" 'd-m-tag (*Accountingsnumber*)
            End If
        Else
            sLine = "F;" 'd-m-tag (*Accountingsnumber*)
        End If

        sLine = sLine & "A;" 'd-m-tag (*Accountingsnumber*)

        If Len(oClient.Division) = 0 Then
            sLine = sLine & Space(8) & ";"
        Else
            sLine = sLine & PadRight(oClient.Division, 8, " ") & ";" 'Option 5
        End If

        If sSpecial = "DRAVOBEX" Or sSpecial = "COAST_TROMSO" Or sSpecial = "COAST" Or sSpecial = "EVRITOR" Or sSpecial = "EVRITOR_ADYEN" Then
            ' A hyphenated MATCH_ID is split: field 2 fills this client column and field 1 becomes
            ' the account further down. "1500-110" gives account 1500 and client 110. Without a
            ' hyphen the client column is blank.
            If InStr(1, oInvoice.MATCH_ID, "-") > 0 Then
                ' Account to post from NetBank, format 3-digits Companynumbers and 4 digits accountnumber, separated with "-"
                sLine = sLine & PadRight(xDelim(Trim(oInvoice.MATCH_ID), "-", 2, "", "", ""), 8, " ") & ";"
            Else
                sLine = sLine & PadRight("", 8, " ") & ";"
            End If
        ElseIf sSpecial = "ZENRITIX" Then
            ' All payments gets same clientnumber even if they are mixed.
            ' Made Zenritix-solution to issue each Company with the clientnumber of the 1. client for this company in clients-list
            ' ======================================================================================================
            If sDivision = "M3" Then
                ' Total OU for Zenritix Metall Invoice;190 receivables
                sLine = sLine & PadRight("190", 8, " ") & ";"
            Else
                ' Norge OU, all other;090
                sLine = sLine & PadRight("090", 8, " ") & ";"
            End If

        ElseIf Trim(oClient.ClientNo) = "<>" Then
            ' No special client for CLIENTNO, use defaultvalue 090
            sLine = sLine & PadRight("090", 8, " ") & ";"
        ElseIf Trim(oClient.ClientNo) = "=" Then
            ' No special client for CLIENTNO, use defaultvalue 090
            sLine = sLine & PadRight("090", 8, " ") & ";"
        ElseIf sSpecial = "EVSAREL_R" Or (sSpecial = "EVSAREL" And oClient.ClientNo = "412") Then
            ' For EvsarelNO : Amounts in NOK on compnr 412 shall be recorded to company 411
            sLine = sLine & PadRight("411", 8, " ") & ";"
        Else
            sLine = sLine & PadRight(oClient.ClientNo, 8, " ") & ";"
        End If

        sLine = sLine & PadRight(oClient.VoucherType, 10, " ") & ";"

        If EmptyString(sVoucherNo) Then
            sLine = sLine & PadRight(oPayment.VoucherNo, 20, " ") & ";"
        Else
            sLine = sLine & PadRight(sVoucherNo, 20, " ") & ";"
        End If

        ' Find correct date, some logic here
        ' ==================================
        sTxt = ""
        If oPayment.DATE_Value <> "19900101" Then
            sTxt = oPayment.DATE_Value
        Else
            If oPayment.DATE_Payment <> "19900101" Then
                sTxt = oPayment.DATE_Payment
            Else
                sTxt = DateToString(Now())
            End If
        End If

        sLine = sLine & sTxt & ";" 'Date for processing

        ' 2nd Date
        ' ================================
        sTxt = ""

        If oPayment.DATE_Payment <> "19900101" Then
            sTxt = oPayment.DATE_Payment
        Else
            If oPayment.DATE_Value <> "19900101" Then
                sTxt = oPayment.DATE_Value
            Else
                sTxt = DateToString(Now())
            End If
        End If

        sLine = sLine & sTxt & ";" '2nd Date

        ' at least MATCH_ID in Pelbevia-case
        If sSpecial = "DRAVOBEX" Or sSpecial = "COAST_TROMSO" Or sSpecial = "COAST" Then
            ' This must split MATCH_ID the same way as the client column above. A MATCH_ID without
            ' "-" is written whole.
            If InStr(1, oInvoice.MATCH_ID, "-") > 0 Then
                ' Account to post from NetBank, format 3-digits Companynumbers and 4 digits accountnumber, separated with "-"
                sLine = sLine & PadRight(xDelim(Trim(oInvoice.MATCH_ID), "-", 1, "", "", ""), 45, " ") & ";"
            Else
                sLine = sLine & PadRight(oInvoice.MATCH_ID, 45, " ") & ";"
            End If
        Else
            sLine = sLine & PadRight(oInvoice.MATCH_ID, 45, " ") & ";" '45 characters GL_Account;
        End If

        If oInvoice.MATCH_ClientNo = "DISCOUNT_ZENRITIX" Then
            sLine = sLine & PadRight(oInvoice.InvoiceNo, 25, " ") & ";" ' Customer account no
        Else
            sLine = sLine & Space(25) & ";" 'blank
        End If

        sLine = sLine & Space(25) & ";" 'blank
        sLine = sLine & Space(30) & ";" 'blank;

        ' Nonzero currency amounts use the invoice's own currency, except for DRAVOBEX and the
        ' COAST specials. A positive amount is C and a negative one D. Int rounds toward minus
        ' infinity, so 1234.7 is written as 1234 and -1234.5 as 1235.
        If oInvoice.MON_CurrencyAmount > 0 And sSpecial <> "DRAVOBEX" And sSpecial <> "COAST_TROMSO" And sSpecial <> "COAST" Then
            ' Changed causing German Factoring

            sLine = sLine & PadLeft(Trim(Replace(Int(oInvoice.MON_CurrencyAmount), "-", vbNullString)), 23, " ") & ";" 'Price without decimalpoint, alignment and negativecode, is found before
            sLine = sLine & "C;"
            sLine = sLine & oInvoice.MON_Currency & ";" 'Valutakode 
            sLine = sLine & Space(23) & ";" ' Valutabeløp

        ElseIf oInvoice.MON_CurrencyAmount < 0 And sSpecial <> "DRAVOBEX" And sSpecial <> "COAST_TROMSO" And sSpecial <> "COAST" Then
            ' Changed causing German Factoring
            sLine = sLine & PadLeft(Trim(Replace(Int(oInvoice.MON_CurrencyAmount), "-", vbNullString)), 23, " ") & ";" 'Price without decimalpoint, alignment and negativecode, is found before
            sLine = sLine & "D;"
            sLine = sLine & oInvoice.MON_Currency & ";" 'Valutakode
            sLine = sLine & Space(23) & ";" ' Valutabeløp
        Else
            ' Normalflyt og Marintech-flyt (ikke currency)
            sLine = sLine & PadLeft(Trim(Replace(Int(oInvoice.MON_InvoiceAmount), "-", vbNullString)), 23, " ") & ";" 'Price without decimalpoint, alignment and negativecode, is found before
            ' Customer-side lines take the opposite side to the bank line: negative amounts are D,
            ' zero and positive are C.
            If oInvoice.MON_InvoiceAmount < 0 Then
                sLine = sLine & "D;"
            Else
                sLine = sLine & "C;"
            End If
            If sSpecial = "DRAVOBEX" Or sSpecial = "COAST_TROMSO" Or sSpecial = "COAST" Then
                If oInvoice.MyField = "SYVADEX_TERMIN" Or oInvoice.MyField = "PELBEVIA_TERMIN" Then
                    ' A TERMIN invoice with a 3-character Extra1 uses Extra1 as the currency and
                    ' MON_AccountAmount as the currency amount. Otherwise a 3-character
                    ' MON_Currency is used with MON_CurrencyAmount, and failing that NOK with a
                    ' blank amount.
                    If Len(oInvoice.Extra1) = 3 Then
                        sLine = sLine & oInvoice.Extra1 & ";" ' currency code
                        sLine = sLine & PadLeft(Trim(Replace(oInvoice.MON_AccountAmount, "-", vbNullString)), 23, " ") & ";" 'Price without decimalpoint, alignment and negativecode, is found before
                    ElseIf Len(oInvoice.MON_Currency) = 3 Then
                        sLine = sLine & oInvoice.MON_Currency & ";" ' currency code
                        sLine = sLine & PadLeft(Trim(Replace(oInvoice.MON_CurrencyAmount, "-", vbNullString)), 23, " ") & ";" 'Price without decimalpoint, alignment and negativecode, is found before
                    Else
                        sLine = sLine & "NOK;"
                        sLine = sLine & Space(23) & ";" 'Valutabeløp
                    End If
                Else
                    If Len(oPayment.MON_InvoiceCurrency) = 3 Then
                        sLine = sLine & oPayment.MON_InvoiceCurrency & ";" 'Valutakode
                    Else
                        sLine = sLine & "NOK;" 'Valutakode
                    End If
                    sLine = sLine & Space(23) & ";" 'Valutabeløp
                End If

            Else
                If Len(oPayment.MON_InvoiceCurrency) = 3 Then
                    sLine = sLine & oPayment.MON_InvoiceCurrency & ";" 'Valutakoder
                Else
                    sLine = sLine & "NOK;" 'Valutakoder
                End If

                sLine = sLine & Space(23) & ";" 'Valutabeløp
            End If
        End If

        ' Str always writes "." as the decimal separator and a leading space for positive numbers,
        ' which Trim removes. A rate of 9.5 becomes "9.5" and then "9.50000000"; a whole rate of
        ' 10 has no dot and becomes "10.00000000".
        sExchangeRate = Replace(Trim(Str(oPayment.MON_LocalExchRate)), ",", ".")
        ' ensure that length is 9 digits (i. 6302,4711111)
        If InStr(1, sExchangeRate, ".") > 0 Then
            ' Everything from the dot on is zero-filled to nine characters, which gives eight
            ' decimals.
            sExchangeRate = Left(sExchangeRate, InStr(1, sExchangeRate, ".") - 1) & PadRight(Mid(sExchangeRate, InStr(1, sExchangeRate, ".")), 9, "0")
        Else
            sExchangeRate = sExchangeRate & ".00000000"
        End If

        sLine = sLine & PadRight(sExchangeRate, 15, " ") & ";" 'Valutakurs 14 pos. + delimiter

        sLine = sLine & Space(3) & ";"  ' numerisk 3 posisjoner

        'Alfanum 35 pos.
        If sSpecial = "EVRITOR" And IsNumeric(oPayment.E_Name) And Len(Trim(oPayment.E_Name)) > 10 Then
            ' A numeric E_Name longer than 10 characters is cut to its first 10 non-space
            ' characters and prefixed with "x". For example "12345 678901" becomes "x1234567890".
            sLine = sLine & PadRight(Replace(Replace("x" & Left(Replace(oPayment.E_Name, " ", ""), 10), ";", ""), Chr(157), ""), 35, " ") & ";" ' replace ";" and char(157)
        Else
            sLine = sLine & PadRight(Replace(Replace(oPayment.E_Name, ";", ""), Chr(157), ""), 35, " ") & ";" ' replace ";" and char(157)
        End If


        If Trim(oInvoice.MyField) = "SYVADEX_TERMIN" Or Trim(oInvoice.MyField) = "PELBEVIA_TERMIN" Then
            sLine = sLine & PadRight("VALUTATERMIN", 80, " ")
        ElseIf sSpecial = "EVRITOR_ADYEN" And (oInvoice.MATCH_ID = "2950" Or oInvoice.MATCH_ID = "1591" Or oInvoice.MATCH_ID = "7781" Or oInvoice.MATCH_ID = "25350" Or oInvoice.MATCH_ID = "25351" Or oInvoice.MATCH_ID = "80401" Or oInvoice.MATCH_ID = "15251") Then
            ' For these EVRITOR_ADYEN accounts the text is the invoice's first free text instead
            ' of sFreetext, followed by the payment's Unique_PaymentID in brackets. Freetexts is
            ' indexed from 1.
            If oInvoice.Freetexts.Count > 0 Then
                sLine = sLine & PadRight(oInvoice.Freetexts.Item(1).Text & " (" & oPayment.Unique_PaymentID & ")", 80, " ")
            Else
                sLine = sLine & PadRight(" (" & oPayment.Unique_PaymentID & ")", 80, " ")
            End If
        Else
            ' Only 70 characters of text are kept so that " (" & Unique_PaymentID & ")" still fits
            ' in 80; a 7-character id fills the field exactly.
            If sSpecial = "EVRITOR" Or sSpecial = "EVRITOR_ADYEN" Then
                ' only room for 70 positions in Agresso
                sLine = sLine & PadRight(Left(Replace(Replace(sFreetext, ";", ""), Chr(157), ""), 70) & " (" & oPayment.Unique_PaymentID & ")", 80, " ")
            Else
                sLine = sLine & PadRight(Replace(Replace(sFreetext, ";", ""), Chr(157), ""), 80, " ")
            End If
        End If


        ' No Care about Profileadjustments when special columns are added
        If sSpecial = "BUTIKKDRIFT_VIPPS" Or sSpecial = "BUTIKKDRIFT_Teller" Then
            'Remove any Profileadjustment
            sLine = sLine.Trim
        End If

        ' Any invoice whose MyField is SYVADEX_TERMIN takes this branch whatever sSpecial is and
        ' writes MyField in the extra column. For DRAVOBEX this wins over the blank column below.
        If sSpecial = "COAST_TROMSO" Or sSpecial = "COAST" Or sSpecial = "FONDET FOR REGIONALE" Or Trim(oInvoice.MyField) = "SYVADEX_TERMIN" Then
            If EmptyString(oInvoice.MyField) Then
                ' Remove all special additions
                sLine = sLine & ";" & Space(50)
            Else
                sLine = sLine & ";" & PadRight(oInvoice.MyField, 50, " ")
            End If
        ElseIf sSpecial = "DRAVOBEX" Then
            ' Remove all special additions
            sLine = sLine & ";" & Space(50)
        ElseIf sDivision = "M3" Then
            sLine = sLine & ";" & PadRight(xDelim(sGLAccount, "-", 1, "", "", ""), 50, " ")
        ElseIf sSpecial = "EVRITOR" Then
            sLine = sLine & ";"
            sLine = sLine & Space(10) & ";"
        End If


        WriteGLRecord = sLine

    End Function
    ''' <summary>
    ''' Builds a supplier line (L/A). The invoice's CustomerNo is the account and InvoiceNo fills
    ''' the next column. Negative invoice amounts go to D and the rest to C, and any client in the
    ''' M3 division gets one more column.
    ''' </summary>
    Private Function WriteSupplierRecord(ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal oClient As Client, ByVal sFreetext As String, ByVal sSpecial As String, ByVal sDivision As String, ByVal sGLAccount As String, ByVal sVoucherNo As String) As String
        ' make sure data are padded correct and are in correct order
        Dim sLine As String
        Dim sTxt As String
        Dim sExchangeRate As String

        sLine = "L;" 'd-m-tag (*Customer/SupplierNumber*)
        sLine = sLine & "A;" 'd-m-tag (*Customer/SupplierNumber*)

        If Len(oClient.Division) = 0 Then
            sLine = sLine & Space(8) & ";"
        Else
            sLine = sLine & PadRight(oClient.Division, 8, " ") & ";" 'Option 5
        End If

        If sSpecial = "DRAVOBEX" Or sSpecial = "COAST_TROMSO" Or sSpecial = "COAST" Then
            sLine = sLine & PadRight("", 8, " ") & ";"
        ElseIf sSpecial = "ZENRITIX" Then
            ' All payments gets same clientnumber even if they are mixed.
            ' Made Zenritix-solution to issue each Company with the clientnumber of the 1. client for this company in clients-list
            ' ======================================================================================================
            If sDivision = "M3" Then
                ' Total OU for Zenritix Norge
                ' Changed from "180" 13.06.2018
                sLine = sLine & PadRight("190", 8, " ") & ";"
            Else
                ' Norge OU, all other
                sLine = sLine & PadRight("090", 8, " ") & ";"
            End If
        ElseIf Trim(oClient.ClientNo) = "<>" Then
            ' No special client for CLIENTNO, use defaultvalue 090
            sLine = sLine & PadRight("090", 8, " ") & ";"
        ElseIf Trim(oClient.ClientNo) = "=" Then
            ' No special client for CLIENTNO, use defaultvalue 090
            sLine = sLine & PadRight("090", 8, " ") & ";"
        Else
            sLine = sLine & PadRight(oClient.ClientNo, 8, " ") & ";"
        End If

        sLine = sLine & PadRight(oClient.VoucherType, 10, " ") & ";"

        If EmptyString(sVoucherNo) Then
            sLine = sLine & PadRight(oPayment.VoucherNo, 20, " ") & ";"
        Else
            sLine = sLine & PadRight(sVoucherNo, 20, " ") & ";"
        End If

        ' Find correct date, som logic here
        ' =================================
        sTxt = ""
        If oPayment.DATE_Value <> "19900101" Then
            sTxt = oPayment.DATE_Value
        Else
            If oPayment.DATE_Payment <> "19900101" Then
                sTxt = oPayment.DATE_Payment
            Else
                sTxt = DateToString(Now())
            End If
        End If

        sLine = sLine & sTxt & ";" 'Date

        sTxt = ""
        If oPayment.DATE_Payment <> "19900101" Then
            sTxt = oPayment.DATE_Payment
        Else
            If oPayment.DATE_Value <> "19900101" Then
                sTxt = oPayment.DATE_Value
            Else
                sTxt = DateToString(Now())
            End If
        End If
        sLine = sLine & sTxt & ";" 'Date

        sLine = sLine & PadRight(oInvoice.CustomerNo, 45, " ") & ";" 'Customer / Supplier number
        sLine = sLine & PadRight(oInvoice.InvoiceNo, 25, " ") & ";" 'Invoice_No
        sLine = sLine & Space(25) & ";" ' Cash_discount
        sLine = sLine & Space(30) & ";" ' Repurchase agreement number
        sLine = sLine & PadLeft(Trim(Replace(oInvoice.MON_InvoiceAmount, "-", "")), 23, " ") & ";" 'Price without decimalpoint, alignment and negativecode, is found before
        If oInvoice.MON_InvoiceAmount < 0 Then
            sLine = sLine & "D;"
        Else
            sLine = sLine & "C;"
        End If

        If Len(oPayment.MON_InvoiceCurrency) = 3 Then
            sLine = sLine & oPayment.MON_InvoiceCurrency & ";" 'Valutakoder
        Else
            sLine = sLine & "NOK;" 'Valutakoder
        End If

        sLine = sLine & Space(23) & ";" 'Valutabeløp

        sExchangeRate = Replace(Trim(Str(oPayment.MON_LocalExchRate)), ",", ".")
        ' ensure that length is 9 digits (i. 6302,4711111)
        If InStr(1, sExchangeRate, ".") > 0 Then
            sExchangeRate = Left(sExchangeRate, InStr(1, sExchangeRate, ".") - 1) & PadRight(Mid(sExchangeRate, InStr(1, sExchangeRate, ".")), 9, "0")
        Else
            sExchangeRate = sExchangeRate & ".00000000"
        End If

        sLine = sLine & PadRight(sExchangeRate, 15, " ") & ";" 'Valutakurs 14 pos. + delimiter
        sLine = sLine & Space(3) & ";"  ' numerisk 3 posisjoner

        sLine = sLine & PadRight(Replace(Replace(oPayment.E_Name, ";", ""), Chr(157), ""), 35, " ") & ";" ' replace ";" and char(157)
        sLine = sLine & PadRight(Replace(Replace(sFreetext, ";", ""), Chr(157), ""), 80, " ")
        If sSpecial = "DRAVOBEX" Or sSpecial = "COAST_TROMSO" Or sSpecial = "COAST" Or sSpecial = "FONDET FOR REGIONALE" Then
            ' Remove all special additions
            If EmptyString(oInvoice.MyField) Then
                ' Remove all special additions
                sLine = sLine & ";" & Space(50)
            Else
                sLine = sLine & ";" & PadRight(oInvoice.MyField, 50, " ")
            End If

        ElseIf sDivision = "M3" Then
            sLine = sLine & ";" & PadRight(xDelim(sGLAccount, "-", 1, "", "", ""), 50, " ")
        End If

        WriteSupplierRecord = sLine

    End Function
    Private Function WriteCustomerRecord(ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal oClient As Client, ByVal sFreetext As String, ByVal sSpecial As String, ByVal sDivision As String, ByVal sGLAccount As String, ByVal sVoucherNo As String, ByVal sGLResultAccount As String) As String

        ' make sure data are padded correct and are in correct order
        Dim sLine As String = ""
        Dim sExchangeRate As String
        Dim oFreetext As Freetext
        Dim sTxt As String

        ' Set DCcode "K" or "R"
        If oInvoice.MATCH_ClientNo = "DISCOUNT_ZENRITIX" Or sSpecial = "EVSAREL_R" Then
            sLine = "R;"
        ElseIf sSpecial = "BUTIKKDRIFT_TELLER" Then
            sLine = "F;"
        Else
            sLine = "K;"
        End If

        If oInvoice.MATCH_Matched = True Then
            If oInvoice.MATCH_PartlyPaid = True Then
                sLine = sLine & "D;" ' partly Match
            Else
                sLine = sLine & "A;" ' Full match
            End If
        Else
            ' opd 26.04.2016
            sLine = sLine & "I;" ' No match at all

        End If

        If Len(oClient.Division) = 0 Then
            sLine = sLine & Space(8) & ";"
        Else
            sLine = sLine & PadRight(oClient.Division, 8, " ") & ";" 'Option 5
        End If

        If sSpecial = "DRAVOBEX" Or sSpecial = "COAST_TROMSO" Or sSpecial = "COAST" Or sSpecial = "EVRITOR" Or sSpecial = "EVRITOR_PAYPAL" Or sSpecial = "EVRITOR_ADYEN" Or sSpecial = "EVRITOR_KLARNA" Then
            sLine = sLine & PadRight("", 8, " ") & ";"
        ElseIf sSpecial = "ZENRITIX" Then
            ' All payments gets same clientnumber even if they are mixed.
            ' Made Zenritix-solution to issue each Company with the clientnumber of the 1. client for this company in clients-list
            ' ======================================================================================================
            If sDivision = "M3" Then
                ' Total OU for Zenritix Norge
                sLine = sLine & PadRight("190", 8, " ") & ";"
            Else
                ' Norge OU, all other
                sLine = sLine & PadRight("090", 8, " ") & ";"
            End If
        ElseIf sSpecial = "SOLVETRO_INNBETALINGER" Then
            ' SOLVETRO_INNBETALINGER takes the client from field 2 of MyField split on "|". "X|250"
            ' gives client 250.
            sLine = sLine & PadRight(xDelim(oInvoice.MyField, "|", 2, "", "", ""), 8, " ") & ";"
        ElseIf Trim(oClient.ClientNo) = "<>" Then
            ' No special client for CLIENTNO, use defaultvalue 090
            sLine = sLine & PadRight("090", 8, " ") & ";"
        ElseIf Trim(oClient.ClientNo) = "=" Then
            ' No special client for CLIENTNO, use defaultvalue 090
            sLine = sLine & PadRight("090", 8, " ") & ";"
        ElseIf sSpecial = "EVSAREL_R" Or (sSpecial = "EVSAREL" And oClient.ClientNo = "412") Then
            ' For EvsarelNO : Amounts in NOK on compnr 412 shall be recorded to company 411
            sLine = sLine & PadRight("411", 8, " ") & ";"
        Else
            sLine = sLine & PadRight(oClient.ClientNo, 8, " ") & ";"
        End If

        If sSpecial = "SOLVETRO_INNBETALINGER" Then
            ' Hardcode to INBA for SOLVETRO_INNBETALINGER
            sLine = sLine & PadRight("INBA", 10, " ") & ";"
        Else
            sLine = sLine & PadRight(oClient.VoucherType, 10, " ") & ";"
        End If

        If EmptyString(sVoucherNo) Then
            sLine = sLine & PadRight(oPayment.VoucherNo, 20, " ") & ";"
        Else
            sLine = sLine & PadRight(sVoucherNo, 20, " ") & ";"
        End If

        ' Find correct date, some logic here
        ' ==================================
        sTxt = ""
        If oPayment.DATE_Value <> "19900101" Then
            sTxt = oPayment.DATE_Value
        Else
            If oPayment.DATE_Payment <> "19900101" Then
                sTxt = oPayment.DATE_Payment
            Else
                sTxt = DateToString(Now())
            End If
        End If

        sLine = sLine & sTxt & ";" 'Date for processing

        ' 2nd Date
        ' ================================
        sTxt = ""

        If oPayment.DATE_Payment <> "19900101" Then
            sTxt = oPayment.DATE_Payment
        Else
            If oPayment.DATE_Value <> "19900101" Then
                sTxt = oPayment.DATE_Value
            Else
                sTxt = DateToString(Now())
            End If
        End If

        sLine = sLine & sTxt & ";" '2ndDate


        If sSpecial = "EVSAREL_R" Then
            If oClient.ClientNo = "411" Then
                ' opd 02.12.2016 , instead of setting to EmptyString, set to
                sLine = sLine & PadRight(sGLAccount, 45, " ") & ";" '45 characters GL_Account;
            Else
                sLine = sLine & PadRight(sGLResultAccount, 45, " ") & ";" '45 characters GL_Account;
            End If
        Else
            sLine = sLine & PadRight(oInvoice.CustomerNo, 45, " ") & ";" '45 characters 'Customer account no
        End If

        ' The parentheses keep the KLARNA/PAYEX test tied to EVRITOR; the other three specials
        ' take this branch unconditionally. The column holds the first 9 characters of MATCH_ID,
        ' or blanks when MATCH_ID equals CustomerNo.
        If sSpecial = "EVRITOR" And ((oInvoice.MyField = "KLARNA") Or InStr(oPayment.E_Name, "KLARNA") > 0 Or oInvoice.MyField = "PAYEX") Or sSpecial = "EVRITOR_PAYPAL" Or sSpecial = "EVRITOR_ADYEN" Or sSpecial = "EVRITOR_KLARNA" Then
            If oInvoice.MATCH_ID <> oInvoice.CustomerNo Then
                sLine = sLine & PadRight(Left(oInvoice.MATCH_ID, 9), 25, " ") & ";" 'InvoiceNo
            Else
                sLine = sLine & Space(25) & ";" 'InvoiceNo
            End If
        Else
            sLine = sLine & PadRight(oInvoice.InvoiceNo, 25, " ") & ";" 'InvoiceNo
        End If

        ' For OCR or autogiro payments without a MATCH_ID, the invoice's Unique_Id is written
        ' right-aligned in this column instead of MATCH_ID.
        If (IsOCR(oPayment.PayCode) Or IsAutogiro(oPayment.PayCode)) And EmptyString(oInvoice.MATCH_ID) Then
            sLine = sLine & PadLeft(oInvoice.Unique_Id, 25, " ") & ";" 'CashDiscount Securities
        ElseIf sSpecial = "BUTIKKDRIFT_TELLER" Then
            sLine = sLine & Space(25) & ";" 'Skal hentes fra telleband
        ElseIf sSpecial = "EVRITOR" Or sSpecial = "EVRITOR_PAYPAL" Or sSpecial = "EVRITOR_ADYEN" Or sSpecial = "EVRITOR_KLARNA" Then
            ' For EvriTor : Both incoming Payment and employeenumber is original matchedkunde
            sLine = sLine & PadLeft(KeepNumericsOnly(oInvoice.MATCH_ID), 25, " ") & ";" 'InvoiceNo
        Else
            sLine = sLine & PadLeft(oInvoice.MATCH_ID, 25, " ") & ";" 'InvoiceNo
        End If

        ' Unique_ERPID is written only when the payment is not matched at all; in all other cases
        ' the 30 characters are blank.
        If oPayment.MATCH_Matched = BabelFiles.MatchStatus.NotMatched Then
            sLine = sLine & PadLeft(oPayment.Unique_ERPID, 30, " ") & ";"  'd-m-tag 10  (Recordreference)
        Else
            sLine = sLine & Space(30) & ";" 'd-m-tag 10
        End If


        sLine = sLine & PadLeft(Trim(Replace(oInvoice.MON_InvoiceAmount, "-", "")), 23, " ") & ";" 'Price without decimalpoint, alignment and negativecode, is found before
        ' EVSAREL_R reverses the usual customer-side mapping: negative is C, zero or positive is
        ' D.
        If sSpecial = "EVSAREL_R" Then
            If oInvoice.MON_InvoiceAmount < 0 Then
                sLine = sLine & "C;"
            Else
                sLine = sLine & "D;"
            End If
        Else
            If oInvoice.MON_InvoiceAmount < 0 Then
                sLine = sLine & "D;"
            Else
                sLine = sLine & "C;"
            End If
        End If


        If Len(oPayment.MON_InvoiceCurrency) = 3 Then
            sLine = sLine & oPayment.MON_InvoiceCurrency & ";" 'Valutakoder
        Else
            sLine = sLine & "NOK;" 'Valutakoder
        End If

        sLine = sLine & Space(23) & ";" 'Valutabeløp

        sExchangeRate = Replace(Trim(Str(oPayment.MON_LocalExchRate)), ",", ".")

        ' ensure that length is 9 digits (i. 6302,4711111)
        If InStr(1, sExchangeRate, ".") > 0 Then
            sExchangeRate = Left(sExchangeRate, InStr(1, sExchangeRate, ".") - 1) & PadRight(Mid(sExchangeRate, InStr(1, sExchangeRate, ".")), 9, "0")
        Else
            sExchangeRate = sExchangeRate & ".00000000"

        End If

        ' For EVSAREL the exchange-rate column carries MyField, replacing the rate computed above.
        If sSpecial = "EVSAREL" Then
            ' added 03.05.2017 due to EvsarelNo
            ' For EvsarelNO : Amounts in NOK on compnr 412 shall be recorded to company 411
            sExchangeRate = oInvoice.MyField
        End If


        sLine = sLine & PadRight(sExchangeRate, 15, " ") & ";" 'Valutakurs 14 pos. + delimiter

        sLine = sLine & Space(3) & ";"  ' numerisk 3 posisjoner

        'Alfanum 35 pos.
        If sSpecial = "EVRITOR" And IsNumeric(oPayment.E_Name) And Len(Trim(oPayment.E_Name)) > 10 Then

            ' Same numeric E_Name rule as the GL line: the first 10 non-space characters with an
            ' "x" in front.
            sLine = sLine & PadRight(Replace(Replace("x" & Left(Replace(oPayment.E_Name, " ", ""), 10), ";", ""), Chr(157), ""), 35, " ") & ";" ' replace ";" and char(157)
        Else
            sLine = sLine & PadRight(Replace(Replace(oPayment.E_Name, ";", ""), Chr(157), ""), 35, " ") & ";" ' replace ";" and char(157)

        End If

        If sSpecial = "SELMEMEX" And IsOCR(oPayment.PayCode) Then
            ' special1.1 Kunde kan ikke kjøre med KID nummer (Referanse 7226). Vi ønsker at dere legger inn et sp. 
            ' Kundenummer og fakturanummer vil vise hvilke faktura kreditnota går til. "
            ' Denne funksjonen er iverksatt 23.01.2019

            sFreetext = ""
            ' The text is rebuilt from qualifier "4" free texts only, and the sFreetext passed in
            ' is dropped.
            For Each oFreetext In oInvoice.Freetexts
                If oFreetext.Qualifier = "4" Then
                    sFreetext = sFreetext & oFreetext.Text
                End If
            Next oFreetext

            ' When this invoice has no Unique_Id, the Unique_Id of the payment's first invoice
            ' goes in front of the text. Invoices is indexed from 1.
            If Trim(oInvoice.Unique_Id) = "" Then
                sFreetext = oPayment.Invoices(1).Unique_Id & " " & sFreetext
            End If


            sLine = sLine & PadRight(Replace(Replace(oInvoice.Unique_Id & " " & sFreetext, ";", ""), Chr(157), ""), 80, " ")

        ElseIf sSpecial = "BUTIKKDRIFT_TELLER" Then
            ' For BeadingClients, moving some of the info to SpecialRecords
            If oInvoice.Freetexts.Count > 3 Then
                ' New code 26.09.2017
                sFreetext = oPayment.REF_Bank1 & " " & oClient.ClientNo
            Else
                sFreetext = oPayment.REF_Bank1 & " " & oClient.ClientNo
            End If

            sLine = sLine & PadRight(Replace(Replace(sFreetext, ";", ""), Chr(157), ""), 80, " ")

            ' remove any spaces in front and back;
            sLine = Trim(sLine)

        ElseIf sSpecial = "EVRITOR" Or sSpecial = "EVRITOR_ADYEN" Then

            ' For EVRITOR_ADYEN the text is cut to the part before the first "-". When there is
            ' no "-", the first invoice free text replaces it if one exists; otherwise sFreetext
            ' stays as passed.
            If sSpecial = "EVRITOR_ADYEN" Then
                ' Ensure Freetext only has the number from Paypal
                ' Will sometimes have a "-"
                If InStr(sFreetext, "-") > 0 Then
                    sFreetext = xDelim(sFreetext, "-", 1, "", "", "")
                Else
                    If oInvoice.Freetexts.Count > 0 Then
                        sFreetext = oInvoice.Freetexts.Item(1).Text
                    End If
                End If
            End If

            ' Same rule as the GL line: 70 characters of text, then the payment id in brackets.
            sLine = sLine & PadRight(Left(Replace(Replace(sFreetext, ";", ""), Chr(157), ""), 70) & " (" & oPayment.Unique_PaymentID & ")", 80, " ")
        Else
            sLine = sLine & PadRight(Replace(Replace(sFreetext, ";", ""), Chr(157), ""), 80, " ")
        End If

        If sSpecial = "DRAVOBEX" Or sSpecial = "COAST_TROMSO" Or sSpecial = "COAST" Or sSpecial = "FONDET FOR REGIONALE" Then
            If EmptyString(oInvoice.MyField) Then
                ' Remove all special additions
                sLine = sLine & ";" & Space(50)
            Else
                sLine = sLine & ";" & PadRight(oInvoice.MyField, 50, " ")
            End If
        ElseIf sDivision = "M3" Then
            sLine = sLine & ";" & PadRight(xDelim(sGLAccount, "-", 1, "", "", ""), 50, " ")
        ElseIf sSpecial = "SOLVETRO_INNBETALINGER" Then
            ' Add todays date as Freetext in column 26 for SOLVETRO
            sLine = sLine & ";" & PadRight(Format(Date.Today, "MMdd"), 50, " ")

        ElseIf sSpecial = "EVRITOR" Or sSpecial = "EVRITOR_PAYPAL" Or sSpecial = "EVRITOR_ADYEN" Or sSpecial = "EVRITOR_KLARNA" Then

            ' 06.07.2017 - new test

            ' changed 23.12.2019
            If oPayment.E_Name Is Nothing Then
                ' E_Name must not be Nothing when .ToUpper runs below, or that call throws. This
                ' also writes "" back onto the payment object.
                oPayment.E_Name = ""
            End If

            ' A LINDORFF bank reference, or LINDORFF anywhere in the payer name, fills this
            ' 10-character column; otherwise it is blank.
            If oInvoice.REF_Bank = "LINDORFF" Or InStr(oPayment.E_Name.ToUpper, "LINDORFF") > 0 Then
                sLine = sLine & ";" & "LINDORFF  "
            Else
                sLine = sLine & ";" & Space(10)
            End If

            sLine = sLine & ";" & PadRight(oInvoice.Dim2, 10, " ")

            If EmptyString(oPayment.E_Name) Then
                oPayment.E_Name = ""   ' Must be set if want to use "And" in below test
            End If
            ' supplier
            If sSpecial = "EVRITOR" And ((oInvoice.MyField = "KLARNA") Or InStr(oPayment.E_Name, "KLARNA") > 0 Or InStr(oPayment.E_Name.ToUpper, "ADYEN") > 0 Or InStr(oPayment.E_Name.ToUpper, "WELLS FARGO BANK") > 0) Or sSpecial = "EVRITOR_PAYPAL" Or sSpecial = "EVRITOR_ADYEN" Or sSpecial = "EVRITOR_KLARNA" Then

                ' The 12-character column takes the first candidate that fits. The order is
                ' MyField not starting with two numeric characters, then a MyField of at most 9
                ' characters that passes vbIsNumeric. Next comes InvoiceNo not starting with two
                ' numeric characters. Last is the first free text, if it has two non-numeric
                ' characters followed by 8 numeric ones, or starts with 8 numeric ones. Otherwise
                ' the column is blank.
                If (Not EmptyString(oInvoice.MyField)) And (Not vbIsNumeric(Left(oInvoice.MyField, 2), "")) Then

                    sLine = sLine & ";" & PadRight(oInvoice.MyField, 12, " ")
                ElseIf (Not EmptyString(oInvoice.MyField)) And vbIsNumeric(Left(oInvoice.MyField, 9), "") And Len(oInvoice.MyField) < 10 Then

                    sLine = sLine & ";" & PadRight(oInvoice.MyField, 12, " ")
                    ' customeinvoiceNo
                ElseIf (Not EmptyString(oInvoice.InvoiceNo)) And (Not vbIsNumeric(Left(oInvoice.InvoiceNo, 2), "")) Then

                    sLine = sLine & ";" & PadRight(oInvoice.InvoiceNo, 12, " ")
                    ' New 17.07.2017
                ElseIf oInvoice.Freetexts.Count > 0 Then
                    If ((Not vbIsNumeric(Left(oInvoice.Freetexts.Item(1).Text, 2), "")) And vbIsNumeric(Mid(oInvoice.Freetexts.Item(1).Text, 3, 8), "")) Or vbIsNumeric(Left(oInvoice.Freetexts.Item(1).Text, 8), "") Then
                        sLine = sLine & ";" & PadRight(oInvoice.Freetexts.Item(1).Text, 12, " ")
                    Else
                        sLine = sLine & ";" & Space(12)
                    End If
                Else
                    sLine = sLine & ";" & Space(12)
                End If
            Else
                sLine = sLine & ";" & Space(10)

            End If
        End If

        ' EVRITOR_ADYEN adds one more 10-character column with ExtraD1. The two profile names
        ' below do not get it, so their lines are one column shorter.
        If sSpecial = "EVRITOR_ADYEN" Then
            If oPayment.VB_Profile.CompanyName = "EvriTor US" Or oPayment.VB_Profile.CompanyName = "ECom USA" Then
                ' No extra column for the US companies
            Else
                ' ExtraD1 fills the extra column, padded to 10 characters.
                sLine = sLine & ";" & PadRight(oPayment.ExtraD1, 10, " ")
            End If
        End If

        WriteCustomerRecord = sLine

    End Function

    ''' <summary>
    ''' Builds the line for an unmatched amount. A GetNoMatchAccountType of 2 selects F; otherwise
    ''' EVSAREL_R gets R and the rest K. The second column is always I, and the NOK amount and
    ''' exchange-rate columns stay blank.
    ''' </summary>
    Private Function WriteNotMatchedRecord(ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal oClient As Client, ByVal sFreetext As String, ByVal sSpecial As String, ByVal sDivision As String, ByVal sGLAccount As String, ByVal sVoucherNo As String) As String

        ' make sure data are padded correct and are in correct order
        Dim sLine As String = ""
        Dim sExchangeRate, sDateProduction, sTmp As String
        Dim iFormatType As Short

        ' Set DCcode according to accountsetup from menu
        iFormatType = GetNoMatchAccountType(oPayment.VB_Profile.Company_ID, oClient.Client_ID)
        If iFormatType = 2 Then
            ' F is used only when the no-match account type for this company and client is 2.
            sLine = "F;" ' Reskontrol med balanseSaldo
        Else
            ' From 29.10.2014
            If sSpecial = "EVSAREL_R" Then
                sLine = "R;"
            Else

                ' All other unmatched lines get K, the same as ordinary customer lines.
                sLine = "K;" ' Reskontrol
            End If

        End If

        ' Set Amount transaksjontype
        sLine = sLine & "I;" 'd-m-tag 3  (ApplicationType)

        ' ========== Company ================
        If Len(oClient.Division) = 0 Then
            sLine = sLine & Space(8) & ";" 'd-m-tag 5
        Else
            sLine = sLine & PadRight(oClient.Division, 8, " ") & ";" 'd-m-tag 5 (Option 5)
        End If

        ' =========== Client ================
        If sSpecial = "DRAVOBEX" Or sSpecial = "COAST_TROMSO" Or sSpecial = "COAST" Or sSpecial = "EVRITOR" Or sSpecial = "EVRITOR_PAYPAL" Or sSpecial = "EVRITOR_ADYEN" Or sSpecial = "EVRITOR_KLARNA" Then
            sLine = sLine & PadRight("", 8, " ") & ";"
        ElseIf sSpecial = "ZENRITIX" Then
            If sDivision = "M3" Then
                ' Total OU for Zenritix Norge
                sLine = sLine & PadRight("190", 8, " ") & ";"
            Else
                ' Norge OU, all other
                sLine = sLine & PadRight("090", 8, " ") & ";"
            End If
        ElseIf Trim(oClient.ClientNo) = "<>" Then
            ' No special client for CLIENTNO, use defaultvalue 090
            sLine = sLine & PadRight("090", 8, " ") & ";"
        ElseIf Trim(oClient.ClientNo) = "=" Then
            ' No special client for CLIENTNO, use defaultvalue 090
            sLine = sLine & PadRight("090", 8, " ") & ";"
        ElseIf sSpecial = "EVSAREL_R" Or (sSpecial = "EVSAREL" And oClient.ClientNo = "412") Then
            ' For EvsarelNO : Amounts in NOK on compnr 412 shall be recorded to company 411
            sLine = sLine & PadRight("411", 8, " ") & ";"
        Else
            sLine = sLine & PadRight(oClient.ClientNo, 8, " ") & ";" 'd-m-tag 6 (*Companynumber*)
        End If

        sLine = sLine & PadRight(oClient.VoucherType, 10, " ") & ";" 'd-m-tag 7   (*Vouchertype*)

        If EmptyString(sVoucherNo) Then
            sLine = sLine & PadRight(oPayment.VoucherNo, 20, " ") & ";" 'd-m-tag 8    (SerialNumber)
        Else
            ' Vouchernumber sent as parameter, due to myField need for actual client
            sLine = sLine & PadRight(sVoucherNo, 20, " ") & ";" 'd-m-tag 8    (SerialNumber)
        End If


        ' Find correct date, some logic here
        ' ==================================
        sTmp = ""
        If oPayment.DATE_Value <> "19900101" Then
            sTmp = oPayment.DATE_Value
        Else
            If oPayment.DATE_Payment <> "19900101" Then
                sTmp = oPayment.DATE_Payment
            Else
                sTmp = DateToString(Now())
            End If
        End If

        sLine = sLine & sTmp & ";" 'd-m-tag 9    (1. Date for processing, YYYYMMDD)

        ' For ZENRITIX sTmp still holds the first date here, so both date columns get the same
        ' value.
        If sSpecial = "ZENRITIX" Then
            ' changed 30.01.2020
            ' Clients have different dates, but all invoices for a client -
            ' only Zenritix !!!!
            ' The 1. date is repeated as 2. date for ZENRITIX
        Else
            ' 2nd Date
            sTmp = Nothing

            If oPayment.DATE_Payment <> "19900101" Then
                sTmp = oPayment.DATE_Payment
            Else
                If oPayment.DATE_Value <> "19900101" Then
                    sTmp = oPayment.DATE_Value
                Else
                    sTmp = DateToString(Now())
                End If
            End If

        End If

        sLine = sLine & sTmp & ";" 'd-m-tag 10  (2. Date (if not same as 1. Date), YYYYMMDD)

        ' EVSAREL_R and the VIPPS specials post to sGLAccount; every other case uses MATCH_ID as
        ' the account.
        If sSpecial = "EVSAREL_R" Then
            sLine = sLine & PadRight(sGLAccount, 45, " ") & ";" 'd-m-tag 11  (Accountnumber)
        ElseIf sSpecial = "BUTIKKDRIFT_VIPPS" Or sSpecial = "EVRITOR_VIPPS" Then
            sLine = sLine & PadRight(sGLAccount, 45, " ") & ";" 'd-m-tag 11  (Accountnumber)
        Else
            sLine = sLine & PadRight(oInvoice.MATCH_ID, 45, " ") & ";" 'd-m-tag 11  (Accountnumber)
        End If

        sLine = sLine & Space(25) & ";" ' Customer account no not in use

        sLine = sLine & Space(25) & ";" 'Blank not in use

        If oPayment.MATCH_Matched = BabelFiles.MatchStatus.NotMatched Then
            sLine = sLine & PadLeft(oPayment.Unique_ERPID, 30, " ") & ";"  'd-m-tag 10
        Else
            sLine = sLine & Space(30) & ";" 'd-m-tag 10
        End If


        sLine = sLine & PadLeft(Trim(Replace(oInvoice.MON_InvoiceAmount, "-", "")), 23, " ") & ";" 'd-m-tag 14  (Amount in currency)

        If sSpecial = "EVSAREL_R" Then
            If oInvoice.MON_InvoiceAmount < 0 Then
                sLine = sLine & "C;"   ' Credit
            Else
                sLine = sLine & "D;"  ' Debit
            End If
        Else
            If oInvoice.MON_InvoiceAmount < 0 Then
                sLine = sLine & "D;"   ' Debit
            Else
                sLine = sLine & "C;"  ' Credit
            End If
        End If

        If Len(oPayment.MON_InvoiceCurrency) = 3 Then
            sLine = sLine & oPayment.MON_InvoiceCurrency & ";" 'd-m-tag 15   (Currency)
        Else
            sLine = sLine & "NOK;" ' d-m-tag 15   (Currency)
        End If

        sLine = sLine & Space(23) & ";" 'd-m-tag 16  (Amount in NOK)
        sLine = sLine & Space(15) & ";" 'd-m-tag 17  (ExchangeRate 14 pos + delimiter)
        sLine = sLine & Space(3) & ";" 'd-m-tag 18    numerisk 3 posisjoner

        'd-m-tag 19    Alfanum 35pos.  (Text)
        'd-m-tag 20    Alfanum 80pos.  (Text)

        sLine = sLine & PadRight(Replace(Replace(oPayment.E_Name, ";", ""), Chr(157), ""), 35, " ") & ";" ' replace ";" and char(157)

        ' For EVRITOR lines the text is InvoiceNo plus the payment id in brackets. Without an
        ' InvoiceNo it is 70 characters of sFreetext plus the id.
        If sSpecial = "EVRITOR" Or sSpecial = "EVRITOR_ADYEN" Then
            If Not EmptyString(oInvoice.InvoiceNo) Then
                sLine = sLine & PadRight(oInvoice.InvoiceNo & " (" & oPayment.Unique_PaymentID & ")", 80, " ")
            Else
                sLine = sLine & PadRight(Left(Replace(Replace(sFreetext, ";", ""), Chr(157), ""), 70) & " (" & oPayment.Unique_PaymentID & ")", 80, " ")
            End If
        Else
            sLine = sLine & PadRight(Replace(Replace(sFreetext, ";", ""), Chr(157), ""), 80, " ")
        End If

        ' No Care about Profileadjustments when special columns are added
        If sSpecial = "BUTIKKDRIFT_VIPPS" Or sSpecial = "BUTIKKDRIFT_Teller" Or sSpecial = "EVRITOR_VIPPS" Then
            'Remove any Profileadjustment
            sLine = sLine.Trim
        End If

        If sSpecial = "DRAVOBEX" Or sSpecial = "COAST_TROMSO" Or sSpecial = "COAST" Or sSpecial = "FONDET FOR REGIONALE" Then
            If EmptyString(oInvoice.MyField) Then
                ' Remove all special additions
                sLine = sLine & ";" & Space(50)
            Else
                sLine = sLine & ";" & PadRight(oInvoice.MyField, 50, " ")
            End If
        ElseIf sDivision = "M3" Then
            sLine = sLine & ";" & PadRight(xDelim(sGLAccount, "-", 1, "", "", ""), 50, " ")
        ElseIf sSpecial = "EVRITOR" Or sSpecial = "EVRITOR_KLARNA" Or sSpecial = "EVRITOR_PAYPAL" Or sSpecial = "EVRITOR_ADYEN" Then
            If EmptyString(oPayment.E_Name) Then
                ' "X" is written back onto the payment so .ToUpper below has a value. The supplier
                ' test further down then also sees "X".
                oPayment.E_Name = "X"
            End If

            If oInvoice.REF_Bank = "LINDORFF" Or InStr(oPayment.E_Name.ToUpper, "LINDORFF") > 0 Then
                sLine = sLine & ";" & "LINDORFF  "
            Else
                sLine = sLine & ";" & "          "
            End If
            sLine = sLine & ";" & Space(10)
        End If

        ' supplier
        If sSpecial = "EVRITOR" And ((oInvoice.MyField = "KLARNA") Or InStr(oPayment.E_Name, "KLARNA") > 0) Or sSpecial = "EVRITOR_PAYPAL" Or sSpecial = "EVRITOR_ADYEN" Or sSpecial = "EVRITOR_KLARNA" Then
            ' kode som stod i klientfilen - I klient-fila lå OurAccount til Profile1
            ' $CHART=1-5-020-4710 !5%b3$PRODUCT=13902

            ' Only copy Myfield if not of format #####
            If (Not EmptyString(oInvoice.MyField)) And (Not vbIsNumeric(Left(oInvoice.MyField, 2), "")) Then
                sLine = sLine & ";" & PadRight(oInvoice.MyField, 12, " ")

            ElseIf (Not EmptyString(oInvoice.MyField)) And vbIsNumeric(Left(oInvoice.MyField, 9), "") And Len(oInvoice.MyField) < 10 Then

                sLine = sLine & ";" & PadRight(oInvoice.MyField, 12, " ")

            ElseIf (Not EmptyString(oInvoice.InvoiceNo)) And (Not vbIsNumeric(Left(oInvoice.InvoiceNo, 2), "")) Then
                sLine = sLine & ";" & PadRight(oInvoice.InvoiceNo, 12, " ")
            ElseIf oInvoice.Freetexts.Count > 0 Then
                ' Here the whole text after the first two characters must pass vbIsNumeric, not
                ' just the next eight as in the customer line.
                If ((Not vbIsNumeric(Left(oInvoice.Freetexts.Item(1).Text, 2), "")) And vbIsNumeric(Mid(oInvoice.Freetexts.Item(1).Text, 3), "")) Or vbIsNumeric(Left(oInvoice.Freetexts.Item(1).Text, 8), "") Then
                    sLine = sLine & ";" & PadRight(oInvoice.Freetexts.Item(1).Text, 12, " ")
                Else
                    sLine = sLine & ";" & Space(12)
                End If
            Else
                sLine = sLine & ";" & Space(12)
            End If
        Else
            ' This column is added for every special outside the EVRITOR group, including
            ' DRAVOBEX and M3 lines that already got a 50-character column above.
            sLine = sLine & ";" & Space(10)
        End If

        If sSpecial = "EVRITOR_ADYEN" Then
            If oPayment.VB_Profile.CompanyName = "EvriTor US" Or oPayment.VB_Profile.CompanyName = "ECom USA" Then
                ' No extra column for the US companies
            Else
                sLine = sLine & ";" & PadRight(oPayment.ExtraD1, 10, " ")
            End If
        End If

        WriteNotMatchedRecord = sLine

    End Function

    ' NEW FUNCTIONS from 05.12.2014, PreIEC_14

    Private Function WriteGLBankRecord_ver2(ByVal oBatch As Batch, ByVal oPayment As Payment, ByVal oClient As Client, ByVal sGLAccount As String, ByVal sSpecial As String, ByVal sDivision As String, ByVal sBankAmount As String, ByVal sVoucherNo As String) As String
        ' make sure data are padded correct and are in correct order
        Dim sDCCode, sMON_TransferredAmount, sDATE_Payment, sDueDate As String
        Dim nAmount As Double
        Dim i As Short
        Dim sTxt As String
        Dim sLine As String

        ' Builds the ver2 bank line. It is always B with a blank application type and the plain
        ' ClientNo, and uses the same amount rule as WriteGLBankRecord. The text ends with ";" and
        ' thirteen blank columns, matching the ten dimension and three MyField columns of the
        ' other ver2 lines.
        sLine = "B;" 'd-m-tag 2    (Debit/Credit)
        sLine = sLine & " ;" 'd-m-tag 3    applicationtype = blank

        If Len(oClient.Division) = 0 Then
            sLine = sLine & Space(8) & ";"
        Else
            sLine = sLine & PadRight(oClient.Division, 8, " ") & ";" 'd-m-tag 5    (*Optional*)
        End If

        sLine = sLine & PadRight(oClient.ClientNo, 8, " ") & ";"

        sLine = sLine & PadRight(oClient.VoucherType, 10, " ") & ";"

        If EmptyString(sVoucherNo) Then
            sLine = sLine & PadRight(oPayment.VoucherNo, 20, " ") & ";"
        Else
            sLine = sLine & PadRight(sVoucherNo, 20, " ") & ";"
        End If

        ' Find correct date, some logic here
        ' ==================================
        sTxt = ""
        If oPayment.DATE_Value <> "19900101" Then
            sTxt = oPayment.DATE_Value
        Else
            If oPayment.DATE_Payment <> "19900101" Then
                sTxt = oPayment.DATE_Payment
            Else
                sTxt = DateToString(Now())
            End If
        End If

        sLine = sLine & sTxt & ";" 'Date for processing

        ' 2nd Date
        ' ================================
        sTxt = ""

        If oPayment.DATE_Payment <> "19900101" Then
            sTxt = oPayment.DATE_Payment
        Else
            If oPayment.DATE_Value <> "19900101" Then
                sTxt = oPayment.DATE_Value
            Else
                sTxt = DateToString(Now())
            End If
        End If

        sLine = sLine & sTxt & ";" '2nd Date

        sLine = sLine & PadRight(sGLAccount, 45, " ") & ";" '45 characters GL_Account;

        sLine = sLine & Space(25) & ";" 'blank
        sLine = sLine & Space(25) & ";" 'blank

        sLine = sLine & Space(30) & ";" 'blank;

        ' ========== Amount ===========
        ' OK, First check if we shall use the basis from payment amount, or if we shall
        ' use some balanseplan, passed on to the function
        If sBankAmount = "" Then
            ' First, add transferredamounts for all payments in the batch where statuscode = "-1"
            nAmount = oBatch.MON_InvoiceAmount  ' The original amount
            ' This loop reuses the oPayment parameter, so the currency and PayCode below come from
            ' the batch's last payment.
            For Each oPayment In oBatch.Payments
                If oPayment.StatusCode = "-1" Then
                    nAmount = nAmount - oPayment.MON_InvoiceAmount
                End If
            Next oPayment
            sLine = sLine & PadLeft(Trim(Replace(nAmount, "-", vbNullString)), 23, " ") & ";" 'Price without decimalpoint, alignment and negativecode, is found before
            If nAmount < 0 Then
                sLine = sLine & "C;"
            Else
                sLine = sLine & "D;"
            End If
        Else
            sLine = sLine & PadLeft(Replace(sBankAmount, "-", vbNullString), 23, " ") & ";" 'Price without decimalpoint, alignment and negativecode, is found before
            If Left(sBankAmount, 1) = "-" Then
                sLine = sLine & "C;"
            Else
                sLine = sLine & "D;"
            End If
        End If

        If Len(oPayment.MON_InvoiceCurrency) = 3 Then
            sLine = sLine & oPayment.MON_InvoiceCurrency & ";" 'Valutakode
        Else
            sLine = sLine & "NOK;" 'Valutakode
        End If

        sLine = sLine & Space(23) & ";" 'constant 0
        sLine = sLine & Space(15) & ";" '14 pos constant = 0 + delimiter
        sLine = sLine & Space(3) & ";" ' numerisk 3 posisjoner
        sLine = sLine & Space(35) & ";" ' AlfaNum 35 posisjoner

        If oPayment.PayCode = "670" Then
            sLine = sLine & PadRight("Valutatermin", 80, " ") & ";"
        Else
            sLine = sLine & PadRight(Trim(Replace(oBatch.REF_Bank, ";", vbNullString)), 80, " ") & ";"
        End If

        ' add spaces for the dimension and extra columns
        sLine = sLine & Space(10) & ";"
        sLine = sLine & Space(10) & ";"
        sLine = sLine & Space(10) & ";"
        sLine = sLine & Space(10) & ";"
        sLine = sLine & Space(10) & ";"
        sLine = sLine & Space(10) & ";"
        sLine = sLine & Space(10) & ";"
        sLine = sLine & Space(10) & ";"
        sLine = sLine & Space(10) & ";"
        sLine = sLine & Space(10) & ";"
        sLine = sLine & Space(50) & ";"
        sLine = sLine & Space(50) & ";"
        sLine = sLine & Space(50)

        WriteGLBankRecord_ver2 = sLine

    End Function
    ''' <summary>
    ''' Builds a GL line in the ver2 layout, ending with ten 10-character dimension columns and
    ''' three 50-character MyField columns. MATCH_ID is the account, and an empty MATCH_ID falls
    ''' back to sGLAccount. bPostAgainstObservationAccount swaps every D and C chosen below.
    ''' </summary>
    Private Function WriteGLRecord_ver2(ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal oClient As Client, ByVal sFreetext As String, ByVal sSpecial As String, ByVal sDivision As String, ByVal sGLAccount As String, ByVal sVoucherNo As String, ByVal bPostAgainstObservationAccount As Boolean, Optional ByVal nAmount As Double = 0, Optional ByVal bUsePassedAmount As Boolean = False) As String
        ' make sure data are padded correct and are in correct order
        Dim sLine As String
        Dim sTxt As String
        Dim sExchangeRate As String

        sLine = "F;" 'd-m-tag 2    (Debit/Credit)
        sLine = sLine & "A;" 'd-m-tag 3    Kontobetegnelse

        If Len(oClient.Division) = 0 Then
            sLine = sLine & Space(8) & ";" 'd-m-tag 5     (*Divisionsnumber*)
        Else
            sLine = sLine & PadRight(oClient.Division, 8, " ") & ";" 'd-m-tag 5     (*Divisionsnumber*)
        End If

        ' =========== Client ================
        If sSpecial = "EVSAREL_R" Or ((sSpecial = "EVSAREL" Or sSpecial = "EVSAREL_GEBYR") And oClient.ClientNo = "412") Then
            ' For EvsarelNO : Amounts in NOK on compnr 412 shall be recorded to company 411
            sLine = sLine & PadRight("411", 8, " ") & ";"
        Else
            ' The test above reads as EVSAREL_R Or ((EVSAREL Or EVSAREL_GEBYR) And 412). So
            ' EVSAREL_R always gets 411, while EVSAREL and EVSAREL_GEBYR reach this ClientNo
            ' branch for any client other than 412.
            sLine = sLine & PadRight(oClient.ClientNo, 8, " ") & ";" 'd-m-tag 6 (*Companynumber*)
        End If
        sLine = sLine & PadRight(oClient.VoucherType, 10, " ") & ";" 'd-m-tag 7 (*Vouchertype*)

        If EmptyString(sVoucherNo) Then
            sLine = sLine & PadRight(oPayment.VoucherNo, 20, " ") & ";" 'd-m-tag  8 (*Vouchertype*)
        Else
            ' Vouchernumber send as parameter, due to myField need for actual client
            sLine = sLine & PadRight(sVoucherNo, 20, " ") & ";" 'd-m-tag  8 (*Vouchertype*)
        End If

        ' Find correct date, some logic here
        '=================================
        sTxt = ""
        If oPayment.DATE_Value <> "19900101" Then
            sTxt = oPayment.DATE_Value
        Else
            If oPayment.DATE_Payment <> "19900101" Then
                sTxt = oPayment.DATE_Payment
            Else
                sTxt = DateToString(Now())
            End If
        End If

        sLine = sLine & sTxt & ";"

        ' 2nd Date
        ' ================================
        sTxt = ""

        If oPayment.DATE_Payment <> "19900101" Then
            sTxt = oPayment.DATE_Payment
        Else
            If oPayment.DATE_Value <> "19900101" Then
                sTxt = oPayment.DATE_Value
            Else
                sTxt = DateToString(Now())
            End If
        End If

        sLine = sLine & sTxt & ";"

        If EmptyString(oInvoice.MATCH_ID) Then
            sLine = sLine & PadRight(sGLAccount, 45, " ") & ";"
        Else
            sLine = sLine & PadRight(oInvoice.MATCH_ID, 45, " ") & ";" 'd-m-tag 11 (Accountnumber)
        End If
        sLine = sLine & Space(25) & ";" 'd-m-tag 12    (*Customer account no for supplier, not used for sales invoice*)
        sLine = sLine & Space(25) & ";" 'd-m-tag 13    (Cashdiscount)
        sLine = sLine & Space(30) & ";" 'd-m-tag 14    (Repurchase agreement number)

        ' With bUsePassedAmount, the sign of nAmount chooses the side and the invoice's amount
        ' fields are not read.
        If bUsePassedAmount Then
            ' Pass Amounts and Ccodes separately, not currencyfields from PelnoVik
            sLine = sLine & PadLeft(Trim(Replace(Int(nAmount), "-", vbNullString)), 23, " ") & ";" 'd-m-tag 15    Amount in currency
            ' changed 11.10.2020
            If bPostAgainstObservationAccount Then
                ' Reversed logic when posting against the observation account
                If nAmount < 0 Then
                    sLine = sLine & "C;"

                Else
                    sLine = sLine & "D;"

                End If
            Else
                If nAmount < 0 Then
                    sLine = sLine & "D;"

                Else
                    sLine = sLine & "C;"

                End If
            End If

            sLine = sLine & oPayment.MON_InvoiceCurrency & ";" 'd-m-tag 16    Currency
            sLine = sLine & Space(23) & ";" 'd-m-tag 17    (Amount in NOK)
            ' Don't use currencies, that is the normal case for our Swedish/Norw.Co using this parameter
        Else
            ' Normalflyt og Marintech-flyt (ikke currency)
            If oInvoice.MON_CurrencyAmount > 0 Then
                ' Postings will come as pairs for the same voucher
                sLine = sLine & PadLeft(Trim(Replace(Int(oInvoice.MON_CurrencyAmount), "-", vbNullString)), 23, " ") & ";" 'd-m-tag 15    Amount in currency
                ' A positive currency amount is normally C; posting against the observation
                ' account swaps it to D. Negative amounts below follow the mirror rule.
                If bPostAgainstObservationAccount Then
                    ' Reversed logic when posting against the observation account
                    sLine = sLine & "D;"
                Else
                    sLine = sLine & "C;"

                End If

                sLine = sLine & oInvoice.MON_Currency & ";" 'd-m-tag 16    Currency
                sLine = sLine & Space(23) & ";" 'd-m-tag 17    (Amount in NOK)
                ' Don't use currencies, that is the normal case for our Swedish/Norw.Co

            ElseIf oInvoice.MON_CurrencyAmount < 0 Then
                ' Postings will come as pairs for the same voucher
                sLine = sLine & PadLeft(Trim(Replace(Int(oInvoice.MON_CurrencyAmount), "-", vbNullString)), 23, " ") & ";"
                If bPostAgainstObservationAccount Then
                    ' Reversed logic when posting against the observation account
                    sLine = sLine & "C;"
                Else
                    sLine = sLine & "D;"

                End If

                sLine = sLine & oInvoice.MON_Currency & ";"
                sLine = sLine & Space(23) & ";"
            Else
                sLine = sLine & PadLeft(Trim(Replace(Int(oInvoice.MON_InvoiceAmount), "-", vbNullString)), 23, " ") & ";"
                If oInvoice.MON_InvoiceAmount < 0 Then
                    If bPostAgainstObservationAccount Then
                        ' Reversed logic when posting against the observation account
                        sLine = sLine & "C;"
                    Else
                        sLine = sLine & "D;"
                    End If
                Else
                    If bPostAgainstObservationAccount Then
                        ' Reversed logic when posting against the observation account
                        sLine = sLine & "D;"
                    Else
                        sLine = sLine & "C;"
                    End If
                End If

                If Len(oPayment.MON_InvoiceCurrency) = 3 Then
                    sLine = sLine & oPayment.MON_InvoiceCurrency & ";"
                Else
                    sLine = sLine & "NOK;" 'd-m-tag 16  (Currency)
                End If

                sLine = sLine & Space(23) & ";" 'd-m-tag 17 (Amount in NOK)
            End If
        End If

        sExchangeRate = Replace(Trim(Str(oPayment.MON_LocalExchRate)), ",", ".")
        ' ensure that length is 9 digits (i. 6302,4711111)
        If InStr(1, sExchangeRate, ".") > 0 Then
            sExchangeRate = Left(sExchangeRate, InStr(1, sExchangeRate, ".") - 1) & PadRight(Mid(sExchangeRate, InStr(1, sExchangeRate, ".")), 9, "0")
        Else
            sExchangeRate = sExchangeRate & ".00000000"
        End If

        sLine = sLine & PadRight(sExchangeRate, 15, " ") & ";"  'd-m-tag 18    (ExchangeRate 14 pos + delimiter)
        sLine = sLine & Space(3) & ";"                          'd-m-tag 19    (Numeric 3 pos)

        ' remove ";" from name
        sLine = sLine & PadRight(Replace(Replace(oPayment.E_Name, ";", ""), Chr(157), ""), 35, " ") & ";"  'd-m-tag 20    (Text)

        sLine = sLine & PadRight(Replace(Replace(sFreetext, ";", ""), Chr(157), ""), 80, " ") & ";"     'd-m-tag 21    (Text)
        sLine = sLine & PadRight(oInvoice.Dim1, 10, " ") & ";"  'd-m-tag 22  (*Dimension 1*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim2, 10, " ") & ";"  'd-m-tag 23  (*Dimension 2*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim3, 10, " ") & ";"  'd-m-tag 24  (*Dimension 3*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim4, 10, " ") & ";"  'd-m-tag 25  (*Dimension 4*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim5, 10, " ") & ";"  'd-m-tag 26  (*Dimension 5*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim6, 10, " ") & ";"  'd-m-tag 27  (*Dimension 6*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim7, 10, " ") & ";"  'd-m-tag 28  (*Dimension 7*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim8, 10, " ") & ";"  'd-m-tag 29  (*Dimension 8*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim9, 10, " ") & ";"  'd-m-tag 30  (*Dimension 9*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim10, 10, " ") & ";" 'd-m-tag 31  (*Dimension 10*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.MyField, 50, " ") & ";" 'd-m-tag 32  
        sLine = sLine & PadRight(oInvoice.MyField2, 50, " ") & ";" 'd-m-tag 33  
        sLine = sLine & PadRight(oInvoice.MyField3, 50, " ") 'd-m-tag 34  

        WriteGLRecord_ver2 = sLine

    End Function
    ''' <summary>
    ''' Builds a supplier line in the ver2 layout. It does not read sSpecial, sDivision or
    ''' sGLAccount.
    ''' </summary>
    Private Function WriteSupplierRecord_ver2(ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal oClient As Client, ByVal sFreetext As String, ByVal sSpecial As String, ByVal sDivision As String, ByVal sGLAccount As String, ByVal sVoucherNo As String) As String
        ' make sure data are padded correct and are in correct order
        Dim sLine As String
        Dim sTxt As String
        Dim sExchangeRate As String

        sLine = "L;" 'd-m-tag 2     (*Customer/Supplier number*)
        sLine = sLine & "A;" 'd-m-tag 3   (*Customer/Supplier number*)

        If Len(oClient.Division) = 0 Then
            sLine = sLine & Space(8) & ";" 'd-m-tag 5    (*Optional*)
        Else
            sLine = sLine & PadRight(oClient.Division, 8, " ") & ";" 'd-m-tag 5    (*Optional*)
        End If

        sLine = sLine & PadRight(oClient.ClientNo, 8, " ") & ";" 'd-m-tag 6  (*Companynumber*)
        sLine = sLine & PadRight(oClient.VoucherType, 10, " ") & ";" 'd-m-tag 7  (*Vouchertype*)

        If EmptyString(sVoucherNo) Then
            sLine = sLine & PadRight(oPayment.VoucherNo, 20, " ") & ";" 'd-m-tag 8  (Serialnumber)
        Else
            sLine = sLine & PadRight(sVoucherNo, 20, " ") & ";" 'd-m-tag 8  (Serialnumber)
        End If


        ' Find correct date, som logic here
        ' =================================
        sTxt = ""
        If oPayment.DATE_Value <> "19900101" Then
            sTxt = oPayment.DATE_Value
        Else
            If oPayment.DATE_Payment <> "19900101" Then
                sTxt = oPayment.DATE_Payment
            Else
                sTxt = DateToString(Now())
            End If
        End If

        sLine = sLine & sTxt & ";" 'd-m-tag 9     (*Date1*)

        sTxt = ""
        If oPayment.DATE_Payment <> "19900101" Then
            sTxt = oPayment.DATE_Payment
        Else
            If oPayment.DATE_Value <> "19900101" Then
                sTxt = oPayment.DATE_Value
            Else
                sTxt = DateToString(Now())
            End If
        End If
        sLine = sLine & sTxt & ";" 'd-m-tag 10     (2. Date)

        sLine = sLine & PadRight(oInvoice.CustomerNo, 45, " ") & ";" 'd-m-tag 11     (*Customer/Supplier number*)
        sLine = sLine & PadRight(oInvoice.InvoiceNo, 25, " ") & ";" 'd-m-tag 12  (Customer account no)
        sLine = sLine & Space(25) & ";" 'd-m-tag 13     (Cash_discount)
        sLine = sLine & Space(30) & ";" 'd-m-tag 14    (Repurchase agreement number)
        sLine = sLine & PadLeft(Trim(Replace(oInvoice.MON_InvoiceAmount, "-", "")), 23, " ") & ";" 'd-m-tag 15    (Amount in currency)
        If oInvoice.MON_InvoiceAmount < 0 Then
            sLine = sLine & "D;"
        Else
            sLine = sLine & "C;"
        End If

        If Len(oPayment.MON_InvoiceCurrency) = 3 Then
            sLine = sLine & oPayment.MON_InvoiceCurrency & ";" 'd-m-tag 16    (Currency)
        Else
            sLine = sLine & "NOK;" 'd-m-tag 16    (Currency)
        End If

        sLine = sLine & Space(23) & ";" 'd-m-tag 17    (Amount in NOK)

        sExchangeRate = Replace(Trim(Str(oPayment.MON_LocalExchRate)), ",", ".")
        ' ensure that length is 9 digits (i. 6302,4711111)
        If InStr(1, sExchangeRate, ".") > 0 Then
            sExchangeRate = Left(sExchangeRate, InStr(1, sExchangeRate, ".") - 1) & PadRight(Mid(sExchangeRate, InStr(1, sExchangeRate, ".")), 9, "0")
        Else
            sExchangeRate = sExchangeRate & ".00000000"
        End If

        sLine = sLine & PadRight(sExchangeRate, 15, " ") & ";" 'd-m-tag 18    (ExchangeRate 14 pos + delimiter)
        sLine = sLine & Space(3) & ";" 'd-m-tag 19    (Numeric 3 pos)

        sLine = sLine & PadRight(Replace(Replace(oPayment.E_Name, ";", ""), Chr(157), ""), 35, " ") & ";" 'd-m-tag 20    (Text)
        sLine = sLine & PadRight(Replace(Replace(sFreetext, ";", ""), Chr(157), ""), 80, " ") & ";" 'd-m-tag 21   (Text)
        sLine = sLine & PadRight(oInvoice.Dim1, 10, " ") & ";" 'd-m-tag 22  (*Dimension 1*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim2, 10, " ") & ";" 'd-m-tag 23  (*Dimension 2*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim3, 10, " ") & ";" 'd-m-tag 24  (*Dimension 3*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim4, 10, " ") & ";" 'd-m-tag 25  (*Dimension 4*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim5, 10, " ") & ";" 'd-m-tag 26  (*Dimension 5*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim6, 10, " ") & ";" 'd-m-tag 27  (*Dimension 6*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim7, 10, " ") & ";" 'd-m-tag 28  (*Dimension 7*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim8, 10, " ") & ";" 'd-m-tag 29  (*Dimension 8*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim9, 10, " ") & ";" 'd-m-tag 30  (*Dimension 9*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim10, 10, " ") & ";" 'd-m-tag 31  (*Dimension 10*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.MyField, 50, " ") & ";" 'd-m-tag 32  
        sLine = sLine & PadRight(oInvoice.MyField2, 50, " ") & ";" 'd-m-tag 33  
        sLine = sLine & PadRight(oInvoice.MyField3, 50, " ") 'd-m-tag 34  

        WriteSupplierRecord_ver2 = sLine

    End Function

    ''' <summary>
    ''' Builds a customer line in the ver2 layout, with the same first two columns as
    ''' WriteCustomerRecord. bPostAgainstObservationAccount swaps D and C, except for EVSAREL_R,
    ''' which keeps its own reversed mapping.
    ''' </summary>
    Private Function WriteCustomerRecord_ver2(ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal oClient As Client, ByVal sFreetext As String, ByVal sSpecial As String, ByVal sDivision As String, ByVal sGLAccount As String, ByVal sVoucherNo As String, ByVal bPostAgainstObservationAccount As Boolean, ByVal sGLResultAccount As String) As String

        ' make sure data are padded correct and are in correct order
        Dim sLine As String
        Dim sExchangeRate As String
        Dim sTxt As String

        ' Set DCcode according to accountsetup from menu
        If oInvoice.MATCH_ClientNo = "DISCOUNT_ZENRITIX" Or sSpecial = "EVSAREL_R" Then
            sLine = "R;" ' Resultatregnskap
        Else
            sLine = "K;" ' Reskontro
        End If

        ' Set Amount transaksjontype
        If oInvoice.MATCH_Matched = True Then
            If oInvoice.MATCH_PartlyPaid = True Then
                sLine = sLine & "D;" ' partly match
            Else
                sLine = sLine & "A;" ' amounts - outlet
            End If
        Else
            ' opd 26.04.2016
            sLine = sLine & "I;" ' No match at all

        End If

        ' ========== Company ; d-m-tag 5 ================
        If Len(oClient.Division) = 0 Then
            sLine = sLine & Space(8) & ";"
        Else
            sLine = sLine & PadRight(oClient.Division, 8, " ") & ";"
        End If

        ' =========== Client ================
        If sSpecial = "EVSAREL_R" Or (sSpecial = "EVSAREL" And oClient.ClientNo = "412") Then
            ' For EvsarelNO : Amounts in NOK on compnr 412 shall be recorded to company 411
            sLine = sLine & PadRight("411", 8, " ") & ";"
        Else
            sLine = sLine & PadRight(oClient.ClientNo, 8, " ") & ";" 'd-m-tag 6
        End If

        sLine = sLine & PadRight(oClient.VoucherType, 10, " ") & ";" 'd-m-tag 7

        If EmptyString(sVoucherNo) Then
            sLine = sLine & PadRight(oPayment.VoucherNo, 20, " ") & ";" 'd-m-tag 8
        Else
            ' Vouchernumber send as parameter, due to myField need for actual client
            sLine = sLine & PadRight(sVoucherNo, 20, " ") & ";" 'd-m-tag 8
        End If

        ' Find correct date, some logic here
        '===================================
        sTxt = ""
        If oPayment.DATE_Value <> "19900101" Then
            sTxt = oPayment.DATE_Value
        Else
            If oPayment.DATE_Payment <> "19900101" Then
                sTxt = oPayment.DATE_Payment
            Else
                sTxt = DateToString(Now())
            End If
        End If

        sLine = sLine & sTxt & ";"

        ' 2nd Date
        ' ================================
        sTxt = ""

        If oPayment.DATE_Payment <> "19900101" Then
            sTxt = oPayment.DATE_Payment
        Else
            If oPayment.DATE_Value <> "19900101" Then
                sTxt = oPayment.DATE_Value
            Else
                sTxt = DateToString(Now())
            End If
        End If

        sLine = sLine & sTxt & ";" 'Date2 d-m-tag 9


        If sSpecial = "EVSAREL_R" Then
            If oClient.ClientNo = "411" Then
                ' opd 02.12.2016 , instead of setting to EmptyString, set to 
                sLine = sLine & PadRight(sGLAccount, 45, " ") & ";"
            Else
                sLine = sLine & PadRight(sGLResultAccount, 45, " ") & ";"
            End If
        Else
            sLine = sLine & PadRight(oInvoice.CustomerNo, 45, " ") & ";"

        End If

        ' ZENRITEC_INCOMING writes only the first 8 characters of MATCH_ID, and blanks when
        ' MATCH_ID equals CustomerNo.
        If sSpecial = "ZENRITEC_INCOMING" Then
            ' ref JIRA 2036. wrong use of claim.IDENT
            ' 16 characters alowed here, company (1610-1615), invoice (11111)
            If oInvoice.MATCH_ID <> oInvoice.CustomerNo Then
                sLine = sLine & PadRight(Left(oInvoice.MATCH_ID, 8), 25, " ") & ";" 'InvoiceNo
            Else
                sLine = sLine & Space(25) & ";" 'InvoiceNo
            End If
        Else
            sLine = sLine & PadRight(oInvoice.InvoiceNo, 25, " ") & ";" 'InvoiceNo
        End If

        ' OCR or autogiro payments without a MATCH_ID put the invoice's Unique_Id in this column
        ' instead of MATCH_ID.
        If (IsOCR(oPayment.PayCode) Or IsAutogiro(oPayment.PayCode)) And EmptyString(oInvoice.MATCH_ID) Then
            sLine = sLine & PadLeft(oInvoice.Unique_Id, 25, " ") & ";" 'CashDiscount Securities
        Else
            sLine = sLine & PadLeft(oInvoice.MATCH_ID, 25, " ") & ";" 'InvoiceNo
        End If

        If oPayment.MATCH_Matched = BabelFiles.MatchStatus.NotMatched Then
            sLine = sLine & PadLeft(oPayment.Unique_ERPID, 30, " ") & ";" ' 10  (Recordreference)
        Else
            sLine = sLine & Space(30) & ";"
        End If

        sLine = sLine & PadLeft(Trim(Replace(oInvoice.MON_InvoiceAmount, "-", "")), 23, " ") & ";" 'Price without decimalpoint, alignment and negativecode, is found before
        If sSpecial = "EVSAREL_R" Then
            If oInvoice.MON_InvoiceAmount < 0 Then
                sLine = sLine & "C;"   ' Credit
            Else
                sLine = sLine & "D;"  ' Debit
            End If
        Else
            If oInvoice.MON_InvoiceAmount < 0 Then
                If bPostAgainstObservationAccount Then
                    ' Reversed logic when posting against the observation account

                    sLine = sLine & "C;"   ' Credit
                Else
                    sLine = sLine & "D;"   ' Debit
                End If
            Else
                If bPostAgainstObservationAccount Then
                    ' Reversed logic when posting against the observation account
                    sLine = sLine & "D;"  ' Debit
                Else
                    sLine = sLine & "C;"  ' Credit
                End If
            End If
        End If

        If Len(oPayment.MON_InvoiceCurrency) = 3 Then
            sLine = sLine & oPayment.MON_InvoiceCurrency & ";" 'd-m-tag 16  (Currency)
        Else
            sLine = sLine & "NOK" & ";" 'd-m-tag 16  (Currency)
        End If

        sLine = sLine & Space(23) & ";" 'd-m-tag 17 (Amount in NOK)

        sExchangeRate = Replace(Trim(Str(oPayment.MON_LocalExchRate)), ",", ".")
        ' ensure that length is 9 digits (i. 6302,4711111)
        If InStr(1, sExchangeRate, ".") > 0 Then
            sExchangeRate = Left(sExchangeRate, InStr(1, sExchangeRate, ".") - 1) & PadRight(Mid(sExchangeRate, InStr(1, sExchangeRate, ".")), 9, "0")
        Else
            sExchangeRate = sExchangeRate & ".00000000"
        End If

        ' For EVSAREL MyField replaces the computed exchange rate, as in WriteCustomerRecord.
        If sSpecial = "EVSAREL" Then
            ' added 03.05.2017 due to EvsarelNo
            ' For EvsarelNO : Amounts in NOK on compnr 412 shall be recorded to company 411
            sExchangeRate = oInvoice.MyField
        End If

        sLine = sLine & PadRight(sExchangeRate, 15, " ") & ";"     'd-m-tag 18 (ExchangeRate 14 pos + delimiter)
        sLine = sLine & Space(3) & ";"         'd-m-tag 19    (Numeric 3 pos)

        'remove ";" from name
        sLine = sLine & PadRight(Replace(Replace(oPayment.E_Name, ";", ""), Chr(157), ""), 35, " ") & ";"  'd-m-tag 20  (Text)

        ' ref JIRA 2046, change requested by ZENRITEC. Always add invoiceno to freetext
        If Left(oClient.Name.ToUpper, 8) = "ZENRITEC" Then
            sFreetext = oInvoice.InvoiceNo & " " & sFreetext
        End If
        sLine = sLine & PadRight(Replace(Replace(sFreetext, ";", ""), Chr(157), ""), 80, " ") & ";" 'd-m-tag 21   (Text)
        sLine = sLine & PadRight(oInvoice.Dim1, 10, " ") & ";" 'd-m-tag 22  (*Dimension 1*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim2, 10, " ") & ";" 'd-m-tag 23  (*Dimension 2*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim3, 10, " ") & ";" 'd-m-tag 24  (*Dimension 3*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim4, 10, " ") & ";" 'd-m-tag 25  (*Dimension 4*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim5, 10, " ") & ";" 'd-m-tag 26  (*Dimension 5*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim6, 10, " ") & ";" 'd-m-tag 27  (*Dimension 6*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim7, 10, " ") & ";" 'd-m-tag 28  (*Dimension 7*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim8, 10, " ") & ";" 'd-m-tag 29  (*Dimension 8*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim9, 10, " ") & ";" 'd-m-tag 30  (*Dimension 9*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim10, 10, " ") & ";" 'd-m-tag 31  (*Dimension 10*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.MyField, 50, " ") & ";" 'd-m-tag 32  
        sLine = sLine & PadRight(oInvoice.MyField2, 50, " ") & ";" 'd-m-tag 33  
        sLine = sLine & PadRight(oInvoice.MyField3, 50, " ") 'd-m-tag 34  

        WriteCustomerRecord_ver2 = sLine

    End Function

    ''' <summary>
    ''' Builds an unmatched line in the ver2 layout. ZENRITEC_SWEDEN_INCOMING takes the account from
    ''' GetNoMatchAccount instead of MATCH_ID.
    ''' </summary>
    Private Function WriteNotMatchedRecord_ver2(ByVal oPayment As Payment, ByVal oInvoice As Invoice, ByVal oClient As Client, ByVal sFreetext As String, ByVal sSpecial As String, ByVal sDivision As String, ByVal sGLAccount As String, ByVal sVoucherNo As String) As String

        ' make sure data are padded correct and are in correct order
        Dim sLine As String = ""
        Dim sExchangeRate, sDateProduction, sTmp As String
        Dim iFormatType As Short

        ' Set DCcode according to accountsetup from menu
        iFormatType = GetNoMatchAccountType(oPayment.VB_Profile.Company_ID, oClient.Client_ID)
        If iFormatType = 2 Then
            sLine = "F;" ' Reskontrol med balanseSaldo
        Else
            ' From 29.10.2014
            If sSpecial = "EVSAREL_R" Then
                sLine = "R;"
            Else
                sLine = "K;"
            End If
        End If

        ' Set Amount transaksjontype
        sLine = sLine & "I;" 'd-m-tag 3  (ApplicationType)

        ' ========== Company ================
        If Len(oClient.Division) = 0 Then
            sLine = sLine & Space(8) & ";" 'd-m-tag 5
        Else
            sLine = sLine & PadRight(oClient.Division, 8, " ") & ";" 'd-m-tag 5 (Option 5)
        End If

        ' =========== Client ================
        If sSpecial = "EVSAREL_R" Or (sSpecial = "EVSAREL" And oClient.ClientNo = "412") Then
            ' For EvsarelNO : Amounts in NOK on compnr 412 shall be recorded to company 411
            sLine = sLine & PadRight("411", 8, " ") & ";"
        Else
            sLine = sLine & PadRight(oClient.ClientNo, 8, " ") & ";" 'd-m-tag 6 (*Companynumber*)
        End If

        sLine = sLine & PadRight(oClient.VoucherType, 10, " ") & ";" 'd-m-tag 7    (*Vouchertype*)

        If EmptyString(sVoucherNo) Then
            sLine = sLine & PadRight(oPayment.VoucherNo, 20, " ") & ";" 'd-m-tag 8    (SerialNumber)
        Else
            ' Vouchernumber send as parameter, due to myField need for actual client
            sLine = sLine & PadRight(sVoucherNo, 20, " ") & ";" 'd-m-tag 8    (SerialNumber)
        End If

        ' Find correct date, some logic here
        ' ==================================
        sTmp = ""
        If oPayment.DATE_Value <> "19900101" Then
            sTmp = oPayment.DATE_Value
        Else
            If oPayment.DATE_Payment <> "19900101" Then
                sTmp = oPayment.DATE_Payment
            Else
                sTmp = DateToString(Now())
            End If
        End If

        sLine = sLine & sTmp & ";" 'd-m-tag 9    (1. Date for processing, YYYYMMDD)

        ' 2nd Date
        sTmp = Nothing
        If oPayment.DATE_Payment <> "19900101" Then
            sTmp = oPayment.DATE_Payment
        Else
            If oPayment.DATE_Value <> "19900101" Then
                sTmp = oPayment.DATE_Value
            Else
                sTmp = DateToString(Now())
            End If
        End If
        sLine = sLine & sTmp & ";" 'd-m-tag 10  (2. Date (if not same as 1. Date), YYYYMMDD)

        If sSpecial = "EVSAREL_R" Then
            sLine = sLine & PadRight(sGLAccount, 45, " ") & ";" 'd-m-tag 11  (Accountnumber)

        ElseIf sSpecial = "ZENRITEC_SWEDEN_INCOMING" Then
            sLine = sLine & PadRight(GetNoMatchAccount(oPayment.VB_Profile.Company_ID, oClient.Client_ID, "", "", "", "", "", "", "", "", "", ""), 45, " ") & ";" 'd-m-tag 11  (Accountnumber)
        Else
            sLine = sLine & PadRight(oInvoice.MATCH_ID, 45, " ") & ";" 'd-m-tag 11  (Accountnumber)
        End If

        sLine = sLine & Space(25) & ";" ' Customer account no not in use
        sLine = sLine & Space(25) & ";" ' CashDiscount not in use

        If oPayment.MATCH_Matched = BabelFiles.MatchStatus.NotMatched Then
            sLine = sLine & PadLeft(oPayment.Unique_ERPID, 30, " ") & ";"  'd-m-tag 10  (Recordreference)
        Else
            sLine = sLine & Space(30) & ";" 'd-m-tag 10
        End If

        sLine = sLine & PadLeft(Trim(Replace(oInvoice.MON_InvoiceAmount, "-", "")), 23, " ") & ";" 'd-m-tag 14  (Amount in currency)

        If sSpecial = "EVSAREL_R" Then
            If oInvoice.MON_InvoiceAmount < 0 Then
                sLine = sLine & "C;"   ' Credit
            Else
                sLine = sLine & "D;"  ' Debit
            End If
        Else
            If oInvoice.MON_InvoiceAmount < 0 Then
                sLine = sLine & "D;"   ' Debit
            Else
                sLine = sLine & "C;"  ' Credit
            End If
        End If


        If Len(oPayment.MON_InvoiceCurrency) = 3 Then
            sLine = sLine & oPayment.MON_InvoiceCurrency & ";" 'd-m-tag 15   (Currency)
        Else
            sLine = sLine & "NOK;" ' d-m-tag 15   (Currency)
        End If

        sLine = sLine & Space(23) & ";" 'd-m-tag 16  (Amount in NOK)
        sLine = sLine & Space(15) & ";" 'd-m-tag 17  (ExchangeRate 14 pos + delimiter)
        sLine = sLine & Space(3) & ";" 'd-m-tag 18    numerisk 3 posisjoner

        'd-m-tag 19    Alfanum 35pos.  (Text)
        'd-m-tag 20    Alfanum 80pos.  (Text)

        sLine = sLine & PadRight(Replace(Replace(oPayment.E_Name, ";", ""), Chr(157), ""), 35, " ") & ";" ' replace ";" and char(157)
        sLine = sLine & PadRight(Replace(Replace(sFreetext, ";", ""), Chr(157), ""), 80, " ") & ";"  'd-m-tag 21  (Text)
        sLine = sLine & PadRight(oInvoice.Dim1, 10, " ") & ";" 'd-m-tag 22  (*Dimension 1*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim2, 10, " ") & ";" 'd-m-tag 23  (*Dimension 2*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim3, 10, " ") & ";" 'd-m-tag 24  (*Dimension 3*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim4, 10, " ") & ";" 'd-m-tag 25  (*Dimension 4*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim5, 10, " ") & ";" 'd-m-tag 26  (*Dimension 5*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim6, 10, " ") & ";" 'd-m-tag 27  (*Dimension 6*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim7, 10, " ") & ";" 'd-m-tag 28  (*Dimension 7*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim8, 10, " ") & ";" 'd-m-tag 29  (*Dimension 8*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim9, 10, " ") & ";" 'd-m-tag 30  (*Dimension 9*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.Dim10, 10, " ") & ";" 'd-m-tag 31  (*Dimension 10*, added 03.11.2020)
        sLine = sLine & PadRight(oInvoice.MyField, 50, " ") & ";" 'd-m-tag 32  
        sLine = sLine & PadRight(oInvoice.MyField2, 50, " ") & ";" 'd-m-tag 33  
        sLine = sLine & PadRight(oInvoice.MyField3, 50, " ") 'd-m-tag 34  

        WriteNotMatchedRecord_ver2 = sLine

    End Function
    ''' <summary>
    ''' Sets DATE_Payment on every payment in all files to the latest DATE_Payment found. The first
    ''' pass must finish before the second overwrites anything. If no payment has a date after
    ''' 19900101, all get 19900101, which the Write*Record functions treat as unset.
    ''' </summary>
    Private Sub EvriTorResetPaymentDateForPayPalAndAdyen(ByVal oBabelFiles As BabelFiles)
        ' Must calculate max date in files
        ' 01.09.2017
        ' Only solution to have PayPal-activitymax date.
        ' Implemented due to lack of split as line for this type of invoice
        ' 08.09.2017, changed back to standard, due to setup of C# EmailReport
        Dim oPayment As Payment
        Dim dMaxDate As String
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch

        dMaxDate = "19900101"

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches

                For Each oPayment In oBatch.Payments
                    ' Dates are compared as eight-character YYYYMMDD strings, where text order
                    ' matches date order.
                    If oPayment.DATE_Payment > dMaxDate Then
                        dMaxDate = oPayment.DATE_Payment
                    End If

                Next oPayment
            Next oBatch
        Next oBabelFile

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches

                For Each oPayment In oBatch.Payments
                    ' Set all paymentdates to MaxDate
                    oPayment.DATE_Payment = dMaxDate
                Next oPayment
            Next oBatch
        Next oBabelFile

    End Sub

End Module
