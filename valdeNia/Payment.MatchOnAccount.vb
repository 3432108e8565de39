' Matches a payment against a table of candidate open items held in aPossibleInvoiceNos, a string
' array whose first index selects a field (row 3 the amount, row 11 a "TRUE" mark for chosen
' items, rows 8, 9, 10 and 12 ERP ids) and whose second index selects one candidate column.
' MATCH_Reset empties the table and plants a "*" marker, MATCH_CreatePossibleInvoice adds columns,
' and the navigation methods move lInvoiceCounter over them. MATCH_OnAccount picks columns by
' amount, using MATCH_DeductAndMatch to drop surplus items, while MATCH_OnInvoiceNo takes every
' column that carries an id; both then add the chosen columns to the payment as new final
' invoices. MATCH_SplitInvoiceOnFreetext separately splits an invoice on amounts found in its free
' text. String comparison in this file ignores case, so the "TRUE", "*" and client checks do too.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Public Class Payment

    ''' <summary>
    ''' Matches the payment on candidate amounts: first a single column whose row 3 equals the
    ''' target, otherwise the run of columns from the start whose sum first reaches it, trimmed by
    ''' MATCH_DeductAndMatch. The target is the payment's invoice amount plus nDeviationAmount, then
    ''' minus it; because the parameter is ByRef, the caller's variable comes back negated when the
    ''' second try runs. iIterations caps both the size of the subsets dropped and the number of
    ''' extra columns tried. Returns False when the currencies differ or nothing is picked;
    ''' otherwise the last added row decides the result.
    ''' </summary>
    Public Function MATCH_OnAccount(ByRef iIterations As Short, ByRef sClientNo As String, Optional ByRef nDeviationAmount As Double = 0) As Boolean
        Dim i As Integer
        Dim j As Integer
        ' Becomes True once a set of columns has been chosen; the currency check and the invoice
        ' creation below run only while it holds.
        Dim lPosition As Boolean = False
        Dim nInvoiceSum As Double = 0
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        ' Working copy for MATCH_DeductAndMatch: row 0 holds the amounts of columns 0 to i, and
        ' row 1 is 0 for a kept column and 1 for a column dropped to cover the surplus.
        Dim aLocalArray(,) As Double
        Dim bOK As Boolean = False
        Dim bReturnValue As Boolean = False
        Dim bDifferenceInCurrency As Boolean
        Dim iTryOnPositiv As Short
        ' Number of candidate columns; it bounds how far the window can be widened below.
        Dim iNOTmatchedInvoices As Integer
        Dim iMatchedInvoices As Integer
        Dim iNoOfValidCombinations As Short
        ' Set both when a single exact column is found and when the amount is ambiguous, so in
        ' either case the summing search is skipped.
        Dim bNumericValidCombinations As Boolean = False
        Dim nAmountToMatch As Double

        'Check if we have diffence in currency;
        bDifferenceInCurrency = sMON_TransferCurrency <> sMON_InvoiceCurrency

        'Don't try to match item if invoicecurrency is different from transfercurrency
        If bDifferenceInCurrency Then
            MATCH_OnAccount = False
        Else

            ' With an empty table the function returns bReturnValue, which is still False.
            If Not Array_IsEmpty(aPossibleInvoiceNos) Then

                'Run 1 time if there is no deviation, run 2 times if there is a deviation
                For iTryOnPositiv = 1 To 2

                    'Loop through array with Invoices and see if the current amount is possible to match
                    If iTryOnPositiv = 1 Then
                        'try negative first
                        nAmountToMatch = nMON_InvoiceAmount + nDeviationAmount
                    Else
                        'try positive if amounts unequal
                        nDeviationAmount = nDeviationAmount * -1
                        ' Example: an invoice amount of 1000 with a deviation of 50 tries 1050
                        ' first and then 950. nAmountToMatch keeps the last value tried, and the
                        ' summing search below uses that value.
                        nAmountToMatch = nMON_InvoiceAmount + nDeviationAmount
                    End If
                    ' -1 means no single column has been found yet.
                    iMatchedInvoices = -1
                    For i = 0 To UBound(aPossibleInvoiceNos, 2)
                        ' Val parses the stored string and the comparison is exact equality of
                        ' Doubles, with no tolerance.
                        If nAmountToMatch = Val(aPossibleInvoiceNos(3, i)) Then
                            ' A first hit is kept only for a nonzero target; a second equal
                            ' amount, or any hit on a zero target, makes the amount ambiguous,
                            ' clears the hit and leaves bNumericValidCombinations True, which also
                            ' blocks the summing search unless the second try finds a single
                            ' column.
                            If iMatchedInvoices = -1 And nAmountToMatch <> 0 Then
                                iMatchedInvoices = i
                            Else
                                bNumericValidCombinations = True
                                iMatchedInvoices = -1
                                Exit For
                            End If
                        End If
                    Next i

                    'If nDeviationAmount is 0, then there is nothing more to search for; Exit
                    If nDeviationAmount = 0 Or iMatchedInvoices <> -1 Then Exit For

                    'If not, then we look one more time for positiv amounts
                Next iTryOnPositiv

                'If we've found a specific amount, then mark that amount as used;
                If iMatchedInvoices <> -1 Then
                    ' Marks the single column as chosen; i is set to the last column so the later
                    ' loops over 0 to i reach it wherever it sits.
                    aPossibleInvoiceNos(11, iMatchedInvoices) = "TRUE"
                    bNumericValidCombinations = True
                    lPosition = True
                    i = UBound(aPossibleInvoiceNos, 2)
                End If


                'If no exactmatch on amount is found
                If Not bNumericValidCombinations Then
                    ' Column count, UBound plus one, since the second index starts at 0.
                    iNOTmatchedInvoices = UBound(aPossibleInvoiceNos, 2) + 1
                    bOK = True

                    'Sum amounts to find what combination of invoices generates the same amount as the payment
                    For i = 0 To UBound(aPossibleInvoiceNos, 2)
                        nInvoiceSum = nInvoiceSum + Val(aPossibleInvoiceNos(3, i))
                        ' Columns are summed in table order. Example: amounts 300, 200, 500 and a
                        ' target of 700 give running sums 300, 500 and 1000; the loop stops at i =
                        ' 2 with a surplus of 300 for MATCH_DeductAndMatch to remove.
                        If nInvoiceSum >= nAmountToMatch Then
                            'checks to find 'difference-items'
                            If nInvoiceSum = nAmountToMatch Then
                                ' A zero target reached by a zero first amount counts as no match,
                                ' and the function returns False at once.
                                If i = 0 And nInvoiceSum = 0 Then
                                    MATCH_OnAccount = False
                                    Exit Function
                                Else
                                    ' An exact running sum takes every column from 0 to i, and bOK
                                    ' False skips the trimming step.
                                    bOK = False
                                    lPosition = True
                                    For j = 0 To i
                                        aPossibleInvoiceNos(11, j) = "TRUE"
                                    Next
                                End If
                            Else
                                ' Overshoot: the surplus, nInvoiceSum minus nAmountToMatch, must
                                ' be covered by dropping some of the columns in the window.
                                bOK = True
                            End If
                            Exit For
                        End If
                    Next i
                    ' If the loop ran out without reaching the target, bOK is still True and i is
                    ' one past the last column, which the next lines pull back; the surplus is
                    ' then negative, so only negative amounts can cover it. With iIterations at 0,
                    ' no trimming is tried.
                    If bOK And iIterations > 0 Then
                        If i > UBound(aPossibleInvoiceNos, 2) Then
                            i = UBound(aPossibleInvoiceNos, 2)
                        End If
                        ' ReDim without Preserve sets row 1 to 0, so every column starts as kept.
                        ReDim aLocalArray(1, i)
                        For j = 0 To i
                            aLocalArray(0, j) = Val(aPossibleInvoiceNos(3, j))
                        Next j
                        ' The count is reset only here and then accumulates over every later call,
                        ' so a second valid subset found on any call makes the match ambiguous.
                        iNoOfValidCombinations = 0
                        ' In the example above, column 0 (300) equals the surplus on its own, so
                        ' it is flagged as dropped and columns 1 and 2 (200 + 500) form the match.
                        lPosition = MATCH_DeductAndMatch(aLocalArray, iIterations, _
                            nInvoiceSum - nAmountToMatch, iNoOfValidCombinations)
                        If Not lPosition Then
                            ' Widens the window by one column at a time, at most iIterations
                            ' times, retrying the trim with each larger surplus.
                            For iTryOnPositiv = 1 To iIterations  'Changed from 10 to iIterations
                                'Finds the next item
                                i = i + 1
                                ' Past the last column, i is stepped back so it again points at
                                ' the last column in the window.
                                If i >= iNOTmatchedInvoices Then
                                    'If no combination of invoices found that
                                    'matches the payments, do not use the last invoice
                                    i = i - 1
                                    Exit For
                                End If
                                ' The new column is tested before it is added to aLocalArray, so
                                ' it can complete the sum but is never one of the dropped columns;
                                ' it is appended afterwards with row 1 at 0, that is, kept.
                                If nInvoiceSum + Val(aPossibleInvoiceNos(3, i)) = nAmountToMatch Then
                                    lPosition = True
                                Else
                                    lPosition = MATCH_DeductAndMatch(aLocalArray, iIterations, nInvoiceSum + Val(aPossibleInvoiceNos(3, i)) - nAmountToMatch, iNoOfValidCombinations)
                                End If
                                ' More than one valid subset means the match is ambiguous, so
                                ' widening stops.
                                If iNoOfValidCombinations > 1 Then
                                    Exit For
                                End If
                                nInvoiceSum = nInvoiceSum + Val(aPossibleInvoiceNos(3, i))
                                ' Preserve keeps the amounts and flags; only the last dimension
                                ' grows, which is the only one ReDim Preserve may change.
                                ReDim Preserve aLocalArray(1, i)
                                aLocalArray(0, i) = Val(aPossibleInvoiceNos(3, i))
                                If lPosition Then Exit For
                            Next iTryOnPositiv
                        End If
                        If lPosition Then
                            For j = 0 To i
                                If aLocalArray(1, j) = 0 Then 'Only add invoices that are used
                                    aPossibleInvoiceNos(11, j) = "TRUE"
                                End If
                            Next j
                        End If
                    End If
                End If

                ' When bMATCH_ErrorInValuta is set, any chosen column cancels the match and leaves
                ' the error text for the caller.
                If lPosition And bMATCH_ErrorInValuta Then
                    For j = 0 To i
                        If aPossibleInvoiceNos(11, j) = "TRUE" Then
                            sMATCH_ErrorText = "Can't match the payment, because at least 1 of the open items is in a different currency than the payment."
                            lPosition = False
                        End If
                    Next j
                End If

                If lPosition Then
                    'Set the payment to matched
                    eMATCH_Matched = BabelFiles.MatchStatus.Matched
                    ' Existing invoices stay but lose their final flag, so only the rows added
                    ' below are final.
                    For Each oInvoice In Me.Invoices
                        oInvoice.MATCH_Final = False
                    Next oInvoice
                    ' The upper bound is read once at loop start, so the loop visits columns 0 to
                    ' the end of the window while reusing i as its counter.
                    For i = 0 To i
                        If aPossibleInvoiceNos(11, i) = "TRUE" Then

                            oInvoice = oInvoices.Add()
                            oInvoice.objFile = oFile
                            oInvoice.VB_Profile = oProfile
                            oInvoice.MON_InvoiceAmount = Val(aPossibleInvoiceNos(3, i))
                            ' The transferred amount is copied only when the payment's invoice and
                            ' transferred amounts are equal.
                            If MON_InvoiceAmount = nMON_TransferredAmount Then
                                oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                            End If

                            ' The customer number comes from row 2, or from row 12 when row 2 is
                            ' empty.
                            oInvoice.InvoiceNo = aPossibleInvoiceNos(0, i)
                            If Len(aPossibleInvoiceNos(2, i)) > 0 Then
                                oInvoice.CustomerNo = aPossibleInvoiceNos(2, i)
                            ElseIf Len(aPossibleInvoiceNos(12, i)) > 0 Then
                                oInvoice.CustomerNo = aPossibleInvoiceNos(12, i)
                            End If
                            oInvoice.MyField = aPossibleInvoiceNos(6, i)
                            oInvoice.Extra1 = aPossibleInvoiceNos(14, i)
                            'Set the real name from ERP-system
                            oInvoice.MATCH_ERPName = aPossibleInvoiceNos(15, i)
                            'Added 06.02.2020
                            oInvoice.MyField2 = aPossibleInvoiceNos(18, i)
                            oInvoice.MyField3 = aPossibleInvoiceNos(19, i)

                            'Added 30.03.2022
                            oInvoice.Dim1 = aPossibleInvoiceNos(20, i)
                            oInvoice.Dim2 = aPossibleInvoiceNos(21, i)
                            oInvoice.Dim3 = aPossibleInvoiceNos(22, i)
                            oInvoice.Dim4 = aPossibleInvoiceNos(23, i)
                            oInvoice.Dim5 = aPossibleInvoiceNos(24, i)
                            oInvoice.Dim6 = aPossibleInvoiceNos(25, i)
                            oInvoice.Dim7 = aPossibleInvoiceNos(26, i)
                            oInvoice.Dim8 = aPossibleInvoiceNos(27, i)
                            oInvoice.Dim9 = aPossibleInvoiceNos(28, i)
                            oInvoice.Dim10 = aPossibleInvoiceNos(29, i)

                            oInvoice.BackPaymentAccount = aPossibleInvoiceNos(30, i)

                            ' Every added row gets status code "02".
                            oInvoice.StatusCode = "02" '"Partly matched"
                            '16.MatchID: is in use in ERP-import; Field has name Company no.
                            If Len(aPossibleInvoiceNos(9, i)) > 0 Then
                                oInvoice.MATCH_ID = aPossibleInvoiceNos(9, i)
                                If Len(aPossibleInvoiceNos(2, i)) > 0 Then
                                    oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice
                                ElseIf Len(aPossibleInvoiceNos(12, i)) > 0 Then
                                    oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnSupplier
                                Else
                                    oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice
                                End If
                                bReturnValue = True
                            ElseIf Len(aPossibleInvoiceNos(10, i)) > 0 Then
                                oInvoice.MATCH_ID = aPossibleInvoiceNos(10, i)
                                If Len(aPossibleInvoiceNos(2, i)) > 0 Then
                                    oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer
                                ElseIf Len(aPossibleInvoiceNos(12, i)) > 0 Then
                                    oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnSupplier
                                Else
                                    oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer
                                End If
                                bReturnValue = True
                            ElseIf Len(aPossibleInvoiceNos(8, i)) > 0 Then
                                oInvoice.MATCH_ID = aPossibleInvoiceNos(8, i)

                                oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL
                                bReturnValue = True
                            ElseIf Len(aPossibleInvoiceNos(12, i)) > 0 Then
                                oInvoice.MATCH_ID = aPossibleInvoiceNos(12, i)

                                oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnSupplier
                                bReturnValue = True
                            Else
                                ' A row without an id drops the payment to PartlyMatched, and
                                ' nothing in this loop raises it again; bReturnValue, by contrast,
                                ' is overwritten by each row, so the last chosen column decides
                                ' the return value.
                                eMATCH_Matched = BabelFiles.MatchStatus.PartlyMatched
                                bReturnValue = False
                            End If
                            If Len(aPossibleInvoiceNos(7, i)) > 0 Then
                                ' Note text from row 7 is added with qualifier 3.
                                oFreetext = oInvoice.Freetexts.Add
                                oFreetext.Qualifier = 3
                                oFreetext.Text = aPossibleInvoiceNos(7, i)
                            End If

                            '20.01.2022
                            If Len(aPossibleInvoiceNos(5, i)) > 0 Then
                                oInvoice.MATCH_ClientNo = aPossibleInvoiceNos(5, i)
                            End If

                            oInvoice.ImportFormat = iImportFormat
                            oInvoice.MATCH_Original = False
                            oInvoice.MATCH_Final = True
                            ' The row is matched when no client was given or the client equals row
                            ' 5, ignoring case; otherwise it stays unmatched with two notes naming
                            ' the invoice and its amount, and the customer and client it is open
                            ' on.
                            If lPosition And (Len(VB.Trim(sClientNo)) = 0 Or sClientNo = aPossibleInvoiceNos(5, i)) Then
                                oInvoice.MATCH_Matched = True
                            Else
                                oInvoice.MATCH_Matched = False
                                oFreetext = oInvoice.Freetexts.Add
                                oFreetext.Qualifier = 3
                                ' Example: a row 3 value of "123456" is divided by 100 and shows
                                ' as 1,234.56, with separators from the current culture.
                                oFreetext.Text = "Faktura: " & aPossibleInvoiceNos(0, i) & " Beløp: " & VB6.Format(Val(aPossibleInvoiceNos(3, i)) / 100, "##,##0.00")
                                oFreetext = oInvoice.Freetexts.Add
                                oFreetext.Qualifier = 3
                                oFreetext.Text = "Fakturaen står åpen på kunde: " & aPossibleInvoiceNos(2, i) & ", på klient: " & aPossibleInvoiceNos(5, i)
                            End If
                        End If
                    Next i
                End If
            End If
            MATCH_OnAccount = bReturnValue
        End If

    End Function
    ''' <summary>
    ''' Looks for a subset of the amounts in row 0 of aLocalArray whose sum equals nAmountToDeduct,
    ''' trying subsets of size 1, then 2, up to the smaller of iNoOfIterations and 5, through nested
    ''' loops over increasing indexes. Each hit adds to iNoOfValidCombinations, which the caller
    ''' passes in and keeps; only the first hit flags its columns with 1 in row 1, and any further
    ''' hit makes the result False. Larger sizes are searched only while fewer than two hits exist.
    ''' A runtime error returns False.
    ''' </summary>
    Private Function MATCH_DeductAndMatch(ByRef aLocalArray(,) As Double, ByRef iNoOfIterations As Short, ByRef nAmountToDeduct As Double, ByRef iNoOfValidCombinations As Short) As Boolean
        On Error GoTo err_Renamed
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim l As Integer
        Dim m As Integer

        Dim UBound_aLocalArray As Integer
        Dim n_nAmount As Double
        Dim n_nAmount2 As Double
        Dim n_nAmount3 As Double
        Dim n_nAmount4 As Double
        Dim lPosition As Boolean = False
        ' Read once; this method never resizes the array.
        UBound_aLocalArray = UBound(aLocalArray, 2)

        '02.11.2017
        'set the variable before we start to loop, so it is set true after a validcombination has been found
        If iNoOfIterations > 0 Then
            ' Size one: each column alone is compared with the amount, whatever the count passed
            ' in.
            For i = 0 To UBound_aLocalArray
                If aLocalArray(0, i) = nAmountToDeduct Then
                    iNoOfValidCombinations = iNoOfValidCombinations + 1
                    ' Example: amounts 100, 200, 300 and an amount of 300: size one finds column 2
                    ' and flags it; size two then finds 100 + 200, the count becomes 2 and the
                    ' result is False, though column 2 keeps its flag.
                    If iNoOfValidCombinations > 1 Then
                        'We want to find only one possible combination of invoices
                        'If more than one is found, then it's not possible to match
                        lPosition = False
                    Else
                        aLocalArray(1, i) = 1
                        lPosition = True
                    End If
                End If
            Next i
        End If

        ' Pairs use j greater than i, so each pair is tried once and no column is paired with
        ' itself.
        If iNoOfIterations > 1 And iNoOfValidCombinations < 2 Then
            For i = 0 To UBound_aLocalArray
                n_nAmount = aLocalArray(0, i)
                For j = i + 1 To UBound_aLocalArray
                    If aLocalArray(0, j) + n_nAmount = nAmountToDeduct Then
                        iNoOfValidCombinations = iNoOfValidCombinations + 1
                        ' A second hit only clears the result; the flags set by the first hit stay
                        ' in row 1.
                        If iNoOfValidCombinations > 1 Then
                            'We want to find only one possible combination of invoices
                            'If more than one is found, then it's not possible to match
                            lPosition = False
                        Else
                            aLocalArray(1, i) = 1
                            aLocalArray(1, j) = 1
                            lPosition = True
                        End If
                    End If
                Next j
            Next i
        End If

        ' Triples, in the same increasing-index order, run only when iNoOfIterations is at least
        ' 3.
        If iNoOfIterations > 2 And iNoOfValidCombinations < 2 Then
            For i = 0 To UBound_aLocalArray
                n_nAmount = aLocalArray(0, i)
                For j = i + 1 To UBound_aLocalArray
                    n_nAmount2 = n_nAmount + aLocalArray(0, j)
                    For k = j + 1 To UBound_aLocalArray
                        If aLocalArray(0, k) + n_nAmount2 = nAmountToDeduct Then
                            iNoOfValidCombinations = iNoOfValidCombinations + 1
                            If iNoOfValidCombinations > 1 Then
                                'We want to find only one possible combination of invoices
                                'If more than one is found, then it's not possible to match
                                '21.02.2017
                                lPosition = False

                            Else
                                aLocalArray(1, i) = 1
                                aLocalArray(1, j) = 1
                                aLocalArray(1, k) = 1
                                lPosition = True
                            End If
                        End If
                    Next k
                Next j
            Next i
        End If
        ' Sets of four; here l is the outermost index and i the innermost.
        If iNoOfIterations > 3 And iNoOfValidCombinations < 2 Then
            For l = 0 To UBound_aLocalArray
                n_nAmount = aLocalArray(0, l)
                For k = l + 1 To UBound_aLocalArray
                    n_nAmount2 = n_nAmount + aLocalArray(0, k)
                    For j = k + 1 To UBound_aLocalArray
                        n_nAmount3 = n_nAmount2 + aLocalArray(0, j)
                        For i = j + 1 To UBound_aLocalArray
                            If aLocalArray(0, i) + n_nAmount3 = nAmountToDeduct Then
                                iNoOfValidCombinations = iNoOfValidCombinations + 1
                                '21.02.2017
                                If iNoOfValidCombinations > 1 Then
                                    lPosition = False
                                Else
                                    aLocalArray(1, l) = 1
                                    aLocalArray(1, k) = 1
                                    aLocalArray(1, j) = 1
                                    aLocalArray(1, i) = 1
                                    lPosition = True
                                End If
                            End If
                        Next i
                    Next j
                Next k
            Next l
        End If

        '05.03.2018
        If iNoOfIterations > 4 And iNoOfValidCombinations < 2 Then
            ' Sets of five, the largest size searched whatever iNoOfIterations is. With n columns
            ' this level tries n(n-1)(n-2)(n-3)(n-4)/120 sets, so its cost rises steeply with the
            ' window size.
            For m = 0 To UBound_aLocalArray
                n_nAmount = aLocalArray(0, m)
                For l = m + 1 To UBound_aLocalArray
                    n_nAmount2 = n_nAmount + aLocalArray(0, l)
                    For k = l + 1 To UBound_aLocalArray
                        n_nAmount3 = n_nAmount2 + aLocalArray(0, k)
                        For j = k + 1 To UBound_aLocalArray
                            n_nAmount4 = n_nAmount3 + aLocalArray(0, j)
                            For i = j + 1 To UBound_aLocalArray
                                If aLocalArray(0, i) + n_nAmount4 = nAmountToDeduct Then
                                    iNoOfValidCombinations = iNoOfValidCombinations + 1
                                    If iNoOfValidCombinations > 1 Then
                                        lPosition = False
                                    Else
                                        aLocalArray(1, m) = 1
                                        aLocalArray(1, l) = 1
                                        aLocalArray(1, k) = 1
                                        aLocalArray(1, j) = 1
                                        aLocalArray(1, i) = 1
                                        lPosition = True
                                    End If
                                End If
                            Next i
                        Next j
                    Next k
                Next l
            Next m
        End If

        MATCH_DeductAndMatch = lPosition
        Exit Function
err_Renamed:
        MATCH_DeductAndMatch = False
    End Function
    ''' <summary>
    ''' The first call after MATCH_Reset reuses column 0 by clearing the "*" marker; later calls
    ''' append a column with ReDim Preserve, which keeps the filled columns. lInvoiceCounter then
    ''' points at the new column. Always returns True.
    ''' </summary>
    Public Function MATCH_CreatePossibleInvoice() As Boolean

        'Create a new array
        If aPossibleInvoiceNos(1, 0) = "*" Then
            aPossibleInvoiceNos(1, 0) = ""
        Else
            ' The row range stays 0 to 30; only the column count grows.
            ReDim Preserve aPossibleInvoiceNos(30, UBound(aPossibleInvoiceNos, 2) + 1)
        End If
        lInvoiceCounter = UBound(aPossibleInvoiceNos, 2)
        MATCH_CreatePossibleInvoice = True
    End Function
    ''' <summary>
    ''' Moves to the next column; at the end, the counter stays on the last column and False is
    ''' returned.
    ''' </summary>
    Public Function MATCH_NextInvoice() As Boolean

        lInvoiceCounter = lInvoiceCounter + 1
        If lInvoiceCounter <= UBound(aPossibleInvoiceNos, 2) Then
            MATCH_NextInvoice = True
        Else
            MATCH_NextInvoice = False
            lInvoiceCounter = lInvoiceCounter - 1
        End If

    End Function
    ''' <summary>
    ''' Moves back; below 0, the counter is clamped to 0 and False is returned.
    ''' </summary>
    Public Function MATCH_PreviousInvoice() As Boolean

        lInvoiceCounter = lInvoiceCounter - 1
        If lInvoiceCounter < 0 Then
            MATCH_PreviousInvoice = False
            lInvoiceCounter = 0
        Else
            MATCH_PreviousInvoice = True
        End If

    End Function
    ''' <summary>
    ''' Returns True even when the table holds only the "*" marker column.
    ''' </summary>
    Public Function MATCH_FirstInvoice() As Boolean

        lInvoiceCounter = 0
        MATCH_FirstInvoice = True

    End Function
    Public Function MATCH_LastInvoice() As Boolean

        ' Points at the last column; returns True.
        lInvoiceCounter = UBound(aPossibleInvoiceNos, 2)
        MATCH_LastInvoice = True

    End Function
    ''' <summary>
    ''' Clears the error text, the currency flag and the difference and discount settings, then
    ''' replaces the table with one empty column marked "*", which MATCH_CreatePossibleInvoice and
    ''' MATCH_OnInvoiceNo read as empty.
    ''' </summary>
    Public Function MATCH_Reset() As Boolean

        sMATCH_ErrorText = ""

        ' Reset of the currency error flag
        bMATCH_ErrorInValuta = False

        nMATCH_DifferenceAllowed = 0
        bMATCH_DifferenceExact = False
        sMATCH_DifferenceAccount = ""
        iMATCH_DifferenceAccountType = -1 'No account type
        sMATCH_DifferenceText = ""

        nMATCH_DiscountAllowed = 0
        sMATCH_DiscountAccount = ""
        iMATCH_DiscountAccountType = -1 'No account type
        sMATCH_DiscountText = ""
        ReDim aPossibleInvoiceNos(30, 0)
        aPossibleInvoiceNos(1, 0) = "*"
        lInvoiceCounter = 0

        MATCH_Reset = True

    End Function
    ''' <summary>
    ''' For each trigger character in sCharacters, scans the qualifier 1 free texts of the invoices
    ''' for amounts marked by that character, collecting in aFreetext a line number (row 0), a code
    ''' (row 1) and an amount (row 2). After each invoice, the collected amounts are checked against
    ''' its invoice amount: as a plain sum, as a sum with codes other than 0 and 1 subtracted, or
    ''' negated; the first fit ends the search. With at least iMinimumOfInvoicesToSplit amounts,
    ''' FindLinetype and SplitOnFreetext split that invoice. Sets iStatusSplittedFreetext to 2 on a
    ''' split and 1 otherwise.
    ''' </summary>
    Public Function MATCH_SplitInvoiceOnFreetext(ByRef sCharacters As String, ByRef iMinimumOfInvoicesToSplit As Short) As Boolean
        ' Method will find amounts in Freetext(s) and split the transaction on these amounts dependent on given "trigger-characters"
        Dim k As Integer
        Dim o_Invoice As Invoice
        Dim oFreeText As Freetext
        Dim lAmount As Integer
        Dim iLineType As Short
        Dim iReturnValue As Short
        Dim sTempAmount As String
        Dim iNumberOfIterations, iOccuranceCount As Short
        Dim iPlaceCounter As Short
        Dim bFoundError As Boolean
        Dim bFoundMinimum1 As Boolean = False
        Dim o_FoundMinimum1 As Invoice
        Dim aFreetext(,) As Integer
        Dim iPreviousLevel As Short
        Dim sCurrentAmount As String
        Dim iLines As Short
        Dim iSummedAmount As Integer
        Dim bIsFreetextSplitted As Boolean
        Dim sSearch_Amount As String
        Dim iLevel As Short
        Dim iOldLevel As Short

        On Error GoTo ERR_NOT_SPLITTED_ON_FREETEXT

        ' bFoundError starts True, so an invoice checked before any amount has been read is passed
        ' over at ErrorNextCharacter; only a successful first read clears it.
        bFoundError = True
        bIsFreetextSplitted = False

        ' This is based on SplitFreetext on Transaction-level. Moved it up to InvoiceLevel because it seems
        '  to work better
        If Len(sCharacters) > 0 Then

            ' Each character is tried as a separate trigger; setting k to Len(sCharacters) after a
            ' fit ends this loop.
            For k = 1 To Len(sCharacters)
                sTempAmount = Mid(sCharacters, k, 1)
                ' These values are reset only per trigger character, so the line counter and the
                ' occurrence count run on across invoices.
                bIsFreetextSplitted = False
                iOccuranceCount = 0
                iOldLevel = 0
                iPlaceCounter = 1
                iNumberOfIterations = 0
                For Each o_Invoice In Invoices

                    For Each oFreeText In o_Invoice.Freetexts
                        If oFreeText.Qualifier = 1 Then
                            ' Numbers the qualifier 1 lines; the number is stored in row 0 to tell
                            ' which line each amount came from.
                            iNumberOfIterations = iNumberOfIterations + 1
                            Do
                                ' The padding lets the neighbour checks below look one character
                                ' before and after a trigger that sits at either end of the text.
                                sSearch_Amount = " " & oFreeText.Text & " "
                                ' If the trigger is not found from iPlaceCounter onward, the Do
                                ' ends and the next free text is read.
                                If InStr(iPlaceCounter, sSearch_Amount, sTempAmount, vbTextCompare) <> 0 Then
                                    ' After the first amount, a further one is recorded only when
                                    ' the trigger sits exactly at iPlaceCounter.
                                    If bIsFreetextSplitted Then
                                        If Len(sSearch_Amount) > iPlaceCounter Then
                                            If Mid(sSearch_Amount, iPlaceCounter, 1) = sTempAmount Then
                                                iOccuranceCount = iOccuranceCount + 1
                                                ReDim Preserve aFreetext(2, iOccuranceCount)
                                                aFreetext(0, iOccuranceCount) = iNumberOfIterations
                                                sCurrentAmount = FindAmountInText(sSearch_Amount, sTempAmount, iPlaceCounter)
                                                ' On "ERROR", the Do ends if bFoundError was already
                                                ' raised; otherwise the flag is raised and the loop
                                                ' runs again.
                                                If sCurrentAmount = "ERROR" Then
                                                    If bFoundError Then
                                                        bFoundError = True
                                                        Exit Do
                                                    End If
                                                    bFoundError = True
                                                Else
                                                    ' The first character of the returned text is a code
                                                    ' and the rest is the amount; codes 0 and 1 add and
                                                    ' any other code subtracts in the checks below.
                                                    aFreetext(1, iOccuranceCount) = Val(Left(sCurrentAmount, 1))
                                                    aFreetext(2, iOccuranceCount) = Val(Mid(sCurrentAmount, 2))
                                                    Exit Do
                                                End If
                                            Else
                                                Exit Do
                                            End If
                                        Else
                                            Exit Do
                                        End If
                                    Else
                                        ' For the first amount, the trigger needs digits on both
                                        ' sides and no "." three places before or after, otherwise
                                        ' the scan moves one place on. Example: " 100+200 " with
                                        ' "+" at 5 has digits at 4 and 6 and "1" and "0" at 2 and
                                        ' 8, so it starts a split.
                                        iPlaceCounter = InStr(iPlaceCounter, sSearch_Amount, sTempAmount, vbTextCompare)
                                        If Not IsNumeric(Mid$(sSearch_Amount, iPlaceCounter - 1, 1)) Then
                                            iPlaceCounter = iPlaceCounter + 1
                                        ElseIf Not IsNumeric(Mid$(sSearch_Amount, iPlaceCounter + 1, 1)) Then
                                            iPlaceCounter = iPlaceCounter + 1
                                        ElseIf iPlaceCounter > 3 And iPlaceCounter < Len(sSearch_Amount) - 2 Then
                                            If (Mid$(sSearch_Amount, iPlaceCounter - 3, 1) <> ".") And (Mid$(sSearch_Amount, iPlaceCounter + 3, 1) <> ".") Then
                                                bIsFreetextSplitted = True
                                                iOldLevel = iNumberOfIterations
                                                ReDim Preserve aFreetext(2, iOccuranceCount)
                                                aFreetext(0, iOccuranceCount) = iNumberOfIterations
                                                sCurrentAmount = FindAmountInText(sSearch_Amount, sTempAmount, iPlaceCounter)
                                                If sCurrentAmount = "ERROR" Then
                                                    bFoundError = True
                                                    ' An error on the first amount skips the invoice's
                                                    ' remaining free texts and goes straight to the
                                                    ' check with bFoundError True, so that invoice is
                                                    ' passed over.
                                                    GoTo ErrorNextCharacter
                                                Else
                                                    bFoundError = False
                                                End If
                                                aFreetext(1, iOccuranceCount) = Val(Left(sCurrentAmount, 1))
                                                aFreetext(2, iOccuranceCount) = Val(Mid(sCurrentAmount, 2))
                                                Exit Do
                                            Else
                                                iPlaceCounter = iPlaceCounter + 1
                                            End If
                                        Else
                                            iPlaceCounter = iPlaceCounter + 1
                                        End If
                                    End If
                                Else
                                    Exit Do
                                End If
                            Loop
                        End If

                    Next
' Reached after each invoice's free texts, either at the normal end of the loop or through the
' jump above.
ErrorNextCharacter:
                    If bFoundError = False Then
                        iSummedAmount = 0
                        For iLines = 0 To UBound(aFreetext, 2)
                            iSummedAmount = iSummedAmount + aFreetext(2, iLines)
                        Next
                        ' The plain sum is tried first; a fit sets k so the outer loop ends, and
                        ' keeps this invoice for the split.
                        If iSummedAmount = o_Invoice.MON_InvoiceAmount Then
                            ' OK, match;
                            k = Len(sCharacters)
                            bFoundMinimum1 = True
                            o_FoundMinimum1 = o_Invoice
                            Exit For
                        Else
                            ' Signed sum. Example: amounts 500 with code 1 and 200 with code 2
                            ' give 700 plainly and 300 signed; for an invoice amount of 300, the
                            ' 200 is stored as -200 so the split lines carry their signs.
                            iSummedAmount = 0
                            For iLines = 0 To UBound(aFreetext, 2)
                                If aFreetext(1, iLines) = 0 Or aFreetext(1, iLines) = 1 Then  'Add
                                    iSummedAmount = iSummedAmount + aFreetext(2, iLines)
                                Else 'Deduct
                                    iSummedAmount = iSummedAmount - aFreetext(2, iLines)

                                End If

                            Next iLines
                            If iSummedAmount = o_Invoice.MON_InvoiceAmount Then
                                k = Len(sCharacters)
                                For iLines = 0 To UBound(aFreetext, 2)
                                    If aFreetext(1, iLines) = 0 Or aFreetext(1, iLines) = 1 Then
                                        'DO NOTHING
                                    Else
                                        aFreetext(2, iLines) = -aFreetext(2, iLines)
                                    End If
                                Next
                                bFoundMinimum1 = True
                                o_FoundMinimum1 = o_Invoice
                                Exit For
                            ElseIf (-iSummedAmount) = o_Invoice.MON_InvoiceAmount Then
                                For iLines = 0 To UBound(aFreetext, 2)
                                    aFreetext(2, iLines) = -aFreetext(2, iLines)
                                Next
                                k = Len(sCharacters)
                                bFoundMinimum1 = True
                                o_FoundMinimum1 = o_Invoice
                                Exit For
                            End If
                        End If
                    End If

                Next

            Next

        End If

        ' Found at least 1 match, and possibly more;
        If bFoundMinimum1 Then
            ' UBound is the count minus one, so a minimum of 2 needs at least two collected
            ' amounts.
            If UBound(aFreetext, 2) >= iMinimumOfInvoicesToSplit - 1 Then
                iReturnValue = FindLinetype(aFreetext, o_FoundMinimum1, iLevel, iPreviousLevel, iLineType)
                ' A result of 99 from FindLinetype means no split; the function result then stays
                ' False.
                If iReturnValue <> 99 Then

                    ' Do Split
                    MATCH_SplitInvoiceOnFreetext = SplitOnFreetext(aFreetext, o_FoundMinimum1, iPreviousLevel, iLineType)
                    ' On a failed split, invoices that are neither original nor final are removed,
                    ' counting down from Count so each removal leaves the indexes still to be
                    ' visited unchanged.
                    If Not MATCH_SplitInvoiceOnFreetext Then
                        ' Remove new invoices;
                        For lAmount = Invoices.Count To 1 Step -1
                            If Not Invoices.Item(lAmount).MATCH_Original Then
                                If Not Invoices.Item(lAmount).MATCH_Final Then
                                    Invoices.Remove((lAmount))
                                End If
                            End If
                        Next lAmount
                    End If
                End If
            Else
                MATCH_SplitInvoiceOnFreetext = False
            End If
        Else
            MATCH_SplitInvoiceOnFreetext = False
        End If
        If Not MATCH_SplitInvoiceOnFreetext Then
            iStatusSplittedFreetext = 1 ' Not used before
        Else
            iStatusSplittedFreetext = 2 ' Split on Freetext
        End If
        Exit Function

' Any runtime error ends here, with no split reported.
ERR_NOT_SPLITTED_ON_FREETEXT:
        iStatusSplittedFreetext = 1 ' Not used before
        MATCH_SplitInvoiceOnFreetext = False

    End Function

    ''' <summary>
    ''' Matches the payment on the possible invoices that a lookup identified (MATCH_ID in row 9,
    ''' 10, 8 or 12). They are added as new final invoices, as MATCH_OnAccount adds its rows,
    ''' when their amounts add up to the payment's invoice amount within nRounding, or to the
    ''' originally paid amount with bUseOriginalAmount or MATCH_UseOriginalAmountInMatching. With
    ''' bManual every row with an amount is added, whatever the sum. A row whose client (row 5)
    ''' differs from a given sClientNo is added unmatched with two notes, and the payment is then
    ''' partly matched. Returns True when the payment ends matched. bAddInvoices False only tests.
    ''' </summary>
    Public Function MATCH_OnInvoiceNo(ByVal bAddInvoices As Boolean, ByVal sClientNo As String, ByVal bManual As Boolean, ByVal nRounding As Double, ByVal bUseOriginalAmount As Boolean) As Boolean
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim i As Integer
        Dim nSum As Double = 0
        Dim nAmountToMatch As Double
        Dim bAnyRow As Boolean = False
        Dim bAllMatched As Boolean = True
        Dim aUse() As Boolean

        ' The currency flag stops matching before anything else and leaves the message for the
        ' caller.
        If bMATCH_ErrorInValuta Then
            sMATCH_ErrorText = "Can't match the payment, because at least 1 of the open items is in a different currency than the payment."
            Return False
        End If
        ' The "*" marker left by MATCH_Reset means no candidate column was ever created.
        If aPossibleInvoiceNos(1, 0) = "*" Then
            Return False
        End If

        ' One flag per column: in manual mode any column with an amount, otherwise any with an id
        ' in row 9, 10, 8 or 12. Only flagged columns are summed and added.
        ReDim aUse(UBound(aPossibleInvoiceNos, 2))
        For i = 0 To UBound(aPossibleInvoiceNos, 2)
            If bManual Then
                aUse(i) = Len(aPossibleInvoiceNos(3, i)) > 0
            Else
                aUse(i) = Len(aPossibleInvoiceNos(9, i)) > 0 Or Len(aPossibleInvoiceNos(10, i)) > 0 Or Len(aPossibleInvoiceNos(8, i)) > 0 Or Len(aPossibleInvoiceNos(12, i)) > 0
            End If
            If aUse(i) Then
                bAnyRow = True
                nSum = nSum + Val(aPossibleInvoiceNos(3, i))
            End If
        Next i
        If Not bAnyRow Then
            Return False
        End If

        ' Manual matches skip the amount check. Example: a sum of 100050 against a target of
        ' 100000 with nRounding 100 differs by 50, within the tolerance, so matching goes on; with
        ' nRounding 0 the sum must be exact.
        If Not bManual Then
            If bUseOriginalAmount Or bMATCH_UseOriginalAmountInMatching Then
                nAmountToMatch = nMON_OriginallyPaidAmount
            Else
                nAmountToMatch = nMON_InvoiceAmount
            End If
            If System.Math.Abs(nSum - nAmountToMatch) > nRounding Then
                Return False
            End If
        End If

        ' With bAddInvoices False, the result only reports that the rows would fit, and nothing on
        ' the payment changes.
        If Not bAddInvoices Then
            Return True
        End If

        ' Existing invoices lose their final flag, leaving only the rows added below as final.
        For Each oInvoice In oInvoices
            oInvoice.MATCH_Final = False
        Next oInvoice
        For i = 0 To UBound(aPossibleInvoiceNos, 2)
            If aUse(i) Then
                oInvoice = oInvoices.Add()
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.MON_InvoiceAmount = Val(aPossibleInvoiceNos(3, i))
                If nMON_InvoiceAmount = nMON_TransferredAmount Then
                    oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                End If
                ' The discount comes from row 17.
                oInvoice.MON_DiscountAmount = Val(aPossibleInvoiceNos(17, i))
                oInvoice.InvoiceNo = aPossibleInvoiceNos(0, i)
                If Len(aPossibleInvoiceNos(2, i)) > 0 Then
                    oInvoice.CustomerNo = aPossibleInvoiceNos(2, i)
                ElseIf Len(aPossibleInvoiceNos(12, i)) > 0 Then
                    oInvoice.CustomerNo = aPossibleInvoiceNos(12, i)
                End If
                oInvoice.MATCH_ClientNo = aPossibleInvoiceNos(5, i)
                oInvoice.MyField = aPossibleInvoiceNos(6, i)
                oInvoice.Extra1 = aPossibleInvoiceNos(14, i)
                oInvoice.MATCH_ERPName = aPossibleInvoiceNos(15, i)
                oInvoice.MyField2 = aPossibleInvoiceNos(18, i)
                oInvoice.MyField3 = aPossibleInvoiceNos(19, i)
                oInvoice.Dim1 = aPossibleInvoiceNos(20, i)
                oInvoice.Dim2 = aPossibleInvoiceNos(21, i)
                oInvoice.Dim3 = aPossibleInvoiceNos(22, i)
                oInvoice.Dim4 = aPossibleInvoiceNos(23, i)
                oInvoice.Dim5 = aPossibleInvoiceNos(24, i)
                oInvoice.Dim6 = aPossibleInvoiceNos(25, i)
                oInvoice.Dim7 = aPossibleInvoiceNos(26, i)
                oInvoice.Dim8 = aPossibleInvoiceNos(27, i)
                oInvoice.Dim9 = aPossibleInvoiceNos(28, i)
                oInvoice.Dim10 = aPossibleInvoiceNos(29, i)
                oInvoice.BackPaymentAccount = aPossibleInvoiceNos(30, i)
                oInvoice.StatusCode = "02"
                ' The partly paid flag comes from row 13, compared ignoring case.
                oInvoice.MATCH_PartlyPaid = aPossibleInvoiceNos(13, i) = "TRUE"
                ' The ERP id is taken from row 9, then 10, then 8, then 12, as in MATCH_SaveData.
                If Len(aPossibleInvoiceNos(9, i)) > 0 Then
                    oInvoice.MATCH_ID = aPossibleInvoiceNos(9, i)
                    ' With no customer in row 2 but a supplier in row 12, the row is typed as a
                    ' supplier match.
                    If Len(aPossibleInvoiceNos(2, i)) = 0 And Len(aPossibleInvoiceNos(12, i)) > 0 Then
                        oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnSupplier
                    Else
                        oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice
                    End If
                ElseIf Len(aPossibleInvoiceNos(10, i)) > 0 Then
                    oInvoice.MATCH_ID = aPossibleInvoiceNos(10, i)
                    If Len(aPossibleInvoiceNos(2, i)) = 0 And Len(aPossibleInvoiceNos(12, i)) > 0 Then
                        oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnSupplier
                    Else
                        oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer
                    End If
                ElseIf Len(aPossibleInvoiceNos(8, i)) > 0 Then
                    oInvoice.MATCH_ID = aPossibleInvoiceNos(8, i)
                    oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL
                ElseIf Len(aPossibleInvoiceNos(12, i)) > 0 Then
                    oInvoice.MATCH_ID = aPossibleInvoiceNos(12, i)
                    oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnSupplier
                End If
                If Len(aPossibleInvoiceNos(7, i)) > 0 Then
                    oFreetext = oInvoice.Freetexts.Add
                    ' Note text here uses qualifier 4, whereas MATCH_OnAccount uses 3.
                    oFreetext.Qualifier = 4
                    oFreetext.Text = aPossibleInvoiceNos(7, i)
                End If
                oInvoice.ImportFormat = iImportFormat
                oInvoice.MATCH_Original = False
                oInvoice.MATCH_Final = True
                If Len(Trim(sClientNo)) = 0 Or sClientNo = aPossibleInvoiceNos(5, i) Then
                    ' A row without an ERP id, such as a difference line, stays an unmatched line.
                    oInvoice.MATCH_Matched = Not EmptyString(oInvoice.MATCH_ID)
                Else
                    ' Only a client mismatch clears bAllMatched; a row left unmatched above for
                    ' lack of an id still leaves the payment Matched.
                    oInvoice.MATCH_Matched = False
                    bAllMatched = False
                    oFreetext = oInvoice.Freetexts.Add
                    oFreetext.Qualifier = 3
                    oFreetext.Text = "Faktura: " & aPossibleInvoiceNos(0, i) & " Beløp: " & VB6.Format(Val(aPossibleInvoiceNos(3, i)) / 100, "##,##0.00")
                    oFreetext = oInvoice.Freetexts.Add
                    oFreetext.Qualifier = 3
                    oFreetext.Text = "Fakturaen står åpen på kunde: " & aPossibleInvoiceNos(2, i) & ", på klient: " & aPossibleInvoiceNos(5, i)
                End If
            End If
        Next i

        ' The payment status is set once, after all rows are added, from the client checks alone.
        If bAllMatched Then
            eMATCH_Matched = BabelFiles.MatchStatus.Matched
        Else
            eMATCH_Matched = BabelFiles.MatchStatus.PartlyMatched
        End If
        Return bAllMatched

    End Function

End Class
