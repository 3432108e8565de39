Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.BabelFiles
Imports valdeNia.DAL
Imports valdeNia.Constants
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class BabelFile

    ''' <summary>
    ''' Loads the payment lines for one business partner, paying account and payment type into
    ''' batches, then merges them, offsets credit notes and validates them. It returns "NORECORDS"
    ''' when either query finds no rows, and Nothing after a full load.
    ''' </summary>
    Private Function ReadVisma_Database() As String
        ' New function introduced 20.05.2019
        ' Complete read from legacy SQLServer
        Dim sSQL As String
        Dim oBatch As Batch
        Dim sErrorString As String
        Dim bLastLoop As Boolean
        Dim bMoreRecords As Boolean

        On Error GoTo Visma_GeneralErr

        oCargo.Special = UCase(sSpecial)

        ' Check type of payment first
        ' If NoVirtualAccount > 0 then NetBalance
        ' If NoVirtualAccount = 0 then DebitBalance
        Dim bAccountOne As Boolean
        Dim bRecordFound As Boolean
        sErrorString = "Create recordset"
        ' This query only decides which table the main query reads. String values have their
        ' quotes doubled, and BPartNo goes through Val, so non-numeric text is sent as 0.
        sSQL = "SELECT NoDebitBalance, BPartNo, OurPmtAcc, PaymentTypes FROM " & sVisma_DatabaseName & ".dbo.BB_BPmtLnBal" & " WHERE BPartNo=" & Val(sVisma_BPartNo) & " AND OurPmtAcc = '" & Replace(sVisma_OurPmtAcc, "'", "''") & "' AND PaymentTypes = '" & Replace(sVisma_TypeOfPayment, "'", "''") & "'"
        sErrorString = "GetRecordset to find correct view"
        oMyExternalDal.SQL = sSQL
        sErrorString = "Before Execute"
        If oMyExternalDal.Reader_Execute() Then
            sErrorString = "After Execute"
            If oMyExternalDal.Reader_HasRows Then
                ' Every row is read, so when several rows match, the last one read decides
                ' bAccountOne.
                Do While oMyExternalDal.Reader_ReadRecord
                    sErrorString = "Try to find view"
                    ' Under Option Strict Off the string is compared numerically with 0. Text that
                    ' cannot convert raises an error, which goes to the handler below.
                    If oMyExternalDal.Reader_GetString("NoDebitBalance", True) = 0 Then
                        bAccountOne = False
                    Else
                        bAccountOne = True
                    End If

                Loop
            Else
                sErrorString = "NORECORDS"
                ' The reader is closed before the early return, because the caller gets no DAL
                ' state back on this path.
                oMyExternalDal.Reader_Close()
                ReadVisma_Database = "NORECORDS"
                Exit Function
            End If
        Else
            sErrorString = "Execute failed"
            Throw New Exception(LRSCommon(45002) & sErrorString & vbCrLf & oMyExternalDal.ErrorMessage)
        End If
        oMyExternalDal.Reader_Close()

        ' A nonzero NoDebitBalance selects the balance view BB_BPmtLnBal. Otherwise the plain line
        ' table BB_BPmtLn is used. Both queries return the same column list.
        If bAccountOne Then
            sSQL = "SELECT P.*, D.StdBPartNo, D.FirmAd1, D.FirmPNo, D.FirmPArea, D.FirmOrg, D.ISOCurrency, D.FirmCurrency, D.FirmCountry, D.OurBankCustNo, D.Division, D.BankAcc, D.FeeAcc, F.Cur " & "FROM " & sVisma_DatabaseName & ".dbo.BB_BPmtLnBal P, " & sVisma_DatabaseName & ".dbo.BB_RemitDef D, " & sVisma_DatabaseName & ".dbo.FrmData F WHERE P.BPartNo=" & Val(sVisma_BPartNo) & " AND OurPmtAcc = '" & Replace(sVisma_OurPmtAcc, "'", "''") & "' AND P.PaymentTypes = '" & Replace(sVisma_TypeOfPayment, "'", "''") & "' AND P.BPartNo=D.BPartNo "
        Else
            sSQL = "SELECT P.*, D.StdBPartNo, D.FirmAd1, D.FirmPNo, D.FirmPArea, D.FirmOrg, D.ISOCurrency, D.FirmCurrency, D.FirmCountry, D.OurBankCustNo, D.Division, D.BankAcc, D.FeeAcc, F.Cur " & "FROM " & sVisma_DatabaseName & ".dbo.BB_BPmtLn P, " & sVisma_DatabaseName & ".dbo.BB_RemitDef D, " & sVisma_DatabaseName & ".dbo.FrmData F WHERE P.BPartNo=" & Val(sVisma_BPartNo) & " AND OurPmtAcc = '" & Replace(sVisma_OurPmtAcc, "'", "''") & "' AND P.PaymentTypes = '" & Replace(sVisma_TypeOfPayment, "'", "''") & "' AND P.BPartNo=D.BPartNo "
        End If
        If Not EmptyString(sVisma_ActivePayment) Then
            ' A non-empty ActivePayment limits the load to one payment line. Val turns non-numeric
            ' text into 0 here as well.
            sSQL = sSQL & " AND P.PmtLineNo = " & Val(sVisma_ActivePayment)
        End If
        ' Sorting puts lines with equal bank customer, division, account, currency, receiver,
        ' date, amount and costs next to each other. The CASE sorts 'S' (InvoiceNo or CidCode
        ' present) before 'U' inside each such group. LineNo is quoted because LINENO is a
        ' reserved word in T-SQL.
        sSQL = sSQL & " ORDER BY P.CustNoBank, P.Division, P.LineType, P.OneInvoiceEachPayment, OurPmtAcc, P.PayISO, " & " P.ReceiptAcc, P.ReceiptNm, P.DebitDate, P.AmountCurrency, P.ReceiptSwiftCode, P.ReceiptBankcode," & " P.CostDomestic, P.CostForeign, CASE WHEN (P.InvoiceNo='' AND P.CidCode='') THEN 'U' ELSE 'S' END, P.PmtLineNo, ""LineNo"""

        ' This is today's date with the time part removed. It is built from year, month and day,
        ' so every batch gets the same midnight value.
        dDATE_Production = DateSerial(CInt(VB6.Format(Now, "YYYY")), CInt(VB6.Format(Now, "MM")), CInt(VB6.Format(Now, "DD")))

        sErrorString = "GetRecordset"

        oMyExternalDal.SQL = sSQL

        If oMyExternalDal.Reader_Execute() Then


            If oMyExternalDal.Reader_HasRows Then

                Do While oMyExternalDal.Reader_ReadRecord
                    sErrorString = "First payment"

                    iImportFormat = BabelFiles.FileType.Visma_Database

                    ' Only the first row is read here. Because CustNoBank is the first sort key,
                    ' the sender is the lowest bank customer number in the result.
                    sIDENT_Sender = bb_utils.StripSpecialChars(oMyExternalDal.Reader_GetString("CustNoBank", True))

                    ' Leaving the loop here keeps the reader on the first row. The BankName read
                    ' below depends on that.
                    Exit Do 'Only one record

                Loop

            Else
                sErrorString = "NORECORDS"
                ReadVisma_Database = "NORECORDS"
                oMyExternalDal.Reader_Close()
                Exit Function
            End If
        Else
            Throw New Exception(LRSCommon(45002) & oMyExternalDal.ErrorMessage)
        End If

        ' This reads from the row left current above. It must stay before the batch loop, which is
        ' handed the same DAL object and reads on from it.
        BankByCode = valdeNia.bb_utils.Visma_BankNameToeBank(oMyExternalDal.Reader_GetString("BankName", True))

        ' The export format is passed to the batches through Cargo as a string.
        oCargo.Temp = CStr(iExportFormat)


        ' Each Batch.ReadVisma_Database call adds one batch and reports through bMoreRecords
        ' whether rows remain. The loop ends only when that flag comes back False.
        Do
            sErrorString = "oBatches.Add"

            eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Outgoing

            bLastLoop = False
            bFileFromBank = False
            sStatusCode = "00"

            With oBatches.Add()
                .objFile = oFile
                .VB_ProfileInUse = bProfileInUse
                .ImportFormat = iImportFormat
                .StatusCode = sStatusCode
                .Visma_FrmNo = sVisma_FrmNo
                .Visma_DatabaseName = sVisma_DatabaseName
                .Visma_Bank = BankByCode
                .Cargo = oCargo
                ' The DAL returned by the batch replaces the field, so the Reader_Close below acts
                ' on the object the last batch returned.
                oMyExternalDal = .ReadVisma_Database(oMyExternalDal, sSQL, bMoreRecords)
            End With
            bLastLoop = False
            If Not bMoreRecords Then
                Exit Do
            End If
        Loop

        oMyExternalDal.Reader_Close()

        sErrorString = "AddInvoiceAmountOnBabelFile"
        ' 21.05.2019(removed Amount on Batch and Payment)
        bRecordFound = AddInvoiceAmountOnBabelFile() '(If zero record, don't create batch/payment)

        ' The return value has not been set on this path, so a successful load returns Nothing.
        ' Callers tell success apart from "NORECORDS" this way.
        If ReadVisma_Database <> "NORECORDS" Then
            ReadVisma_Database = Nothing
        End If

        'Merge payments
        Visma_Merge(True)

        '--- Merge/deduct creditnotes against invoices
        Visma_MergeCreditNotes()

        ' Validation runs after merging and credit offsetting, so it checks the amounts as they
        ' will be exported.
        Visma_Validate()

        ' 19.04.2019
        ' must do what SQL_Export does
        If iExportFormat = BabelFiles.FileType.MiderelUnitel Or iExportFormat = BabelFiles.FileType.DanskeBankLokaleDanske Or iExportFormat = BabelFiles.FileType.Sydbank Or iExportFormat = BabelFiles.FileType.Bankdata_DK_45 Then

            ' This runs last for these four formats, so it works on payments that already carry
            ' the offset credit notes.
            For Each oBatch In oBatches
                '4-3-2002: If Mergecriteria is empty, then merge all payments,
                '   else merge payments with same BANK_AccountNo/LIN_Text/DATE_Payment
                Visma_MergeIntoOneInvoice(oBatch)
            Next oBatch
        End If

        Exit Function

Visma_GeneralErr:

        ' Exceptions thrown above also end up here. The error is raised again with its own number
        ' and description, and the Source names the last step reached through sErrorString.
        Err.Raise(Err.Number, "ReadVisma_Database - BabelFile, Errorstring: " & sErrorString, Err.Description)

    End Function
    ''' <summary>
    ''' Offsets each negative, not yet exported payment against payments with the same merge
    ''' criteria. Covered credit notes are flagged Exported.
    ''' </summary>
    Public Function Visma_MergeCreditNotes()
        ' Usually merge all creditnotes
        ' V2.5.0
        ' If Leverandorsbetalinger, then we... 
        ' În the NETS-case  by deducting
        '   creditnotes against invoices with same InvoiceNo on different dates
        ' or summing several payments into one with adding creditnote(s)
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oErrorObject As ErrorObject
        Dim bCreditnoteCovered As Boolean
        Dim lMaxBreakPoint As Long
        Dim i As Long, j As Long
        Dim sMergeCriteria As String

        For Each oBatch In oBatches

            sMergeCriteria = ""
            For Each oPayment In oBatch.Payments
                If xDelim(oPayment.MergeCriteria) <> sMergeCriteria Then
                    sMergeCriteria = xDelim(oPayment.MergeCriteria)
                End If

                ' New code 15.03.2018
                i = CType(oBatch.Index, Long)
                ' The index is saved before the cover attempts so that this payment can be fetched
                ' again from the batch afterwards.
                j = CType(oPayment.Index, Long)

                ' New code 20160228 (see under)
                If oPayment.MON_InvoiceAmount < 0 And Not oPayment.Exported Then

                    ' But - if SubmittedAmount < 0 and DifferenceExact, do not try to cover the difference
                    ' instead wait until next time, and handle it under the
                    ' "Find suited credit..." functions.
                    ' SubmittedAmount is set to LT 0 by function "FindMatchingAmountForCreditNote"
                    ' when finding money to wait for (in vb_eLevering_CollectSubmittedPayments, frmMATCH_eLevering
                    ' and in vb_eLevering_MatchAccountingInformation).
                    If oPayment.MATCH_DifferenceExact And iExportFormat = BabelFiles.FileType.Leverantorsbetalningar Then
                        'if rest < 0 do not deduct first payment
                    Else
                        'Try to cover with creditnote
                        '- by finding one payment in the csv-file
                        'with exactly, or higher amount, and
                        ' a) deduct from this payment
                        ' b) if it is just ONE payment with higher
                        '    balance, add a copy of the transaction,
                        '    with CreditAmount (+removes the credit amount from the higher transaction and adds a new transaction
                        '    with the creditamount.
                        ' c) if several payments > creditnote, add the credit to the payment which covers
                        '   the total amount to the creditnote
                        ' If not then
                        ' d1) try to cover a creditnote against several amounts
                        '   by finding several payments in the csv-files which covers
                        '   the creditnote, then deduct from these amounts.
                        ' do a1), a2) and a3) in a loop

                        ' a1) If legalamount reached it is possible to send the rest
                        '  of the refund to the latest customer
                        '  - add a copy of the transaction, with CreditAmount (+removes the credit amount
                        '  from the higher transaction and adds a new transaction with the creditamount.
                        ' a2) If not, we must choose between
                        '   - join into a new transaction (not implemented?),
                        '   - do nothing (leave it as it is to sort out later)
                        '   - add logical posts (eq. a new payment with a logical payment "Sum unmatched"..)
                        ' a3) we can try to cover the difference with whatever comes in the
                        '   next file(s) before month end (eg. after MonthEnd)

                        ' THEN - should do some logging to show that this has happened

                        ' 14.05.2019 - Visma
                        'Now filtering on all transactions with the same mergecriteria
                        ' This should be a part if import and then the mergecriteria MUST BE set during import/read no file

                        ' New code 20160228 (see under)
                        If Not Visma_TryToCoverCreditAgainstSingleEqualorHigherAmount(oBatch, oPayment, sMergeCriteria, "ED") Then
                            ' The attempts go from strictest to loosest. The order is: exact
                            ' amount on the same date, a single higher amount on the same date,
                            ' exact amount on any date, a higher amount on any date, several
                            ' amounts on the same date, and several amounts on any date. The first
                            ' success ends the chain.
                            If Not Visma_TryToCoverCreditAgainstSingleEqualorHigherAmount(oBatch, oPayment, sMergeCriteria, "HD") Then
                                If Not Visma_TryToCoverCreditAgainstSingleEqualorHigherAmount(oBatch, oPayment, sMergeCriteria, "E") Then
                                    If Not Visma_TryToCoverCreditAgainstSingleEqualorHigherAmount(oBatch, oPayment, sMergeCriteria, "H") Then
                                        If Not Visma_TryToCoverCreditAgainstSeveralAmounts(oBatch, oPayment, sMergeCriteria, "D") Then
                                            If Not Visma_TryToCoverCreditAgainstSeveralAmounts(oBatch, oPayment, sMergeCriteria, "") Then
                                                ' Added 02.07.2020
                                                ' Have checked through all credit in deductionprogram i VB.NET, it seems that we have to add this test
                                                ' If not 100% covered, must say that add warning on payment, that it cant be total covered (coverage in several trans).
                                                With oPayment.Invoices.Item(1).ErrorObjects.Add()
                                                    ' The error goes on the first invoice, so the
                                                    ' payment must have at least one invoice.
                                                    .PropertyName = "MON_InvoiceAmount"
                                                    .PropertyValue = Str(oPayment.MON_InvoiceAmount)
                                                    .ErrorMessage = LRS(36021) ' Could not cover the complete creditamount with one or more payments.
                                                    .CollectionLevel = "Payment"
                                                    .ErrorType = "Error"
                                                End With
                                                '20.10.2017 - the creditnote may be covered against transactions
                                                '   entered later during the day (in the selected exportfile)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    End If

                End If
                oPayment = oBatch.Payments.Item(j)

            Next oPayment
            ' This runs only after every payment in the batch has been visited, so covered credit
            ' notes stay in the collection while it is enumerated.
            oBatch.DeleteExported()
        Next oBatch

    End Function
    ''' <summary>
    ''' Adds the batch-level enterprise number check for Telepay2 only, then runs the payment's own
    ''' validation on every payment in every batch.
    ''' </summary>
    Friend Function Visma_Validate() As Boolean
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oErrorObject As ErrorObject
        Dim bContinue As Boolean = True

        If iExportFormat = BabelFiles.FileType.Telepay2 Then
            For Each oBatch In Me.Batches
                ' A missing enterprise number is recorded on every invoice of every payment in the
                ' batch, so each line shows the error.
                If EmptyString(oBatch.I_EnterpriseNo) Then

                    For Each oPayment In oBatch.Payments
                        For Each oInvoice In oPayment.Invoices
                            With oInvoice.ErrorObjects.Add()
                                .PropertyName = "I_EnterpriseNo"
                                .PropertyValue = oBatch.I_EnterpriseNo
                                .ErrorMessage = LRS(36053) ' Missing Enterprise No
                                .CollectionLevel = "Batch"
                                If iExportFormat = BabelFiles.FileType.Telepay2 Then
                                    .ErrorType = "Error"
                                Else
                                    .ErrorType = "Warning"
                                End If
                            End With
                        Next oInvoice
                    Next oPayment
                End If
            Next oBatch
        End If

        For Each oBatch In oBatches
            For Each oPayment In oBatch.Payments
                'Validate the payment
                oPayment.Galbemex_Validate()
            Next oPayment

        Next oBatch

    End Function
    ''' <summary>
    ''' Looks for one payment with the same merge criteria that covers the whole credit. sType
    ''' letters: E means the amounts cancel to within 0.01, H means the payment is strictly larger,
    ''' and D also requires the same DATE_Payment. A payment that is not negative returns True,
    ''' which ends the caller's chain.
    ''' </summary>
    Public Function Visma_TryToCoverCreditAgainstSingleEqualorHigherAmount(ByVal oBatch As valdeNia.Batch, ByVal oBasePayment As valdeNia.Payment, ByVal sMergeCriteria As String, ByVal sType As String) As Boolean
        ' Code is copied from MatchAccountingData. 
        ' Gets a MatchObject and tries to find appropirate kredittnotes and match them.
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim ix As Integer

        Dim sDate_Payment As String
        Dim nMON_InvoiceAmount As Double

        Dim dSumInvoiceAmount, dSumTransferredAmount, dSumAccountAmount, dSumLocalAmount As Double
        Dim sMyErrorText As String
        Dim bCovered As Boolean = False
        Dim oNewInvoice As valdeNia.Invoice

        On Error GoTo FindMatchingAmountForCreditNoteErr

        With oBasePayment

            If oBasePayment.MON_InvoiceAmount < 0 Then
                nMON_InvoiceAmount = oBasePayment.MON_InvoiceAmount
                ' Try to find amounts equal to the creditamount
                For Each oPayment In oBatch.Payments
                    sMyErrorText = "Before xDelim"
                    If xDelim(oPayment.MergeCriteria) = sMergeCriteria Then
                        If InStr(sType, "E") > 0 Then
                            ' Amounts are Double, so "equal" means the sum is under 0.01. For
                            ' example, 1250.00 and -1250.00 cancel.
                            If System.Math.Abs(oPayment.MON_InvoiceAmount + nMON_InvoiceAmount) < 0.01 Then
                                bCovered = True
                            End If
                        End If
                        If InStr(sType, "H") > 0 Then
                            ' A strictly positive sum is required, so an exact match counts only
                            ' under E. For example, 1000 plus -300 gives 700, which is covered.
                            If oPayment.MON_InvoiceAmount + nMON_InvoiceAmount > 0 Then
                                bCovered = True
                            End If
                        End If
                        If bCovered Then
                            If InStr(sType, "D") > 0 Then
                                If oPayment.DATE_Payment <> oBasePayment.DATE_Payment Then
                                    ' Must have exact same paymentdate
                                    bCovered = False
                                End If
                            End If
                        End If
                        If bCovered Then

                            sMyErrorText = "Found cover for creditnote"
                            ' Found cover for creditnote
                            oBasePayment.Exported = True

                            sDate_Payment = oBasePayment.DATE_Payment

                            sMyErrorText = "Adding invoice"

                            oInvoice = oBasePayment.Invoices(1)
                            If oPayment.DATE_Payment <> sDate_Payment Then
                                With oInvoice.ErrorObjects.Add()
                                    .PropertyName = "Date_Payment"
                                    .PropertyValue = sDate_Payment
                                    .ErrorMessage = LRS(36022) '"Paymentdate must be added on all payments, but can only be placed on the first."
                                    .CollectionLevel = "Payment"
                                    .ErrorType = "Warning"
                                End With
                            End If

                            oNewInvoice = New valdeNia.Invoice ' Copy values from oInvoice
                            bb_utils.CopyInvoiceObject(oInvoice, oNewInvoice)
                            oInvoice = oPayment.Invoices.VB_AddWithObject(oNewInvoice)

                            'Recalculate and re-index . Amounts could have changed if bUseInvoiceAmounts is False
                            sMyErrorText = "Reindexing/Recalculating payment"
                            ' The covering payment's totals are rebuilt from its invoices. For
                            ' example, a payment of 1000 with an added invoice of -300 becomes
                            ' 700. Indexes are renumbered from 1.
                            ix = 0
                            dSumInvoiceAmount = 0
                            dSumTransferredAmount = 0
                            dSumLocalAmount = 0
                            For Each oInvoice In oPayment.Invoices
                                ix = ix + 1
                                oInvoice.Index = ix
                                dSumInvoiceAmount = dSumInvoiceAmount + oInvoice.MON_InvoiceAmount
                                dSumTransferredAmount = dSumTransferredAmount + oInvoice.MON_TransferredAmount
                                dSumAccountAmount = dSumAccountAmount + oInvoice.MON_AccountAmount
                                dSumLocalAmount = dSumLocalAmount + oInvoice.MON_LocalAmount
                            Next oInvoice
                            oPayment.MON_InvoiceAmount = dSumInvoiceAmount
                            oPayment.MON_TransferredAmount = dSumTransferredAmount
                            oPayment.MON_AccountAmount = dSumAccountAmount
                            oPayment.MON_LocalAmount = dSumLocalAmount

                            bCovered = True
                            ' Only one payment takes the credit, so the search stops at the first
                            ' one that covers it.
                            Exit For

                        End If

                    End If

                Next oPayment

                Visma_TryToCoverCreditAgainstSingleEqualorHigherAmount = bCovered

            Else
                ' kreditt
                Visma_TryToCoverCreditAgainstSingleEqualorHigherAmount = True

            End If

        End With

        Exit Function

FindMatchingAmountForCreditNoteErr:

        Err.Raise(Err.Number, "Visma_TryToCoverCreditAgainstSingleEqualorHigherAmount - BabelFile, Errorstring: " & sMyErrorText, Err.Description)

    End Function

    ''' <summary>
    ''' Spreads a credit note over several positive payments with the same merge criteria. sType "D"
    ''' requires the same payment date, and "" accepts any date. The first pass only checks that the
    ''' payments add up to the credit. The second pass places the shares.
    ''' </summary>
    Public Function Visma_TryToCoverCreditAgainstSeveralAmounts(ByVal oBatch As valdeNia.Batch, ByVal oBasePayment As valdeNia.Payment, ByVal sMergeCriteria As String, ByVal sType As String) As Boolean
        ' Code is copied from MatchAccountingData. 
        ' Gets a MatchObject and tries to find appropirate kredittnotes and match them.
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim ix As Integer

        Dim sDate_Payment As String
        Dim nMON_InvoiceAmount As Double

        Dim dSumInvoiceAmount, dSumTransferredAmount, dSumAccountAmount As Double
        Dim sMyErrorText As String
        Dim nToReduce As Double = 0
        Dim bCovered As Boolean = False
        Dim oNewInvoice As valdeNia.Invoice

        Dim nFromInvAmount As Double 'Either sum of deduction for one invoice or else maxamount to deduct from an invoice
        Dim nToInvAmount As Double

        Dim bContinue As Boolean

        On Error GoTo FindSeveralMatchingAmountsForCreditNoteErr

        With oBasePayment


            If oBasePayment.MON_InvoiceAmount < 0 Then
                ' Try to find different amounts
                nMON_InvoiceAmount = oBasePayment.MON_InvoiceAmount
                ' nToReduce holds the credit as a positive amount still to be covered.
                nToReduce = nMON_InvoiceAmount * -1
                bCovered = False
                For Each oPayment In oBatch.Payments
                    ' Only positive payments can take part of the credit, so other credit notes
                    ' are skipped.
                    If oPayment.MON_InvoiceAmount > 0 Then
                        ' only use positive amounts
                        sMyErrorText = "Testing if we can cover creditamount"
                        If xDelim(oPayment.MergeCriteria) = sMergeCriteria Then
                            If sType = "D" And oPayment.DATE_Payment <> oBasePayment.DATE_Payment Then
                                ' Must have exact same paymentdate
                                bCovered = False
                            Else
                                'Found a match, add any other from the same line
                                bCovered = True

                                nToReduce -= oPayment.MON_InvoiceAmount

                            End If

                        Else
                            ' No merge criteria
                            If bCovered Then Exit For

                        End If
                    End If
                    If nToReduce <= 0 Then Exit For
                Next oPayment

                ' The credit must be fully covered. For example, a credit of -500 against 200, 200
                ' and 150 leaves -50, so the second pass runs. If the payments fall short, the
                ' function returns False.
                If nToReduce <= 0 Then
                    bContinue = True
                Else
                    bContinue = False
                End If


            End If

            If bContinue Then


                If oBasePayment.MON_InvoiceAmount < 0 Then
                    ' Try to find different amounts
                    nMON_InvoiceAmount = oBasePayment.MON_InvoiceAmount
                    nToReduce = nMON_InvoiceAmount * -1
                    bCovered = False

                    For Each oPayment In oBatch.Payments
                        sMyErrorText = "Before xDelim"
                        If oPayment.MON_InvoiceAmount > 0 And xDelim(oPayment.MergeCriteria) = sMergeCriteria Then

                            If sType = "D" And oPayment.DATE_Payment <> oBasePayment.DATE_Payment Then
                                ' Must have exact same paymentdate
                                bCovered = False
                            Else

                                bCovered = True

                                ' Each payment takes at most its own amount. For a credit of -500
                                ' against 200, 200 and 150, the shares are 200, 200 and 100.
                                nFromInvAmount = oPayment.MON_InvoiceAmount
                                If nToReduce > nFromInvAmount Then
                                    ' total to reduce is greater than this invoice
                                    nToInvAmount = nFromInvAmount
                                Else
                                    nToInvAmount = nToReduce
                                End If

                                sMyErrorText = "Found cover for creditnote"
                                ' Found cover for creditnote
                                oBasePayment.Exported = True

                                ' The date is taken from the credit note, so the date warnings
                                ' appear only when a covering payment has another date. With sType
                                ' "D" this cannot happen.
                                sDate_Payment = oBasePayment.DATE_Payment

                                sMyErrorText = "Adding invoice"

                                oInvoice = oBasePayment.Invoices(1)
                                ' The credit's first invoice is set to the current share before it
                                ' is copied, so each covering payment gets a copy holding only its
                                ' share.
                                oInvoice.MON_InvoiceAmount = nToInvAmount * -1
                                If oPayment.DATE_Payment <> sDate_Payment Then
                                    With oInvoice.ErrorObjects.Add()
                                        .PropertyName = "MON_InvoiceAmount"
                                        .PropertyValue = Str(oBasePayment.MON_InvoiceAmount)
                                        .ErrorMessage = LRS(36023) '"Credit covered against several payments"
                                        .CollectionLevel = "Payment"
                                        .ErrorType = "Warning"
                                    End With
                                End If
                                If oPayment.DATE_Payment <> sDate_Payment Then
                                    With oInvoice.ErrorObjects.Add()
                                        .PropertyName = "Date_Payment"
                                        .PropertyValue = sDate_Payment
                                        .ErrorMessage = LRS(36022) '"Paymentdate must be added on all payments, but can only be placed on the first."
                                        .CollectionLevel = "Payment"
                                        .ErrorType = "Warning"
                                    End With
                                End If
                                oNewInvoice = New valdeNia.Invoice ' Copy values from oInvoice
                                bb_utils.CopyInvoiceObject(oInvoice, oNewInvoice)
                                oInvoice = oPayment.Invoices.VB_AddWithObject(oNewInvoice)

                                'Recalculate and re-index . Amounts could have changed if bUseInvoiceAmounts is False
                                sMyErrorText = "Reindexing/Recalculating payment"
                                ix = 0
                                dSumInvoiceAmount = 0
                                dSumTransferredAmount = 0
                                dSumAccountAmount = 0
                                For Each oInvoice In oPayment.Invoices
                                    ix = ix + 1
                                    oInvoice.Index = ix
                                    dSumInvoiceAmount = dSumInvoiceAmount + oInvoice.MON_InvoiceAmount
                                Next oInvoice
                                oPayment.MON_InvoiceAmount = dSumInvoiceAmount
                                oPayment.MON_TransferredAmount = dSumInvoiceAmount
                                oPayment.MON_AccountAmount = dSumInvoiceAmount
                                oPayment.MON_LocalAmount = dSumInvoiceAmount

                                bCovered = True

                                ' The full payment amount is subtracted here, not the share. The
                                ' remainder therefore reaches zero or below on the payment that
                                ' takes the last share.
                                nToReduce -= nFromInvAmount
                                If nToReduce <= 0 Then
                                    ' All creditnotes deducted, we can stop the loop for this creditnote
                                    Exit For
                                End If
                            End If

                        End If
                    Next oPayment

                    Visma_TryToCoverCreditAgainstSeveralAmounts = bCovered

                Else
                    ' positive amount, no creditnote
                    Visma_TryToCoverCreditAgainstSeveralAmounts = True

                End If
            Else
                ' Do nothing more
            End If


        End With


        Exit Function

FindSeveralMatchingAmountsForCreditNoteErr:

        Err.Raise(Err.Number, "Visma_TryToCoverCreditAgainstSeveralAmounts - BabelFile, Errorstring: " & sMyErrorText, Err.Description)

    End Function
    ''' <summary>
    ''' Same two-pass spread as Visma_TryToCoverCreditAgainstSeveralAmounts. The difference is that
    ''' the transferred amount of each covering payment is also set to its invoice sum.
    ''' </summary>
    Public Function Visma_TryToCoverCreditAgainstSeveralAmountsNew(ByVal oBatch As valdeNia.Batch, ByVal oBasePayment As valdeNia.Payment, ByVal sMergeCriteria As String, ByVal sType As String, Optional ByVal bVisma As Boolean = True) As Boolean
        ' Code is copied from MatchAccountingData. 
        ' Gets a MatchObject and tries to find appropirate kredittnotes and match them.
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim ix As Integer

        Dim sDate_Payment As String
        Dim nMON_InvoiceAmount As Double

        Dim dSumInvoiceAmount, dSumTransferredAmount, dSumAccountAmount As Double
        Dim sMyErrorText As String
        Dim nToReduce As Double = 0
        Dim bCovered As Boolean = False
        Dim oNewInvoice As valdeNia.Invoice

        Dim nFromInvAmount As Double 'Either sum of deduction for one invoice or else maxamount to deduct from an invoice
        Dim nToInvAmount As Double

        Dim bContinue As Boolean

        On Error GoTo FindSeveralMatchingAmountsForCreditNoteErr

        With oBasePayment


            If oBasePayment.MON_InvoiceAmount < 0 Then
                ' Try to find different amounts
                nMON_InvoiceAmount = oBasePayment.MON_InvoiceAmount
                nToReduce = nMON_InvoiceAmount * -1
                bCovered = False
                For Each oPayment In oBatch.Payments
                    If oPayment.MON_InvoiceAmount > 0 Then
                        ' only use positive amounts
                        sMyErrorText = "Testing if we can cover creditamount"
                        If xDelim(oPayment.MergeCriteria) = sMergeCriteria Then
                            If sType = "D" And oPayment.DATE_Payment <> oBasePayment.DATE_Payment Then
                                ' Must have exact same paymentdate
                                bCovered = False
                            Else
                                'Found a match, add any other from the same line
                                bCovered = True

                                nToReduce -= oPayment.MON_InvoiceAmount

                            End If

                        Else
                            ' No merge criteria
                            If bCovered Then Exit For

                        End If
                    End If
                    If nToReduce <= 0 Then Exit For
                Next oPayment

                If nToReduce <= 0 Then
                    bContinue = True
                Else
                    bContinue = False
                End If


            End If

            If bContinue Then


                If oBasePayment.MON_InvoiceAmount < 0 Then
                    ' Try to find different amounts
                    nMON_InvoiceAmount = oBasePayment.MON_InvoiceAmount
                    nToReduce = nMON_InvoiceAmount * -1
                    bCovered = False

                    For Each oPayment In oBatch.Payments
                        sMyErrorText = "Before xDelim"
                        If oPayment.MON_InvoiceAmount > 0 And xDelim(oPayment.MergeCriteria) = sMergeCriteria Then

                            If sType = "D" And oPayment.DATE_Payment <> oBasePayment.DATE_Payment Then
                                ' Must have exact same paymentdate
                                bCovered = False
                            Else

                                bCovered = True

                                nFromInvAmount = oPayment.MON_InvoiceAmount
                                If nToReduce > nFromInvAmount Then
                                    ' total to reduce is greater than this invoice
                                    nToInvAmount = nFromInvAmount
                                Else
                                    nToInvAmount = nToReduce
                                End If

                                sMyErrorText = "Found cover for creditnote"
                                ' Found cover for creditnote
                                oBasePayment.Exported = True

                                sDate_Payment = oBasePayment.DATE_Payment

                                sMyErrorText = "Adding invoice"

                                oInvoice = oBasePayment.Invoices(1)
                                oInvoice.MON_InvoiceAmount = nToInvAmount * -1
                                If oPayment.DATE_Payment <> sDate_Payment Then
                                    With oInvoice.ErrorObjects.Add()
                                        .PropertyName = "MON_InvoiceAmount"
                                        .PropertyValue = Str(oBasePayment.MON_InvoiceAmount)
                                        .ErrorMessage = LRS(36023) '"Credit covered against several payments"
                                        .CollectionLevel = "Payment"
                                        .ErrorType = "Warning"
                                    End With
                                End If


                                If oPayment.DATE_Payment <> sDate_Payment Then
                                    With oInvoice.ErrorObjects.Add()
                                        .PropertyName = "Date_Payment"
                                        .PropertyValue = sDate_Payment
                                        .ErrorMessage = LRS(36022) '"Paymentdate must be added on all payments, but can only be placed on the first."
                                        .CollectionLevel = "Payment"
                                        .ErrorType = "Warning"
                                    End With
                                End If
                                oNewInvoice = New valdeNia.Invoice ' Copy values from oInvoice
                                bb_utils.CopyInvoiceObject(oInvoice, oNewInvoice)
                                oInvoice = oPayment.Invoices.VB_AddWithObject(oNewInvoice)

                                'Recalculate and re-index . Amounts could have changed if bUseInvoiceAmounts is False
                                sMyErrorText = "Reindexing/Recalculating payment"
                                ix = 0
                                dSumInvoiceAmount = 0
                                dSumTransferredAmount = 0
                                dSumAccountAmount = 0
                                For Each oInvoice In oPayment.Invoices
                                    ix = ix + 1
                                    oInvoice.Index = ix
                                    dSumInvoiceAmount = dSumInvoiceAmount + oInvoice.MON_InvoiceAmount
                                Next oInvoice
                                oPayment.MON_InvoiceAmount = dSumInvoiceAmount
                                ' Transferred, account and local amounts all take the summed
                                ' invoice amount of the covering payment.
                                oPayment.MON_TransferredAmount = dSumInvoiceAmount
                                oPayment.MON_AccountAmount = dSumInvoiceAmount
                                oPayment.MON_LocalAmount = dSumInvoiceAmount

                                bCovered = True

                                nToReduce -= nFromInvAmount
                                If nToReduce <= 0 Then
                                    ' All creditnotes deducted, we can stop the loop for this creditnote
                                    Exit For
                                End If
                            End If

                        End If
                    Next oPayment

                    Visma_TryToCoverCreditAgainstSeveralAmountsNew = bCovered

                Else
                    ' positive amount, no creditnote
                    Visma_TryToCoverCreditAgainstSeveralAmountsNew = True

                End If
            Else
                ' Do nothing more
            End If


        End With


        Exit Function

FindSeveralMatchingAmountsForCreditNoteErr:

        Err.Raise(Err.Number, "Visma_TryToCoverCreditAgainstSeveralAmounts - BabelFile, Errorstring: " & sMyErrorText, Err.Description)

    End Function

End Class
