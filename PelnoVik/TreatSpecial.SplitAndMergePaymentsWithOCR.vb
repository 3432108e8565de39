' Splits a payment that carries several invoices into one payment per invoice within the same
' batch. It then merges each negative (credit) copy with enough positive single-invoice copies to
' bring its sum to zero or above. MATCH_MyField3 tracks state across the batch: the original is
' tagged KIDorig and the copies KIDsplit, while Exported marks a copy whose invoice has been
' absorbed into a credit payment. After merging, per-payment and batch totals are rechecked. On
' success the original and the absorbed copies are removed; otherwise the copies are removed and
' the original gets its invoices back.
Option Strict Off
Option Explicit On

Imports valdeNia

Partial Module TreatSpecial

    ''' <summary>
    ''' oPayment is ByRef and is set to Nothing before returning on every path, so the caller loses
    ''' its reference even when nothing is split. bISOSplitOCRWithCredits only matters when
    ''' bISOSplitOCR is set: without it, any negative invoice cancels the split.
    ''' </summary>
    Private Function SplitAndMergePaymentsWithOCR(ByVal oBatch As valdeNia.Batch, ByRef oPayment As valdeNia.Payment, ByVal bISOSplitOCR As Boolean, ByVal bISOSplitOCRWithCredits As Boolean) As Boolean

        'Denne er laget for å ta hensyn til kreditinvoices:

        Dim aInvoiceArray(,) As String
        Dim bFound As Boolean
        Dim iNoOfInvoices As Integer
        Dim lCounter As Integer
        Dim oTmpOCRPayment As Payment
        Dim dTmpTotalAmount As Double
        Dim lMaxCounter As Integer
        Dim i As Integer
        Dim lBackupCounter As Double
        Dim dAccumulatedAmount As Double
        Dim oNewInvoices As Invoices
        Dim dTmp As Double
        Dim sMySQL As String
        Dim oTmpPayment As Payment
        Dim oInvoice As Invoice
        Dim oInvoice2 As Invoice
        Dim dContinue As Boolean
        Dim lNoOfOKCreditPayments As Double
        Dim lNoOfCreditPayments As Double
        Dim dSumOKCreditsAmount As Double
        Dim sCreditCustomerNo As String
        Dim dTotalAmount As Double
        Dim lNoOfCredits As Integer
        Dim bMoreToDo As Boolean
        Dim bFileHasTobeReindexed As Boolean
        Dim bGoOn As Boolean = True
        Dim lInvoiceCounter As Integer = 0
        Dim dTmpInvoiceAmount As Double = 0
        Dim dOrgInvoicesAmount As Double = 0
        Dim dSplitInvoicesAmount As Double = 0
        Dim dTotMergedInvoicesAmount As Double = 0
        Dim oInvoices As valdeNia.Invoices
        Dim dAmountToMerge As Double
        Dim sErrString As String
        Dim bProcessIt As Boolean
        Dim bContinue As Boolean = False

        lInvoiceCounter = oPayment.Invoices.Count
        ' Saved before the invoices are detached, because the split copies must add up to this
        ' amount or error 62098 is raised.
        dOrgInvoicesAmount = oPayment.MON_InvoiceAmount

        bGoOn = True
        ' Any invoice with an empty Unique_Id stops the whole split, so the batch is left
        ' unchanged and the result is False.
        For Each oInvoice In oPayment.Invoices
            If vb_Utils.EmptyString(oInvoice.Unique_Id) Then
                bGoOn = False
                Exit For
            End If
        Next oInvoice

        ' With plain OCR splitting, where credits are not allowed, one negative invoice also
        ' cancels the split.
        If bISOSplitOCR And Not bISOSplitOCRWithCredits Then
            For Each oInvoice In oPayment.Invoices
                If oInvoice.MON_InvoiceAmount < 0 Then
                    bGoOn = False
                    Exit For
                End If
            Next oInvoice
        End If

        ' A payment with one invoice or none is left untouched, and bContinue keeps its initial
        ' False.
        If bGoOn And oPayment.Invoices.Count > 1 Then
            'Find amount for each OCR-payment
            oInvoices = oPayment.Invoices
            ' The original invoice collection is kept in oInvoices so that the rollback at the end
            ' can put it back on the KIDorig payment.
            oPayment.Invoices = Nothing
            oPayment.MATCH_MyField3 = "KIDorig"
            oTmpPayment = Nothing

            lMaxCounter = oInvoices.Count
            ' i is not read inside this loop; it only adds one copy of the original payment per
            ' invoice to the batch, each tagged KIDsplit.
            For i = lMaxCounter To 1 Step -1
                oTmpPayment = New valdeNia.Payment
                ' 17.07.2019 added copy of Payment
                bb_utils.CopyPaymentObject(oPayment, oTmpPayment, -1)

                oTmpPayment = oBatch.Payments.VB_AddWithObject(oTmpPayment)
                oTmpPayment.MATCH_MyField3 = "KIDsplit"
                oTmpPayment = Nothing
            Next i
            i = 0 'used as counter for instance of oinvoices
            ' The i-th KIDsplit payment in batch order receives the i-th original invoice, and its
            ' four amounts are taken from that invoice. For example, invoices 100, 50 and -30 give
            ' three copies with amounts 100, 50 and -30.
            For Each oTmpPayment In oBatch.Payments
                If oTmpPayment.MATCH_MyField3 = "KIDsplit" Then
                    ' Every copy gets the same criteria value, built from the original's accounts,
                    ' name and payment date.
                    oTmpPayment.MergeCriteria = oPayment.I_Account & oPayment.E_Account & oPayment.E_Name & "S""/d" & oPayment.DATE_Payment
                    i = i + 1
                    oTmpPayment.Invoices = New valdeNia.Invoices
                    oInvoice = oTmpPayment.Invoices.VB_AddWithObject(oInvoices.Item(i))
                    oInvoice.MATCH_Final = False
                    oTmpPayment.MON_InvoiceAmount = oInvoice.MON_InvoiceAmount
                    oTmpPayment.MON_TransferredAmount = oInvoice.MON_TransferredAmount
                    oTmpPayment.MON_AccountAmount = oInvoice.MON_AccountAmount
                    oTmpPayment.MON_LocalAmount = oInvoice.MON_LocalAmount
                End If
            Next oTmpPayment
            oTmpPayment = Nothing

            ' Because oPayment is ByRef, this also clears the caller's variable, and the name is
            ' reused below as a loop variable.
            oPayment = Nothing
            ' Test here:
            dSplitInvoicesAmount = 0
            For Each oTmpPayment In oBatch.Payments
                If oTmpPayment.MATCH_MyField3 = "KIDsplit" Then
                    'This payment is created from a multi-invoice payment, find the amount to match from invoice
                    dSplitInvoicesAmount = dSplitInvoicesAmount + oTmpPayment.MON_InvoiceAmount
                End If
            Next oTmpPayment
            ' IsEqualAmount lets a rounding difference pass. Any larger difference between the
            ' split sum and the original amount raises error 62098.
            If vb_Utils.IsEqualAmount(dSplitInvoicesAmount, dOrgInvoicesAmount) = False Then
                ' No handler is present, so this error leaves the batch holding the KIDsplit
                ' copies and a KIDorig payment with no invoices.
                Err.Raise(62098, , LRS(62098, dOrgInvoicesAmount.ToString))
            End If
            bProcessIt = False
            ' Each KIDsplit copy with a negative amount is a credit note that must be covered by
            ' positive copies. bProcessIt records whether any credit was seen at all.
            For Each oTmpOCRPayment In oBatch.Payments
                If oTmpOCRPayment.MATCH_MyField3 = "KIDsplit" Then
                    If oTmpOCRPayment.MON_InvoiceAmount < 0 Then
                        bProcessIt = True
                        dAmountToMerge = oTmpOCRPayment.MON_InvoiceAmount
                        bContinue = False
                        ' First pass: look for one positive copy that still has only its own
                        ' invoice, is not yet absorbed and covers the credit alone. With 100, 50
                        ' and -30, the 100 copy is found first, since 100 - 30 >= 0.
                        For Each oTmpPayment In oBatch.Payments
                            If oTmpPayment.MATCH_MyField3 = "KIDsplit" Then
                                If oTmpPayment.MON_InvoiceAmount > 0 Then
                                    If oTmpPayment.Invoices.Count = 1 Then
                                        If oTmpPayment.Exported = False Then
                                            sErrString = "Before xDelim"

                                            If oTmpPayment.MON_InvoiceAmount + dAmountToMerge >= 0 Then
                                                bContinue = True
                                            End If

                                            If bContinue Then
                                                sErrString = "Found cover for creditnote"
                                                ' Exported marks the positive copy as absorbed, and
                                                ' it is removed later on both success and rollback.
                                                oTmpPayment.Exported = True
                                                sErrString = "Adding invoice"
                                                ' This loop only fetches the copy's single invoice
                                                ' into oInvoice2.
                                                For Each oInvoice2 In oTmpPayment.Invoices
                                                    'Find the first invoice in oTmpPayment.
                                                    Exit For
                                                Next oInvoice2

                                                ' A new Invoice filled by CopyInvoiceObject is added
                                                ' to the credit payment, rather than the positive
                                                ' copy's own invoice object.
                                                oInvoice = New valdeNia.Invoice
                                                bb_utils.CopyInvoiceObject(oInvoice2, oInvoice)
                                                oInvoice2 = oTmpOCRPayment.Invoices.VB_AddWithObject(oInvoice)
                                                sErrString = "Reindexing/Recalculating payment"
                                                lCounter = 0
                                                dTmpTotalAmount = 0
                                                lBackupCounter = 0
                                                dAccumulatedAmount = 0
                                                dTmp = 0
                                                ' Indexes are renumbered from 1, and the payment's
                                                ' four amounts are rebuilt as sums over its
                                                ' invoices, so -30 and 100 give MON_InvoiceAmount
                                                ' 70.
                                                For Each oInvoice In oTmpOCRPayment.Invoices
                                                    lCounter = lCounter + 1
                                                    oInvoice.Index = lCounter
                                                    dTmpTotalAmount = dTmpTotalAmount + oInvoice.MON_InvoiceAmount
                                                    lBackupCounter = lBackupCounter + oInvoice.MON_TransferredAmount
                                                    dAccumulatedAmount = dAccumulatedAmount + oInvoice.MON_AccountAmount
                                                    dTmp = dTmp + oInvoice.MON_LocalAmount
                                                Next oInvoice
                                                oTmpOCRPayment.MON_InvoiceAmount = dTmpTotalAmount
                                                oTmpOCRPayment.MON_TransferredAmount = lBackupCounter
                                                oTmpOCRPayment.MON_AccountAmount = dAccumulatedAmount
                                                oTmpOCRPayment.MON_LocalAmount = dTmp

                                                bContinue = True
                                                Exit For
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next oTmpPayment
                        ' Second pass, used when no single copy covers the credit: absorb positive
                        ' single-invoice copies in batch order, adding each amount to
                        ' dAmountToMerge until it reaches zero or above. For example, copies 20
                        ' and 30 against -45 give -25 and then 5, so the credit payment ends with
                        ' three invoices summing to 5.
                        If bContinue Then
                        Else
                            dAmountToMerge = oTmpOCRPayment.MON_InvoiceAmount
                            For Each oTmpPayment In oBatch.Payments
                                If oTmpPayment.MATCH_MyField3 = "KIDsplit" Then
                                    If oTmpPayment.MON_InvoiceAmount > 0 Then
                                        ' Invoices.Count = 1 excludes credit payments that have
                                        ' already absorbed invoices, so a merged payment is never
                                        ' absorbed again.
                                        If oTmpPayment.Invoices.Count = 1 Then
                                            If oTmpPayment.Exported = False Then
                                                sErrString = "Before xDelim"
                                                sErrString = "Found cover for creditnote"
                                                oTmpPayment.Exported = True
                                                sErrString = "Adding invoice"
                                                For Each oInvoice2 In oTmpPayment.Invoices
                                                    'Find the first invoice in oTmpPayment.
                                                    Exit For
                                                Next oInvoice2

                                                oInvoice = New valdeNia.Invoice
                                                bb_utils.CopyInvoiceObject(oInvoice2, oInvoice)
                                                oInvoice2 = oTmpOCRPayment.Invoices.VB_AddWithObject(oInvoice)
                                                sErrString = "Reindexing/Recalculating payment"
                                                lCounter = 0
                                                dTmpTotalAmount = 0
                                                lBackupCounter = 0
                                                dAccumulatedAmount = 0
                                                dTmp = 0
                                                For Each oInvoice In oTmpOCRPayment.Invoices
                                                    lCounter = lCounter + 1
                                                    oInvoice.Index = lCounter
                                                    dTmpTotalAmount = dTmpTotalAmount + oInvoice.MON_InvoiceAmount
                                                    lBackupCounter = lBackupCounter + oInvoice.MON_TransferredAmount
                                                    dAccumulatedAmount = dAccumulatedAmount + oInvoice.MON_AccountAmount
                                                    dTmp = dTmp + oInvoice.MON_LocalAmount
                                                Next oInvoice
                                                oTmpOCRPayment.MON_InvoiceAmount = dTmpTotalAmount
                                                oTmpOCRPayment.MON_TransferredAmount = lBackupCounter
                                                oTmpOCRPayment.MON_AccountAmount = dAccumulatedAmount
                                                oTmpOCRPayment.MON_LocalAmount = dTmp

                                                dAmountToMerge = dAmountToMerge + oInvoice2.MON_InvoiceAmount

                                                ' IsEqualAmount lets a total that is a rounding
                                                ' difference below zero count as covered.
                                                If dAmountToMerge > 0 Or vb_Utils.IsEqualAmount(dAmountToMerge, 0) Then
                                                    bContinue = True
                                                    Exit For
                                                End If

                                            End If
                                        End If
                                    End If
                                End If
                            Next oTmpPayment

                        End If

                        ' If the positives run out before the credit is covered (for example, 20
                        ' against -45), the remaining credits are skipped and bContinue stays
                        ' False. That sends the batch into the rollback below, undoing earlier
                        ' merges too.
                        If bContinue Then
                        Else
                            Exit For
                        End If
                    End If
                End If
            Next oTmpOCRPayment
            ' Without any credit note, the plain split is accepted as it is.
            If bProcessIt = False Then
                bContinue = True
            End If
            If bContinue Then
                oBatch.ReIndexPayments()
                dTotalAmount = 0
                lCounter = oBatch.Payments.Count
                ' This loop counts down over the whole batch, including payments not created by
                ' this split. Every payment that is neither absorbed nor the original must have
                ' invoices summing to its amount.
                For i = lCounter To 1 Step -1
                    oPayment = oBatch.Payments.Item(i)
                    bProcessIt = True
                    If oPayment.Exported Then
                        bProcessIt = False
                    End If
                    If oPayment.MATCH_MyField3 = "KIDorig" Then
                        bProcessIt = False
                    End If
                    If bProcessIt Then
                        dTotalAmount = dTotalAmount + oPayment.MON_InvoiceAmount
                        dSplitInvoicesAmount = 0
                        For Each oInvoice In oPayment.Invoices
                            dSplitInvoicesAmount = dSplitInvoicesAmount + oInvoice.MON_InvoiceAmount
                        Next oInvoice
                        If vb_Utils.IsEqualAmount(dSplitInvoicesAmount, oPayment.MON_InvoiceAmount) = False Then
                            bContinue = False
                        End If
                    End If
                Next i
                ' The sum of all remaining payments must also equal the batch's MON_InvoiceAmount,
                ' for example 70 + 50 = 120 in the earlier example.
                If vb_Utils.IsEqualAmount(dTotalAmount, oBatch.MON_InvoiceAmount) = False Then
                    bContinue = False
                End If

                If bContinue Then
                    ' Going from the end keeps Remove(i) from shifting indexes not yet visited.
                    ' Absorbed copies and the original are removed, and the rest lose their
                    ' markers and become ordinary payments.
                    For i = lCounter To 1 Step -1
                        oPayment = oBatch.Payments.Item(i)
                        If oPayment.Exported Or oPayment.MATCH_MyField3 = "KIDorig" Then
                            oBatch.Payments.Remove(i)
                        Else
                            oPayment.MATCH_MyField3 = ""
                            oPayment.Exported = False
                        End If
                    Next i
                End If

                oBatch.ReIndexPayments()
            End If

            ' Rollback: every payment flagged Exported and every KIDsplit copy is removed,
            ' including credit payments that had already merged invoices.
            If bContinue = False Then
                'reset all payments
                oBatch.ReIndexPayments()
                dTotalAmount = 0
                lCounter = oBatch.Payments.Count
                ' This loop counts down for the same reason as above: Remove(i) must not shift the
                ' payments still to be visited.
                For i = lCounter To 1 Step -1
                    oPayment = oBatch.Payments.Item(i)
                    bProcessIt = True
                    If oPayment.Exported Then
                        oBatch.Payments.Remove(i)
                        bProcessIt = False
                    ElseIf oPayment.MATCH_MyField3 = "KIDsplit" Then
                        oBatch.Payments.Remove(i)
                        bProcessIt = False
                    End If
                    ' The original payment is given back the invoice collection saved in
                    ' oInvoices, and the next block clears its marker.
                    If oPayment.MATCH_MyField3 = "KIDorig" Then
                        oPayment.Invoices = Nothing
                        oPayment.Invoices = oInvoices
                    End If
                    If bProcessIt Then
                        oPayment.MATCH_MyField3 = ""
                        oPayment.Exported = False
                        dSplitInvoicesAmount = 0
                        For Each oInvoice In oPayment.Invoices
                            dSplitInvoicesAmount = dSplitInvoicesAmount + oInvoice.MON_InvoiceAmount
                        Next oInvoice
                        If vb_Utils.IsEqualAmount(dSplitInvoicesAmount, oPayment.MON_InvoiceAmount) = False Then
                            bContinue = False
                        End If
                    End If
                Next i
                If vb_Utils.IsEqualAmount(dTotalAmount, oBatch.MON_InvoiceAmount) = False Then
                    bContinue = False
                End If
            End If
        End If

        oTmpPayment = Nothing
        oPayment = Nothing
        ' True only when the split and all merges passed their checks; False when nothing was
        ' split or the batch was rolled back.
        SplitAndMergePaymentsWithOCR = bContinue
    End Function
End Module
