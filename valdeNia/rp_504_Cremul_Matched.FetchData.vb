' Feeds the report one detail record per FetchData event, either by walking the in-memory files,
' batches, payments and invoices or, when the report reads from a database, by only formatting the
' fields it already holds. During the walk, class-level counters keep the file, batch, payment and
' invoice position between calls, so each call resumes where the last one stopped and moves the
' invoice position past the invoice it returns. Payments are filtered by match level, pay code,
' selection flag, report number and client number, and every invoice of an accepted payment
' becomes one record. The chosen objects are copied into Me.Fields. The second part then derives
' the break key, dates, invoice and customer texts, header visibility and black or gray text
' colour from those fields. Option Compare Text makes every string comparison here
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Windows.Forms
Partial Public Class rp_504_Cremul_Matched
    Inherits DataDynamics.ActiveReports.ActiveReport

    ' The place FetchData has reached in the collections, kept between its calls.
    Private lBabelFilesCounter, lOldBabelFilesCounter, lBatchCounter, lPaymentCounter, lInvoiceCounter, lInvoiceSumCounter As Long
    ''' <summary>
    ''' Placeholder texts kept with the counters; they are set to "xxxx" and "x" on the first call
    ''' and again whenever the walk moves to a new file.
    ''' </summary>
    Private sOldStatus, sOldMyFreetext As String

    ''' <summary>
    ''' Each call must either fill Me.Fields and leave eArgs.EOF False, which gives one detail
    ''' record, or set EOF True, which ends the report; the report keeps raising this event until it
    ''' sees EOF.
    ''' </summary>
    Private Sub rp_504_Cremul_Matched_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles Me.FetchData

        Dim sDATE_Production, sDATE_value As String
        ' Both start False on every call; bInvoiceOK becomes True only when an invoice is picked,
        ' and it decides whether each enclosing loop is left early or moves on to its next item.
        Dim bPaymentOK, bInvoiceOK As Boolean

        ' In database mode the whole walk is skipped, and only the formatting below runs, on
        ' whatever Me.Fields already holds.
        If Not bReportFromDatabase Then
            ' bFirstTime must be True before the first fetch; it starts all counters at the first
            ' file, batch, payment and invoice, and clearing it keeps later calls from restarting
            ' the walk.
            If bFirstTime Then
                bFirstTime = False
                lBabelFilesCounter = 1
                lBatchCounter = 1
                lPaymentCounter = 1
                bFirstVoucherFreetext = True
                lInvoiceCounter = 1
                lInvoiceSumCounter = 0
                sOldStatus = "xxxx"
                sOldMyFreetext = "x"
            End If
            ' Counts the calls made in walk mode.
            lInvoiceSumCounter = lInvoiceSumCounter + 1

            ' Resumes at the saved file index; the loop ends by falling through only after every
            ' file is exhausted, otherwise it is left with Exit Do once an invoice is found.
            Do While lBabelFilesCounter <= oBabelFiles.Count
                ' oBabelFile is Nothing only before the first record, so the first file is fetched
                ' without resetting the inner counters that the first-time block has already set.
                If oBabelFile Is Nothing Then
                    oBabelFile = oBabelFiles(lBabelFilesCounter)
                    lOldBabelFilesCounter = lBabelFilesCounter
                Else
                    ' The file index has moved since the file object was fetched, so the batch,
                    ' payment and invoice positions restart at 1 and the new file object is
                    ' loaded; without the reload the previous file's batches would be walked
                    ' again.
                    If lOldBabelFilesCounter <> lBabelFilesCounter Then
                        lBatchCounter = 1
                        lPaymentCounter = 1
                        bFirstVoucherFreetext = True
                        lInvoiceCounter = 1
                        sOldStatus = "xxxx"
                        sOldMyFreetext = "x"
                        'Added later - may be destructive, but seems logical to set omg to next babelfile
                        oBabelFile = oBabelFiles(lBabelFilesCounter)
                        lOldBabelFilesCounter = lBabelFilesCounter
                    End If
                End If

                ' The batch object is re-read from lBatchCounter on every call, so resuming inside
                ' a batch needs no saved batch object.
                Do While lBatchCounter <= oBabelFile.Batches.Count
                    oBatch = oBabelFile.Batches(lBatchCounter)

                    ' lPaymentCounter keeps its value when this loop is left with an invoice
                    ' found, so the next call continues with the same payment.
                    Do While lPaymentCounter <= oBatch.Payments.Count


                        'Only once per payment;
                        oPayment = oBatch.Payments.Item(lPaymentCounter)

                        'Added 15.10.2019 - quickboosted
                        bPaymentOK = False
                        ' Acceptance by match level: with this special setting a payment needs
                        ' MATCH_Matched above 2, otherwise above 1, so a payment at level 2 passes
                        ' only in the normal case. When bIncludeOCR is False, payments whose pay
                        ' code vb_Utils counts as OCR or Autogiro are rejected even when matched.
                        If sSpecial = "WELRARIO_EQ" Then
                            If oPayment.MATCH_Matched > 2 Then
                                'OK
                                If bIncludeOCR Then
                                    'OK
                                    bPaymentOK = True
                                Else
                                    If vb_Utils.IsOCR(oPayment.PayCode) Then
                                        'Not OK
                                        bPaymentOK = False
                                    ElseIf vb_Utils.IsAutogiro(oPayment.PayCode) Then
                                        'Not ok 6.10.2020
                                        bPaymentOK = False
                                    Else
                                        'OK
                                        bPaymentOK = True
                                    End If
                                End If
                            Else
                                'Not OK
                                bPaymentOK = False
                            End If
                        Else
                            If oPayment.MATCH_Matched > 1 Then
                                'OK
                                If bIncludeOCR Then
                                    'OK
                                    bPaymentOK = True
                                Else
                                    If vb_Utils.IsOCR(oPayment.PayCode) Then
                                        'Not OK
                                        bPaymentOK = False
                                    ElseIf vb_Utils.IsAutogiro(oPayment.PayCode) Then
                                        'Not ok 6.10.2020
                                        bPaymentOK = False
                                    Else
                                        'OK
                                        bPaymentOK = True
                                    End If
                                End If
                            Else
                                'Not OK
                                bPaymentOK = False
                            End If
                        End If

                        'Chande 15.10.2019
                        If bReportOnSelectedItems And bPaymentOK Then
                            ' In selected-items mode a payment that passed the match test is still
                            ' dropped unless it is flagged ToSpecialReport.
                            If oPayment.ToSpecialReport = False Then
                                bPaymentOK = False
                            End If
                        End If

                        If bPaymentOK = True Then
                            ' added 23.03.2021 - never been OK before
                            If Not EmptyString(sClientNumber) Then
                                If oPayment.VB_ClientNo = sClientNumber Then
                                    bPaymentOK = True
                                End If
                            Else
                                bPaymentOK = True
                            End If
                        End If

                        ' End of change 15.10.2019

                        If bPaymentOK = True Then
                            'XOKNET - 05.09.2012 - Added special for oppdrag report
                            '- On double sided reports there should only be shown records
                            '  that has not been transferred to the customers accounts.
                            If sReportNumber = "508" Then
                                ' For report 508 an accepted payment is kept only if at least one
                                ' of its invoices has MatchType MatchedOnGL with MATCH_Matched and
                                ' MATCH_Final both True; one such invoice is enough, and all of
                                ' that payment's invoices are then output.
                                bPaymentOK = False
                                'Check if we have a posting on a specific invoice and not a posting on a G/L-account
                                For Each oInvoice In oPayment.Invoices
                                    If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                                        If oInvoice.MATCH_Matched Then
                                            If oInvoice.MATCH_Final Then
                                                bPaymentOK = True
                                            End If
                                        End If
                                    End If
                                Next oInvoice
                            End If
                        End If

                        ' Client filter applied last, so it can reject a payment that every
                        ' earlier test accepted: the trimmed VB_ClientNo must equal sClientNumber,
                        ' apart from case.
                        If Not EmptyString(sClientNumber) Then
                            If oPayment.VB_ClientNo.Trim <> sClientNumber Then
                                bPaymentOK = False
                            End If
                        End If

                        If bPaymentOK = True Then
                            ' Takes the invoice at lInvoiceCounter and advances the counter before
                            ' leaving, so the next call picks the following invoice of the same
                            ' payment; every invoice passes, and once the counter is past the
                            ' invoice count the body is skipped and bInvoiceOK stays False.
                            Do While lInvoiceCounter <= oPayment.Invoices.Count
                                bInvoiceOK = False
                                oInvoice = oPayment.Invoices(lInvoiceCounter)
                                bInvoiceOK = True
                                If bInvoiceOK Then
                                    lInvoiceCounter = lInvoiceCounter + 1
                                    Exit Do
                                End If
                            Loop
                        Else
                            'Payment not OK
                            bInvoiceOK = False
                        End If

                        ' No invoice was picked, either because the payment was rejected or
                        ' because its invoices ran out: move to the next payment and restart its
                        ' invoice position and the voucher freetext flag.
                        If bInvoiceOK Then
                            'Then we have found a OK-invoice, go out
                            Exit Do
                        Else
                            lPaymentCounter = lPaymentCounter + 1
                            lInvoiceCounter = 1
                            bFirstVoucherFreetext = True
                        End If

                    Loop

                    ' An invoice was found, so leave with the counters untouched; the next call
                    ' resumes in this batch at the same payment.
                    If bInvoiceOK Then
                        'Do not set lBatchCounter = lBatchCounter + 1 if we should pick a invoice in another batch
                        'Then we have found a OK-invoice in another batch, go out
                        Exit Do
                    Else
                        ' Batch exhausted: go on with the next batch from its first payment.
                        lBatchCounter = lBatchCounter + 1
                        lPaymentCounter = 1
                    End If

                Loop
                ' Same pattern at file level; when a file is exhausted, lBabelFilesCounter moves
                ' on and the check at the top of the outer loop loads that file and resets the
                ' inner counters.
                If bInvoiceOK Then
                    'Then we have found a OK-invoice in another BabelFile, go out
                    Exit Do
                Else
                    'Loop for next BabelFile
                    lBabelFilesCounter = lBabelFilesCounter + 1
                    lBatchCounter = 1
                End If
            Loop 'Loop for lBabelFilesCounter
            'Something is wrong - we are outside the BabelFiles collection
            If lBabelFilesCounter > oBabelFiles.Count Then
                eArgs.EOF = True
                lBabelFilesCounter = 0
                Exit Sub
            End If

            'New 01.07.2008
            If oBabelFile.VB_ProfileInUse Then
                ' Grouping joins the company, file, batch and payment indexes with dashes; Str
                ' puts a leading space before positive numbers, which Trim$ removes, so company 3,
                ' file 1, batch 2 and payment 5 give "3-1-2-5". Without a profile, the company
                ' part and Company_ID are fixed at 1.
                Me.Fields("Grouping").Value = Trim$(Str(oPayment.VB_Profile.Company_ID)) & "-" & Trim$(Str(oBabelFile.Index)) & "-" & Trim$(Str(oBatch.Index)) & "-" & Trim$(Str(oPayment.Index))
                Me.Fields("Company_ID").Value = oPayment.VB_Profile.Company_ID
            Else
                Me.Fields("Grouping").Value = "1" & "-" & Trim$(Str(oBabelFile.Index)) & "-" & Trim$(Str(oBatch.Index)) & "-" & Trim$(Str(oPayment.Index))
                Me.Fields("Company_ID").Value = "1"
            End If

            ' These IDs identify the record and are copied into class-level variables in the
            ' second part.
            Me.Fields("Babelfile_ID").Value = oBabelFile.Index
            Me.Fields("Batch_ID").Value = oBatch.Index
            Me.Fields("Payment_ID").Value = oPayment.Index
            Me.Fields("Invoice_ID").Value = oInvoice.Index

            ' Keeps only the last 20 characters of the input file name, or the whole name if it is
            ' shorter.
            Me.Fields("Filename").Value = VB.Right(oBabelFile.FilenameIn, 20)
            ' Amounts are held in hundredths and divided by 100 for display, so 12345 shows as
            ' 123.45; the same scaling applies to every MON_ amount below.
            Me.Fields("StatementAmount").Value = oBatch.MON_InvoiceAmount / 100

            Me.Fields("Client").Value = oPayment.VB_Client
            Me.Fields("DATE_Production").Value = oBabelFile.DATE_Production
            Me.Fields("BatchRef").Value = oBatch.REF_Bank
            Me.Fields("I_Account").Value = oPayment.I_Account
            Me.Fields("MON_InvoiceAmount").Value = oPayment.MON_InvoiceAmount / 100
            Me.Fields("MON_InvoiceCurrency").Value = oPayment.MON_InvoiceCurrency
            'XOKNET 15.09.2011 (Had wrong values when settlement accounts)
            If oPayment.MON_TransferredAmount = 0 Then
                Me.Fields("MON_TransferredAmount").Value = oPayment.MON_InvoiceAmount / 100
                Me.Fields("MON_TransferCurrency").Value = oPayment.MON_InvoiceCurrency
            Else
                Me.Fields("MON_TransferredAmount").Value = oPayment.MON_TransferredAmount / 100
                Me.Fields("MON_TransferCurrency").Value = oPayment.MON_TransferCurrency
            End If
            Me.Fields("MON_OriginallyPaidAmount").Value = oPayment.MON_OriginallyPaidAmount / 100
            Me.Fields("MON_OriginallyPaidCurrency").Value = oPayment.MON_OriginallyPaidCurrency
            Me.Fields("MON_AccountAmount").Value = oPayment.MON_AccountAmount / 100
            Me.Fields("MON_AccountCurrency").Value = oPayment.MON_AccountCurrency
            Me.Fields("MON_LocalExchRate").Value = oPayment.MON_LocalExchRate
            '14.09.2011
            If oPayment.MON_AccountAmount = 0 Then
                Me.Fields("ChargesAbroad").Value = 0
            Else
                If oPayment.MON_OriginallyPaidAmount > 0 Then
                    Me.Fields("ChargesAbroad").Value = (oPayment.MON_OriginallyPaidAmount - oPayment.MON_AccountAmount) / 100
                Else
                    Me.Fields("ChargesAbroad").Value = 0
                End If
            End If

            Me.Fields("ChargesDomestic").Value = oPayment.MON_ChargesAmount / 100
            Me.Fields("StatusCode").Value = oPayment.StatusCode
            Me.Fields("StatusText").Value = oPayment.StatusText
            Me.Fields("E_Name").Value = oPayment.E_Name
            Me.Fields("E_Adr1").Value = oPayment.E_Adr1
            Me.Fields("E_Adr2").Value = oPayment.E_Adr2
            Me.Fields("E_Adr3").Value = oPayment.E_Adr3
            Me.Fields("E_Zip").Value = oPayment.E_Zip
            Me.Fields("E_City").Value = oPayment.E_City
            Me.Fields("E_Account").Value = oPayment.E_Account
            Me.Fields("E_Name").Value = oPayment.E_Name
            Me.Fields("REF_Bank1").Value = oPayment.REF_Bank1
            Me.Fields("Unique_ID").Value = oInvoice.Unique_Id
            Me.Fields("I_Name").Value = oPayment.I_Name
            Me.Fields("I_Adr1").Value = oPayment.I_Adr1
            Me.Fields("I_Adr2").Value = oPayment.I_Adr2
            Me.Fields("I_Adr3").Value = oPayment.I_Adr3
            Me.Fields("I_Zip").Value = oPayment.I_Zip
            Me.Fields("I_City").Value = oPayment.I_City
            Me.Fields("REF_Bank1").Value = oPayment.REF_Bank1
            Me.Fields("REF_Bank2").Value = oPayment.REF_Bank2
            Me.Fields("REF_Own").Value = oPayment.REF_Own
            Me.Fields("DATE_Value").Value = oPayment.DATE_Value
            Me.Fields("DATE_Payment").Value = oPayment.DATE_Payment
            Me.Fields("PayCode").Value = oPayment.PayCode
            Me.Fields("PayType").Value = oPayment.PayType
            Me.Fields("BANK_SWIFTCode").Value = oPayment.BANK_SWIFTCode
            Me.Fields("BANK_BranchNo").Value = oPayment.BANK_BranchNo
            Me.Fields("BANK_BranchType").Value = oPayment.BANK_BranchType
            Me.Fields("VoucherNo").Value = oPayment.VoucherNo
            Me.Fields("PelnoVik_ID").Value = oPayment.Unique_PaymentID
            Me.Fields("ExtraD").Value = oPayment.ExtraD1

            'XNET 06.02.2012
            Me.Fields("Extra1").Value = oInvoice.Extra1

            'NESTED
            Me.Fields("MATCH_UseOriginalAmountInMatching").Value = oPayment.MATCH_UseoriginalAmountInMatching 'True or false

            Me.Fields("ImportFormat").Value = oPayment.ImportFormat

            'XNET 14.06.2012
            Me.Fields("MyField").Value = oInvoice.MyField

            'New 29.10.2008
            Me.Fields("Unique_ID").Value = oInvoice.Unique_Id

            ' Invoice status, invoice number, customer number and amount are shown only for final
            ' matches; otherwise they are blanked with empty strings, InvoiceAmount included.
            If oInvoice.MATCH_Final Then
                Me.Fields("InvoiceStatusCode").Value = oInvoice.StatusCode
                Me.Fields("InvoiceNumber").Value = oInvoice.InvoiceNo
                Me.Fields("CustomerNumber").Value = oInvoice.CustomerNo
                Me.Fields("InvoiceAmount").Value = oInvoice.MON_InvoiceAmount / 100
            Else
                Me.Fields("InvoiceStatusCode").Value = ""
                Me.Fields("InvoiceNumber").Value = ""
                Me.Fields("CustomerNumber").Value = ""
                Me.Fields("InvoiceAmount").Value = ""
            End If
            Me.Fields("Bank").Value = oBabelFile.BankByCode
            If oInvoice.MATCH_Final Then
                ' Labels come from LRS by default and are replaced by the sBBRET label texts when
                ' those are not empty; non-final invoices get empty labels.
                Me.Fields("InvoiceLabel").Value = LRS(40051, Nothing, Nothing, Nothing)
                If Not EmptyString(sBBRET_InvoiceNoLabel) Then
                    Me.Fields("InvoiceLabel").Value = sBBRET_InvoiceNoLabel
                End If
                Me.Fields("CustomerLabel").Value = LRS(40073, Nothing, Nothing, Nothing)
                If Not EmptyString(sBBRET_CustomerNoLabel) Then
                    Me.Fields("CustomerLabel").Value = sBBRET_CustomerNoLabel
                End If
            Else
                Me.Fields("InvoiceLabel").Value = ""
                Me.Fields("CustomerLabel").Value = ""
            End If
            ' Matched, Final and MATCH_Type drive the colouring, the currency and the invoice and
            ' customer texts chosen in the second part.
            Me.Fields("Matched").Value = oInvoice.MATCH_Matched
            'OBS: Opphopning av match_final på groupfooter
            Me.Fields("Final").Value = oInvoice.MATCH_Final
            Me.Fields("HowMatched").Value = oPayment.MATCH_HowMatched
            Me.Fields("MATCH_Type").Value = oInvoice.MATCH_MatchType
            Me.Fields("MATCH_ID").Value = oInvoice.MATCH_ID
            eArgs.EOF = False


        End If

        ' Runs for database records and walk records alike, and is skipped when the record marks
        ' the end of data.
        If Not eArgs.EOF Then '260119: Added (was not covered earlier)

            ' BreakField is the group key: level 1 joins account and payment date with no
            ' separator, level 2 gives file and batch such as "1-2", level 3 adds the payment as
            ' "1-2-5", level 4 is the account and level 5 the client. Level 999 leaves the
            ' previous value in place, and unknown levels give an empty key.
            Select Case iBreakLevel
                Case 0
                    Me.Fields("BreakField").Value = ""
                Case 1
                    Me.Fields("BreakField").Value = Me.Fields("I_Account").Value & Me.Fields("DATE_Payment").Value
                Case 2
                    Me.Fields("BreakField").Value = Trim$(Str(Me.Fields("BabelFile_ID").Value)) & "-" & Trim$(Str(Me.Fields("Batch_ID").Value))
                Case 3
                    Me.Fields("BreakField").Value = Trim$(Str(Me.Fields("BabelFile_ID").Value)) & "-" & Trim$(Str(Me.Fields("Batch_ID").Value)) & "-" & Trim$(Str(Me.Fields("Payment_ID").Value))
                Case 4
                    Me.Fields("BreakField").Value = Me.Fields("I_Account").Value
                Case 5
                    Me.Fields("BreakField").Value = Me.Fields("Client").Value
                Case 999

                Case Else
                    Me.Fields("BreakField").Value = ""
            End Select

            'New code 24.10.2008
            iCompany_ID = Me.Fields("Company_ID").Value
            ' The record IDs are copied into class-level variables so they stay available after
            ' this call returns.
            iBabelfile_ID = Me.Fields("Babelfile_ID").Value
            iBatch_ID = Me.Fields("Batch_ID").Value
            iPayment_ID = Me.Fields("Payment_ID").Value
            iInvoice_ID = Me.Fields("Invoice_ID").Value

            'Set mark if this record is a new Babelfile, new Batch or new Payment
            If Not IsDBNull(Me.Fields("I_Account").Value) Then
                ' A DBNull account becomes an empty string so the comparisons below work on text.
                sI_Account = Me.Fields("I_Account").Value
            Else
                sI_Account = ""
            End If

            ' FindClientName is called only when the account changes and is not empty; an empty
            ' account keeps the client name found for the last account.
            If Not sI_Account = sOldI_Account And Not EmptyString(sI_Account) Then
                sClientInfo = FindClientName(sI_Account, False)
                sOldI_Account = sI_Account
            End If

            txtClientName.Value = sClientInfo
            ' The international payment header is shown only when PayType is "I".
            If Me.Fields("Paytype").Value = "I" Then
                Me.grPaymentInternationalHeader.Visible = True
            Else
                Me.grPaymentInternationalHeader.Visible = False
            End If

            'Set dates
            sDATE_Production = Me.Fields("DATE_Production").Value
            ' DATE_Production and DATE_Value are expected as eight digits, year first, then month
            ' and day; text that is not numeric in those positions makes CInt throw.
            txtDATE_Production.Value = DateSerial(CInt(VB.Left(sDATE_Production, 4)), CInt(Mid(sDATE_Production, 5, 2)), CInt(VB.Right(sDATE_Production, 2)))
            sDATE_value = Me.Fields("DATE_Value").Value
            txtDATE_Value.Value = DateSerial(CInt(VB.Left(sDATE_value, 4)), CInt(Mid(sDATE_value, 5, 2)), CInt(VB.Right(sDATE_value, 2)))

            '02.10.2004
            'I have some problems with the PelnoVik report you made with a two columns on each report.
            'ONE
            'I have programmed the gyro payment files to be payed to "Payee". When you make a print on
            'the report you do not obey this info. The program print the payer as Payee.
            '<Pay to="GIROMAIL"> Should not be E_Name, but "GIROMAIL"
            If Me.Fields("Paycode").Value = "602" Then
                ' Pay code 602 shows a fixed payee text instead of E_Name; every other code shows
                ' E_Name.
                txtE_Name.Value = "GIROMAIL"
            Else
                txtE_Name.Value = Me.Fields("E_Name").Value
            End If

            'Extra for special - change order in the first part on the rp
            If sSpecial = "QUANERIA" Then
                ' With this special setting, the unique payment ID gets one of two prefixes,
                ' chosen by whether vb_Utils counts the pay code as OCR; the prefix is written
                ' into the field itself, so anything reading PelnoVik_ID afterwards sees it.
                If vb_Utils.IsOCR(Me.Fields("Paycode").Value) Then
                    Me.Fields("PelnoVik_ID").Value = "KID" & Me.Fields("PelnoVik_ID").Value
                Else
                    Me.Fields("PelnoVik_ID").Value = "OSL" & Me.Fields("PelnoVik_ID").Value
                End If
            End If


            'Added 20.02.2020
            If Me.Fields("MATCH_Type").Value = 0 Then
                ' When the label field holds the literal placeholder text, the label is rebuilt as
                ' in the walk: the LRS text, replaced by sBBRET_InvoiceNoLabel when that is set.
                If Me.Fields("InvoiceLabel").Value = "BB_InvoiceLabel" Then
                    txtInvoice.Value = LRS(40051, Nothing, Nothing, Nothing) & " " & Me.Fields("InvoiceNumber").Value
                    If Not EmptyString(sBBRET_InvoiceNoLabel) Then
                        txtInvoice.Value = sBBRET_InvoiceNoLabel & " " & Me.Fields("InvoiceNumber").Value
                    End If
                Else
                    txtInvoice.Value = Me.Fields("InvoiceLabel").Value & " " & Me.Fields("InvoiceNumber").Value
                End If

                'XNET 09.05.2011 - Special code
                If sSpecial = "EVDAREL" Then
                    ' The first special setting shows the bare customer number, and the next one
                    ' shows MATCH_ID and the customer number behind fixed prefixes; all other
                    ' settings use the label logic.
                    txtCustomer.Value = Me.Fields("CustomerNumber").Value
                ElseIf sSpecial = "GARTEVO" Then
                    txtInvoice.Value = "KID/Krav: " & Me.Fields("Match_ID").Value
                    txtCustomer.Value = "Fødselsnr.: " & Me.Fields("CustomerNumber").Value
                Else
                    If Me.Fields("CustomerLabel").Value = "BB_CustomerLabel" Then
                        txtCustomer.Value = LRS(40073, Nothing, Nothing, Nothing) & " " & Me.Fields("CustomerNumber").Value
                        If Not EmptyString(sBBRET_CustomerNoLabel) Then
                            txtCustomer.Value = sBBRET_CustomerNoLabel & " " & Me.Fields("CustomerNumber").Value
                        End If
                    Else
                        txtCustomer.Value = Me.Fields("CustomerLabel").Value & " " & Me.Fields("CustomerNumber").Value
                    End If
                End If
            ElseIf Me.Fields("MATCH_Type").Value = 1 Then
                txtInvoice.Value = ""
                If Me.Fields("CustomerLabel").Value = "BB_CustomerLabel" Then
                    txtCustomer.Value = LRS(40073, Nothing, Nothing, Nothing) & " " & Me.Fields("CustomerNumber").Value
                    If Not EmptyString(sBBRET_CustomerNoLabel) Then
                        txtCustomer.Value = sBBRET_CustomerNoLabel & " " & Me.Fields("CustomerNumber").Value
                    End If
                Else
                    txtCustomer.Value = Me.Fields("CustomerLabel").Value & " " & Me.Fields("CustomerNumber").Value
                End If
            ElseIf Me.Fields("MATCH_Type").Value = 2 Then
                If Me.Fields("InvoiceLabel").Value = "BB_GLLabel" Then
                    txtInvoice.Value = LRS(40013, Nothing, Nothing, Nothing) & " " & Me.Fields("Match_ID").Value
                Else

                    txtInvoice.Value = LRS(40077, Nothing, Nothing, Nothing) & " " & Me.Fields("Match_ID").Value
                End If
                txtCustomer.Text = ""
            ElseIf Me.Fields("MATCH_Type").Value = 3 Then
                ' Appending an empty string lets a missing invoice number test as empty, so no
                ' label is shown without a number.
                If Me.Fields("InvoiceNumber").Value & "" <> "" Then
                    txtInvoice.Value = LRS(40051, Nothing, Nothing, Nothing) & " " & Me.Fields("InvoiceNumber").Value
                Else
                    txtInvoice.Value = ""
                End If
                txtCustomer.Value = LRS(40078, Nothing, Nothing, Nothing) & " " & Me.Fields("CustomerNumber").Value
            Else
                'Added 30.06.2020
                ' Intercompany settlement
                txtInvoice.Value = ""
                txtCustomer.Value = ""
            End If

            '22.05.2007 - Added currency for invoice
            If Me.Fields("Final").Value = "True" Then
                If Me.Fields("MATCH_UseOriginalAmountInMatching").Value = True Then
                    txtInvoiceCurrency.Value = Me.Fields("MON_OriginallyPaidCurrency").Value
                    lblOriginalAMountUsed.Value = LRS(40113, Nothing, Nothing, Nothing)
                    lblOriginalAMountUsed.Visible = True
                Else
                    txtInvoiceCurrency.Value = Me.Fields("MON_InvoiceCurrency").Value
                    lblOriginalAMountUsed.Visible = False
                End If
            Else
                txtInvoiceCurrency.Value = ""
            End If

            'XNET 09.05.2011 - Special code
            If sSpecial = "EVDAREL" Then
                ' Overwrites whatever invoice text the MATCH_Type branch chose, for every match
                ' type.
                txtInvoice.Value = Me.Fields("Match_ID").Value
            End If

            ' The receiver header is shown only with this special setting, and even then it is
            ' hidden when the name and the first address line are both missing or empty.
            If sSpecial = "QUANERIA" Then
                'Special - hide for Gyro and Avtalegiro if nothing can be found in name and address
                If IsDBNull(Me.Fields("I_Name").Value) Then
                    If IsDBNull(Me.Fields("I_Adr1").Value) Then
                        grPaymentReceiverHeader.Visible = False
                    ElseIf EmptyString(Me.Fields("I_Adr1").Value) Then
                        grPaymentReceiverHeader.Visible = False
                    Else
                        grPaymentReceiverHeader.Visible = True
                    End If
                ElseIf IsDBNull(Me.Fields("I_Adr1").Value) Then
                    If EmptyString(Me.Fields("I_Name").Value) Then
                        grPaymentReceiverHeader.Visible = False
                    Else
                        grPaymentReceiverHeader.Visible = True
                    End If
                Else
                    If EmptyString(Me.Fields("I_Name").Value) And EmptyString(Me.Fields("I_Adr1").Value) Then
                        grPaymentReceiverHeader.Visible = False
                    Else
                        grPaymentReceiverHeader.Visible = True
                    End If
                End If
            Else
                grPaymentReceiverHeader.Visible = False
            End If

            ' bValid starts True, so report numbers not listed keep black text; 503 shows matched
            ' invoices in gray, 504 shows unmatched ones in gray, 507 keeps black only for
            ' MATCH_Type 1, and 508 only for MATCH_Type 2.
            bValid = True
            'change color of some lines for manually added invoices
            If sReportNumber = "503" Then   'MANUAL
                If Me.Fields("Matched").Value = False Then 'Show en GrayText all data unless they are matched
                    bValid = True
                Else
                    bValid = False
                End If
                'Do not include unmatched payments
                If Me.Fields("PMATCH_Matched").Value < 2 Then

                    ' For report 503 the whole detail band is hidden when PMATCH_Matched is below
                    ' 2.
                    Detail.Visible = False
                Else
                    Detail.Visible = True
                End If

            ElseIf sReportNumber = "504" Then  'AUTOMATCH
                If Me.Fields("Matched").Value = True Then
                    bValid = True
                Else
                    bValid = False
                End If
            ElseIf sReportNumber = "507" Then 'ManualOCR
                If Me.Fields("MATCH_Type").Value = 1 Then
                    bValid = True
                Else
                    bValid = False
                End If
            ElseIf sReportNumber = "508" Then 'Oppdrag
                If Me.Fields("MATCH_Type").Value = 2 Then
                    bValid = True
                Else
                    bValid = False
                End If
            Else
                'Not specified
            End If

            ' The nine invoice-related controls are always coloured together, black for valid
            ' lines and gray otherwise.
            If bValid Then
                txtInvoice.ForeColor = System.Drawing.Color.Black
                txtCustomer.ForeColor = System.Drawing.Color.Black
                txtUniqueID.ForeColor = System.Drawing.Color.Black
                txtInvoiceCurrency.ForeColor = System.Drawing.Color.Black
                txtInvoiceAmount.ForeColor = System.Drawing.Color.Black

                lblExtra1.ForeColor = System.Drawing.Color.Black
                txtExtra1.ForeColor = System.Drawing.Color.Black
                lblMyField.ForeColor = System.Drawing.Color.Black
                txtMyField.ForeColor = System.Drawing.Color.Black
            Else
                txtInvoice.ForeColor = System.Drawing.Color.Gray
                txtCustomer.ForeColor = System.Drawing.Color.Gray
                txtUniqueID.ForeColor = System.Drawing.Color.Gray
                txtInvoiceCurrency.ForeColor = System.Drawing.Color.Gray
                txtInvoiceAmount.ForeColor = System.Drawing.Color.Gray
                lblExtra1.ForeColor = System.Drawing.Color.Gray
                txtExtra1.ForeColor = System.Drawing.Color.Gray
                lblMyField.ForeColor = System.Drawing.Color.Gray
                txtMyField.ForeColor = System.Drawing.Color.Gray
            End If

        End If 'eArgs.eof = false

    End Sub
End Class
