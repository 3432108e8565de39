' Option Compare Text makes string comparisons in this file ignore letter case, including the
' sSpecial check in ReportStart. The file sets up a report of unmatched payments. DataInitialize
' registers field names when the report is not fed from a database, and NoData flags an empty run.
' ReportStart picks which header columns and batch-footer totals show from iBreakLevel, then
' applies date formats, page margins and localized label texts and resets the break-tracking
' state. The payment group header clears per-payment totals and lays out the payer address. Flags
' shared at class level, such as bReportFromDatabase, bShowBatchfooterTotals, the bShow... flags
' and bLog, carry settings between these handlers.
Option Compare Text
Imports System
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports valdeNia.BabelFiles
Imports valdeNia.DataAccess
Imports System.Linq


Partial Public Class rp_503_Cremul_Unmatched
    Inherits DataDynamics.ActiveReports.ActiveReport

    ''' <summary>
    ''' Declared WithEvents so handlers elsewhere in the partial class can attach to these controls
    ''' with Handles clauses.
    ''' </summary>
    Private WithEvents txtPelnoVik_ID As DataDynamics.ActiveReports.TextBox
    Private WithEvents lblBB_Id As DataDynamics.ActiveReports.Label

    ''' <summary>
    ''' Registers the report's field names; an unbound report must have each name in Fields before
    ''' values can be supplied to it.
    ''' </summary>
    Private Sub rp_503_Cremul_Unmatched_DataInitialize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.DataInitialize
        ' BreakField is added in both modes, so it exists whether or not the data comes from a
        ' database.
        Me.Fields.Add("BreakField")
        ' The long list is needed only for unbound data; when bReportFromDatabase is True the
        ' fields come from the data source itself.
        If Not bReportFromDatabase Then
            Me.Fields.Add("Grouping")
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
            Me.Fields.Add("REF_Bank1")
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
            Me.Fields.Add("Bank") ' 10.07.2017
            Me.Fields.Add("MATCH_Type")
            Me.Fields.Add("Match_ID")
            Me.Fields.Add("Matched")
            Me.Fields.Add("Final")
            Me.Fields.Add("InvoiceLabel")
            Me.Fields.Add("CustomerLabel")
            Me.Fields.Add("HowMatched")
            Me.Fields.Add("PMATCH_Matched")
        End If

        ' Logging happens only when bLog is set, and every log call in this file passes level 8
        ' with the same heading.
        If bLog Then
            oBabelLog.Heading = "PelnoVik info: "
            oBabelLog.AddLogEvent("Report_503:  Run DataInitialize", 8)
        End If


    End Sub

    ''' <summary>
    ''' Sets bEmptyReport so other code can tell that no rows arrived.
    ''' </summary>
    Private Sub rp_503_Cremul_Unmatched_NoData(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.NoData
        ' no data? exit
        bEmptyReport = True
        ' Only an unbound report is cancelled here; a database report is not cancelled by this
        ' handler.
        If Not bReportFromDatabase Then
            Me.Cancel()
        End If

        If bLog Then
            oBabelLog.Heading = "PelnoVik info: "
            oBabelLog.AddLogEvent("Report_503:  No data to report", 8)
        End If

    End Sub

    Private Sub rp_503_Cremul_Unmatched_ReportStart(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ReportStart

        If bLog Then
            oBabelLog.Heading = "PelnoVik info: "
            oBabelLog.AddLogEvent("Report_503:  I starten av ReportStart", 8)
        End If

        ' XNET 10.02.2011 - must overwrite the setting in the report_504 !!!
        bShowBatchfooterTotals = True

        ' Reset at the start of each run, so a report object that is run again starts in
        ' first-time state.
        bFirstTime = True

        ' Of the labels filled here, this file reads only sBBRET_VoucherNoLabel, where a non-empty
        ' value replaces the default voucher-number caption.
        Call bb_utils.RetrieveLabels(Nothing, "1", sBBRET_CustomerNoLabel, sBBRET_InvoiceNoLabel, sBBRET_ClientNoLabel, sBBRET_VendroNoLabel, sBBRET_CurrencyLabel, sBBRET_ExchangeRateLabel, sBBRET_GeneralLedgerLabel, sBBRET_VoucherNoLabel, sBBRET_NameLabel, sBBRET_FreetextLabel, sBBRET_CurrencyAmountLabel, sBBRET_Currency2Label, sBBRET_DiscountLabel, sBBRET_BackPaymentLabel, sBBRET_MyFieldLabel, sBBRET_MyField2Label, sBBRET_MyField3Label, sBBRET_Dim1Label, sBBRET_Dim2Label, sBBRET_Dim3Label, sBBRET_Dim4Label, sBBRET_Dim5Label, sBBRET_Dim6Label, sBBRET_Dim7Label, sBBRET_Dim8Label, sBBRET_Dim9Label, sBBRET_Dim10Label)


        ' iBreakLevel decides which header columns are shown. For example, level 5 (batch) shows
        ' production date and client name but hides I_Account, and an unrecognised level such as 7
        ' shows only the production date. bShowDATE_Production is True in every branch.
        Select Case iBreakLevel

            ' Level 0 is the only level that turns batch-footer totals off; the line above had
            ' just set them to True.
            Case 0
                ' No grouping
                bShowBatchfooterTotals = False
                bShowDATE_Production = True
                bShowClientName = False
                bShowI_Account = False

            Case 1
                ' Company
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True

            Case 2
                ' Client
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True

            Case 3
                ' Pr Filenumber ? ? ?
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True

            Case 4
                ' Pr DATE_Production
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True

            Case 5
                ' Pr Batch
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = False

            Case 999
                ' Pr Payment
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True

            Case Else
                ' Pr ??? - No grouping?
                bShowDATE_Production = True
                bShowClientName = False
                bShowI_Account = False

        End Select

        If bLog Then
            oBabelLog.Heading = "PelnoVik info: "
            oBabelLog.AddLogEvent("Report_503:  Etter setting av Pagebreak", 8)
        End If

        ' "D" and "d" are the current culture's long and short date patterns. They are applied to
        ' the run date in the header and footer and to both date text boxes, so all dates on the
        ' page use one style.
        If bUseLongDate Then
            ' 18.01.2020 - changed from short to long date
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

        ' ActiveReports measures these margins in inches, so the right margin is a quarter inch
        ' narrower than the others.
        Me.PageSettings.DefaultPaperSize = True
        Me.PageSettings.DefaultPaperSource = True
        Me.PageSettings.Margins.Bottom = 1
        Me.PageSettings.Margins.Left = 1
        Me.PageSettings.Margins.Right = 0.75
        Me.PageSettings.Margins.Top = 1
        Me.PageSettings.Orientation = DataDynamics.ActiveReports.Document.PageOrientation.Portrait
        ' An empty report name falls back to the localized default title.
        If EmptyString(sReportName) Then
            Me.lblrptHeader.Text = LRS(40112)
        Else
            Me.lblrptHeader.Text = sReportName
        End If

        ' Only the counter named NO is shown, and it is moved to 4 inches from the left edge.
        Me.rptInfoPageCounterGB.Visible = False
        Me.rptInfoPageCounterNO.Visible = True
        Me.rptInfoPageCounterNO.Left = 4


        ' sorting:
        Me.lblDate_Production.Text = LRS(40027)
        Me.lblClient.Text = LRS(40030)
        Me.lblI_Account.Text = LRS(40020)
        Me.lblReceiver.Text = LRS(48011) 'Mottaker
        Me.lblPayor.Text = LRS(40108)
        Me.lblE_Account.Text = LRS(40013)
        Me.lblREF_Bank2.Text = LRS(40011)
        Me.lblREF_Bank1.Text = LRS(40012)
        Me.lblBatchRef.Text = LRS(40045)
        Me.lblDATE_Value.Text = LRS(40003)
        Me.lblVoucherNo.Text = LRS(40068)
        ' A customer-defined voucher label from RetrieveLabels takes precedence over the localized
        ' default set just above.
        If Not EmptyString(sBBRET_VoucherNoLabel) Then
            Me.lblVoucherNo.Text = sBBRET_VoucherNoLabel
        End If
        Me.lblAmountStatement.Text = LRS(40004)
        Me.lblMON_OriginallyPaidAmount.Text = LRS(40037)
        Me.lblMON_InvoiceAmount.Text = LRS(40036)
        Me.lblMON_AccountAmount.Text = LRS(40038)
        Me.lblExchangeRate.Text = LRS(40035)
        Me.lblChargesAbroad.Text = LRS(40043)
        Me.lblChargesDomestic.Text = LRS(40042)
        Me.lblConcerns.Text = LRS(40010)
        ' added 12.02.2021
        Me.lblTotalPayment.Text = LRS(60089)
        Me.lblMatchedAmount.Text = LRS(60088)
        Me.lblUnmatchedAmount.Text = LRS(40029)


        ' Totals:
        Me.lblBatchfooterAmount.Text = LRS(40104)
        Me.lblBatchfooterNoofPayments.Text = LRS(40105)
        Me.lblTotalAmount.Text = LRS(40104)
        Me.lblTotalNoOfPayments.Text = LRS(40106)

        ' In the one special mode, the three extra columns get fixed captions. Otherwise both
        ' their labels and text boxes are hidden, so unused columns leave no headings or empty
        ' boxes.
        If sSpecial = "LINDORFF" Then
            Me.lblExtraD.Text = "Kildekode"
            Me.lblExtra1.Text = "Innbet.kode"
            Me.lblMyField.Text = "Rolle"
        Else
            lblExtraD.Visible = False
            txtExtraD.Visible = False
            lblExtra1.Visible = False
            txtExtra1.Visible = False
            lblMyField.Visible = False
            txtMyField.Visible = False

        End If

        ' ---------
        ' set textboxes (not bound to field) to empty
        sOldI_Account = ""
        ' The client caption defaults to the localized all-clients text.
        sClientInfo = LRS(40107)  ' AllClients
        sBreakField = ""
        bBreak = True

        ' The flags chosen in the Select above are applied here by hiding controls. Controls are
        ' only hidden, never made visible, so the designer's visibility stays in force when a flag
        ' is True.
        If Not bShowBatchfooterTotals Then
            Me.grBatchFooter.Visible = False
        End If

        '16.11.2016 added to show the values in the report, i.e. they can choose what to show
        If Not bShowDATE_Production Then
            Me.txtDATE_Production.Visible = False
        End If
        If Not bShowClientName Then
            Me.txtClientName.Visible = False
        End If
        If Not bShowI_Account Then
            Me.txtI_Account.Visible = False
        End If


        If bLog Then
            oBabelLog.Heading = "PelnoVik info: "
            oBabelLog.AddLogEvent("Report_503:  ReportStart er ferdig kjørt", 8)
        End If


    End Sub

    ''' <summary>
    ''' Runs for each payment group, so the invoice counter and the matched, unmatched and total
    ''' amounts start from zero for every payment.
    ''' </summary>
    Private Sub grPaymentHeader_Format(ByVal sender As Object, ByVal e As EventArgs) Handles grPaymentHeader.Format
        ' Clear counters/totals
        nInvoiceCounter = 0
        txtMatchedAmount.Value = 0
        txtUnmatchedAmount.Value = 0
        txtTotalPayment.Value = 0

        Dim nAdress3YPosn As System.Drawing.PointF

        If EmptyString(txtE_City.Text) Then
            nAdress3YPosn.X = 0
            nAdress3YPosn.Y = 0.45
            Me.txtE_Adr3.Location = nAdress3YPosn
            Me.txtE_Adr3.Visible = True
            Me.txtE_Zip.Visible = False
            Me.txtE_City.Visible = False
        Else
            Me.txtE_Adr3.Visible = False
            Me.txtE_Zip.Visible = True
            Me.txtE_City.Visible = True
        End If

        ' Logged after the layout decision, so a log entry here confirms that the header for this
        ' payment was formatted.
        If bLog Then
            oBabelLog.Heading = "PelnoVik info: "
            oBabelLog.AddLogEvent("Report_503:  grPaymentHeader ferdig kjørt.", 8)
        End If


    End Sub

End Class
