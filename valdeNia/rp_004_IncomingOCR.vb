Option Compare Text
Imports DataDynamics.ActiveReports.DataSources
Imports System.IO.Path
Imports System.Collections.Generic
''' <summary>
''' Report of incoming payments, read from in-memory files or from a database. The caller sets the
''' properties before running it. BreakLevel picks the grouping and ClientNumber limits the rows.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class rp_004_IncomingOCR
    Inherits DataDynamics.ActiveReports.ActiveReport

    ''' <summary>
    ''' Copies of the current row's ids. They are refreshed from the report fields at the end of
    ''' every FetchData that returns a row.
    ''' </summary>
    Dim iCompany_ID As Integer
    Dim iBabelfile_ID As Integer
    Dim iBatch_ID As Integer
    Dim iPayment_ID As Integer
    Dim iInvoice_ID As Integer
    ''' <summary>
    ''' Account of the current row. An empty string takes its place when the field holds DBNull.
    ''' </summary>
    Dim sI_Account As String
    ''' <summary>
    ''' Account whose client name was last looked up. ReportStart clears it, so the first row with
    ''' an account always triggers FindClientName.
    ''' </summary>
    Dim sOldI_Account As String
    ''' <summary>
    ''' Client name shown in the group header. It starts as the "client not identified" text set in
    ''' ReportStart and keeps the last name found while rows have no account.
    ''' </summary>
    Dim sClientInfo As String
    ''' <summary>
    ''' Declared apart from the other controls, but created in InitializeComponent and bound to the
    ''' Filename field like them.
    ''' </summary>
    Private WithEvents txtFilename As DataDynamics.ActiveReports.TextBox
    ''' <summary>
    ''' ReportStart sets these five flags from iBreakLevel and then uses them to hide header
    ''' controls and the group footer.
    ''' </summary>
    Dim bShowBatchfooterTotals As Boolean
    Dim bShowDATE_Production As Boolean
    Dim bShowClientName As Boolean
    Dim bShowI_Account As Boolean
    Dim bShowFilename As Boolean
    ''' <summary>
    ''' Collection read in memory mode. It is set through the BabelFiles property before the report
    ''' runs.
    ''' </summary>
    Dim oBabelFiles As BabelFiles
    ''' <summary>
    ''' Current file, batch, payment and invoice of the in-memory walk. They keep their values
    ''' between FetchData calls, and FetchData reads the row's values from them once its loops stop.
    ''' </summary>
    Dim oBabelFile As BabelFile
    Dim oBatch As Batch
    Dim oPayment As Payment
    Dim oInvoice As Invoice
    ''' <summary>
    ''' ReportStart sets it, and the first in-memory fetch clears it, which also resets the Static
    ''' position counters.
    ''' </summary>
    Dim bFirstTime As Boolean
    Dim bClientSpecificReport As Boolean
    Dim sReportName As String
    ''' <summary>
    ''' Compared with a fixed setting name in FetchData. Under Option Compare Text that comparison
    ''' ignores letter case.
    ''' </summary>
    Dim sSpecial As String
    ''' <summary>
    ''' Grouping choice. Values 0 to 6 and 999 pick the BreakField key in FetchData and the visible
    ''' header columns in ReportStart. Any other value gets an empty key like 0 but keeps the
    ''' subtotals shown.
    ''' </summary>
    Dim iBreakLevel As Int32
    Dim bUseLongDate As Boolean
    Dim sReportNumber As String
    ''' <summary>
    ''' When True, the rows come from the report's DataSource and FetchData only derives BreakField
    ''' and the header values. It must be set before DataInitialize runs.
    ''' </summary>
    Dim bReportFromDatabase As Boolean
    ''' <summary>
    ''' Set by the NoData event and read through EmptyReport.
    ''' </summary>
    Dim bEmptyReport As Boolean
    ''' <summary>
    ''' Optional filter compared with each payment's VB_ClientNo. An empty value lets all payments
    ''' through.
    ''' </summary>
    Dim sClientNumber As String
    Dim bSQLServer As Boolean = False


    Dim bIncludeOCR As Boolean
    ''' <summary>
    ''' Print settings, read in ReportEnd once the document is rendered.
    ''' </summary>
    Dim bPrintReport As Boolean
    Dim sPrinterName As String
    Dim bAskForPrinter As Boolean

    ''' <summary>
    ''' The constructor only builds the layout. The properties below are set afterwards and are
    ''' first read when the report runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Runs before the first fetch. The names added here must match the keys FetchData writes and
    ''' the DataField values of the text boxes, or the bound boxes stay blank.
    ''' </summary>
    Private Sub rp_004_IncomingOCR_DataInitialize(ByVal sender As Object, ByVal eArgs As System.EventArgs) Handles Me.DataInitialize

        ' BreakField is needed in both modes because grBatchHeader groups on it. The other fields
        ' are unbound and are filled in FetchData only when reading from memory.
        Me.Fields.Add("BreakField")

        ' In database mode these names come from the data source's columns instead, so they are
        ' not added as unbound fields.
        If Not bReportFromDatabase Then
            Me.Fields.Add("Company_ID")
            Me.Fields.Add("Babelfile_ID")
            Me.Fields.Add("Batch_ID")
            Me.Fields.Add("Payment_ID")
            Me.Fields.Add("Invoice_ID")
            Me.Fields.Add("Filename")
            Me.Fields.Add("DATE_Production")
            Me.Fields.Add("Paycode")
            Me.Fields.Add("I_Account")
            Me.Fields.Add("E_Account")
            Me.Fields.Add("E_Name")
            Me.Fields.Add("REF_Bank1")
            Me.Fields.Add("Unique_ID")
            Me.Fields.Add("MON_TransferCurrency")
            Me.Fields.Add("MON_TransferredAmount")
            Me.Fields.Add("Client")
        End If

    End Sub
    ''' <summary>
    ''' EmptyReport lets the caller see that nothing was found. Only the in-memory report is
    ''' cancelled.
    ''' </summary>
    Private Sub rp_004_IncomingOCR_NoData(ByVal sender As Object, ByVal eArgs As System.EventArgs) Handles Me.NoData
        bEmptyReport = True
        If Not bReportFromDatabase Then
            Me.Cancel()
        End If
    End Sub
    ''' <summary>
    ''' Runs before any fetch. It sets bFirstTime so FetchData starts from the first file, chooses
    ''' the visible columns from iBreakLevel and zeroes all totals.
    ''' </summary>
    Private Sub rp_004_IncomingOCR_ReportStart(ByVal sender As Object, ByVal eArgs As System.EventArgs) Handles Me.ReportStart

        ' bFirstTime makes the next in-memory FetchData start again from the first file, even if
        ' the Static counters still hold a position from an earlier run.
        bFirstTime = True
        ' Subtotals are shown by default. Only break level 0 turns them off.
        bShowBatchfooterTotals = True

        ' Levels 1 to 4 show the same columns and differ only in the BreakField key built in
        ' FetchData. Level 5 hides the account, level 6 shows only the date and the file name, and
        ' 999 shows everything.
        Select Case iBreakLevel
            Case 0
                ' Without grouping there is a single group, so a subtotal would only repeat the
                ' grand total.
                bShowBatchfooterTotals = False
                bShowDATE_Production = True
                bShowClientName = False
                bShowI_Account = False
                bShowFilename = False
            Case 1
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
                bShowFilename = False
            Case 2
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
                bShowFilename = False
            Case 3
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
                bShowFilename = False
            Case 4
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
                bShowFilename = False
            Case 5
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = False
                bShowFilename = False
            Case 6
                bShowDATE_Production = True
                bShowClientName = False
                bShowI_Account = False
                bShowFilename = True
            Case 999
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
                bShowFilename = True

            Case Else
                bShowDATE_Production = True
                bShowClientName = False
                bShowI_Account = False
                bShowFilename = False
        End Select

        ' The same short or long date format is used for the run date in the header and footer and
        ' for the production date, so they always match.
        If bUseLongDate Then
            Me.rptInfoPageHeaderDate.FormatString = "{RunDateTime:D}"
            Me.txtDATE_Production.OutputFormat = "D"
            Me.rptInfoPageFooterDate.FormatString = "{RunDateTime:D}"
        Else
            Me.rptInfoPageHeaderDate.FormatString = "{RunDateTime:d}"
            Me.txtDATE_Production.OutputFormat = "d"
            Me.rptInfoPageFooterDate.FormatString = "{RunDateTime:d}"
        End If

        ' Retrieve default pagesettingsvalues, to be able to set up
        ' correct values for header and footer
        Me.PageSettings.DefaultPaperSize = True
        ' Margins are set after the default paper settings are taken, so the printer defaults do
        ' not replace them.
        Me.PageSettings.DefaultPaperSource = True

        ' Margins are in inches. The 8.27 paper width less 1.0 left and 0.75 right leaves 6.52,
        ' just enough for the 6.5005 print width set in InitializeComponent.
        Me.PageSettings.Margins.Bottom = 1.0F
        Me.PageSettings.Margins.Left = 1.0F
        Me.PageSettings.Margins.Right = 0.75F
        Me.PageSettings.Margins.Top = 1.0F
        Me.PageSettings.Orientation = DataDynamics.ActiveReports.Document.PageOrientation.Portrait

        ' An empty ReportName gives a header of "OCR " followed by the translated text. Otherwise
        ' the caller's name replaces the designer default.
        If EmptyString(sReportName) Then
            Me.lblrptHeader.Text = "OCR " & LRS(40040)
        Else
            Me.lblrptHeader.Text = sReportName
        End If


        ' Only the counter with the Norwegian wording is ever shown.
        Me.rptInfoPageCounterGB.Visible = False
        Me.rptInfoPageCounterNO.Visible = True
        ' The Norwegian page counter moves right, toward where the hidden English counter sits.
        Me.rptInfoPageCounterNO.Left = 4

        Me.lblDate_Production.Text = LRS(40027)  'Dato
        Me.lblClient.Text = LRS(40030)           'Klientnavn
        Me.lblI_Account.Text = LRS(40020)        'Klientnr
        Me.lblE_Account.Text = LRS(40013)        'Kontonr
        Me.lblE_Name.Text = LRS(40071)           'Betalers navn
        Me.lblREF_Bank1.Text = LRS(40045)        'Meldingsfelt 1
        Me.lblKID.Text = LRS(40046)              'KID
        Me.lblCurrency.Text = LRS(40007)         'Currency 
        Me.lblAmount.Text = LRS(40021)          'Amount
        Me.lblBatchfooterAmount.Text = LRS(40104)      'Totalbeløp:  "Batchfooter/footer total amount" 
        Me.lblBatchfooterNoofPayments.Text = LRS(40105)  'Ant. transaksjoner: "Number of transactions" 
        Me.lblTotalAmount.Text = LRS(40104)     'Totalbeløp:  "Batchfooter/footer total amount" 
        Me.lblTotalNoOfPayments.Text = LRS(40106)       ' 40105 = Ant: Transaksjoner
        ' Clearing the cached account forces a fresh client lookup on the first row of each run.
        sOldI_Account = ""
        sClientInfo = LRS(40107)   ' Ikke identifisert klient

        ' Controls are only hidden here and never made visible again, so the designer's visible
        ' state is the starting point.
        If Not bShowBatchfooterTotals Then
            Me.grBatchFooter.Visible = False
        End If
        If Not bShowDATE_Production Then
            Me.txtDATE_Production.Visible = False
        End If
        If Not bShowClientName Then
            Me.txtClientName.Visible = False
        End If
        If Not bShowI_Account Then
            Me.txtI_Account.Visible = False
        End If
        If Not bShowFilename Then
            Me.txtFilename.Visible = False
        End If

        ' The running totals start at zero for each run. Detail_Format adds to them, and
        ' grBatchFooter_AfterPrint clears only the subtotals.
        Me.txtBatchfooterAmount.Value = 0
        Me.txtBatchfooterNoofPayments.Value = 0
        Me.txtTotalAmount.Value = 0
        Me.txtTotalNoOfPayments.Value = 0


    End Sub

    ''' <summary>
    ''' Each call yields at most one row. The Static counters keep the file, batch, payment and
    ''' invoice position between calls, so the nested loops resume where the previous call stopped
    ''' instead of restarting.
    ''' </summary>
    Private Sub rp_004_IncomingOCR_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles Me.FetchData
        ' Static locals in an instance method keep their values per report instance from one
        ' FetchData call to the next. That is what lets each call resume the walk.
        Static iBabelFileCounter As Integer
        Static iBabelFileCounter2 As Integer
        Static iBatchCounter As Integer
        Static iPaymentCounter As Integer
        Static iInvoiceCounter As Integer
        Static sOldClientNO As String
        Static sOldPayCode As String
        ' True when the loops have stopped on a payment and invoice that form the next row. False
        ' lets the loops move on.
        Dim bx As Boolean

        If Not bReportFromDatabase Then
            ' Fetch data from oBabelFile

            iPaymentCounter = iPaymentCounter + 1

            ' On the first fetch after ReportStart every counter starts at 1. This discards the
            ' increment just made and any position left from an earlier run.
            If bFirstTime Then
                bFirstTime = False
                iBabelFileCounter = 1
                iBatchCounter = 1
                iPaymentCounter = 1
                iInvoiceCounter = 1
            End If

            ' Ikke bruk loopvariabel i For Each i For/Next;

            Do While iBabelFileCounter <= oBabelFiles.Count
                ' While no file is loaded, the file at the current counter is taken and the inner
                ' counters are left as they are.
                If oBabelFile Is Nothing Then
                    oBabelFile = oBabelFiles.Item(iBabelFileCounter)
                    iBabelFileCounter2 = iBabelFileCounter
                Else
                    ' iBabelFileCounter2 records which file oBabelFile holds. When the outer
                    ' counter has moved on, the batch, payment and invoice positions restart at 1
                    ' for the new file.
                    If iBabelFileCounter2 <> iBabelFileCounter Then
                        iBatchCounter = 1
                        iPaymentCounter = 1
                        iInvoiceCounter = 1
                        sOldClientNO = "xxxx"
                        sOldPayCode = "x"
                        oBabelFile = oBabelFiles.Item(iBabelFileCounter)
                        iBabelFileCounter2 = iBabelFileCounter
                    End If
                End If

                ' Each loop starts from its stored counter rather than 1, so a call carries on
                ' inside the batch and payment where the last row was found.
                Do While iBatchCounter <= oBabelFile.Batches.Count
                    oBatch = oBabelFile.Batches.Item(iBatchCounter)
                    ' Each call first advances iPaymentCounter by one, so once a row for a payment
                    ' is emitted, the next call moves to the following payment. A payment
                    ' therefore gives at most one row, built from its first invoice with
                    ' MATCH_Original set.
                    Do While iPaymentCounter <= oBatch.Payments.Count
                        oPayment = oBatch.Payments.Item(iPaymentCounter)
                        ' Under this special setting the reference column heading is replaced.
                        If sSpecial = "SELVATIX_SE" Then
                            lblREF_Bank1.Text = LRS(60086) '- "KID"
                        End If
                        ' Only paycodes 510 to 517 are reported unless the special setting below
                        ' is active. Val returns 0 for a non-numeric paycode, so such payments
                        ' fall outside the range.
                        If Val(oPayment.PayCode) < 510 Or Val(oPayment.PayCode) > 517 Then
                            'Change 30.04.2008:
                            ' If Correct Client then include everything
                            If sSpecial = "SELVATIX_SE" Then
                                ' With the special setting, a payment outside the paycode range is
                                ' handled exactly like one inside it.
                                bx = True
                                iInvoiceCounter = 1
                            Else
                                ' This branch moves to the next payment itself, so bx stays False
                                ' and the client check below must not advance the counter again.
                                iPaymentCounter = iPaymentCounter + 1
                                ' Setting the invoice counter past the last invoice keeps the
                                ' invoice loop below from running for this payment.
                                iInvoiceCounter = oPayment.Invoices.Count + 1
                                bx = False
                            End If

                        Else
                            bx = True
                            iInvoiceCounter = 1
                        End If
                        ' - Special clientnumber
                        ' +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                        ' dvs. klientene må ha samme format i feltet
                        ' +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                        Dim bCorrectClient As Boolean

                        bCorrectClient = False

                        ' With no client number set, every payment passes. Otherwise VB_ClientNo
                        ' must equal it exactly, so both must use the same format.
                        If Not EmptyString(sClientNumber) Then
                            ' Option Compare Text makes this equality ignore letter case, so
                            ' "ab12" matches "AB12".
                            If oPayment.VB_ClientNo = sClientNumber Then
                                bCorrectClient = True
                            End If
                        Else
                            bCorrectClient = True
                        End If

                        If bCorrectClient Then
                            ' Invoices are scanned from iInvoiceCounter. The loop stops on the
                            ' first one with MATCH_Original and leaves the counter on it, so
                            ' oInvoice becomes the row's invoice.
                            Do While iInvoiceCounter <= oPayment.Invoices.Count

                                oInvoice = oPayment.Invoices.Item(iInvoiceCounter)

                                If oInvoice.MATCH_Original Then


                                    bx = True
                                    Exit Do
                                Else
                                    iInvoiceCounter = iInvoiceCounter + 1
                                End If

                            Loop
                            ' No matching invoice was found, so the payment is skipped. This
                            ' includes a payment with no invoices, where the counter starts at 1
                            ' against a count of 0.
                            If bx And iInvoiceCounter > oPayment.Invoices.Count Then
                                bx = False
                                iPaymentCounter = iPaymentCounter + 1
                            End If
                        Else
                            ' bx is True only on paths that have not yet moved past this payment,
                            ' so the counter advances exactly once for each rejected payment.
                            If bx Then
                                iPaymentCounter = iPaymentCounter + 1
                            End If
                            bx = False
                            ' Resets the counter for the next payment, whose paycode check sets it
                            ' again anyway.
                            iInvoiceCounter = 1
                        End If

                        If bx Then
                            'if not, we will continue "Do while iPaymentCounter..."
                            Exit Do
                        End If
                    Loop

                    ' The row was found inside this batch. Leaving now keeps iBatchCounter on it
                    ' for the next call.
                    If bx Then
                        'if not, we will continue "do while etc...."
                        Exit Do
                    End If

                    ' The batch is used up, so the walk moves to the next batch and starts at its
                    ' first payment.
                    iBatchCounter = iBatchCounter + 1
                    iPaymentCounter = 1
                Loop

                If bx Then
                    'if not, we will continue "with etc...."
                    Exit Do
                End If
                ' The file is used up. The payment counter was already reset when its last batch
                ' ended, and the file-change check at the top resets the rest when the next file
                ' is loaded.
                iBabelFileCounter = iBabelFileCounter + 1
                iBatchCounter = 1
            Loop

            ' Running past the last file ends the data. This also holds for an empty file
            ' collection, where the counter starts at 1 against a count of 0.
            If iBabelFileCounter > oBabelFiles.Count Then
                ' The next run starts over because ReportStart sets bFirstTime, which puts this
                ' counter back to 1.
                eArgs.EOF = True
                iBabelFileCounter = 0
                Exit Sub

            End If

            ' The company id comes from the payment's profile when the file uses profiles.
            ' Company_ID is later copied into an Integer, so the "1" string is converted there.
            If oBabelFile.VB_ProfileInUse Then
                Me.Fields("Company_ID").Value = oPayment.VB_Profile.Company_ID
            Else
                ' Without a profile the company id defaults to 1.
                Me.Fields("Company_ID").Value = "1"
            End If
            ' These Index values feed the BreakField keys of levels 2, 3 and 6.
            Me.Fields("Babelfile_ID").Value = oBabelFile.Index
            Me.Fields("Batch_ID").Value = oBatch.Index
            Me.Fields("Payment_ID").Value = oPayment.Index
            Me.Fields("Invoice_ID").Value = oInvoice.Index

            ' Only the last 20 characters of the path are kept, so a long path shows its tail with
            ' the file name.
            Me.Fields("Filename").Value = Right(oBabelFile.FilenameIn, 20)

            ' Stored as the raw string. It is turned into a date for the header later in this
            ' method.
            Me.Fields("DATE_Production").Value = oBabelFile.DATE_Production
            Me.Fields("Paycode").Value = oPayment.PayCode
            Me.Fields("I_Account").Value = oPayment.I_Account
            Me.Fields("E_Account").Value = oPayment.E_Account

            Me.Fields("E_Name").Value = oPayment.E_Name
            Me.Fields("REF_Bank1").Value = oPayment.REF_Bank1
            Me.Fields("Unique_ID").Value = oInvoice.Unique_Id

            Me.Fields("MON_TransferCurrency").Value = oPayment.MON_TransferCurrency
            ' Amounts are held in hundredths, so 12345 is shown as 123.45.
            Me.Fields("MON_TransferredAmount").Value = oPayment.MON_TransferredAmount / 100

            ' Level 5 groups on this value.
            Me.Fields("Client").Value = oPayment.VB_Client

            eArgs.EOF = False

        End If

        ' set kontroll-felt for gruppering
        ' =================================
        ' iBreaklevel:
        ' 0: ingen grupperinger
        ' 1: klient
        ' 2: klient - mappe
        ' 3: klient - mappe - oppdrag
        ' 4: klient - konto
        ' 5: klient
        ' 6: mappe
        ' 999: klient - mappe - oppdrag - konto
        ' =================================

        If Not eArgs.EOF Then
            ' grBatchHeader groups on BreakField and starts a new page before each group. Every
            ' change of this key therefore gives a new page, a new header and a new subtotal.
            Select Case iBreakLevel
                ' An empty key puts every row in one group, so there is only one header and one
                ' page break.
                Case 0
                    Me.Fields("BreakField").Value = ""
                Case 1
                    ' The key joins account and production date, so one account on two production
                    ' dates forms two groups.
                    Me.Fields("BreakField").Value = Me.Fields("I_Account").Value & Me.Fields("DATE_Production").Value
                Case 2
                    ' Str puts a leading space before positive numbers, hence the Trim. File 3,
                    ' batch 2 gives "3-2".
                    Me.Fields("BreakField").Value = Trim(Str(Me.Fields("BabelFile_ID").Value)) & "-" & Trim(Str(Me.Fields("Batch_ID").Value))
                Case 3
                    Me.Fields("BreakField").Value = Trim(Str(Me.Fields("BabelFile_ID").Value)) & "-" & Trim(Str(Me.Fields("Batch_ID").Value)) & "-" & Trim(Str(Me.Fields("Payment_ID").Value))
                Case 4
                    ' Unlike level 1, the date is not part of the key, so all dates of one account
                    ' share a group.
                    Me.Fields("BreakField").Value = Me.Fields("I_Account").Value
                Case 5
                    Me.Fields("BreakField").Value = Me.Fields("Client").Value
                Case 6
                    ' Gives one group per file, and at this level the header shows the file name.
                    Me.Fields("BreakField").Value = Me.Fields("BabelFile_ID").Value.ToString
                Case 999
                Case Else
                    Me.Fields("BreakField").Value = ""
            End Select

            ' These run in both modes, so in database mode the data source must supply the same
            ' column names.
            iCompany_ID = Me.Fields("Company_ID").Value
            iBabelfile_ID = Me.Fields("Babelfile_ID").Value
            iBatch_ID = Me.Fields("Batch_ID").Value
            iPayment_ID = Me.Fields("Payment_ID").Value
            iInvoice_ID = Me.Fields("Invoice_ID").Value

            ' Database rows can hold DBNull here.
            If Not IsDBNull(Me.Fields("I_Account").Value) Then
                sI_Account = Me.Fields("I_Account").Value
            Else
                sI_Account = ""
            End If

            ' only lookup clientname if the client has changed
            If sI_Account <> sOldI_Account And Not EmptyString(sI_Account) Then
                sClientInfo = FindClientName(sI_Account, False)
                sOldI_Account = sI_Account

            End If
            ' Set on every row because the header box is unbound and takes its text only from
            ' here.
            Me.txtClientName.Value = sClientInfo

            ' DATE_Production to Date
            ' -----------------------
            Dim sTmpString As String
            ' DateSerial takes the pieces as numbers. An out-of-range month or day rolls into the
            ' next month or year rather than failing.
            sTmpString = Me.Fields("DATE_Production").Value
            ' DATE_Production is read as a yyyymmdd string: the first four characters are the
            ' year, the next two the month and the last two the day.
            Me.txtDATE_Production.Value = DateSerial(Left(sTmpString, 4), Mid(sTmpString, 5, 2), Microsoft.VisualBasic.Right(sTmpString, 2))

            ' Change paycode 602 to Giromail
            If Me.Fields("Paycode").Value = "602" Then
                Me.txtE_Name.Value = "GIROMAIL"
            Else
                Me.txtE_Name.Value = Me.Fields("E_Name").Value
            End If


        End If

    End Sub
    ''' <summary>
    ''' Totals are summed from the displayed amount, already divided by 100, once per detail row.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format

        ' Sums the box bound to MON_TransferredAmount, which is already in whole units. Rows of
        ' 123.45 and 10.00 give a subtotal of 133.45 with a count of 2.
        Me.txtBatchfooterAmount.Value = Me.txtBatchfooterAmount.Value + Me.txtMON_P_TransferredAmount.Value
        Me.txtBatchfooterNoofPayments.Value = Me.txtBatchfooterNoofPayments.Value + 1
        Me.txtTotalAmount.Value = Me.txtTotalAmount.Value + Me.txtMON_P_TransferredAmount.Value
        Me.txtTotalNoOfPayments.Value = Me.txtTotalNoOfPayments.Value + 1

    End Sub
    ''' <summary>
    ''' Subtotals are cleared only after the group footer has printed, so each footer shows the sum
    ''' of its own group. The grand totals are never cleared during a run.
    ''' </summary>
    Private Sub grBatchFooter_AfterPrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles grBatchFooter.AfterPrint
        Me.txtBatchfooterAmount.Value = 0
        Me.txtBatchfooterNoofPayments.Value = 0
    End Sub

    ''' <summary>
    ''' Used as the header title. An empty value falls back to the built-in title.
    ''' </summary>
    WriteOnly Property ReportName() As String
        Set(ByVal Value As String)
            sReportName = Value
        End Set
    End Property
    ''' <summary>
    ''' Only the one setting name checked in FetchData changes behaviour.
    ''' </summary>
    WriteOnly Property Special() As String
        Set(ByVal Value As String)
            sSpecial = Value
        End Set
    End Property
    ''' <summary>
    ''' Read in ReportStart and FetchData, so it must be set before the report runs.
    ''' </summary>
    WriteOnly Property BreakLevel() As Int32
        Set(ByVal Value As Int32)
            iBreakLevel = Value
        End Set
    End Property
    ''' <summary>
    ''' True selects the long date format "D", False the short format "d".
    ''' </summary>
    WriteOnly Property UseLongDate() As Boolean
        Set(ByVal Value As Boolean)
            bUseLongDate = Value
        End Set
    End Property
    WriteOnly Property ReportNumber() As String
        Set(ByVal Value As String)
            sReportNumber = Value
        End Set
    End Property
    ''' <summary>
    ''' Must be set before the run, because DataInitialize, NoData and FetchData all branch on it.
    ''' </summary>
    WriteOnly Property ReportFromDatabase() As Boolean
        Set(ByVal Value As Boolean)
            bReportFromDatabase = Value
        End Set
    End Property

    ''' <summary>
    ''' True once the NoData event has fired. Nothing in this class sets it back to False.
    ''' </summary>
    ReadOnly Property EmptyReport() As Boolean
        Get
            EmptyReport = bEmptyReport
        End Get
    End Property

    ''' <summary>
    ''' Needed in memory mode. FetchData reads its Count and Item on every call.
    ''' </summary>
    WriteOnly Property BabelFiles() As BabelFiles
        Set(ByVal Value As BabelFiles)
            oBabelFiles = Value
        End Set
    End Property
    ''' <summary>
    ''' An empty string means no client filter.
    ''' </summary>
    WriteOnly Property ClientNumber() As String
        Set(ByVal Value As String)
            sClientNumber = Value
        End Set
    End Property
    WriteOnly Property IncludeOCR() As Boolean
        Set(ByVal Value As Boolean)
            bIncludeOCR = Value
        End Set
    End Property

    WriteOnly Property SQLServer() As Boolean
        Set(ByVal Value As Boolean)
            bSQLServer = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, ReportEnd sends the rendered document to the printer.
    ''' </summary>
    WriteOnly Property PrintReport() As Boolean
        Set(ByVal Value As Boolean)
            bPrintReport = Value
        End Set
    End Property
    ''' <summary>
    ''' An empty value or "Default" keeps the current printer.
    ''' </summary>
    WriteOnly Property PrinterName() As String
        Set(ByVal Value As String)
            sPrinterName = Value
        End Set
    End Property
    ''' <summary>
    ''' Passed as the first argument of Document.Print, where it decides whether the print dialog
    ''' appears.
    ''' </summary>
    WriteOnly Property AskForPrinter() As Boolean
        Set(ByVal Value As Boolean)
            bAskForPrinter = Value
        End Set
    End Property


    ''' <summary>
    ''' When the filename is shown it takes the account's place on the second header line. The
    ''' account label is moved left and reused as the file label, and the account text is hidden.
    ''' </summary>
    Private Sub grBatchHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles grBatchHeader.Format
        ' Runs for each group header. The placement is absolute, so repeating it gives the same
        ' layout each time.
        Dim pt As System.Drawing.PointF
        Dim sz As System.Drawing.SizeF
        ' txtFilename is visible only at break levels 6 and 999. The box is widened to 4.5
        ' starting at x 1.5, so it reaches 6.0 and covers the account's old spot at 4.5. That is
        ' why the account is hidden even at level 999.
        If Me.txtFilename.Visible Then
            pt.X = 1.5F
            pt.Y = 0.3F
            Me.txtFilename.Location = pt
            sz.Height = 0.19F
            sz.Width = 4.5F

            Me.txtFilename.Size = sz
            pt.X = 0.125F
            pt.Y = 0.3F
            Me.lblI_Account.Location = pt
            ' The account label now carries the file-name text from LRS.
            Me.lblI_Account.Value = LRS(20007)
            Me.txtI_Account.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Printing happens after the document is rendered. An empty name or "Default" keeps the
    ''' printer's default, and bAskForPrinter decides whether the print dialog is shown.
    ''' </summary>
    Private Sub rptPrint_ReportEnd(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ReportEnd

        If bPrintReport Then
            ' Under Option Compare Text, "default" in any letter case also keeps the printer's
            ' default.
            If Not EmptyString(sPrinterName) And sPrinterName <> "Default" Then
                Me.Document.Printer.PrinterName = sPrinterName
            End If
            ' Printing at ReportEnd means all pages exist before the document is sent to the
            ' printer.
            Me.Document.Print(bAskForPrinter, False, False)
        End If
    End Sub


    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rp_004_IncomingOCR))
        Dim OleDBDataSource1 As DataDynamics.ActiveReports.DataSources.OleDBDataSource = New DataDynamics.ActiveReports.DataSources.OleDBDataSource
        Me.PageHeader1 = New DataDynamics.ActiveReports.PageHeader
        Me.lblrptHeader = New DataDynamics.ActiveReports.Label
        Me.rptInfoPageHeaderDate = New DataDynamics.ActiveReports.ReportInfo
        Me.linePageHeader = New DataDynamics.ActiveReports.Line
        Me.Detail = New DataDynamics.ActiveReports.Detail
        Me.txtE_Account = New DataDynamics.ActiveReports.TextBox
        Me.txtE_Name = New DataDynamics.ActiveReports.TextBox
        Me.txtREF_Bank1 = New DataDynamics.ActiveReports.TextBox
        Me.txtUniqueID = New DataDynamics.ActiveReports.TextBox
        Me.txtCurrency = New DataDynamics.ActiveReports.TextBox
        Me.txtMON_P_TransferredAmount = New DataDynamics.ActiveReports.TextBox
        Me.PageFooter1 = New DataDynamics.ActiveReports.PageFooter
        Me.rptInfoPageFooterDate = New DataDynamics.ActiveReports.ReportInfo
        Me.rptInfoPageCounterNO = New DataDynamics.ActiveReports.ReportInfo
        Me.rptInfoPageCounterGB = New DataDynamics.ActiveReports.ReportInfo
        Me.grBabelFileHeader = New DataDynamics.ActiveReports.GroupHeader
        Me.grBabelFileFooter = New DataDynamics.ActiveReports.GroupFooter
        Me.LineBabelFileFooter2 = New DataDynamics.ActiveReports.Line
        Me.LineBabelFileFooter1 = New DataDynamics.ActiveReports.Line
        Me.txtTotalNoOfPayments = New DataDynamics.ActiveReports.TextBox
        Me.lblTotalNoOfPayments = New DataDynamics.ActiveReports.Label
        Me.txtTotalAmount = New DataDynamics.ActiveReports.TextBox
        Me.lblTotalAmount = New DataDynamics.ActiveReports.Label
        Me.grBatchHeader = New DataDynamics.ActiveReports.GroupHeader
        Me.shapeBatchHeader = New DataDynamics.ActiveReports.Shape
        Me.txtI_Account = New DataDynamics.ActiveReports.TextBox
        Me.txtDATE_Production = New DataDynamics.ActiveReports.TextBox
        Me.txtClientName = New DataDynamics.ActiveReports.TextBox
        Me.lblDate_Production = New DataDynamics.ActiveReports.Label
        Me.lblClient = New DataDynamics.ActiveReports.Label
        Me.lblI_Account = New DataDynamics.ActiveReports.Label
        Me.lblE_Name = New DataDynamics.ActiveReports.Label
        Me.lblE_Account = New DataDynamics.ActiveReports.Label
        Me.lblREF_Bank1 = New DataDynamics.ActiveReports.Label
        Me.lblKID = New DataDynamics.ActiveReports.Label
        Me.lblCurrency = New DataDynamics.ActiveReports.Label
        Me.lblAmount = New DataDynamics.ActiveReports.Label
        Me.txtFilename = New DataDynamics.ActiveReports.TextBox
        Me.grBatchFooter = New DataDynamics.ActiveReports.GroupFooter
        Me.lblBatchfooterAmount = New DataDynamics.ActiveReports.Label
        Me.txtBatchfooterAmount = New DataDynamics.ActiveReports.TextBox
        Me.lblBatchfooterNoofPayments = New DataDynamics.ActiveReports.Label
        Me.txtBatchfooterNoofPayments = New DataDynamics.ActiveReports.TextBox
        Me.LineBatchFooter1 = New DataDynamics.ActiveReports.Line
        CType(Me.lblrptHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rptInfoPageHeaderDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtE_Account, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtE_Name, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtREF_Bank1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUniqueID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCurrency, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMON_P_TransferredAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rptInfoPageFooterDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rptInfoPageCounterNO, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rptInfoPageCounterGB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalNoOfPayments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTotalNoOfPayments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTotalAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtI_Account, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDATE_Production, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClientName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblDate_Production, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblClient, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblI_Account, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblE_Name, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblE_Account, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblREF_Bank1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblKID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblCurrency, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFilename, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblBatchfooterAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBatchfooterAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblBatchfooterNoofPayments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBatchfooterNoofPayments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'PageHeader1
        '
        Me.PageHeader1.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.lblrptHeader, Me.rptInfoPageHeaderDate, Me.linePageHeader})
        Me.PageHeader1.Height = 0.4479167!
        Me.PageHeader1.Name = "PageHeader1"
        '
        'lblrptHeader
        '
        Me.lblrptHeader.Height = 0.2951389!
        Me.lblrptHeader.HyperLink = Nothing
        Me.lblrptHeader.Left = 1.3!
        Me.lblrptHeader.Name = "lblrptHeader"
        Me.lblrptHeader.Style = "font-size: 18pt; text-align: center"
        Me.lblrptHeader.Text = "Incoming payments"
        Me.lblrptHeader.Top = 0.0!
        Me.lblrptHeader.Width = 3.641667!
        '
        'rptInfoPageHeaderDate
        '
        Me.rptInfoPageHeaderDate.CanGrow = False
        Me.rptInfoPageHeaderDate.FormatString = "{RunDateTime:}"
        Me.rptInfoPageHeaderDate.Height = 0.1875!
        Me.rptInfoPageHeaderDate.Left = 5.3125!
        Me.rptInfoPageHeaderDate.Name = "rptInfoPageHeaderDate"
        Me.rptInfoPageHeaderDate.Style = "text-align: right"
        Me.rptInfoPageHeaderDate.Top = 0.0!
        Me.rptInfoPageHeaderDate.Width = 1.1875!
        '
        'linePageHeader
        '
        Me.linePageHeader.Height = 0.0!
        Me.linePageHeader.Left = 0.0!
        Me.linePageHeader.LineWeight = 1.0!
        Me.linePageHeader.Name = "linePageHeader"
        Me.linePageHeader.Top = 0.375!
        Me.linePageHeader.Width = 6.5!
        Me.linePageHeader.X1 = 0.0!
        Me.linePageHeader.X2 = 6.5!
        Me.linePageHeader.Y1 = 0.375!
        Me.linePageHeader.Y2 = 0.375!
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.txtE_Account, Me.txtE_Name, Me.txtREF_Bank1, Me.txtUniqueID, Me.txtCurrency, Me.txtMON_P_TransferredAmount})
        Me.Detail.Height = 0.21875!
        Me.Detail.Name = "Detail"
        '
        'txtE_Account
        '
        Me.txtE_Account.DataField = "E_Account"
        Me.txtE_Account.Height = 0.15!
        Me.txtE_Account.Left = 0.0!
        Me.txtE_Account.Name = "txtE_Account"
        Me.txtE_Account.Style = "font-size: 8pt"
        Me.txtE_Account.Text = "txtE_Account"
        Me.txtE_Account.Top = 0.0!
        Me.txtE_Account.Width = 1.0!
        '
        'txtE_Name
        '
        Me.txtE_Name.DataField = "E_Name"
        Me.txtE_Name.Height = 0.15!
        Me.txtE_Name.Left = 1.0!
        Me.txtE_Name.Name = "txtE_Name"
        Me.txtE_Name.Style = "font-size: 8pt"
        Me.txtE_Name.Text = "txtE_Name"
        Me.txtE_Name.Top = 0.0!
        Me.txtE_Name.Width = 1.5!
        '
        'txtREF_Bank1
        '
        Me.txtREF_Bank1.DataField = "REF_Bank1"
        Me.txtREF_Bank1.Height = 0.15!
        Me.txtREF_Bank1.Left = 2.5!
        Me.txtREF_Bank1.Name = "txtREF_Bank1"
        Me.txtREF_Bank1.OutputFormat = resources.GetString("txtREF_Bank1.OutputFormat")
        Me.txtREF_Bank1.Style = "font-size: 8pt"
        Me.txtREF_Bank1.Text = "txtREF_Bank1"
        Me.txtREF_Bank1.Top = 0.0!
        Me.txtREF_Bank1.Width = 1.0!
        '
        'txtUniqueID
        '
        Me.txtUniqueID.DataField = "Unique_ID"
        Me.txtUniqueID.Height = 0.15!
        Me.txtUniqueID.Left = 3.5!
        Me.txtUniqueID.Name = "txtUniqueID"
        Me.txtUniqueID.Style = "font-size: 8pt"
        Me.txtUniqueID.Text = "txtUniqueID"
        Me.txtUniqueID.Top = 0.0!
        Me.txtUniqueID.Width = 1.55!
        '
        'txtCurrency
        '
        Me.txtCurrency.DataField = "MON_TransferCurrency"
        Me.txtCurrency.Height = 0.15!
        Me.txtCurrency.Left = 5.05!
        Me.txtCurrency.Name = "txtCurrency"
        Me.txtCurrency.Style = "font-size: 8pt"
        Me.txtCurrency.Text = "Cur"
        Me.txtCurrency.Top = 0.0!
        Me.txtCurrency.Width = 0.35!
        '
        'txtMON_P_TransferredAmount
        '
        Me.txtMON_P_TransferredAmount.DataField = "MON_TransferredAmount"
        Me.txtMON_P_TransferredAmount.Height = 0.125!
        Me.txtMON_P_TransferredAmount.Left = 5.4!
        Me.txtMON_P_TransferredAmount.Name = "txtMON_P_TransferredAmount"
        Me.txtMON_P_TransferredAmount.OutputFormat = resources.GetString("txtMON_P_TransferredAmount.OutputFormat")
        Me.txtMON_P_TransferredAmount.Style = "font-size: 8pt; text-align: right"
        Me.txtMON_P_TransferredAmount.Text = "txtMON_P_TransferredAmount"
        Me.txtMON_P_TransferredAmount.Top = 0.0!
        Me.txtMON_P_TransferredAmount.Width = 1.0625!
        '
        'PageFooter1
        '
        Me.PageFooter1.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.rptInfoPageFooterDate, Me.rptInfoPageCounterNO, Me.rptInfoPageCounterGB})
        Me.PageFooter1.Height = 0.25!
        Me.PageFooter1.Name = "PageFooter1"
        '
        'rptInfoPageFooterDate
        '
        Me.rptInfoPageFooterDate.CanGrow = False
        Me.rptInfoPageFooterDate.FormatString = "{RunDateTime:}"
        Me.rptInfoPageFooterDate.Height = 0.1875!
        Me.rptInfoPageFooterDate.Left = 0.0!
        Me.rptInfoPageFooterDate.Name = "rptInfoPageFooterDate"
        Me.rptInfoPageFooterDate.Style = ""
        Me.rptInfoPageFooterDate.Top = 0.0!
        Me.rptInfoPageFooterDate.Width = 2.0!
        '
        'rptInfoPageCounterNO
        '
        Me.rptInfoPageCounterNO.FormatString = "Side {PageNumber} av {PageCount}"
        Me.rptInfoPageCounterNO.Height = 0.188!
        Me.rptInfoPageCounterNO.Left = 3.0!
        Me.rptInfoPageCounterNO.Name = "rptInfoPageCounterNO"
        Me.rptInfoPageCounterNO.Style = "text-align: right"
        Me.rptInfoPageCounterNO.Top = 0.0!
        Me.rptInfoPageCounterNO.Width = 2.25!
        '
        'rptInfoPageCounterGB
        '
        Me.rptInfoPageCounterGB.FormatString = "Page {PageNumber} of {PageCount}"
        Me.rptInfoPageCounterGB.Height = 0.188!
        Me.rptInfoPageCounterGB.Left = 4.0!
        Me.rptInfoPageCounterGB.Name = "rptInfoPageCounterGB"
        Me.rptInfoPageCounterGB.Style = "text-align: right"
        Me.rptInfoPageCounterGB.Top = 0.0!
        Me.rptInfoPageCounterGB.Width = 2.25!
        '
        'grBabelFileHeader
        '
        Me.grBabelFileHeader.CanShrink = True
        Me.grBabelFileHeader.GroupKeepTogether = DataDynamics.ActiveReports.GroupKeepTogether.All
        Me.grBabelFileHeader.Height = 0.0625!
        Me.grBabelFileHeader.Name = "grBabelFileHeader"
        '
        'grBabelFileFooter
        '
        Me.grBabelFileFooter.CanShrink = True
        Me.grBabelFileFooter.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.LineBabelFileFooter2, Me.LineBabelFileFooter1, Me.txtTotalNoOfPayments, Me.lblTotalNoOfPayments, Me.txtTotalAmount, Me.lblTotalAmount})
        Me.grBabelFileFooter.Height = 0.3541667!
        Me.grBabelFileFooter.Name = "grBabelFileFooter"
        '
        'LineBabelFileFooter2
        '
        Me.LineBabelFileFooter2.Height = 0.0!
        Me.LineBabelFileFooter2.Left = 3.7!
        Me.LineBabelFileFooter2.LineWeight = 1.0!
        Me.LineBabelFileFooter2.Name = "LineBabelFileFooter2"
        Me.LineBabelFileFooter2.Top = 0.32!
        Me.LineBabelFileFooter2.Width = 2.8!
        Me.LineBabelFileFooter2.X1 = 3.7!
        Me.LineBabelFileFooter2.X2 = 6.5!
        Me.LineBabelFileFooter2.Y1 = 0.32!
        Me.LineBabelFileFooter2.Y2 = 0.32!
        '
        'LineBabelFileFooter1
        '
        Me.LineBabelFileFooter1.Height = 0.0!
        Me.LineBabelFileFooter1.Left = 3.7!
        Me.LineBabelFileFooter1.LineWeight = 1.0!
        Me.LineBabelFileFooter1.Name = "LineBabelFileFooter1"
        Me.LineBabelFileFooter1.Top = 0.3!
        Me.LineBabelFileFooter1.Width = 2.8!
        Me.LineBabelFileFooter1.X1 = 3.7!
        Me.LineBabelFileFooter1.X2 = 6.5!
        Me.LineBabelFileFooter1.Y1 = 0.3!
        Me.LineBabelFileFooter1.Y2 = 0.3!
        '
        'txtTotalNoOfPayments
        '
        Me.txtTotalNoOfPayments.CanGrow = False
        Me.txtTotalNoOfPayments.Height = 0.15!
        Me.txtTotalNoOfPayments.Left = 4.6!
        Me.txtTotalNoOfPayments.Name = "txtTotalNoOfPayments"
        Me.txtTotalNoOfPayments.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; ddo-char-set: 0"
        Me.txtTotalNoOfPayments.Text = "txtTotalNoOfPayments"
        Me.txtTotalNoOfPayments.Top = 0.1!
        Me.txtTotalNoOfPayments.Width = 0.3!
        '
        'lblTotalNoOfPayments
        '
        Me.lblTotalNoOfPayments.Height = 0.15!
        Me.lblTotalNoOfPayments.HyperLink = Nothing
        Me.lblTotalNoOfPayments.Left = 3.7!
        Me.lblTotalNoOfPayments.MultiLine = False
        Me.lblTotalNoOfPayments.Name = "lblTotalNoOfPayments"
        Me.lblTotalNoOfPayments.Style = "font-size: 8.25pt; font-weight: bold; ddo-char-set: 0"
        Me.lblTotalNoOfPayments.Text = "lblTotalNoOfPayments"
        Me.lblTotalNoOfPayments.Top = 0.1!
        Me.lblTotalNoOfPayments.Width = 0.9!
        '
        'txtTotalAmount
        '
        Me.txtTotalAmount.Height = 0.15!
        Me.txtTotalAmount.Left = 5.4!
        Me.txtTotalAmount.Name = "txtTotalAmount"
        Me.txtTotalAmount.OutputFormat = resources.GetString("txtTotalAmount.OutputFormat")
        Me.txtTotalAmount.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; ddo-char-set: 0"
        Me.txtTotalAmount.Text = "txtTotalAmount"
        Me.txtTotalAmount.Top = 0.1!
        Me.txtTotalAmount.Width = 1.063!
        '
        'lblTotalAmount
        '
        Me.lblTotalAmount.Height = 0.15!
        Me.lblTotalAmount.HyperLink = Nothing
        Me.lblTotalAmount.Left = 5.0!
        Me.lblTotalAmount.MultiLine = False
        Me.lblTotalAmount.Name = "lblTotalAmount"
        Me.lblTotalAmount.Style = "font-size: 8.25pt; font-weight: bold; ddo-char-set: 0"
        Me.lblTotalAmount.Text = "lblTotalAmount"
        Me.lblTotalAmount.Top = 0.1!
        Me.lblTotalAmount.Width = 0.5!
        '
        'grBatchHeader
        '
        Me.grBatchHeader.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.shapeBatchHeader, Me.txtI_Account, Me.txtDATE_Production, Me.txtClientName, Me.lblDate_Production, Me.lblClient, Me.lblI_Account, Me.lblE_Name, Me.lblE_Account, Me.lblREF_Bank1, Me.lblKID, Me.lblCurrency, Me.lblAmount, Me.txtFilename})
        Me.grBatchHeader.DataField = "BreakField"
        Me.grBatchHeader.Height = 0.875!
        Me.grBatchHeader.Name = "grBatchHeader"
        Me.grBatchHeader.NewPage = DataDynamics.ActiveReports.NewPage.Before
        '
        'shapeBatchHeader
        '
        Me.shapeBatchHeader.Height = 0.5!
        Me.shapeBatchHeader.Left = 0.0!
        Me.shapeBatchHeader.Name = "shapeBatchHeader"
        Me.shapeBatchHeader.RoundingRadius = 9.999999!
        Me.shapeBatchHeader.Style = DataDynamics.ActiveReports.ShapeType.RoundRect
        Me.shapeBatchHeader.Top = 0.05!
        Me.shapeBatchHeader.Width = 6.45!
        '
        'txtI_Account
        '
        Me.txtI_Account.DataField = "I_Account"
        Me.txtI_Account.Height = 0.19!
        Me.txtI_Account.Left = 4.5!
        Me.txtI_Account.Name = "txtI_Account"
        Me.txtI_Account.Style = "font-size: 10pt; font-weight: normal"
        Me.txtI_Account.Text = "txtI_Account"
        Me.txtI_Account.Top = 0.3004167!
        Me.txtI_Account.Width = 1.9!
        '
        'txtDATE_Production
        '
        Me.txtDATE_Production.CanShrink = True
        Me.txtDATE_Production.Height = 0.19!
        Me.txtDATE_Production.Left = 1.5!
        Me.txtDATE_Production.Name = "txtDATE_Production"
        Me.txtDATE_Production.OutputFormat = resources.GetString("txtDATE_Production.OutputFormat")
        Me.txtDATE_Production.Style = "font-size: 10pt"
        Me.txtDATE_Production.Text = "txtDATE_Production"
        Me.txtDATE_Production.Top = 0.125!
        Me.txtDATE_Production.Width = 1.563!
        '
        'txtClientName
        '
        Me.txtClientName.CanGrow = False
        Me.txtClientName.Height = 0.19!
        Me.txtClientName.Left = 4.5!
        Me.txtClientName.Name = "txtClientName"
        Me.txtClientName.Style = "font-size: 10pt"
        Me.txtClientName.Text = "txtClientName"
        Me.txtClientName.Top = 0.1104167!
        Me.txtClientName.Width = 1.9!
        '
        'lblDate_Production
        '
        Me.lblDate_Production.Height = 0.19!
        Me.lblDate_Production.HyperLink = Nothing
        Me.lblDate_Production.Left = 0.125!
        Me.lblDate_Production.Name = "lblDate_Production"
        Me.lblDate_Production.Style = "font-size: 10pt"
        Me.lblDate_Production.Text = "lblDate_Production"
        Me.lblDate_Production.Top = 0.125!
        Me.lblDate_Production.Width = 1.313!
        '
        'lblClient
        '
        Me.lblClient.Height = 0.19!
        Me.lblClient.HyperLink = Nothing
        Me.lblClient.Left = 3.5!
        Me.lblClient.Name = "lblClient"
        Me.lblClient.Style = "font-size: 10pt"
        Me.lblClient.Text = "lblClient"
        Me.lblClient.Top = 0.125!
        Me.lblClient.Width = 1.0!
        '
        'lblI_Account
        '
        Me.lblI_Account.Height = 0.19!
        Me.lblI_Account.HyperLink = Nothing
        Me.lblI_Account.Left = 3.5!
        Me.lblI_Account.Name = "lblI_Account"
        Me.lblI_Account.Style = "font-size: 10pt"
        Me.lblI_Account.Text = "lblI_Account"
        Me.lblI_Account.Top = 0.3004167!
        Me.lblI_Account.Width = 1.0!
        '
        'lblE_Name
        '
        Me.lblE_Name.Height = 0.15!
        Me.lblE_Name.HyperLink = Nothing
        Me.lblE_Name.Left = 1.0!
        Me.lblE_Name.MultiLine = False
        Me.lblE_Name.Name = "lblE_Name"
        Me.lblE_Name.Style = "font-size: 8pt"
        Me.lblE_Name.Text = "lblE_Name"
        Me.lblE_Name.Top = 0.625!
        Me.lblE_Name.Width = 1.5!
        '
        'lblE_Account
        '
        Me.lblE_Account.Height = 0.15!
        Me.lblE_Account.HyperLink = Nothing
        Me.lblE_Account.Left = 0.0!
        Me.lblE_Account.MultiLine = False
        Me.lblE_Account.Name = "lblE_Account"
        Me.lblE_Account.Style = "font-size: 8pt"
        Me.lblE_Account.Text = "lblE_Account"
        Me.lblE_Account.Top = 0.625!
        Me.lblE_Account.Width = 1.0!
        '
        'lblREF_Bank1
        '
        Me.lblREF_Bank1.Height = 0.15!
        Me.lblREF_Bank1.HyperLink = Nothing
        Me.lblREF_Bank1.Left = 2.5!
        Me.lblREF_Bank1.Name = "lblREF_Bank1"
        Me.lblREF_Bank1.Style = "font-size: 8pt"
        Me.lblREF_Bank1.Text = "lblREF_Bank1"
        Me.lblREF_Bank1.Top = 0.625!
        Me.lblREF_Bank1.Width = 1.0!
        '
        'lblKID
        '
        Me.lblKID.Height = 0.15!
        Me.lblKID.HyperLink = Nothing
        Me.lblKID.Left = 3.5!
        Me.lblKID.Name = "lblKID"
        Me.lblKID.Style = "font-size: 8pt"
        Me.lblKID.Text = "lblKID"
        Me.lblKID.Top = 0.625!
        Me.lblKID.Width = 1.5!
        '
        'lblCurrency
        '
        Me.lblCurrency.Height = 0.125!
        Me.lblCurrency.HyperLink = Nothing
        Me.lblCurrency.Left = 5.0!
        Me.lblCurrency.Name = "lblCurrency"
        Me.lblCurrency.Style = "font-size: 8pt"
        Me.lblCurrency.Text = "lblCur"
        Me.lblCurrency.Top = 0.625!
        Me.lblCurrency.Width = 0.4!
        '
        'lblAmount
        '
        Me.lblAmount.Height = 0.15!
        Me.lblAmount.HyperLink = Nothing
        Me.lblAmount.Left = 5.4!
        Me.lblAmount.Name = "lblAmount"
        Me.lblAmount.Style = "font-size: 8pt"
        Me.lblAmount.Text = "lblAmount"
        Me.lblAmount.Top = 0.625!
        Me.lblAmount.Width = 1.063!
        '
        'txtFilename
        '
        Me.txtFilename.DataField = "Filename"
        Me.txtFilename.Height = 0.19!
        Me.txtFilename.Left = 1.5!
        Me.txtFilename.Name = "txtFilename"
        Me.txtFilename.Style = "font-size: 10pt; font-weight: normal"
        Me.txtFilename.Text = "txtFilename_ToMove"
        Me.txtFilename.Top = 0.3!
        Me.txtFilename.Width = 1.9!
        '
        'grBatchFooter
        '
        Me.grBatchFooter.CanShrink = True
        Me.grBatchFooter.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.lblBatchfooterAmount, Me.txtBatchfooterAmount, Me.lblBatchfooterNoofPayments, Me.txtBatchfooterNoofPayments, Me.LineBatchFooter1})
        Me.grBatchFooter.Height = 0.25!
        Me.grBatchFooter.Name = "grBatchFooter"
        '
        'lblBatchfooterAmount
        '
        Me.lblBatchfooterAmount.Height = 0.15!
        Me.lblBatchfooterAmount.HyperLink = Nothing
        Me.lblBatchfooterAmount.Left = 5.0!
        Me.lblBatchfooterAmount.Name = "lblBatchfooterAmount"
        Me.lblBatchfooterAmount.Style = "font-size: 8.25pt; ddo-char-set: 0"
        Me.lblBatchfooterAmount.Text = "lblBatchfooterAmount"
        Me.lblBatchfooterAmount.Top = 0.0!
        Me.lblBatchfooterAmount.Width = 0.5!
        '
        'txtBatchfooterAmount
        '
        Me.txtBatchfooterAmount.Height = 0.15!
        Me.txtBatchfooterAmount.Left = 5.4!
        Me.txtBatchfooterAmount.Name = "txtBatchfooterAmount"
        Me.txtBatchfooterAmount.OutputFormat = resources.GetString("txtBatchfooterAmount.OutputFormat")
        Me.txtBatchfooterAmount.Style = "font-size: 8.25pt; text-align: right; ddo-char-set: 0"
        Me.txtBatchfooterAmount.Text = "txtBatchfooterAmount"
        Me.txtBatchfooterAmount.Top = 0.0!
        Me.txtBatchfooterAmount.Width = 1.063!
        '
        'lblBatchfooterNoofPayments
        '
        Me.lblBatchfooterNoofPayments.Height = 0.15!
        Me.lblBatchfooterNoofPayments.HyperLink = Nothing
        Me.lblBatchfooterNoofPayments.Left = 3.7!
        Me.lblBatchfooterNoofPayments.Name = "lblBatchfooterNoofPayments"
        Me.lblBatchfooterNoofPayments.Style = "font-size: 8.25pt; ddo-char-set: 0"
        Me.lblBatchfooterNoofPayments.Text = "lblBatchfooterNoofPayments"
        Me.lblBatchfooterNoofPayments.Top = 0.0!
        Me.lblBatchfooterNoofPayments.Width = 0.9!
        '
        'txtBatchfooterNoofPayments
        '
        Me.txtBatchfooterNoofPayments.Height = 0.15!
        Me.txtBatchfooterNoofPayments.Left = 4.6!
        Me.txtBatchfooterNoofPayments.Name = "txtBatchfooterNoofPayments"
        Me.txtBatchfooterNoofPayments.Style = "font-size: 8.25pt; text-align: right; ddo-char-set: 0"
        Me.txtBatchfooterNoofPayments.Text = "txtBatchfooterNoofPayments"
        Me.txtBatchfooterNoofPayments.Top = 0.0!
        Me.txtBatchfooterNoofPayments.Width = 0.3!
        '
        'LineBatchFooter1
        '
        Me.LineBatchFooter1.Height = 0.0!
        Me.LineBatchFooter1.Left = 3.7!
        Me.LineBatchFooter1.LineWeight = 1.0!
        Me.LineBatchFooter1.Name = "LineBatchFooter1"
        Me.LineBatchFooter1.Top = 0.21!
        Me.LineBatchFooter1.Width = 2.8!
        Me.LineBatchFooter1.X1 = 3.7!
        Me.LineBatchFooter1.X2 = 6.5!
        Me.LineBatchFooter1.Y1 = 0.21!
        Me.LineBatchFooter1.Y2 = 0.21!
        '
        'rp_004_IncomingOCR
        '
        Me.MasterReport = False
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = "Select * from"
        Me.DataSource = OleDBDataSource1
        Me.PageSettings.PaperHeight = 11.69!
        Me.PageSettings.PaperWidth = 8.27!
        Me.PrintWidth = 6.5005!
        Me.ScriptLanguage = "VB.NET"
        Me.Sections.Add(Me.PageHeader1)
        Me.Sections.Add(Me.grBabelFileHeader)
        Me.Sections.Add(Me.grBatchHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.grBatchFooter)
        Me.Sections.Add(Me.grBabelFileFooter)
        Me.Sections.Add(Me.PageFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; fo" & _
                    "nt-size: 10pt; color: Black", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: italic", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        CType(Me.lblrptHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rptInfoPageHeaderDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtE_Account, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtE_Name, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtREF_Bank1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUniqueID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCurrency, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMON_P_TransferredAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rptInfoPageFooterDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rptInfoPageCounterNO, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rptInfoPageCounterGB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalNoOfPayments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTotalNoOfPayments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTotalAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtI_Account, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDATE_Production, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClientName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblDate_Production, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblClient, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblI_Account, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblE_Name, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblE_Account, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblREF_Bank1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblKID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblCurrency, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFilename, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblBatchfooterAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBatchfooterAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblBatchfooterNoofPayments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBatchfooterNoofPayments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    ''' <summary>
    ''' Only the base class releases resources here. This class adds nothing of its own to dispose.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private WithEvents PageHeader1 As DataDynamics.ActiveReports.PageHeader
    Private WithEvents Detail As DataDynamics.ActiveReports.Detail
    Private WithEvents PageFooter1 As DataDynamics.ActiveReports.PageFooter
    Friend WithEvents lblrptHeader As DataDynamics.ActiveReports.Label
    ''' <summary>
    ''' grBabelFileHeader has no DataField, so it forms one group over the whole report. Its footer,
    ''' which holds the grand totals, prints once after the last row.
    ''' </summary>
    Friend WithEvents grBabelFileHeader As DataDynamics.ActiveReports.GroupHeader
    Friend WithEvents grBabelFileFooter As DataDynamics.ActiveReports.GroupFooter
    ''' <summary>
    ''' Grouped on BreakField with a new page before each group, as set in InitializeComponent.
    ''' </summary>
    Friend WithEvents grBatchHeader As DataDynamics.ActiveReports.GroupHeader
    Friend WithEvents grBatchFooter As DataDynamics.ActiveReports.GroupFooter
    Friend WithEvents txtI_Account As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtDATE_Production As DataDynamics.ActiveReports.TextBox
    ''' <summary>
    ''' Bound to MON_TransferredAmount. Detail_Format reads its value to build both sets of totals.
    ''' </summary>
    Friend WithEvents txtMON_P_TransferredAmount As DataDynamics.ActiveReports.TextBox
    Friend WithEvents rptInfoPageHeaderDate As DataDynamics.ActiveReports.ReportInfo
    Friend WithEvents linePageHeader As DataDynamics.ActiveReports.Line
    Friend WithEvents txtClientName As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblDate_Production As DataDynamics.ActiveReports.Label
    Friend WithEvents lblClient As DataDynamics.ActiveReports.Label
    Friend WithEvents lblI_Account As DataDynamics.ActiveReports.Label
    Friend WithEvents rptInfoPageFooterDate As DataDynamics.ActiveReports.ReportInfo
    ''' <summary>
    ''' Shown in every run, while ReportStart hides the GB counter.
    ''' </summary>
    Friend WithEvents rptInfoPageCounterNO As DataDynamics.ActiveReports.ReportInfo
    Friend WithEvents rptInfoPageCounterGB As DataDynamics.ActiveReports.ReportInfo
    Friend WithEvents txtCurrency As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblE_Account As DataDynamics.ActiveReports.Label
    Friend WithEvents lblREF_Bank1 As DataDynamics.ActiveReports.Label
    Friend WithEvents LineBabelFileFooter2 As DataDynamics.ActiveReports.Line
    Friend WithEvents LineBabelFileFooter1 As DataDynamics.ActiveReports.Line
    Friend WithEvents txtTotalNoOfPayments As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblTotalNoOfPayments As DataDynamics.ActiveReports.Label
    Friend WithEvents txtTotalAmount As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblTotalAmount As DataDynamics.ActiveReports.Label
    Friend WithEvents lblBatchfooterAmount As DataDynamics.ActiveReports.Label
    Friend WithEvents txtBatchfooterAmount As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblBatchfooterNoofPayments As DataDynamics.ActiveReports.Label
    Friend WithEvents txtBatchfooterNoofPayments As DataDynamics.ActiveReports.TextBox
    Friend WithEvents LineBatchFooter1 As DataDynamics.ActiveReports.Line
    Friend WithEvents shapeBatchHeader As DataDynamics.ActiveReports.Shape
    Friend WithEvents lblKID As DataDynamics.ActiveReports.Label
    Friend WithEvents lblE_Name As DataDynamics.ActiveReports.Label
    Friend WithEvents txtE_Account As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtE_Name As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtREF_Bank1 As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtUniqueID As DataDynamics.ActiveReports.TextBox
    Friend WithEvents lblCurrency As DataDynamics.ActiveReports.Label
    Friend WithEvents lblAmount As DataDynamics.ActiveReports.Label

End Class
