' Validates matched postings on a payment and can split credit amounts across its invoice rows.
' Each public validator walks the payment's Invoices collection, considers only rows with
' MATCH_Final set, and appends Norwegian error text to the ByRef sErrorMessage, returning False
' when a rule fails. When bCalledFromManualMatch is set, an unexpected error is raised again to
' the caller; otherwise it is turned into message text. The private NorreRixAddInvoice reads a
' string table whose columns describe open items, adds offsetting invoice rows to the payment and
' updates the table's open amounts. Amounts are shown divided by 100, so they are held in
' hundredths, and Option Compare Text makes every string comparison here case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.DataLayer
Imports System.IO
Imports System.Runtime.InteropServices
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module vb_Utils
    ''' <summary>
    ''' Sums all final matched rows into nMatchedAmount and all final unmatched rows into
    ''' nOBSAmount, and keeps a running total per client for rows matched on invoice or customer. It
    ''' then rejects any client total below -0.1, a negative unmatched sum, or a matched sum larger
    ''' than the payment amount. sErrorMessage is appended to and never cleared here, and the
    ''' auto-match and export flags are not read.
    ''' </summary>
    Public Function ValidateMiderelFinance_APTIC_Postings(ByRef oPayment As Payment, ByRef sErrorMessage As String, ByRef bCalledFromAutoMatch As Boolean, ByRef bCalledFromManualMatch As Boolean, ByRef bCalledFromExport As Boolean) As Boolean

        ' This function is going to accept or decline postings
        ' in the GL account. Only posts on invoices can be posted
        '      to GL
        '           IF post on OBS, match customers:
        '           A client can not have total GL postings that are negattive

        Dim oInvoice As Invoice
        ' Inverted meaning: True says the client was not found in the list yet and must be
        ' appended after the search.
        Dim bCustomerExist As Boolean
        Dim nCustomerCounter As Short, nCustomerListSize As Short
        ' Row 0 holds the trimmed client number and row 1 that client's running total as text;
        ' each client is a column, because ReDim Preserve can only grow the last dimension.
        Dim aGLCustomerList(,) As String
        Dim nCounter As Short
        Dim bValidateOK As Boolean
        Dim bThrowException As Boolean
        ' Total of final rows that are not matched, checked below for a negative sum.
        Dim nOBSAmount As Double = 0
        ' Counts every final matched row, whatever its match type, for the comparison with the
        ' payment amount.
        Dim nMatchedAmount As Double = 0

        Try

            bValidateOK = True

            ' Only a manual-match caller gets the error raised again from the Catch block.
            If bCalledFromManualMatch Then
                bThrowException = True
            End If

            nCustomerCounter = 0
            ' Starts with one empty column; the first client fills column 0 instead of appending,
            ' so the list never keeps an empty leading column.
            ReDim aGLCustomerList(1, 0)

            For Each oInvoice In oPayment.Invoices
                ' Rows that are not final are ignored entirely, both for the client totals and for
                ' the unmatched sum.
                If oInvoice.MATCH_Final Then
                    If oInvoice.MATCH_Matched Then
                        nMatchedAmount = nMatchedAmount + oInvoice.MON_InvoiceAmount
                        ' Rows matched in other ways, such as on GL, add only to nMatchedAmount
                        ' and never reach the per-client totals.
                        If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Or oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer Then
                            bCustomerExist = True
                            If nCustomerCounter = 0 Then
                                ' First customer to add;
                                aGLCustomerList(0, 0) = oInvoice.MATCH_ClientNo.Trim
                                ' Totals are kept as strings and read back with Val; for example,
                                ' 500 and then -800 for the same client leave "-300" in the
                                ' column.
                                aGLCustomerList(1, 0) = oInvoice.MON_InvoiceAmount.ToString
                                bCustomerExist = False
                                nCustomerCounter = nCustomerCounter + 1
                            Else
                                ' Is customer already registered?
                                nCustomerListSize = UBound(aGLCustomerList, 2)
                                For nCounter = 0 To nCustomerListSize
                                    ' Compares the trimmed client numbers without regard to case,
                                    ' so "ab1" and "AB1" count as one client.
                                    If oInvoice.MATCH_ClientNo.Trim = aGLCustomerList(0, nCounter) Then
                                        ' Yes, customer exists in list;
                                        aGLCustomerList(1, nCounter) = (oInvoice.MON_InvoiceAmount + Val(aGLCustomerList(1, nCounter))).ToString
                                        bCustomerExist = False
                                    End If
                                Next nCounter
                            End If
                            ' Still True only when the search loop found no column with this
                            ' client number.
                            If bCustomerExist Then
                                ' A new customer, add him/her to the list of GL customers
                                nCustomerListSize = UBound(aGLCustomerList, 2) + 1
                                ReDim Preserve aGLCustomerList(1, nCustomerListSize)
                                aGLCustomerList(0, nCustomerListSize) = oInvoice.MATCH_ClientNo.Trim
                                aGLCustomerList(1, nCustomerListSize) = oInvoice.MON_InvoiceAmount.ToString
                            End If
                        End If

                    Else
                        ' A final row that is not matched counts toward the unmatched (OBS) sum.
                        nOBSAmount = nOBSAmount + oInvoice.MON_InvoiceAmount
                    End If
                End If

            Next oInvoice

            ' Loop through allpostings to GL to check thats not a client is credited with more
            ' than he/she is debitet on one account
            nCustomerListSize = UBound(aGLCustomerList, 2)
            For nCustomerCounter = 0 To nCustomerListSize
                ' The -0.1 tolerance lets rounding remainders pass; a total of -300 fails and is
                ' shown as -3,00 after dividing by 100.
                If Val(aGLCustomerList(1, nCustomerCounter)) < -0.1 Then
                    sErrorMessage = sErrorMessage & vbCrLf & "Totalt posteringsbeløp på en kreditor er negativt." & vbCrLf & "Kreditor: " & aGLCustomerList(0, nCustomerCounter) & "   Beløp: " & VB6.Format(Val(aGLCustomerList(1, nCustomerCounter)) / 100, "##,##0.00") & vbCrLf
                    bValidateOK = False
                End If
            Next nCustomerCounter

            'Check if the OBS amount is less than 0
            If nOBSAmount < 0 Then
                sErrorMessage = sErrorMessage & vbCrLf & "Det er ikke lov å fære et negativt beløp mot OBS-konto." & vbCrLf & "Kreditor: " & aGLCustomerList(0, nCustomerListSize) & "   Beløp: " & VB6.Format(nOBSAmount / 100, "##,##0.00") & vbCrLf
                bValidateOK = False
            ElseIf nMatchedAmount > oPayment.MON_InvoiceAmount Then
                sErrorMessage = sErrorMessage & vbCrLf & "Det er ikke lov å fære et negativt beløp mot OBS-konto." & vbCrLf & "Kreditor: " & aGLCustomerList(0, nCustomerListSize) & "   Beløp: " & VB6.Format(nOBSAmount / 100, "##,##0.00") & vbCrLf
                bValidateOK = False
            End If

            ' The heading is added only for manual matching; because the message is ByRef and not
            ' cleared, earlier text from the caller also triggers it.
            If Not EmptyString(sErrorMessage) And bCalledFromManualMatch Then
                sErrorMessage = "Det ble funnet ugyldige posteringer:" & vbCrLf & vbCrLf & sErrorMessage
            End If

        Catch ex As Exception
            ' Raises the caught error again with this routine's name as the source; otherwise the
            ' error text replaces the whole message and the result becomes False.
            If bThrowException Then
                Err.Raise(Err.Number, "ValidateMiderelFinance_APTIC_Postings", Err.Description)
            Else
                sErrorMessage = "En uventet feil oppstod i rutinen ValidateMiderelFinance_APTIC_Postings: " & vbCrLf & ex.Message
            End If
            bValidateOK = False
        End Try

        Return bValidateOK

    End Function

    ''' <summary>
    ''' Rejects every final row with a negative amount, whatever its match state, and appends one
    ''' message per rejected row. The message names the invoice number and customer number when each
    ''' is present, in four variants. The auto-match and export flags are not read.
    ''' </summary>
    Public Function ValidateGardavex_APTIC_Postings(ByRef oPayment As Payment, ByRef sErrorMessage As String, ByRef bCalledFromAutoMatch As Boolean, ByRef bCalledFromManualMatch As Boolean, ByRef bCalledFromExport As Boolean) As Boolean

        Dim oInvoice As Invoice
        Dim bValidateOK As Boolean
        Dim bThrowException As Boolean

        Try

            bValidateOK = True

            If bCalledFromManualMatch Then
                bThrowException = True
            End If

            For Each oInvoice In oPayment.Invoices
                If oInvoice.MATCH_Final Then
                    ' Strictly below zero, with no tolerance: -1 fails while 0 passes.
                    If oInvoice.MON_InvoiceAmount < 0 Then
                        If Not EmptyString(oInvoice.InvoiceNo) Then
                            If Not EmptyString(oInvoice.CustomerNo) Then
                                sErrorMessage = sErrorMessage & vbCrLf & "Negativ posteringsbeløp er ikke lov." & vbCrLf & "Kundenr.: " & oInvoice.CustomerNo & "Fakturanr.: " & oInvoice.InvoiceNo & vbCrLf & "Beløp: " & VB6.Format(oInvoice.MON_InvoiceAmount / 100, "##,##0.00") & vbCrLf
                            Else
                                sErrorMessage = sErrorMessage & vbCrLf & "Negativ posteringsbeløp er ikke lov." & vbCrLf & "Fakturanr.: " & oInvoice.InvoiceNo & "   Beløp: " & VB6.Format(oInvoice.MON_InvoiceAmount / 100, "##,##0.00") & vbCrLf
                            End If
                        ElseIf Not EmptyString(oInvoice.CustomerNo) Then
                            sErrorMessage = sErrorMessage & vbCrLf & "Negativ posteringsbeløp er ikke lov." & vbCrLf & "Kundenr.: " & oInvoice.CustomerNo & "   Beløp: " & VB6.Format(oInvoice.MON_InvoiceAmount / 100, "##,##0.00") & vbCrLf
                        Else
                            sErrorMessage = sErrorMessage & vbCrLf & "Negativ posteringsbeløp er ikke lov." & vbCrLf & "Beløp: " & VB6.Format(oInvoice.MON_InvoiceAmount / 100, "##,##0.00") & vbCrLf
                        End If
                        bValidateOK = False
                    End If
                End If

            Next oInvoice

            ' Same heading rule as the first validator; text already in the ByRef message also
            ' counts.
            If Not EmptyString(sErrorMessage) And bCalledFromManualMatch Then
                sErrorMessage = "Det ble funnet ugyldige posteringer:" & vbCrLf & vbCrLf & sErrorMessage
            End If

        Catch ex As Exception
            If bThrowException Then
                Err.Raise(Err.Number, "ValidateGardavex_APTIC_Postings", Err.Description)
            Else
                sErrorMessage = "En uventet feil oppstod i rutinen ValidateGardavex_APTIC_Postings: " & vbCrLf & ex.Message
            End If
        End Try

        Return bValidateOK

    End Function

    ''' <summary>
    ''' Checks final rows matched on invoice and flags those whose amount differs from the number in
    ''' MyField3 by 1 or more. Unlike the other validators, it clears sErrorMessage first, and each
    ''' failing row replaces the text, so only the last failing invoice is described. Each failing
    ''' row also gets a free text with qualifier 4. The message asks the user to answer Yes to undo
    ''' the match.
    ''' </summary>
    Public Function ValidateCyverioPartlyMatched(ByRef oPayment As Payment, ByRef sErrorMessage As String, ByRef bCalledFromAutoMatch As Boolean, ByRef bCalledFromManualMatch As Boolean, ByRef bCalledFromExport As Boolean) As Boolean

        Dim oInvoice As Invoice
        Dim bValidateOK As Boolean
        Dim bThrowException As Boolean
        Dim oFreeText As Freetext
        Dim nCurrencyRate As Object

        Try

            bValidateOK = True
            sErrorMessage = ""

            If bCalledFromManualMatch Then
                bThrowException = True
            End If

            For Each oInvoice In oPayment.Invoices
                If oInvoice.MATCH_Final And oInvoice.MATCH_Matched Then
                    If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                        nCurrencyRate = Math.Round(CDbl(oInvoice.Dim2) / 100, 4)
                        If nCurrencyRate = 0 Then
                            nCurrencyRate = 1
                        End If
                        ' CDbl parses by the current culture, and periods are turned into commas
                        ' first, which suits a comma decimal separator; for example, an amount of
                        ' 10000 against "10000.5" differs by 0,5 and passes, while "9000" differs
                        ' by 1000 and fails.
                        If Math.Abs(Math.Round(oInvoice.MON_InvoiceAmount, 2) - Math.Round(CDbl(Replace(oInvoice.MyField3, ".", ",")), 2)) < 1 Then
                        Else
                            ' Plain assignment, so text from an earlier failing invoice is
                            ' discarded.
                            sErrorMessage = "En delavstemt faktura forsøkes nedbetalt," & vbCrLf & "eller du avstemmer et mindre beløp enn restbeløp." & vbCrLf
                            sErrorMessage = sErrorMessage & "Dette kan skape agioproblemer." & vbCrLf & vbCrLf & "Fakturanr.: " & oInvoice.InvoiceNo & "   Beløp: " & VB6.Format(oInvoice.MON_InvoiceAmount / 100, "##,##0.00") & vbCrLf & vbCrLf
                            sErrorMessage = sErrorMessage & "Svar Ja hvis du vil oppheve denne."
                            bValidateOK = False
                            ' Marks the invoice itself so the partly matched state stays visible
                            ' on the row.
                            oFreeText = oInvoice.Freetexts.Add("")
                            oFreeText.Text = "Delavstemt faktura"
                            oFreeText.Qualifier = 4
                        End If
                    End If
                End If

            Next oInvoice

        Catch ex As Exception
            If bThrowException Then
                Err.Raise(Err.Number, "ValidateCyverioPartlyMatched", Err.Description)
            Else
                sErrorMessage = "En uventet feil oppstod i rutinen ValidateCyverioPartlyMatched: " & vbCrLf & ex.Message
                ' Only the non-raising path sets the result to False; after a raise, the return is
                ' not reached.
                bValidateOK = False
            End If
        End Try

        Return bValidateOK

    End Function
    ''' <summary>
    ''' Each column of aArray describes one open item: row 0 is the client number, row 1 is compared
    ''' with the first "-" part of MyField via xDelim, row 2 is the customer number, row 4 is an
    ''' amount, row 6 is the open amount left and row 8 is the invoice type. Type 1 offsets a
    ''' negative entry against negative final invoices, and type 2 spreads a negative entry over
    ''' positive ones; any other type does nothing. sCreditNote is ByRef, so a number created in
    ''' type 1 is reused as InvoiceNo by later calls that pass the same variable.
    ''' </summary>
    Private Function NorreRixAddInvoice(ByRef oPayment As Payment, ByRef aArray(,) As String, ByRef iIndexInArrayForNegativeAmount As Short, ByRef iIndexInArrayForPositiveAmount As Short, ByRef iTypeOfInvoiceToAdd As Short, ByRef sCreditNote As String) As Boolean

        Dim oInvoice As Invoice
        Dim oNewInvoice As Invoice
        Dim oFreeText As Freetext
        Dim nAmountToUse As Double
        Dim nTempAmount As Double
        Dim nAmountToMatch As Double
        Dim bInvoiceFound As Boolean
        Dim iLoopCounter As Short
        Dim iCounter As Integer
        Dim bInvoiceFullyUsed As Boolean
        Dim sTypeOfInvoice As String

        Select Case iTypeOfInvoiceToAdd
            Case 1
                ' A negative amount, matched against credit rows below -0.1.
                nAmountToMatch = Val(aArray(4, iIndexInArrayForNegativeAmount))
                bInvoiceFound = False
                For Each oInvoice In oPayment.Invoices
                    If oInvoice.MATCH_Final And oInvoice.MON_InvoiceAmount < -0.1 Then
                        If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                            If oInvoice.MATCH_ClientNo = aArray(0, iIndexInArrayForNegativeAmount) Then
                                If xDelim(oInvoice.MyField, "-", 1, "", "", "") = aArray(1, iIndexInArrayForNegativeAmount) Then
                                    If oInvoice.CustomerNo = aArray(2, iIndexInArrayForNegativeAmount) Then
                                        sTypeOfInvoice = ""
                                        ' A MyField without a third "-" part counts as type "001",
                                        ' so it matches entries whose row 8 is "001".
                                        If EmptyString(xDelim(oInvoice.MyField, "-", 3, "", "", "")) Then
                                            sTypeOfInvoice = "001"
                                        Else
                                            sTypeOfInvoice = Trim(xDelim(oInvoice.MyField, "-", 3, "", "", ""))
                                        End If
                                        If sTypeOfInvoice = aArray(8, iIndexInArrayForNegativeAmount) Then
                                            ' Takes the whole remaining amount when the credit row
                                            ' covers it, and otherwise takes the row's own amount.
                                            ' For example, with -500 to match, a row of -700 gives
                                            ' -500 and a row of -300 gives -300.
                                            If IsEqualAmount(oInvoice.MON_InvoiceAmount, nAmountToMatch) Then
                                                nTempAmount = nAmountToMatch
                                            ElseIf oInvoice.MON_InvoiceAmount < nAmountToMatch Then
                                                nTempAmount = nAmountToMatch
                                            Else
                                                nTempAmount = oInvoice.MON_InvoiceAmount
                                            End If
                                            ' Only the first credit row names the credit note, as
                                            ' "KRE" plus its invoice number; later rows keep that
                                            ' name.
                                            If EmptyString(sCreditNote) Then
                                                sCreditNote = "KRE" & oInvoice.InvoiceNo
                                            End If
                                            ' The new row carries the negated amount (e.g. +300
                                            ' for -300), keeps the same MATCH_ID and client, is
                                            ' not an original row, and gets the suffix "-5021" on
                                            ' MyField.
                                            oNewInvoice = oPayment.Invoices.Add("")
                                            oNewInvoice.MON_InvoiceAmount = nTempAmount * -1
                                            oNewInvoice.MON_TransferredAmount = nTempAmount * -1
                                            oNewInvoice.MATCH_Final = True
                                            oNewInvoice.MATCH_Matched = True
                                            oNewInvoice.MATCH_Original = False
                                            oNewInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice
                                            oNewInvoice.MATCH_ID = oInvoice.MATCH_ID
                                            oNewInvoice.StatusCode = "02"
                                            oNewInvoice.MATCH_ClientNo = oInvoice.MATCH_ClientNo
                                            oNewInvoice.CustomerNo = oInvoice.CustomerNo
                                            oNewInvoice.InvoiceNo = sCreditNote
                                            oNewInvoice.MyField = oInvoice.MyField & "-" & Trim(Str(CShort(5021)))
                                            oNewInvoice.VB_Profile = oPayment.VB_Profile
                                            ' The note goes on the existing credit row and names
                                            ' the positive entry it was used against.
                                            oFreeText = oInvoice.Freetexts.Add("")
                                            oFreeText.Qualifier = 3
                                            oFreeText.Text = "Kreditnota brukt mot " & aArray(0, iIndexInArrayForPositiveAmount) & "/" & aArray(2, iIndexInArrayForPositiveAmount)
                                            ' With -500 to match and -300 taken, -200 remains, so
                                            ' the search goes on; reaching zero sets the entry's
                                            ' open amount to "0" and stops.
                                            nAmountToMatch = nAmountToMatch - nTempAmount
                                            If nAmountToMatch > -0.0001 Then
                                                bInvoiceFound = True
                                                aArray(6, iIndexInArrayForNegativeAmount) = "0"
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If bInvoiceFound Then
                        Exit For
                    End If
                Next oInvoice
                bInvoiceFound = True

            Case 2
                ' nAmountToUse is the negative amount still to spread, and nTempAmount is the
                ' share being placed on the current invoice.
                nAmountToUse = Val(aArray(4, iIndexInArrayForNegativeAmount))
                nTempAmount = nAmountToUse
                bInvoiceFound = False
                ' Up to four passes. Passes 1 and 2 need the invoice to share the negative entry's
                ' client number and first MyField part, while passes 3 and 4 accept any. Odd
                ' passes only take an invoice that absorbs the whole remainder; even passes accept
                ' a partial share.
                iLoopCounter = 1
                Do
                    For Each oInvoice In oPayment.Invoices
                        ' Only final positive rows above 0.9 can receive part of the negative
                        ' amount.
                        If oInvoice.MATCH_Final And oInvoice.MON_InvoiceAmount > 0.9 Then
                            If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                                If oInvoice.MATCH_ClientNo = aArray(0, iIndexInArrayForNegativeAmount) Or iLoopCounter > 2 Then
                                    If xDelim(oInvoice.MyField, "-", 1, "", "", "") = aArray(1, iIndexInArrayForNegativeAmount) Or iLoopCounter > 2 Then
                                        ' Finds the table entry describing this invoice (client,
                                        ' first MyField part, customer and type) with an open
                                        ' amount above 0.1.
                                        For iCounter = 0 To UBound(aArray, 2)
                                            If oInvoice.MATCH_ClientNo = aArray(0, iCounter) Then
                                                If xDelim(oInvoice.MyField, "-", 1, "", "", "") = aArray(1, iCounter) Then
                                                    If oInvoice.CustomerNo = aArray(2, iCounter) Then
                                                        sTypeOfInvoice = ""
                                                        If EmptyString(xDelim(oInvoice.MyField, "-", 3, "", "", "")) Then
                                                            sTypeOfInvoice = "001"
                                                        Else
                                                            sTypeOfInvoice = Trim(xDelim(oInvoice.MyField, "-", 3, "", "", ""))
                                                        End If
                                                        If sTypeOfInvoice = aArray(8, iCounter) Then
                                                            If Val(aArray(6, iCounter)) > 0.1 Then
                                                                bInvoiceFullyUsed = True
                                                                ' When the invoice equals its open amount, it is
                                                                ' checked against the remainder. For example, with
                                                                ' -400 to place, an invoice of 600 takes -400, while
                                                                ' one of 300 is skipped on odd passes and takes -300
                                                                ' on even ones.
                                                                If IsEqualAmount(oInvoice.MON_InvoiceAmount, Val(aArray(6, iCounter))) Then
                                                                    If oInvoice.MON_InvoiceAmount >= nTempAmount * -1 Then
                                                                    Else
                                                                        If iLoopCounter = 1 Or iLoopCounter = 3 Then
                                                                            bInvoiceFullyUsed = False
                                                                        Else
                                                                            nTempAmount = oInvoice.MON_InvoiceAmount * -1
                                                                        End If
                                                                    End If
                                                                ElseIf oInvoice.MON_InvoiceAmount < Val(aArray(6, iCounter)) Then
                                                                    If oInvoice.MON_InvoiceAmount >= nTempAmount * -1 Then
                                                                    Else
                                                                        If iLoopCounter = 1 Or iLoopCounter = 3 Then
                                                                            bInvoiceFullyUsed = False
                                                                        Else
                                                                            nTempAmount = oInvoice.MON_InvoiceAmount * -1
                                                                        End If
                                                                    End If
                                                                Else
                                                                    ' An invoice above its open amount is skipped on odd
                                                                    ' passes; even passes cap the share at the open
                                                                    ' amount, so open 200 with -500 to place gives -200.
                                                                    If iLoopCounter = 1 Or iLoopCounter = 3 Then
                                                                        bInvoiceFullyUsed = False
                                                                    Else
                                                                        If Val(aArray(6, iCounter)) >= nTempAmount * -1 Then
                                                                        Else
                                                                            nTempAmount = Val(aArray(6, iCounter)) * -1
                                                                        End If
                                                                    End If
                                                                End If
                                                                ' Leaving the loop here keeps iCounter on the
                                                                ' matching entry, which the update of row 6 below
                                                                ' relies on.
                                                                If bInvoiceFullyUsed Then
                                                                    Exit For
                                                                End If
                                                            End If
                                                            If bInvoiceFullyUsed Then
                                                                Exit For
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next iCounter

                                        If bInvoiceFullyUsed Then
                                            ' An exact match sets the amount to zero instead of
                                            ' adding, so no rounding remainder is left on the row.
                                            If IsEqualAmount(oInvoice.MON_InvoiceAmount, nTempAmount * -1) Then
                                                oInvoice.MON_InvoiceAmount = 0
                                                oInvoice.MON_TransferredAmount = 0
                                            Else
                                                oInvoice.MON_InvoiceAmount = oInvoice.MON_InvoiceAmount + nTempAmount
                                                oInvoice.MON_TransferredAmount = oInvoice.MON_TransferredAmount + nTempAmount
                                            End If
                                            ' The new row is GL-matched, is marked original,
                                            ' carries the negative share, uses sCreditNote as
                                            ' invoice number and gets the suffix "-5020" on
                                            ' MyField.
                                            oNewInvoice = oPayment.Invoices.Add("")
                                            oNewInvoice.MON_InvoiceAmount = nTempAmount
                                            oNewInvoice.MON_TransferredAmount = nTempAmount
                                            oNewInvoice.MATCH_Final = True
                                            oNewInvoice.MATCH_Matched = True
                                            oNewInvoice.MATCH_Original = True
                                            oNewInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL
                                            oNewInvoice.MATCH_ID = oInvoice.MATCH_ID
                                            oNewInvoice.StatusCode = "02"
                                            oNewInvoice.MATCH_ClientNo = oInvoice.MATCH_ClientNo
                                            oNewInvoice.CustomerNo = oInvoice.CustomerNo
                                            oNewInvoice.InvoiceNo = sCreditNote
                                            oNewInvoice.MyField = oInvoice.MyField & "-" & Trim(Str(CShort(5020)))
                                            oNewInvoice.VB_Profile = oPayment.VB_Profile
                                            oFreeText = oInvoice.Freetexts.Add("")
                                            oFreeText.Qualifier = 3
                                            oFreeText.Text = "Kreditnota brukt " & aArray(0, iIndexInArrayForNegativeAmount) & "/" & aArray(2, iIndexInArrayForNegativeAmount)
                                            ' Lowers the entry's open amount, e.g. 600 plus -400
                                            ' leaves "200".
                                            aArray(6, iCounter) = Trim(Str(Val(aArray(6, iCounter)) + nTempAmount))
                                            ' With -500 to spread and -300 placed, -200 moves on
                                            ' to the next invoice; above -0.1 counts as fully
                                            ' spread and ends both loops.
                                            nAmountToUse = nAmountToUse - nTempAmount
                                            nTempAmount = nAmountToUse
                                            bInvoiceFullyUsed = False
                                            If nTempAmount > -0.1 Then
                                                bInvoiceFound = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        If bInvoiceFound Then
                            Exit For
                        End If
                    Next oInvoice
                    If bInvoiceFound Then
                        Exit Do
                    End If
                    ' After the fourth pass the loop stops even if some amount is still unspread.
                    iLoopCounter = iLoopCounter + 1
                Loop While iLoopCounter <= 4
        End Select

    End Function
End Module
