Option Compare Text
Option Strict Off
Option Explicit On

Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document
''' <summary>
''' Report listing one block per police information request taken from the loaded files; the rows
''' come from FetchData, not from a data source.
''' </summary>
Public Class rp_1002_Melvario
    Inherits DataDynamics.ActiveReports.ActiveReport


    ''' <summary>
    ''' The three report sections are declared WithEvents so that handlers such as Detail1_Format
    ''' can attach to their events.
    ''' </summary>
    Private WithEvents PageHeader As DataDynamics.ActiveReports.PageHeader
    Private WithEvents Detail1 As DataDynamics.ActiveReports.Detail
    Private WithEvents PageFooter As DataDynamics.ActiveReports.PageFooter
    Private bShowBatchfooterTotals As Boolean
    Private bShowDATE_Production As Boolean
    Private bShowClientName As Boolean
    Private bShowI_Account As Boolean
    ''' <summary>
    ''' Set through the BabelFiles property; FetchData walks it by 1-based index from 1 to Count.
    ''' </summary>
    Private oBabelFiles As valdeNia.BabelFiles
    ''' <summary>
    ''' Holds the file being read across FetchData calls. FetchData loads the first file when this
    ''' is Nothing, and later files when the file index moves past lLastBabelFileIndex.
    ''' </summary>
    Private oBabelFile As valdeNia.BabelFile
    ''' <summary>
    ''' oBatch, oPayment and oInvoice keep the objects of the record last found, so the
    ''' field-filling part of FetchData reads from them after the loops exit.
    ''' </summary>
    Private oBatch As valdeNia.Batch
    Private oPayment As valdeNia.Payment
    Private oInvoice As valdeNia.Invoice
    Private oFreetext As valdeNia.Freetext
    ''' <summary>
    ''' Set True in ReportStart and cleared by the first FetchData call, which then resets the
    ''' Static indices.
    ''' </summary>
    Private bFirstTime As Boolean
    Private iDetailLevel As Integer
    Private iBreakLevel As Integer
    ''' <summary>
    ''' Compared in FetchData with Option Compare Text, so "melvario_error" selects the same filter
    ''' as "MELVARIO_ERROR".
    ''' </summary>
    Private sSpecial As String
    Private sReportNumber As String
    Private bReportFromDatabase As Boolean
    Private bSQLServer As Boolean
    Private sReportName As String
    ''' <summary>
    ''' Becomes True only in the NoData handler and is read through the EmptyReport property.
    ''' </summary>
    Private bEmptyReport As Boolean
    ''' <summary>
    ''' Read once in ReportStart to choose the long or short run-date format for both the header and
    ''' the footer dates.
    ''' </summary>
    Private bUseLongDate As Boolean
    Private bPrintReport As Boolean
    Private sPrinterName As String
    Private bAskForPrinter As Boolean

#Region " Web Form Designer Generated Code "

    ''' <summary>
    ''' The constructor only builds the layout; the callers' settings come later through the
    ''' write-only properties, before the report runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Web Form Designer
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' No resources of its own are released here; disposal passes straight to the base report.
        If disposing Then
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rp_1002_Melvario))
        Me.PageHeader = New DataDynamics.ActiveReports.PageHeader()
        Me.lblrptHeader = New DataDynamics.ActiveReports.Label()
        Me.rptInfoPageHeaderDate = New DataDynamics.ActiveReports.ReportInfo()
        Me.Line3 = New DataDynamics.ActiveReports.Line()
        Me.Detail1 = New DataDynamics.ActiveReports.Detail()
        Me.txtFilename = New DataDynamics.ActiveReports.TextBox()
        Me.txtInkom = New DataDynamics.ActiveReports.TextBox()
        Me.txtInvestID = New DataDynamics.ActiveReports.TextBox()
        Me.txtNavn = New DataDynamics.ActiveReports.TextBox()
        Me.txtMelding = New DataDynamics.ActiveReports.TextBox()
        Me.lblLagtext = New DataDynamics.ActiveReports.Label()
        Me.lblFIlename = New DataDynamics.ActiveReports.Label()
        Me.txtKonto = New DataDynamics.ActiveReports.TextBox()
        Me.txtPeriod = New DataDynamics.ActiveReports.TextBox()
        Me.lineDetail = New DataDynamics.ActiveReports.Line()
        Me.txtFilenames = New DataDynamics.ActiveReports.TextBox()
        Me.PageFooter = New DataDynamics.ActiveReports.PageFooter()
        Me.rptInfoPageFooterDate = New DataDynamics.ActiveReports.ReportInfo()
        Me.rptInfoPageCounterNO = New DataDynamics.ActiveReports.ReportInfo()
        Me.rptInfoPageCounterGB = New DataDynamics.ActiveReports.ReportInfo()
        Me.GrHeader = New DataDynamics.ActiveReports.GroupHeader()
        Me.lblInvestID = New DataDynamics.ActiveReports.TextBox()
        Me.lblInkom = New DataDynamics.ActiveReports.Label()
        Me.lblNavn = New DataDynamics.ActiveReports.Label()
        Me.lblKonto = New DataDynamics.ActiveReports.TextBox()
        Me.lblPeriod = New DataDynamics.ActiveReports.Label()
        Me.Line1 = New DataDynamics.ActiveReports.Line()
        Me.GrFooter = New DataDynamics.ActiveReports.GroupFooter()
        Me.txtDetail = New DataDynamics.ActiveReports.TextBox()
        Me.txtMedelandeForbud = New DataDynamics.ActiveReports.TextBox()
        CType(Me.lblrptHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rptInfoPageHeaderDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFilename, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInkom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInvestID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNavn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMelding, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblLagtext, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblFIlename, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtKonto, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFilenames, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rptInfoPageFooterDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rptInfoPageCounterNO, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rptInfoPageCounterGB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblInvestID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblInkom, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblNavn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblKonto, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMedelandeForbud, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.lblrptHeader, Me.rptInfoPageHeaderDate, Me.Line3})
        Me.PageHeader.Height = 0.438!
        Me.PageHeader.Name = "PageHeader"
        '
        'lblrptHeader
        '
        Me.lblrptHeader.Height = 0.2951389!
        Me.lblrptHeader.HyperLink = Nothing
        Me.lblrptHeader.Left = 2.75!
        Me.lblrptHeader.Name = "lblrptHeader"
        Me.lblrptHeader.Style = "font-size: 18pt; font-weight: bold; text-align: center"
        Me.lblrptHeader.Text = "Melvario"
        Me.lblrptHeader.Top = 0.0!
        Me.lblrptHeader.Width = 4.008!
        '
        'rptInfoPageHeaderDate
        '
        Me.rptInfoPageHeaderDate.CanGrow = False
        Me.rptInfoPageHeaderDate.FormatString = "{RunDateTime:}"
        Me.rptInfoPageHeaderDate.Height = 0.1875!
        Me.rptInfoPageHeaderDate.Left = 8.662001!
        Me.rptInfoPageHeaderDate.Name = "rptInfoPageHeaderDate"
        Me.rptInfoPageHeaderDate.Style = "text-align: right"
        Me.rptInfoPageHeaderDate.Top = 0.0!
        Me.rptInfoPageHeaderDate.Width = 1.1875!
        '
        'Line3
        '
        Me.Line3.Height = 0.0!
        Me.Line3.Left = 0.0!
        Me.Line3.LineWeight = 1.0!
        Me.Line3.Name = "Line3"
        Me.Line3.Top = 0.458!
        Me.Line3.Width = 6.45!
        Me.Line3.X1 = 0.0!
        Me.Line3.X2 = 6.45!
        Me.Line3.Y1 = 0.458!
        Me.Line3.Y2 = 0.458!
        '
        'Detail1
        '
        Me.Detail1.CanShrink = True
        Me.Detail1.ColumnSpacing = 0.0!
        Me.Detail1.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.txtFilename, Me.txtInkom, Me.txtInvestID, Me.txtNavn, Me.txtMelding, Me.lblLagtext, Me.lblFIlename, Me.txtKonto, Me.txtPeriod, Me.lineDetail, Me.txtFilenames, Me.txtDetail, Me.txtMedelandeForbud})
        Me.Detail1.Height = 1.5!
        Me.Detail1.Name = "Detail1"
        '
        'txtFilename
        '
        Me.txtFilename.CanShrink = True
        Me.txtFilename.DataField = "Filename"
        Me.txtFilename.Height = 0.17!
        Me.txtFilename.Left = 0.891!
        Me.txtFilename.Name = "txtFilename"
        Me.txtFilename.Style = "font-size: 8pt; font-weight: bold; text-align: left"
        Me.txtFilename.Text = "txtFilename"
        Me.txtFilename.Top = 0.0!
        Me.txtFilename.Width = 8.191!
        '
        'txtInkom
        '
        Me.txtInkom.CanShrink = True
        Me.txtInkom.DataField = "Inkom"
        Me.txtInkom.Height = 0.19!
        Me.txtInkom.Left = 5.475!
        Me.txtInkom.Name = "txtInkom"
        Me.txtInkom.Style = "text-align: left"
        Me.txtInkom.Text = "20200825   00:01"
        Me.txtInkom.Top = 0.256!
        Me.txtInkom.Width = 1.283!
        '
        'txtInvestID
        '
        Me.txtInvestID.CanShrink = True
        Me.txtInvestID.DataField = "InvestID"
        Me.txtInvestID.Height = 0.19!
        Me.txtInvestID.Left = 2.384186E-07!
        Me.txtInvestID.Name = "txtInvestID"
        Me.txtInvestID.Text = "6000-K1235-33"
        Me.txtInvestID.Top = 0.256!
        Me.txtInvestID.Width = 1.717!
        '
        'txtNavn
        '
        Me.txtNavn.CanShrink = True
        Me.txtNavn.DataField = "Navn"
        Me.txtNavn.Height = 0.19!
        Me.txtNavn.Left = 6.758!
        Me.txtNavn.Name = "txtNavn"
        Me.txtNavn.Style = "text-align: left"
        Me.txtNavn.Text = "txtNavn"
        Me.txtNavn.Top = 0.256!
        Me.txtNavn.Width = 2.992!
        '
        'txtMelding
        '
        Me.txtMelding.CanShrink = True
        Me.txtMelding.DataField = "Lagtext"
        Me.txtMelding.Height = 0.16!
        Me.txtMelding.Left = 0.7590004!
        Me.txtMelding.Name = "txtMelding"
        Me.txtMelding.Style = "background-color: WhiteSmoke; font-size: 8pt; text-align: left; white-space: inh" &
                             "erit; ddo-char-set: 1"
        Me.txtMelding.Text = "txtMelding"
        Me.txtMelding.Top = 0.502!
        Me.txtMelding.Width = 9.058!
        '
        'lblLagtext
        '
        Me.lblLagtext.Height = 0.16!
        Me.lblLagtext.HyperLink = Nothing
        Me.lblLagtext.Left = 0.0!
        Me.lblLagtext.Name = "lblLagtext"
        Me.lblLagtext.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.lblLagtext.Text = "lblLagtext"
        Me.lblLagtext.Top = 0.502!
        Me.lblLagtext.Width = 0.759!
        '
        'lblFIlename
        '
        Me.lblFIlename.Height = 0.17!
        Me.lblFIlename.HyperLink = Nothing
        Me.lblFIlename.Left = 0.0!
        Me.lblFIlename.Name = "lblFIlename"
        Me.lblFIlename.Style = "font-size: 8pt; text-align: left"
        Me.lblFIlename.Text = "lblFilename"
        Me.lblFIlename.Top = 0.0!
        Me.lblFIlename.Width = 0.891!
        '
        'txtKonto
        '
        Me.txtKonto.CanShrink = True
        Me.txtKonto.DataField = "Konto"
        Me.txtKonto.Height = 0.19!
        Me.txtKonto.Left = 1.717!
        Me.txtKonto.Name = "txtKonto"
        Me.txtKonto.Text = "SE3550000000054910000003"
        Me.txtKonto.Top = 0.256!
        Me.txtKonto.Width = 2.259!
        '
        'txtPeriod
        '
        Me.txtPeriod.CanShrink = True
        Me.txtPeriod.DataField = "Period"
        Me.txtPeriod.Height = 0.19!
        Me.txtPeriod.Left = 3.908!
        Me.txtPeriod.Name = "txtPeriod"
        Me.txtPeriod.Style = "text-align: left"
        Me.txtPeriod.Text = "20190825 - 20200824"
        Me.txtPeriod.Top = 0.256!
        Me.txtPeriod.Width = 1.567!
        '
        'lineDetail
        '
        Me.lineDetail.Height = 0.0!
        Me.lineDetail.Left = 0.0!
        Me.lineDetail.LineWeight = 1.0!
        Me.lineDetail.Name = "lineDetail"
        Me.lineDetail.Top = 1.4!
        Me.lineDetail.Width = 9.85!
        Me.lineDetail.X1 = 0.0!
        Me.lineDetail.X2 = 9.85!
        Me.lineDetail.Y1 = 1.4!
        Me.lineDetail.Y2 = 1.4!
        '
        'txtFilenames
        '
        Me.txtFilenames.CanShrink = True
        Me.txtFilenames.DataField = "Filenames"
        Me.txtFilenames.Height = 0.16!
        Me.txtFilenames.Left = 0.0!
        Me.txtFilenames.Name = "txtFilenames"
        Me.txtFilenames.Style = "font-size: 8pt; text-align: left; white-space: inherit; ddo-char-set: 1"
        Me.txtFilenames.Text = "txtFilenames"
        Me.txtFilenames.Top = 0.7320001!
        Me.txtFilenames.Width = 9.058!
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.rptInfoPageFooterDate, Me.rptInfoPageCounterNO, Me.rptInfoPageCounterGB})
        Me.PageFooter.Height = 0.26!
        Me.PageFooter.Name = "PageFooter"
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
        Me.rptInfoPageCounterNO.Left = 6.548!
        Me.rptInfoPageCounterNO.Name = "rptInfoPageCounterNO"
        Me.rptInfoPageCounterNO.Style = "text-align: right"
        Me.rptInfoPageCounterNO.Top = 0.0!
        Me.rptInfoPageCounterNO.Width = 2.25!
        '
        'rptInfoPageCounterGB
        '
        Me.rptInfoPageCounterGB.FormatString = "Page {PageNumber} of {PageCount}"
        Me.rptInfoPageCounterGB.Height = 0.188!
        Me.rptInfoPageCounterGB.Left = 7.548!
        Me.rptInfoPageCounterGB.Name = "rptInfoPageCounterGB"
        Me.rptInfoPageCounterGB.Style = "text-align: right"
        Me.rptInfoPageCounterGB.Top = 0.0!
        Me.rptInfoPageCounterGB.Width = 2.25!
        '
        'GrHeader
        '
        Me.GrHeader.Controls.AddRange(New DataDynamics.ActiveReports.ARControl() {Me.lblInvestID, Me.lblInkom, Me.lblNavn, Me.lblKonto, Me.lblPeriod, Me.Line1})
        Me.GrHeader.Height = 0.4425!
        Me.GrHeader.Name = "GrHeader"
        '
        'lblInvestID
        '
        Me.lblInvestID.CanShrink = True
        Me.lblInvestID.Height = 0.19!
        Me.lblInvestID.Left = 0.0!
        Me.lblInvestID.Name = "lblInvestID"
        Me.lblInvestID.Style = "font-size: 10pt; text-align: left"
        Me.lblInvestID.Text = "lblInvestID"
        Me.lblInvestID.Top = 0.025!
        Me.lblInvestID.Width = 1.717!
        '
        'lblInkom
        '
        Me.lblInkom.Height = 0.19!
        Me.lblInkom.HyperLink = Nothing
        Me.lblInkom.Left = 5.475!
        Me.lblInkom.Name = "lblInkom"
        Me.lblInkom.Style = "font-size: 10pt; text-align: left"
        Me.lblInkom.Text = "lblInkom"
        Me.lblInkom.Top = 0.025!
        Me.lblInkom.Width = 1.283!
        '
        'lblNavn
        '
        Me.lblNavn.Height = 0.19!
        Me.lblNavn.HyperLink = Nothing
        Me.lblNavn.Left = 6.758!
        Me.lblNavn.Name = "lblNavn"
        Me.lblNavn.Style = "text-align: left"
        Me.lblNavn.Text = "lblNavn"
        Me.lblNavn.Top = 0.025!
        Me.lblNavn.Width = 2.992!
        '
        'lblKonto
        '
        Me.lblKonto.CanShrink = True
        Me.lblKonto.Height = 0.19!
        Me.lblKonto.Left = 1.717!
        Me.lblKonto.Name = "lblKonto"
        Me.lblKonto.Style = "font-size: 10pt; text-align: left"
        Me.lblKonto.Text = "lblKonto"
        Me.lblKonto.Top = 0.025!
        Me.lblKonto.Width = 2.191!
        '
        'lblPeriod
        '
        Me.lblPeriod.Height = 0.19!
        Me.lblPeriod.HyperLink = Nothing
        Me.lblPeriod.Left = 3.908!
        Me.lblPeriod.Name = "lblPeriod"
        Me.lblPeriod.Style = "font-size: 10pt; text-align: left"
        Me.lblPeriod.Text = "lblPeriod"
        Me.lblPeriod.Top = 0.025!
        Me.lblPeriod.Width = 1.567!
        '
        'Line1
        '
        Me.Line1.Height = 0.0!
        Me.Line1.Left = 0.0!
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.304!
        Me.Line1.Width = 9.85!
        Me.Line1.X1 = 0.0!
        Me.Line1.X2 = 9.85!
        Me.Line1.Y1 = 0.304!
        Me.Line1.Y2 = 0.304!
        '
        'GrFooter
        '
        Me.GrFooter.Height = 0.25!
        Me.GrFooter.Name = "GrFooter"
        '
        'txtDetail
        '
        Me.txtDetail.CanShrink = True
        Me.txtDetail.DataField = "Detail"
        Me.txtDetail.Height = 0.16!
        Me.txtDetail.Left = 0.0!
        Me.txtDetail.Name = "txtDetail"
        Me.txtDetail.Style = "font-size: 8pt; text-align: left; white-space: inherit; ddo-char-set: 1"
        Me.txtDetail.Text = "txtDetail"
        Me.txtDetail.Top = 0.932!
        Me.txtDetail.Width = 9.058!
        '
        'txtMedelandeForbud
        '
        Me.txtMedelandeForbud.CanShrink = True
        Me.txtMedelandeForbud.DataField = "MedelandeForbud"
        Me.txtMedelandeForbud.Height = 0.16!
        Me.txtMedelandeForbud.Left = 0.0!
        Me.txtMedelandeForbud.Name = "txtMedelandeForbud"
        Me.txtMedelandeForbud.Style = "font-size: 8pt; text-align: left; white-space: inherit; ddo-char-set: 1"
        Me.txtMedelandeForbud.Text = "txtMedelandeForbud"
        Me.txtMedelandeForbud.Top = 1.132!
        Me.txtMedelandeForbud.Width = 9.058!
        '
        'rp_1002_Melvario
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 9.850002!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GrHeader)
        Me.Sections.Add(Me.Detail1)
        Me.Sections.Add(Me.GrFooter)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: norma" &
            "l; font-size: 10pt; color: Black; ddo-char-set: 204", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: ita" &
            "lic", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        CType(Me.lblrptHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rptInfoPageHeaderDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFilename, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtInkom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtInvestID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNavn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMelding, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblLagtext, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblFIlename, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtKonto, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFilenames, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rptInfoPageFooterDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rptInfoPageCounterNO, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rptInfoPageCounterGB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblInvestID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblInkom, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblNavn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblKonto, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMedelandeForbud, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

    ''' <summary>
    ''' GrHeader holds the column captions that ReportStart fills in; GrFooter has no controls and
    ''' only adds 0.25 inch of space after the group.
    ''' </summary>
    Private WithEvents GrHeader As DataDynamics.ActiveReports.GroupHeader
    Private WithEvents GrFooter As DataDynamics.ActiveReports.GroupFooter
    Private WithEvents lblrptHeader As DataDynamics.ActiveReports.Label
    Private WithEvents rptInfoPageHeaderDate As DataDynamics.ActiveReports.ReportInfo
    ''' <summary>
    ''' lblInvestID and lblKonto are TextBoxes, not Labels, but ReportStart gives them fixed caption
    ''' text like the other header labels.
    ''' </summary>
    Private WithEvents lblInvestID As DataDynamics.ActiveReports.TextBox
    Private WithEvents lblInkom As DataDynamics.ActiveReports.Label
    Private WithEvents txtFilename As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtInkom As DataDynamics.ActiveReports.TextBox
    Private WithEvents rptInfoPageFooterDate As DataDynamics.ActiveReports.ReportInfo
    Private WithEvents rptInfoPageCounterNO As DataDynamics.ActiveReports.ReportInfo
    Private WithEvents rptInfoPageCounterGB As DataDynamics.ActiveReports.ReportInfo
    Private WithEvents Line3 As DataDynamics.ActiveReports.Line
    Private WithEvents txtNavn As DataDynamics.ActiveReports.TextBox
    Private WithEvents lblNavn As DataDynamics.ActiveReports.Label
    ''' <summary>
    ''' txtMelding is bound to the "Lagtext" field, not to a field named after itself.
    ''' </summary>
    Private WithEvents txtMelding As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtInvestID As DataDynamics.ActiveReports.TextBox
    Private WithEvents lblFIlename As DataDynamics.ActiveReports.Label
    Private WithEvents txtKonto As DataDynamics.ActiveReports.TextBox
    Private WithEvents lblKonto As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtPeriod As DataDynamics.ActiveReports.TextBox
    Private WithEvents lblPeriod As DataDynamics.ActiveReports.Label
    Private WithEvents lblLagtext As DataDynamics.ActiveReports.Label
    Private WithEvents lineDetail As DataDynamics.ActiveReports.Line
    Private WithEvents Line1 As DataDynamics.ActiveReports.Line
    Private WithEvents txtFilenames As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtDetail As DataDynamics.ActiveReports.TextBox
    Private WithEvents txtMedelandeForbud As DataDynamics.ActiveReports.TextBox


#Region "Codes for use in interfaces"
#Region "Run_time Property"


    ''' <summary>
    ''' When this is left unset or empty, ReportStart shows the default title "Melvario".
    ''' </summary>
    Public WriteOnly Property ReportName() As String
        Set(ByVal Value As String)
            sReportName = Value
        End Set
    End Property
    Public WriteOnly Property UseLongDate() As Boolean
        Set(ByVal Value As Boolean)
            bUseLongDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Callers can check this after a run to tell that nothing was printed because no records were
    ''' found.
    ''' </summary>
    Public ReadOnly Property EmptyReport() As Boolean
        Get
            EmptyReport = bEmptyReport
        End Get
    End Property
    ''' <summary>
    ''' Must be set before the report runs; FetchData reads it without a null check.
    ''' </summary>
    Public WriteOnly Property BabelFiles() As valdeNia.BabelFiles
        Set(ByVal Value As valdeNia.BabelFiles)
            oBabelFiles = Value
        End Set
    End Property
    ''' <summary>
    ''' Read only in ReportEnd; when False, the report is laid out but not sent to a printer.
    ''' </summary>
    Public WriteOnly Property PrintReport() As Boolean
        Set(ByVal Value As Boolean)
            bPrintReport = Value
        End Set
    End Property
    ''' <summary>
    ''' An empty name, or "Default" in any letter case, keeps the document's current printer.
    ''' </summary>
    Public WriteOnly Property PrinterName() As String
        Set(ByVal Value As String)
            sPrinterName = Value
        End Set
    End Property
    ''' <summary>
    ''' Passed as the first argument to Document.Print, which decides whether the print dialog is
    ''' shown.
    ''' </summary>
    Public WriteOnly Property AskForPrinter() As Boolean
        Set(ByVal Value As Boolean)
            bAskForPrinter = Value
        End Set
    End Property

    Public WriteOnly Property BreakLevel() As Integer
        Set(ByVal Value As Integer)
            iBreakLevel = Value
        End Set
    End Property

    ''' <summary>
    ''' Chooses the status filter applied in FetchData; an unknown value lists every invoice.
    ''' </summary>
    Public WriteOnly Property Special() As String
        Set(ByVal Value As String)
            sSpecial = Value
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

    Public WriteOnly Property SQLServer() As Boolean
        Set(ByVal Value As Boolean)
            bSQLServer = Value
        End Set
    End Property
#End Region
#End Region


    ''' <summary>
    ''' Runs before the first FetchData; resetting bFirstTime makes a new run start again at the
    ''' first file.
    ''' </summary>
    Private Sub rptPrint_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart

        bFirstTime = True

        ' "D" gives the long date pattern and "d" the short one of the current culture.
        If bUseLongDate Then
            ' The header and footer always use the same date format, so they cannot show the run
            ' date differently.
            rptInfoPageHeaderDate.FormatString = "{RunDateTime:D}"
            rptInfoPageFooterDate.FormatString = "{RunDateTime:D}"
        Else
            rptInfoPageHeaderDate.FormatString = "{RunDateTime:d}"
            rptInfoPageFooterDate.FormatString = "{RunDateTime:d}"
        End If

        ' The paper size and source come from the printer's defaults rather than from the 8.5 by
        ' 11 page set in InitializeComponent.
        Me.PageSettings.DefaultPaperSize = True
        Me.PageSettings.DefaultPaperSource = True

        'Set the page margins
        Me.PageSettings.Margins.Bottom = 1.0F
        ' Margins are in inches, the same unit as the control positions in the layout.
        Me.PageSettings.Margins.Left = 1.0F
        Me.PageSettings.Margins.Right = 0.75F
        Me.PageSettings.Margins.Top = 1.0F
        ' Landscape layout; the detail lines are laid out 9.85 inches wide.
        Me.PageSettings.Orientation = PageOrientation.Landscape

        ' set headers
        If EmptyString(sReportName) Then

            ' This hard-coded title matches the designer default, so an unset ReportName changes
            ' nothing.
            lblrptHeader.Text = "Melvario"
        Else
            lblrptHeader.Text = sReportName
        End If

        ' Only the Swedish-style page counter is shown, moved left to sit within the landscape
        ' page.
        rptInfoPageCounterGB.Visible = False
        rptInfoPageCounterNO.Visible = True
        ' Left is in inches; 4.2 moves the counter away from its designer position of 6.548.
        rptInfoPageCounterNO.Left = 4.2F

        ' These captions replace the designer placeholder texts such as "lblInvestID" on every
        ' run.
        lblFIlename.Text = "Filnamn:"
        lblInvestID.Text = "Investigation ID"
        lblPeriod.Text = "Efterfrågad period"
        lblKonto.Text = "Konto"
        lblInkom.Text = "Inkom"
        lblNavn.Text = "Kontaktperson Polismyndigheten"


    End Sub

    ''' <summary>
    ''' Each name here must match the DataField of a detail textbox, or that box stays empty.
    ''' </summary>
    Private Sub rp_1002_Melvario_DataInitialize(ByVal sender As Object, ByVal eArgs As System.EventArgs) Handles MyBase.DataInitialize

        ' FetchData sets values by these exact names through Fields("...").Value, so renaming one
        ' here means renaming it there as well.
        Fields.Add("Filename")
        Fields.Add("InvestID")
        Fields.Add("Konto")
        Fields.Add("Period")
        Fields.Add("Inkom")
        Fields.Add("Orgno")
        Fields.Add("Navn")
        Fields.Add("Lagtext")
        Fields.Add("Filenames")
        Fields.Add("Detail")
        Fields.Add("MedelandeForbud")

    End Sub

    ''' <summary>
    ''' EmptyReport lets the caller learn that nothing was printed; Cancel stops the run before any
    ''' page is made.
    ''' </summary>
    Private Sub rp_1002_Melvario_NoData(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.NoData

        bEmptyReport = True
        Me.Cancel()

    End Sub

    ''' <summary>
    ''' Called once per detail record; the Static indices keep the position in files, batches,
    ''' payments and invoices between calls, so each call resumes where the last one stopped and
    ''' returns at most one invoice.
    ''' </summary>
    Private Sub rp_002_Melvario_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles MyBase.FetchData

        ' Static locals belong to the report instance and keep their values between FetchData
        ' calls. Only the bFirstTime branch resets them at the start of a run.
        Static lBabelFileIndex As Long
        ' Records which file index oBabelFile was taken from, so that a change of file can be
        ' detected.
        Static lLastBabelFileIndex As Long
        Static lBatchIndex As Long
        Static lPaymentIndex As Long
        Static lInvoiceIndex As Long
        Static lRecordCounter As Long
        ' bOK starts at False on each call. If no invoice is reached, it stays False and no fields
        ' are filled.
        Dim bOK As Boolean
        Dim bCorrectFormat As Boolean
        Dim sTmp As String = ""
        Dim sMessage As String = ""
        Dim iCounter As Integer
        Dim sPmtID As String = ""
        Dim sStatuskode As String = ""
        Dim sReplaceKonto As String = ""
        Dim bMatched As Boolean = False

        If bFirstTime Then
            bFirstTime = False
            lBabelFileIndex = 1
            lBatchIndex = 1
            lPaymentIndex = 1
            lInvoiceIndex = 1
            lRecordCounter = 0
        End If

        ' Each level of loop resumes from its saved index. A record found deep inside leaves all
        ' four loops at once, with the indices set for the next call.
        While lBabelFileIndex <= oBabelFiles.Count

            If oBabelFile Is Nothing Then
                oBabelFile = oBabelFiles.Item(lBabelFileIndex)
                lLastBabelFileIndex = lBabelFileIndex
            Else
                ' A new file index means the batch, payment and invoice positions belong to the
                ' old file and must start again at 1.
                If lLastBabelFileIndex <> lBabelFileIndex Then
                    lBatchIndex = 1
                    lPaymentIndex = 1
                    lInvoiceIndex = 1
                    oBabelFile = oBabelFiles.Item(lBabelFileIndex)
                    lLastBabelFileIndex = lBabelFileIndex
                End If
            End If
            ' The file's status code is read again on each pass and feeds the Special filters
            ' below.
            sStatuskode = oBabelFile.StatusCode
            While lBatchIndex <= oBabelFile.Batches.Count
                oBatch = oBabelFile.Batches.Item(lBatchIndex)

                While lPaymentIndex <= oBatch.Payments.Count
                    oPayment = oBatch.Payments.Item(lPaymentIndex)
                    ' The match flag is read once per payment and is used only by the
                    ' MELVARIO_SUCCESS and MELVARIO_UNMATCHED_AUTH001 filters.
                    bMatched = CBool(oPayment.MATCH_Matched)
                    While lInvoiceIndex <= oPayment.Invoices.Count
                        oInvoice = oPayment.Invoices.Item(lInvoiceIndex)

                        ' These locals are cleared before each invoice, so no text from an earlier
                        ' invoice can reach this record.
                        iCounter = 0
                        sTmp = ""
                        sPmtID = ""
                        sReplaceKonto = ""
                        sMessage = ""
                        For Each oFreetext In oInvoice.Freetexts

                            ' The law paragraph prefix is added once, before the first freetext,
                            ' so an invoice without freetexts gets no prefix even when REF_Bank is
                            ' set.
                            If iCounter = 0 And Not EmptyString(oInvoice.REF_Bank) Then
                                ' The prefix ends in a single space. For example, REF_Bank " 5 § "
                                ' followed by a qualifier 1 text "abc" gives "Lagparagraf: 5 §
                                ' abc".
                                sMessage = "Lagparagraf: " & oInvoice.REF_Bank.Trim & "" & " "
                            End If
                            ' Qualifier 1 lines build the law text; all other lines go one per row
                            ' into the Filenames field.
                            If oFreetext.Qualifier = 1 Then
                                sMessage = sMessage & oFreetext.Text
                            Else
                                If EmptyString(sTmp) Then
                                    ' Each text is trimmed, and later texts are added after a
                                    ' CRLF. For example, texts " a.pdf " and "b.pdf" with
                                    ' qualifier 2 give "a.pdf", a line break, then "b.pdf".
                                    sTmp = Trim$(oFreetext.Text)
                                Else
                                    sTmp = sTmp & vbCrLf & Trim$(oFreetext.Text)
                                End If
                            End If
                            iCounter = iCounter + 1
                        Next oFreetext
                        ' An empty voucher number is shown as "KOMPLETT", so sPmtID is never empty
                        ' after this step.
                        If EmptyString(oPayment.VoucherNo) Then
                            sPmtID = "KOMPLETT"
                        Else
                            sPmtID = oPayment.VoucherNo
                        End If
                        bCorrectFormat = True
                        ' The disclosure ban line needs a trimmed message over 20 characters whose
                        ' last 10 characters pass vbIsNumeric with digits and hyphen allowed; a
                        ' message ending in "1234567890" gives "Meddelandeförbud tom 1234567890",
                        ' anything else gives no line.
                        sReplaceKonto = Trim$(sMessage)
                        If Not EmptyString(sReplaceKonto) Then
                            If sReplaceKonto.Length > 20 Then
                                If vbIsNumeric(sReplaceKonto.Substring(sReplaceKonto.Length - 10), "0123456789-") Then
                                    sReplaceKonto = "Meddelandeförbud tom " & sReplaceKonto.Substring(sReplaceKonto.Length - 10)
                                Else
                                    bCorrectFormat = False
                                End If
                            Else
                                bCorrectFormat = False
                            End If
                        Else
                            bCorrectFormat = False
                        End If
                        If bCorrectFormat = False Then
                            sReplaceKonto = ""
                        End If


                        ' When sSpecial matches none of the cases below, bOK stays True and every
                        ' invoice is listed.
                        bOK = True
                        If bOK Then
                            ' Option Compare Text makes these string matches ignore case.
                            Select Case Me.sSpecial

                                Case "MELVARIO_SUCCESS"
                                    ' Rows are kept only when both the file status code and the
                                    ' payment match flag fit the chosen filter.
                                    If sStatuskode = "02" And bMatched = True Then
                                        bOK = True
                                    Else
                                        bOK = False
                                    End If

                                Case "MELVARIO_UNMATCHED_AUTH001"
                                    If sStatuskode = "00" And bMatched = False Then
                                        bOK = True
                                    Else
                                        bOK = False
                                    End If

                                Case "MELVARIO_UNMATCHED_CSV"
                                    ' This filter ignores the match flag; the file must have
                                    ' status "00" and Excel as its import format.
                                    If sStatuskode = "00" And oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.Excel Then
                                        bOK = True
                                    Else
                                        bOK = False
                                    End If

                                Case "MELVARIO_ERROR"
                                    ' This filter keeps every invoice of a file with status "99",
                                    ' whatever the match flag of its payment.
                                    If sStatuskode = "99" Then
                                        bOK = True
                                    Else
                                        bOK = False
                                    End If

                            End Select
                        End If
                        lInvoiceIndex = lInvoiceIndex + 1
                        ' Only one invoice is looked at per call; the index is advanced first so
                        ' the next call starts on the following invoice.
                        Exit While
                    End While 'invoice

                    ' A found invoice must leave every loop without advancing the outer indices,
                    ' or the next call would skip records.
                    If bOK Then Exit While 'Invoice
                    ' Moving to the next payment starts its invoices again at index 1.
                    lPaymentIndex = lPaymentIndex + 1
                    lInvoiceIndex = 1
                    sMessage = ""

                End While 'payment
                If bOK Then Exit While ' Payment
                ' When a batch is finished, the payment index goes back to 1 for the next batch.
                ' The invoice index was already reset when the last payment ended.
                lBatchIndex = lBatchIndex + 1
                lPaymentIndex = 1
            End While 'batch
            If bOK Then Exit While ' EOF file
            ' Payment and invoice indices for the new file are reset at the top of the loop, where
            ' the file index no longer equals lLastBabelFileIndex.
            lBabelFileIndex = lBabelFileIndex + 1
            lBatchIndex = 1
        End While 'File

        If bOK Then
            lblLagtext.Visible = True

            ' The CSV filter lists an error text in the law text box, so the label changes with
            ' it.
            If Me.sSpecial = "MELVARIO_UNMATCHED_CSV" Then
                lblLagtext.Text = "Felmeddelande:"
            Else
                lblLagtext.Text = "Lagtext:"
            End If
            ' GetFileName removes the directory part, so only the name of the imported file is
            ' shown.
            Fields("Filename").Value = IO.Path.GetFileName(oBabelFile.FilenameIn)
            ' The file's File_id is shown under the "Investigation ID" caption, and the payment's
            ' E_Account under "Konto".
            Fields("InvestID").Value = oBabelFile.File_id
            Fields("Konto").Value = oPayment.E_Account

            ' The CSV filter shows no period, so its column header is hidden.
            If Me.sSpecial = "MELVARIO_UNMATCHED_CSV" Then
                ' lblPeriod is private and no other code makes it visible again. After one CSV
                ' record, the period caption stays hidden for the rest of the run, and the Period
                ' field is left unset.
                lblPeriod.Visible = False
            Else
                ' The period is the batch's DATE_BalanceIN and DATE_BalanceOUT joined by " - ".
                Fields("Period").Value = oBatch.DATE_BalanceIN & " - " & oBatch.DATE_BalanceOUT
            End If

            bCorrectFormat = True
            ' Worked example: a 24-character value shaped "YYYY-MM-DDThh:mm:ss.fffZ" has "T" at
            ' index 10 and is shown as "YYYY-MM-DD  hh:mm".
            If Not EmptyString(oBabelFile.EDI_MessageNo) Then
                ' The arrival value is reformatted only when it is exactly 24 characters with "T"
                ' at index 10; it then shows characters 0-9, two spaces, then characters 11-15,
                ' and the last 8 characters are dropped. Any other value is shown as it stands.
                If oBabelFile.EDI_MessageNo.Length = 24 Then
                    If oBabelFile.EDI_MessageNo.Substring(10, 1) = "T" Then
                        'OK
                    Else
                        bCorrectFormat = False
                    End If
                Else
                    bCorrectFormat = False
                End If
            Else
                bCorrectFormat = False
            End If
            If bCorrectFormat Then
                Fields("Inkom").Value = oBabelFile.EDI_MessageNo.Substring(0, 10) & "  " & oBabelFile.EDI_MessageNo.Substring(11, 5)
            Else
                Fields("Inkom").Value = oBabelFile.EDI_MessageNo
            End If
            ' The sender identity of the file is shown under the contact-person caption.
            Fields("Navn").Value = oBabelFile.IDENT_Sender

            ' sMessage carries the law paragraph prefix followed by all qualifier 1 texts of the
            ' invoice.
            Fields("Lagtext").Value = sMessage

            ' The box is shown only when the invoice had freetexts with a qualifier other than 1.
            If Not EmptyString(sTmp) Then
                Fields("Filenames").Value = sTmp
                txtFilenames.Visible = True
            Else
                txtFilenames.Visible = False
            End If

            ' For the CSV filter the Filenames box is hidden even when freetexts filled sTmp, and
            ' the Detail field is not set.
            If Me.sSpecial = "MELVARIO_UNMATCHED_CSV" Then
                txtFilenames.Visible = False
            Else
                If Not EmptyString(sPmtID) Then
                    Fields("Detail").Value = "Typ medelande: " & sPmtID
                Else
                    txtFilenames.Visible = False
                End If
            End If

            ' The disclosure-ban box is shown only when the last ten characters of the message
            ' passed the check above.
            If Not EmptyString(sReplaceKonto) Then
                Fields("MedelandeForbud").Value = sReplaceKonto
                txtMedelandeForbud.Visible = True
            Else
                txtMedelandeForbud.Visible = False
            End If

        Else
            ' When no record was found, the law text caption is hidden, which is the case on the
            ' final EOF call.
            lblLagtext.Visible = False
        End If

        ' EOF is reported only on the call after the last file has been passed, so a record found
        ' in the last file is still returned first.
        If lBabelFileIndex > oBabelFiles.Count Then
            ' Setting the index to 0 does not restart the file loop on its own; a new run starts
            ' over through bFirstTime in ReportStart.
            eArgs.EOF = True
            lBabelFileIndex = 0
        Else
            eArgs.EOF = False
        End If


    End Sub
    ''' <summary>
    ''' Printing is done here so the whole document is laid out before it is sent to the printer.
    ''' </summary>
    Private Sub rptPrint_ReportEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportEnd

        If bPrintReport Then
            ' Sett valgt skriver
            If EmptyString(sPrinterName) = False And sPrinterName <> "Default" Then
                ' Option Compare Text makes the comparison with "Default" ignore case.
                Me.Document.Printer.PrinterName = sPrinterName
            End If
            ' True = Vis dialogboksen for utskrift
            ' True = Vis statusdialogboksen
            ' False = Skriv ut hele rapporten
            Me.Document.Print(bAskForPrinter, False, False)
        End If

    End Sub

    ''' <summary>
    ''' This handler for the detail section's Format event has an empty body, so each detail is
    ''' formatted using only the values and visibility set in FetchData.
    ''' </summary>
    Private Sub Detail1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail1.Format

    End Sub


End Class
