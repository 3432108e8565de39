' Prepares salary payments for export and reports a per-currency summary of them. The first pass
' sets bank, domestic flag, voucher type, pay type and dates for each status-0 payment, choosing a
' route by the beneficiary bank's country (GB, US, SG or other) and the country in the debit
' account's SWIFT code. The function then merges each file's batches into one and splits it by the
' domestic flag. Empty batches are dropped and batch totals recomputed. Last, a temporary file set
' with one batch and one summed payment per currency is built and handed to the report.
Option Strict Off
Option Explicit On

Imports Scripting
Imports valdeNia

Partial Module TreatZaldeVia

    ''' <summary>
    ''' Works on oBabelFiles in place and returns True once every step has finished. iFilesetup_ID
    ''' indexes VB_Profile.FileSetups, which supplies AddDays for US dates and StandardPurposeCode
    ''' for SG. Any exception is rethrown as a PaymentException.
    ''' </summary>
    Public Function TreatNHSTXML_Lonn(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal iFilesetup_ID As Integer) As Boolean

        Dim sBank As String
        Dim sCountryCode As String
        Dim Counter As Integer
        Dim sOldAccount As String
        Dim sI_Account As String
        Dim oNewBatch, oMyBatch As valdeNia.Batch
        Dim oNewPayment, oMyPayment As valdeNia.Payment
        Dim lPaymentCounter As Long
        Dim iBatchCounter As Integer
        Dim dBatchAmount As Double
        Dim oTLBabelFiles As valdeNia.BabelFiles
        Dim oBabelFileTL As valdeNia.BabelFile
        Dim oBatches As valdeNia.Batches
        Dim oPayments As valdeNia.Payments
        Dim sOldCurrency As String
        Dim bFoundOldCurrency As Boolean
        Dim oNewReport As valdeNia.BabelReport

        Try

            'XNET 16.05.2012 - Added next For
            For Each oBabelFile In oBabelFiles
                ' Pass one sets each payment's routing fields; the merge, split and summary passes
                ' below depend on its BANK_I_Domestic values.
                For Each oBatch In oBabelFile.Batches
                    ' Every batch's I_Branch is blanked, whether or not its payments are touched
                    ' below.
                    oBatch.I_Branch = ""
                    For Each oPayment In oBatch.Payments
                        ' Only payments with StatusCode 0 get new routing fields. Others keep
                        ' their values, but they are still merged, split and summed later.
                        If oPayment.StatusCode = 0 Then

                            ' End-to-end reference is cleared for every routed payment; only the
                            ' SG/SGD branch fills it in again.
                            oPayment.REF_EndToEnd = ""
                            Select Case oPayment.BANK_CountryCode
                                Case "GB"
                                    sBank = ""
                                    ' sBank is reset first so the lookup for this payment's debit
                                    ' account fills it fresh.
                                    FindAccSWIFTAddr(oPayment.I_Account, oBabelFiles.VB_Profile, oPayment.VB_FilenameOut_ID, sBank, True, "", "")
                                    ' Characters 5 and 6 of a BIC are its country code. A BIC with
                                    ' "GB" in those places gives sCountryCode "GB".
                                    sCountryCode = Mid$(sBank, 5, 2)
                                    oPayment.I_CountryCode = sCountryCode
                                    oPayment.BANK_I_SWIFTCode = sBank
                                    oPayment.BANK_I_BranchType = BabelFiles.BankBranchType.SWIFT
                                    ' A payment is domestic only when both the beneficiary bank
                                    ' and the debit account's bank are in GB; otherwise it goes
                                    ' out as a "TP" payment with the domestic flag off.
                                    If sCountryCode = "GB" Then
                                        oPayment.BANK_I_Domestic = True
                                        oPayment.PayType = "D"
                                        ' A non-GBP domestic payment keeps its amount, but its
                                        ' currency is set to the "XXX" marker.
                                        If oPayment.MON_InvoiceCurrency <> "GBP" Then
                                            oPayment.MON_InvoiceCurrency = "XXX"
                                        Else
                                            ' For a non-IBAN account, hyphens are stripped from
                                            ' the sort code, so "12-34-56" becomes "123456". The
                                            ' account survives only with a 6-character sort code
                                            ' and an 8-character account number; otherwise
                                            ' E_Account is emptied.
                                            If Not IsIBANNumber(oPayment.E_Account, True, False, "") Then
                                                oPayment.BANK_BranchNo = Replace(oPayment.BANK_BranchNo, "-", "")
                                                If Len(oPayment.BANK_BranchNo) = 6 Then
                                                    If Len(oPayment.E_Account) = 8 Then
                                                        oPayment.BANK_AccountCountryCode = "GB"
                                                        oPayment.BANK_CountryCode = "GB"
                                                        oPayment.BANK_BranchType = BabelFiles.BankBranchType.SortCode
                                                    Else
                                                        oPayment.E_Account = ""
                                                    End If
                                                Else
                                                    oPayment.E_Account = ""
                                                End If
                                                oPayment.DnBNORTBIPayType = "SAL"
                                            ElseIf Left$(oPayment.E_Account, 2) = "GB" And oPayment.MON_InvoiceCurrency = "GBP" And IsIBANNumber(oPayment.E_Account, True, False, "") Then
                                                oPayment.BANK_BranchNo = Mid$(oPayment.E_Account, 9, 6)
                                                oPayment.BANK_BranchType = BabelFiles.BankBranchType.SortCode
                                                oPayment.E_Account = Right$(oPayment.E_Account, 8)
                                                oPayment.BANK_AccountCountryCode = "GB"
                                                oPayment.BANK_CountryCode = "GB"
                                            End If
                                        End If
                                        ' Domestic GB payments get "TP+" whatever path they took
                                        ' through the account checks above.
                                        oPayment.VoucherType = "TP+"
                                    Else
                                        oPayment.VoucherType = "TP"
                                        oPayment.BANK_I_Domestic = False
                                    End If
                                Case "US"
                                    sBank = ""
                                    ' As in the GB branch, the debit bank's BIC country decides
                                    ' whether this is a domestic US payment.
                                    FindAccSWIFTAddr(oPayment.I_Account, oBabelFiles.VB_Profile, oPayment.VB_FilenameOut_ID, sBank, True, "", "")
                                    sCountryCode = Mid$(sBank, 5, 2)
                                    If sCountryCode = "US" Then
                                        oPayment.BANK_I_Domestic = True
                                        oPayment.I_CountryCode = sCountryCode
                                        oPayment.BANK_I_SWIFTCode = sBank
                                        oPayment.BANK_I_BranchType = BabelFiles.BankBranchType.SWIFT
                                        ' ACH with suffix "PPD" is set only when a beneficiary
                                        ' account exists. The batch Version becomes "PPD" for any
                                        ' domestic US payment.
                                        If Not EmptyString(oPayment.E_Account) Then
                                            oPayment.E_AccountSuffix = "PPD"
                                            oPayment.DnBNORTBIPayType = "ACH"
                                        End If
                                        oBatch.Version = "PPD"
                                        If oPayment.MON_InvoiceCurrency <> "USD" Then
                                            oPayment.MON_InvoiceCurrency = "XXX"
                                        End If
                                        oPayment.PayType = "D"
                                        oPayment.VoucherType = "Nacha"
                                        ' The payment date is moved to a US bank day using the
                                        ' setup's AddDays. If the result sorts before the bank day
                                        ' computed from today, today's bank day is used instead.
                                        ' The comparison is made on the strings from DateToString.
                                        oPayment.DATE_Payment = DateToString(GetBankday(StringToDate(oPayment.DATE_Payment), "US", oBabelFiles.VB_Profile.FileSetups(iFilesetup_ID).AddDays))
                                        If oPayment.DATE_Payment < DateToString(GetBankday(Date.Today, "US", oBabelFiles.VB_Profile.FileSetups(iFilesetup_ID).AddDays)) Then
                                            oPayment.DATE_Payment = DateToString(GetBankday(Date.Today, "US", oBabelFiles.VB_Profile.FileSetups(iFilesetup_ID).AddDays))
                                        End If
                                    Else
                                        oPayment.VoucherType = "TP"
                                        oPayment.BANK_I_Domestic = False
                                    End If
                                Case "SG"
                                    sBank = ""
                                    FindAccSWIFTAddr(oPayment.I_Account, oBabelFiles.VB_Profile, oPayment.VB_FilenameOut_ID, sBank, True, "", "")
                                    sCountryCode = Mid$(sBank, 5, 2)
                                    ' Debit-side SG payments get branch type NoBIC, unlike GB and
                                    ' US, which record SWIFT.
                                    If sCountryCode = "SG" Then
                                        oPayment.BANK_I_Domestic = True
                                        oPayment.I_CountryCode = sCountryCode
                                        oPayment.BANK_I_SWIFTCode = sBank
                                        oPayment.BANK_I_BranchType = BabelFiles.BankBranchType.NoBIC
                                        If oPayment.MON_InvoiceCurrency <> "SGD" Then
                                            oPayment.MON_InvoiceCurrency = "XXX"
                                        End If
                                        ' A local SGD payment takes its end-to-end reference from
                                        ' the trimmed own reference. The purpose code falls back
                                        ' from the payment to the setup's standard code, then to
                                        ' "SALA", and the beneficiary is routed by SWIFT with no
                                        ' branch number.
                                        If oPayment.BANK_CountryCode = "SG" And oPayment.MON_InvoiceCurrency = "SGD" Then
                                            oPayment.REF_EndToEnd = Trim$(oPayment.REF_Own)
                                            If EmptyString(oPayment.PurposeCode) Then
                                                oPayment.PurposeCode = oBabelFiles.VB_Profile.FileSetups(iFilesetup_ID).StandardPurposeCode
                                                If EmptyString(oPayment.PurposeCode) Then
                                                    oPayment.PurposeCode = "SALA"
                                                End If
                                            End If
                                            oPayment.BANK_BranchNo = ""
                                            oPayment.BANK_BranchType = BabelFiles.BankBranchType.SWIFT
                                        End If
                                        ' Every domestic SG payment is sent as pay type "S" with
                                        ' "OCB" codes. This applies even when the currency was
                                        ' changed to "XXX" above.
                                        oPayment.BANK_AccountCountryCode = "SG"
                                        oPayment.BANK_CountryCode = "SG"
                                        oPayment.PayType = "S"
                                        oPayment.DnBNORTBIPayType = "OCB"
                                        oPayment.VoucherType = "OCB"
                                        ' The beneficiary name is cut to its first 20 characters
                                        ' and all address lines are cleared.
                                        oPayment.E_Name = Left$(oPayment.E_Name, 20)
                                        oPayment.E_Adr1 = ""
                                        oPayment.E_Adr2 = ""
                                        oPayment.E_Adr3 = ""
                                    Else
                                        oPayment.VoucherType = "TP"
                                        oPayment.BANK_I_Domestic = False
                                    End If
                                Case Else
                                    oPayment.VoucherType = "TP"
                                    '01.11.2018 - Added next, strange file that had no CountryCode nor HREF to bank
                                    If EmptyString(oPayment.BANK_CountryCode) Then
                                        oPayment.BANK_CountryCode = "NO"
                                    End If
                                    If oPayment.PayType = "S" Then
                                        oPayment.DnBNORTBIPayType = "SAL"
                                    End If

                                    ' This route ends with voucher type "TBI"; the "TP" set a few
                                    ' lines up does not survive.
                                    oPayment.VoucherType = "TBI"
                                    'Added 27.03.2018
                                    FindAccSWIFTAddr(oPayment.I_Account, oBabelFiles.VB_Profile, oPayment.VB_FilenameOut_ID, sBank, True, "", "")
                                    oPayment.BANK_I_SWIFTCode = sBank
                                    sCountryCode = Mid$(sBank, 5, 2)
                                    oPayment.I_CountryCode = sCountryCode
                                    ' The domestic flag is cleared only when the debit bank's
                                    ' country differs from the beneficiary bank's country. When
                                    ' they match, the flag keeps its current value.
                                    Select Case sCountryCode
                                        Case oPayment.BANK_CountryCode
                                        Case Else
                                            oPayment.BANK_I_Domestic = False
                                    End Select
                            End Select
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile
            ' Combine all batches in each file into one batch
            For Each oBabelFile In oBabelFiles
                ' Merge pass: in a file with several batches, a copy of batch 1's header receives
                ' copies of the payments from batches 2 onward. Their indexes run from 1 and are
                ' renumbered by ReIndexPayments below.
                lPaymentCounter = 0
                iBatchCounter = 0
                If oBabelFile.Batches.Count > 1 Then
                    oMyBatch = oBabelFile.Batches(1)
                    oNewBatch = New valdeNia.Batch
                    CopyBatchObject(oMyBatch, oNewBatch)
                    For iBatchCounter = 2 To oBabelFile.Batches.Count
                        oBatch = oBabelFile.Batches(iBatchCounter)
                        For Each oPayment In oBatch.Payments
                            oMyPayment = oPayment
                            oNewPayment = oNewBatch.Payments.Add("")
                            CopyPaymentObject(oMyPayment, oNewPayment, -1)
                            lPaymentCounter = lPaymentCounter + 1
                            oNewPayment.Index = lPaymentCounter
                        Next oPayment
                    Next iBatchCounter

                    ' Remove the original batches, they have been combined into the new batch...
                    For iBatchCounter = oBabelFile.Batches.Count To 1 Step -1
                        ' Removal runs from the last index down, so the positions not yet visited
                        ' stay valid.
                        oBabelFile.Batches.Remove(iBatchCounter)
                    Next iBatchCounter
                    ' The combined batch becomes the file's only batch.
                    oNewBatch = oBabelFile.Batches.VB_AddWithObject(oNewBatch)

                End If
                ' Reindex batches
                iBatchCounter = 0
                ' Batch indexes restart at 1 and each batch renumbers its payments, whether or not
                ' a merge took place.
                For Each oBatch In oBabelFile.Batches
                    iBatchCounter = iBatchCounter + 1
                    oBatch.Index = iBatchCounter
                    oBatch.ReIndexPayments()

                Next oBatch

            Next 'oBabelFile
            ' 13.05.2021 Split domestic and foreign payments into separate batches
            For Each oBabelFile In oBabelFiles
                ' Split pass: a copy of batch 1 is appended as batch 2. Domestic payments are then
                ' removed from batch 2 and foreign payments from batch 1, so each payment stays in
                ' exactly one of them.
                oMyBatch = oBabelFile.Batches(1)
                oNewBatch = New valdeNia.Batch
                CopyBatchObject(oMyBatch, oNewBatch)
                oNewBatch = oBabelFile.Batches.VB_AddWithObject(oNewBatch)
                ' Removal runs backwards so each removal leaves the lower positions unchanged.
                For Counter = oBabelFile.Batches(1).Payments.Count To 1 Step -1
                    oPayment = oBabelFile.Batches(1).Payments(Counter)
                    If oPayment.BANK_I_Domestic = False Then
                        oBabelFile.Batches(1).Payments.Remove(Counter)
                    End If
                Next Counter
                For Counter = oBabelFile.Batches(2).Payments.Count To 1 Step -1
                    oPayment = oBabelFile.Batches(2).Payments(Counter)
                    If oPayment.BANK_I_Domestic = True Then
                        oBabelFile.Batches(2).Payments.Remove(Counter)
                    End If
                Next Counter
                ' Reindex batches
                iBatchCounter = 0
                Dim iPaymentCounter As Integer
                For Each oBatch In oBabelFile.Batches
                    iBatchCounter = iBatchCounter + 1
                    oBatch.Index = iBatchCounter
                    iPaymentCounter = 0
                    oBatch.ReIndexPayments()

                Next oBatch
            Next oBabelFile

            ' Remove empty batches created as a result of previous coding
            For Each oBabelFile In oBabelFiles
                ' The split can leave a batch empty. An all-domestic file, for example, leaves
                ' batch 2 with no payments, and any such batch is removed here.
                For Counter = oBabelFile.Batches.Count To 1 Step -1
                    If oBabelFile.Batches(Counter).Payments.Count = 0 Then
                        oBabelFile.Batches.Remove(Counter)
                    End If
                Next Counter
            Next oBabelFile

            ' Must uppdate Batch.MON_InvoiceAmount
            Dim babelfileCounter As Integer
            Dim batchCounter As Integer
            Dim paymentCounter As Integer
            Dim dAmount As Double
            dAmount = 0
            ' Each batch total is rebuilt as the plain sum of its payments' MON_InvoiceAmount,
            ' because the merge and split changed batch contents.
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    dAmount = 0
                    For Each oPayment In oBatch.Payments
                        dAmount = dAmount + oPayment.MON_InvoiceAmount
                    Next oPayment
                    oBatch.MON_InvoiceAmount = dAmount
                Next oBatch
            Next oBabelFile

            ' 05.03.2020 - Vi må legge opp betalinger pr. valuta, og det må være en betaling pr batch
            ' Alle betalinger i 601 - alle er "like" - og legges under 601
            Dim sOldCurrenies As String
            Dim bFoundOldCurrenies As Boolean
            Dim oTmpBabelFiles As valdeNia.BabelFiles
            Dim oTmpBabelFile As valdeNia.BabelFile
            Dim oTmpBatches As valdeNia.Batches
            Dim oTmpBatch As valdeNia.Batch
            Dim oTmpPayments As valdeNia.Payments
            Dim oTmpPayment As valdeNia.Payment
            Dim oFreetext As valdeNia.Freetext

            ' The summary set shares the profile and holds one file copied from oBabelFile. Its
            ' batches are replaced by an empty collection, to be filled one batch per currency.
            sOldCurrenies = ""
            bFoundOldCurrenies = False
            oTmpBabelFiles = New valdeNia.BabelFiles
            oTmpBabelFiles.VB_Profile = oBabelFiles.VB_Profile
            oTmpBabelFile = CopyBabelFileObject(oBabelFile)
            oTmpBabelFiles.VB_AddWithObject(oTmpBabelFile)

            oTmpBabelFile.Batches = Nothing
            oTmpBatches = New valdeNia.Batches
            oTmpBabelFile.Batches = oTmpBatches

            ' Each payment's amount is added to the single payment of the summary batch with the
            ' same currency, and MON_BalanceIN counts how many payments went in. NOK 100, NOK 50
            ' and SEK 20 give two batches: NOK 150 with count 2, and SEK 20 with count 1.
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        sOldCurrenies = oPayment.MON_InvoiceCurrency
                        bFoundOldCurrenies = False

                        ' Find correct batch
                        For Each oTmpBatch In oTmpBabelFile.Batches

                            ' A summary batch's currency is read from its first payment, since
                            ' each one holds exactly one payment.
                            If oTmpBatch.Payments(1).MON_InvoiceCurrency = sOldCurrenies Then
                                ' Add amount
                                oTmpBatch.Payments(1).MON_InvoiceAmount = oTmpBatch.Payments(1).MON_InvoiceAmount + oPayment.MON_InvoiceAmount
                                ' The batch total is kept equal to its single payment's running
                                ' sum.
                                oTmpBatch.MON_InvoiceAmount = oTmpBatch.Payments(1).MON_InvoiceAmount
                                oTmpBatch.MON_BalanceIN = oTmpBatch.MON_BalanceIN + 1
                                bFoundOldCurrenies = True
                                Exit For
                            End If
                        Next oTmpBatch

                        ' For the first payment of a currency, a new batch is made from the
                        ' current batch's header with a fresh payment collection.
                        If bFoundOldCurrenies = False Then
                            ' ny valuta
                            oTmpBatch = New valdeNia.Batch
                            CopyBatchObject(oBatch, oTmpBatch)
                            oTmpBatch.Payments = Nothing
                            oTmpBabelFile.Batches.VB_AddWithObject(oTmpBatch)

                            oTmpPayments = New valdeNia.Payments
                            oTmpBatch.Payments = oTmpPayments

                            oTmpPayment = oTmpBatch.Payments.Add("")
                            ' The copied payment becomes that currency's running total and is
                            ' given pay code "601", as every summary payment is.
                            CopyPaymentObject(oPayment, oTmpPayment, -1)

                            oTmpPayment.PayCode = "601"
                            oTmpBatch.MON_InvoiceAmount = oTmpPayment.MON_InvoiceAmount
                            ' The count starts at 1 for the payment just copied.
                            oTmpBatch.MON_BalanceIN = 1

                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile

            ' Finally, report
            oNewReport = New valdeNia.BabelReport
            oNewReport.Special = "SOLVETRO_LONN"
            oNewReport.BabelFiles = oTmpBabelFiles
            oNewReport.VB_ReportTime = valdeNia.BabelFiles.ReportTime.NoMerge
            oNewReport.ReportNumber = "001"
            If Not oNewReport.RunReports(iFilesetup_ID) Then
            End If

        Catch ex As Exception

            ' When a file is in scope, the rethrown exception carries the current payment and the
            ' input file name, to locate the failing record.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

        ' This is only reached when no step threw, so a False result never comes out of the
        ' function.
        TreatNHSTXML_Lonn = True

    End Function

End Module
