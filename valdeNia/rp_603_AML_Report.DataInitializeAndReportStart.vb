' Prepares a payment report built on ActiveReports before rows are printed: it declares the
' report's fields, chooses date formats, decides which header details appear and fills the labels
' with text. The DataInitialize handler declares every field by name only when bReportFromDatabase
' is False, but it always declares BreakField. The ReportStart handler turns iBreakLevel into a
' set of show flags, applies page setup and label text, and then hides each control whose flag is
' off. The NoData handler sets bEmptyReport and cancels the report unless it is database-fed. The
' handlers read bReportFromDatabase, bUseLongDate, iBreakLevel and sReportName but never set them,
' so these must hold their values before the report runs.
Partial Public Class rp_603_AML_Report
    Inherits DataDynamics.ActiveReports.ActiveReport

#Region "Designer Scope"
    ''' <summary>
    ''' Controls for the exchange rate, charges and the three amount/currency pairs. WithEvents lets
    ''' Handles clauses elsewhere in the class bind to their events.
    ''' </summary>
    Private WithEvents lblExchangeRate As DataDynamics.ActiveReports.Label
    Private WithEvents lblChargesAbroad As DataDynamics.ActiveReports.Label
    Private WithEvents lblChargesDomestic As DataDynamics.ActiveReports.Label
    Private WithEvents txtMON_OriginallyPaidAmount As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtMON_InvoiceAmount As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtMON_AccountAmount As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtChargesAbroad As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtChargesDomestic As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtExchangeRate As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtMON_OriginallyPaidCurrency As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtMON_InvoiceCurrency As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtMON_AccountCurrency As DataDynamics.ActiveReports.TextBox
    ''' <summary>
    ''' Section objects for the international payment footer and the free-text group. txtErrorText
    ''' sits beside them.
    ''' </summary>
    Private WithEvents grPaymentInternationalFooter As DataDynamics.ActiveReports.GroupFooter
    Private WithEvents grFreetextHeader As DataDynamics.ActiveReports.GroupHeader
    Private WithEvents txtErrorText As DataDynamics.ActiveReports.TextBox
    Private WithEvents grFreetextFooter As DataDynamics.ActiveReports.GroupFooter
    ''' <summary>
    ''' Ultimate receiver (UI) and ultimate payor (UE) blocks, each with a name, three address
    ''' lines, zip, city and country code.
    ''' </summary>
    Private WithEvents lblUltimateReceiver As DataDynamics.ActiveReports.Label
    Private WithEvents txtUI_Name As DataDynamics.ActiveReports.TextBox
    Private WithEvents txt_UI_Adr1 As DataDynamics.ActiveReports.TextBox
    Private WithEvents txt_UI_Adr3 As DataDynamics.ActiveReports.TextBox
    Private WithEvents txt_UI_Adr2 As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtI_CountryCode As DataDynamics.ActiveReports.TextBox
    Private WithEvents txt_UI_CC As DataDynamics.ActiveReports.TextBox
    Private WithEvents txt_UI_Zip As DataDynamics.ActiveReports.TextBox
    Private WithEvents txt_UI_City As DataDynamics.ActiveReports.TextBox
    Private WithEvents lblUltimatePayor As DataDynamics.ActiveReports.Label
    Private WithEvents txt_UE_Adr1 As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtUE_Name As DataDynamics.ActiveReports.TextBox
    Private WithEvents txt_UE_Adr2 As DataDynamics.ActiveReports.TextBox
    Private WithEvents txt_UE_City As DataDynamics.ActiveReports.TextBox
    Private WithEvents txt_UE_Zip As DataDynamics.ActiveReports.TextBox
    Private WithEvents txt_UE_CC As DataDynamics.ActiveReports.TextBox
    Private WithEvents txt_UE_Adr3 As DataDynamics.ActiveReports.TextBox
    ''' <summary>
    ''' Bank block: name, three address lines, country, SWIFT code, branch number and the
    ''' correspondent bank's SWIFT code, with their captions.
    ''' </summary>
    Private WithEvents lblBankInfo As DataDynamics.ActiveReports.Label
    Private WithEvents txtBank_Name As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtBank_Adr1 As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtBank_Adr2 As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtBank_Adr3 As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtBank_CC As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtBank_SWIFTCode As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtBank_BranchNo As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtBANK_SWIFTCodeCorrBank As DataDynamics.ActiveReports.TextBox
    Private WithEvents lblBank_SWIFTCode As DataDynamics.ActiveReports.Label
    Private WithEvents lblBank_BranchNo As DataDynamics.ActiveReports.Label
    Private WithEvents lblBANK_SWIFTCodeCorrBank As DataDynamics.ActiveReports.Label
    Private WithEvents lineReceiver As DataDynamics.ActiveReports.Line
    Private WithEvents lblBB_ID As DataDynamics.ActiveReports.Label
    Private WithEvents txtPelnoVik_ID As DataDynamics.ActiveReports.TextBox
#End Region

    ''' <summary>
    ''' Runs in the DataInitialize event, where ActiveReports expects the Fields collection to be
    ''' defined before rows are supplied.
    ''' </summary>
    Private Sub rp_003_PaymentInvoice_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DataInitialize
        ' BreakField is declared in both modes, so a database-fed report also has it.
        Me.Fields.Add("BreakField")

        ' Without a database source the report has no schema, so each field that controls or code
        ' refer to must be declared by name here. A name used elsewhere but left out of this list
        ' has no field behind it.
        If Not bReportFromDatabase Then

            Me.Fields.Add("Grouping")

            ' Key fields identifying company, file, batch, payment and invoice.
            Me.Fields.Add("Company_ID")
            Me.Fields.Add("Babelfile_ID")
            Me.Fields.Add("Batch_ID")
            Me.Fields.Add("Payment_ID")
            Me.Fields.Add("Invoice_ID")

            Me.Fields.Add("Filename")
            Me.Fields.Add("StatementAmount")
            Me.Fields.Add("Client")
            Me.Fields.Add("DATE_Production")
            Me.Fields.Add("BatchRef")
            Me.Fields.Add("I_Account")

            ' Money fields come in amount/currency pairs, plus the local exchange rate and the two
            ' charge fields.
            Me.Fields.Add("MON_InvoiceAmount")
            Me.Fields.Add("MON_InvoiceCurrency")
            Me.Fields.Add("MON_TransferredAmount")
            Me.Fields.Add("MON_TransferCurrency")
            Me.Fields.Add("MON_OriginallyPaidAmount")
            Me.Fields.Add("MON_OriginallyPaidCurrency")
            Me.Fields.Add("MON_AccountAmount")
            Me.Fields.Add("MON_AccountCurrency")
            Me.Fields.Add("MON_LocalExchRate")
            Me.Fields.Add("ChargesAbroad")
            Me.Fields.Add("ChargesDomestic")
            Me.Fields.Add("StatusCode")
            Me.Fields.Add("StatusText")
            Me.Fields.Add("E_Name")
            Me.Fields.Add("E_Adr1")
            Me.Fields.Add("E_Adr2")
            Me.Fields.Add("E_Adr3")
            Me.Fields.Add("E_Zip")
            Me.Fields.Add("E_City")
            Me.Fields.Add("E_Account")
            Me.Fields.Add("E_Name")
            Me.Fields.Add("E_CountryCode")
            Me.Fields.Add("REF_Bank1")

            ' Receiver (I_) and payer (E_) details, bank references and own reference follow.
            Me.Fields.Add("Unique_ID")
            Me.Fields.Add("I_Name")
            Me.Fields.Add("I_Adr1")
            Me.Fields.Add("I_Adr2")
            Me.Fields.Add("I_Adr3")
            Me.Fields.Add("I_Zip")
            Me.Fields.Add("I_City")
            Me.Fields.Add("REF_Bank1")
            Me.Fields.Add("REF_Bank2")
            Me.Fields.Add("REF_Own")

            Me.Fields.Add("DATE_Value")
            Me.Fields.Add("DATE_Payment")
            Me.Fields.Add("PayCode")
            Me.Fields.Add("PayType")
            Me.Fields.Add("BANK_SWIFTCode")
            Me.Fields.Add("BANK_BranchNo")
            Me.Fields.Add("BANK_BranchType")

            ' Voucher, matching and invoice-level fields.
            Me.Fields.Add("VoucherNo")
            Me.Fields.Add("PelnoVik_ID")
            Me.Fields.Add("ExtraD")
            Me.Fields.Add("Extra1")
            Me.Fields.Add("MATCH_UseOriginalAmountInMatching")
            Me.Fields.Add("ImportFormat")
            Me.Fields.Add("MyField")
            Me.Fields.Add("Unique_ID")
            Me.Fields.Add("InvoiceStatusCode")
            Me.Fields.Add("InvoiceNumber")
            Me.Fields.Add("CustomerNumber")
            Me.Fields.Add("InvoiceAmount")
            Me.Fields.Add("Bank")

            'International payments
            Me.Fields.Add("UltimateCreditor")
            Me.Fields.Add("UltimateCreditor_Adr1")
            Me.Fields.Add("UltimateCreditor_Adr2")
            Me.Fields.Add("UltimateCreditor_Adr3")
            Me.Fields.Add("UltimateCreditor_Zip")
            Me.Fields.Add("UltimateCreditor_City")
            Me.Fields.Add("UltimateCreditor_CountryCode")

            ' The debtor group repeats the creditor's layout of name, three address lines, zip,
            ' city and country code.
            Me.Fields.Add("UltimateDebtor")
            Me.Fields.Add("UltimateDebtor_Adr1")
            Me.Fields.Add("UltimateDebtor_Adr2")
            Me.Fields.Add("UltimateDebtor_Adr3")
            Me.Fields.Add("UltimateDebtor_Zip")
            Me.Fields.Add("UltimateDebtor_City")
            Me.Fields.Add("UltimateDebtor_CountryCode")

            ' Bank name and address fields for international payments.
            Me.Fields.Add("BANK_Name")
            Me.Fields.Add("BANK_Adr1")
            Me.Fields.Add("BANK_Adr2")
            Me.Fields.Add("BANK_Adr3")
            Me.Fields.Add("BANK_CountryCode")

            'Norwegian bank codes
            Me.Fields.Add("BANK_SWIFTCode")
            Me.Fields.Add("BANK_BranchNo")

            'German SWIFTCode corrBank
            Me.Fields.Add("BANK_SWIFTCodeCorrBank")


        End If

        ' "D" and "d" are the .NET long and short date patterns. The same choice is made again in
        ' ReportStart, so both handlers leave the same formats in place.
        If bUseLongDate Then
            Me.rptInfoPageHeaderDate.FormatString = "{RunDateTime:D}"
            Me.txtDATE_Production.OutputFormat = "D"
            Me.txtDATE_Value.OutputFormat = "D"
            Me.rptInfoPageFooterDate.FormatString = "{RunDateTime:D}"
        Else
            Me.rptInfoPageHeaderDate.FormatString = "{RunDateTime:d}"
            Me.txtDATE_Production.OutputFormat = "d"
            Me.txtDATE_Value.OutputFormat = "d"
            Me.rptInfoPageFooterDate.FormatString = "{RunDateTime:d}"
        End If

    End Sub

    ''' <summary>
    ''' Raised by ActiveReports when the data source yields no rows.
    ''' </summary>
    Private Sub rp_003_PaymentInvoice_NoData(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.NoData
        ' Flagged for both data modes, so callers can detect an empty result either way.
        bEmptyReport = True
        ' A database-fed report is not cancelled and still renders, with bEmptyReport set to True.
        If Not bReportFromDatabase Then
            ' cancel report if no records:
            Me.Cancel()
        End If
    End Sub

    ''' <summary>
    ''' Runs once as the report starts, so each run resets its flags here rather than keeping values
    ''' from a previous run.
    ''' </summary>
    Private Sub rp_003_PaymentInvoice_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        bFirstTime = True

        ' Batch footer totals default to shown, and only break level 0 turns them off.
        bShowBatchfooterTotals = True

        ' The break level selects which header details to show. For example, with iBreakLevel = 6
        ' the production date and the file name show, while the client name and account are
        ' hidden, and the batch footer stays visible.
        Select Case iBreakLevel
            Case 0
                bShowBatchfooterTotals = False
                bShowDATE_Production = True
                bShowClientName = False
                bShowI_Account = False
                bShowFilename = False
            ' Levels 1 to 4 set identical flags and differ from level 5 only in hiding the account
            ' at level 5. Level 999 shows all four details.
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
            ' Any other level shows only the production date. bShowFilename is not assigned in
            ' this branch.
            Case Else
                bShowDATE_Production = True
                bShowClientName = False
                bShowI_Account = False
        End Select

        ' Repeats the date-format choice from DataInitialize, keyed on the same bUseLongDate flag.
        If bUseLongDate Then
            Me.rptInfoPageHeaderDate.FormatString = "{RunDateTime:D}"
            Me.txtDATE_Production.OutputFormat = "D"
            Me.txtDATE_Value.OutputFormat = "D"
            Me.rptInfoPageFooterDate.FormatString = "{RunDateTime:D}"
        Else
            Me.rptInfoPageHeaderDate.FormatString = "{RunDateTime:d}"
            Me.txtDATE_Production.OutputFormat = "d"
            Me.txtDATE_Value.OutputFormat = "d"
            Me.rptInfoPageFooterDate.FormatString = "{RunDateTime:d}"
        End If

        ' Paper size and source follow the printer defaults. The margins below are in inches, with
        ' a narrower right margin of 0.75.
        Me.PageSettings.DefaultPaperSize = True
        Me.PageSettings.DefaultPaperSource = True

        Me.PageSettings.Margins.Bottom = 1.0!
        Me.PageSettings.Margins.Left = 1.0!
        Me.PageSettings.Margins.Right = 0.75!
        Me.PageSettings.Margins.Top = 1.0!

        Me.PageSettings.Orientation = DataDynamics.ActiveReports.Document.PageOrientation.Portrait

        ' An empty sReportName falls back to the heading text from LRS(40141). Otherwise the
        ' caller's name is shown as given.
        If EmptyString(sReportName) Then
            lblrptHeader.Text = LRS(40141) ' 'Betalingsavregning' / 'Payment instruction'
        Else
            lblrptHeader.Text = sReportName
        End If

        ' Only the NO page counter is shown, placed 4 inches from the left edge.
        rptInfoPageCounterGB.Visible = False
        rptInfoPageCounterNO.Visible = True
        rptInfoPageCounterNO.Left = 4.0!

        ' At break level 1 the date caption comes from LRS(40044). At every other level it comes
        ' from LRS(40027).
        If iBreakLevel = 1 Then
            lblDate_Production.Text = LRS(40044) 'Dato (Bet.)
        Else
            lblDate_Production.Text = LRS(40027)  'Utskriftsdato
        End If
        lblClient.Text = LRS(40030)  'Klientnavn
        lblI_Account.Text = LRS(40138)  'Konto

        ' Every caption below is set from LRS by number, so changing a caption means changing the
        ' number passed.
        lblReceiver.Text = LRS(48011) '"Betalingsmottaker"
        lblPayor.Text = LRS(40108)   '"Betalingsytor"
        lblUltimateReceiver.Text = LRS(48013) '"Endelig Betalingsmottaker"
        lblUltimatePayor.Text = LRS(48014) '"Endelig betalingsyter"
        lblPayI_Account.Text = LRS(40138) '"Konto"
        lblE_Account.Text = LRS(40139) '"Betalingsytakonto"
        lblREF_Bank1.Text = LRS(40011)
        lblREF_Bank2.Text = LRS(40012)
        lblREF_Own.Text = LRS(60072) & ":"

        lblDATE_Value.Text = LRS(40003)
        lblMON_OriginallyPaidAmount.Text = LRS(40037)
        lblMON_InvoiceAmount.Text = LRS(40036)
        lblMON_AccountAmount.Text = LRS(40038)
        lblExchangeRate.Text = LRS(40035)
        lblChargesAbroad.Text = LRS(40043)
        lblChargesDomestic.Text = LRS(40042)
        lblBankInfo.Text = LRS(40079)
        lblBank_SWIFTCode.Text = LRS(60101)
        lblBank_BranchNo.Text = LRS(60102)
        lblBANK_SWIFTCodeCorrBank.Text = LRS(40079)

        lblBatchfooterAmount.Text = LRS(40104)
        lblBatchfooterNoofPayments.Text = LRS(40105)
        lblTotalAmount.Text = LRS(40104)
        lblTotalNoOfPayments.Text = LRS(40106)

        ' Cleared so each run starts with no remembered account value.
        sOldI_Account = ""
        sClientInfo = LRS(40107)   '"Info"

        ' These checks only hide controls and never set Visible to True, so a control shows only
        ' if the designer left it visible. Its flag controls only hiding.
        If Not bShowBatchfooterTotals Then
            grBatchFooter.Visible = False
        End If
        If Not bShowDATE_Production Then
            txtDATE_Production.Visible = False
        End If
        If Not bShowClientName Then
            txtClientName.Visible = False
        End If
        If Not bShowI_Account Then
            txtI_Account.Visible = False
        End If
        If Not bShowFilename Then
            txtFilename.Visible = False
        End If

    End Sub

End Class
