' Builds a report of matched incoming payments. DataInitialize registers the named data fields,
' adding the detailed payment, invoice and matching fields only when the report is not fed from
' the database. ReportStart runs next: it loads captions through LRS and bb_utils.RetrieveLabels,
' turns iBreakLevel into show/hide flags, applies those flags to controls, sets the date formats
' and page setup, and zeroes the amount and count boxes. NoData marks the report empty and cancels
' it outside database mode. grPaymentHeader_Format then rearranges the payer address for each
' payment group. Option Compare Text makes string comparisons here, such as the sSpecial test,
' case-insensitive.
Option Compare Text
Partial Public Class rp_504_Cremul_Matched
    Inherits DataDynamics.ActiveReports.ActiveReport
    Private WithEvents txtPelnoVik_ID As DataDynamics.ActiveReports.TextBox
    Private WithEvents lblBB_ID As DataDynamics.ActiveReports.Label

    ''' <summary>
    ''' Each field name must equal the name of the value the data source supplies, or the bound
    ''' control stays blank. BreakField is registered in both modes; every other field is registered
    ''' only when bReportFromDatabase is False.
    ''' </summary>
    Private Sub rp_504_Cremul_Matched_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DataInitialize
        ' a field has to be added for each field in Babel.vb and has to be named as the Fieldname
        Me.Fields.Add("BreakField")
        If Not bReportFromDatabase Then

            Me.Fields.Add("Grouping")

            Me.Fields.Add("Company_ID") 'BabelFile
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
            Me.Fields.Add("MON_InvoiceAmount")
            Me.Fields.Add("MON_InvoiceCurrency")
            Me.Fields.Add("MON_TransferredAmount")
            Me.Fields.Add("MON_TransferCurrency")
            Me.Fields.Add("MON_OriginallyPaidAmount")
            Me.Fields.Add("MON_OriginallyPaidCurrency")
            Me.Fields.Add("MON_AccountAmount") 'Payment.MON_AccountAmount
            Me.Fields.Add("MON_AccountCurrency") 'Payment.MON_AccountCurrency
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
            Me.Fields.Add("REF_Bank1")
            Me.Fields.Add("I_Name")
            Me.Fields.Add("I_Adr1")
            Me.Fields.Add("I_Adr2")
            Me.Fields.Add("I_Adr3")
            Me.Fields.Add("I_Zip")
            Me.Fields.Add("I_City")
            Me.Fields.Add("REF_Bank1")
            Me.Fields.Add("REF_Bank2")
            Me.Fields.Add("REF_Own") 'Used to hold nets creditornumber.
            Me.Fields.Add("DATE_Value")
            Me.Fields.Add("DATE_Payment")
            Me.Fields.Add("PayCode")
            Me.Fields.Add("PayType")
            Me.Fields.Add("BANK_SWIFTCode")
            Me.Fields.Add("BANK_BranchNo")
            Me.Fields.Add("BANK_BranchType")
            Me.Fields.Add("VoucherNo")
            Me.Fields.Add("PelnoVik_ID")
            'XNET 21.06.2013
            Me.Fields.Add("ExtraD") 'Extra_D. Kildekode
            Me.Fields.Add("Extra1") 'Extra_1. Transaksjonskode
            Me.Fields.Add("MATCH_UseOriginalAmountInMatching")
            'XOKNET 17.09.2014
            Me.Fields.Add("ImportFormat")
            'XNET 22.06.2015
            Me.Fields.Add("MyField")
            'XNET 15.06.2018
            Me.Fields.Add("Unique_ID")

            'XNET 16.01.2012 - Changed up invoice status code
            Me.Fields.Add("InvoiceStatusCode")
            Me.Fields.Add("InvoiceNumber")

            'XNET 05.02.2015
            Me.Fields.Add("CustomerNumber")

            Me.Fields.Add("InvoiceAmount")
            Me.Fields.Add("Bank")
            'XNET 21.02.2011
            Me.Fields.Add("MATCH_Type")
            Me.Fields.Add("Match_ID")
            Me.Fields.Add("Matched")
            Me.Fields.Add("Final")

            Me.Fields.Add("InvoiceLabel")
            Me.Fields.Add("CustomerLabel")
            Me.Fields.Add("HowMatched")
        End If
    End Sub
    ''' <summary>
    ''' bEmptyReport is set in both modes so later code can tell there was nothing to print. Only
    ''' the non-database path calls Cancel, which stops the report from being produced; the database
    ''' path lets an empty report be returned.
    ''' </summary>
    Private Sub rp_504_Cremul_Matched_NoData(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.NoData
        bEmptyReport = True
        If Not bReportFromDatabase Then
            ' Do not show report if empty, or if called from Web
            Me.Cancel()
        Else
            ' Skriv ingen feilmelding her, men returnerer tom rapport
        End If
    End Sub
    ''' <summary>
    ''' The flags set here decide which controls are hidden further down, so the Select Case must
    ''' run before the visibility checks near the end of this method.
    ''' </summary>
    Private Sub rp_504_Cremul_Matched_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        bShowBatchfooterTotals = True
        bFirstTime = True
        bValid = False

        ' Retrieve labels from database
        Dim dbLocal As DAL = Nothing
        ' dbLocal is passed as Nothing. The label strings filled here override default captions
        ' later; sBBRET_VoucherNoLabel replaces the voucher caption when it is not empty.
        bb_utils.RetrieveLabels(dbLocal, "1", sBBRET_CustomerNoLabel, sBBRET_InvoiceNoLabel, sBBRET_ClientNoLabel, sBBRET_VendroNoLabel, sBBRET_CurrencyLabel, sBBRET_ExchangeRateLabel, sBBRET_GeneralLedgerLabel, sBBRET_VoucherNoLabel, sBBRET_NameLabel, sBBRET_FreetextLabel, sBBRET_CurrencyAmountLabel, sBBRET_Currency2Label, sBBRET_DiscountLabel, sBBRET_BackPaymentLabel, sBBRET_MyFieldLabel, sBBRET_MyField2Label, sBBRET_MyField3Label, sBBRET_Dim1Label, sBBRET_Dim2Label, sBBRET_Dim3Label, sBBRET_Dim4Label, sBBRET_Dim5Label, sBBRET_Dim6Label, sBBRET_Dim7Label, sBBRET_Dim8Label, sBBRET_Dim9Label, sBBRET_Dim10Label)

        ' Levels 1 to 4 and 999 show production date, client name and account. Level 0 also hides
        ' the batch footer totals, client name and account. Level 5 hides only the account, and
        ' any other level hides client name and account. Example: with iBreakLevel 5,
        ' bShowI_Account becomes False, so txtI_Account is hidden further down.
        Select Case iBreakLevel
            Case 0
                bShowBatchfooterTotals = False
                bShowDATE_Production = True
                bShowClientName = False
                bShowI_Account = False
            Case 1
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
            Case 2
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
            Case 3
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
            Case 4
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
            Case 5
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = False
            Case 999
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
            Case Else
                bShowDATE_Production = True
                bShowClientName = False
                bShowI_Account = False
        End Select

        ' -------------------------------------------------
        ' set datetimeformat according to user preferences
        If bUseLongDate Then
            ' "D" gives the long date pattern and "d" the short one of the current culture, and
            ' the same choice is used for the page header, page footer and both date text boxes.
            Me.rptInfoPageHeaderDate.FormatString = "{RunDateTime:D}"
            txtDATE_Production.OutputFormat = "D"
            txtDATE_Value.OutputFormat = "D"
            Me.rptInfoPageFooterDate.FormatString = "{RunDateTime:D}"
        Else
            Me.rptInfoPageHeaderDate.FormatString = "{RunDateTime:d}"
            txtDATE_Production.OutputFormat = "d"
            txtDATE_Value.OutputFormat = "d"
            Me.rptInfoPageFooterDate.FormatString = "{RunDateTime:d}"
        End If
        ' -------------------------------------------------

        Me.PageSettings.DefaultPaperSize = True
        ' Margins are in inches, the ActiveReports default unit, with a narrower right margin on a
        ' portrait page.
        Me.PageSettings.DefaultPaperSource = True
        Me.PageSettings.Margins.Bottom = 1
        Me.PageSettings.Margins.Left = 1
        Me.PageSettings.Margins.Right = 0.75
        Me.PageSettings.Margins.Top = 1
        Me.PageSettings.Orientation = DataDynamics.ActiveReports.Document.PageOrientation.Portrait

        ' A caption passed in through sReportName wins; an empty one falls back to the LRS text.
        If EmptyString(sReportName) Then
            lblrptHeader.Text = LRS(40115)
        Else
            lblrptHeader.Text = sReportName
        End If

        ' Only the NO page counter is shown, moved to 4 inches from the left edge.
        rptInfoPageCounterGB.Visible = False
        rptInfoPageCounterNO.Visible = True
        rptInfoPageCounterNO.Left = 4

        lblDate_Production.Text = LRS(40027)
        lblClient.Text = LRS(40030)

        lblI_Account.Text = LRS(40020)
        lblReceiver.Text = LRS(48011)

        lblPayor.Text = LRS(60067) & ":"
        lblE_Account.Text = LRS(40013)
        lblREF_Bank2.Text = LRS(40011)
        lblREF_Bank1.Text = LRS(40012)
        lblBatchRef.Text = LRS(40045)
        lblDATE_Value.Text = LRS(40003)

        lblVoucherNo.Text = LRS(40068) 'Voucher no.
        ' The LRS caption set just above is only a default, replaced when the database supplies a
        ' voucher label.
        If Not EmptyString(sBBRET_VoucherNoLabel) Then
            lblVoucherNo.Text = sBBRET_VoucherNoLabel
        End If
        lblHowMatched.Text = LRS(40074)

        lblAmountStatement.Text = LRS(40004)

        lblMON_OriginallyPaidAmount.Text = LRS(40037)
        lblMON_InvoiceAmount.Text = LRS(40036)
        lblMON_AccountAmount.Text = LRS(40038)
        lblExchangeRate.Text = LRS(40035)
        lblChargesAbroad.Text = LRS(40043)
        lblChargesDomestic.Text = LRS(40042)

        lblConcerns.Text = LRS(40010)
        lblTotalPayment.Text = LRS(60089) ' Total paid
        lblMatchedAmount.Text = LRS(60088) '"Matched amount:"
        lblUnmatchedAmount.Text = LRS(40029)

        'Footer Totals
        lblBatchfooterAmount.Text = LRS(40104)      'Batchbeløp
        lblBatchfooterNoofPayments.Text = LRS(40105)
        lblTotalAmount.Text = LRS(40104)            'Totalbeløp
        lblTotalNoOfPayments.Text = LRS(40106)


        ' Only the EVDAREL setup shows the ExtraD, Extra1 and MyField columns, with fixed
        ' Norwegian captions. Any other value hides both the label and the text box of each
        ' column, so no empty column is left.
        If sSpecial = "EVDAREL" Then
            'XNET 21.06.2013
            'New labels
            lblExtraD.Text = "Kildekode"
            lblExtra1.Text = "Innbet.kode"
            'XNET 22.10.2015
            lblMyField.Text = "Rolle"
        Else
            lblExtraD.Visible = False
            txtExtraD.Visible = False
            lblExtra1.Visible = False
            txtExtra1.Visible = False
            'XNET 22.10.2015
            lblMyField.Visible = False
            txtMyField.Visible = False
        End If


        'Initialize the old_variales
        sOldI_Account = ""

        ' sOldI_Account starts empty so the first account seen always differs from it.
        sClientInfo = LRS(40107) 'True total for client

        'Embed some of the Hide functions into normal ShowFuntions.
        If Not bShowBatchfooterTotals Then
            ' These checks turn the flags chosen by iBreakLevel into control visibility; hiding
            ' grBatchFooter removes the batch totals for level 0.
            grBatchFooter.Visible = False
        End If

        If Not bShowDATE_Production Then
            Me.txtDATE_Production.Visible = False
        End If
        '22.08.2006
        If Not bShowClientName Then
            Me.txtClientName.Visible = False
        End If
        If Not bShowI_Account Then
            Me.txtI_Account.Visible = False
        End If

        ' reset counters etc.
        txtMatchedAmount.Value = 0
        ' Amount and count boxes begin at zero so every run of the report starts its totals fresh.
        txtUnmatchedAmount.Value = 0
        txtTotalPayment.Value = 0
        txtMatchedBatchAmount.Value = 0
        txtMatchedBatchCount.Value = 0
        txtMatchedTotalAmount.Value = 0
        txtMatchedTotalCount.Value = 0

    End Sub
    ''' <summary>
    ''' Runs each time a payment group header is laid out. Both branches set the visibility of all
    ''' three address controls, so the state of one payment never carries over to the next.
    ''' txtE_Adr3 keeps its moved location in the else branch, but it is hidden there, so this has
    ''' no visible effect.
    ''' </summary>
    Private Sub grPaymentHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles grPaymentHeader.Format
        ' Check if ElectronicAddress3 (city) is empty, if so - put Adr3 in Postnummer/by - field
        If EmptyString(txtE_City.Text) Then
            Dim PointTemp As PointF
            PointTemp.X = 0
            ' 0.45! is a Single literal; the new position is in inches from the section's top
            ' left, so Adr3 takes the place of the zip and city line.
            PointTemp.Y = 0.45!
            Me.txtE_Adr3.Location = PointTemp
            Me.txtE_Adr3.Visible = True
            Me.txtE_Zip.Visible = False
            Me.txtE_City.Visible = False
        Else
            Me.txtE_Adr3.Visible = False
            Me.txtE_Zip.Visible = True
            Me.txtE_City.Visible = True
        End If

    End Sub

End Class
