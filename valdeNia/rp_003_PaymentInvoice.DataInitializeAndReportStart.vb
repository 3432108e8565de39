' Sets up and formats a payment and invoice report on the ActiveReports events it handles.
' DataInitialize registers the field names. NoData flags an empty run. ReportStart turns
' iBreakLevel into show/hide flags and sets the page settings and the localized header and label
' texts. The payment header's Format handler then rearranges the receiver address on each pass.
' The handlers share state kept elsewhere in the class: bReportFromDatabase, bUseLongDate,
' iBreakLevel, sReportNumber and sReportName must be set before the report runs. Option Compare
' Text makes the string comparisons here, such as sReportNumber = "3", ignore case.
Option Compare Text

Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document

Partial Public Class rp_003_PaymentInvoice
    Inherits DataDynamics.ActiveReports.ActiveReport

    ''' <summary>
    ''' BreakField is registered for every report. The other names are added only when the data does
    ''' not come from the database, so that code filling the report can address each field by name.
    ''' </summary>
    Private Sub rp_003_PaymentInvoice_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DataInitialize
        Fields.Add("BreakField")
        If Not bReportFromDatabase Then
            ' non-database-report - they should have everything set up
            Fields.Add("Grouping")
            Fields.Add("Company_ID")
            Fields.Add("Babelfile_ID")
            Fields.Add("Batch_ID")
            Fields.Add("Payment_ID")
            Fields.Add("Invoice_ID")
            Fields.Add("Filename")
            Fields.Add("StatementAmount")
            Fields.Add("Client")
            Fields.Add("DATE_Production")
            Fields.Add("BatchRef")
            Fields.Add("I_Account")
            Fields.Add("MON_InvoiceAmount")
            Fields.Add("MON_InvoiceCurrency")
            Fields.Add("MON_TransferredAmount")
            Fields.Add("MON_TransferCurrency")
            Fields.Add("MON_OriginallyPaidAmount")
            Fields.Add("MON_OriginallyPaidCurrency")
            Fields.Add("MON_AccountAmount")
            Fields.Add("MON_AccountCurrency")
            Fields.Add("MON_LocalExchRate")
            Fields.Add("ChargesAbroad")
            Fields.Add("ChargesDomestic")
            Fields.Add("StatusCode")
            Fields.Add("StatusText")
            Fields.Add("E_Name")
            Fields.Add("E_Adr1")
            Fields.Add("E_Adr2")
            Fields.Add("E_Adr3")
            Fields.Add("E_Zip")
            Fields.Add("E_City")
            Fields.Add("E_Account")
            Fields.Add("E_Name")
            Fields.Add("E_CountryCode")
            Fields.Add("REF_Bank1")
            Fields.Add("Unique_ID")
            Fields.Add("I_Name")
            Fields.Add("I_Adr1")
            Fields.Add("I_Adr2")
            Fields.Add("I_Adr3")
            Fields.Add("I_Zip")
            Fields.Add("I_City")
            Fields.Add("REF_Bank1")
            Fields.Add("REF_Bank2")
            Fields.Add("REF_Own")
            Fields.Add("DATE_Value")
            Fields.Add("DATE_Payment")
            Fields.Add("PayCode")
            Fields.Add("PayType")
            Fields.Add("BANK_SWIFTCode")
            Fields.Add("BANK_BranchNo")
            Fields.Add("BANK_BranchType")
            Fields.Add("VoucherNo")
            Fields.Add("ExtraD")
            Fields.Add("Extra1")
            Fields.Add("MATCH_UseOriginalAmountInMatching")
            Fields.Add("ImportFormat")
            Fields.Add("MyField")
            Fields.Add("Unique_ID")
            Fields.Add("InvoiceStatusCode")
            Fields.Add("InvoiceNumber")
            Fields.Add("CustomerNumber")
            Fields.Add("InvoiceAmount")
            Fields.Add("Bank")
            Fields.Add("PelnoVik_ID")
        End If

        ' "D" is the .NET long date pattern, which spells out the month name, and "d" is the short
        ' numeric one. The same block also runs in ReportStart, so whichever handler runs last
        ' sets the same formats.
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
    ''' bEmptyReport records that no rows arrived. Only non-database reports are cancelled here; a
    ''' database report with no data goes on running.
    ''' </summary>
    Private Sub rp_003_PaymentInvoice_NoData(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.NoData
        bEmptyReport = True
        If Not bReportFromDatabase Then
            Me.Cancel()
        End If
    End Sub

    ''' <summary>
    ''' Resets the per-run flags, decides which columns and totals to show from iBreakLevel, then
    ''' applies layout, texts and visibility in that order. The visibility step at the end depends
    ''' on the flags set in the Select.
    ''' </summary>
    Private Sub rp_003_PaymentInvoice_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        bFirstTime = True
        bShowBatchfooterTotals = True

        ' Example: iBreakLevel 5 shows the production date and client name but not I_Account or
        ' the filename, and keeps batch totals on. Level 0 also turns off the batch footer totals.
        ' Level 999 shows all four columns.
        Select Case iBreakLevel
            Case 0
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

        End Select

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

        ' Paper size and source come from the printer defaults. Margins are 1 on the top, bottom
        ' and left and 0.75 on the right, in portrait.
        With Me.PageSettings
            .DefaultPaperSize = True
            .DefaultPaperSource = True
            .Margins.Bottom = 1
            .Margins.Left = 1
            .Margins.Right = 0.75
            .Margins.Top = 1
            .Orientation = PageOrientation.Portrait
        End With

        ' A non-empty sReportName always becomes the header. Without one, report number "3" uses
        ' resource text 40034 and any other number uses 40095.
        If sReportNumber = "3" Then
            If vb_Utils.EmptyString(sReportName) Then
                Me.lblrptHeader.Text = LRS(40034, Nothing, Nothing, Nothing)
            Else
                Me.lblrptHeader.Text = sReportName
            End If
        Else
            If vb_Utils.EmptyString(sReportName) Then
                Me.lblrptHeader.Text = LRS(40095, Nothing, Nothing, Nothing)

            Else
                Me.lblrptHeader.Text = sReportName
            End If
        End If
        ' Hide/show special fields
        rptInfoPageCounterGB.Visible = False
        ' The counter's Left is set to 4 in the same units as the margins above.
        rptInfoPageCounterNO.Visible = True
        rptInfoPageCounterNO.Left = 4

        ' Only break level 1 gets the alternative production-date caption, resource 40044. Every
        ' other level uses 40027.
        If iBreakLevel = 1 Then
            Me.lblDate_Production.Text = LRS(40044, Nothing, Nothing, Nothing)
        Else
            Me.lblDate_Production.Text = LRS(40027, Nothing, Nothing, Nothing)
        End If
        ' Each caption is looked up through LRS by resource number with the three optional
        ' arguments left as Nothing. Resource 40138 serves both I_Account labels, and 40104 serves
        ' both the batch footer amount and total amount labels.
        Me.lblClient.Text = LRS(40030, Nothing, Nothing, Nothing)
        Me.lblI_Account.Text = LRS(40138, Nothing, Nothing, Nothing)
        Me.lblReceiver.Text = LRS(48011, Nothing, Nothing, Nothing)
        Me.lblPayor.Text = LRS(40108, Nothing, Nothing, Nothing)
        Me.lblPayI_Account.Text = LRS(40138, Nothing, Nothing, Nothing)
        Me.lblE_Account.Text = LRS(40139, Nothing, Nothing, Nothing)
        Me.lblREF_Bank1.Text = LRS(40011, Nothing, Nothing, Nothing)
        Me.lblREF_Bank2.Text = LRS(40012, Nothing, Nothing, Nothing)
        ' The own-reference caption comes from a resource without a trailing colon, so one is
        ' appended here to match the other labels.
        Me.lblREF_Own.Text = LRS(60072, Nothing, Nothing, Nothing) & ":"
        Me.lblDATE_Value.Text = LRS(40003, Nothing, Nothing, Nothing)
        Me.lblBIC.Text = "BIC:"
        Me.lblBANK_Branch.Text = LRS(40109, Nothing, Nothing, Nothing) 'Branch
        Me.lblVoucherNo.Text = LRS(40068, Nothing, Nothing, Nothing)
        Me.lblMON_OriginallyPaidAmount.Text = LRS(40037, Nothing, Nothing, Nothing)
        Me.lblMON_InvoiceAmount.Text = LRS(40036, Nothing, Nothing, Nothing)
        Me.lblMON_AccountAmount.Text = LRS(40038, Nothing, Nothing, Nothing)
        Me.lblExchangeRate.Text = LRS(40035, Nothing, Nothing, Nothing)
        Me.lblChargesAbroad.Text = LRS(40043, Nothing, Nothing, Nothing)
        Me.lblChargesDomestic.Text = LRS(40042, Nothing, Nothing, Nothing)
        Me.lblBatchfooterAmount.Text = LRS(40104, Nothing, Nothing, Nothing)
        Me.lblBatchfooterNoofPayments.Text = LRS(40105, Nothing, Nothing, Nothing)

        Me.lblTotalAmount.Text = LRS(40104, Nothing, Nothing, Nothing)
        Me.lblTotalNoOfPayments.Text = LRS(40106, Nothing, Nothing, Nothing) 'Sum payments

        ' Both values are set on every start, so a rerun of the same report begins with an empty
        ' previous account and a fresh client-info text.
        sOldI_Account = ""
        sClientInfo = LRS(40107, Nothing, Nothing, Nothing)


        ' These checks only hide controls and never make one visible. A flag that is True
        ' therefore leaves the control as the designer set it.
        If Not bShowBatchfooterTotals Then
            grBatchFooter.Visible = False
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

    End Sub

    ''' <summary>
    ''' Runs each time the payment header is formatted, so the layout is chosen for each payment
    ''' from its own receiver data.
    ''' </summary>
    Private Sub grPaymentHeader_Format(ByVal sender As Object, ByVal e As EventArgs) Handles grPaymentHeader.Format

        ' With no city, the third address line moves up to (0, 0.45) in the section and the zip
        ' and city boxes are hidden. Report number "11" hides that line as well. When a city is
        ' present, the third line is hidden and zip and city are shown. Example: a receiver with
        ' city text gets zip and city only.
        If vb_Utils.EmptyString(Me.txtE_City.Text) Then
            ' PointF is a structure, so X and Y are filled in on a local copy before it is
            ' assigned to Location in one step.
            Dim tmpPoint As PointF
            tmpPoint.X = 0
            tmpPoint.Y = 0.45
            Me.txtE_Adr3.Location = tmpPoint
            If sReportNumber <> "11" Then
                txtE_Adr3.Visible = True
            Else
                txtE_Adr3.Visible = False
            End If
            Me.txtE_Zip.Visible = False
            Me.txtE_City.Visible = False
        Else
            Me.txtE_Adr3.Visible = False
            Me.txtE_Zip.Visible = True
            Me.txtE_City.Visible = True
        End If

    End Sub

End Class
