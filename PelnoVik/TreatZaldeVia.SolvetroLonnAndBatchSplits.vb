' Reshapes imported BabelFiles in place for particular export setups. It regroups payments into
' domestic and international batches, separates mass and salary payments from the rest, and trims
' Cremul payments down to unexported ones with the right invoices. TreatSOLVETRO_Lonn runs its
' steps in a fixed order: classify each payment by the country in its debit account's SWIFT
' address, merge each file's batches into one, split that batch in two, drop empty batches,
' refresh batch totals, and then build a separate per-currency summary that only feeds a report.
' oBabelFile, oBatch and oPayment are declared outside these functions, so they are shared
' variables that keep their last value after a loop, and the exception handlers use them to name
' the failing file and payment. Each function returns True when it finishes, and
' TreatSOLVETRO_Lonn and TreatMelveNix_US_Cremul wrap any exception in a PaymentException.
Option Strict Off
Option Explicit On

Partial Module TreatZaldeVia
    ''' <summary>
    ''' Leaves oBabelFiles holding the regrouped domestic and international batches. The
    ''' per-currency summary exists only in a new BabelFiles handed to the report. iFilesetup_ID
    ''' selects both the default purpose code and the report setup.
    ''' </summary>
    Public Function TreatSOLVETRO_Lonn(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal iFilesetup_ID As Integer) As Boolean
        Dim iBatchCounter As Integer
        Dim lPaymentCounter As Long
        Dim lFreetextCounter As Integer
        Dim oOCBBatch As valdeNia.Batch
        Dim oNewBatch As valdeNia.Batch
        Dim oNewPayment As valdeNia.Payment
        Dim i As Integer
        Dim iCounter As Integer
        Dim dAmount As Double
        Dim oNewBabelFiles As valdeNia.BabelFiles
        Dim oNewBabelFile As valdeNia.BabelFile
        Dim oNewBatches As valdeNia.Batches
        Dim oNewPayments As valdeNia.Payments
        Dim oReportNew As valdeNia.BabelReport

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Only payments with StatusCode 0 are classified; the others keep whatever
                        ' BANK_I_Domestic they already had, and that value still decides which
                        ' batch they land in below.
                        If oPayment.StatusCode = 0 Then
                            Dim sTempSWIF As String = ""
                            Dim sCountry As String
                            ' The lookup is expected to fill sTempSWIF for the debit account
                            ' I_Account. Characters 5 and 6 of a SWIFT/BIC are its country code,
                            ' so an address with SG in that position sends the payment down the
                            ' Singapore branch. An empty or too short address gives an empty or
                            ' partial code and falls through to the final Else.
                            FindAccSWIFTAddr(oPayment.I_Account, oBabelFiles.VB_Profile, oPayment.VB_FilenameOut_ID, sTempSWIF, True, "", "")
                            sCountry = Mid(sTempSWIF, 5, 2)
                            ' Singapore payments stay domestic and are shaped for the OCB channel:
                            ' the SWIFT and country are copied in, the branch type is FEDABA, the
                            ' name is cut to 20 characters and the address lines are cleared.
                            If sCountry = "SG" Then
                                oPayment.BANK_I_Domestic = True
                                oPayment.I_CountryCode = sCountry
                                oPayment.BANK_I_SWIFTCode = sTempSWIF
                                oPayment.BANK_I_BranchType = valdeNia.BabelFiles.BankBranchType.FEDABA
                                ' Any currency other than SGD becomes the marker XXX, so the SGD
                                ' block below and the per-currency summary later see only SGD or
                                ' XXX for Singapore payments.
                                If oPayment.MON_InvoiceCurrency <> "SGD" Then
                                    oPayment.MON_InvoiceCurrency = "XXX"
                                End If

                                If oPayment.MON_InvoiceCurrency = "SGD" Then
                                    oPayment.REF_EndToEnd = Trim(oPayment.REF_Own)
                                    ' The purpose code falls back in two steps: first the file
                                    ' setup's StandardPurposeCode, then SALA if that is empty too.
                                    If EmptyString(oPayment.PurposeCode) Then
                                        'Check if PurposeCode was set in filesetup, and get it
                                        oPayment.PurposeCode = oBabelFiles.VB_Profile.FileSetups(iFilesetup_ID).StandardPurposeCode
                                        If EmptyString(oPayment.PurposeCode) Then
                                            oPayment.PurposeCode = "SALA"
                                        End If
                                    End If
                                    oPayment.BANK_BranchNo = ""
                                    oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.Chips
                                End If
                                oPayment.BANK_AccountCountryCode = "SG"
                                oPayment.BANK_CountryCode = "SG"
                                oPayment.PayType = "S"
                                oPayment.DnBNORTBIPayType = "OCB"
                                oPayment.VoucherType = "OCB"
                                oPayment.E_Name = Left(oPayment.E_Name, 20)
                                oPayment.E_Adr1 = ""
                                oPayment.E_Adr2 = ""
                                oPayment.E_Adr3 = ""

                            ElseIf sCountry = "GB" Then
                                ' GB payments are given PayType S with ACH and marked domestic, so
                                ' they stay in the first batch.
                                oPayment.PayType = "S"
                                oPayment.DnBNORTBIPayType = "ACH"
                                'Do not convert to intl.payment
                                oPayment.BANK_I_Domestic = True
                            ElseIf sCountry = "NO" Then
                                oPayment.PayType = "I"
                                oPayment.DnBNORTBIPayType = "GEN"
                                oPayment.BANK_I_Domestic = False
                            Else
                                ' Any other country, including a failed lookup, is marked
                                ' non-domestic with voucher type TP, and its PayType is left
                                ' unchanged.
                                oPayment.VoucherType = "TP"
                                oPayment.BANK_I_Domestic = False
                            End If
                        End If
                    Next oPayment
                Next
            Next

            ' Merges each file's batches into one, so that the split step starts from a single
            ' batch at Item(1) and the appended copy there becomes Item(2).
            For Each oBabelFile In oBabelFiles
                lPaymentCounter = 0
                iCounter = 0
                'Merge all batches into one batch if more than one batch
                If oBabelFile.Batches.Count > 1 Then
                    ' The merged batch starts as a copy of batch 1, and the payments of batches 2
                    ' and up are appended to it through CopyPaymentObject.
                    oOCBBatch = oBabelFile.Batches.Item(1)
                    oNewBatch = New valdeNia.Batch
                    CopyBatchObject(oOCBBatch, oNewBatch)

                    For i = 2 To oBabelFile.Batches.Count
                        oBatch = oBabelFile.Batches.Item(i)
                        For Each oPayment In oBatch.Payments
                            ' Add payment to first batch, with invoices and freetext
                            oNewPayment = oNewBatch.Payments.Add("")
                            CopyPaymentObject(oPayment, oNewPayment, -1)
                            lPaymentCounter = lPaymentCounter + 1
                            ' lPaymentCounter restarts at 0 for each file, so these indexes count
                            ' only the appended payments, from 1.
                            oNewPayment.Index = lPaymentCounter

                        Next oPayment
                    Next i

                    ' Every old batch is removed, working from the end so the remaining indexes
                    ' stay valid, and the merged batch is then added as the only batch.
                    For i = oBabelFile.Batches.Count To 1 Step -1
                        oBabelFile.Batches.Remove(i)
                    Next i

                    oNewBatch = oBabelFile.Batches.VB_AddWithObject(oNewBatch)
                End If

                iBatchCounter = 0
                ' Batches are renumbered from 1 after the merge.
                For Each oBatch In oBabelFile.Batches
                    iBatchCounter = iBatchCounter + 1
                    oBatch.Index = iBatchCounter
                    oBatch.ReIndexPayments()

                Next
            Next

            For Each oBabelFile In oBabelFiles
                ' Each file must have at least one batch here. A copy of it is appended as
                ' Item(2); then batch 1 keeps only payments with BANK_I_Domestic set, and batch 2
                ' keeps only those without it. Both removal loops run from the last index down,
                ' because Remove shifts the later payments.
                oOCBBatch = oBabelFile.Batches.Item(1)

                oNewBatch = New valdeNia.Batch
                CopyBatchObject(oOCBBatch, oNewBatch)
                oNewBatch = oBabelFile.Batches.VB_AddWithObject(oNewBatch)

                'Move all international payments from group 1 (for OCB) into second batch (for international)
                For i = oBabelFile.Batches.Item(1).Payments.Count To 1 Step -1
                    oPayment = oBabelFile.Batches.Item(1).Payments.Item(i)
                    If Not oPayment.BANK_I_Domestic Then
                        oBabelFile.Batches.Item(1).Payments.Remove(i)
                    End If
                Next i

                'Move all domestic payments from second batch (for international) into group 1 (for OCB)
                For i = oBabelFile.Batches.Item(2).Payments.Count To 1 Step -1
                    oPayment = oBabelFile.Batches.Item(2).Payments.Item(i)
                    If oPayment.BANK_I_Domestic Then
                        oBabelFile.Batches.Item(2).Payments.Remove(i)
                    End If
                Next i

                ' Batches are renumbered and their payments reindexed after the split.
                iBatchCounter = 0
                For Each oBatch In oBabelFile.Batches
                    iBatchCounter = iBatchCounter + 1
                    oBatch.Index = iBatchCounter
                    lFreetextCounter = 0
                    oBatch.ReIndexPayments()
                Next 'oBatch

            Next

            ' A file whose payments were all domestic, or all international, is left with a single
            ' batch after this pass.
            For Each oBabelFile In oBabelFiles
                'Kill all empty batches
                For i = oBabelFile.Batches.Count To 1 Step -1
                    If oBabelFile.Batches.Item(i).Payments.Count = 0 Then
                        oBabelFile.Batches.Remove(i)
                    End If
                Next i
            Next

            ' Added 20.10.2009
            ' due to re-insert of batches on Domestic and International, MON_etc are zeroed
            ' loop through batches and update
            dAmount = 0
            ' Each remaining batch's MON_InvoiceAmount is recomputed as the sum of its payments,
            ' e.g. payments of 100 and 250.5 give 350.5.
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    dAmount = 0
                    For Each oPayment In oBatch.Payments
                        dAmount = dAmount + oPayment.MON_InvoiceAmount
                    Next oPayment
                    oBatch.MON_InvoiceAmount = dAmount
                Next
            Next

            ' Added 20.10.2009
            Dim sCurrentCurrency As String
            Dim bFoundCurrency As Boolean
            sCurrentCurrency = ""
            bFoundCurrency = False
            ' End 20.10.2009

            oNewBabelFiles = New valdeNia.BabelFiles
            ' The summary is a separate BabelFiles that shares the profile. Its one file is copied
            ' from oBabelFile, which here still holds the last file visited by the loops above,
            ' and its batches are replaced with an empty collection.
            oNewBabelFiles.VB_Profile = oBabelFiles.VB_Profile
            oNewBabelFile = CopyBabelFileObject(oBabelFile)
            oNewBabelFiles.VB_AddWithObject(oNewBabelFile)
            oNewBabelFile.Batches = Nothing
            oNewBatches = New valdeNia.Batches
            oNewBabelFile.Batches = oNewBatches
            ' Builds one summary batch per invoice currency across all files. Each batch holds one
            ' payment carrying that currency's total, and its MON_BalanceIN counts the payments
            ' folded in. E.g. SGD 100, XXX 30 and SGD 50 give an SGD batch of 150 with count 2 and
            ' an XXX batch of 30 with count 1.
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Added 20.10.2009
                        sCurrentCurrency = oPayment.MON_InvoiceCurrency
                        bFoundCurrency = False
                        ' Matches on the currency of the summary batch's first and only payment;
                        ' the first batch that matches takes the amount.
                        For Each oNewBatch In oNewBabelFile.Batches
                            ' see if this currency is added
                            If oNewBatch.Payments.Item(1).MON_InvoiceCurrency = sCurrentCurrency Then
                                ' add amount
                                oNewBatch.Payments.Item(1).MON_InvoiceAmount = oNewBatch.Payments.Item(1).MON_InvoiceAmount + oPayment.MON_InvoiceAmount
                                oNewBatch.MON_InvoiceAmount = oNewBatch.Payments.Item(1).MON_InvoiceAmount
                                oNewBatch.MON_BalanceIN = oNewBatch.MON_BalanceIN + 1
                                bFoundCurrency = True
                                Exit For
                            End If
                        Next oNewBatch
                        ' A new currency starts a batch copied from the current source batch, but
                        ' with a fresh Payments collection. It holds only the one copied payment,
                        ' which gets PayCode 601; later payments in that currency change only the
                        ' amount.
                        If Not bFoundCurrency Then
                            ' currency not found, add new batch + payment
                            oNewBatch = New valdeNia.Batch
                            CopyBatchObject(oBatch, oNewBatch)
                            oNewBatch.Payments = Nothing
                            oNewBabelFile.Batches.VB_AddWithObject(oNewBatch)
                            oNewPayments = New valdeNia.Payments
                            oNewBatch.Payments = oNewPayments
                            oNewPayment = oNewBatch.Payments.Add("")
                            CopyPaymentObject(oPayment, oNewPayment, -1)
                            oNewPayment.PayCode = "601" '601 = Konverteringsgebyr
                            oNewBatch.MON_InvoiceAmount = oNewPayment.MON_InvoiceAmount
                            oNewBatch.MON_BalanceIN = 1
                        End If

                    Next oPayment
                Next
            Next

            ' The summary goes to the export-time reports numbered 001 for this file setup.
            ' Nothing acts on the result of RunReports, and the function still returns True.
            oReportNew = New valdeNia.BabelReport
            oReportNew.Special = "SOLVETRO_LONN"
            oReportNew.BabelFiles = oNewBabelFiles
            oReportNew.VB_ReportTime = valdeNia.BabelFiles.ReportTime.ExportTime
            oReportNew.ReportNumber = "001"
            If Not oReportNew.RunReports(iFilesetup_ID) Then
                ' reports not setup in database, quit
            End If


        Catch ex As Exception
            ' The wrapped exception carries the file's FilenameIn and whichever payment the loops
            ' last assigned. The plain form is used only when oBabelFile is Nothing.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)

            End If
        End Try

        Return True

    End Function
    Public Function TreatSplitBatchInDomesticAndInt(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim oTempBatch As valdeNia.Batch
        Dim oTempPayment As valdeNia.Payment
        Dim lNumeric As Integer
        Dim oNewBatch As valdeNia.Batch


        For Each oBabelFile In oBabelFiles

            oTempBatch = oBabelFile.Batches.Item(1)
            oNewBatch = New valdeNia.Batch
            CopyBatchObject(oTempBatch, oNewBatch)
            oNewBatch = oBabelFile.Batches.VB_AddWithObject(oNewBatch)

            'Move all international payments from group 1 (for OCB) into second batch (for international)
            For lNumeric = oBabelFile.Batches.Item(1).Payments.Count To 1 Step -1
                oPayment = oBabelFile.Batches.Item(1).Payments.Item(lNumeric)
                If oPayment.PayType = "I" Then
                    oBabelFile.Batches.Item(1).Payments.Remove(lNumeric)
                End If
            Next lNumeric

            'Move all domestic payments from second batch (for international) into group 1 (for OCB)
            For lNumeric = oBabelFile.Batches.Item(2).Payments.Count To 1 Step -1
                oPayment = oBabelFile.Batches.Item(2).Payments.Item(lNumeric)
                If oPayment.PayType <> "I" Then
                    oBabelFile.Batches.Item(2).Payments.Remove(lNumeric)
                End If
            Next lNumeric

            'Kill all empty batches
            For lNumeric = oBabelFile.Batches.Count To 1 Step -1
                If oBabelFile.Batches.Item(lNumeric).Payments.Count = 0 Then
                    oBabelFile.Batches.Remove(lNumeric)
                End If
            Next lNumeric

        Next
        Return True
    End Function
    ''' <summary>
    ''' Separates mass and salary payments (PayType M or S) from everything else. The appended batch
    ''' gets an empty Payments collection and receives each other payment object, which is then
    ''' removed from batch 1. Unlike the domestic split, empty batches are kept, so a file can end
    ''' with an empty batch 1 or batch 2.
    ''' </summary>
    Public Function TreatSplitBatchInMassAndDomestic(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim oTempBatch As valdeNia.Batch
        Dim oTempPayment As valdeNia.Payment
        Dim lNumeric As Long
        Dim oNewBatch As valdeNia.Batch

        For Each oBabelFile In oBabelFiles

            oTempBatch = oBabelFile.Batches.Item(1)
            oNewBatch = New valdeNia.Batch
            CopyBatchObject(oTempBatch, oNewBatch)
            oNewBatch = oBabelFile.Batches.VB_AddWithObject(oNewBatch)
            ' Batch 2 must start empty, because payments are moved into it one at a time rather
            ' than filtered out of a copy.
            oNewBatch.Payments = Nothing
            oNewBatch.Payments = New valdeNia.Payments

            'Move all payments that are not mass or salary payments from batch 1 into the second batch
            For lNumeric = oBabelFile.Batches.Item(1).Payments.Count To 1 Step -1
                oPayment = oBabelFile.Batches.Item(1).Payments.Item(lNumeric)
                If oPayment.PayType <> "M" And oPayment.PayType <> "S" Then 'Could be PPP, A value
                    ' The payment is added to batch 2 before it is removed from batch 1, while
                    ' Item(lNumeric) still refers to it.
                    oPayment = oBabelFile.Batches.Item(2).Payments.VB_AddWithObject(oBabelFile.Batches.Item(1).Payments.Item(lNumeric))
                    oBabelFile.Batches.Item(1).Payments.Remove(lNumeric)
                End If
            Next lNumeric

            ' Both batches are reindexed after the moves, since payments were removed from batch 1
            ' and added to batch 2.
            oBabelFile.Batches.Item(1).ReIndexPayments()
            oBabelFile.Batches.Item(2).ReIndexPayments()
        Next
        Return True

    End Function
    ''' <summary>
    ''' Prepares Cremul payments for export. For each payment it chooses between the MATCH_Original
    ''' invoices and the others, and drops exported and zero-amount payments. It tags and prefixes
    ''' the rest, gives each remaining payment a batch of its own, and finally recomputes invoice,
    ''' payment, batch and file totals from net invoice amounts.
    ''' </summary>
    Public Function TreatMelveNix_US_Cremul(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        ' Cremul
        ' Keep only the payments not exported before
        Dim oTempBatch As valdeNia.Batch
        Dim oTempPayment As valdeNia.Payment
        Dim lNumeric As Integer
        Dim iNumeric As Integer
        Dim oNewBatch As valdeNia.Batch
        Dim dAmount As Double
        Dim dInvoiceAmount As Double
        Dim dTotalInvoiceAmount As Double
        Dim dTotalPaymentsamount As Double
        Dim iInvoiceCounter As Integer
        Dim bExistsUnExportedPayments As Boolean

        Try

            dTotalInvoiceAmount = 0
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    bExistsUnExportedPayments = True
                    For Each oPayment In oBatch.Payments
                        dInvoiceAmount = 0
                        For lNumeric = oPayment.Invoices.Count To 1 Step -1
                            ' Sums only the invoices that are not MATCH_Original and have an
                            ' InvoiceNo.
                            If Not oPayment.Invoices.Item(lNumeric).MATCH_Original _
                            And Not EmptyString(oPayment.Invoices.Item(lNumeric).InvoiceNo) Then
                                dInvoiceAmount = dInvoiceAmount + oPayment.Invoices.Item(lNumeric).MON_InvoiceAmount
                            End If
                        Next lNumeric
                        ' The comparison is an exact Double comparison. If these invoices add up
                        ' to the payment amount, the MATCH_Original invoices are dropped;
                        ' otherwise the other invoices are dropped and the MATCH_Original ones
                        ' kept. E.g. a 1000 payment with a MATCH_Original 1000 invoice and others
                        ' of 600 and 400 keeps the 600 and 400; with only the 600 it keeps the
                        ' 1000. A zero sum always takes the Else branch.
                        If dInvoiceAmount > 0 And dInvoiceAmount = oPayment.MON_InvoiceAmount Then
                            ' If all not matched invoice makes up this payment's invoiceamount,
                            'then all invoices in this payment should be included
                            For lNumeric = oPayment.Invoices.Count To 1 Step -1
                                If oPayment.Invoices.Item(lNumeric).MATCH_Original Then
                                    dTotalInvoiceAmount = dTotalInvoiceAmount + oPayment.Invoices.Item(lNumeric).MON_InvoiceAmount
                                    oPayment.Invoices.Remove(lNumeric)
                                End If
                            Next lNumeric
                        Else
                            ' remove unmatched invoices, keep all matched
                            For lNumeric = oPayment.Invoices.Count To 1 Step -1
                                If Not oPayment.Invoices.Item(lNumeric).MATCH_Original Then
                                    dTotalInvoiceAmount = dTotalInvoiceAmount + oPayment.Invoices.Item(lNumeric).MON_InvoiceAmount
                                    oPayment.Invoices.Remove(lNumeric)
                                End If
                            Next lNumeric
                        End If
                    Next oPayment
                Next
            Next

            ' Remove the invoices of exported payments
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For lNumeric = oBatch.Payments.Count To 1 Step -1
                        ' Payments are walked from the end because exported ones are removed
                        ' inside this loop.
                        oPayment = oBatch.Payments.Item(lNumeric)
                        bExistsUnExportedPayments = True

                        ' An exported payment loses every invoice. For an unexported one, the flag
                        ' turns False if any invoice lacks an InvoiceNo.
                        For iNumeric = oPayment.Invoices.Count To 1 Step -1
                            If oPayment.Exported Then
                                dTotalInvoiceAmount = dTotalInvoiceAmount + oPayment.Invoices.Item(iNumeric).MON_InvoiceAmount
                                oPayment.Invoices.Remove(iNumeric)
                            Else
                                ' check for unexported payments
                                If EmptyString(oPayment.Invoices.Item(iNumeric).InvoiceNo) Then
                                    ' new 25.11.2009
                                    bExistsUnExportedPayments = False
                                End If
                            End If

                        Next iNumeric

                        ' PayCode 629 goes only to unexported payments that still have invoices,
                        ' all of them with an InvoiceNo; exported payments have no invoices left
                        ' by now.
                        If bExistsUnExportedPayments And oPayment.Invoices.Count > 0 Then
                            oPayment.PayCode = "629"
                        End If
                        'Text=WT-etc, at least for Cremul
                        ' 11.06.2013 - Order according to DnBNORTBIPayType added
                        If oPayment.DnBNORTBIPayType = "MT940" Then
                            ' The name gets a prefix from DnBNORTBIPayType, with MT940 shown as
                            ' WT: type ACH and name Acme give ACH-Acme, and type MT940 gives
                            ' WT-Acme.
                            oPayment.E_Name = "WT-" & oPayment.E_Name
                        Else
                            oPayment.E_Name = oPayment.DnBNORTBIPayType & "-" & oPayment.E_Name
                        End If

                        ' Remove empty payments
                        If oPayment.Exported And lNumeric > 0 Then
                            ' Reached only for exported payments; lNumeric is always at least 1 in
                            ' this loop, so that test never blocks the removal.
                            oBatch.Payments.Remove(lNumeric)
                        End If
                    Next lNumeric

                Next oBatch
            Next

            ' kill all empty payments
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For lNumeric = oBatch.Payments.Count To 1 Step -1
                        ' Any payment whose MON_InvoiceAmount is 0 is dropped, whatever invoices
                        ' it still has.
                        oPayment = oBatch.Payments.Item(lNumeric)
                        If oPayment.MON_InvoiceAmount = 0 Then
                            oBatch.Payments.Remove(lNumeric)
                        End If
                    Next lNumeric
                Next oBatch
            Next

            'Put every payment in a batch of its own and keep all batch fields the same
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    ' A batch with n payments yields n-1 appended copies. Copy k is trimmed to
                    ' payment k and takes that payment's invoice and transferred amounts, and the
                    ' original batch is then trimmed, from the end, down to payment 1. E.g. three
                    ' payments give the original batch with payment 1 plus two new batches holding
                    ' payments 2 and 3. The For bound is read once, before any copy is added.
                    If oBatch.Payments.Count > 1 Then
                        For lNumeric = 2 To oBatch.Payments.Count
                            oTempBatch = oBatch
                            oNewBatch = New valdeNia.Batch
                            CopyBatchObject(oTempBatch, oNewBatch)
                            oNewBatch = oBabelFile.Batches.VB_AddWithObject(oNewBatch)
                            'Kill all except the right one

                            For iNumeric = oNewBatch.Payments.Count To 1 Step -1
                                If iNumeric = lNumeric Then
                                    oNewBatch.MON_InvoiceAmount = oNewBatch.Payments.Item(iNumeric).MON_InvoiceAmount
                                    oNewBatch.MON_TransferredAmount = oNewBatch.Payments.Item(iNumeric).MON_TransferredAmount
                                Else
                                    oNewBatch.Payments.Remove(iNumeric)
                                End If
                            Next iNumeric

                        Next lNumeric

                        'Do the same for the first payment also
                        For iNumeric = oBatch.Payments.Count To 1 Step -1
                            If iNumeric = 1 Then
                                oNewBatch.MON_InvoiceAmount = oNewBatch.Payments.Item(1).MON_InvoiceAmount
                                oNewBatch.MON_TransferredAmount = oNewBatch.Payments.Item(1).MON_TransferredAmount
                            Else
                                oBatch.Payments.Remove(iNumeric)
                            End If
                        Next iNumeric

                    End If
                Next oBatch
            Next

            ' Final totals pass, bottom-up: invoices first, then payments, batches and files.
            dTotalInvoiceAmount = 0
            For Each oBabelFile In oBabelFiles
                dAmount = 0
                For Each oBatch In oBabelFile.Batches


                    dTotalPaymentsamount = 0
                    For Each oPayment In oBatch.Payments
                        dInvoiceAmount = 0
                        iInvoiceCounter = 0
                        For Each oInvoice In oPayment.Invoices
                            iInvoiceCounter = iInvoiceCounter + 1
                            oInvoice.Index = iInvoiceCounter
                            ' The discount is subtracted in place, so invoice amounts are net
                            ' after this pass. E.g. 500 with a discount of 20 and 300 with none
                            ' become 480 and 300, and the payment becomes 780.
                            dInvoiceAmount = dInvoiceAmount + (oInvoice.MON_InvoiceAmount - oInvoice.MON_DiscountAmount)
                            oInvoice.MON_InvoiceAmount = oInvoice.MON_InvoiceAmount - oInvoice.MON_DiscountAmount
                            ' An invoice without freetext gets a single line holding a dash.
                            If oInvoice.Freetexts.Count = 0 Then
                                oFreeText = oInvoice.Freetexts.Add("")
                                oFreeText.Text = "-"
                            End If
                            'Added at CREMUL 26.06.2013
                            oInvoice.MATCH_Original = True
                        Next oInvoice
                        ' Payment amounts are overwritten only when there are invoices and their
                        ' net sum is positive; otherwise the payment's own amount is added to the
                        ' batch total unchanged.
                        If oPayment.Invoices.Count > 0 And dInvoiceAmount > 0 Then
                            oPayment.MON_InvoiceAmount = dInvoiceAmount
                            oPayment.MON_TransferredAmount = dInvoiceAmount
                            dTotalPaymentsamount = dTotalPaymentsamount + oPayment.MON_InvoiceAmount
                        Else
                            dTotalPaymentsamount = dTotalPaymentsamount + oPayment.MON_InvoiceAmount
                        End If
                    Next oPayment
                    ' Batch totals are sums of payment amounts, and file totals are sums of batch
                    ' totals; each is set as both the invoice and the transferred amount.
                    oBatch.MON_InvoiceAmount = dTotalPaymentsamount
                    oBatch.MON_TransferredAmount = dTotalPaymentsamount
                    dAmount = dAmount + oBatch.MON_InvoiceAmount
                Next oBatch
                oBabelFile.MON_InvoiceAmount = dAmount
                oBabelFile.MON_TransferredAmount = dAmount
                dTotalInvoiceAmount = dTotalInvoiceAmount + oBabelFile.MON_InvoiceAmount
            Next oBabelFile

        Catch ex As Exception
            ' As in TreatSOLVETRO_Lonn, the file and payment reported are whichever the loops last
            ' assigned.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)

            End If
        End Try

        Return True

    End Function


End Module
