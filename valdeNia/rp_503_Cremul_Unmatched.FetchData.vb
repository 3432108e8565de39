' Walks a tree of files, batches, payments and invoices and hands the report one invoice per
' FetchData call. It resumes from static cursors that survive between calls. A payment is reported
' only if its match status is below 3. OCR and Autogiro pay codes are also dropped unless
' bIncludeOCR is set, and the selected-items and client-number filters apply too. For each kept
' invoice it fills the report fields: amounts are divided by 100, and invoice details appear only
' for final matches. Once a record exists it sets the break key, stores the record keys in class
' variables for the subreports, looks up the client name and sets visibility and colours.
' bFirstTime must be True before the first call so the cursors start at 1. Option Compare Text
' makes string tests such as sSpecial = "QUANERIA" or Paytype = "I" case-insensitive.
Option Compare Text

Partial Public Class rp_503_Cremul_Unmatched
    Inherits DataDynamics.ActiveReports.ActiveReport

    ''' <summary>
    ''' ActiveReports raises FetchData once per record; setting eArgs.EOF to True ends the data, and
    ''' False asks for the current field values to be printed.
    ''' </summary>
    Private Sub rp_503_Cremul_Unmatched_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles Me.FetchData
        'Contains all handling of printing each line
        'In this procedure we will try to build up the dataobject

        Dim bContinue As Boolean
        ' Static locals keep their values between calls on this report instance. They act as
        ' resume cursors: file index, batch, payment and invoice within the current parent.
        Static iCounter As Long
        Static iLastFileCounter As Long
        Static iBatchCounter As Long
        Static iPayCounter As Long
        Static iInvCounter As Long
        Static iFetchCounter As Long
        ' Set to placeholder values on the first call and again whenever a new file starts.
        Static sLastAccount As String
        Static sLastVoucher As String
        Dim bKeepCurrentPayment As Boolean

        ' Counts every call so that the log lines of one FetchData pass can be matched up.
        nLogCounter += 1

        If bLog Then
            oBabelLog.Heading = "PelnoVik info: "
            oBabelLog.AddLogEvent("Report_503:  I starten av FetchData. Logcounter = " & nLogCounter.ToString, 8)
        End If

        ' Reset lblConcerns to default setting
        lblConcerns.Visible = False

        ' Run through all payments / invoices until we find one
        ' matching the criteria;

        If Not bReportFromDatabase Then
            '-------------------  REPORT ON OBABELFILES ------------------

            If bFirstTime Then
                ' initialize these to prepare for incrementing
                bFirstTime = False
                ' Cursors start at 1 because the collections are read with Item(1) through
                ' Item(Count).
                iCounter = 1
                iBatchCounter = 1
                iPayCounter = 1
                bFirstVoucherFreetext = True
                iInvCounter = 1
                iFetchCounter = 0

                sLastAccount = "xxxx"
                sLastVoucher = "x"

            End If

            iFetchCounter = iFetchCounter + 1


            ' The inner cursors are reset only when their parent advances, so the next call
            ' continues with the next invoice of the same payment. For a payment with 3 invoices,
            ' calls return invoices 1, 2 and 3. On the fourth call iInvCounter is 4, no invoice is
            ' taken, bContinue keeps its False default, and the payment cursor moves on.
            Do While iCounter <= oBabelFiles.Count
                ' oBabelFile is Nothing only before any file has been loaded. iLastFileCounter
                ' lets later calls notice that iCounter has moved to another file and that the
                ' per-file cursors must restart.
                If oBabelFile Is Nothing Then
                    oBabelFile = oBabelFiles.Item(iCounter)
                    iLastFileCounter = iCounter
                Else
                    ' When the outer loop has advanced to a new file, batch, payment and invoice
                    ' cursors restart at 1. The placeholder values are restored before the file
                    ' object is swapped.
                    If iLastFileCounter <> iCounter Then
                        ' new file - reset counters for batch and payments
                        iBatchCounter = 1
                        iPayCounter = 1
                        bFirstVoucherFreetext = True
                        iInvCounter = 1
                        sLastAccount = "xxxx"
                        sLastVoucher = "x"

                        oBabelFile = oBabelFiles.Item(iCounter)
                        iLastFileCounter = iCounter
                    End If
                End If

                ' The batch is fetched again on every call; the payment cursor decides where
                ' scanning resumes inside it.
                Do While iBatchCounter <= oBabelFile.Batches.Count

                    oBatch = oBabelFile.Batches.Item(iBatchCounter)
                    Do While iPayCounter <= oBatch.Payments.Count

                        oPayment = oBatch.Payments.Item(iPayCounter)
                        ' Matchstatus : 0-4
                        bKeepCurrentPayment = False
                        ' The match status runs 0-4; only 0, 1 and 2 are candidates, so payments
                        ' at 3 or 4 never reach the invoice loop.
                        If oPayment.MATCH_Matched < 3 Then
                            'Check if it is OCR payment
                            If bIncludeOCR Then
                                ' Override OCR 
                                bKeepCurrentPayment = True
                            Else
                                ' Without bIncludeOCR, payments whose pay code counts as OCR or
                                ' Autogiro are skipped; every other unmatched payment is kept.
                                If vb_Utils.IsOCR(oPayment.PayCode) Then
                                    bKeepCurrentPayment = False
                                Else
                                    If vb_Utils.IsAutogiro(oPayment.PayCode) Then
                                        bKeepCurrentPayment = False
                                    Else
                                        bKeepCurrentPayment = True
                                    End If
                                End If
                            End If
                        Else
                            bKeepCurrentPayment = False
                        End If

                        ' With bReportOnSelectedItems set, a payment is kept only if it is also
                        ' flagged ToSpecialReport.
                        If bReportOnSelectedItems Then
                            If bKeepCurrentPayment Then
                                If oPayment.ToSpecialReport = False Then
                                    bKeepCurrentPayment = False
                                End If

                            End If
                        End If

                        ' This block only sets True on a payment already kept; the check that can
                        ' drop a payment for the wrong client is the one below.
                        If bKeepCurrentPayment Then
                            If Not vb_Utils.EmptyString(sClientNumber) Then
                                If oPayment.VB_ClientNo = sClientNumber Then
                                    bKeepCurrentPayment = True
                                End If
                            Else
                                bKeepCurrentPayment = True
                            End If
                        End If
                        ' Always Must have correct Client
                        If Not vb_Utils.EmptyString(sClientNumber) Then
                            ' The trimmed VB_ClientNo must equal sClientNumber. This runs whatever
                            ' the earlier flags say, so it can only turn a kept payment off.
                            If Not oPayment.VB_ClientNo.Trim = sClientNumber Then
                                bKeepCurrentPayment = False
                            End If
                        End If

                        If bKeepCurrentPayment Then

                            ' Takes the invoice at iInvCounter, moves the cursor past it and
                            ' leaves with bContinue True, so each call yields exactly one invoice.
                            ' A payment with no invoices yields no rows.
                            Do While iInvCounter <= oPayment.Invoices.Count
                                bContinue = False
                                oInvoice = oPayment.Invoices.Item(iInvCounter)
                                bContinue = True
                                If bContinue Then
                                    iInvCounter = iInvCounter + 1
                                    Exit Do
                                End If
                                iInvCounter = iInvCounter + 1
                            Loop

                        Else
                            bContinue = False
                        End If

                        ' A True bContinue exits all three loops in turn, leaving every cursor
                        ' where the next call must resume. Otherwise the next payment is tried
                        ' with its invoice cursor and free-text flag reset.
                        If bContinue Then
                            Exit Do
                        Else
                            iPayCounter = iPayCounter + 1
                            iInvCounter = 1
                            bFirstVoucherFreetext = True
                        End If
                    Loop
                    If bContinue Then
                        Exit Do
                    Else
                        ' The batch is exhausted: move to the next one and start again at its
                        ' first payment.
                        iBatchCounter = iBatchCounter + 1
                        iPayCounter = 1
                    End If
                Loop
                If bContinue Then
                    Exit Do
                Else
                    ' The file is exhausted: move to the next file with its first batch. The
                    ' payment cursor was already reset when the batch loop ended.
                    iCounter = iCounter + 1
                    iBatchCounter = 1
                End If
            Loop

            If bLog Then
                oBabelLog.Heading = "PelnoVik info: "
                oBabelLog.AddLogEvent("Report_503:  Ferdig med å loope gjennom kolleksjonene. Logcounter = " & nLogCounter.ToString, 8)
            End If

            ' The scan ran past the last file, so there is no further record and the report data
            ' ends here.
            If iCounter > oBabelFiles.Count Then
                eArgs.EOF = True
                iCounter = 0 'Reset counters - in case the user runs view again
                Exit Sub
            Else
                If oBabelFile.VB_ProfileInUse Then
                    ' The grouping key is Company-File-Batch-Payment; for example, company 2, file
                    ' 1, batch 3 and payment 5 give "2-1-3-5". Str puts a leading space before
                    ' positive numbers, so Trim$ is needed. Without a profile the company part is
                    ' always "1".
                    Me.Fields("Grouping").Value = Trim$(Str(oPayment.VB_Profile.Company_ID)) & "-" & Trim$(Str(oBabelFile.Index)) & "-" & Trim$(Str(oBatch.Index)) & "-" & Trim$(Str(oPayment.Index))
                    Me.Fields("Company_ID").Value = oPayment.VB_Profile.Company_ID
                Else
                    Me.Fields("Grouping").Value = "1-" & Trim$(Str(oBabelFile.Index)) & "-" & Trim$(Str(oBatch.Index)) & "-" & Trim$(Str(oPayment.Index))
                    Me.Fields("Company_ID").Value = "1"
                End If

                Me.Fields("Babelfile_ID").Value = oBabelFile.Index
                Me.Fields("Batch_ID").Value = oBatch.Index
                Me.Fields("Payment_ID").Value = oPayment.Index
                Me.Fields("Invoice_ID").Value = oInvoice.Index
                ' Keeps only the last 20 characters of the input file name; shorter names are
                ' shown whole.
                Me.Fields("Filename").Value = Right(oBabelFile.FilenameIn, 20)
                ' Amounts are held in hundredths, so 12550 becomes 125.5. StatementAmount comes
                ' from the batch total, not the payment.
                Me.Fields("StatementAmount").Value = oBatch.MON_InvoiceAmount / 100
                Me.Fields("Client").Value = oPayment.VB_Client
                Me.Fields("DATE_Production").Value = oBabelFile.DATE_Production
                Me.Fields("BatchRef").Value = oBatch.REF_Bank
                Me.Fields("I_Account").Value = oPayment.I_Account
                Me.Fields("MON_InvoiceAmount").Value = oPayment.MON_InvoiceAmount / 100
                Me.Fields("MON_InvoiceCurrency").Value = oPayment.MON_InvoiceCurrency
                ' A transferred amount of zero falls back to the invoice amount and invoice
                ' currency.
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
                ' Charges abroad are the originally paid amount minus the credited amount: 10000
                ' paid and 9850 credited gives (10000 - 9850) / 100 = 1.5. A zero account amount,
                ' or an original amount that is not positive, gives 0.
                If oPayment.MON_AccountAmount = 0 Then
                    Me.Fields("ChargesAbroad").Value = 0
                Else
                    If oPayment.MON_OriginallyPaidAmount > 0 Then
                        Me.Fields("ChargesAbroad").Value = (oPayment.MON_OriginallyPaidAmount - oPayment.MON_AccountAmount) / 100
                    Else
                        Me.Fields("ChargesAbroad").Value = 0
                    End If
                End If

                If bLog Then
                    oBabelLog.Heading = "PelnoVik info: "
                    oBabelLog.AddLogEvent("Report_503:  Ferdig med å sette inn beløp. Logcounter = " & nLogCounter.ToString, 8)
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
                Me.Fields("PMATCH_Matched").Value = oPayment.MATCH_Matched
                Me.Fields("BANK_SWIFTCode").Value = oPayment.BANK_SWIFTCode
                Me.Fields("BANK_BranchNo").Value = oPayment.BANK_BranchNo
                Me.Fields("BANK_BranchType").Value = oPayment.BANK_BranchType
                Me.Fields("VoucherNo").Value = oPayment.VoucherNo
                ' Holds the payment's unique ID; under QUANERIA a prefix is added to it further
                ' down.
                Me.Fields("PelnoVik_ID").Value = oPayment.Unique_PaymentID
                Me.Fields("ExtraD").Value = oPayment.ExtraD1
                Me.Fields("Extra1").Value = oInvoice.Extra1
                Me.Fields("MATCH_UseOriginalAmountInMatching").Value = oPayment.MATCH_UseoriginalAmountInMatching
                Me.Fields("ImportFormat").Value = oPayment.ImportFormat
                Me.Fields("MyField").Value = oInvoice.MyField
                Me.Fields("Unique_ID").Value = oInvoice.Unique_Id
                ' Invoice number, customer number, status and amount are shown only when the
                ' invoice is a final match; otherwise they are empty strings, including
                ' InvoiceAmount.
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
                If bLog Then
                    oBabelLog.Heading = "PelnoVik info: "
                    oBabelLog.AddLogEvent("Report_503:  Før test av MATCH_Final. Logcounter = " & nLogCounter.ToString, 8)
                End If

                ' Labels come from the LRS resource texts. The sBBRET_ label strings replace them
                ' when they hold text, and both labels stay empty for invoices that are not final.
                If oInvoice.MATCH_Final Then
                    Me.Fields("InvoiceLabel").Value = LRS(40051, Nothing, Nothing, Nothing) ' Fakturanr: 
                    If Not vb_Utils.EmptyString(sBBRET_InvoiceNoLabel) Then
                        Me.Fields("InvoiceLabel").Value = sBBRET_InvoiceNoLabel
                    End If
                    Me.Fields("CustomerLabel").Value = LRS(40073, Nothing, Nothing, Nothing) ' Kundenr: 
                    If Not vb_Utils.EmptyString(sBBRET_CustomerNoLabel) Then
                        Me.Fields("CustomerLabel").Value = sBBRET_CustomerNoLabel
                    End If
                Else
                    Me.Fields("InvoiceLabel").Value = ""
                    Me.Fields("CustomerLabel").Value = ""
                End If
                Me.Fields("Matched").Value = oInvoice.MATCH_Matched
                Me.Fields("Final").Value = oInvoice.MATCH_Final
                Me.Fields("HowMatched").Value = oPayment.MATCH_HowMatched

                eArgs.EOF = False
            End If

        End If


        ' Everything below works on the field values set above and runs only when a record was
        ' produced.
        If Not eArgs.EOF Then

            ' Set BreakField
            Select Case iBreakLevel
                ' BreakField is the value the report groups on. Case 1 joins the account number
                ' and the payment date text, so a new group starts when either changes. Case 999
                ' leaves BreakField as it already is.
                Case 0
                    ' No breaklevel
                    Me.Fields("BreakField").Value = ""
                Case 1
                    '  BreakLevel Accountno.
                    Me.Fields("BreakField").Value = Me.Fields("I_Account").Value & Me.Fields("DATE_Payment").Value
                Case 2
                    ' Batch
                    Me.Fields("BreakField").Value = Trim$(Str(Me.Fields("BabelFile_ID").Value)) & "-" & Trim$(Str(Me.Fields("Batch_ID").Value))
                Case 3
                    '  BreakLevel Payment
                    Me.Fields("BreakField").Value = Trim$(Str(Me.Fields("BabelFile_ID").Value)) & "-" & Trim$(Str(Me.Fields("Batch_ID").Value)) & "-" & Trim$(Str(Me.Fields("Payment_ID").Value))
                Case 4
                    ' Break for each I_Account
                    Me.Fields("BreakField").Value = Me.Fields("I_Account").Value
                Case 5
                    ' Break for each Client
                    Me.Fields("BreakField").Value = Me.Fields("Client").Value
                Case 999
                    ' Special
                Case Else
                    ' No breaklevel
                    Me.Fields("BreakField").Value = ""
            End Select

            'Save the current Company, Babelfile, Batch, Payment and Invoice in public variables
            iCompany_ID = CInt(Me.Fields("Company_ID").Value)
            ' These keys are kept in class variables for the subreports. CInt turns the default
            ' company value "1" into 1.
            iBabelfile_ID = CInt(Me.Fields("Babelfile_ID").Value)
            iBatch_ID = CInt(Me.Fields("Batch_ID").Value)
            iPayment_ID = CInt(Me.Fields("Payment_ID").Value)
            iInvoice_ID = CInt(Me.Fields("Invoice_ID").Value)

            If bLog Then
                oBabelLog.Heading = "PelnoVik info: "
                oBabelLog.AddLogEvent("Report_503:  Stored keys for usage in the subreports. Logcounter = " & nLogCounter.ToString, 8)
            End If

            ' A DBNull account is turned into "" before the string assignment.
            If Not IsDBNull(Me.Fields("I_Account").Value) Then
                sI_Account = Me.Fields("I_Account").Value
            Else
                sI_Account = ""
            End If
            ' The client name is looked up only when the account differs from the last looked-up
            ' one and is not empty. For an empty account the previous sClientInfo is shown again.
            If (sI_Account <> sOldI_Account) And (Not vb_Utils.EmptyString(sI_Account)) Then

                sClientInfo = bb_utils.FindClientName(sI_Account, False)
                sOldI_Account = sI_Account

            End If
            txtClientName.Value = sClientInfo


            ' The international header is shown only for PayType "I".
            If Me.Fields("Paytype").Value = "I" Then
                Me.grPaymentInternationalHeader.Visible = True
            Else
                Me.grPaymentInternationalHeader.Visible = False
            End If

            Dim ssDATE_Production As String 'YYYYMMDD must be converted to dateserial, in order to use short dateformat to set date correctly
            ssDATE_Production = Me.Fields("DATE_Production").Value
            ' The YYYYMMDD text is split into year (first 4), month (characters 5-6) and day (last
            ' 2). DateSerial then gives a real date for short-date formatting. The text must hold
            ' eight digits for CInt to succeed.
            Me.txtDATE_Production.Value = DateSerial(CInt(Left$(ssDATE_Production, 4)), CInt(Mid$(ssDATE_Production, 5, 2)), CInt(Right$(ssDATE_Production, 2)))
            Dim sDATE_Value As String
            sDATE_Value = Me.Fields("DATE_Value").Value
            Me.txtDATE_Value.Value = DateSerial(CInt(Left$(sDATE_Value, 4)), CInt(Mid$(sDATE_Value, 5, 2)), CInt(Right$(sDATE_Value, 2)))

            ' For pay code "602" the payer name is replaced by the fixed text "GIROMAIL".
            If Me.Fields("Paycode").Value = "602" Then
                Me.txtE_Name.Value = "GIROMAIL"
            Else
                Me.txtE_Name.Value = Me.Fields("E_Name").Value
            End If

            ' Under QUANERIA the shown ID gets a "KID" prefix for OCR payments and "OSL" for all
            ' others.
            If sSpecial = "QUANERIA" Then
                If vb_Utils.IsOCR(Me.Fields("Paycode").Value) Then
                    Me.Fields("PelnoVik_ID").Value = "KID" & Me.Fields("PelnoVik_ID").Value
                Else
                    Me.Fields("PelnoVik_ID").Value = "OSL" & Me.Fields("PelnoVik_ID").Value
                End If
            End If

            ' txtInvoice is always hidden here, though its colour is still set below.
            Me.txtInvoice.Visible = False

            If sSpecial = "EVDAREL" Then
                ' Only under EVDAREL is Match_ID shown in txtCustomer, and only when it holds
                ' text; in every other case txtCustomer is hidden.
                If Not vb_Utils.EmptyString(Me.Fields("Match_ID").Value) Then
                    Me.txtCustomer.Value = Me.Fields("Match_ID").Value
                    Me.txtCustomer.Visible = True
                Else
                    Me.txtCustomer.Visible = False
                End If
            Else
                Me.txtCustomer.Visible = False
            End If

            ' A non-empty Unique_ID is shown with the prefix "KID: "; otherwise the box is hidden.
            If Not vb_Utils.EmptyString(Me.Fields("Unique_ID").Value) Then
                Me.txtUniqueID.Visible = True
                Me.txtUniqueID.Value = "KID: " & Me.Fields("Unique_ID").Value
            Else
                Me.txtUniqueID.Visible = False
            End If

            ' These three controls are hidden for every record.
            Me.txtInvoiceCurrency.Visible = False
            Me.txtInvoiceAmount.Visible = False
            Me.lblOriginalAMountUsed.Visible = False

            ' Under QUANERIA the receiver header shows when either I_Name or I_Adr1 holds text.
            ' DBNull counts as empty. For all other specials the header is always hidden.
            If sSpecial = "QUANERIA" Then
                If IsDBNull(Me.Fields("I_Name").Value) Then
                    If IsDBNull(Me.Fields("I_Adr1").Value) Then
                        Me.grPaymentReceiverHeader.Visible = False
                    ElseIf vb_Utils.EmptyString(Me.Fields("I_Adr1").Value) Then
                        Me.grPaymentReceiverHeader.Visible = False
                    Else
                        Me.grPaymentReceiverHeader.Visible = True
                    End If
                Else
                    If IsDBNull(Me.Fields("I_Adr1").Value) Then
                        If vb_Utils.EmptyString(Me.Fields("I_Name").Value) Then
                            Me.grPaymentReceiverHeader.Visible = False
                        Else
                            Me.grPaymentReceiverHeader.Visible = True
                        End If
                    Else
                        If vb_Utils.EmptyString(Me.Fields("I_Name").Value) And vb_Utils.EmptyString(Me.Fields("I_Adr1").Value) Then
                            Me.grPaymentReceiverHeader.Visible = False
                        Else
                            Me.grPaymentReceiverHeader.Visible = True
                        End If
                    End If
                End If
            Else
                Me.grPaymentReceiverHeader.Visible = False
            End If

            ' bValid is True when the invoice's Matched field equals False. Such invoices print in
            ' black and the rest in grey.
            If Me.Fields("Matched").Value = False Then
                bValid = True
            Else
                bValid = False
            End If


            If bLog Then
                oBabelLog.Heading = "PelnoVik info: "
                oBabelLog.AddLogEvent("Report_503:  Before setting colors. Logcounter = " & nLogCounter.ToString, 8)
            End If

            ' The same nine controls are coloured in both branches, so each record fully overrides
            ' the colours left by the previous one.
            If bValid Then
                Me.txtInvoice.ForeColor = System.Drawing.Color.Black
                Me.txtCustomer.ForeColor = System.Drawing.Color.Black
                Me.txtUniqueID.ForeColor = System.Drawing.Color.Black
                Me.txtInvoiceCurrency.ForeColor = System.Drawing.Color.Black
                Me.txtInvoiceAmount.ForeColor = System.Drawing.Color.Black
                Me.lblExtra1.ForeColor = System.Drawing.Color.Black
                Me.txtExtra1.ForeColor = System.Drawing.Color.Black
                Me.lblMyField.ForeColor = System.Drawing.Color.Black
                Me.txtMyField.ForeColor = System.Drawing.Color.Black
            Else
                Me.txtInvoice.ForeColor = System.Drawing.Color.Gray
                Me.txtCustomer.ForeColor = System.Drawing.Color.Gray
                Me.txtUniqueID.ForeColor = System.Drawing.Color.Gray
                Me.txtInvoiceCurrency.ForeColor = System.Drawing.Color.Gray
                Me.txtInvoiceAmount.ForeColor = System.Drawing.Color.Gray
                Me.lblExtra1.ForeColor = System.Drawing.Color.Gray
                Me.txtExtra1.ForeColor = System.Drawing.Color.Gray
                Me.lblMyField.ForeColor = System.Drawing.Color.Gray
                Me.txtMyField.ForeColor = System.Drawing.Color.Gray
            End If

        End If

        ' Logged on every call, including calls that found a record and those that only set EOF.
        If bLog Then
            oBabelLog.Heading = "PelnoVik info: "
            oBabelLog.AddLogEvent("Report_503:  End of FetchData. Logcounter = " & nLogCounter.ToString, 8)
        End If

    End Sub


End Class
