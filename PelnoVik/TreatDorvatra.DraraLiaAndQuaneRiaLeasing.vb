' Applies two customer-specific rules to every payment in a set of parsed payment files, setting
' export, special-report and match flags on the payment objects themselves. One rule sends
' single-invoice OCR payments whose invoice Unique_Id starts with "1884" to export and the special
' report. The other splits pay code "629" payments into invoices matched on Unique_Id and invoices
' left for export, so that credit lines end up covered by exported debit lines, and marks OCR or
' Autogiro payments as fully matched. Both walk files, batches and payments in order. Any error is
' rethrown as a PaymentException, which carries the current payment and input file name when a
' file is set.
Option Strict Off
Option Explicit On
Imports valdeNia

Partial Module TreatDorvatra

    ''' <summary>
    ''' Only payments with exactly one invoice are considered, so for a matching payment the single
    ''' invoice and the whole payment are flagged together; the function returns True unless it
    ''' throws.
    ''' </summary>
    Public Function TreatDraraLia(ByVal oBabelFiles As BabelFiles) As Boolean
        Try
            Dim bFoundOCR As Boolean
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.Invoices.Count = 1 Then
                            If IsOCR(oPayment.PayCode) Then
                                bFoundOCR = True
                                For Each oInvoice In oPayment.Invoices
                                    ' The "1884" prefix test is on the first four characters, so a
                                    ' shorter Unique_Id never matches.
                                    If Left(oInvoice.Unique_Id, 4) = "1884" Then
                                        oPayment.Exported = True
                                        oPayment.ToSpecialReport = True
                                        oInvoice.ToSpecialReport = True
                                    End If
                                Next
                            End If
                        End If
                    Next
                Next
            Next
        Catch ex As Exception

            ' oBabelFile and oPayment still hold the file and payment being processed when the
            ' error occurred, so the wrapped exception can name the input file; without a file
            ' only the message and inner exception are passed.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Invoices are matched on Unique_Id when the payment can carry them; everything else is marked
    ''' Exported. For "629" payments the invoice lines are first sorted into three totals, and then
    ''' as few matched lines as needed are released for export.
    ''' </summary>
    Public Function TreatQuaneRia_Leasing(ByVal oBabelFiles As BabelFiles) As Boolean
        Dim nUnmatchedDebit As Double
        Dim nMatchedDebit As Double
        Dim nTotalDebit As Double
        Dim bFoundOCR As Boolean
        Dim bPartialMatch As Boolean
        Dim bPartialPayment As Boolean
        Dim i As Long
        Dim nLastAmount As Double
        Dim nSum As Double
        Dim iIndex As Long
        Dim aPaymentAmount(,) As Double
        Dim oFreeText As Freetext
        Dim oInvoice As Invoice
        Dim nAmountToExport As Double
        Try
            nAmountToExport = 0

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Pay code "629" payments with a zero or negative amount skip the matching
                        ' and are exported whole.
                        If oPayment.PayCode = "629" Then
                            If oPayment.MON_InvoiceAmount > 0 Then

                                i = -1
                                nMatchedDebit = 0
                                nUnmatchedDebit = 0
                                nTotalDebit = 0
                                bFoundOCR = False
                                bPartialMatch = False
                                bPartialPayment = False
                                ' Each column i holds one invoice: row 0 is its amount, row 1 its
                                ' Index for finding it again, and row 2 is 1 when it is kept as
                                ' matched and 0 when it goes to export.
                                ReDim aPaymentAmount(2, oPayment.Invoices.Count - 1)
                                For Each oInvoice In oPayment.Invoices
                                    i = i + 1
                                    aPaymentAmount(0, i) = oInvoice.MON_InvoiceAmount
                                    aPaymentAmount(1, i) = oInvoice.Index
                                    ' Negative lines (credits) add into nTotalDebit and are never
                                    ' kept as matched; positive lines without a Unique_Id add into
                                    ' nUnmatchedDebit; positive lines with one add into
                                    ' nMatchedDebit and start out flagged.
                                    If oInvoice.MON_InvoiceAmount < 0 Then
                                        aPaymentAmount(2, i) = 0
                                        nTotalDebit = nTotalDebit + oInvoice.MON_InvoiceAmount
                                    Else
                                        If EmptyString(oInvoice.Unique_Id) Then
                                            aPaymentAmount(2, i) = 0
                                            nUnmatchedDebit = nUnmatchedDebit + oInvoice.MON_InvoiceAmount
                                        Else
                                            nMatchedDebit = nMatchedDebit + oInvoice.MON_InvoiceAmount
                                            aPaymentAmount(2, i) = 1
                                        End If
                                    End If
                                Next oInvoice

                                'Ex. kreditt i mix med debet ufullstendige.
                                'Ex. kreditt i mix med debet, linjene er balansert.
                                'Ex. kreditt i mix med debet og en fullstendig linje.
                                If (nUnmatchedDebit - nTotalDebit * -1) > 0 Then
                                    ' This branch runs when unmatched positive lines outweigh the
                                    ' credits, because the test above equals nUnmatchedDebit +
                                    ' nTotalDebit > 0. With some matched lines the payment is
                                    ' split; with none the whole payment is exported.
                                    If nMatchedDebit > 0 Then
                                        ' mixed debit / credit!
                                        bPartialMatch = True
                                        bPartialPayment = True
                                    Else
                                        bPartialMatch = False
                                        oPayment.Exported = True
                                        nAmountToExport = nAmountToExport + oPayment.MON_InvoiceAmount
                                    End If
                                Else
                                    ' Otherwise, when the matched lines alone equal the payment
                                    ' amount, every matched line stays flagged and the payment is
                                    ' later marked Matched rather than PartlyMatched.
                                    If IsEqualAmount(oPayment.MON_InvoiceAmount, nMatchedDebit) Then
                                        bPartialPayment = True
                                        bFoundOCR = True
                                        bPartialMatch = True
                                    Else
                                        bPartialMatch = True
                                        i = 0
                                        ' nSum is at most zero here: the credits not yet covered
                                        ' by unmatched lines.
                                        nSum = nUnmatchedDebit + nTotalDebit
                                        ' Matched lines are released largest first until the
                                        ' credits are covered. Example: unmatched 100, credit
                                        ' -300, matched 250 and 120 give nSum -200; releasing 250
                                        ' gives 50, so the loop stops and 120 stays matched.
                                        Do While nSum < 0
                                            nLastAmount = 0
                                            iIndex = -1
                                            For i = 0 To UBound(aPaymentAmount, 2)
                                                If aPaymentAmount(2, i) = 1 Then
                                                    If aPaymentAmount(0, i) > nLastAmount Then
                                                        iIndex = i
                                                        nLastAmount = aPaymentAmount(0, i)
                                                    End If
                                                End If
                                            Next i
                                            ' If no flagged positive line is left while credits
                                            ' remain uncovered, no split is made and the matching
                                            ' block below is skipped, so the payment keeps its
                                            ' flags unchanged.
                                            If nLastAmount = 0 Then
                                                bPartialMatch = False
                                                Exit Do
                                            Else
                                                If iIndex = -1 Then
                                                    bPartialMatch = False
                                                    Exit Do
                                                Else
                                                    aPaymentAmount(2, iIndex) = 0
                                                    nSum = nSum + aPaymentAmount(0, iIndex)
                                                End If
                                            End If
                                        Loop
                                    End If
                                End If

                                ' Flagged lines become matched OCR-style entries; unflagged lines,
                                ' credits included, are marked Exported.
                                If bPartialMatch Then
                                    For i = 0 To UBound(aPaymentAmount, 2)
                                        ' The invoice is looked up by the Index stored in row 1,
                                        ' not by its position in the array.
                                        oInvoice = oPayment.Invoices(CInt(aPaymentAmount(1, i)))
                                        If aPaymentAmount(2, i) = 1 Then
                                            oInvoice.MATCH_Matched = True
                                            oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnPelnoVikID
                                            oInvoice.MATCH_ID = oInvoice.Unique_Id
                                            oInvoice.CustomerNo = "EXPORTED AS OCR"
                                            oInvoice.InvoiceNo = "EXPORTED"
                                            ' Existing free texts are removed from the last to the
                                            ' first, so removals do not shift the ones still to be
                                            ' visited.
                                            For iIndex = oInvoice.Freetexts.Count To 1 Step -1
                                                oInvoice.Freetexts.Remove(oInvoice.Freetexts(iIndex).Index)
                                            Next
                                            oFreeText = oInvoice.Freetexts.Add("")
                                            oFreeText.Text = "Posten er eksportert!"
                                            oFreeText = oInvoice.Freetexts.Add("")
                                            ' The second free text shows this invoice's own
                                            ' amount, formatted with "." and "," and padded on the
                                            ' left to 18 characters.
                                            oFreeText.Text = "Beløp:  " & PadLeft(ConvertFromAmountToString(oPayment.Invoices(CInt(aPaymentAmount(1, i))).MON_InvoiceAmount, ".", ","), 18, " ") & " / "
                                            bPartialPayment = True
                                        Else
                                            ' Any flagged line left over sets bPartialPayment. If
                                            ' every matched line was released, the payment drops
                                            ' to NotMatched and is exported as a whole.
                                            oInvoice.MATCH_Matched = False
                                            oInvoice.Exported = True
                                            nAmountToExport = nAmountToExport + oInvoice.MON_InvoiceAmount
                                        End If
                                    Next i
                                    ' The status order matters: an exact match on the matched
                                    ' total wins over a partial match.
                                    If bFoundOCR Then
                                        oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched
                                    Else
                                        If bPartialPayment Then
                                            oPayment.MATCH_Matched = BabelFiles.MatchStatus.PartlyMatched
                                        Else
                                            oPayment.MATCH_Matched = BabelFiles.MatchStatus.NotMatched
                                            oPayment.Exported = True
                                        End If
                                    End If
                                End If
                            Else
                                ' Reached for "629" payments whose amount is not above zero.
                                oPayment.Exported = True
                                nAmountToExport = nAmountToExport + oPayment.MON_InvoiceAmount
                            End If
                        Else
                            ' Payments with any other pay code are either trusted as fully
                            ' matched, when they are OCR or Autogiro, or exported unchanged.
                            If IsOCR(oPayment.PayCode) Or IsAutogiro(oPayment.PayCode) Then
                                oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched
                                For Each oInvoice In oPayment.Invoices
                                    oInvoice.MATCH_Matched = True
                                    oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnPelnoVikID
                                    oInvoice.MATCH_ID = oInvoice.Unique_Id
                                Next oInvoice
                            Else
                                oPayment.Exported = True
                                nAmountToExport = nAmountToExport + oPayment.MON_InvoiceAmount
                            End If

                        End If
                    Next
                Next
            Next

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If
        End Try
        Return True
    End Function

End Module
