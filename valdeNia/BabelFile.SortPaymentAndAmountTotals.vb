Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class BabelFile
    ' Local variables inside the class module:

    'XNET 03.08.2011
    Public Function SortPayment(Optional ByVal bOnlyManualPayments As Boolean = False) As Boolean

        On Error GoTo ERR_Renamed
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oPayment2 As Payment
        Dim aPaySort() As Object
        Dim i As Double
        Dim oBatch2 As Batch
        Dim tmp As Double
        Dim bSort As Boolean

        For Each oBatch In oBatches

            bSort = False
            If bOnlyManualPayments Then
                'Sort only manual payments. Credit-transfer with paycode = 602

                If oBatch.Payments.Count > 0 Then
                    For Each oPayment In oBatch.Payments
                        If oPayment.PayCode = "602" Then
                            bSort = True
                            Exit For
                        Else
                            bSort = False
                        End If
                    Next oPayment

                Else
                    bSort = False

                End If

            Else
                bSort = True
            End If

            If bSort Then
                '
                oBatch.ReIndexPayments()

                ' With zero payments this gives an empty array (upper bound -1). The sort is
                ' then skipped and the rebuild loop never runs.
                ReDim aPaySort(oBatch.Payments.Count - 1)
                i = 0

                ' Option Compare Text makes these criteria comparisons case-insensitive. A
                ' batch matches a branch only when all listed criteria match in this exact
                ' order.
                If sSortCriteria1 = "VB_I_ACCOUNT" And sSortCriteria2 = "MON_INVOICECURRENCY" And sSortCriteria3 = "DATE_PAYMENT" Then

                    For Each oPayment In oBatch.Payments
                        ' The sort key has fixed-width fields joined by "|", with "|" stripped
                        ' from each value so the field count never shifts. PadRight keeps
                        ' every field the same width, so the string sort compares field by
                        ' field. The payment Index always ends up as the 7th "|" field, which
                        ' is what the rebuild step reads back.
                        aPaySort(i) = PadRight(Replace(oPayment.I_Account, "|", ""), 35, " ") & "|" & PadRight(Replace(oPayment.MON_InvoiceCurrency, "|", ""), 3, " ") & "|" & oPayment.DATE_Payment & "||||" & oPayment.Index.ToString 'oPayment.Index
                        i = i + 1
                    Next oPayment

                ElseIf sSortCriteria1 = "VB_I_ACCOUNT" And sSortCriteria2 = "MON_TRANSFERCURRENCY" And sSortCriteria3 = "DATE_PAYMENT" Then

                    For Each oPayment In oBatch.Payments
                        aPaySort(i) = PadRight(Replace(oPayment.I_Account, "|", ""), 35, " ") & "|" & PadRight(Replace(oPayment.MON_TransferCurrency, "|", ""), 3, " ") & "|" & oPayment.DATE_Payment & "||||" & oPayment.Index.ToString 'oPayment.Index
                        i = i + 1
                    Next oPayment

                ElseIf sSortCriteria1 = "DATE_PAYMENT" And sSortCriteria2 = "MON_TRANSFERCURRENCY" And sSortCriteria3 = "VB_I_ACCOUNT" Then

                    For Each oPayment In oBatch.Payments
                        aPaySort(i) = oPayment.DATE_Payment & "|" & PadRight(Replace(oPayment.MON_TransferCurrency, "|", ""), 3, " ") & "|" & PadRight(Replace(oPayment.I_Account, "|", ""), 35, " ") & "||||" & oPayment.Index.ToString 'oPayment.Index
                        i = i + 1
                    Next oPayment

                ElseIf sSortCriteria1 = "VB_I_ACCOUNT" And sSortCriteria2 = "DATE_VALUE" And sSortCriteria3 = "MON_INVOICEAMOUNT" Then
                    'XNET - 03.08.2011
                    'Sort on payment account, value date and invoice amount. Used for grouping on avvistelse (point of sale).

                    For Each oPayment In oBatch.Payments
                        ' Amounts are left-padded with zeros so whole amounts sort by size as
                        ' text. For example, 250 becomes "0000000000000250" and sorts before
                        ' 1000 as "0000000000001000".
                        aPaySort(i) = PadRight(Replace(oPayment.I_Account, "|", ""), 35, " ") & "|" & oPayment.DATE_Value & "|" & PadLeft(oPayment.MON_InvoiceAmount.ToString, 16, "0") & "||||" & oPayment.Index.ToString 'oPayment.Index
                        i = i + 1
                    Next oPayment

                ElseIf sSortCriteria1 = "VB_I_ACCOUNT" And sSortCriteria2 = "DATE_PAYMENT" And sSortCriteria3 = "MON_INVOICEAMOUNT" Then
                    'XNET - 03.08.2011, added next part
                    'Sort on payment account, payment date and invoice amount. Used for grouping on avvistelse (point of sale).

                    For Each oPayment In oBatch.Payments
                        aPaySort(i) = PadRight(Replace(oPayment.I_Account, "|", ""), 35, " ") & "|" & oPayment.DATE_Payment & "|" & PadLeft(oPayment.MON_InvoiceAmount.ToString, 16, "0") & "||||" & oPayment.Index.ToString 'oPayment.Index
                        i = i + 1
                    Next oPayment

                ElseIf sSortCriteria1 = "VB_I_ACCOUNT" And sSortCriteria2 = "E_NAME" And sSortCriteria3 = "MON_INVOICEAMOUNT" Then
                    'XNET - 03.08.2011
                    'Sort on payment account, receiver name and invoice amount. Used for grouping on avvistelse (point of sale).

                    For Each oPayment In oBatch.Payments
                        aPaySort(i) = PadRight(Replace(oPayment.I_Account, "|", ""), 35, " ") & "|" & PadRight(Replace(oPayment.E_Name, "|", ""), 35, " ") & "|" & PadLeft(oPayment.MON_InvoiceAmount.ToString, 16, "0") & "||||" & oPayment.Index.ToString 'oPayment.Index
                        i = i + 1
                    Next oPayment

                    'XNET - 13.01.2012 - Added next ElseIf
                ElseIf sSortCriteria1 = "VB_I_ACCOUNT" And sSortCriteria2 = "MON_INVOICEAMOUNT" And sSortCriteria3 = "MON_INVOICECURRENCY" Then
                    'Sort on payment I_Account, InvoiceAmount, Invoicecurrency

                    For Each oPayment In oBatch.Payments
                        aPaySort(i) = PadRight(Replace(oPayment.I_Account, "|", ""), 35, " ") & "|" & PadLeft(oPayment.MON_InvoiceAmount.ToString, 16, "0") & "|" & PadRight(Replace(oPayment.MON_InvoiceCurrency, "|", ""), 3, " ") & "||||" & oPayment.Index.ToString 'oPayment.Index
                        i = i + 1
                    Next oPayment

                    'XNET - 17.04.2013 - Added next ElseIf
                ElseIf sSortCriteria1 = "VB_I_ACCOUNT" And sSortCriteria2 = "DATE_PAYMENT" And sSortCriteria3 = "MON_INVOICECURRENCY" Then
                    'Sort on payment I_Account, DATE_Payment, Invoicecurrency

                    For Each oPayment In oBatch.Payments
                        aPaySort(i) = PadRight(Replace(oPayment.I_Account, "|", ""), 35, " ") & "|" & oPayment.DATE_Payment & "|" & PadRight(Replace(oPayment.MON_InvoiceCurrency, "|", ""), 3, " ") & "||||" & oPayment.Index.ToString 'oPayment.Index
                        i = i + 1
                    Next oPayment


                    ' OPPSALSADVICEFIXEDTEXT
                ElseIf sSortCriteria1 = "VB_E_ACCOUNTSUFFIX" And sSortCriteria2 = "VB_I_ACCOUNT" And sSortCriteria3 = "DATE_PAYMENT" Then

                    For Each oPayment In oBatch.Payments
                        aPaySort(i) = PadRight(Replace(oPayment.E_AccountSuffix, "|", ""), 12, " ") & "|" & PadRight(Replace(oPayment.I_Account, "|", ""), 35, " ") & "|" & oPayment.DATE_Payment & "||||" & oPayment.Index.ToString 'oPayment.Index
                        i = i + 1
                    Next oPayment
                    ' OPPSALSADVICEFIXEDTEXT

                ElseIf sSortCriteria1 = "VB_I_ACCOUNT" And sSortCriteria2 = "DATE_PAYMENT" And sSortCriteria3 = "I_CUSTOMERNO" Then

                    For Each oPayment In oBatch.Payments
                        ' Only the customer number of the first invoice goes into the key.
                        ' Each payment needs at least one invoice for this branch.
                        aPaySort(i) = PadRight(Replace(oPayment.I_Account, "|", ""), 35, " ") & "|" & oPayment.DATE_Payment & "|" & PadRight(Replace(oPayment.Invoices.Item(1).CustomerNo, "|", ""), 16, " ") & "||||" & oPayment.Index.ToString 'oPayment.Index
                        i = i + 1
                    Next oPayment

                ElseIf sSortCriteria1 = "DATE_PAYMENT" And sSortCriteria2 = "MON_INVOICECURRENCY" And sSortCriteria3 = "VB_I_ACCOUNT" Then

                    For Each oPayment In oBatch.Payments
                        aPaySort(i) = oPayment.DATE_Payment & "|" & PadRight(Replace(oPayment.MON_InvoiceCurrency, "|", ""), 3, " ") & "|" & PadRight(Replace(oPayment.I_Account, "|", ""), 35, " ") & "||||" & oPayment.Index.ToString 'oPayment.Index
                        i = i + 1
                    Next oPayment

                ElseIf sSortCriteria1 = "VB_I_ACCOUNT" And sSortCriteria2 = "E_ACCOUNT" And sSortCriteria3 = "E_NAME" And sSortCriteria4 = "DATE_PAYMENT" And sSortCriteria5 = "MON_INVOICECURRENCY" And sSortCriteria6 = "DNBNORTBIPAYTYPE" Then
                    'Used for objects with both domestic and foreign payments, and where payments to an account come in more
                    'than one occasion.

                    For Each oPayment In oBatch.Payments
                        ' With six criteria, the six fields plus the Index already make seven
                        ' fields, so no empty "||||" padding is needed here, unlike the
                        ' three-criteria keys.
                        aPaySort(i) = PadRight(Replace(oPayment.I_Account, "|", ""), 35, " ") & "|" & PadRight(Replace(oPayment.E_Account, "|", ""), 35, " ") & "|" & PadRight(Replace(oPayment.E_Name, "|", ""), 35, " ") & "|" & oPayment.DATE_Payment & "|" & PadRight(Replace(oPayment.MON_InvoiceCurrency, "|", ""), 3, " ") & "|" & PadRight(Replace(oPayment.DnBNORTBIPayType, "|", ""), 12, " ") & "|" & oPayment.Index.ToString
                        i = i + 1
                    Next oPayment
                Else
                    ' no predefined sort
                    If sSortCriteria1 = "PAYCODE" Then
                        For Each oPayment In oBatch.Payments
                            ' XokNET 18.05.2012
                            ' Changed next line to one element of array, also for sort on paycode;
                            ' If we reindex before sorting, the last part can be replaced by index above
                            aPaySort(i) = oPayment.PayCode & "||||||" & oPayment.Index.ToString 'oPayment.Index
                            i = i + 1
                        Next oPayment
                    ElseIf sSortCriteria1 = "MERGECRITERIA" Then
                        For Each oPayment In oBatch.Payments
                            ' XNET 13.04.2011 added next line
                            aPaySort(i) = PadRight(Replace(oPayment.MergeCriteria, "|", ""), 35, " ") & "||||||" & oPayment.Index.ToString 'oPayment.Index
                            i = i + 1
                        Next oPayment
                    Else
                        ' An unknown first criterion ends the whole call through the error
                        ' handler. Batches handled before this one stay sorted.
                        Err.Raise(11009, "SortPayment", LRS(11009))
                    End If
                End If

                ' XOKNET 03.01.2013 - added next to sort desc
                If UBound(aPaySort) > 0 Then ' at least 2 lines to sort
                    Array.Sort(aPaySort)
                    If bSortDescending1 Then
                        Array.Reverse(aPaySort)
                    End If
                End If

                ' sorted, put plain object back
                '- XNET 11.10.2012 - Rewrite this part. Do not use placeInList, since we always return the object
                ' to the last collection.
                'placeInList began to create problems

                ' Make a copy of the batch. From now we work with both original and the copy
                ' At end; put payments from oBatch2.Payments back to oBatch.Payments
                'We now have the original payments in oBatch2.Payments
                oBatch2 = New Batch
                i = 0

                For Each oPayment In oBatch.Payments
                    ' The payments must be held in oBatch2 before oBatch.Payments is replaced
                    ' on the next lines. Otherwise they would be lost.
                    oPayment2 = oBatch2.Payments.VB_AddWithObject(oPayment)
                Next oPayment

                ' empty oBatch.Payments
                oBatch.Payments = Nothing
                oBatch.Payments = New Payments

                ' add from sorted array
                If oBatch2.Payments.Count > 0 Then
                    ' Payments are fetched from oBatch2 by the Index stored in each key. The
                    ' batch is reindexed before the keys are built so those indices match the
                    ' payments held there.
                    For i = 0 To UBound(aPaySort)

                        ' put plain object back
                        ' take out payments based on values in sorted array
                        tmp = xDelim(aPaySort(i), "|", 7, "", "", "")
                        oPayment = oBatch2.Payments.Item(tmp)
                        ' put back into original collection
                        oPayment.Index = i + 1                              ' redefine paymentindex
                        oPayment2 = oBatch.Payments.VB_AddWithObject(oPayment)         ' new index, just to be safe
                    Next i
                End If
                i = 0
                'End of new part

            Else
                ' keep sortorder
            End If
        Next oBatch

        SortPayment = True
        Exit Function

ERR_Renamed:
        ' Every error, including an unknown sort criterion, is re-raised with its original
        ' number and the LRS(19075) text in front.
        Err.Raise(Err.Number, "SortPayment", LRS(19075) & ": " & Err.Description)

    End Function

    Public Sub oAppAdmImport_HeadingsRead(ByVal domHeaderDoc As MSXML2.DOMDocument40)
        Dim sTmp As String

        sTmp = "KO-KO"

    End Sub

    Public Sub oAppAdmImport_ProgressUpdated(ByVal dblPercentageRead2 As Double) Handles oAppAdmImport.ProgressUpdated
        ' Listeners never receive more than 100 percent.
        If dblPercentageRead2 > 100 Then
            dblPercentageRead2 = 100
        End If
        RaiseEvent ProgressUpdated(dblPercentageRead2)

    End Sub

    Public Function AddInvoiceAmountOnBabelFile() As Boolean
        Dim oBatch As Batch

        ' The total is summed only while it is still 0, so a second call does not add the
        ' batch amounts again. A total that is already set is kept even if the batch amounts
        ' change later.
        If nMON_InvoiceAmount = 0 Then
            For Each oBatch In Me.Batches
                nMON_InvoiceAmount = nMON_InvoiceAmount + oBatch.MON_InvoiceAmount
            Next oBatch
        End If

        ' The flag is set whether or not the total was summed in this call.
        bAmountSetInvoice = True

        oBatch = Nothing

        Return True

    End Function

    Public Function AddTransferredAmountOnBabelFile() As Boolean
        Dim oBatch As Batch

        ' This works like the invoice total. The sum is taken only while the total is 0, so
        ' repeated calls never double it.
        If nMON_TransferredAmount = 0 Then
            For Each oBatch In Me.Batches
                nMON_TransferredAmount = nMON_TransferredAmount + oBatch.MON_TransferredAmount
            Next oBatch
        End If

        bAmountSetTransferred = True

        oBatch = Nothing

        Return True

    End Function

End Class
