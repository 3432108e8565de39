Option Strict Off
Option Explicit On

Imports DataDynamics.ActiveReports
''' <summary>
''' Report 506, the matching summary: the rows of the SQL of report 506 in RetrieveSQLForReports,
''' one per value date, account and input file, each kind (Type DATE, ACCOUNT, FILENAME) under
''' its own heading, with the final invoices counted and summed in all, as OCR, unmatched and
''' matched.
''' </summary>
Public Class rp_506_Matching_summary
    Inherits DataDynamics.ActiveReports.ActiveReport

    ' The columns of the SQL after Heading, in their print order.
    Private ReadOnly aColumns() As String = {"NoOfRecords", "TotalAmount", "NoOfOCR", "SumOCR", "NoOfUnmatched", "SumUnmatched", "NoOfMatched", "SumMatched"}

    'Report specific variables
    Private sReportName As String
    ''' <summary>
    ''' These settings are held only in private fields and reach the report through the write-only
    ''' properties below. ReportStart reads bUseLongDate and sReportName, and ReportEnd reads the
    ''' three print settings, so a caller must set them before the run starts.
    ''' </summary>
    Private sSpecial As String
    Private bSQLServer As Boolean = False
    Private iBreakLevel As Integer
    Private bUseLongDate As Boolean
    Private sReportNumber As String
    Private bReportFromDatabase As Boolean
    Private bEmptyReport As Boolean
    Private bPrintReport As Boolean
    Private sPrinterName As String
    Private bAskForPrinter As Boolean

    ''' <summary>
    ''' The layout is built in code. For each name in aColumns, a right-aligned label goes into the
    ''' Type header and a textbox bound to that field goes into Detail. Columns start at 3 inches
    ''' and step 0.85, so the eighth column spans 8.95 to 9.75, inside the 9.8-inch print width.
    ''' Fields starting with NoOf are formatted #,##0 and the rest #,##0.00.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Dim i As Integer
        Dim nLeft As Single

        Me.PageHeader = New DataDynamics.ActiveReports.PageHeader
        Me.grTypeHeader = New DataDynamics.ActiveReports.GroupHeader
        Me.Detail = New DataDynamics.ActiveReports.Detail
        Me.grTypeFooter = New DataDynamics.ActiveReports.GroupFooter
        Me.PageFooter = New DataDynamics.ActiveReports.PageFooter
        Me.lblrptHeader = New DataDynamics.ActiveReports.Label
        Me.rptInfoPageHeaderDate = New DataDynamics.ActiveReports.ReportInfo
        Me.rptInfoPageFooterDate = New DataDynamics.ActiveReports.ReportInfo
        Me.txtType = New DataDynamics.ActiveReports.TextBox
        Me.txtHeading = New DataDynamics.ActiveReports.TextBox

        Me.lblrptHeader.Name = "lblrptHeader"
        Me.lblrptHeader.Style = "font-size: 14pt; font-weight: bold; "
        Me.lblrptHeader.Text = "Matching summary"
        Me.lblrptHeader.Width = 6.0!
        Me.lblrptHeader.Height = 0.3!
        Me.rptInfoPageHeaderDate.Name = "rptInfoPageHeaderDate"
        Me.rptInfoPageHeaderDate.Style = "text-align: right; "
        Me.rptInfoPageHeaderDate.Left = 8.0!
        Me.rptInfoPageHeaderDate.Width = 1.5!
        Me.rptInfoPageHeaderDate.Height = 0.2!
        Me.PageHeader.Name = "PageHeader"
        Me.PageHeader.Height = 0.4!
        Me.PageHeader.Controls.Add(Me.lblrptHeader)
        Me.PageHeader.Controls.Add(Me.rptInfoPageHeaderDate)

        ' The group heading names the kind of row and the columns.
        Me.grTypeHeader.Name = "grTypeHeader"
        Me.grTypeHeader.DataField = "Type"
        Me.grTypeHeader.Height = 0.4!
        Me.txtType.Name = "txtType"
        Me.txtType.DataField = "Type"
        Me.txtType.Style = "font-weight: bold; "
        Me.txtType.Width = 3.0!
        Me.txtType.Height = 0.2!
        Me.grTypeHeader.Controls.Add(Me.txtType)

        Me.Detail.Name = "Detail"
        Me.Detail.Height = 0.2!
        Me.txtHeading.Name = "txtHeading"
        Me.txtHeading.DataField = "Heading"
        Me.txtHeading.Width = 3.0!
        Me.txtHeading.Height = 0.15!
        Me.Detail.Controls.Add(Me.txtHeading)
        nLeft = 3.0!
        For i = 0 To aColumns.Length - 1
            Dim oLabel As New DataDynamics.ActiveReports.Label
            Dim oText As New DataDynamics.ActiveReports.TextBox
            oLabel.Name = "lbl" & aColumns(i)
            oLabel.Text = aColumns(i)
            oLabel.Style = "text-align: right; "
            oLabel.Left = nLeft
            oLabel.Top = 0.2!
            oLabel.Width = 0.8!
            oLabel.Height = 0.15!
            Me.grTypeHeader.Controls.Add(oLabel)
            oText.Name = "txt" & aColumns(i)
            oText.DataField = aColumns(i)
            oText.OutputFormat = IIf(aColumns(i).StartsWith("NoOf"), "#,##0", "#,##0.00")
            oText.Style = "text-align: right; "
            oText.Left = nLeft
            oText.Width = 0.8!
            oText.Height = 0.15!
            Me.Detail.Controls.Add(oText)
            nLeft = nLeft + 0.85!
        Next

        Me.grTypeFooter.Name = "grTypeFooter"
        Me.grTypeFooter.Height = 0.2!

        Me.rptInfoPageFooterDate.Name = "rptInfoPageFooterDate"
        Me.rptInfoPageFooterDate.Width = 1.5!
        Me.rptInfoPageFooterDate.Height = 0.2!
        Me.PageFooter.Name = "PageFooter"
        Me.PageFooter.Height = 0.25!
        Me.PageFooter.Controls.Add(Me.rptInfoPageFooterDate)

        Me.PrintWidth = 9.8!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.grTypeHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.grTypeFooter)
        Me.Sections.Add(Me.PageFooter)
    End Sub
    ''' <summary>
    ''' grTypeHeader groups on Type. A new group starts each time the value changes, so rows must
    ''' arrive ordered by Type or a heading will repeat.
    ''' </summary>
    Friend WithEvents PageHeader As DataDynamics.ActiveReports.PageHeader
    Friend WithEvents grTypeHeader As DataDynamics.ActiveReports.GroupHeader
    Friend WithEvents Detail As DataDynamics.ActiveReports.Detail
    Friend WithEvents grTypeFooter As DataDynamics.ActiveReports.GroupFooter
    Friend WithEvents PageFooter As DataDynamics.ActiveReports.PageFooter
    Friend WithEvents lblrptHeader As DataDynamics.ActiveReports.Label
    Friend WithEvents rptInfoPageHeaderDate As DataDynamics.ActiveReports.ReportInfo
    Friend WithEvents rptInfoPageFooterDate As DataDynamics.ActiveReports.ReportInfo
    Friend WithEvents txtType As DataDynamics.ActiveReports.TextBox
    Friend WithEvents txtHeading As DataDynamics.ActiveReports.TextBox

    ''' <summary>
    ''' This runs when the data source yields no rows. Cancel then stops the run instead of
    ''' rendering an empty page.
    ''' </summary>
    Private Sub rp_506_Matching_summary_NoData(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.NoData
        ' Callers read EmptyReport to tell a cancelled empty run from a finished one.
        bEmptyReport = True
        Me.Cancel()
    End Sub

    Private Sub rp_506_Matching_summary_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
        ' "D" is the current culture's long date pattern and "d" its short one. The header and
        ' footer always use the same pattern.
        If bUseLongDate Then
            rptInfoPageHeaderDate.FormatString = "{RunDateTime:D}"
            rptInfoPageFooterDate.FormatString = "{RunDateTime:D}"
        Else
            rptInfoPageHeaderDate.FormatString = "{RunDateTime:d}"
            rptInfoPageFooterDate.FormatString = "{RunDateTime:d}"
        End If
        ' Landscape is needed because the 9.8-inch print width is wider than a portrait Letter or
        ' A4 page.
        Me.PageSettings.Orientation = DataDynamics.ActiveReports.Document.PageOrientation.Landscape
        ' Unless a name is given, the "Matching summary" title from InitializeComponent stays.
        If Not EmptyString(sReportName) Then
            Me.lblrptHeader.Text = sReportName
        End If
    End Sub

    '------------------------------------------------------------------------------------
    '- Report specific functions
    '------------------------------------------------------------------------------------

    Public WriteOnly Property ReportName() As String
        Set(ByVal Value As String)
            sReportName = Value
        End Set
    End Property
    Public WriteOnly Property Special() As String
        Set(ByVal Value As String)
            sSpecial = Value
        End Set
    End Property
    Public WriteOnly Property SQLServer() As Boolean
        Set(ByVal Value As Boolean)
            bSQLServer = Value
        End Set
    End Property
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
    ''' This becomes True only through NoData. Nothing here resets it, so it stays False after a run
    ''' that had rows.
    ''' </summary>
    Public ReadOnly Property EmptyReport() As Boolean
        Get
            EmptyReport = bEmptyReport
        End Get
    End Property
    Public WriteOnly Property PrintReport() As Boolean
        Set(ByVal Value As Boolean)
            bPrintReport = Value
        End Set
    End Property
    Public WriteOnly Property PrinterName() As String
        Set(ByVal Value As String)
            sPrinterName = Value
        End Set
    End Property
    Public WriteOnly Property AskForPrinter() As Boolean
        Set(ByVal Value As Boolean)
            bAskForPrinter = Value
        End Set
    End Property

    ''' <summary>
    ''' Printing happens after rendering finishes. The first argument to Print decides whether the
    ''' print dialog is shown.
    ''' </summary>
    Private Sub rptPrint_ReportEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportEnd
        If bPrintReport Then
            ' An empty name or "Default" leaves the printer the document already has.
            If Not EmptyString(sPrinterName) And sPrinterName <> "Default" Then
                Me.Document.Printer.PrinterName = sPrinterName
            End If
            Me.Document.Print(bAskForPrinter, False, False)
        End If
    End Sub

End Class
