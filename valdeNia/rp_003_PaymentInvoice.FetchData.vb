' Feeds an ActiveReports payment/invoice report one detail record per FetchData call, then formats
' that record's controls. Without a database source, it walks the in-memory files, their batches,
' their payments and each payment's invoices. The class-level pointers save its place between
' calls, so each call resumes where the last one stopped and returns the next invoice that passes
' the filters. With a database source, the engine has already filled the fields, and this code
' only cleans some text fields. Option Compare Text makes every string comparison here
' case-insensitive, so a PayType of "i" matches "I".
Option Compare Text

Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document

Partial Public Class rp_003_PaymentInvoice
    Inherits DataDynamics.ActiveReports.ActiveReport

    ' The place FetchData has reached in the collections, kept between its calls.
    Private lBabelFilePointer, lOldBabelFilePointer, lBatchPointer, lPaymentPointer, lInvoicePointer, lCounter As Long
    ''' <summary>
    ''' Both are set to fixed starting values on the first call and again whenever the walk moves
    ''' into a new file.
    ''' </summary>
    Private sLastI_Account, sOldREF_Bank1 As String
    ''' <summary>
    ''' A status code counts as an error only when it is numeric and greater than 2, so "02" is not
    ''' an error and "03" is; a non-numeric code never sets these flags. bErrorWithoutInvoice is set
    ''' when an error is found at payment level rather than on an invoice.
    ''' </summary>
    Private bBabelFileHasError, bBatchHasError, bErrorWithoutInvoice As Boolean

    ''' <summary>
    ''' The report engine raises this handler once for each detail record, and setting eArgs.EOF to
    ''' True ends the data. Each call returns at most one invoice, and it leaves the pointers just
    ''' past that invoice for the next call.
    ''' </summary>
    Private Sub rp_003_PaymentInvoice_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles Me.FetchData
        ' Static locals keep their values between calls on this report instance. bLastFile lets
        ' the closing pass at end of data happen only once. bLastAmount stays True until some
        ' record shows an error text.
        Static bLastFile As Boolean = False
        Static bLastAmount As Boolean = True
        Dim sDate_Production As String
        Dim sDate_Value As String
        Dim sDate_Payment As String
        Dim i As Integer
        Dim sLine As String
        Dim sStatusText As String
        Dim bRecordSelected As Boolean
        Dim bShowPayment As Boolean
        Dim bStandardLine As Boolean

        i = 0
        sLine = ""

        ' When the report is not bound to a database, the data comes from the oBabelFiles
        ' collection, and this branch fills every field itself.
        If Not bReportFromDatabase Then

            ' bFirstTime must be True before the first fetch. Clearing it here means the pointers
            ' are reset only once per run, not on every call.
            If bFirstTime Then
                bFirstTime = False
                ' 10.10.2018
                lBabelFilePointer = 1
                lBatchPointer = 1
                lPaymentPointer = 1
                lInvoicePointer = 1
                lCounter = 0
                sLastI_Account = "xxxx"
                sOldREF_Bank1 = "x"
            End If
            ' Counts the FetchData calls made since the pointers were last reset.
            lCounter = lCounter + 1

            ' The three nested loops resume from the saved pointers. When a record is selected,
            ' each level exits without moving its own pointer, so the next call continues inside
            ' the same payment. When a level runs out of items, it advances its parent's pointer
            ' and resets its own pointer to 1.
            Do While lBabelFilePointer <= oBabelFiles.Count
                ' lOldBabelFilePointer records which file is loaded in oBabelFile. The batch,
                ' payment and invoice pointers are reset only when the file pointer has moved past
                ' that file.
                If oBabelFile Is Nothing Then
                    ' first time for each new file
                    oBabelFile = oBabelFiles.Item(lBabelFilePointer)
                    lOldBabelFilePointer = lBabelFilePointer
                Else
                    If lOldBabelFilePointer <> lBabelFilePointer Then
                        ' first time for each new file
                        lBatchPointer = 1 ' 21.02.2019
                        lPaymentPointer = 1
                        lInvoicePointer = 1
                        sLastI_Account = "xxxx"
                        sOldREF_Bank1 = "x"
                        oBabelFile = oBabelFiles.Item(lBabelFilePointer)
                        lOldBabelFilePointer = lBabelFilePointer
                    End If
                End If
                ' Find out if file has errors
                bBabelFileHasError = False
                ' The file's error flag is computed again on every pass, so it always describes
                ' the file that is loaded now.
                If IsNumeric(oBabelFile.StatusCode) Then
                    If CLng(oBabelFile.StatusCode) > 2 Then
                        bBabelFileHasError = True
                    End If
                End If

                ' Pointers are 1-based, so a file with no batches skips this loop and moves
                ' straight to the next file.
                Do While lBatchPointer <= oBabelFile.Batches.Count
                    oBatch = oBabelFile.Batches.Item(lBatchPointer)

                    ' Find out if batch has errors
                    bBatchHasError = False
                    If IsNumeric(oBatch.StatusCode) Then
                        If CLng(oBatch.StatusCode) > 2 Then
                            bBatchHasError = True
                        End If
                    End If

                    ' bShowPayment is decided step by step below, and each filter can only narrow
                    ' the result of the filters before it, except the report-11 check, which can
                    ' turn a payment on.
                    Do While lPaymentPointer <= oBatch.Payments.Count
                        oPayment = oBatch.Payments.Item(lPaymentPointer)
                        bShowPayment = False
                        ' When OCR payments are excluded, any payment whose PayCode passes IsOCR
                        ' is skipped.
                        If bIncludeOCR Then
                            bShowPayment = True
                        Else
                            If IsOCR(oPayment.PayCode) Then
                                bShowPayment = False
                            Else
                                bShowPayment = True
                            End If
                        End If

                        ' Error report; show only payments with errors
                        If sReportNumber = "11" And bShowPayment Then
                            ' 08.10.08 - application of additionalinfo changed.
                            bShowPayment = False
                            ' In report 11 a payment that survives the OCR filter is kept only if
                            ' there is an error, checked in this order: file error, batch error,
                            ' payment error, then any invoice error. The first match decides, and
                            ' later checks are skipped.
                            If bBabelFileHasError Then
                                bShowPayment = True
                            ElseIf bBatchHasError Then
                                bShowPayment = True
                            Else
                                bErrorWithoutInvoice = False 'New 06.10.08
                                ' Check first on Payment-level
                                If IsNumeric(oPayment.StatusCode) Then
                                    ' A numeric payment status above 2 marks the payment as an
                                    ' error. For example, "12" is an error and "01" is not.
                                    If CLng(oPayment.StatusCode) > 2 Then
                                        bShowPayment = True
                                        bErrorWithoutInvoice = True
                                    End If
                                Else
                                    ' Not numeric statuscode
                                    If EmptyString(oPayment.StatusCode) Then
                                        ' No error
                                    ElseIf IsISO20022ReturnFile(oPayment.ImportFormat) Then
                                        ' A non-numeric, non-empty status counts as an error only
                                        ' when the import format is an ISO 20022 return file;
                                        ' other non-numeric codes are ignored.
                                        bShowPayment = True
                                        bErrorWithoutInvoice = True
                                    End If
                                End If
                                ' Invoices are scanned only when no payment-level error was found,
                                ' and the scan stops at the first invoice whose numeric status is
                                ' above 2. This loop reuses oInvoice, but the invoice loop further
                                ' down assigns it again before any field is filled.
                                If Not bShowPayment Then
                                    ' Must go through Invoices
                                    For Each oInvoice In oPayment.Invoices
                                        If IsNumeric(oInvoice.StatusCode) Then
                                            If CLng(oInvoice.StatusCode) > 2 Then
                                                bShowPayment = True
                                                Exit For
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If

                        ' New 02.10.2019
                        If bReportOnSelectedItems And bShowPayment Then
                            ' In selected-items mode, only payments marked "-1" or flagged
                            ' ToSpecialReport stay visible. A payment that an earlier filter
                            ' already hid stays hidden.
                            If oPayment.StatusCode = "-1" Or oPayment.ToSpecialReport Then
                                bShowPayment = True
                            Else
                                bShowPayment = False
                            End If
                        End If
                        ' When printing all items
                        If Not bReportOnSelectedItems Then
                            ' 11.06.2018
                            ' Only skip user-deleted items (#Special statuscode -1#) when printing all lines
                            If oPayment.StatusCode = "-1" Then
                                ' When printing all items, status "-1" is skipped. So "-1" shows
                                ' only on the selected-items report, and not even there for
                                ' EVSAREL_FEIL.
                                bShowPayment = False
                            End If
                        End If

                        ' For this special, "-1" payments are dropped even in selected-items mode,
                        ' so they never print.
                        If sSpecial = "EVSAREL_FEIL" Then
                            If oPayment.StatusCode = "-1" Then
                                ' Don't print if deleted by user
                                bShowPayment = False
                            End If
                        End If

                        ' Added 06.11.2017 for filter on special if client-number is entered
                        If Not EmptyString(sClientNumber) Then
                            ' VB_ClientNo is trimmed before it is compared, and under Option
                            ' Compare Text the comparison ignores case. Any mismatch hides the
                            ' payment.
                            If oPayment.VB_ClientNo.Trim = sClientNumber Then
                                ' Same clientno as in report, continue
                            Else
                                bShowPayment = False
                            End If
                        End If

                        If bShowPayment Then

                            ' Takes only the next invoice and exits at once, so each call yields
                            ' one invoice. A shown payment with no invoices left leaves
                            ' bRecordSelected False, so a payment without invoices never produces
                            ' a row of its own.
                            Do While lInvoicePointer <= oPayment.Invoices.Count
                                oInvoice = oPayment.Invoices.Item(lInvoicePointer)
                                bRecordSelected = True
                                lInvoicePointer = lInvoicePointer + 1

                                Exit Do
                            Loop
                        Else
                            bRecordSelected = False
                        End If

                        ' When no invoice was taken, the walk moves to the next payment, and the
                        ' invoice pointer goes back to 1 for it.
                        If bRecordSelected Then
                            Exit Do
                        Else
                            lPaymentPointer = lPaymentPointer + 1
                            lInvoicePointer = 1
                        End If
                    Loop

                    ' Passes the selection out of the batch loop with the pointers unchanged;
                    ' otherwise the walk moves to the next batch, starting at its first payment.
                    If bRecordSelected Then
                        Exit Do
                    Else
                        lBatchPointer = lBatchPointer + 1
                        lPaymentPointer = 1
                    End If
                Loop

                ' Passes the selection out of the file loop; otherwise the walk moves to the next
                ' file, starting at batch 1.
                If bRecordSelected Then
                    Exit Do
                Else
                    lBabelFilePointer = lBabelFilePointer + 1
                    lBatchPointer = 1
                End If
            Loop

            ' The pointer goes past the file count only when every remaining invoice has been
            ' rejected, so this is the end of the data.
            If lBabelFilePointer > oBabelFiles.Count Then
                eArgs.EOF = True
                lBabelFilePointer = 0
                ' This runs only in report 11, only when the last payment examined was not shown,
                ' when no record has shown an error text yet, and only once per instance. The
                ' pointers are rewound to the start of the last file, and control falls through to
                ' fill the fields from the objects still loaded. The EOF = False below then emits
                ' one closing line, which is formatted further down when bShowPayment is False.
                If sReportNumber = "11" And Not bShowPayment And Not bLastFile And bLastAmount Then
                    ' Last record was an error, make sure this will be printed
                    lBabelFilePointer = oBabelFiles.Count
                    lBatchPointer = 1
                    lPaymentPointer = 1
                    lInvoicePointer = 1
                    bLastFile = True
                    bLastAmount = True
                Else
                    ' Ends the data, leaving EOF True and the report fields unfilled.
                    Exit Sub
                End If
            End If

            ' New logic for grouping
            If oBabelFile.VB_ProfileInUse Then
                ' The grouping key joins company, file, batch and payment indexes with dashes; for
                ' example, company 5, file 1, batch 2 and payment 3 give "5-1-2-3". Str puts a
                ' leading space before positive numbers, and Trim$ removes it.
                Me.Fields("Grouping").Value = Trim$(Str(oPayment.VB_Profile.Company_ID)) & "-" & Trim$(Str(oBabelFile.Index)) & "-" & Trim$(Str(oBatch.Index)) & "-" & Trim$(Str(oPayment.Index))
                Me.Fields("Company_ID").Value = oPayment.VB_Profile.Company_ID
            Else
                ' Without a profile, the company part of the key and Company_ID are both fixed at
                ' "1".
                Me.Fields("Grouping").Value = "1-" & Trim$(Str(oBabelFile.Index)) & "-" & Trim$(Str(oBatch.Index)) & "-" & Trim$(Str(oPayment.Index))
                Me.Fields("Company_ID").Value = "1"
            End If

            Me.Fields("Babelfile_ID").Value = oBabelFile.Index
            Me.Fields("Batch_ID").Value = oBatch.Index
            Me.Fields("Payment_ID").Value = oPayment.Index
            Me.Fields("Invoice_ID").Value = oInvoice.Index
            ' Only the last 20 characters of the input file name are kept; a shorter name is kept
            ' whole.
            Me.Fields("Filename").Value = Microsoft.VisualBasic.Right(oBabelFile.FilenameIn, 20)
            Me.Fields("StatementAmount").Value = oBatch.MON_InvoiceAmount
            Me.Fields("Client").Value = oPayment.VB_Client
            ' At break level 1, the DATE_Production field carries the payment date, so the
            ' production date display further down shows the payment date.
            If iBreakLevel = 1 Then
                'Set break level to payment.date_payment
                Me.Fields("DATE_Production").Value = oPayment.DATE_Payment
            Else
                Me.Fields("DATE_Production").Value = oBabelFile.DATE_Production
            End If
            Me.Fields("BatchRef").Value = oBatch.REF_Bank
            Me.Fields("I_Account").Value = oPayment.I_Account

            ' Amounts are held in hundredths and divided by 100 for display; for example, 12345
            ' becomes 123.45.
            Me.Fields("MON_InvoiceAmount").Value = oPayment.MON_InvoiceAmount / 100
            Me.Fields("MON_InvoiceCurrency").Value = oPayment.MON_InvoiceCurrency
            ' In some cases the ActiveCurrency is Blank, and MON_TransferredAmount is = 0
            ' use invoiceamount then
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
            ' Find value of ChargesAbroad
            If oPayment.MON_AccountAmount = 0 Then
                ' Foreign charges are shown only when the account amount is nonzero and the
                ' originally paid amount is positive; in every other case they show as 0.
                Me.Fields("ChargesAbroad").Value = 0
            Else
                If oPayment.MON_OriginallyPaidAmount > 0 Then
                    Me.Fields("ChargesAbroad").Value = oPayment.MON_ChargesAmountAbroad / 100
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
            Me.Fields("E_CountryCode").Value = oPayment.E_CountryCode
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
            Me.Fields("ExtraD").Value = oPayment.ExtraD1
            Me.Fields("Extra1").Value = oInvoice.Extra1
            Me.Fields("MATCH_UseOriginalAmountInMatching").Value = oPayment.MATCH_UseoriginalAmountInMatching
            Me.Fields("ImportFormat").Value = oPayment.ImportFormat
            Me.Fields("MyField").Value = oInvoice.MyField
            Me.Fields("Unique_ID").Value = oInvoice.Unique_Id
            Me.Fields("InvoiceStatusCode").Value = oInvoice.StatusCode
            Me.Fields("InvoiceNumber").Value = oInvoice.InvoiceNo
            Me.Fields("CustomerNumber").Value = oInvoice.CustomerNo
            Me.Fields("InvoiceAmount").Value = oInvoice.MON_InvoiceAmount / 100
            Me.Fields("Bank").Value = oBabelFile.BankByCode 'New 08.02.2021

            ' Clears EOF so that this record is rendered. This is also the point reached by the
            ' report-11 closing pass, which had set EOF to True above.
            eArgs.EOF = False
        Else
            ' Remove all illegal characters in reports from Telepay
            Me.Fields("REF_Own").Value = RetrieveIllegalCharactersInString(Me.Fields("REF_Own").Value)
            ' In database mode, the fields already hold the engine's values, and each is rewritten
            ' with its cleaned text. This cleaning runs before the shared formatting below, which
            ' works for both sources.
            Me.Fields("REF_Bank1").Value = RetrieveIllegalCharactersInString(Me.Fields("REF_Bank1").Value)
            Me.Fields("REF_Bank2").Value = RetrieveIllegalCharactersInString(Me.Fields("REF_Bank2").Value)
            ' must also check E_Name, E_Adr1, E_Adr2 and E_Adr3 for illegal characters
            Me.Fields("E_Name").Value = RetrieveIllegalCharactersInString(Me.Fields("E_Name").Value)
            Me.Fields("E_Adr1").Value = RetrieveIllegalCharactersInString(Me.Fields("E_Adr1").Value)
            Me.Fields("E_Adr2").Value = RetrieveIllegalCharactersInString(Me.Fields("E_Adr2").Value)
            Me.Fields("E_Adr3").Value = RetrieveIllegalCharactersInString(Me.Fields("E_Adr3").Value)
            ' E_Zip, E_Account and the I_ city and zip fields are not passed through the cleaner.
            Me.Fields("E_City").Value = RetrieveIllegalCharactersInString(Me.Fields("E_City").Value)
            Me.Fields("I_Name").Value = RetrieveIllegalCharactersInString(Me.Fields("I_Name").Value)
            Me.Fields("I_Adr1").Value = RetrieveIllegalCharactersInString(Me.Fields("I_Adr1").Value)
            Me.Fields("I_Adr2").Value = RetrieveIllegalCharactersInString(Me.Fields("I_Adr2").Value)
            Me.Fields("I_Adr3").Value = RetrieveIllegalCharactersInString(Me.Fields("I_Adr3").Value)
        End If

        ' Everything below formats the current record. In database mode, EOF is the value that
        ' came in with eArgs.
        If Not eArgs.EOF Then

            ' BreakField holds the value the report groups on. For example, level 2 with file 1
            ' and batch 3 gives "1-3", and level 3 with payment 4 gives "1-3-4". Level 999 leaves
            ' BreakField as it already is.
            Select Case iBreakLevel
                Case 0
                    Me.Fields("BreakField").Value = ""  'No grouping
                Case 1
                    ' Joins the account and the payment date, so a new group starts when either
                    ' one changes.
                    Me.Fields("BreakField").Value = Me.Fields("I_Account").Value & Me.Fields("DATE_Payment").Value  'AccountNo = 1
                Case 2
                    Me.Fields("BreakField").Value = Trim(Str(Me.Fields("BabelFile_ID").Value)) & "-" & Trim(Str(Me.Fields("Batch_ID").Value))  'Batch  = 2
                Case 3
                    Me.Fields("BreakField").Value = Trim(Str(Me.Fields("BabelFile_ID").Value)) & "-" & Trim(Str(Me.Fields("Batch_ID").Value)) & "-" & Trim(Str(Me.Fields("Payment_ID").Value)) 'Payment= 3
                Case 4
                    Me.Fields("BreakField").Value = Me.Fields("I_Account").Value
                Case 5
                    Me.Fields("BreakField").Value = Me.Fields("Client").Value
                Case 6
                    Me.Fields("BreakField").Value = Me.Fields("BabelFile_ID").Value.ToString
                Case 999

                Case Else
                    Me.Fields("BreakField").Value = ""
            End Select

            If sSpecial = "EVDEMEX_DOUBLE" Then
                iEvdeMexTeller = Me.Fields("EvdeMexTeller").Value
            End If

            ' Copies the current record's IDs into class-level variables so they keep their values
            ' after this call returns.
            iCompany_ID = Me.Fields("Company_ID").Value
            iBabelfile_ID = Me.Fields("Babelfile_ID").Value
            iBatch_ID = Me.Fields("Batch_ID").Value
            iPayment_ID = Me.Fields("Payment_ID").Value
            iInvoice_ID = Me.Fields("Invoice_ID").Value

            ' A DBNull account becomes an empty string, so it never triggers a client-name lookup.
            If Not IsDBNull(Me.Fields("I_Account").Value) Then
                sI_Account = Me.Fields("I_Account").Value
            Else
                sI_Account = ""
            End If

            ' FindClientName is called only when the account changes and is not empty. An empty
            ' account, or a repeat of the same account, reuses the previous sClientInfo, so the
            ' client name from the last lookup carries over.
            If sI_Account <> sOldI_Account And Not EmptyString(sI_Account) Then
                sClientInfo = FindClientName(sI_Account, False)
                sOldI_Account = sI_Account
            End If
            txtClientName.Value = sClientInfo
            ' An empty SWIFT code hides both BIC controls for this record.
            If EmptyString(Me.Fields("BANK_SWIFTCode").Value) Then
                lblBIC.Visible = False
                txtBIC.Visible = False
                i = i + 0.15
            End If

            If EmptyString(Me.Fields("BANK_BranchNo").Value) Then
                lblBANK_Branch.Visible = False
                txtBANK_Branch.Visible = False
                i = i + 0.15
            Else
                lblBANK_Branch.Visible = True
                txtBANK_Branch.Visible = True
                sLine = CStr(Me.Fields("BANK_BranchType").Value)
                ' Branch types 2 to 10 put a scheme label in front of the branch number; for
                ' example, type "3" with "401234" shows "Sort Code: 401234". Types "0", "1" and
                ' any code not listed leave txtBANK_Branch showing whatever value it already
                ' holds.
                Select Case sLine
                    Case "0", "1"
                    Case "2"
                        txtBANK_Branch.Value = "Fedwire: " & Me.Fields("BANK_BranchNo").Value
                    Case "3"
                        txtBANK_Branch.Value = "Sort Code: " & Me.Fields("BANK_BranchNo").Value
                    Case "4"
                        txtBANK_Branch.Value = "Bankleitzahl: " & Me.Fields("BANK_BranchNo").Value
                    Case "5"
                        txtBANK_Branch.Value = "Chips UID No: " & Me.Fields("BANK_BranchNo").Value
                    Case "6"
                        txtBANK_Branch.Value = "ABA: " & Me.Fields("BANK_BranchNo").Value
                    Case "7"
                        txtBANK_Branch.Value = "Bankleitzahl: " & Me.Fields("BANK_BranchNo").Value
                    Case "8"
                        txtBANK_Branch.Value = "MEPS: " & Me.Fields("BANK_BranchNo").Value
                    Case "9"
                        txtBANK_Branch.Value = "Bank-State-Branch : " & Me.Fields("BANK_BranchNo").Value
                    Case "10"
                        txtBANK_Branch.Value = "Transit Code: " & Me.Fields("BANK_BranchNo").Value
                End Select
                sLine = ""
            End If

            ' The voucher controls are hidden for every record.
            lblVoucherNo.Visible = False
            txtVoucherNo.Visible = False

            grPaymentInternationalHeader.Visible = False
            ' The international header shows only for PayType "I" with status "02", and it is
            ' hidden in every other case.
            If Me.Fields("Paytype").Value = "I" Then
                If Me.Fields("Statuscode").Value = "02" Then
                    grPaymentInternationalHeader.Visible = True
                End If
            End If

            ' XNET 18.08.2015.
            ' Write Errortext as Freetext for this type of errors
            If Me.Fields("StatusCode").Value <> "00" And Me.Fields("StatusCode").Value <> "01" And Me.Fields("StatusCode").Value <> "02" Then
                ' Any status other than "00", "01" or "02" shows an error text. For some formats,
                ' the text is built from a status-text lookup chosen by the import format. For the
                ' ISO 20022 formats and the others listed, it is the status code followed by the
                ' file's own StatusText. Showing an error also clears bLastAmount, which stops the
                ' report-11 closing line.
                txtErrorText.Visible = True
                If Me.Fields("ImportFormat").Value = BabelFiles.FileType.Leverantorsbetalningar Then
                    txtErrorText.Value = Me.Fields("StatusCode").Value & " - " & BankgirotStatusTxts(Me.Fields("StatusCode").Value)
                ElseIf Me.Fields("ImportFormat").Value = BabelFiles.FileType.BANSTA Then
                    ' 28.09.2018 New StatusText
                    sStatusText = ""
                    If Not EmptyString(Me.Fields("StatusText").Value) Then
                        ' For BANSTA, a non-empty StatusText is trimmed and put on a new line
                        ' after the looked-up text.
                        sStatusText = vbCrLf & Trim$(Me.Fields("StatusText").Value)
                    End If
                    txtErrorText.Value = Me.Fields("StatusCode").Value & " " & BANSTAStatusTxts(Me.Fields("StatusCode").Value, Me.Fields("Bank").Value) & sStatusText
                ElseIf Me.Fields("ImportFormat").Value = BabelFiles.FileType.Pain002 _
                Or Me.Fields("ImportFormat").Value = BabelFiles.FileType.Pain002_Rejected Then
                    txtErrorText.Value = Me.Fields("StatusCode").Value & " " & Me.Fields("StatusText").Value
                ElseIf Me.Fields("ImportFormat").Value = BabelFiles.FileType.Camt053 _
                Or Me.Fields("ImportFormat").Value = BabelFiles.FileType.Camt053_Outgoing _
                Or Me.Fields("ImportFormat").Value = BabelFiles.FileType.Camt054 _
                Or Me.Fields("ImportFormat").Value = BabelFiles.FileType.Camt054_Outgoing _
                Or Me.Fields("ImportFormat").Value = BabelFiles.FileType.Camt053_Incoming _
                Or Me.Fields("ImportFormat").Value = BabelFiles.FileType.Camt054_Incoming _
                Or Me.Fields("ImportFormat").Value = BabelFiles.FileType.Swedbank_SUS _
                Or Me.Fields("ImportFormat").Value = BabelFiles.FileType.MiderelCorporateFilePayments Then
                    txtErrorText.Value = Me.Fields("StatusCode").Value & " " & Me.Fields("StatusText").Value
                Else
                    txtErrorText.Value = Me.Fields("StatusCode").Value & " - " & TelepayStatusTxts(Me.Fields("StatusCode").Value)
                End If
                bLastAmount = False
            Else
                ' Val turns a non-numeric invoice status into 0, so a status like that never
                ' counts as an error here. An invoice error builds the text but keeps it hidden,
                ' and it still clears bLastAmount.
                If Val(Me.Fields("InvoiceStatusCode").Value) > 2 Then
                    '05.10.2022 - changed to > 2

                    ' New 17.05.2010
                    txtErrorText.Visible = False
                    bLastAmount = False
                    If Me.Fields("ImportFormat").Value = BabelFiles.FileType.Leverantorsbetalningar Then
                        txtErrorText.Value = Me.Fields("InvoiceStatusCode").Value & " - " & BankgirotStatusTxts(Me.Fields("InvoiceStatusCode").Value)
                    Else
                        txtErrorText.Value = Me.Fields("InvoiceStatusCode").Value & " - " & TelepayStatusTxts(Me.Fields("InvoiceStatusCode").Value)
                    End If
                Else
                    txtErrorText.Visible = False
                End If
            End If

            ' In report 11, bShowPayment is False only on the closing pass. That line becomes a
            ' summary if no error text has been shown; otherwise bStandardLine stays False. For a
            ' shown payment, a numeric invoice status above 2 gives a standard line, a numeric
            ' status of 2 or less does not, and a non-numeric status does. Every other report
            ' always uses the standard line.
            If sReportNumber = "11" Then
                If Not bShowPayment Then
                    If bLastAmount Then
                        bStandardLine = False
                        ' The receiver name is replaced by the resource text LRS(40142), and most
                        ' detail controls are hidden, so the line carries only that text and the
                        ' totals still shown.
                        Me.Fields("E_Name").Value = LRS(40142)
                        lblPayI_Account.Visible = False
                        txtPayI_Account.Visible = False
                        lblE_Account.Visible = False
                        txtE_Account.Visible = False
                        lblREF_Bank1.Visible = False
                        txtREF_Bank1.Visible = False
                        lblREF_Bank2.Visible = False
                        txtREF_Bank2.Visible = False

                        lblDATE_Value.Visible = False
                        txtDATE_Value.Visible = False

                        lblREF_Own.Visible = False
                        txtREF_Own.Visible = False
                        txtMON_P_TransferredAmount.Visible = False

                        SubRptFreetext.Visible = False

                        lblBB_Id.Visible = False
                        txtPelnoVik_ID.Visible = False
                        txtE_Adr1.Visible = False
                        txtE_Adr2.Visible = False
                        txtE_Adr3.Visible = False
                        txtE_City.Visible = False
                        txtE_CountryCode.Visible = False
                        txtE_Zip.Visible = False
                        lblBIC.Visible = False
                        txtBIC.Visible = False
                        lblBANK_Branch.Visible = False
                        txtBANK_Branch.Visible = False
                        txtMON_InvoiceCurrency.Visible = False
                        txtMON_P_TransferCurrency.Visible = False
                    End If
                Else
                    '22.02.2011
                    If IsNumeric(Me.Fields("InvoiceStatusCode").Value) Then
                        If CLng(Me.Fields("InvoiceStatusCode").Value) > 2 Then
                            bStandardLine = True
                            bLastAmount = False
                        Else
                            bStandardLine = False
                        End If
                    Else
                        bStandardLine = True
                    End If
                End If
            Else
                bStandardLine = True
            End If

            If bStandardLine Then

                ' Set unique_id
                ' ---------------
                If Not EmptyString(Me.Fields("Unique_ID").Value) Then
                    txtUniqueID.Visible = True
                    sLine = CStr(Me.Fields("ImportFormat").Value)
                    Select Case sLine
                        Case 1, 2, 16, 501
                            'KID
                            txtUniqueID.Value = "KID: " & Me.Fields("Unique_ID").Value
                        Case 23
                            'FIK
                            txtUniqueID.Value = "FIK: " & Me.Fields("Unique_ID").Value
                        Case 4, 33
                            txtUniqueID.Value = "KID: " & Me.Fields("Unique_ID").Value
                        Case Else
                            txtUniqueID.Value = Me.Fields("Unique_ID").Value
                    End Select
                    ' 22.02.2021
                ElseIf Not EmptyString(Me.Fields("InvoiceNumber").Value) Then
                    txtUniqueID.Visible = True
                    ' With no unique ID, the invoice number is shown instead, labelled with the
                    ' resource text LRS(60158).
                    txtUniqueID.Value = LRS(60158) & " " & Me.Fields("InvoiceNumber").Value  ' Show InvoiceNumber instead
                Else
                    txtUniqueID.Visible = False
                End If

            Else
                ' Non-standard lines hide the unique ID, the voucher number and the invoice
                ' amount.
                txtUniqueID.Visible = False
                txtVoucherNo.Visible = False
                txtInvoiceAmount.Visible = False

            End If

            ' Dates are held as yyyymmdd strings and split for DateSerial: the year from the first
            ' four characters, the month from characters 5 and 6, and the day from the last two.
            If iBreakLevel = 1 Then
                sDate_Payment = Me.Fields("DATE_Payment").Value
                txtDATE_Production.Value = DateSerial(Microsoft.VisualBasic.Left(sDate_Payment, 4), Mid(sDate_Payment, 5, 2), Microsoft.VisualBasic.Right(sDate_Payment, 2))
            Else
                sDate_Production = Me.Fields("DATE_Production").Value
                txtDATE_Production.Value = DateSerial(Microsoft.VisualBasic.Left(sDate_Production, 4), Mid(sDate_Production, 5, 2), Microsoft.VisualBasic.Right(sDate_Production, 2))
            End If
            sDate_Value = Me.Fields("DATE_Value").Value
            ' When the value date is exactly "19900101", the payment date is shown in its place.
            If sDate_Value = "19900101" Then ' 21.09.2023
                sDate_Value = Me.Fields("DATE_Payment").Value ' 21.09.2023
            End If
            txtDATE_Value.Value = DateSerial(Microsoft.VisualBasic.Left(sDate_Value, 4), Mid(sDate_Value, 5, 2), Microsoft.VisualBasic.Right(sDate_Value, 2))

            ' PayCode "602" shows the fixed name "GIROMAIL" in place of the receiver name.
            If Me.Fields("Paycode").Value = "602" Then
                txtE_Name.Value = "GIROMAIL"
            Else
                txtE_Name.Value = Me.Fields("E_Name").Value
            End If

            ' Hide fields if ZenmeTro and BANSTA
            If Me.Fields("Bank").Value = BabelFiles.Bank.DnBNOR_INPS And Me.Fields("ImportFormat").Value = BabelFiles.FileType.BANSTA Then
                lblE_Account.Visible = False
                lblI_Account.Visible = False
                lblREF_Bank2.Visible = False
                lblDate_Production.Visible = False
                txtDATE_Production.Visible = False
                lblBIC.Visible = False
                lblBANK_Branch.Visible = False
                lblVoucherNo.Visible = False
                txtE_Name.Visible = False
                txtE_Adr1.Visible = False
                txtE_Adr2.Visible = False
                txtE_Adr3.Visible = False
                txtE_Zip.Visible = False
                txtE_City.Visible = False
                txtE_CountryCode.Visible = False
                txtE_Account.Visible = False
                txtREF_Bank2.Visible = False
                txtBIC.Visible = False
                txtBANK_Branch.Visible = False
                txtVoucherNo.Visible = False
                grPaymentInternationalHeader.Visible = False
                If Me.Fields("Special").Value = "RALNOFEN" Then
                    lblREF_Own.Value = "Kundenr.: "
                    lblDATE_Value.Value = "Produksjonsdato: "
                    lblREF_Bank1.Value = "Batchref.: "
                Else
                    lblDATE_Value.Visible = False
                    txtDATE_Value.Visible = False
                    txtMON_P_TransferredAmount.Visible = False
                    lblREF_Bank1.Visible = False
                    txtREF_Bank1.Visible = False
                End If
            End If
            ' For this special, the unique ID stays hidden even if an earlier step made it
            ' visible.
            If sSpecial = "EVDEMEX_DOUBLE" Then
                txtUniqueID.Visible = False
            End If

            ' PelnoVik_ID is hidden when it is DBNull, empty or "-1". DBNull is tested before the
            ' string checks.
            If IsDBNull(Me.Fields("PelnoVik_ID").Value) Then
                lblBB_Id.Visible = False
                txtPelnoVik_ID.Visible = False
            ElseIf EmptyString(Me.Fields("PelnoVik_ID").Value) Then
                lblBB_Id.Visible = False
                txtPelnoVik_ID.Visible = False
            Else
                ' This branch can only hide the controls; when the ID has a real value, their
                ' visibility is left unchanged.
                If Me.Fields("PelnoVik_ID").Value = "-1" Then
                    lblBB_Id.Visible = False
                    txtPelnoVik_ID.Visible = False
                End If
            End If

            ' For QUANERIA and QUANERIA_AML the receiver header shows when I_Name or I_Adr1 has
            ' text, with DBNull counting as empty. For every other special it stays hidden.
            If sSpecial = "QUANERIA" Or sSpecial = "QUANERIA_AML" Then
                If IsDBNull(Me.Fields("I_Name").Value) Then
                    If IsDBNull(Me.Fields("I_Adr1").Value) Then
                        grPaymentReceiverHeader.Visible = False
                    Else
                        If EmptyString(Me.Fields("I_Adr1").Value) Then
                            grPaymentReceiverHeader.Visible = False
                        Else
                            grPaymentReceiverHeader.Visible = True
                        End If
                    End If
                Else
                    If IsDBNull(Me.Fields("I_Adr1").Value) Then
                        If EmptyString(Me.Fields("I_Name").Value) Then
                            grPaymentReceiverHeader.Visible = False
                        Else
                            grPaymentReceiverHeader.Visible = True
                        End If
                    Else
                        ' Both the name and the first address line must be empty to hide the
                        ' header; text in either one shows it.
                        If EmptyString(Me.Fields("I_Name").Value) And EmptyString(Me.Fields("I_Adr1").Value) Then
                            grPaymentReceiverHeader.Visible = False
                        Else
                            grPaymentReceiverHeader.Visible = True
                        End If
                    End If
                End If
            Else
                grPaymentReceiverHeader.Visible = False
            End If

        End If
    End Sub

End Class
