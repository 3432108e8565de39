' Supplies the report one row per invoice through the ActiveReports FetchData event, either by
' walking the in-memory file, batch, payment and invoice collections or, when the report is bound
' to a database, by only cleaning text fields the data source already filled. In memory mode, four
' index fields act as a cursor that survives between events. Each call resumes at the saved
' position, skips payments that fail the OCR, error-only, selected-item, deleted and client
' filters, copies one invoice and its parents into the report fields and advances the invoice
' index. EOF is set once the files run out. After a row is fetched, the same call derives the
' break field, looks up the client name, formats bank branch, error, reference and date text, and
' sets the visibility of labels and header groups from that row. The indexes are set to 1 only on
' a call where bFirstTime is True, so that flag must be set before the report runs.
Option Compare Text
Option Strict Off
Option Explicit On
Partial Public Class rp_603_AML_Report
    Inherits DataDynamics.ActiveReports.ActiveReport

    ' The place FetchData has reached in the collections, kept between its calls.
    Private lStructLevel1, lStructLevel2, lStructLevel3, lStructLevel4, lLastStructLevel1, lLine As Long
    ''' <summary>
    ''' Reset together with the cursors on the first fetch and on each change of file, so they never
    ''' carry a value over from a previous file.
    ''' </summary>
    Private sOldAccountNo, sOld_REF_Own As String
    ''' <summary>
    ''' Recomputed as the walk reaches each file, batch and payment. A status code that is numeric
    ''' and above 2 marks an error, so "03" sets the flag while "02", an empty code or a non-numeric
    ''' code does not; report 11 uses these flags to decide which payments to include.
    ''' </summary>
    Private bHasErrorsOnBabelFileLevel, bHasErrorsOnBatchLevel, bHasErrorsOnPaymentLevel As Boolean

    ''' <summary>
    ''' Called by ActiveReports once per detail row until EOF is set, and each call returns exactly
    ''' one invoice row, so a payment with three included invoices takes three calls. Fetching the
    ''' row and formatting the controls happen in the same call.
    ''' </summary>
    Private Sub rp_003_PaymentInvoice_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles Me.FetchData
        ' File X= BabelFile
        ' - Batch Y=Batch
        ' -- Payment Z=Invoice (visible payment if SpecialReport -> Payment not )
        ' --- Invoice XX=Details
        Dim dDateProduction As String
        Dim sPayValueDate As String
        Dim i As Integer = 0
        ' Reused twice: first for the bank branch type code, later for the import format when the
        ' reference prefix is chosen.
        Dim sBankBranchType As String = ""

        Dim sTmp As String

        ' Starts False on every call because it is a Boolean local, and turns True only when an
        ' invoice is taken; each loop level tests it to decide whether to stop or to move its own
        ' index on.
        Dim bContinue_Invoice As Boolean
        Dim bIncludePayment As Boolean

        ' Stays False when report 11 meets a non-numeric invoice status, since nothing assigns it
        ' in that case.
        Dim bPrintTransaction As Boolean
        Dim bContinueReceiver As Boolean, bContinueUltimateReceiver As Boolean

        ' In database mode the fields are bound by the data source and only cleaned further down;
        ' everything up to the EOF test works on the in-memory collections.
        If Not bReportFromDatabase Then
            ' The first fetch puts every cursor on the first item; later fetches continue from the
            ' saved indexes instead of restarting.
            If bFirstTime Then
                bFirstTime = False
                lStructLevel1 = 1 ' Index for oBabelFiles.BabelFile
                lStructLevel2 = 1 ' Index for oBabelFiles(lStructLevel1).Batch.Batches
                lStructLevel3 = 1 ' Index for oBabelFiles(lStructLevel1).Batch(lStructLevel2).Payments
                lStructLevel4 = 1 ' Index for oBabelFiles(lStructLevel1).Batch(lStructLevel2).Payments(lStructLevel3).Invoices

                lLine = 0
                sOldAccountNo = "xxxx" 'Set this to make it easier to check
                sOld_REF_Own = "x" 'Taking out unwanted characters in REF_Own...
            End If

            ' Counts fetch calls, one per call, including the final call that ends the report.
            lLine = lLine + 1

            ' New 25.08.05
            ' - If the underlying structure contains a lot of babelfiles, with a lot of payments etc, then it is important that we exit the
            ' For Each loops below as soon as possible, this is done without any problems when the report is printed vi Rpt_...
            ' However, when the reports are printed directly via DataDynamics, then we return the same BabelFile several times, until
            ' the structure is run through. I do not think it is very purposefull :-<, but it is the only way DataDynamics works.
            '  Have therefore implemented Top / Next logic. Top indicates that a new BabelFile is found. If Top=True we can test
            '  If lLine and Unique_ID both are the same as top-time we return the same record. If no Top and lLine = lPayment_ID and
            ' Unique_ID the same - Next !

            Do While lStructLevel1 <= oBabelFiles.Count

                'XNET - 19.05.2016
                'Reset statuscodes per BabelFile, Batch and Payment
                If oBabelFile Is Nothing Then
                    ' On the first pass, take the file at the current index and remember that
                    ' index so a later change of file can be detected.
                    oBabelFile = oBabelFiles.Item(lStructLevel1)
                    lLastStructLevel1 = lStructLevel1
                Else
                    ' A new file index means the lower cursors and the previous-value markers must
                    ' start fresh for this file.
                    If lLastStructLevel1 <> lStructLevel1 Then
                        ' Example: once file 1 is finished, lStructLevel1 becomes 2 while
                        ' lLastStructLevel1 is still 1, so the batch, payment and invoice indexes
                        ' go back to 1 before file 2 is read.
                        lStructLevel2 = 1
                        lStructLevel3 = 1
                        lStructLevel4 = 1
                        sOldAccountNo = "xxxx"
                        sOld_REF_Own = "x"
                        oBabelFile = oBabelFiles.Item(lStructLevel1)
                        lLastStructLevel1 = lStructLevel1
                    End If
                End If
                ' Recomputed on every call, because a call can resume in the middle of a file and
                ' the flag must reflect the file the cursor is in.
                bHasErrorsOnBabelFileLevel = False
                If IsNumeric(oBabelFile.StatusCode) Then
                    If CLng(oBabelFile.StatusCode) > 2 Then
                        bHasErrorsOnBabelFileLevel = True
                    End If
                End If

                ' Resumes at the saved batch index; the batch is reloaded from that index on each
                ' pass, and its error flag is recomputed the same way as the file's.
                Do While lStructLevel2 <= oBabelFile.Batches.Count
                    oBatch = oBabelFile.Batches.Item(lStructLevel2)
                    bHasErrorsOnBatchLevel = False
                    If IsNumeric(oBatch.StatusCode) Then
                        If CLng(oBatch.StatusCode) > 2 Then
                            bHasErrorsOnBatchLevel = True
                        End If
                    End If
                    ' Walks payments from the saved index. Each payment is tested against the
                    ' filters below before any of its invoices is taken.
                    Do While lStructLevel3 <= oBatch.Payments.Count
                        oPayment = oBatch.Payments.Item(lStructLevel3)

                        ' The filters apply in this order: OCR exclusion, the report 11 error
                        ' test, selected items, deleted payments, then the client number. Each
                        ' filter after the first can only turn inclusion off or leave it on.
                        bIncludePayment = False
                        ' OCR payments are dropped unless bIncludeOCR is set; IsOCR decides from
                        ' the pay code.
                        If bIncludeOCR Then
                            bIncludePayment = True
                        Else
                            If IsOCR(oPayment.PayCode) Then
                                bIncludePayment = False
                            Else
                                bIncludePayment = True
                            End If
                        End If
                        ' Report 11 starts from excluded and includes a payment only when an error
                        ' is found at file, batch, payment or invoice level. The checks stop at
                        ' the first level that shows one, so a file error includes every payment
                        ' in that file.
                        If sReportNumber = "11" And bIncludePayment = True Then

                            bIncludePayment = False

                            If bHasErrorsOnBabelFileLevel Then
                                bIncludePayment = True
                                '- The last babelfile has errors. Print everything in this file and exit
                            ElseIf bHasErrorsOnBatchLevel Then
                                bIncludePayment = True
                                '- The last Batch has errors. Print everything in this file and exit
                            Else
                                ' Check payment level
                                bHasErrorsOnPaymentLevel = False
                                ' A numeric payment status above 2 is an error. A non-numeric but
                                ' non-empty status counts as an error only when the import format
                                ' is an ISO 20022 return file.
                                If IsNumeric(oPayment.StatusCode) Then
                                    If CLng(oPayment.StatusCode) > 2 Then
                                        bIncludePayment = True
                                        bHasErrorsOnPaymentLevel = True
                                    End If
                                ElseIf Not EmptyString(oPayment.StatusCode) Then
                                    If IsISO20022ReturnFile(oPayment.ImportFormat) Then
                                        bIncludePayment = True
                                        bHasErrorsOnPaymentLevel = True
                                    End If
                                End If
                                ' Invoice statuses are checked only when the payment itself showed
                                ' no error, and the first status above 2 is enough. For example,
                                ' statuses "00" then "05" include the payment on the second
                                ' invoice.
                                If bIncludePayment = False Then
                                    For Each oInvoice In oPayment.Invoices
                                        If IsNumeric(oInvoice.StatusCode) Then
                                            If CLng(oInvoice.StatusCode) > 2 Then
                                                bIncludePayment = True
                                                '- One of the invoices for the last bImportant in last payment has errors. Print everything
                                                Exit For
                                            End If
                                        End If
                                    Next oInvoice
                                End If
                            End If
                        End If

                        ' With selected-item reporting, only payments with status "-1" or flagged
                        ' ToSpecialReport stay in, and only if the earlier filters already kept
                        ' them.
                        If bReportOnSelectedItems And bIncludePayment Then
                            If oPayment.StatusCode = "-1" Or oPayment.ToSpecialReport = True Then
                                bIncludePayment = True
                            Else
                                bIncludePayment = False
                            End If
                        End If

                        ' Without selected-item reporting, payments with status "-1" are left out.
                        If bReportOnSelectedItems = False Then
                            ' 29.06.2010 - return deleted payments
                            If oPayment.StatusCode = "-1" Then
                                bIncludePayment = False
                            End If
                        End If

                        ' 27.06.2011
                        If bIncludePayment Then
                            ' An empty sClientNumber means there is no client filter; otherwise
                            ' the payment's VB_ClientNo must equal it.
                            If Not EmptyString(sClientNumber) Then
                                If oPayment.VB_ClientNo = sClientNumber Then
                                    bIncludePayment = True
                                Else
                                    bIncludePayment = False
                                End If
                            Else
                                bIncludePayment = True
                            End If
                        End If

                        If bIncludePayment Then

                            ' Not a real loop: it takes at most one invoice, advances the invoice
                            ' index for the next call and leaves. When the index is past the last
                            ' invoice, the body is skipped and the walk moves to the next payment.
                            ' Example: two invoices give rows with index 1 and 2; the third call
                            ' finds index 3 and moves on, so a payment with no invoices gives no
                            ' row.
                            Do While lStructLevel4 <= oPayment.Invoices.Count
                                oInvoice = oPayment.Invoices.Item(lStructLevel4)
                                bContinue_Invoice = True

                                lStructLevel4 = lStructLevel4 + 1

                                Exit Do
                            Loop
                        Else
                            bContinue_Invoice = False
                        End If
                        ' When an invoice was taken, leave this level with the cursors intact so
                        ' the next call resumes here. Otherwise move to the next payment and
                        ' restart its invoice index at 1.
                        If bContinue_Invoice Then
                            Exit Do
                        Else
                            lStructLevel3 = lStructLevel3 + 1
                            lStructLevel4 = 1
                        End If
                    Loop
                    ' The same exit-or-advance step at batch level, restarting the payment index
                    ' for the next batch.
                    If bContinue_Invoice Then
                        Exit Do
                    Else
                        lStructLevel2 = lStructLevel2 + 1
                        lStructLevel3 = 1
                    End If
                Loop
                ' The same step at file level; advancing lStructLevel1 here is what the
                ' file-change test at the top picks up on the next pass.
                If bContinue_Invoice Then
                    Exit Do
                Else
                    lStructLevel1 = lStructLevel1 + 1
                    lStructLevel2 = 1
                End If
            Loop


            ' Reached past the last file only when no remaining payment yielded an invoice. The
            ' report then ends without filling any fields for this call.
            If lStructLevel1 > oBabelFiles.Count Then
                eArgs.EOF = True
                lStructLevel1 = 0
                Exit Sub
            End If

            ' The grouping key is company, file, batch and payment index joined by hyphens, and
            ' Trim$ removes the leading space Str gives positive numbers. Company 5, file 1, batch
            ' 2, payment 7 gives "5-1-2-7"; without a profile the company part is fixed at 1.
            If oBabelFile.VB_ProfileInUse Then
                Me.Fields.Item("Grouping").Value = Trim$(Str(oPayment.VB_Profile.Company_ID)) & "-" & Trim$(Str(oBabelFile.Index)) & "-" & Trim$(Str(oBatch.Index)) & "-" & Trim$(Str(oPayment.Index))
                Me.Fields.Item("Company_ID").Value = oPayment.VB_Profile.Company_ID
            Else
                Me.Fields.Item("Grouping").Value = "1-" & Trim$(Str(oBabelFile.Index)) & "-" & Trim$(Str(oBatch.Index)) & "-" & Trim$(Str(oPayment.Index))
                Me.Fields.Item("Company_ID").Value = "1"
            End If
            ' These four indexes identify the row and are copied again into class fields after the
            ' break field is set.
            Me.Fields.Item("Babelfile_ID").Value = oBabelFile.Index
            Me.Fields.Item("Batch_ID").Value = oBatch.Index
            Me.Fields.Item("Payment_ID").Value = oPayment.Index
            Me.Fields.Item("Invoice_ID").Value = oInvoice.Index

            ' Keeps the last 20 characters of the input file name; shorter names are kept whole.
            Me.Fields.Item("Filename").Value = Right(oBabelFile.FilenameIn, 20)

            '30.04.2014
            Me.Fields.Item("StatementAmount").Value = oBatch.MON_InvoiceAmount

            Me.Fields.Item("Client").Value = oPayment.VB_Client

            ' Break level 1 puts the payment date in the production date field, and every other
            ' level uses the file's production date. The same choice is made again when the date
            ' text box is formatted.
            If iBreakLevel = 1 Then
                Me.Fields.Item("DATE_Production").Value = oPayment.DATE_Payment
            Else
                Me.Fields.Item("DATE_Production").Value = oBabelFile.DATE_Production
            End If
            Me.Fields.Item("BatchRef").Value = oBatch.REF_Bank
            Me.Fields.Item("I_Account").Value = oPayment.I_Account
            ' Amounts are held as whole numbers of hundredths and divided by 100 here, so 12345
            ' shows as 123.45.
            Me.Fields.Item("MON_InvoiceAmount").Value = oPayment.MON_InvoiceAmount / 100

            Me.Fields.Item("MON_InvoiceCurrency").Value = oPayment.MON_InvoiceCurrency
            ' A zero transferred amount falls back to the invoice amount and currency, so a
            ' payment with no transfer figures shows its invoice amount in those columns.
            If oPayment.MON_TransferredAmount = 0 Then
                Me.Fields.Item("MON_TransferredAmount").Value = oPayment.MON_InvoiceAmount / 100
                Me.Fields.Item("MON_TransferCurrency").Value = oPayment.MON_InvoiceCurrency
            Else
                Me.Fields.Item("MON_TransferredAmount").Value = oPayment.MON_TransferredAmount / 100
                Me.Fields.Item("MON_TransferCurrency").Value = oPayment.MON_TransferCurrency
            End If
            Me.Fields.Item("MON_OriginallyPaidAmount").Value = oPayment.MON_OriginallyPaidAmount / 100
            Me.Fields.Item("MON_OriginallyPaidCurrency").Value = oPayment.MON_OriginallyPaidCurrency
            Me.Fields.Item("MON_AccountAmount").Value = oPayment.MON_AccountAmount / 100
            Me.Fields.Item("MON_AccountCurrency").Value = oPayment.MON_AccountCurrency
            Me.Fields.Item("MON_LocalExchRate").Value = oPayment.MON_LocalExchRate
            ' 09.07.2019
            ' IndonesiaebMS returns charges in TransferredCurrency
            If oPayment.MON_AccountAmount = 0 Then
                ' If the charges are paid from different account, then AccountAmount is not exported, but MON_TransfeAmount and Currency
                Me.Fields.Item("ChargesAbroad").Value = 0
            ElseIf oPayment.MON_OriginallyPaidAmount > 0 Then
                ' Charges abroad are shown only when the account amount is nonzero and the
                ' originally paid amount is positive; every other case gives 0.
                Me.Fields.Item("ChargesAbroad").Value = oPayment.MON_ChargesAmountAbroad / 100
            Else
                Me.Fields.Item("ChargesAbroad").Value = 0
            End If
            Me.Fields.Item("ChargesDomestic").Value = oPayment.MON_ChargesAmount / 100

            ' The payment status and status text feed the error text chosen further down.
            Me.Fields.Item("StatusCode").Value = oPayment.StatusCode
            Me.Fields.Item("StatusText").Value = oPayment.StatusText
            Me.Fields.Item("E_Name").Value = oPayment.E_Name
            Me.Fields.Item("E_Adr1").Value = oPayment.E_Adr1
            Me.Fields.Item("E_Adr2").Value = oPayment.E_Adr2
            Me.Fields.Item("E_Adr3").Value = oPayment.E_Adr3
            Me.Fields.Item("E_Zip").Value = oPayment.E_Zip
            Me.Fields.Item("E_City").Value = oPayment.E_City
            Me.Fields.Item("E_Account").Value = oPayment.E_Account
            Me.Fields.Item("E_CountryCode").Value = oPayment.E_CountryCode
            Me.Fields.Item("REF_Bank1").Value = oPayment.REF_Bank1
            ' Unique_ID comes from the invoice, not the payment, and decides the reference text
            ' shown later.
            Me.Fields.Item("Unique_ID").Value = oInvoice.Unique_Id
            Me.Fields.Item("I_Name").Value = oPayment.I_Name
            Me.Fields.Item("I_Adr1").Value = oPayment.I_Adr1
            Me.Fields.Item("I_Adr2").Value = oPayment.I_Adr2
            Me.Fields.Item("I_Adr3").Value = oPayment.I_Adr3
            Me.Fields.Item("I_Zip").Value = oPayment.I_Zip
            Me.Fields.Item("I_City").Value = oPayment.I_City
            Me.Fields.Item("REF_Bank1").Value = oPayment.REF_Bank1
            Me.Fields.Item("REF_Bank2").Value = oPayment.REF_Bank2
            Me.Fields.Item("REF_Own").Value = oPayment.REF_Own
            Me.Fields.Item("DATE_Value").Value = oPayment.DATE_Value
            Me.Fields.Item("DATE_Payment").Value = oPayment.DATE_Payment
            Me.Fields.Item("PayCode").Value = oPayment.PayCode
            Me.Fields.Item("PayType").Value = oPayment.PayType

            'New fields 22.09.2005
            Me.Fields.Item("UltimateE_Name").Value = oPayment.UltimateE_Name
            Me.Fields.Item("UltimateE_Adr1").Value = oPayment.UltimateE_Adr1
            Me.Fields.Item("UltimateE_Adr2").Value = oPayment.UltimateE_Adr2
            Me.Fields.Item("UltimateE_Adr3").Value = oPayment.UltimateE_Adr3
            Me.Fields.Item("UltimateE_Zip").Value = oPayment.UltimateE_Zip
            Me.Fields.Item("UltimateE_City").Value = oPayment.UltimateE_City
            Me.Fields.Item("UltimateE_CountryCode").Value = oPayment.UltimateE_CountryCode
            Me.Fields.Item("UltimateI_Name").Value = oPayment.UltimateI_Name
            Me.Fields.Item("UltimateI_Adr1").Value = oPayment.UltimateI_Adr1
            Me.Fields.Item("UltimateI_Adr2").Value = oPayment.UltimateI_Adr2
            Me.Fields.Item("UltimateI_Adr3").Value = oPayment.UltimateI_Adr3
            Me.Fields.Item("UltimateI_Zip").Value = oPayment.UltimateI_Zip
            Me.Fields.Item("UltimateI_City").Value = oPayment.UltimateI_City
            Me.Fields.Item("UltimateI_CountryCode").Value = oPayment.UltimateI_CountryCode
            Me.Fields.Item("BANK_Name").Value = oPayment.BANK_Name
            Me.Fields.Item("BANK_Adr1").Value = oPayment.BANK_Adr1
            Me.Fields.Item("BANK_Adr2").Value = oPayment.BANK_Adr2
            Me.Fields.Item("BANK_Adr3").Value = oPayment.BANK_Adr3
            Me.Fields.Item("BANK_CountryCode").Value = oPayment.BANK_CountryCode
            Me.Fields.Item("BANK_SWIFTCode").Value = oPayment.BANK_SWIFTCode
            Me.Fields.Item("BANK_BranchNo").Value = oPayment.BANK_BranchNo
            Me.Fields.Item("BANK_SWIFTCodeCorrBank").Value = oPayment.BANK_SWIFTCodeCorrBank

            ' added 13.12.2016
            ' For Febelfin
            Me.Fields.Item("BANK_BranchType").Value = oPayment.BANK_BranchType

            Me.Fields.Item("VoucherNo").Value = oPayment.VoucherNo
            ' The payment's unique id is stored under this field name and may get a prefix further
            ' down when sSpecial matches.
            Me.Fields.Item("PelnoVik_ID").Value = oPayment.Unique_PaymentID
            Me.Fields.Item("ExtraD").Value = oPayment.ExtraD1

            'Kontering
            Me.Fields.Item("Extra1").Value = oInvoice.Extra1

            Me.Fields.Item("MATCH_UseOriginalAmountInMatching").Value = oPayment.MATCH_UseoriginalAmountInMatching

            Me.Fields.Item("ImportFormat").Value = oPayment.ImportFormat

            Me.Fields.Item("MyField").Value = oInvoice.MyField

            Me.Fields.Item("Unique_ID").Value = oInvoice.Unique_Id
            ' The invoice status drives the fallback error text and, for report 11, whether
            ' transaction details are printed.
            Me.Fields.Item("InvoiceStatusCode").Value = oInvoice.StatusCode
            Me.Fields.Item("InvoiceNumber").Value = oInvoice.InvoiceNo
            Me.Fields.Item("CustomerNumber").Value = oInvoice.CustomerNo
            Me.Fields.Item("InvoiceAmount").Value = oInvoice.MON_InvoiceAmount / 100

            '20.04.2013 added Field Bank
            Me.Fields.Item("Bank").Value = oBabelFile.BankByCode

            ' Tells ActiveReports a row was produced, so it asks for another.
            eArgs.EOF = False
        Else

            '21.08.2017 - sette inn begrensning for antall tegn - har fått inn altfor stor tekst i flere filer
            Me.Fields.Item("REF_Own").Value = vb_Utils.RetrieveIllegalCharactersInString(Me.Fields.Item("REF_Own").Value)
            ' In database mode, the bound reference, payee and payer text fields are passed
            ' through RetrieveIllegalCharactersInString before layout. EOF is not set in this
            ' branch.
            Me.Fields.Item("REF_Bank1").Value = vb_Utils.RetrieveIllegalCharactersInString(Me.Fields.Item("REF_Bank1").Value)
            Me.Fields.Item("REF_Bank2").Value = vb_Utils.RetrieveIllegalCharactersInString(Me.Fields.Item("REF_Bank2").Value)

            Me.Fields.Item("E_Name").Value = vb_Utils.RetrieveIllegalCharactersInString(Me.Fields.Item("E_Name").Value)
            Me.Fields.Item("E_Adr1").Value = vb_Utils.RetrieveIllegalCharactersInString(Me.Fields.Item("E_Adr1").Value)
            Me.Fields.Item("E_Adr2").Value = vb_Utils.RetrieveIllegalCharactersInString(Me.Fields.Item("E_Adr2").Value)
            Me.Fields.Item("E_Adr3").Value = vb_Utils.RetrieveIllegalCharactersInString(Me.Fields.Item("E_Adr3").Value)
            Me.Fields.Item("E_City").Value = vb_Utils.RetrieveIllegalCharactersInString(Me.Fields.Item("E_City").Value)

            Me.Fields.Item("I_Name").Value = vb_Utils.RetrieveIllegalCharactersInString(Me.Fields.Item("I_Name").Value)
            Me.Fields.Item("I_Adr1").Value = vb_Utils.RetrieveIllegalCharactersInString(Me.Fields.Item("I_Adr1").Value)
            Me.Fields.Item("I_Adr2").Value = vb_Utils.RetrieveIllegalCharactersInString(Me.Fields.Item("I_Adr2").Value)
            Me.Fields.Item("I_Adr3").Value = vb_Utils.RetrieveIllegalCharactersInString(Me.Fields.Item("I_Adr3").Value)

        End If

        ' Layout runs only when a row exists; at the end of data only the receiver header is
        ' hidden.
        If eArgs.EOF = False Then

            ' BreakField holds the value the groups break on. For example, level 3 with file 1,
            ' batch 2 and payment 7 gives "1-2-7", and level 2 gives "1-2".
            Select Case iBreakLevel
                Case 0 ' Ingen brudd
                    Me.Fields.Item("BreakField").Value = ""
                Case 1 'Brudd på advice, ikke hensiktsmessig nå.
                    Me.Fields.Item("BreakField").Value = Me.Fields.Item("I_Account").Value & Me.Fields.Item("DATE_Payment").Value
                Case 2 'Brudd på Batch
                    Me.Fields.Item("BreakField").Value = Trim$(Str(Me.Fields.Item("BabelFile_ID").Value)) & "-" & Trim$(Str(Me.Fields.Item("Batch_ID").Value))
                Case 3 'Brudd på Payment
                    Me.Fields.Item("BreakField").Value = Trim$(Str(Me.Fields.Item("BabelFile_ID").Value)) & "-" & Trim$(Str(Me.Fields.Item("Batch_ID").Value)) & "-" & Trim$(Str(Me.Fields.Item("Payment_ID").Value))
                Case 4 'Brudd på I_Account
                    Me.Fields.Item("BreakField").Value = Me.Fields.Item("I_Account").Value
                Case 5 'Brudd på Client Number (22.06.2011)
                    Me.Fields.Item("BreakField").Value = Me.Fields.Item("Client").Value
                Case 6
                    Me.Fields.Item("BreakField").Value = Me.Fields.Item("BabelFile_ID").Value.ToString
                ' Level 999 leaves BreakField as it already is.
                Case 999 '21.03.2018
                    'Do nothing
                Case Else 'Ingen brudd
                    Me.Fields.Item("BreakField").Value = ""
            End Select

            ' Copies the row keys into class-level fields so they outlast this event.
            iCompany_ID = Me.Fields.Item("Company_ID").Value
            iBabelfile_ID = Me.Fields.Item("Babelfile_ID").Value
            iBatch_ID = Me.Fields.Item("Batch_ID").Value
            iPayment_ID = Me.Fields.Item("Payment_ID").Value
            iInvoice_ID = Me.Fields.Item("Invoice_ID").Value

            ' A database null account becomes empty text, which skips the client lookup below.
            If Not IsDBNull(Me.Fields.Item("I_Account").Value) Then
                sI_Account = Me.Fields.Item("I_Account").Value
            Else
                sI_Account = ""
            End If

            ' The client name is looked up only when the account differs from the previous one and
            ' is not empty. Consecutive rows for the same account, and rows with no account, reuse
            ' the last sClientInfo.
            If sI_Account <> sOldI_Account And Not EmptyString(sI_Account) Then

                sClientInfo = FindClientName(sI_Account, False)
                sOldI_Account = sI_Account

            End If

            txtClientName.Value = sClientInfo

            '20.10.2016
            '- Print BankBranchNo if set
            '- Identify BankBranchType and print description
            'Bank_BranchNo
            If EmptyString(Me.Fields.Item("BANK_BranchNo").Value) Then
                ' The branch label and text box are hidden when the branch number is empty.
                ' Otherwise both are shown, and the text gets a prefix chosen by branch type.
                lblBank_BranchNo.Visible = False
                txtBank_BranchNo.Visible = False
            Else
                lblBank_BranchNo.Visible = True
                txtBank_BranchNo.Visible = True

                sBankBranchType = CStr(Me.Fields.Item("BANK_BranchType").Value)

                ' Types 0 and 1, and any type not listed, leave the text box value untouched.
                Select Case sBankBranchType

                    Case "0", "1"

                    Case "2"
                        txtBank_BranchNo.Value = "Fedwire: " & Me.Fields.Item("BANK_BranchNo").Value

                    Case "3"
                        txtBank_BranchNo.Value = "Sort Code: " & Me.Fields.Item("BANK_BranchNo").Value

                    Case "4"
                        txtBank_BranchNo.Value = "Bankleitzahl: " & Me.Fields.Item("BANK_BranchNo").Value

                    Case "5"
                        txtBank_BranchNo.Value = "Chips UID No: " & Me.Fields.Item("BANK_BranchNo").Value

                    Case "6"
                        txtBank_BranchNo.Value = "ABA: " & Me.Fields.Item("BANK_BranchNo").Value

                    Case "7"
                        txtBank_BranchNo.Value = "Bankleitzahl: " & Me.Fields.Item("BANK_BranchNo").Value

                    Case "8"
                        txtBank_BranchNo.Value = "MEPS: " & Me.Fields.Item("BANK_BranchNo").Value
                    Case "9"
                        txtBank_BranchNo.Value = "Bank-State-Branch : " & Me.Fields.Item("BANK_BranchNo").Value
                    Case "10"
                        txtBank_BranchNo.Value = "Transit Code: " & Me.Fields.Item("BANK_BranchNo").Value
                End Select

                ' Cleared after use; the variable is assigned again from the import format further
                ' down.
                sBankBranchType = ""

            End If

            ' Hidden by default and shown only for pay type "I" with status "02". The special bank
            ' and BANSTA block below can hide it again.
            grPaymentInternationalHeader.Visible = False
            If Me.Fields.Item("Paytype").Value = "I" Then
                If Me.Fields.Item("Statuscode").Value = "02" Then
                    grPaymentInternationalHeader.Visible = True
                End If
            End If

            ' Statuskoder, feilmelding og Erstatningsbeløp
            If Me.Fields.Item("StatusCode").Value <> "00" And Me.Fields.Item("StatusCode").Value <> "01" And Me.Fields.Item("StatusCode").Value <> "02" Then
                ' definere en variabel til å lagre feilmelding ved behov
                txtErrorText.Visible = True

                ' The error text depends on the import format. BankgirotStatusTxts and
                ' TelepayStatusTxts map a code to text, BANSTAStatusTxts also uses the bank, and
                ' the pain.002, camt and other listed formats print the status text carried in the
                ' file.
                If Me.Fields.Item("ImportFormat").Value = BabelFiles.FileType.Leverantorsbetalningar Then
                    txtErrorText.Value = Me.Fields.Item("StatusCode").Value & " - " & BankgirotStatusTxts(Me.Fields.Item("StatusCode").Value)
                ElseIf Me.Fields.Item("ImportFormat").Value = BabelFiles.FileType.BANSTA Then
                    'BANSTA
                    sTmp = ""
                    ' A non-empty BANSTA status text is appended on a new line after the looked-up
                    ' description.
                    If Not EmptyString(Me.Fields.Item("StatusText").Value) Then
                        sTmp = vbCrLf & Trim(Me.Fields.Item("StatusText").Value)
                    End If
                    txtErrorText.Value = Me.Fields.Item("StatusCode").Value & " " & BANSTAStatusTxts(Me.Fields.Item("StatusCode").Value, Me.Fields.Item("Bank").Value) & sTmp
                ElseIf (Me.Fields.Item("ImportFormat").Value = BabelFiles.FileType.Pain002 Or Me.Fields.Item("ImportFormat").Value = BabelFiles.FileType.Pain002_Rejected) Then ' 25.06.2010
                    ' 08.03.2012 fiks så ErrorCode kommer med denne typen filer
                    txtErrorText.Value = Me.Fields.Item("StatusCode").Value & " " & Me.Fields.Item("StatusText").Value 'BABELFILE, BATCH, PAYMENT, INVOICE, OVERFØRINGSBILAG (Betaling), AVVIST BETALING, HVA MANGLER
                ElseIf Me.Fields.Item("ImportFormat").Value = BabelFiles.FileType.Camt053 Or Me.Fields.Item("ImportFormat").Value = BabelFiles.FileType.Camt053_Outgoing Or Me.Fields.Item("ImportFormat").Value = BabelFiles.FileType.Camt054 Or Me.Fields.Item("ImportFormat").Value = BabelFiles.FileType.Camt054_Outgoing Or Me.Fields.Item("ImportFormat").Value = BabelFiles.FileType.Camt053_Incoming Or Me.Fields.Item("ImportFormat").Value = BabelFiles.FileType.Camt054_Incoming Or Me.Fields.Item("ImportFormat").Value = BabelFiles.FileType.Swedbank_SUS Or Me.Fields.Item("ImportFormat").Value = BabelFiles.FileType.MiderelCorporateFilePayments Then
                    txtErrorText.Value = Me.Fields.Item("StatusCode").Value & " " & Me.Fields.Item("StatusText").Value 'BABELFILE, BATCH, PAYMENT, INVOICE, OVERFØRINGSBILAG (Betaling), AVVIST BETALING, HVA MANGLER
                Else
                    ' Formats not listed above fall back to TelepayStatusTxts.
                    txtErrorText.Value = Me.Fields.Item("StatusCode").Value & " - " & TelepayStatusTxts(Me.Fields.Item("StatusCode").Value)
                End If
            Else
                ' The payment status is 00, 01 or 02 here, but an invoice status above 2 still
                ' shows an error. Val turns an empty or non-numeric code into 0, which hides the
                ' text.
                If Val(Me.Fields.Item("InvoiceStatusCode").Value) > 2 Then
                    txtErrorText.Visible = True

                    If Me.Fields.Item("ImportFormat").Value = BabelFiles.FileType.Leverantorsbetalningar Then
                        txtErrorText.Value = Me.Fields.Item("InvoiceStatusCode").Value & " - " & BankgirotStatusTxts(Me.Fields.Item("InvoiceStatusCode").Value)
                    Else
                        txtErrorText.Value = Me.Fields.Item("InvoiceStatusCode").Value & " - " & TelepayStatusTxts(Me.Fields.Item("InvoiceStatusCode").Value) 'BABELFILE, BATCH, PAYMENT, INVOICE, OVERFØRINGSBILAG (Betaling), AVVIST BETALING, HVA MANGLER
                    End If

                Else
                    txtErrorText.Visible = False
                End If
            End If

            ' Print all lines if bImportant and detailed transactions
            If sReportNumber = "11" Then
                ' Report 11 prints transaction details only for invoices with a numeric status
                ' above 2; every other report prints them for each row.
                If IsNumeric(Me.Fields.Item("InvoiceStatusCode").Value) Then
                    If CLng(Me.Fields.Item("InvoiceStatusCode").Value) > 2 Then
                        bPrintTransaction = True
                    Else
                        bPrintTransaction = False
                    End If
                End If
            Else
                'XNET 07.06.2011
                bPrintTransaction = True
            End If

            If bPrintTransaction = True Then

                'OK
                If EmptyString(Me.Fields.Item("Unique_ID").Value) Then
                    ' installments for Remittanse new
                    If Not EmptyString(Me.Fields.Item("InvoiceNumber").Value) Then
                        ' When there is no unique id, the invoice number is shown after a label
                        ' from LRS, or nothing is shown if that is empty too.
                        txtUniqueID.Visible = True
                        txtUniqueID.Value = LRS(60158, Nothing, Nothing, Nothing) & " " & Me.Fields.Item("InvoiceNumber").Value
                    Else
                        txtUniqueID.Visible = False
                    End If
                Else
                    ' The prefix depends on the import format code. Select Case compares the
                    ' string against numbers because Option Strict is Off, so a format "23"
                    ' matches Case 23.
                    txtUniqueID.Visible = True
                    sBankBranchType = Me.Fields.Item("ImportFormat").Value
                    Select Case sBankBranchType
                        Case 1, 2, 16, 501 ' Return specification or "with payer information" KID
                            txtUniqueID.Value = "KID: " & Me.Fields.Item("Unique_ID").Value
                        Case 23 'FIK
                            txtUniqueID.Value = "FIK: " & Me.Fields.Item("Unique_ID").Value
                        Case 4, 33 ' Incoming
                            txtUniqueID.Value = "KID: " & Me.Fields.Item("Unique_ID").Value
                        Case Else
                            txtUniqueID.Value = Me.Fields.Item("Unique_ID").Value
                            '(Dette burde si bilagsnr på innbetalinger)

                    End Select
                End If

            Else
                'XNET 07.06.2011
                txtUniqueID.Visible = False
                ' Both the reference and the invoice amount controls are hidden when the
                ' transaction is not printed.
                txtInvoiceAmount.Visible = False
            End If

            'Set fields not dependent on matched or not matched records.
            If iBreakLevel = 1 Then
                ' Dates arrive as text in year, month, day order with no separators: the first
                ' four characters give the year, characters five and six the month, and the last
                ' two the day.
                dDateProduction = Me.Fields.Item("DATE_Payment").Value
                txtDATE_Production.Value = DateSerial(Left(dDateProduction, 4), Mid(dDateProduction, 5, 2), Right(dDateProduction, 2))
            Else
                dDateProduction = Me.Fields.Item("DATE_Production").Value
                txtDATE_Production.Value = DateSerial(Left(dDateProduction, 4), Mid(dDateProduction, 5, 2), Right(dDateProduction, 2))
            End If
            sPayValueDate = Me.Fields.Item("DATE_Value").Value
            ' A value date equal to this literal is replaced by the payment date before
            ' formatting.
            If sPayValueDate = "19900101" Then
                sPayValueDate = Me.Fields.Item("DATE_Payment").Value
            End If
            txtDATE_Value.Value = DateSerial(Left(sPayValueDate, 4), Mid(sPayValueDate, 5, 2), Right(sPayValueDate, 2))



            ' Pay code "602" shows fixed text in place of the payee name.
            If Me.Fields.Item("Paycode").Value = "602" Then
                txtE_Name.Value = "GIROMAIL"
            Else
                txtE_Name.Value = Me.Fields.Item("E_Name").Value
            End If

            ' For this sSpecial value the payment id gets a three-letter prefix: one for OCR pay
            ' codes and another for the rest.
            If sSpecial = "SG FINANS" Then
                'Prefix the BB_PaymentID with OSL og KID
                If IsOCR(Me.Fields.Item("Paycode").Value) Then
                    Me.Fields.Item("PelnoVik_ID").Value = "KID" & Me.Fields.Item("PelnoVik_ID").Value
                Else
                    Me.Fields.Item("PelnoVik_ID").Value = "OSL" & Me.Fields.Item("PelnoVik_ID").Value
                End If
            End If

            'Special
            If Me.Fields.Item("Bank").Value = BabelFiles.Bank.DnBNOR_INPS And Me.Fields.Item("ImportFormat").Value = BabelFiles.FileType.BANSTA Then
                'IF account in main zone is empty (from Pain002) hide heading
                lblE_Account.Visible = False
                ' For this bank with BANSTA files, the payee and account details are hidden. The
                ' header labels are renamed when Special is "RALNOFEN" and hidden otherwise.
                lblI_Account.Visible = False
                lblREF_Bank2.Visible = False
                lblDate_Production.Visible = False
                txtDATE_Production.Visible = False
                txtE_Name.Visible = False
                txtE_Adr1.Visible = False
                txtE_Adr2.Visible = False
                txtE_Adr3.Visible = False
                txtE_Zip.Visible = False
                txtE_City.Visible = False
                txtE_CountryCode.Visible = False
                txtE_Account.Visible = False
                txtREF_Bank2.Visible = False
                ' This overrides the international header that may have been made visible above.
                grPaymentInternationalHeader.Visible = False

                ' Klientnavn, deres referanse og utregningsdato i hode
                If Me.Fields.Item("Special").Value = "RALNOFEN" Then
                    ' The labels are renamed in place, and their text boxes stay visible.
                    lblREF_Own.Value = "Kundenr.: "
                    lblDATE_Value.Value = "Produksjonsdato: "
                    lblREF_Bank1.Value = "Batchref.: "
                Else
                    ' Otherwise the value date, the transferred amount and bank reference 1 are
                    ' hidden as well.
                    lblDATE_Value.Visible = False
                    txtDATE_Value.Visible = False
                    txtMON_P_TransferredAmount.Visible = False
                    lblREF_Bank1.Visible = False
                    txtREF_Bank1.Visible = False
                End If
            End If

            ' bContinueReceiver tracks the UltimateI fields and bContinueUltimateReceiver the
            ' UltimateE fields. Each turns False only when the name, first address line and
            ' country code are all empty.
            bContinueReceiver = True
            bContinueUltimateReceiver = True
            If EmptyString(Me.Fields.Item("UltimateI_Name").Value) Then
                If EmptyString(Me.Fields.Item("UltimateI_Adr1").Value) Then
                    If EmptyString(Me.Fields.Item("UltimateI_CountryCode").Value) Then
                        bContinueReceiver = False
                    End If
                End If
            End If
            If EmptyString(Me.Fields.Item("UltimateE_Name").Value) Then
                If EmptyString(Me.Fields.Item("UltimateE_Adr1").Value) Then
                    If EmptyString(Me.Fields.Item("UltimateE_CountryCode").Value) Then
                        bContinueUltimateReceiver = False
                    End If
                End If
            End If

            'Check to see if the Payment Receiver Headerinfo is empty. If so, set Visible = False
            If IsDBNull(Me.Fields.Item("I_Name").Value) And bContinueReceiver = False Then
                ' I_Name is null and there is no ultimate receiver data, so the header is shown
                ' only if I_Adr1 holds text.
                If IsDBNull(Me.Fields.Item("I_Adr1").Value) Then
                    grPaymentReceiverHeader.Visible = False
                Else
                    ' 01.06.2017 - When receiving RENLENEX Pain.002 files
                    If EmptyString(Me.Fields.Item("I_Adr1").Value) Then
                        grPaymentReceiverHeader.Visible = False
                    Else
                        grPaymentReceiverHeader.Visible = True
                    End If
                End If
            ElseIf IsDBNull(Me.Fields.Item("I_Adr1").Value) And bContinueReceiver = False Then
                ' 01.06.2017 - When receiving RENLENEX Pain.002 files
                If EmptyString(Me.Fields.Item("I_Name").Value) Then
                    ' Mirror case: I_Adr1 is null, so the header depends on I_Name alone.
                    grPaymentReceiverHeader.Visible = False
                Else
                    grPaymentReceiverHeader.Visible = True
                End If
            Else
                ' In the remaining case the header is hidden only when the name, the first address
                ' line and the ultimate receiver data are all empty. Otherwise it is shown, and
                ' the ultimate receiver label appears only when that data exists.
                If EmptyString(Me.Fields.Item("I_Name").Value) And EmptyString(Me.Fields.Item("I_Adr1").Value) And bContinueReceiver = False Then
                    grPaymentReceiverHeader.Visible = False
                Else
                    If bContinueReceiver = False Then
                        lblUltimateReceiver.Visible = False
                    Else
                        lblUltimateReceiver.Visible = True
                    End If
                    grPaymentReceiverHeader.Visible = True
                End If
            End If

            ' The ultimate payor label follows the UltimateE fields only.
            If bContinueUltimateReceiver = False Then
                lblUltimatePayor.Visible = False
            Else
                lblUltimatePayor.Visible = True
            End If
        Else
            ' When no row was produced, the receiver header group is hidden.
            grPaymentReceiverHeader.Visible = False
        End If
    End Sub

End Class
