' Produces a detail report with one row per invoice on each payment flagged ToSpecialReport,
' walking the in-memory tree of files, batches, payments and invoices held in oBabelFiles.
' FetchData keeps its place in that tree in Static counters across calls, stops on the next
' invoice and fills the unbound fields that DataInitialize registers. Detail_Format then builds
' the free-text subreport from the same oInvoice, so it relies on FetchData having just run for
' that row. When the file, the account or (except at break level 4) the payment date changes,
' PreGroupTotals scans ahead to fill the group sums that FetchData writes out. Settings arrive
' through write-only properties and must be set before the report runs, since DataInitialize,
' ReportStart and FetchData read them.
Option Compare Text
Option Strict Off
Option Explicit On
#If Not CrystalDecisions Then
Partial Public Class rp_992_GalbemexDetail
    ''' <summary>
    ''' The data source for the whole run; FetchData reads its Count on every call, so the
    ''' BabelFiles property must be set before the report starts.
    ''' </summary>
    Private oBabelFiles As BabelFiles
    ''' <summary>
    ''' The current file, batch, payment and invoice that FetchData stopped on; Detail_Format and
    ''' PreGroupTotals read these, so they are shared state between the event handlers.
    ''' </summary>
    Private oBabelFile As BabelFile
    Private oBatch As Batch
    Private oPayment As Payment
    Private oInvoice As Invoice
    Private oFreetext As Freetext
    ''' <summary>
    ''' Group sums filled by PreGroupTotals in undivided amount units; FetchData divides them by 100
    ''' when it writes them to fields.
    ''' </summary>
    Dim cTotalAccountAmount As Decimal 'Total AccountAmount
    Dim cTotalTransferredAmount As Decimal 'Total Transferred in Original Currency
    Dim cRunningTotalAmount As Decimal 'Runningsum - amounts
    ''' <summary>
    ''' Sum of the invoices shown so far on the current payment, already divided by 100; FetchData
    ''' resets it to 0 whenever it moves on to the next payment.
    ''' </summary>
    Dim cInvoiceTotal As Decimal 'Runningsum - Sum of Invoices in payment
    ''' <summary>
    ''' Number of ToSpecialReport payments counted by PreGroupTotals in the current group.
    ''' </summary>
    Dim nNoOfPayments As Double
    Dim cInvoiceAmountPrPayment As Decimal
    Dim iCompany_ID As Integer
    Dim iBabelfile_ID As Integer
    Dim iBatch_ID As Integer
    Dim iPayment_ID As Integer
    Dim iInvoice_ID As Integer
    Dim sReportName As String
    Dim sSpecial As String ' For special user designed reports
    ''' <summary>
    ''' Chooses how fldBreak is built (4 or 0 per file and account, 3 per payment, anything else
    ''' empty); a value of 4 also stops a payment-date change from starting new group totals.
    ''' </summary>
    Dim iBreakLevel As Integer
    Private bUseLongDate As Boolean
    Dim sReportNumber As String ' Used for UserDefined Reports
    Dim bReportFromDatabase As Boolean 'Used when printing UserDefined Reports in Report Designer

    ''' <summary>
    ''' Set by NoData and exposed through EmptyReport, so the caller can tell that no rows were
    ''' produced.
    ''' </summary>
    Dim bEmptyReport As Boolean
    Dim sClientNumber As String    'Used in UserDefined reports - Filter on Client
    Dim bReportOnSelectedItems As Boolean
    Dim bIncludeOCR As Boolean
    Dim bSQLServer As Boolean = False

    Dim bPrintReport As Boolean
    Dim sPrinterName As String
    Dim bAskForPrinter As Boolean

	''' <summary>
	''' The report is cancelled only when not run from the database, so in the designer an empty
	''' report still shows.
	''' </summary>
	Private Sub rp_992_GalbemexDetail_NoData(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.NoData
        bEmptyReport = True
        If Not bReportFromDatabase Then
            Me.Cancel()
        End If
    End Sub
	''' <summary>
	''' Registers the unbound fields that FetchData fills by name; a name used in FetchData must be
	''' added here first. bUseLongDate has to be set beforehand, as it picks the long (D) or short
	''' (d) date format.
	''' </summary>
	Private Sub rp_992_GalbemexDetail_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DataInitialize
        Me.Fields.Add("Grouping") 'Totals for each Payment
        Me.Fields.Add("Babelfile_ID") 'For grouping by either Babelfile, Company or Client
        Me.Fields.Add("Batch_ID")
        Me.Fields.Add("Payment_ID")
        Me.Fields.Add("Invoice_ID")
        Me.Fields.Add("fldDateTime")
        Me.Fields.Add("fldFileIndex")
        Me.Fields.Add("Filename")
        Me.Fields.Add("Date_Value")
        Me.Fields.Add("I_Account")
        Me.Fields.Add("fldAmountStatement")
        Me.Fields.Add("fldRef")
        Me.Fields.Add("MON_TransferCurrency")
        Me.Fields.Add("fldTransType")
        Me.Fields.Add("fldNoOfPayments")
        Me.Fields.Add("fldProdDate")
        Me.Fields.Add("fldBreak")

        Me.Fields.Add("fldClient")

        Me.Fields.Add("fldPaymentIndex")

        Me.Fields.Add("E_Name")
        Me.Fields.Add("E_Adr1")
        Me.Fields.Add("E_Adr2")
        Me.Fields.Add("E_Adr3")
        Me.Fields.Add("E_Zip")
        Me.Fields.Add("E_City")
        Me.Fields.Add("MON_TransferredAmount")
        Me.Fields.Add("E_Account")
        Me.Fields.Add("REF_Bank2")
        Me.Fields.Add("REF_Bank1")
        Me.Fields.Add("REF_Own")
        Me.Fields.Add("fldBankInfo")
        Me.Fields.Add("fldStatus")
        Me.Fields.Add("fldErrorText")
        Me.Fields.Add("fldFreeText")
        Me.Fields.Add("UniqueID")
        Me.Fields.Add("InvoiceAmount")
        Me.Fields.Add("fldTotalAmount")
        Me.Fields.Add("fldInvoiceTotal")
        Me.Fields.Add("fldRunDate")

        ' if longdate is set to on, we much adjust the Dateformat used for
        ' the rundate, txtProdDate and txtDATE_Value
        If bUseLongDate Then
            Me.rptInfoPageHeaderDate.FormatString = "{RunDateTime:D}"
            Me.txtProdDate.OutputFormat = "D"
            Me.txtDATE_Value.OutputFormat = "D"
            Me.rptInfoPageFooterDate.FormatString = "{RunDateTime:D}"
        Else
            Me.rptInfoPageHeaderDate.FormatString = "{RunDateTime:d}"
            Me.txtProdDate.OutputFormat = "d"
            Me.txtDATE_Value.OutputFormat = "d"
            Me.rptInfoPageFooterDate.FormatString = "{RunDateTime:d}"
        End If

    End Sub

	''' <summary>
	''' Fixes page layout and fills the label texts from LRS before any data is fetched; sReportName
	''' and sSpecial must already be set.
	''' </summary>
	Private Sub rp_992_GalbemexDetail_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        Me.PageSettings.DefaultPaperSize = True
        Me.PageSettings.DefaultPaperSource = True
        Me.PageSettings.Margins.Bottom = 1.0!
        Me.PageSettings.Margins.Left = 1.0!
        Me.PageSettings.Margins.Right = 0.75!
        Me.PageSettings.Margins.Top = 1.0!
        Me.PageSettings.Orientation = DataDynamics.ActiveReports.Document.PageOrientation.Portrait


        ' The error report gets a taller detail section than the normal 210.
        If sSpecial = "ErrorReport" Then
            Me.Detail.Height = 400
        Else
            Me.Detail.Height = 210
        End If


        'Used for Filename header - separate from filename
        Me.lblFilename.Text = LRS(40001)
        ' Without a report name, the header falls back to the LRS default title.
        If EmptyString(sReportName) Then
            Me.lblrptHeader.Text = LRS(40034) 'Utvidet Oppdragsliste
        Else
            Me.lblrptHeader.Text = sReportName
        End If
        Me.lblValueDate.Text = LRS(40027) ' "Averteringsdato"
        Me.lblClient.Text = LRS(40030) ' Klientnummer
        Me.lblCreditAccount.Text = LRS(40006) ' Kontonr
        ' Only the NO page counter is shown, moved to a fixed left position.
        Me.rptInfoPageCounterGB.Visible = False
        Me.rptInfoPageCounterNO.Visible = True
        Me.rptInfoPageCounterNO.Left = 4

        Me.lblREF_Bank2.Text = LRS(40011) '"BGC"
        Me.lblREF_Bank1.Text = LRS(40012) '"Giro"
        Me.lblREF_Own.Text = LRS(60072) & ":"
        Me.lblBankInfo.Text = LRS(40079) & ":"

        Me.lblE_Account.Text = LRS(40013) '"Mottakers konto"
        Me.lblDATE_Value.Text = LRS(40003) 'Utbetalingsdato
        Me.lblTotalAmount.Text = LRS(40138)
        ' remove REF_OWN for htmlreports
        Me.lblREF_Own.Visible = False
        Me.txtREF_Own.Visible = False
        ' change textvalues for Description fields
        Me.lblTotalAmount.Text = LRS(40104)
        Me.lblTotalNoOfPayments.Text = LRS(40106)

    End Sub
	''' <summary>
	''' ActiveReports calls this once per row until eArgs.EOF is True. The Static locals keep their
	''' values between calls, which lets each call resume where the last one stopped instead of
	''' starting over.
	''' </summary>
	Private Sub rp_992_GalbemexDetail_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles Me.FetchData

        Dim sClient As String 'Used in UserDefined reports
        Dim nDim As String

        ' Which file the group totals were last computed for; together with sLastAccount and
        ' sLastInvtDate it decides when PreGroupTotals runs again.
        Static iBabelFileNoSum As Long
        Static iBabelFileCounter As Long
        Static iBatchCounter As Long
        Static iPaymentCounter As Long
        Static iInvoiceCounter As Long
        ' The sentinels "xxxx" and "x" are there so the first payment read always differs from
        ' them and triggers a totals calculation.
        Static sLastAccount As String
        Static sLastInvtDate As String
        Static iImportFileCounter As Integer
        Static bNewPageGroup As Boolean
        Static bAdvanceToNext As Boolean

        eArgs.EOF = False
        Me.grPaymentInternationalHeader.Visible = False

        ' A zero file counter means a first call or a run that has already hit EOF, so every
        ' position is reset to the start.
        If iBabelFileCounter = 0 Then

            iBabelFileCounter = 1
            iBatchCounter = 1
            iPaymentCounter = 1
            iInvoiceCounter = 1
            sLastAccount = "xxxx"
            sLastInvtDate = "x"
            iBabelFileNoSum = 0
        End If

        ' Cleared on each call; it turns True only when an invoice row is found, and it is what
        ' breaks out of all four loops with the counters left in place.
        bAdvanceToNext = False

        Do While iBabelFileCounter <= oBabelFiles.Count

            ' iImportFileCounter records which file oBabelFile currently holds; when the file
            ' counter moves on, the sentinels are restored so totals are recomputed for the new
            ' file.
            If oBabelFile Is Nothing Then
                oBabelFile = oBabelFiles.Item(iBabelFileCounter)
                iImportFileCounter = 1
            Else
                If iImportFileCounter <> iBabelFileCounter Then
                    sLastAccount = "xxxx"
                    sLastInvtDate = "x"
                    oBabelFile = oBabelFiles.Item(iBabelFileCounter)
                    iImportFileCounter = iBabelFileCounter
                End If
            End If

            Do While iBatchCounter <= oBabelFile.Batches.Count

                oBatch = oBabelFile.Batches.Item(iBatchCounter)

                Do While iPaymentCounter <= oBatch.Payments.Count

                    oPayment = oBatch.Payments.Item(iPaymentCounter)

                    ' For a flagged payment, the invoice at iInvoiceCounter is taken and the
                    ' counter is moved past it before leaving. Example: with two invoices, call 1
                    ' yields invoice 1 (counter 2), call 2 yields invoice 2 (counter 3), and call
                    ' 3 skips the loop and moves to the next payment.
                    If oPayment.ToSpecialReport Then
                        Do While iInvoiceCounter <= oPayment.Invoices.Count
                            oInvoice = oPayment.Invoices.Item(iInvoiceCounter)

                            bNewPageGroup = False
                            bAdvanceToNext = True
                            iInvoiceCounter = iInvoiceCounter + 1
                            Exit Do
                        Loop
                    End If
                    If bAdvanceToNext Then
                        Exit Do
                    End If

                    ' The payment is used up or not flagged, so the next payment starts at its
                    ' first invoice and with a zero invoice total.
                    iPaymentCounter = iPaymentCounter + 1
                    iInvoiceCounter = 1
                    cInvoiceTotal = 0
                Loop
                If bAdvanceToNext Then
                    Exit Do
                End If

                ' The batch is used up, so the next batch starts at payment 1.
                iBatchCounter = iBatchCounter + 1
                iPaymentCounter = 1
            Loop
            If bAdvanceToNext Then
                Exit Do
            End If

            iBabelFileCounter = iBabelFileCounter + 1
            iBatchCounter = 1
        Loop

        ' All files are used up: EOF ends the report, and the counter set to 0 makes the next run
        ' start from the beginning.
        If iBabelFileCounter > oBabelFiles.Count Then

            eArgs.EOF = True
            iBabelFileCounter = 0

        Else

            Me.Fields("fldFileIndex").Value = iBabelFileCounter
            ' The filename is shown only when there is exactly one file and it has a name; a
            ' longer name keeps its last 36 characters behind "...". Otherwise both controls are
            ' hidden, and nothing here makes them visible again.
            If Not EmptyString(oBabelFile.FilenameIn) And oBabelFiles.Count = 1 Then
                If oBabelFile.FilenameIn.Length > 36 Then
                    Me.Fields("Filename").Value = "..." & Right(oBabelFile.FilenameIn, 36)
                Else
                    Me.Fields("Filename").Value = oBabelFile.FilenameIn
                End If
            Else
                Me.txtFilename.Visible = False
                Me.lblFilename.Visible = False
            End If
            ' DATE_Production is read as yyyymmdd (year from characters 1 to 4, month from 5 to 6,
            ' day from the last 2); the placeholder value compared here shows the current time
            ' instead.
            If oBabelFile.Batches(iBatchCounter).DATE_Production <> "19900101" Then
                Dim sProdDate As String = oBabelFile.Batches(iBatchCounter).DATE_Production
                Me.txtProdDate.Value = DateSerial(CInt(Left(sProdDate, 4)), CInt(Mid(sProdDate, 5, 2)), CInt(Right(sProdDate, 2)))
            Else
                Me.txtProdDate.Value = Now()
            End If

            'Fill the fields for all non-grouped data
            Me.Fields("Babelfile_ID").Value = oBabelFile.Index
            Me.Fields("Batch_ID").Value = oBatch.Index
            Me.Fields("Payment_ID").Value = oPayment.Index
            Me.Fields("Invoice_ID").Value = oInvoice.Index
            ' Per-payment group key; Str puts a leading space before positive numbers, which Trim
            ' removes, so file 2, batch 1, payment 5 gives "1-2-1-5".
            Me.Fields("Grouping").Value = "1-" & Trim(Str(oBabelFile.Index)) & "-" & Trim(Str(oBatch.Index)) & "-" & Trim(Str(oPayment.Index))
            'Initiate all variables
            sClient = ""
            nDim = ""


            sClient = oPayment.I_Client
            'Set the Client information to show only if populated in the file
            If sClient = vbNullString And nDim = vbNullString Then
                Me.lblClient.Visible = False

            Else
                Me.lblClient.Visible = True
                Me.Fields("fldClient").Value = sClient & " " & nDim
            End If


            ' Reads through the counters, which point at the same payment as oPayment.
            Me.Fields("I_Account").Value = oBabelFile.Batches(iBatchCounter).Payments(iPaymentCounter).I_Account

            ' A new group starts when the file or the account changes, or when the payment date
            ' changes and the break level is not 4. At level 4 the stored date is blanked, so a
            ' date change cannot start a new group.
            If iBabelFileCounter <> iBabelFileNoSum Or oPayment.I_Account <> sLastAccount Or (iBreakLevel <> 4 And oPayment.DATE_Payment <> sLastInvtDate) Then

                iBabelFileNoSum = iBabelFileCounter
                sLastAccount = oPayment.I_Account
                sLastInvtDate = oPayment.DATE_Payment
                If iBreakLevel = 4 Then
                    sLastInvtDate = ""
                End If
                PreGroupTotals(oPayment.I_Account, sLastInvtDate, iBabelFileCounter, iBatchCounter, iPaymentCounter)

                ' Undivided sums are shown divided by 100, so 12345 shows as 123.45.
                Me.Fields("fldTotalAmount").Value = cTotalTransferredAmount / 100
                Me.Fields("fldAmountStatement").Value = cTotalAccountAmount / 100
                Me.Fields("fldTransType").Value = bbGetPayCodeString(oBabelFile.Batches(iBatchCounter).Payments(iPaymentCounter).PayCode)
                Me.Fields("fldNoOfPayments").Value = nNoOfPayments
            End If

            'The following are used to sort out pages when grouping

            If iBreakLevel = 4 Or iBreakLevel = 0 Then
                Me.Fields("fldBreak").Value = Trim$(Str(iBabelFileCounter)) & oPayment.I_Account
            ElseIf iBreakLevel = 3 Then
                Me.Fields("fldBreak").Value = Trim$(Str(iBabelFileCounter)) & Trim$(Str(iBatchCounter)) & Trim$(Str(iPaymentCounter))
            Else
                Me.Fields("fldBreak").Value = Str(iBabelFileCounter) & oPayment.I_Account & oPayment.DATE_Payment
                Me.Fields("fldBreak").Value = vbNullString
            End If
            bNewPageGroup = False

            'Used to group payments.
            Me.Fields("fldPaymentIndex").Value = Val(Trim$(Str(iBatchCounter)) & Trim$(Str(iPaymentCounter)))

            ' Pay code 602 gets a fixed name; other names are cut to 30 characters.
            If oPayment.PayCode = "602" Then
                Me.Fields("E_Name").Value = "GIROMAIL"
            Else
                Me.Fields("E_Name").Value = Left(oPayment.E_Name, 30)
            End If

            Me.Fields("E_Adr1").Value = oPayment.E_Adr1
            Me.Fields("E_Adr2").Value = oPayment.E_Adr2
            ' When a city is present, zip and city are shown and Adr3 is hidden; otherwise only
            ' Adr3 is shown.
            If oPayment.E_City <> vbNullString Then
                'oPayment.E_Zip will be empty for all rejected payments to Norway
                Me.Fields("E_Zip").Value = oPayment.E_Zip
                Me.Fields("E_City").Value = oPayment.E_City
                Me.txtE_City.Visible = True
                Me.txtE_Zip.Visible = True
                Me.txtE_Adr3.Visible = False
            Else
                Me.Fields("E_Adr3").Value = oPayment.E_Adr3
                Me.txtE_City.Visible = False
                Me.txtE_Zip.Visible = False
                Me.txtE_Adr3.Visible = True
            End If

            ' Covers every flagged invoice of the whole payment, not only the current row, so
            ' flagged amounts of 1000 and 2550 show as 35.5 on each of that payment's rows.
            cInvoiceAmountPrPayment = 0
            For Each oPaymentInvoice As Invoice In oPayment.Invoices
                If oPaymentInvoice.ToSpecialReport Then
                    cInvoiceAmountPrPayment = cInvoiceAmountPrPayment + oPaymentInvoice.MON_InvoiceAmount / 100
                End If
            Next oPaymentInvoice
            Me.Fields("MON_TransferredAmount").Value = cInvoiceAmountPrPayment

            Me.Fields("E_Account").Value = oPayment.E_Account.Trim
            Me.Fields("REF_Bank2").Value = oPayment.REF_Bank2
            Me.Fields("REF_Bank1").Value = oPayment.REF_Bank1
            Me.Fields("REF_Own").Value = oPayment.REF_Own

            ' Bank info is shown if any one of branch, name or SWIFT is present; name "X", SWIFT
            ' "Y" and an empty branch give "X   BIC:Y ".
            If EmptyString(oPayment.BANK_BranchNo) And EmptyString(oPayment.BANK_Name) And EmptyString(oPayment.BANK_SWIFTCode) Then
                Me.txtBankInfo.Visible = False
                Me.lblBankInfo.Visible = False
            Else
                Me.txtBankInfo.Visible = True
                Me.lblBankInfo.Visible = True
                Me.Fields("fldBankInfo").Value = oPayment.BANK_Name & IIf(Not EmptyString(oPayment.BANK_SWIFTCode), "   BIC:" & oPayment.BANK_SWIFTCode, "") & " " & oPayment.BANK_BranchNo
            End If

            ' For outgoing files, payment status 0 shows blank, both payment and invoice at 1 show
            ' paid, both at 2 show error, and any mix (say payment 1, invoice 2) shows the
            ' order-error text. Val of a non-numeric code gives 0. Incoming files always show the
            ' incoming text.
            If oBabelFile.TypeOfTransaction = valdeNia.BabelFiles.TypeOfTransaction.TransactionType_Outgoing Then
                If Val(oPayment.StatusCode) = 0 Then
                    Me.Fields("fldStatus").Value = ""
                ElseIf Val(oPayment.StatusCode) = 1 And Val(oInvoice.StatusCode) = 1 Then
                    Me.Fields("fldStatus").Value = LRS(36059) 'Betalt
                ElseIf Val(oPayment.StatusCode) = 2 And Val(oInvoice.StatusCode) = 2 Then
                    Me.Fields("fldStatus").Value = LRS(36060) 'Feil
                Else
                    Me.Fields("fldStatus").Value = LRS(36061) 'Feil i oppdrag
                End If
            Else
                Me.Fields("fldStatus").Value = LRS(36062) 'Innbetaling
            End If

            Me.Fields("MON_TransferCurrency").Value = oBabelFile.Batches(iBatchCounter).Payments(iPaymentCounter).MON_InvoiceCurrency

            ' yyyymmdd strings sort in date order, so a plain string compare works; a value date
            ' not above the placeholder falls back to the payment date.
            If oPayment.DATE_Value > "19900101" Then
                Me.Fields("Date_Value").Value = StringToDate(oPayment.DATE_Value)
            Else
                Me.Fields("Date_Value").Value = StringToDate(oPayment.DATE_Payment)
            End If
            Me.Fields("fldFreetext").Value = Nothing

            Me.Fields("UniqueID").Value = Nothing
            Me.Fields("InvoiceAmount").Value = oInvoice.MON_InvoiceAmount / 100 'The amount of the invoice (not conflict amount in benytelsesgirans)

            iBabelfile_ID = Me.Fields("Babelfile_ID").Value
            iBatch_ID = Me.Fields("Batch_ID").Value
            iPayment_ID = Me.Fields("Payment_ID").Value
            iInvoice_ID = Me.Fields("Invoice_ID").Value

            ' Both totals use the transferred amount and fall back to the invoice amount when it
            ' is zero; the running total stays undivided, while the invoice total is divided by
            ' 100.
            If Not oInvoice Is Nothing Then

                ' Calculate cAccumulatedTotal
                If oInvoice.MON_TransferredAmount <> 0 Then
                    cRunningTotalAmount = cRunningTotalAmount + oInvoice.MON_TransferredAmount
                Else
                    cRunningTotalAmount = cRunningTotalAmount + oInvoice.MON_InvoiceAmount
                End If

                ' Calculate Invoicetotal
                If oInvoice.MON_TransferredAmount <> 0 Then
                    cInvoiceTotal = cInvoiceTotal + oInvoice.MON_TransferredAmount / 100
                Else
                    cInvoiceTotal = cInvoiceTotal + oInvoice.MON_InvoiceAmount / 100
                End If
                Me.Fields("fldInvoiceTotal").Value = cInvoiceTotal

                ' Find errors if any
                Me.Fields("fldErrorText").Value = ""
                ' Only entries of type "Error" are joined, each preceded by a space, so a
                ' non-empty text starts with a space.
                For Each oErrorObject As ErrorObject In oInvoice.ErrorObjects
                    If oErrorObject.ErrorType = "Error" Then
                        Me.Fields("fldErrorText").Value = Me.Fields("fldErrorText").Value & " " & oErrorObject.ErrorMessage
                    End If
                Next oErrorObject

                ' The prefix depends on the import format: OCR files get "KID: ",
                ' DanskeBankTeleService files get "FIK: ", others none.
                If Trim(oInvoice.Unique_Id) <> vbNullString Then
                    If oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.OCR Then
                        Me.Fields("UniqueID").Value = "KID: " & oInvoice.Unique_Id
                    ElseIf oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.DanskeBankTeleService Then
                        Me.Fields("UniqueID").Value = "FIK: " & oInvoice.Unique_Id

                    Else
                        Me.Fields("UniqueID").Value = oInvoice.Unique_Id
                    End If
                End If
                ' When there is no unique id but an invoice number exists, the number is shown
                ' with its LRS label.
                If Trim(oInvoice.InvoiceNo) <> vbNullString And EmptyString(oInvoice.Unique_Id) Then
                    Me.Fields("UniqueID").Value = LRS(60158) & " " & oInvoice.InvoiceNo 'Factura nr
                End If
                Me.txtInvoiceAmount.Visible = True
            End If

            ' Outgoing rows replace the Nothing set above with the invoice's own reference.
            If oBabelFile.TypeOfTransaction = valdeNia.BabelFiles.TypeOfTransaction.TransactionType_Outgoing Then
                Me.Fields("fldFreetext").Value = LRS(60072) & ": " & oInvoice.REF_Own
            End If

        End If

    End Sub
	''' <summary>
	''' Runs after FetchData for each row and uses the oInvoice it left behind. A new subreport is
	''' built every time: it holds all free texts joined by line breaks, or an empty text when there
	''' are none.
	''' </summary>
	Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        Dim rp_Sub_Freetext As New rp_Sub_Freetext
        Dim i As Long
        Dim sFreeText As String

        If oInvoice.Freetexts.Count > 0 Then
            sFreeText = ""

            For Each oFreetext In oInvoice.Freetexts
                sFreeText = sFreeText & oFreetext.Text
                sFreeText = sFreeText & vbNewLine

                i = i + 1
            Next oFreetext
            ' vbNewLine is two characters, so this strips the trailing break; texts "A" and "B"
            ' become "A", a break, then "B".
            If sFreeText.Length > 1 Then
                sFreeText = Left(sFreeText, Len(sFreeText) - 2)
            End If

            rp_Sub_Freetext.Label = LRS(40010)
            rp_Sub_Freetext.Text = sFreeText
            rp_Sub_Freetext.ReportFromDatabase = False
            Me.SubRptFreetext.Report = rp_Sub_Freetext

        Else
            rp_Sub_Freetext.ReportFromDatabase = False
            rp_Sub_Freetext.Text = ""
            Me.SubRptFreetext.Report = rp_Sub_Freetext
        End If
    End Sub
	''' <summary>
	''' Drops the current batch, payment and invoice references and zeroes the group sums, so a
	''' later run starts its totals from zero.
	''' </summary>
	Private Sub rp_992_GalbemexDetail_ReportEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportEnd

        If Not oBatch Is Nothing Then
            oBatch = Nothing
        End If

        If Not oPayment Is Nothing Then
            oPayment = Nothing
        End If

        If Not oInvoice Is Nothing Then
            oInvoice = Nothing
        End If


        ' reset to summarize correctly on future Payment_Groupfooters
        cTotalTransferredAmount = 0
        cTotalAccountAmount = 0
        nNoOfPayments = 0

    End Sub
    ''' <summary>
    ''' Scans forward from the given batch and payment to the end of the current file. It sums the
    ''' transferred and account amounts of flagged invoices on flagged payments and counts those
    ''' payments, leaving the results in class fields for FetchData.
    ''' </summary>
    Private Sub PreGroupTotals(ByVal sAccount As String, ByVal sDate As String, ByVal iBabelFiles As Long, ByVal iBatches As Long, ByVal iPayments As Long)
        ' Calculate AmountTotals
        ' For hvert nye oppdrag beregner vi FB totaler
        ' Calculates grandtotals for BabelFiles
        ' Used on Groupfooters and the total footer.

        Dim iPayment As Long
        Dim iBatch As Long
        Dim iInvoice As Long

        cTotalTransferredAmount = 0
        cTotalAccountAmount = 0
        nNoOfPayments = 0

        For iBatch = iBatches To oBabelFile.Batches.Count
            ' Only the first batch starts at the given payment; later batches start at 1. Starting
            ' at batch 1, payment 3 scans payments 3 onward there and then all payments of batch
            ' 2.
            For iPayment = IIf(iBatch = iBatches, iPayments, 1) To oBabelFile.Batches.Item(iBatch).Payments.Count
                ' Exit For leaves only the payment loop, so scanning carries on with the next
                ' batch's first payment.
                If oBabelFile.Batches.Item(iBatch).Payments.Item(iPayment).I_Account <> sAccount Then
                    Exit For
                End If
                If oBabelFile.Batches.Item(iBatch).Payments.Item(iPayment).ToSpecialReport Then
                    For iInvoice = 1 To oBabelFile.Batches.Item(iBatch).Payments.Item(iPayment).Invoices.Count
                        If oBabelFile.Batches.Item(iBatch).Payments.Item(iPayment).Invoices.Item(iInvoice).ToSpecialReport Then
                            If oBabelFile.Batches.Item(iBatch).Payments.Item(iPayment).Invoices.Item(iInvoice).MON_TransferredAmount <> 0 Then
                                cTotalTransferredAmount = cTotalTransferredAmount + oBabelFile.Batches.Item(iBatch).Payments.Item(iPayment).Invoices.Item(iInvoice).MON_TransferredAmount
                            Else
                                cTotalTransferredAmount = cTotalTransferredAmount + oBabelFile.Batches.Item(iBatch).Payments.Item(iPayment).Invoices.Item(iInvoice).MON_InvoiceAmount
                            End If
                            ' The account amount falls back to the invoice amount when it is zero,
                            ' just as the transferred amount does above.
                            If oBabelFile.Batches.Item(iBatch).Payments.Item(iPayment).Invoices.Item(iInvoice).MON_AccountAmount <> 0 Then
                                cTotalAccountAmount = cTotalAccountAmount + oBabelFile.Batches.Item(iBatch).Payments.Item(iPayment).Invoices.Item(iInvoice).MON_AccountAmount
                            Else
                                cTotalAccountAmount = cTotalAccountAmount + oBabelFile.Batches.Item(iBatch).Payments.Item(iPayment).Invoices.Item(iInvoice).MON_InvoiceAmount
                            End If
                        End If
                    Next iInvoice
                    ' A flagged payment is counted even if none of its invoices is flagged.
                    nNoOfPayments = nNoOfPayments + 1
                End If
            Next iPayment
        Next iBatch
    End Sub



    'Methods used to accept settings from BabelReports
    Public WriteOnly Property ReportName() As String
        Set(ByVal Value As String)
            sReportName = Value
        End Set
    End Property

    ''' <summary>
    ''' Read by ReportStart; the value "ErrorReport" enlarges the detail section.
    ''' </summary>
    Public WriteOnly Property Special() As String
        Set(ByVal Value As String)
            sSpecial = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before the run; FetchData reads it for group breaks and totals.
    ''' </summary>
    Public WriteOnly Property BreakLevel() As Integer
        Set(ByVal Value As Integer)
            iBreakLevel = Value
        End Set
    End Property

    Public WriteOnly Property UseLongDate() As Boolean
        Set(ByVal Value As Boolean)
            bUseLongDate = Value
        End Set
    End Property

    Public WriteOnly Property ReportNumber() As String
        Set(ByVal Value As String)
            sReportNumber = Value
        End Set
    End Property

    Public WriteOnly Property ReportFromDatabase() As Boolean
        Set(ByVal Value As Boolean)
            bReportFromDatabase = Value
        End Set
    End Property

    ''' <summary>
    ''' True only after NoData has fired during a run.
    ''' </summary>
    Public ReadOnly Property EmptyReport() As Boolean
        Get
            EmptyReport = bEmptyReport
        End Get
    End Property

    ''' <summary>
    ''' Must be assigned before the report runs; FetchData dereferences the collection on its first
    ''' call.
    ''' </summary>
    Public WriteOnly Property BabelFiles() As BabelFiles
        Set(ByVal Value As BabelFiles)
            oBabelFiles = Value
        End Set
    End Property

    Public WriteOnly Property ClientNumber() As String
        Set(ByVal Value As String)
            sClientNumber = Value
        End Set
    End Property

    Public WriteOnly Property ReportOnSelectedItems() As Boolean
        Set(ByVal Value As Boolean)
            bReportOnSelectedItems = Value
        End Set
    End Property

    Public WriteOnly Property IncludeOCR() As Boolean
        Set(ByVal Value As Boolean)
            bIncludeOCR = Value
        End Set
    End Property
    Public WriteOnly Property SQLServer() As Boolean
        '------------------------------------------------------
        'Indicate if we shall use SQLServer-querys or not
        '------------------------------------------------------
        Set(ByVal Value As Boolean)
            bSQLServer = Value
        End Set
    End Property

    Public WriteOnly Property PrintReport() As Boolean
        Set(ByVal value As Boolean)
            bPrintReport = value
        End Set
    End Property

    Public WriteOnly Property PrinterName() As String
        Set(ByVal value As String)
            sPrinterName = value
        End Set
    End Property

    Public WriteOnly Property AskForPrinter() As Boolean
        Set(ByVal value As Boolean)
            bAskForPrinter = value
        End Set
    End Property

End Class
#End If
