Option Compare Text
Option Strict Off
Option Explicit On

''' <summary>
''' Payment report over imported files, grouped by BreakField in grBatchHeader, which starts a new
''' page for each group. Data comes either from the BabelFiles collection, fed one payment per
''' FetchData call, or from a bound data source when ReportFromDatabase is set.
''' </summary>
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class rp_002_Payment
    Inherits DataDynamics.ActiveReports.ActiveReport

    ''' <summary>
    ''' Set through the BabelFiles property and walked by FetchData. When ReportFromDatabase is
    ''' False it must be set before the report runs, because FetchData reads its Count on the first
    ''' call.
    ''' </summary>
    Dim oBabelFiles As BabelFiles
    ''' <summary>
    ''' Holds the file that FetchData is currently walking. It is Nothing until the first call, and
    ''' lCounter2 records which file index it holds so the file is reloaded only when the index
    ''' moves on.
    ''' </summary>
    Dim oBabelFile As BabelFile
    ''' <summary>
    ''' The current batch and payment are kept in fields so that the field-filling code after the
    ''' walk can read the item that the loops stopped on.
    ''' </summary>
    Dim oBatch As Batch
    Dim oPayment As Payment
    Dim oInvoice As Invoice
    ''' <summary>
    ''' Copied from the Company_ID, Babelfile_ID, Batch_ID and Payment_ID fields at the end of each
    ''' FetchData call that returns a record.
    ''' </summary>
    Dim iCompany_ID As Integer
    Dim iBabelfile_ID As Integer
    Dim iBatch_ID As Integer
    Dim iPayment_ID As Integer
    ''' <summary>
    ''' sI_Account is the current record's account. sOldI_Account is the last account passed to
    ''' FindClientName, and ReportStart clears it before the first record.
    ''' </summary>
    Dim sOldI_Account, sI_Account As String
    ''' <summary>
    ''' The text put into txtClientName. ReportStart gives it LRS text. In collection mode each
    ''' payment overwrites it with I_Client, and a profile lookup can replace that again. In
    ''' database mode nothing overwrites it, so every header shows the LRS text.
    ''' </summary>
    Dim sClientInfo As String
    ''' <summary>
    ''' Caches the last FindClientName result, so payments on the same account reuse it without
    ''' another lookup.
    ''' </summary>
    Dim sClientName As String
    ''' <summary>
    ''' These five flags are derived from iBreakLevel in ReportStart and then used once to hide
    ''' group-header boxes and the batch footer.
    ''' </summary>
    Dim bShowBatchfooterTotals As Boolean
    Dim bShowDATE_Production As Boolean
    Dim bShowClientName As Boolean
    Dim bShowI_Account As Boolean
    Dim bShowFilename As Boolean
    Dim sReportName As String
    ''' <summary>
    ''' Chooses the special layouts in ReportStart and FetchData. Option Compare Text makes the =
    ''' tests against it case-insensitive.
    ''' </summary>
    Dim sSpecial As String
    ''' <summary>
    ''' Selects both the header fields that are shown and how FetchData builds BreakField. If it is
    ''' never set, it stays 0, which gives a single group.
    ''' </summary>
    Dim iBreakLevel As Integer
    Dim bUseLongDate As Boolean
    Dim sReportNumber As String
    ''' <summary>
    ''' When True, DataInitialize adds only BreakField and FetchData skips the collection walk. The
    ''' bound source must then supply every field that the code after the EOF check reads by name.
    ''' </summary>
    Dim bReportFromDatabase As Boolean
    ''' <summary>
    ''' Set only by the NoData handler and read through the EmptyReport property.
    ''' </summary>
    Dim bEmptyReport As Boolean
    Dim bPrintReport As Boolean
    Dim sPrinterName As String
    Dim bAskForPrinter As Boolean
    Dim sClientNumber As String
    ''' <summary>
    ''' Set by ReportOnSelectedItems, or turned on as a side effect of the Special setter. It makes
    ''' FetchData skip payments whose marked invoices total zero.
    ''' </summary>
    Dim bReportOnSelectedItems As Boolean
    Dim bIncludeOCR As Boolean
    Dim bSQLServer As Boolean = False
    ''' <summary>
    ''' Owned by the report. ReportStart assigns it only for the wide special layout, and Dispose or
    ''' a later ReportStart releases it.
    ''' </summary>
    Dim oFilenameFont As System.Drawing.Font

	''' <summary>
	''' InitializeComponent must run here, because the event handlers and ReportStart all reach the
	''' designer controls it creates.
	''' </summary>
	Public Sub New()
		MyBase.New
		
		'This call is required by the ActiveReports Designer.
		InitializeComponent
	End Sub
	
	'ActiveReports overrides the Dispose method to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		' Releases the filename font created for the special layout.
		If disposing Then
			If Not oFilenameFont Is Nothing Then
				oFilenameFont.Dispose()
			End If
		End If
		' The base Dispose runs after the font is released, so the report's own resources go first
		' and the component list follows.
		MyBase.Dispose(disposing)
	End Sub
	
	''' <summary>
	''' The sections are declared WithEvents so that handlers such as grBatchHeader_Format can bind
	''' to them with Handles.
	''' </summary>
	Private WithEvents PageHeader1 As DataDynamics.ActiveReports.PageHeader
	Private WithEvents Detail As DataDynamics.ActiveReports.Detail
	Private WithEvents PageFooter1 As DataDynamics.ActiveReports.PageFooter
	
	'ActiveReports needs the following method for the report designer.
	'Modifying this method may cause the report designer to stop working.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rp_002_Payment))
		Me.PageHeader1 = New DataDynamics.ActiveReports.PageHeader
		Me.lblrptHeader = New DataDynamics.ActiveReports.Label
		Me.rptInfoPageHeaderDate = New DataDynamics.ActiveReports.ReportInfo
		Me.linePageHeader = New DataDynamics.ActiveReports.Line
		Me.txtRunDate = New DataDynamics.ActiveReports.TextBox
		Me.Detail = New DataDynamics.ActiveReports.Detail
		Me.txtE_Name = New DataDynamics.ActiveReports.TextBox
		Me.txtE_Account = New DataDynamics.ActiveReports.TextBox
		Me.txtREF_Bank1 = New DataDynamics.ActiveReports.TextBox
		Me.txtDATE_Value = New DataDynamics.ActiveReports.TextBox
		Me.txtMON_P_InvoiceCurrency = New DataDynamics.ActiveReports.TextBox
		Me.txtMON_P_TransferredAmount = New DataDynamics.ActiveReports.TextBox
		Me.txtREF_Own = New DataDynamics.ActiveReports.TextBox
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
		Me.txtFilename = New DataDynamics.ActiveReports.TextBox
		Me.lblFilename = New DataDynamics.ActiveReports.Label
		Me.grBatchFooter = New DataDynamics.ActiveReports.GroupFooter
		Me.lblBatchfooterAmount = New DataDynamics.ActiveReports.Label
		Me.txtBatchfooterAmount = New DataDynamics.ActiveReports.TextBox
		Me.lblBatchfooterNoofPayments = New DataDynamics.ActiveReports.Label
		Me.txtBatchfooterNoofPayments = New DataDynamics.ActiveReports.TextBox
		Me.LineBatchFooter1 = New DataDynamics.ActiveReports.Line
		CType(Me.lblrptHeader,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.rptInfoPageHeaderDate,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.txtRunDate,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.txtE_Name,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.txtE_Account,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.txtREF_Bank1,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.txtDATE_Value,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.txtMON_P_InvoiceCurrency,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.txtMON_P_TransferredAmount,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.txtREF_Own,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.rptInfoPageFooterDate,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.rptInfoPageCounterNO,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.rptInfoPageCounterGB,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.txtTotalNoOfPayments,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.lblTotalNoOfPayments,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.txtTotalAmount,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.lblTotalAmount,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.txtI_Account,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.txtDATE_Production,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.txtClientName,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.lblDate_Production,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.lblClient,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.lblI_Account,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.txtFilename,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.lblFilename,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.lblBatchfooterAmount,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.txtBatchfooterAmount,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.lblBatchfooterNoofPayments,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me.txtBatchfooterNoofPayments,System.ComponentModel.ISupportInitialize).BeginInit
		CType(Me,System.ComponentModel.ISupportInitialize).BeginInit
		Me.PageHeader1.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.lblrptHeader, Me.rptInfoPageHeaderDate, Me.linePageHeader, Me.txtRunDate})
		Me.PageHeader1.Height = 0.4479167!
		Me.PageHeader1.Name = "PageHeader1"
		Me.lblrptHeader.Height = 0.2951389!
		Me.lblrptHeader.HyperLink = Nothing
		Me.lblrptHeader.Left = 1.3!
		Me.lblrptHeader.Name = "lblrptHeader"
		Me.lblrptHeader.Style = "font-size: 18pt; text-align: center"
		Me.lblrptHeader.Text = "Payments"
		Me.lblrptHeader.Top = 0!
		Me.lblrptHeader.Width = 3.641667!
		Me.rptInfoPageHeaderDate.CanGrow = false
		Me.rptInfoPageHeaderDate.FormatString = "{RunDateTime:}"
		Me.rptInfoPageHeaderDate.Height = 0.1875!
		Me.rptInfoPageHeaderDate.Left = 5.3125!
		Me.rptInfoPageHeaderDate.Name = "rptInfoPageHeaderDate"
		Me.rptInfoPageHeaderDate.Style = "text-align: right"
		Me.rptInfoPageHeaderDate.Top = 0!
		Me.rptInfoPageHeaderDate.Width = 1.1875!
		Me.linePageHeader.Height = 0!
		Me.linePageHeader.Left = 0!
		Me.linePageHeader.LineWeight = 1!
		Me.linePageHeader.Name = "linePageHeader"
		Me.linePageHeader.Top = 0.375!
		Me.linePageHeader.Width = 6.5!
		Me.linePageHeader.X1 = 0!
		Me.linePageHeader.X2 = 6.5!
		Me.linePageHeader.Y1 = 0.375!
		Me.linePageHeader.Y2 = 0.375!
		Me.txtRunDate.Height = 0.15!
		Me.txtRunDate.Left = 5.312!
		Me.txtRunDate.Name = "txtRunDate"
		Me.txtRunDate.OutputFormat = resources.GetString("txtRunDate.OutputFormat")
		Me.txtRunDate.Style = "font-size: 10pt"
		Me.txtRunDate.Text = "txtRunDate"
		Me.txtRunDate.Top = 0.145!
		Me.txtRunDate.Width = 0.85!
		Me.Detail.CanShrink = true
		Me.Detail.ColumnSpacing = 0!
		Me.Detail.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.txtE_Name, Me.txtE_Account, Me.txtREF_Bank1, Me.txtDATE_Value, Me.txtMON_P_InvoiceCurrency, Me.txtMON_P_TransferredAmount, Me.txtREF_Own})
		Me.Detail.Height = 0.3125!
		Me.Detail.Name = "Detail"
		Me.txtE_Name.CanGrow = false
		Me.txtE_Name.Height = 0.15!
		Me.txtE_Name.Left = 0!
		Me.txtE_Name.Name = "txtE_Name"
		Me.txtE_Name.Style = "font-family: Arial; font-size: 8pt; ddo-char-set: 1"
		Me.txtE_Name.Text = "txtE_Name"
		Me.txtE_Name.Top = 0!
		Me.txtE_Name.Width = 1.5!
		Me.txtE_Account.DataField = "E_Account"
		Me.txtE_Account.Height = 0.15!
		Me.txtE_Account.Left = 1.52!
		Me.txtE_Account.Name = "txtE_Account"
		Me.txtE_Account.Style = "font-size: 8pt"
		Me.txtE_Account.Text = "txtE_Account"
		Me.txtE_Account.Top = 0!
		Me.txtE_Account.Width = 1.58!
		Me.txtREF_Bank1.DataField = "REF_Bank1"
		Me.txtREF_Bank1.Height = 0.15!
		Me.txtREF_Bank1.Left = 3.1!
		Me.txtREF_Bank1.Name = "txtREF_Bank1"
		Me.txtREF_Bank1.Style = "font-size: 8pt"
		Me.txtREF_Bank1.Text = "txtREF_Bank1"
		Me.txtREF_Bank1.Top = 0!
		Me.txtREF_Bank1.Width = 1.2!
		Me.txtDATE_Value.Height = 0.15!
		Me.txtDATE_Value.Left = 4.35!
		Me.txtDATE_Value.Name = "txtDATE_Value"
		Me.txtDATE_Value.OutputFormat = resources.GetString("txtDATE_Value.OutputFormat")
		Me.txtDATE_Value.Style = "font-size: 8pt"
		Me.txtDATE_Value.Text = "txtDATE_Value"
		Me.txtDATE_Value.Top = 0!
		Me.txtDATE_Value.Width = 0.85!
		Me.txtMON_P_InvoiceCurrency.DataField = "MON_InvoiceCurrency"
		Me.txtMON_P_InvoiceCurrency.Height = 0.15!
		Me.txtMON_P_InvoiceCurrency.Left = 5.25!
		Me.txtMON_P_InvoiceCurrency.Name = "txtMON_P_InvoiceCurrency"
		Me.txtMON_P_InvoiceCurrency.Style = "font-size: 8pt"
		Me.txtMON_P_InvoiceCurrency.Text = "PCur"
		Me.txtMON_P_InvoiceCurrency.Top = 0!
		Me.txtMON_P_InvoiceCurrency.Width = 0.3!
		Me.txtMON_P_TransferredAmount.DataField = "MON_TransferredAmount"
		Me.txtMON_P_TransferredAmount.Height = 0.15!
		Me.txtMON_P_TransferredAmount.Left = 5.55!
		Me.txtMON_P_TransferredAmount.Name = "txtMON_P_TransferredAmount"
		Me.txtMON_P_TransferredAmount.OutputFormat = resources.GetString("txtMON_P_TransferredAmount.OutputFormat")
		Me.txtMON_P_TransferredAmount.Style = "font-size: 8pt; text-align: right"
		Me.txtMON_P_TransferredAmount.Text = "txtMON_P_TransferredAmount"
		Me.txtMON_P_TransferredAmount.Top = 0!
		Me.txtMON_P_TransferredAmount.Width = 0.9!
		Me.txtREF_Own.Height = 0.15!
		Me.txtREF_Own.Left = 2.3!
		Me.txtREF_Own.Name = "txtREF_Own"
		Me.txtREF_Own.Style = "font-size: 8pt"
		Me.txtREF_Own.Text = "txtREF_Own"
		Me.txtREF_Own.Top = 0!
		Me.txtREF_Own.Visible = false
		Me.txtREF_Own.Width = 1.2!
		Me.PageFooter1.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.rptInfoPageFooterDate, Me.rptInfoPageCounterNO, Me.rptInfoPageCounterGB})
		Me.PageFooter1.Height = 0.25!
		Me.PageFooter1.Name = "PageFooter1"
		Me.rptInfoPageFooterDate.CanGrow = false
		Me.rptInfoPageFooterDate.FormatString = "{RunDateTime:}"
		Me.rptInfoPageFooterDate.Height = 0.1875!
		Me.rptInfoPageFooterDate.Left = 0!
		Me.rptInfoPageFooterDate.Name = "rptInfoPageFooterDate"
		Me.rptInfoPageFooterDate.Style = ""
		Me.rptInfoPageFooterDate.Top = 0!
		Me.rptInfoPageFooterDate.Width = 2!
		Me.rptInfoPageCounterNO.FormatString = "Side {PageNumber} av {PageCount}"
		Me.rptInfoPageCounterNO.Height = 0.188!
		Me.rptInfoPageCounterNO.Left = 3!
		Me.rptInfoPageCounterNO.Name = "rptInfoPageCounterNO"
		Me.rptInfoPageCounterNO.Style = "text-align: right"
		Me.rptInfoPageCounterNO.Top = 0!
		Me.rptInfoPageCounterNO.Width = 2.25!
		Me.rptInfoPageCounterGB.FormatString = "Page {PageNumber} of {PageCount}"
		Me.rptInfoPageCounterGB.Height = 0.188!
		Me.rptInfoPageCounterGB.Left = 4!
		Me.rptInfoPageCounterGB.Name = "rptInfoPageCounterGB"
		Me.rptInfoPageCounterGB.Style = "text-align: right"
		Me.rptInfoPageCounterGB.Top = 0!
		Me.rptInfoPageCounterGB.Width = 2.25!
		Me.grBabelFileHeader.CanShrink = true
		Me.grBabelFileHeader.GroupKeepTogether = DataDynamics.ActiveReports.GroupKeepTogether.All
		Me.grBabelFileHeader.Height = 0.0625!
		Me.grBabelFileHeader.Name = "grBabelFileHeader"
		Me.grBabelFileFooter.CanShrink = true
		Me.grBabelFileFooter.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.LineBabelFileFooter2, Me.LineBabelFileFooter1, Me.txtTotalNoOfPayments, Me.lblTotalNoOfPayments, Me.txtTotalAmount, Me.lblTotalAmount})
		Me.grBabelFileFooter.Height = 0.3541667!
		Me.grBabelFileFooter.Name = "grBabelFileFooter"
		Me.LineBabelFileFooter2.Height = 0!
		Me.LineBabelFileFooter2.Left = 3.7!
		Me.LineBabelFileFooter2.LineWeight = 1!
		Me.LineBabelFileFooter2.Name = "LineBabelFileFooter2"
		Me.LineBabelFileFooter2.Top = 0.32!
		Me.LineBabelFileFooter2.Width = 2.8!
		Me.LineBabelFileFooter2.X1 = 3.7!
		Me.LineBabelFileFooter2.X2 = 6.5!
		Me.LineBabelFileFooter2.Y1 = 0.32!
		Me.LineBabelFileFooter2.Y2 = 0.32!
		Me.LineBabelFileFooter1.Height = 0!
		Me.LineBabelFileFooter1.Left = 3.7!
		Me.LineBabelFileFooter1.LineWeight = 1!
		Me.LineBabelFileFooter1.Name = "LineBabelFileFooter1"
		Me.LineBabelFileFooter1.Top = 0.3!
		Me.LineBabelFileFooter1.Width = 2.8!
		Me.LineBabelFileFooter1.X1 = 3.7!
		Me.LineBabelFileFooter1.X2 = 6.5!
		Me.LineBabelFileFooter1.Y1 = 0.3!
		Me.LineBabelFileFooter1.Y2 = 0.3!
		Me.txtTotalNoOfPayments.CanGrow = false
		Me.txtTotalNoOfPayments.DataField = "MON_TransferredAmount"
		Me.txtTotalNoOfPayments.Height = 0.15!
		Me.txtTotalNoOfPayments.Left = 4.6!
		Me.txtTotalNoOfPayments.Name = "txtTotalNoOfPayments"
		Me.txtTotalNoOfPayments.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; ddo-char-set: 0"
		Me.txtTotalNoOfPayments.SummaryFunc = DataDynamics.ActiveReports.SummaryFunc.Count
		Me.txtTotalNoOfPayments.SummaryGroup = "grBatchHeader"
		Me.txtTotalNoOfPayments.SummaryType = DataDynamics.ActiveReports.SummaryType.GrandTotal
		Me.txtTotalNoOfPayments.Text = "txtTotalNoOfPayments"
		Me.txtTotalNoOfPayments.Top = 0.1!
		Me.txtTotalNoOfPayments.Width = 0.3!
		Me.lblTotalNoOfPayments.Height = 0.15!
		Me.lblTotalNoOfPayments.HyperLink = Nothing
		Me.lblTotalNoOfPayments.Left = 3.7!
		Me.lblTotalNoOfPayments.Name = "lblTotalNoOfPayments"
		Me.lblTotalNoOfPayments.Style = "font-size: 8.25pt; font-weight: bold; ddo-char-set: 0"
		Me.lblTotalNoOfPayments.Text = "lblTotalNoOfPayments"
		Me.lblTotalNoOfPayments.Top = 0.1!
		Me.lblTotalNoOfPayments.Width = 0.9!
		Me.txtTotalAmount.DataField = "MON_TransferredAmount"
		Me.txtTotalAmount.Height = 0.15!
		Me.txtTotalAmount.Left = 5.45!
		Me.txtTotalAmount.Name = "txtTotalAmount"
		Me.txtTotalAmount.OutputFormat = resources.GetString("txtTotalAmount.OutputFormat")
		Me.txtTotalAmount.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; ddo-char-set: 0"
		Me.txtTotalAmount.SummaryGroup = "grBatchHeader"
		Me.txtTotalAmount.SummaryType = DataDynamics.ActiveReports.SummaryType.GrandTotal
		Me.txtTotalAmount.Text = "txtTotalAmount"
		Me.txtTotalAmount.Top = 0.1!
		Me.txtTotalAmount.Width = 1!
		Me.lblTotalAmount.Height = 0.15!
		Me.lblTotalAmount.HyperLink = Nothing
		Me.lblTotalAmount.Left = 4.95!
		Me.lblTotalAmount.Name = "lblTotalAmount"
		Me.lblTotalAmount.Style = "font-size: 8.25pt; font-weight: bold; ddo-char-set: 0"
		Me.lblTotalAmount.Text = "lblTotalAmount"
		Me.lblTotalAmount.Top = 0.1!
		Me.lblTotalAmount.Width = 0.5!
		Me.grBatchHeader.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.shapeBatchHeader, Me.txtI_Account, Me.txtDATE_Production, Me.txtClientName, Me.lblDate_Production, Me.lblClient, Me.lblI_Account, Me.txtFilename, Me.lblFilename})
		Me.grBatchHeader.DataField = "BreakField"
		Me.grBatchHeader.Height = 0.5!
		Me.grBatchHeader.Name = "grBatchHeader"
		Me.grBatchHeader.NewPage = DataDynamics.ActiveReports.NewPage.Before
		Me.shapeBatchHeader.Height = 0.4!
		Me.shapeBatchHeader.Left = 0!
		Me.shapeBatchHeader.Name = "shapeBatchHeader"
		Me.shapeBatchHeader.RoundingRadius = 9.999999!
		Me.shapeBatchHeader.Style = DataDynamics.ActiveReports.ShapeType.RoundRect
		Me.shapeBatchHeader.Top = 0.05!
		Me.shapeBatchHeader.Width = 6.45!
		Me.txtI_Account.DataField = "I_Account"
		Me.txtI_Account.Height = 0.19!
		Me.txtI_Account.Left = 4.5!
		Me.txtI_Account.Name = "txtI_Account"
		Me.txtI_Account.Style = "font-size: 10pt; font-weight: normal"
		Me.txtI_Account.Text = "txtI_Account"
		Me.txtI_Account.Top = 0.22!
		Me.txtI_Account.Width = 1.9!
		Me.txtDATE_Production.CanShrink = true
		Me.txtDATE_Production.Height = 0.19!
		Me.txtDATE_Production.Left = 1.5!
		Me.txtDATE_Production.Name = "txtDATE_Production"
		Me.txtDATE_Production.OutputFormat = resources.GetString("txtDATE_Production.OutputFormat")
		Me.txtDATE_Production.Style = "font-size: 10pt"
		Me.txtDATE_Production.Text = "txtDATE_Production"
		Me.txtDATE_Production.Top = 0.06!
		Me.txtDATE_Production.Width = 1.823!
		Me.txtClientName.CanGrow = false
		Me.txtClientName.Height = 0.19!
		Me.txtClientName.Left = 4.5!
		Me.txtClientName.Name = "txtClientName"
		Me.txtClientName.Style = "font-size: 10pt"
		Me.txtClientName.Text = "txtClientName"
		Me.txtClientName.Top = 0.06!
		Me.txtClientName.Width = 1.9!
		Me.lblDate_Production.Height = 0.19!
		Me.lblDate_Production.HyperLink = Nothing
		Me.lblDate_Production.Left = 0.125!
		Me.lblDate_Production.Name = "lblDate_Production"
		Me.lblDate_Production.Style = "font-size: 10pt"
		Me.lblDate_Production.Text = "lblDate_Production"
		Me.lblDate_Production.Top = 0.06!
		Me.lblDate_Production.Width = 1.313!
		Me.lblClient.Height = 0.19!
		Me.lblClient.HyperLink = Nothing
		Me.lblClient.Left = 3.5!
		Me.lblClient.Name = "lblClient"
		Me.lblClient.Style = "font-size: 10pt"
		Me.lblClient.Text = "lblClient"
		Me.lblClient.Top = 0.06!
		Me.lblClient.Width = 1!
		Me.lblI_Account.Height = 0.19!
		Me.lblI_Account.HyperLink = Nothing
		Me.lblI_Account.Left = 3.5!
		Me.lblI_Account.Name = "lblI_Account"
		Me.lblI_Account.Style = "font-size: 10pt"
		Me.lblI_Account.Text = "lblI_Account"
		Me.lblI_Account.Top = 0.22!
		Me.lblI_Account.Width = 1!
		Me.txtFilename.CanGrow = false
		Me.txtFilename.DataField = "Filename"
		Me.txtFilename.Height = 0.19!
		Me.txtFilename.Left = 1.5!
		Me.txtFilename.Name = "txtFilename"
		Me.txtFilename.Style = "font-size: 10pt; font-weight: normal; text-align: left"
		Me.txtFilename.Text = "txtFilename_ToMove"
		Me.txtFilename.Top = 0.22!
		Me.txtFilename.Width = 1.9!
		Me.lblFilename.Height = 0.19!
		Me.lblFilename.HyperLink = Nothing
		Me.lblFilename.Left = 0.125!
		Me.lblFilename.Name = "lblFilename"
		Me.lblFilename.Style = "font-size: 10pt; text-align: left"
		Me.lblFilename.Text = "lblFilename"
		Me.lblFilename.Top = 0.22!
		Me.lblFilename.Width = 1.313!
		Me.grBatchFooter.CanShrink = true
		Me.grBatchFooter.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.lblBatchfooterAmount, Me.txtBatchfooterAmount, Me.lblBatchfooterNoofPayments, Me.txtBatchfooterNoofPayments, Me.LineBatchFooter1})
		Me.grBatchFooter.Height = 0.3!
		Me.grBatchFooter.Name = "grBatchFooter"
		Me.lblBatchfooterAmount.Height = 0.15!
		Me.lblBatchfooterAmount.HyperLink = Nothing
		Me.lblBatchfooterAmount.Left = 4.95!
		Me.lblBatchfooterAmount.Name = "lblBatchfooterAmount"
		Me.lblBatchfooterAmount.Style = "font-size: 8.25pt; ddo-char-set: 0"
		Me.lblBatchfooterAmount.Text = "lblBatchfooterAmount"
		Me.lblBatchfooterAmount.Top = 0.08!
		Me.lblBatchfooterAmount.Width = 0.5!
		Me.txtBatchfooterAmount.DataField = "MON_TransferredAmount"
		Me.txtBatchfooterAmount.Height = 0.15!
		Me.txtBatchfooterAmount.Left = 5.45!
		Me.txtBatchfooterAmount.Name = "txtBatchfooterAmount"
		Me.txtBatchfooterAmount.OutputFormat = resources.GetString("txtBatchfooterAmount.OutputFormat")
		Me.txtBatchfooterAmount.Style = "font-size: 8.25pt; text-align: right; ddo-char-set: 0"
		Me.txtBatchfooterAmount.SummaryGroup = "grBatchHeader"
		Me.txtBatchfooterAmount.SummaryRunning = DataDynamics.ActiveReports.SummaryRunning.Group
		Me.txtBatchfooterAmount.SummaryType = DataDynamics.ActiveReports.SummaryType.SubTotal
		Me.txtBatchfooterAmount.Text = "txtBatchfooterAmount"
		Me.txtBatchfooterAmount.Top = 0.08!
		Me.txtBatchfooterAmount.Width = 1!
		Me.lblBatchfooterNoofPayments.Height = 0.15!
		Me.lblBatchfooterNoofPayments.HyperLink = Nothing
		Me.lblBatchfooterNoofPayments.Left = 3.7!
		Me.lblBatchfooterNoofPayments.Name = "lblBatchfooterNoofPayments"
		Me.lblBatchfooterNoofPayments.Style = "font-size: 8.25pt; ddo-char-set: 0"
		Me.lblBatchfooterNoofPayments.Text = "lblBatchfooterNoofPayments"
		Me.lblBatchfooterNoofPayments.Top = 0.08!
		Me.lblBatchfooterNoofPayments.Width = 0.9!
		Me.txtBatchfooterNoofPayments.DataField = "Grouping"
		Me.txtBatchfooterNoofPayments.Height = 0.15!
		Me.txtBatchfooterNoofPayments.Left = 4.6!
		Me.txtBatchfooterNoofPayments.Name = "txtBatchfooterNoofPayments"
		Me.txtBatchfooterNoofPayments.Style = "font-size: 8.25pt; text-align: right; ddo-char-set: 0"
		Me.txtBatchfooterNoofPayments.SummaryFunc = DataDynamics.ActiveReports.SummaryFunc.Count
		Me.txtBatchfooterNoofPayments.SummaryGroup = "grBatchHeader"
		Me.txtBatchfooterNoofPayments.SummaryRunning = DataDynamics.ActiveReports.SummaryRunning.Group
		Me.txtBatchfooterNoofPayments.SummaryType = DataDynamics.ActiveReports.SummaryType.SubTotal
		Me.txtBatchfooterNoofPayments.Text = "txtBatchfooterNoofPayments"
		Me.txtBatchfooterNoofPayments.Top = 0.08!
		Me.txtBatchfooterNoofPayments.Width = 0.3!
		Me.LineBatchFooter1.Height = 0!
		Me.LineBatchFooter1.Left = 3.7!
		Me.LineBatchFooter1.LineWeight = 1!
		Me.LineBatchFooter1.Name = "LineBatchFooter1"
		Me.LineBatchFooter1.Top = 0.26!
		Me.LineBatchFooter1.Width = 2.8!
		Me.LineBatchFooter1.X1 = 3.7!
		Me.LineBatchFooter1.X2 = 6.5!
		Me.LineBatchFooter1.Y1 = 0.26!
		Me.LineBatchFooter1.Y2 = 0.26!
		Me.MasterReport = false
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
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; font"& _ 
				"-size: 10pt; color: Black", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: ita"& _ 
				"lic", "Heading2", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
		CType(Me.lblrptHeader,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.rptInfoPageHeaderDate,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtRunDate,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtE_Name,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtE_Account,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtREF_Bank1,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtDATE_Value,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtMON_P_InvoiceCurrency,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtMON_P_TransferredAmount,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtREF_Own,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.rptInfoPageFooterDate,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.rptInfoPageCounterNO,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.rptInfoPageCounterGB,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtTotalNoOfPayments,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblTotalNoOfPayments,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtTotalAmount,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblTotalAmount,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtI_Account,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtDATE_Production,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtClientName,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblDate_Production,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblClient,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblI_Account,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtFilename,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblFilename,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblBatchfooterAmount,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtBatchfooterAmount,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblBatchfooterNoofPayments,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtBatchfooterNoofPayments,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me,System.ComponentModel.ISupportInitialize).EndInit
	End Sub
	''' <summary>
	''' These controls are created in InitializeComponent. ReportStart moves, resizes and relabels
	''' many of them, and FetchData writes values into the unbound ones.
	''' </summary>
	Friend WithEvents lblrptHeader As DataDynamics.ActiveReports.Label
	Friend WithEvents grBabelFileHeader As DataDynamics.ActiveReports.GroupHeader
	Friend WithEvents grBabelFileFooter As DataDynamics.ActiveReports.GroupFooter
	Friend WithEvents grBatchHeader As DataDynamics.ActiveReports.GroupHeader
	Friend WithEvents txtI_Account As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtDATE_Production As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtMON_P_TransferredAmount As DataDynamics.ActiveReports.TextBox
	Friend WithEvents rptInfoPageHeaderDate As DataDynamics.ActiveReports.ReportInfo
	Friend WithEvents linePageHeader As DataDynamics.ActiveReports.Line
	Friend WithEvents txtClientName As DataDynamics.ActiveReports.TextBox
	Friend WithEvents lblDate_Production As DataDynamics.ActiveReports.Label
	Friend WithEvents lblClient As DataDynamics.ActiveReports.Label
	Friend WithEvents lblI_Account As DataDynamics.ActiveReports.Label
	Friend WithEvents rptInfoPageFooterDate As DataDynamics.ActiveReports.ReportInfo
	Friend WithEvents rptInfoPageCounterNO As DataDynamics.ActiveReports.ReportInfo
	Friend WithEvents rptInfoPageCounterGB As DataDynamics.ActiveReports.ReportInfo
	Friend WithEvents txtE_Name As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtE_Account As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtREF_Bank1 As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtMON_P_InvoiceCurrency As DataDynamics.ActiveReports.TextBox
	Friend WithEvents txtDATE_Value As DataDynamics.ActiveReports.TextBox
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
	''' <summary>
	''' grBatchFooter is hidden at break level 0. txtFilename and txtREF_Own are shown or hidden
	''' according to the break level and sSpecial.
	''' </summary>
	Private WithEvents grBatchFooter As DataDynamics.ActiveReports.GroupFooter
	Private WithEvents txtFilename As DataDynamics.ActiveReports.TextBox
	Private WithEvents lblFilename As DataDynamics.ActiveReports.Label
	Private WithEvents txtREF_Own As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtRunDate As DataDynamics.ActiveReports.TextBox

    ''' <summary>
    ''' Runs before any data is fetched. The field names here must match the DataField values set in
    ''' InitializeComponent, such as E_Account, I_Account, Filename, Grouping and
    ''' MON_TransferredAmount, or those text boxes and summaries bind to nothing.
    ''' </summary>
    Private Sub rp_002_Payment_DataInitialize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.DataInitialize

        ' grBatchHeader groups on BreakField, so it is added in both modes. In database mode the
        ' other fields come from the data source.
        Me.Fields.Add("BreakField")

        ' In collection mode the report has no data source, so every field that FetchData writes
        ' has to be declared here first.
        If Not bReportFromDatabase Then
            ' Also used as the count field for the group footer totals.
            Me.Fields.Add("Grouping") ' Used to count number of payments;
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
            Me.Fields.Add("MON_TransferredAmount")
            Me.Fields.Add("MON_InvoiceCurrency")
            Me.Fields.Add("REF_Bank1")
            Me.Fields.Add("E_Account")
            Me.Fields.Add("E_Name")
            Me.Fields.Add("DATE_Value")
            Me.Fields.Add("DATE_Payment")
            Me.Fields.Add("Paycode")

        End If

    End Sub
    ''' <summary>
    ''' Sets EmptyReport for the caller and stops the report instead of rendering an empty one.
    ''' </summary>
    Private Sub rp_002_Payment_NoData(ByVal sender As Object, ByVal e As EventArgs) Handles Me.NoData

        ' The flag is never cleared, so EmptyReport stays True for the rest of this instance's
        ' life.
        bEmptyReport = True
        Me.Cancel()

    End Sub

    ''' <summary>
    ''' Runs once before data is fetched, so BreakLevel, Special, UseLongDate and ReportName must be
    ''' set before the report runs. It derives the visibility flags, date formats, margins and label
    ''' texts, and then applies the special layouts, which must come last so they can override the
    ''' visibility choices.
    ''' </summary>
    Private Sub rp_002_Payment_ReportStart(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ReportStart
        Dim myFont As System.Drawing.Font
        Dim tmpLocation As System.Drawing.PointF
        Dim tmpSize As System.Drawing.SizeF

        ' Ownership of this font passes to oFilenameFont in the wide special layout. Otherwise the
        ' Else branch below disposes it, so no path leaves it unreleased.
        myFont = New System.Drawing.Font("Arial", 14)

        ' Level 0 has one group, so group totals would repeat the grand total and are hidden.
        ' Every other level keeps them.
        bShowBatchfooterTotals = True

        ' Each level maps to a set of visible header boxes. For example, level 5 shows the client
        ' name but not the account, level 6 shows only the filename, and level 999 shows every
        ' box.
        Select Case iBreakLevel
            Case 0 'No breaks
                bShowBatchfooterTotals = False
                bShowDATE_Production = True
                bShowClientName = False
                bShowI_Account = False
                bShowFilename = False

            ' Levels 1 to 4 set identical flags. They differ only in the BreakField key that
            ' FetchData builds.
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

            ' Any unlisted level, such as 7 or -1, shows only the production date. Unlike level 0,
            ' it keeps the batch footer totals, because bShowBatchfooterTotals stays True.
            Case Else
                bShowDATE_Production = True
                bShowClientName = False
                bShowI_Account = False
                bShowFilename = False

        End Select

        ' These are standard .NET date format specifiers: "D" is the culture's long date and "d"
        ' its short date. They apply only when the box holds a real date, not text.
        If bUseLongDate Then
            rptInfoPageHeaderDate.FormatString = "{RunDateTime:D}"
            txtDATE_Production.OutputFormat = "D"
            txtDATE_Value.OutputFormat = "D"
            rptInfoPageFooterDate.FormatString = "{RunDateTime:D}"
        Else
            rptInfoPageHeaderDate.FormatString = "{RunDateTime:d}"
            txtDATE_Production.OutputFormat = "d"
            txtDATE_Value.OutputFormat = "d"
            rptInfoPageFooterDate.FormatString = "{RunDateTime:d}"
        End If
        ' Margins are in inches. On the designer paper width of 8.27, left 1 plus right 0.75
        ' leaves 6.52 inches, just wider than the 6.5005 print width.
        Me.PageSettings.DefaultPaperSize = True
        Me.PageSettings.DefaultPaperSource = True
        Me.PageSettings.Margins.Bottom = 1
        Me.PageSettings.Margins.Left = 1
        Me.PageSettings.Margins.Right = 0.75
        Me.PageSettings.Margins.Top = 1
        Me.PageSettings.Orientation = DataDynamics.ActiveReports.Document.PageOrientation.Portrait

        'Report Header
        If vb_Utils.EmptyString(sReportName) Then
            lblrptHeader.Text = LRS(40040, Nothing, Nothing, Nothing) ' Payments
        Else
            ' A caller-supplied ReportName replaces the default LRS heading.
            lblrptHeader.Text = sReportName
        End If

        'Count pages no matter of what country version it is
        rptInfoPageCounterGB.Visible = False
        ' The NO page counter is always the one shown, moved to the position the GB counter has in
        ' the designer.
        rptInfoPageCounterNO.Visible = True
        rptInfoPageCounterNO.Left = 4

        ' Label texts are set at run time, so the placeholder texts given in the designer, such as
        ' "lblFilename", never reach the output.
        lblFilename.Text = LRS(40001, Nothing, Nothing, Nothing) ' Filename
        ' At level 1 this column holds the payment date, which FetchData writes into the
        ' DATE_Production field, so the label changes with it.
        If iBreakLevel = 1 Then
            lblDate_Production.Text = LRS(40044, Nothing, Nothing, Nothing) ' Dato
        Else
            lblDate_Production.Text = LRS(40027, Nothing, Nothing, Nothing) ' Production date
        End If
        lblClient.Text = LRS(40030, Nothing, Nothing, Nothing) ' Client
        lblI_Account.Text = LRS(40138, Nothing, Nothing, Nothing) ' Selskapskonto

        lblBatchfooterAmount.Text = LRS(40104, Nothing, Nothing, Nothing) ' Total beløp
        lblBatchfooterNoofPayments.Text = LRS(40105, Nothing, Nothing, Nothing) ' Total antall
        lblTotalAmount.Text = LRS(40104, Nothing, Nothing, Nothing) ' Total beløp
        lblTotalNoOfPayments.Text = LRS(40106, Nothing, Nothing, Nothing) ' Total antall

        ' Cleared so that the first account met in FetchData always triggers a client-name lookup.
        sOldI_Account = ""
        ' This is the client text that remains whenever no per-payment value or profile lookup
        ' replaces it.
        sClientInfo = LRS(40107, Nothing, Nothing, Nothing)

        ' This happens only at level 0, where the single group would repeat the grand totals in
        ' grBabelFileFooter.
        If Not bShowBatchfooterTotals Then
            'HIDE ALL GROUP FOOTERS
            Me.grBatchFooter.Visible = False
        End If

        ' Every branch of the Select sets bShowDATE_Production to True, so the production date box
        ' stays visible at all break levels.
        If Not bShowDATE_Production Then
            Me.txtDATE_Production.Visible = False
        End If

        If Not bShowClientName Then
            Me.txtClientName.Visible = False
        End If

        If Not bShowI_Account Then
            Me.txtI_Account.Visible = False
        End If

        ' The filename box is hidden at every level except 6 and 999. The wide special layout
        ' below shows it again.
        If Not bShowFilename Then
            Me.txtFilename.Visible = False
        End If

        ' This block runs after the visibility switches above, so it shows txtFilename whatever
        ' the break level. The header grows to hold three rows, at 0.1, 0.41 and 0.57 inches.
        If sSpecial = "VismaBusiness" Then
            ' In the wide layout the date label uses the level-1 text at every break level.
            lblDate_Production.Text = LRS(40044, Nothing, Nothing, Nothing) ' Dato
            ' The header must hold the enlarged shape: it starts at 0.05 and is 0.75 high, so it
            ' ends at 0.8, inside 0.927.
            Me.grBatchHeader.Height = 0.927
            ' If ReportStart runs again on the same instance, the font from the earlier run is
            ' released before it is replaced.
            If Not oFilenameFont Is Nothing Then
                oFilenameFont.Dispose()
            End If
            ' myFont is not disposed in this branch. It stays in use by both controls until the
            ' report's Dispose releases it.
            oFilenameFont = myFont
            lblFilename.Font = myFont
            txtFilename.Font = myFont
            'Nye plasseringer
            tmpSize.Width = shapeBatchHeader.Width
            ' The lowest row starts at 0.57 and is 0.19 high, so it ends at 0.76. That fits inside
            ' the shape's span from 0.05 to 0.8.
            tmpSize.Height = 0.75
            shapeBatchHeader.Size = tmpSize

            tmpLocation.X = 0
            tmpLocation.Y = 0.1
            lblFilename.Location = tmpLocation
            ' The label keeps its designer width of 1.313 but is made 0.23 high to fit the
            ' 14-point font.
            tmpSize.Width = lblFilename.Width
            tmpSize.Height = 0.23
            lblFilename.Size = tmpSize

            ' At 1.35 with a width of 4.925, the box ends at 6.275, inside the 6.45-inch shape.
            tmpLocation.X = 1.35
            tmpLocation.Y = 0.1
            txtFilename.Visible = True
            txtFilename.Location = tmpLocation

            ' Widening past 4 inches switches FetchData to the long filename form.
            tmpSize.Width = 4.925
            tmpSize.Height = 0.23
            txtFilename.Size = tmpSize

            ' The date and client rows move down to 0.41 and the account row to 0.57, below the
            ' larger filename row at 0.1.
            tmpLocation.X = 0
            tmpLocation.Y = 0.41
            lblDate_Production.Location = tmpLocation

            tmpLocation.X = 1.375
            tmpLocation.Y = 0.41
            Me.txtDATE_Production.Location = tmpLocation

            tmpLocation.X = 3.375
            tmpLocation.Y = 0.41
            lblClient.Location = tmpLocation

            tmpLocation.X = 4.375
            tmpLocation.Y = 0.41
            Me.txtClientName.Location = tmpLocation

            tmpLocation.X = 3.375
            tmpLocation.Y = 0.57
            lblI_Account.Location = tmpLocation

            tmpLocation.X = 4.375
            tmpLocation.Y = 0.57
            Me.txtI_Account.Location = tmpLocation

            ' Detail
            'txtE_Name
            tmpSize.Width = 1.3
            ' Detail columns are narrowed and shifted left to free room for the REF_Own column at
            ' 4.17. E_Name becomes 1.3 wide, E_Account 1.0 wide at 1.37, and REF_Bank1 1.05 wide
            ' at 2.5.
            tmpSize.Height = txtE_Account.Height
            txtE_Name.Size = tmpSize

            'txtE_Account
            tmpLocation.X = 1.37
            tmpLocation.Y = 0
            txtE_Account.Location = tmpLocation
            tmpSize.Width = 1
            tmpSize.Height = txtE_Account.Height
            txtE_Account.Size = tmpSize

            'txtREF_Bank1
            tmpLocation.X = 2.5
            tmpLocation.Y = 0
            txtREF_Bank1.Location = tmpLocation
            ' With CanGrow, a long reference wraps onto extra lines instead of being cut at 1.05
            ' inches, and the shrinkable Detail section grows to fit.
            txtREF_Bank1.CanGrow = True
            tmpSize.Width = 1.05
            tmpSize.Height = txtREF_Bank1.Height
            txtREF_Bank1.Size = tmpSize

            'txtDATE_Value
            tmpLocation.X = 3.55
            tmpLocation.Y = 0
            txtDATE_Value.Location = tmpLocation

            'txtREF_Own
            txtREF_Own.Visible = True
            tmpLocation.X = 4.17
            tmpLocation.Y = 0
            txtREF_Own.Location = tmpLocation
            tmpSize.Width = 1.3
            tmpSize.Height = txtREF_Own.Height
            txtREF_Own.Size = tmpSize
            ' REF_Own also wraps, because it is filled from the payment's own reference, which can
            ' exceed 1.3 inches.
            txtREF_Own.CanGrow = True


            'txtMON_P_InvoiceCurrency
            tmpLocation.X = 5.5
            tmpLocation.Y = 0
            txtMON_P_InvoiceCurrency.Location = tmpLocation

        Else
            ' Every non-wide layout starts with REF_Own hidden. The reference-shift block below is
            ' the only one that shows it again.
            txtREF_Own.Visible = False
            myFont.Dispose()
        End If
        ' Shifts from the current positions. For this layout those are the designer ones: REF_Own
        ' moves from 2.3 to 3.2 and REF_Bank1 from 3.1 to 3.8.
        If sSpecial = "RALNOFEN_CAMT054D" Then

            txtREF_Own.Visible = True
            ' The shifts are added to the current X values, so they are relative. The result
            ' depends on ReportStart having left these controls at their designer positions.
            tmpLocation.X = txtREF_Own.Location.X + 0.9
            tmpLocation.Y = txtREF_Own.Location.Y
            txtREF_Own.Location = tmpLocation

            tmpLocation.X = txtREF_Bank1.Location.X + 0.7
            tmpLocation.Y = txtREF_Bank1.Location.Y

            txtREF_Bank1.Location = tmpLocation


        End If
    End Sub

    ''' <summary>
    ''' Walks files, then batches, then payments, returning one payment per call. The Static
    ''' counters keep the position between calls: lCounter is the file index, lCounter3 the batch
    ''' index and RecordCount the payment index, all 1-based. Static locals belong to this report
    ''' instance, so they must be reset at EOF for a second run on the same instance to start from
    ''' the beginning.
    ''' </summary>
    Private Sub rp_002_Payment_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles Me.FetchData

        Static lCounter As Long
        Static lCounter2 As Integer
        Static lCounter3 As Long
        Static RecordCount As Long
        ' lCounter4 is the 1-based invoice index. It restarts at 1 for each payment checked in
        ' selected-items mode.
        Static lCounter4 As Long
        Static sOldFilename As String
        Static sOldPayCode As String
        ' These are expected as 8-character YYYYMMDD strings, because the Left, Mid and Right
        ' slicing below takes the year from characters 1-4, the month from 5-6 and the day from
        ' 7-8.
        Dim sDATE_Production, sDATE_Value, sDATE_Payment As String 'YYYYMMDD
        Dim sTmp As String = ""
        Dim bx As Boolean
        Dim bProfileInUse As Boolean
        Dim bTelepay2 As Boolean
        ' The sum of the marked invoices in currency units, after dividing the hundredths by 100.
        Dim nInvAmount As Double
        Dim sREF_Own As String

        ' In database mode the bound source supplies rows and EOF itself, and only the BreakField
        ' and display code after the EOF check runs.
        If Not bReportFromDatabase Then

            '----- LOOP COLLECTIONS TO GET ALL relevant DATA ------
            eArgs.EOF = False
            ' Moves past the payment returned by the previous call. On the first call the block
            ' below overwrites this with 1.
            RecordCount = RecordCount + 1
            ' lCounter is 0 on the first call of a run, either as the Static default or after the
            ' reset at EOF.
            If lCounter = 0 Then
                lCounter = 1
                lCounter3 = 1
                RecordCount = 1

                sOldFilename = "xxxx"
                sOldPayCode = "x"

            End If  '- If lCounter = 0 Then

            ' Example trace: suppose the last call returned file 1, batch 1, payment 2, and batch
            ' 1 has 2 payments. RecordCount becomes 3, the payment loop does not run, lCounter3
            ' becomes 2 and RecordCount 1, and batch 2's first payment is returned.
            Do While lCounter <= oBabelFiles.Count

                If oBabelFile Is Nothing Then
                    oBabelFile = oBabelFiles.Item(lCounter)

                    ' lCounter2 records which file index oBabelFile holds. The file is reloaded
                    ' only when lCounter has moved on, and the per-file markers are reset at that
                    ' point.
                    lCounter2 = 1
                Else
                    If lCounter2 = lCounter Then
                        'Do nothing
                    Else
                        sOldFilename = "xxxx"
                        sOldPayCode = "x"

                        oBabelFile = oBabelFiles.Item(lCounter)

                        lCounter2 = lCounter
                    End If
                End If

                bTelepay2 = False
                If oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.Telepay2 And oBabelFile.StatusCode = "02" Then
                    bTelepay2 = True
                End If
                Do While lCounter3 <= oBabelFile.Batches.Count
                    oBatch = oBabelFile.Batches.Item(lCounter3)
                    ' bx is a local, so it is False at the start of every call. It is set only
                    ' when a payment to report is found, and it breaks out of all three loops with
                    ' the counters left pointing at that payment.
                    Do While RecordCount <= oBatch.Payments.Count
                        ' The collections are read with 1-based indexes, matching the counters'
                        ' starting value of 1.
                        oPayment = oBatch.Payments.Item(RecordCount)
                        ' Without selected-items reporting, the first payment reached is returned
                        ' at once.
                        If bReportOnSelectedItems Then
                            lCounter4 = 1

                            ' With selected-items reporting, a payment is returned only if it is
                            ' marked and its marked invoices add up to a non-zero amount. Each
                            ' invoice uses its transferred amount, or its invoice amount when the
                            ' transferred amount is 0. Amounts are held in hundredths, so 12345
                            ' adds 123.45.
                            If oPayment.ToSpecialReport Then
                                nInvAmount = 0
                                Do While lCounter4 <= oPayment.Invoices.Count
                                    oInvoice = oPayment.Invoices.Item(lCounter4)
                                    If oInvoice.ToSpecialReport Then
                                        If oInvoice.MON_TransferredAmount <> 0 Then
                                            nInvAmount = nInvAmount + (oInvoice.MON_TransferredAmount / 100)
                                        Else
                                            nInvAmount = nInvAmount + (oInvoice.MON_InvoiceAmount / 100)
                                        End If
                                    Else
                                        ' Unmarked invoices add nothing to the total.
                                        nInvAmount = nInvAmount
                                    End If
                                    lCounter4 = lCounter4 + 1
                                Loop
                                ' For example, a marked payment whose only marked invoice is 0 is
                                ' skipped. RecordCount moves on and the loop tries the next
                                ' payment in the same batch.
                                If nInvAmount = 0 Then
                                    RecordCount = RecordCount + 1
                                Else
                                    bx = True
                                    Exit Do
                                End If
                            Else
                                RecordCount = RecordCount + 1
                            End If
                        Else
                            bx = True
                            Exit Do
                        End If
                    Loop
                    ' A payment was found, so the batch counter must not advance. Leaving here
                    ' keeps lCounter3 and RecordCount pointing at it for the next call.
                    If bx Then
                        Exit Do
                    End If
                    ' Moving to the next batch restarts the payment index at 1.
                    lCounter3 = lCounter3 + 1
                    RecordCount = 1
                Loop

                If bx Then
                    Exit Do
                End If

                ' Moving to the next file restarts the batch index. The reload check at the top of
                ' the loop then picks up the new file.
                lCounter = lCounter + 1
                lCounter3 = 1

            Loop
            ' Running out of files ends the data. Resetting lCounter to 0 makes the next run
            ' reinitialise all counters.
            If lCounter > oBabelFiles.Count Then
                ' Setting EOF tells the report engine there are no more records. Because EOF is
                ' now True, the field-filling block after the walk is skipped.
                eArgs.EOF = True
                lCounter = 0
                Exit Sub

            End If

            ' Kept for the client-name lookup below. It stays False when data comes from the
            ' database, so no lookup is made in that mode.
            bProfileInUse = oBabelFile.VB_ProfileInUse
            ' With a profile, the company part of the key and the Company_ID field come from the
            ' payment's profile. Otherwise both use the fixed value 1.
            If oBabelFile.VB_ProfileInUse Then
                ' Builds a key that is unique per payment, for example "1-2-3-4" for company 1,
                ' file 2, batch 3, payment 4. The batch footer counts this field to get the number
                ' of payments. Str puts a leading space before positive numbers, and Trim removes
                ' it.
                Me.Fields("Grouping").Value = Trim(Str(oPayment.VB_Profile.Company_ID)) & "-" & Trim(Str(oBabelFile.Index)) & "-" & Trim(Str(oBatch.Index)) & "-" & Trim(Str(oPayment.Index))
                Me.Fields("Company_ID").Value = oPayment.VB_Profile.Company_ID
            Else
                Me.Fields("Grouping").Value = "1" & "-" & Trim(Str(oBabelFile.Index)) & "-" & Trim(Str(oBatch.Index)) & "-" & Trim(Str(oPayment.Index))
                Me.Fields("Company_ID").Value = "1"
            End If
            ' These indexes feed the level 2, 3 and 6 BreakField keys built below.
            Me.Fields("Babelfile_ID").Value = oBabelFile.Index
            Me.Fields("Batch_ID").Value = oBatch.Index
            Me.Fields("Payment_ID").Value = oPayment.Index
            ' oInvoice is assigned only in the selected-items loop. Otherwise Invoice_ID keeps
            ' whatever value it had before.
            If Not oInvoice Is Nothing Then
                Me.Fields("Invoice_ID").Value = oInvoice.Index
            End If

            ' The width test depends on the layout set in ReportStart. The default 1.9-inch box
            ' shows the last 20 characters of the name. The VismaBusiness box is 4.925 inches, so
            ' it shows up to 36 characters, and a 50-character name becomes "..." plus its last 36
            ' characters.
            If txtFilename.Width < 4 Then
                ' Right returns the whole string when it is shorter than 20. A 30-character name
                ' keeps only its last 20 characters.
                Me.Fields("Filename").Value = Right(oBabelFile.FilenameIn, 20)
            Else
                If oBabelFile.FilenameIn.Length > 36 Then
                    Me.Fields("Filename").Value = "..." & Right(oBabelFile.FilenameIn, 36)
                Else
                    Me.Fields("Filename").Value = oBabelFile.FilenameIn
                End If
            End If

            Me.Fields("StatementAmount").Value = oBatch.MON_InvoiceAmount

            ' Used by level 5 as the BreakField, so each client value starts its own page.
            Me.Fields("Client").Value = oPayment.VB_Client

            ' At break level 1 the production-date column holds the payment date, to match the
            ' "Dato" label set in ReportStart.
            If iBreakLevel = 1 Then
                Me.Fields("DATE_Production").Value = oPayment.DATE_Payment
            Else
                Me.Fields("DATE_Production").Value = oBabelFile.DATE_Production
            End If

            Me.Fields("BatchRef").Value = oBatch.REF_Bank
            ' Used as the level 4 BreakField, as part of the level 1 key, and for the client-name
            ' lookup below.
            Me.Fields("I_Account").Value = oPayment.I_Account

            ' A transferred amount of zero falls back to the invoice amount. The currency is taken
            ' from the same source so that it matches the amount shown.
            If oPayment.MON_TransferredAmount <> 0 Then
                ' Amounts are held in hundredths. For example, 150075 is stored as 1500.75, which
                ' is the value that the detail box, the batch subtotal and the grand total add up.
                Me.Fields("MON_TransferredAmount").Value = oPayment.MON_TransferredAmount / 100 ' To move decimals
                Me.Fields("MON_InvoiceCurrency").Value = oPayment.MON_TransferCurrency
            Else
                Me.Fields("MON_TransferredAmount").Value = oPayment.MON_InvoiceAmount / 100 ' To move decimals
                Me.Fields("MON_InvoiceCurrency").Value = oPayment.MON_InvoiceCurrency
            End If

            Me.Fields("REF_Bank1").Value = oPayment.REF_Bank1
            Me.Fields("E_Account").Value = oPayment.E_Account
            Me.Fields("E_Name").Value = oPayment.E_Name
            Me.Fields("DATE_Value").Value = oPayment.DATE_Value
            Me.Fields("DATE_Payment").Value = oPayment.DATE_Payment
            ' This field is compared with "602" after the EOF check to decide what txtE_Name
            ' shows.
            Me.Fields("Paycode").Value = oPayment.PayCode

            ' Kept in a local until after the EOF check, where the wide layout copies it into
            ' txtREF_Own.
            sREF_Own = oPayment.REF_Own
            ' I_Client is the default client text for this payment. A profile lookup below can
            ' replace it.
            sClientInfo = oPayment.I_Client

            If sSpecial = "RALNOFEN_CAMT054D" Then
                ' In this layout the REF_Own column shows a value that xDelim derives from
                ' REF_EndToEnd, not the payment's own reference.
                txtREF_Own.Value = xDelim(oPayment.REF_EndToEnd, "-", 1, "", "", "")
            End If
        End If

        ' BreakField is filled here for both data sources, because grBatchHeader and all its
        ' subtotals group on it. Level 1 joins account and payment date, levels 2 and 3 build
        ' dash-joined index keys, and level 0 uses a constant, which gives a single group.
        If eArgs.EOF = False Then

            ' Examples: at level 2, file 2 and batch 3 give "2-3", and at level 3 with payment 4
            ' they give "2-3-4". Level 1 joins the account and payment date with no separator. A
            ' new key starts a new page, because grBatchHeader has NewPage set to Before.
            Select Case iBreakLevel

                Case 0
                    ' An empty key is the same for every record, so the report has one group.
                    Me.Fields("BreakField").Value = ""

                Case 1
                    Me.Fields("BreakField").Value = Me.Fields("I_Account").Value & Me.Fields("DATE_Payment").Value

                Case 2
                    Me.Fields("BreakField").Value = Trim(Str(Me.Fields("BabelFile_ID").Value)) & "-" & Trim(Str(Me.Fields("Batch_ID").Value))

                Case 3
                    Me.Fields("BreakField").Value = Trim(Str(Me.Fields("BabelFile_ID").Value)) & "-" & Trim(Str(Me.Fields("Batch_ID").Value)) & "-" & Trim(Str(Me.Fields("Payment_ID").Value))

                Case 4
                    Me.Fields("BreakField").Value = Me.Fields("I_Account").Value

                Case 5
                    Me.Fields("BreakField").Value = Me.Fields("Client").Value

                Case 6
                    ' Level 6 starts one group, and so one page, for each imported file.
                    Me.Fields("BreakField").Value = Me.Fields("BabelFile_ID").Value.ToString

                ' Level 999 does not assign BreakField in this method.
                Case 999

                Case Else
                    Me.Fields("BreakField").Value = ""

            End Select

            If sSpecial = "VismaBusiness" Then
                ' The wide layout shows the payment's own reference in the REF_Own column it made
                ' visible in ReportStart.
                txtREF_Own.Value = sREF_Own
            End If

            ' Company_ID is the string "1" when no profile is in use. Option Strict Off lets it
            ' convert to an Integer here.
            iCompany_ID = Me.Fields("Company_ID").Value
            ' Option Strict Off allows these implicit conversions from the field values to
            ' Integer.
            iBabelfile_ID = Me.Fields("Babelfile_ID").Value
            iBatch_ID = Me.Fields("Batch_ID").Value
            iPayment_ID = Me.Fields("Payment_ID").Value

            'Saving old info to avoid multiple readings
            If Not IsDBNull(Me.Fields("I_Account").Value) Then
                sI_Account = Me.Fields("I_Account").Value
            Else
                sI_Account = ""
            End If

            ' bProfileInUse is set only in collection mode, so no lookup happens when the data
            ' comes from a database.
            If bProfileInUse Then

                ' FindClientName is called only when the account is non-empty and differs from the
                ' one looked up last time.
                If (sI_Account <> sOldI_Account) And Not vb_Utils.EmptyString(sI_Account) Then
                    ' Example: for accounts A, A, B in a row, FindClientName runs for the first A
                    ' and for B, and the second A reuses sClientName.
                    sClientInfo = bb_utils.FindClientName(sI_Account, False)
                    sClientName = sClientInfo
                    sOldI_Account = sI_Account
                ElseIf Not vb_Utils.EmptyString(sI_Account) Then
                    sClientInfo = sClientName
                End If

            Else

            End If
            ' Paycode 602 shows "GIROMAIL" in place of the payee name.
            If Me.Fields("Paycode").Value = "602" Then
                ' txtE_Name has no DataField, so these two assignments are its only source.
                txtE_Name.Value = "GIROMAIL"
            Else
                txtE_Name.Value = Me.Fields("E_Name").Value
            End If


            ' txtClientName is unbound, so it shows whatever sClientInfo holds at this point.
            txtClientName.Value = sClientInfo
            ' The run-date text box is hidden for every record and is shown again only for
            ' LORNEZO. That branch also hides the standard header date.
            Me.txtRunDate.Visible = False
            ' VismaBusiness takes the DATE_Production path, which at level 1 already holds the
            ' payment date.
            If iBreakLevel = 1 And sSpecial <> "VismaBusiness" Then
                ' CInt, which the non-slash branch uses, throws on a non-numeric slice, so this
                ' value must be a full 8-digit YYYYMMDD string.
                sDATE_Payment = Me.Fields("DATE_Payment").Value
                If sSpecial = "LORNEZO" Then
                    ' LORNEZO gets plain text in DD/MM/YYYY order, sliced from a YYYYMMDD string.
                    ' The other layouts get a real date, so the "d"/"D" OutputFormat applies to
                    ' it.
                    txtDATE_Production.Value = Right(sDATE_Payment, 2) & "/" & Mid(sDATE_Payment, 5, 2) & "/" & Left(sDATE_Payment, 4)
                    rptInfoPageHeaderDate.Visible = False
                    ' The run date is sliced the same way as the payment date, so this code needs
                    ' it in the same 8-character year-month-day form.
                    sTmp = DateToString(System.DateTime.Today)
                    Me.txtRunDate.Visible = True
                    Me.txtRunDate.Text = Right(sTmp, 2) & "/" & Mid(sTmp, 5, 2) & "/" & Left(sTmp, 4)
                Else
                    ' DateSerial builds a real date from the year, month and day slices, so the
                    ' "d" or "D" OutputFormat set in ReportStart controls how it is displayed.
                    txtDATE_Production.Value = DateSerial(CInt(Left(sDATE_Payment, 4)), CInt(Mid(sDATE_Payment, 5, 2)), CInt(Right(sDATE_Payment, 2)))
                End If
            Else
                ' At level 1 this field already holds the payment date, because FetchData wrote
                ' the payment date into it.
                sDATE_Production = Me.Fields("DATE_Production").Value
                txtDATE_Production.Value = DateSerial(CInt(Left(sDATE_Production, 4)), CInt(Mid(sDATE_Production, 5, 2)), CInt(Right(sDATE_Production, 2)))
            End If

            ' Uses the value date, else the payment date, else 19900101. String comparison is
            ' valid here only because both sides are 8-digit YYYYMMDD values.
            sDATE_Value = "19900101"
            ' For example, a blank value date compares less than "19900101", so the payment date
            ' is used. If both are blank, the fixed date stays.
            If Me.Fields("DATE_Value").Value > "19900101" Then
                sDATE_Value = Me.Fields("DATE_Value").Value
            ElseIf Me.Fields("DATE_Payment").Value > "19900101" Then
                sDATE_Value = Me.Fields("DATE_Payment").Value
            End If
            If sSpecial = "LORNEZO" Then
                txtDATE_Value.Value = Right(sDATE_Value, 2) & "/" & Mid(sDATE_Value, 5, 2) & "/" & Left(sDATE_Value, 4)
            Else
                ' The fallback guarantees an 8-character string, so the CInt slices here always
                ' get digits.
                txtDATE_Value.Value = DateSerial(CInt(Left(sDATE_Value, 4)), CInt(Mid(sDATE_Value, 5, 2)), CInt(Right(sDATE_Value, 2)))
            End If

        End If 'If eArgs.EOF

    End Sub

    ''' <summary>
    ''' Read only in ReportStart, where a non-empty value replaces the default heading.
    ''' </summary>
    Public WriteOnly Property ReportName() As String
        Set(ByVal Value As String)
            sReportName = Value
        End Set
    End Property
    ''' <summary>
    ''' Setting VismaBusiness also turns on selected-items reporting. A later ReportOnSelectedItems
    ''' = False overrides it, so the order of assignment matters.
    ''' </summary>
    Public WriteOnly Property Special() As String
        Set(ByVal Value As String)
            sSpecial = Value
            If sSpecial = "VismaBusiness" Then
                bReportOnSelectedItems = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Levels 0 to 6 and 999 have their own cases in ReportStart and FetchData. Any other value
    ''' falls through to Case Else in both.
    ''' </summary>
    Public WriteOnly Property BreakLevel() As Integer
        Set(ByVal Value As Integer)
            iBreakLevel = Value
        End Set
    End Property
    ''' <summary>
    ''' ReportStart reads this to choose between the long "D" and short "d" date formats.
    ''' </summary>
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
    ''' <summary>
    ''' Read in DataInitialize and FetchData, so it must be set before the report runs.
    ''' </summary>
    Public WriteOnly Property ReportFromDatabase() As Boolean
        Set(ByVal Value As Boolean)
            bReportFromDatabase = Value
        End Set
    End Property
    ''' <summary>
    ''' True only after the NoData event has fired.
    ''' </summary>
    Public ReadOnly Property EmptyReport() As Boolean
        Get
            EmptyReport = bEmptyReport
        End Get
    End Property
    ''' <summary>
    ''' Required when ReportFromDatabase is False, because FetchData walks this collection directly.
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
    ''' <summary>
    ''' Setting this after Special overrides the value that Special may have set.
    ''' </summary>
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
        Set(ByVal Value As Boolean)
            bSQLServer = Value
        End Set
    End Property
    ''' <summary>
    ''' Read in ReportEnd. When it is True, the rendered document is sent to a printer.
    ''' </summary>
    Public WriteOnly Property PrintReport() As Boolean
        Set(ByVal Value As Boolean)
            bPrintReport = Value
        End Set
    End Property
    ''' <summary>
    ''' The value "Default" and an empty name both leave the document's printer unchanged.
    ''' </summary>
    Public WriteOnly Property PrinterName() As String
        Set(ByVal Value As String)
            sPrinterName = Value
        End Set
    End Property
    ''' <summary>
    ''' Passed as the first argument to Document.Print.
    ''' </summary>
    Public WriteOnly Property AskForPrinter() As Boolean
        Set(ByVal Value As Boolean)
            bAskForPrinter = Value
        End Set
    End Property

    Private Sub grBatchHeader_Format(ByVal sender As Object, ByVal e As EventArgs) Handles grBatchHeader.Format
        Dim tmpLocation As System.Drawing.PointF
        Dim tmpSize As System.Drawing.SizeF


    End Sub

    ''' <summary>
    ''' Printing happens after the report has been rendered. An empty name or "Default" leaves the
    ''' default printer in place, and the first Print argument decides whether a printer dialog is
    ''' shown.
    ''' </summary>
    Private Sub rptPrint_ReportEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ReportEnd

        ' Runs in ReportEnd, after all records are rendered, so the full document is printed.
        If bPrintReport Then

            ' VB's And evaluates both sides. VB string comparison treats Nothing as an empty
            ' string, so an unset name gives no error here.
            If Not vb_Utils.EmptyString(sPrinterName) And sPrinterName <> "Default" Then
                Me.Document.Printer.PrinterName = sPrinterName
            End If
            Me.Document.Print(bAskForPrinter, False, False)
        End If

    End Sub
End Class
