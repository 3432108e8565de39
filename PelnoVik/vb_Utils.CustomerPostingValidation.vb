' Checks the final postings of a payment before they are accepted, and builds balancing invoices
' when credit notes are set off against open amounts. Each public check walks the payment's
' Invoices, looks only at invoices flagged MATCH_Final, and writes Norwegian messages into the
' caller's sErrorMessage. It returns False when a rule fails. When called from manual matching, an
' unexpected exception is raised again to the caller; otherwise its text goes into sErrorMessage.
' The private helper matches a column of a string array against negative or positive invoices,
' appends new invoices to the same payment and lowers the open amounts held in that array. Amounts
' are kept in hundredths and divided by 100 for display.
Option Strict Off
Option Explicit On
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility
Imports System.IO
Imports VB = Microsoft.VisualBasic

Partial Module vb_Utils


    ''' <summary>
    ''' Fails when matched postings for any single client add up to a negative total, when final
    ''' unmatched postings add up to less than zero, or when matched postings together exceed the
    ''' payment amount. Messages are appended to whatever sErrorMessage already holds, so a caller
    ''' can chain several checks into one text.
    ''' </summary>
    Public Function ValidateMiderelFinance_APTIC_Postings(ByRef oPayment As valdeNia.Payment, ByRef sErrorMessage As String, ByRef bCalledFromAutoMatch As Boolean, ByRef bCalledFromManualMatch As Boolean, ByRef bCalledFromExport As Boolean) As Boolean
        Dim oInvoice As valdeNia.Invoice
        ' Two rows by one column per client. Row 0 holds the trimmed MATCH_ClientNo and row 1
        ' holds that client's running total as a string, re-read with Val each time it grows.
        Dim aArray(,) As String
        Dim iInnerCounter As Short
        ' Used only as a flag meaning the first column has been filled. Column 0 already exists
        ' after the ReDim, so the first client must be written into it rather than added as a new
        ' column.
        Dim iOuterCounter As Short
        Dim bInsertInArray As Boolean
        Dim bThrowError As Boolean
        Dim dUsedAmount As Double
        Dim dUnUsedAmount As Double
        Dim bReturnValue As Boolean

        Try

            bReturnValue = True
            ' Only manual matching gets exceptions raised back to it. Automatic matching and
            ' export get the error text in sErrorMessage instead.
            If bCalledFromManualMatch Then
                bThrowError = True
            End If

            iOuterCounter = 0
            ' Starts with a single empty column. If no invoice of a counted match type is found,
            ' the later loop reads Val of an unset string, which is 0, so no client error is
            ' raised.
            ReDim aArray(1, 0)

            For Each oInvoice In oPayment.Invoices
                If oInvoice.MATCH_Final Then
                    If oInvoice.MATCH_Matched Then
                        ' Gather used amount in dUsedAmount
                        dUsedAmount = dUsedAmount + oInvoice.MON_InvoiceAmount
                        ' Only these two match types are totalled per client. Other matched types
                        ' still count toward dUsedAmount above.
                        If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.Matched Or oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnClient Then
                            ' have invoices to the customer been built into the array before ?
                            bInsertInArray = True
                            ' Example: client "A" +500 goes to column 0. Client "B" -300 gets
                            ' column 1. Client "A" -900 then brings column 0 to -400, which fails
                            ' the check below.
                            If iOuterCounter = 0 Then
                                ' First invoice to customer
                                ' Insert within the array
                                aArray(0, 0) = oInvoice.MATCH_ClientNo.Trim
                                aArray(1, 0) = oInvoice.MON_InvoiceAmount.ToString
                                bInsertInArray = False
                                iOuterCounter = iOuterCounter + 1
                            Else
                                ' Scans every column without stopping early. Client numbers are
                                ' kept unique by the insert branch, so at most one column matches.
                                For iInnerCounter = 0 To aArray.GetUpperBound(1)
                                    If oInvoice.MATCH_ClientNo.Trim = aArray(0, iInnerCounter) Then
                                        ' This customer is already inserted in the array.
                                        aArray(1, iInnerCounter) = (oInvoice.MON_InvoiceAmount + Val(aArray(1, iInnerCounter))).ToString
                                        ' Clearing the flag stops the branch below from adding a
                                        ' second column for this client.
                                        bInsertInArray = False
                                    End If
                                Next iInnerCounter
                            End If
                            ' Reached only when the inner scan found no column with this client
                            ' number.
                            If bInsertInArray Then
                                ' customer is not inserted in array. Make room for him / her
                                iInnerCounter = CShort(aArray.GetUpperBound(1) + 1)
                                ReDim Preserve aArray(1, iInnerCounter)
                                aArray(0, iInnerCounter) = oInvoice.MATCH_ClientNo.Trim
                                aArray(1, iInnerCounter) = oInvoice.MON_InvoiceAmount.ToString
                            End If
                        End If
                    Else
                        ' Gather unused amount in dUnusedAmount
                        dUnUsedAmount = dUnUsedAmount + oInvoice.MON_InvoiceAmount
                    End If
                End If
            Next oInvoice
            ' Loop through total debet on each customer/creditor, and make sure we don't have minus
            For iOuterCounter = 0 To aArray.GetUpperBound(1)
                'Not allowed to go negative on unmatched, but only if we are removing more than included by Aptic
                If Val(aArray(1, iOuterCounter)) < -0.1 Then
                    ' The totals are kept in hundredths, so -400 prints as -4,00 through the
                    ' "##,##0.00" format. The -0.1 threshold ignores tiny negative leftovers from
                    ' floating-point sums.
                    sErrorMessage = sErrorMessage & vbNewLine & "Totalt posteringsbeløp på en kreditor er negativt." & vbNewLine & "Kreditor: " & aArray(0, iOuterCounter) & "   Beløp: " & VB6.Format(Val(aArray(1, iOuterCounter)) / 100, "##,##0.00") & vbNewLine
                    bReturnValue = False
                End If
            Next iOuterCounter
            ' The creditor shown in this message and in the next one is whatever client sits in
            ' the last array column. It may be empty when no client was collected.
            If dUnUsedAmount < 0 Then ' remove less than in not allowable, but remove less than included (Aptic) is fine
                sErrorMessage = sErrorMessage & vbNewLine & "Det er ikke lov å fære et negativt beløp mot OBS-konto." & vbNewLine & "Kreditor: " & aArray(0, aArray.GetUpperBound(1)) & "   Beløp: " & VB6.Format(dUnUsedAmount / 100, "##,##0.00") & vbNewLine
                bReturnValue = False
            ElseIf dUsedAmount > oPayment.MON_InvoiceAmount Then ' remove less than in not allowable, but remove less than included (Aptic) is fine
                sErrorMessage = sErrorMessage & vbNewLine & "Det er ikke lov å fære et negativt beløp mot OBS-konto." & vbNewLine & "Kreditor: " & aArray(0, aArray.GetUpperBound(1)) & "   Beløp: " & VB6.Format(dUnUsedAmount / 100, "##,##0.00") & vbNewLine
                bReturnValue = False
            End If
            ' The heading is put in front only for manual matching, and only when some message
            ' exists. Text passed in by the caller also counts as a message here.
            If Not EmptyString(sErrorMessage) And bCalledFromManualMatch Then
                sErrorMessage = "Det ble funnet ugyldige posteringer:" & vbNewLine & vbNewLine & sErrorMessage
            End If

            Return bReturnValue

        Catch ex As Exception

            ' Inside a Catch block the VB Err object carries the caught exception's number and
            ' description, so Err.Raise sends the same error on under this routine's name.
            If bThrowError Then
                Err.Raise(Err.Number, "ValidateMiderelFinance_APTIC_Postings", Err.Description)
            Else
                ' Replaces rather than appends, so earlier messages from this call or from the
                ' caller are lost on an unexpected error.
                sErrorMessage = "En uventet feil oppstod i rutinen ValidateMiderelFinance_APTIC_Postings: " & vbNewLine & ex.Message
            End If

            Return False

        End Try

    End Function
    ''' <summary>
    ''' Rejects every final invoice with an amount below zero, whether matched or not, and adds one
    ''' message per such invoice. The result is False if at least one is found.
    ''' </summary>
    Public Function ValidateGardavex_APTIC_Postings(ByRef oPayment As valdeNia.Payment, ByRef sErrorMessage As String, ByRef bCalledFromAutoMatch As Boolean, ByRef bCalledFromManualMatch As Boolean, ByRef bCalledFromExport As Boolean) As Boolean
        Dim oInvoice As valdeNia.Invoice
        Dim bThrowError As Boolean
        Dim bReturnValue As Boolean

        Try

            bReturnValue = True
            If bCalledFromManualMatch Then
                bThrowError = True
            End If

            ' Unlike the check above, no match type or matched flag is tested here. MATCH_Final
            ' alone decides whether an invoice is examined.
            For Each oInvoice In oPayment.Invoices
                If oInvoice.MATCH_Final Then
                    If oInvoice.MON_InvoiceAmount < 0 Then
                        'Not allowed with negative amounts on unmatched
                        If Not EmptyString(oInvoice.InvoiceNo) Then
                            ' The four message variants differ only in which identifiers they
                            ' show. Invoice number and customer number are printed only when
                            ' non-empty.
                            If Not EmptyString(oInvoice.CustomerNo) Then
                                sErrorMessage = sErrorMessage & vbNewLine & "Negativ posteringsbeløp er ikke lov." & vbNewLine & "Kundenr.: " & oInvoice.CustomerNo & "Fakturanr.: " & oInvoice.InvoiceNo & vbNewLine & "Beløp: " & VB6.Format(oInvoice.MON_InvoiceAmount / 100, "##,##0.00") & vbNewLine
                            Else
                                sErrorMessage = sErrorMessage & vbNewLine & "Negativ posteringsbeløp er ikke lov." & vbNewLine & "Fakturanr.: " & oInvoice.InvoiceNo & "   Beløp: " & VB6.Format(oInvoice.MON_InvoiceAmount / 100, "##,##0.00") & vbNewLine
                            End If
                        Else
                            If Not EmptyString(oInvoice.CustomerNo) Then
                                sErrorMessage = sErrorMessage & vbNewLine & "Negativ posteringsbeløp er ikke lov." & vbNewLine & "Kundenr.: " & oInvoice.CustomerNo & "   Beløp: " & VB6.Format(oInvoice.MON_InvoiceAmount / 100, "##,##0.00") & vbNewLine
                            Else
                                sErrorMessage = sErrorMessage & vbNewLine & "Negativ posteringsbeløp er ikke lov." & vbNewLine & "Beløp: " & VB6.Format(oInvoice.MON_InvoiceAmount / 100, "##,##0.00") & vbNewLine
                            End If
                        End If
                        ' The loop goes on after a failure, so every negative final invoice ends
                        ' up listed in sErrorMessage.
                        bReturnValue = False
                    End If
                End If
            Next oInvoice
            ' Same heading rule as the check above: manual matching only, and only when there is
            ' some text.
            If Not EmptyString(sErrorMessage) And bCalledFromManualMatch Then
                sErrorMessage = "Det ble funnet ugyldige posteringer:" & vbNewLine & vbNewLine & sErrorMessage
            End If

        Catch ex As Exception

            If bThrowError Then
                Err.Raise(Err.Number, "ValidateGardavex_APTIC_Postings", Err.Description)
            Else
                sErrorMessage = "En uventet feil oppstod i rutinen ValidateGardavex_APTIC_Postings: " & vbNewLine & ex.Message
            End If

        End Try

        ' The return sits after the Try block. On the non-raising error path, bReturnValue keeps
        ' the value it had when the exception occurred.
        Return bReturnValue

    End Function
    ''' <summary>
    ''' Warns about a final matched invoice whose posted amount differs from the amount stored in
    ''' MyField3. It also tags each such invoice with a freetext line so the difference stays
    ''' visible on the invoice.
    ''' </summary>
    Public Function ValidateCyverioPartlyMatched(ByRef oPayment As valdeNia.Payment, ByRef sErrorMessage As String, ByRef bCalledFromAutoMatch As Boolean, ByRef bCalledFromManualMatch As Boolean, ByRef bCalledFromExport As Boolean) As Boolean
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext
        Dim vRate As Object
        Dim bThrowError As Boolean
        Dim bReturnValue As Boolean

        Try

            bReturnValue = True
            ' Unlike the other checks, this one starts from an empty message and ignores any text
            ' the caller passed in.
            sErrorMessage = ""
            If bCalledFromManualMatch Then
                bThrowError = True
            End If

            For Each oInvoice In oPayment.Invoices
                ' Only invoices that are both final and matched, with the plain Matched type, are
                ' compared. Client-level and partial match types are skipped.
                If oInvoice.MATCH_Final And oInvoice.MATCH_Matched Then
                    If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.Matched Then
                        vRate = Math.Round(oInvoice.Dim2 / 100, 4)
                        If vRate = 0 Then
                            vRate = 1
                        End If
                        ' MyField3 is text. Dots become commas before CDbl, so a value like
                        ' "12345.40" parses under a comma-decimal culture. Both sides are rounded
                        ' to two decimals and must differ by less than 1. Example: amount 12345
                        ' against "12345.4" passes; against "12300" the gap is 45 and is reported.
                        If Math.Abs(Math.Round(oInvoice.MON_InvoiceAmount, 2) - Math.Round(CDbl(Replace(oInvoice.MyField3, ".", ",")), 2)) < 1 Then
                        Else
                            ' Assigned, not appended. When several invoices fail, only the last
                            ' one's description remains, though each still gets its freetext line.
                            sErrorMessage = "En delavstemt faktura forsøkes nedbetalt," & vbNewLine & "eller du avstemmer et mindre beløp enn restbeløp." & vbNewLine
                            sErrorMessage = sErrorMessage & "Dette kan skape agioproblemer." & vbNewLine & vbNewLine & "Fakturanr.: " & oInvoice.InvoiceNo & "   Beløp: " & VB6.Format(oInvoice.MON_InvoiceAmount / 100, "##,##0.00") & vbNewLine & vbNewLine
                            sErrorMessage = sErrorMessage & "Svar Ja hvis du vil oppheve denne."
                            bReturnValue = False
                            ' The freetext is added to the invoice itself with qualifier 4, so the
                            ' mark travels with the posting whatever the caller does with the
                            ' return value.
                            oFreetext = oInvoice.Freetexts.Add("")
                            oFreetext.Text = "Delavstemt faktura"
                            oFreetext.Qualifier = 4
                        End If
                    End If
                End If
            Next oInvoice

        Catch ex As Exception

            If bThrowError Then
                Err.Raise(Err.Number, "ValidateCyverioPartlyMatched", Err.Description)
            Else
                sErrorMessage = "En uventet feil oppstod i rutinen ValidateCyverioPartlyMatched: " & vbNewLine & ex.Message
                ' Here the non-raising error path also forces False, unlike the negative-amount
                ' check above.
                bReturnValue = False
            End If

        End Try

        Return bReturnValue

    End Function
    ''' <summary>
    ''' Creates balancing invoices for one column of aArray. Row 0 is the client, row 1 is compared
    ''' with the first "-" part of MyField, row 2 is the customer number, row 4 is the amount to
    ''' cover, row 6 is the open amount still available, and row 8 is the code compared with the
    ''' third "-" part of MyField. Type 1 handles the negative side and type 2 the positive side.
    ''' sCreditNote is shared by reference between calls.
    ''' </summary>
    Private Function NorreRixAddInvoice(ByRef oPayment As valdeNia.Payment, ByRef aArray(,) As String, ByRef iIndexInArrayForNegativeAmount As Short, ByRef iIndexInArrayForPositiveAmount As Short, ByRef iTypeOfInvoiceToAdd As Short, ByRef sCreditNote As String) As Boolean
        Dim oInvoice As valdeNia.Invoice
        ' Starts as the column's row-4 amount and is counted down toward zero as invoices are used
        ' up.
        Dim dPaidNegAmount As Double
        Dim dPaidPosAmount As Double
        ' The portion used on the current invoice. On the positive side it stays negative: the
        ' amount still to cover, capped by what the chosen invoice or column can supply.
        Dim dRemainingAmountToPay_Neg As Double
        Dim bAddInvoice As Boolean
        Dim bAddPosInvoice As Boolean
        Dim iLoopCounter As Short
        Dim i As Integer
        Dim sMerknad As String
        Dim oFreetext As valdeNia.Freetext
        Dim oPosInvoice As valdeNia.Invoice

        ' Add a negative invoice
        Select Case iTypeOfInvoiceToAdd
            ' Negative side: consumes final negative invoices that match the column exactly on
            ' client, voucher key, customer and code. For each one it adds a positive
            ' counter-invoice.
            Case 1
                'Make new invoice based on original invoice
                '1. In the inner for-loop we search through all unmached invoices for one that match the negative amount;
                ' for a matched and open amount. And that satisfy the condition that both ourref and voucherno must match
                '(this is really only a protection to be sure that NEGAMOUNT series matches POSAMOUNT, industry standard
                ' should be client, but ourref and voucherno are used as key in the file
                '2. And add an invoice with type open and negative amount
                '                    NB ! Must send OurRef in tag CustomerRef in config-file
                ' NB ! No relation to positive amount to ensure that income kroner does not fill a gap

                dPaidNegAmount = Val(aArray(4, iIndexInArrayForNegativeAmount))
                bAddInvoice = False
                For Each oInvoice In oPayment.Invoices
                    ' The -0.1 limit keeps invoices with only a rounding residue from being taken
                    ' as credit amounts.
                    If oInvoice.MATCH_Final And oInvoice.MON_InvoiceAmount < -0.1 Then 'Unmatched, and Negative amount
                        If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.Matched Then 'Matched on Invoicenumber
                            If oInvoice.MATCH_ClientNo = aArray(0, iIndexInArrayForNegativeAmount) Then 'Matched against specific customer
                                ' Field 1 of MyField, split on "-", must equal row 1 of the
                                ' column. That ties the invoice to the same voucher series as the
                                ' column.
                                If xDelim(oInvoice.MyField, "-", 1, "", "", "") = aArray(1, iIndexInArrayForNegativeAmount) Then 'Check that the first part of voucherno matches LTRANS_KEY291 in 071
                                    If oInvoice.CustomerNo = aArray(2, iIndexInArrayForNegativeAmount) Then 'Check that the first part of OurRef matches KVIT_REF in 071
                                        sMerknad = ""
                                        ' An invoice with no third part in MyField is treated as
                                        ' code "001", so it can still match a column whose row 8
                                        ' is "001".
                                        If EmptyString(xDelim(oInvoice.MyField, "-", 3, "", "", "")) Then
                                            sMerknad = "001"
                                        Else
                                            sMerknad = Trim(xDelim(oInvoice.MyField, "-", 3, "", "", ""))
                                        End If
                                        If sMerknad = aArray(8, iIndexInArrayForNegativeAmount) Then
                                            'Sorry, as there is rounding in Aptic we cannot allow only absolute equal amounts
                                            If IsEqualAmount(oInvoice.MON_InvoiceAmount, dPaidNegAmount) Then
                                                ' Both amounts are negative. The smaller magnitude
                                                ' is used: paid -500 against invoice -800 uses -500,
                                                ' while paid -500 against invoice -300 uses -300 and
                                                ' leaves -200 for the next invoice.
                                                dRemainingAmountToPay_Neg = dPaidNegAmount
                                            Else
                                                If oInvoice.MON_InvoiceAmount < dPaidNegAmount Then
                                                    dRemainingAmountToPay_Neg = dPaidNegAmount
                                                Else
                                                    dRemainingAmountToPay_Neg = oInvoice.MON_InvoiceAmount
                                                End If
                                            End If

                                            ' The credit-note number is created once, from the
                                            ' first invoice consumed. Being ByRef, it is then
                                            ' reused by later calls and by the positive side.
                                            If EmptyString(sCreditNote) Then
                                                sCreditNote = "KRE" & oInvoice.InvoiceNo
                                            End If
                                            ' Adding to Invoices while the For Each still walks
                                            ' it. The new invoice is positive, so the
                                            ' negative-amount test keeps it from being picked up
                                            ' in this loop.
                                            oPosInvoice = oPayment.Invoices.Add("")
                                            oPosInvoice.MON_InvoiceAmount = dRemainingAmountToPay_Neg * -1
                                            oPosInvoice.MON_TransferredAmount = dRemainingAmountToPay_Neg * -1
                                            oPosInvoice.MATCH_Final = True
                                            oPosInvoice.MATCH_Matched = True
                                            ' Marked as not original and with suffix 5021, which
                                            ' tells these counter-postings apart from the 5020
                                            ' postings made on the positive side.
                                            oPosInvoice.MATCH_Original = False
                                            oPosInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.Matched
                                            oPosInvoice.MATCH_ID = oInvoice.MATCH_ID
                                            oPosInvoice.StatusCode = "02"
                                            oPosInvoice.MATCH_ClientNo = oInvoice.MATCH_ClientNo
                                            oPosInvoice.CustomerNo = oInvoice.CustomerNo
                                            oPosInvoice.InvoiceNo = sCreditNote
                                            oPosInvoice.MyField = oInvoice.MyField & "-" & Trim(Str(5021))
                                            oPosInvoice.VB_Profile = oPayment.VB_Profile
                                            ' The note goes on the consumed negative invoice, not
                                            ' on the new one, and names the client and customer of
                                            ' the positive column.
                                            oFreetext = oInvoice.Freetexts.Add("")
                                            oFreetext.Qualifier = 3
                                            oFreetext.Text = "Kreditnota brukt mot " & aArray(0, iIndexInArrayForPositiveAmount) & "/" & aArray(2, iIndexInArrayForPositiveAmount)

                                            ' Change the original amount, so we can leave
                                            dPaidNegAmount = dPaidNegAmount - dRemainingAmountToPay_Neg
                                            ' Example: -500 minus -300 gives -200, so the search
                                            ' goes on. Once the remaining amount reaches about
                                            ' zero, the column's open amount in row 6 is set to
                                            ' "0" and the loop stops.
                                            If dPaidNegAmount > -0.0001 Then 'IF >= -0,00001 then leave the loop
                                                bAddInvoice = True
                                                aArray(6, iIndexInArrayForNegativeAmount) = "0"
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If bAddInvoice Then
                        Exit For
                    End If
                Next oInvoice
                ' Set after the loop whether or not the whole amount was covered. The function's
                ' own result is never assigned, so the caller gets the default False.
                bAddInvoice = True

            ' Positive side: takes final positive invoices and books negative postings against
            ' them until the amount from row 4 is covered. It lowers both the invoice and the open
            ' amount of the column it belongs to.
            Case 2
                '2. Add a positive invoice
                dPaidPosAmount = Val(aArray(4, iIndexInArrayForNegativeAmount))
                ' Row 4 is read from the column given by iIndexInArrayForNegativeAmount, and the
                ' amount is negative. Adding it to a positive invoice amount lowers that invoice.
                dRemainingAmountToPay_Neg = dPaidPosAmount
                ' NB ! No relation to negative amount to ensure that income kroner does not fill a gap

                bAddInvoice = False
                ' Four passes, each looser than the last. Passes 1 and 2 require the invoice to
                ' share client and voucher key with the given column; passes 3 and 4 allow any.
                ' Odd passes accept only an invoice that can cover everything still open, while
                ' even passes also allow a partial portion.
                For iLoopCounter = 1 To 4
                    For Each oInvoice In oPayment.Invoices
                        If oInvoice.MATCH_Final And oInvoice.MON_InvoiceAmount > 0.9 Then 'Unmatched, and Positive amount
                            If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.Matched Then 'Matched on Invoicenumber
                                ' The invoice must also belong to some column of aArray. The loop
                                ' below finds that column by client, voucher key, customer and
                                ' code.
                                If oInvoice.MATCH_ClientNo = aArray(0, iIndexInArrayForNegativeAmount) Or iLoopCounter > 2 Then
                                    If xDelim(oInvoice.MyField, "-", 1, "", "", "") = aArray(1, iIndexInArrayForNegativeAmount) Or iLoopCounter > 2 Then
                                        ' After Exit For, i is left pointing at the matching
                                        ' column. The update of row 6 further down relies on this.
                                        For i = 0 To UBound(aArray, 2)
                                            If oInvoice.MATCH_ClientNo = aArray(0, i) Then
                                                If xDelim(oInvoice.MyField, "-", 1, "", "", "") = aArray(1, i) Then
                                                    If oInvoice.CustomerNo = aArray(2, i) Then
                                                        sMerknad = ""
                                                        If EmptyString(xDelim(oInvoice.MyField, "-", 3, "", "", "")) Then
                                                            sMerknad = "001"
                                                        Else
                                                            sMerknad = Trim(xDelim(oInvoice.MyField, "-", 3, "", "", ""))
                                                        End If
                                                        If sMerknad = aArray(8, i) Then
                                                            ' Columns whose open amount is already used up (row
                                                            ' 6 near zero) are skipped, so one column cannot be
                                                            ' drawn on twice.
                                                            If Val(aArray(6, i)) > 0.1 Then
                                                                bAddPosInvoice = True
                                                                ' Spr 5.5: Which amount to use on positive amount
                                                                'Sorry, as there is rounding in Aptic we cannot allow only absolute equal amounts
                                                                If IsEqualAmount(oInvoice.MON_InvoiceAmount, Val(aArray(6, i))) Then
                                                                    ' The invoice covers the whole remaining amount:
                                                                    ' with remaining -500, an invoice of 500 or more
                                                                    ' keeps the full -500.
                                                                    If oInvoice.MON_InvoiceAmount >= dRemainingAmountToPay_Neg * -1 Then
                                                                    Else
                                                                        ' Use maximum amount that satisfies negative amount
                                                                        If iLoopCounter = 1 Or iLoopCounter = 3 Then
                                                                            ' An odd pass waits for a later pass rather than
                                                                            ' taking a part. Pass 2 or 4 would instead cap the
                                                                            ' portion at the invoice amount.
                                                                            bAddPosInvoice = False
                                                                        Else
                                                                            dRemainingAmountToPay_Neg = oInvoice.MON_InvoiceAmount * -1
                                                                        End If
                                                                    End If
                                                                Else
                                                                    ' Use as much we can
                                                                    If oInvoice.MON_InvoiceAmount < Val(aArray(6, i)) Then 'Unmatched invoice < amount
                                                                        ' Use maximum amount that satisfies negative amount
                                                                        If oInvoice.MON_InvoiceAmount >= dRemainingAmountToPay_Neg * -1 Then
                                                                        Else
                                                                            ' Use maximum amount that satisfies negative amount
                                                                            If iLoopCounter = 1 Or iLoopCounter = 3 Then
                                                                                bAddPosInvoice = False
                                                                            Else
                                                                                dRemainingAmountToPay_Neg = oInvoice.MON_InvoiceAmount * -1
                                                                            End If
                                                                        End If
                                                                    Else ' Unmatched invoice > amount ( and dRemainingAmountToPay_Neg)
                                                                        ' Use maximum amount that satisfies negative amount
                                                                        If iLoopCounter = 1 Or iLoopCounter = 3 Then
                                                                            ' An invoice larger than its column's open amount is
                                                                            ' never used on odd passes. Even passes cap the
                                                                            ' portion at the column's open amount instead.
                                                                            bAddPosInvoice = False
                                                                        Else
                                                                            ' Example: open 200 against remaining -500 lowers
                                                                            ' the portion to -200. Open 700 keeps the full -500.
                                                                            If Val(aArray(6, i)) >= dRemainingAmountToPay_Neg * -1 Then

                                                                            Else
                                                                                ' Use maximum amount that satisfies negative amount
                                                                                dRemainingAmountToPay_Neg = Val(aArray(6, i)) * -1
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                                ' Both exits leave the column loop with i still on
                                                                ' the chosen column. Once a column is found, no
                                                                ' other column is tried for this invoice.
                                                                If bAddPosInvoice Then
                                                                    Exit For
                                                                End If
                                                            End If
                                                            If bAddPosInvoice Then
                                                                Exit For
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next i
                                        ' Example: invoice 300, column open 1000, remaining -500.
                                        ' Pass 1 rejects it, since 300 cannot cover 500. Pass 2
                                        ' caps the portion at -300, sets the invoice to 0, lowers
                                        ' the column to 700 and leaves -200 to find.
                                        If bAddPosInvoice Then
                                            ' Remove total paid amount from original invoice
                                            ' If we are finished - Use allways as much as possible
                                            ' Mark the original invoice as used
                                            'Sorry, as there is rounding in Aptic we cannot allow only absolute equal amounts
                                            If IsEqualAmount(oInvoice.MON_InvoiceAmount, dRemainingAmountToPay_Neg * -1) Then
                                                ' Near-equal amounts are set exactly to zero so no
                                                ' rounding residue is left. A zeroed invoice then
                                                ' fails the 0.9 test and is not taken again.
                                                oInvoice.MON_InvoiceAmount = 0
                                                oInvoice.MON_TransferredAmount = 0
                                            Else
                                                oInvoice.MON_InvoiceAmount = oInvoice.MON_InvoiceAmount + dRemainingAmountToPay_Neg
                                                oInvoice.MON_TransferredAmount = oInvoice.MON_TransferredAmount + dRemainingAmountToPay_Neg
                                            End If
                                            ' The new posting is negative, so the positive-amount
                                            ' test keeps it out of the For Each that is still
                                            ' walking this collection.
                                            oPosInvoice = oPayment.Invoices.Add("")
                                            oPosInvoice.MON_InvoiceAmount = dRemainingAmountToPay_Neg
                                            oPosInvoice.MON_TransferredAmount = dRemainingAmountToPay_Neg
                                            oPosInvoice.MATCH_Final = True
                                            oPosInvoice.MATCH_Matched = True
                                            ' Unlike the negative-side postings, this one counts
                                            ' as original and carries the partial
                                            ' client-and-invoice match type, with suffix 5020.
                                            oPosInvoice.MATCH_Original = True
                                            oPosInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.PartlyMatchedOnClientAndInvoice
                                            oPosInvoice.MATCH_ID = oInvoice.MATCH_ID
                                            oPosInvoice.StatusCode = "02"
                                            oPosInvoice.MATCH_ClientNo = oInvoice.MATCH_ClientNo
                                            oPosInvoice.CustomerNo = oInvoice.CustomerNo
                                            ' sCreditNote is filled only by the negative branch.
                                            ' If this branch runs first with an empty value, the
                                            ' posting gets that empty invoice number.
                                            oPosInvoice.InvoiceNo = sCreditNote
                                            oPosInvoice.MyField = oInvoice.MyField & "-" & Trim(Str(5020))
                                            oPosInvoice.VB_Profile = oPayment.VB_Profile
                                            oFreetext = oInvoice.Freetexts.Add("")
                                            oFreetext.Qualifier = 3
                                            oFreetext.Text = "Kreditnota brukt " & aArray(0, iIndexInArrayForNegativeAmount) & "/" & aArray(2, iIndexInArrayForNegativeAmount)

                                            ' Change the original amount, so we can leave
                                            aArray(6, i) = Trim(Str(Val(aArray(6, i)) + dRemainingAmountToPay_Neg))

                                            ' Subtracting a negative portion moves the total
                                            ' toward zero: -500 minus -300 leaves -200 to cover.
                                            dPaidPosAmount = dPaidPosAmount - dRemainingAmountToPay_Neg
                                            dRemainingAmountToPay_Neg = dPaidPosAmount

                                            ' Cleared so the next invoice has to find its own
                                            ' column before it is used.
                                            bAddPosInvoice = False

                                            ' Within 0.1 of zero counts as done. That ends the
                                            ' invoice loop and then the pass loop.
                                            If dRemainingAmountToPay_Neg > -0.1 Then 'IF >= -0,00001 then leave the loop
                                                bAddInvoice = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' Leaves the invoice loop once the amount is covered. The check below also
                        ' skips the remaining passes.
                        If bAddInvoice Then
                            Exit For
                        End If
                    Next oInvoice 'Get next invoice
                    ' Stops the remaining passes, so a later pass never draws on invoices for an
                    ' amount already covered.
                    If bAddInvoice Then
                        Exit For ' Finished with both pos and neg amount
                    End If
                Next iLoopCounter 'Get next iteration
                ' End adding a positive invoice
        End Select

    End Function

End Module
