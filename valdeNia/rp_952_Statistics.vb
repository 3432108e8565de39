Option Strict Off
Option Explicit On

Imports DataDynamics.ActiveReports
''' <summary>
''' Report 952, the matching statistics: one row of totals from the Statistics table (the SQL of
''' report 952 in RetrieveSQLForReports), and under the automatic figures one line per type and
''' client from rp_Sub_952_AutoMatch, over the same Date_Run range.
''' </summary>
Public Class rp_952_Statistics
    Inherits DataDynamics.ActiveReports.ActiveReport

    ' The columns of the SQL, each printed on its own line; a line's other columns follow it.
    Private ReadOnly aLines()() As String = { _
        New String() {"TotalCount", "TotalAmount"}, _
        New String() {"OCRCount", "OCRAmount"}, _
        New String() {"AGCount", "AGAmount"}, _
        New String() {"OtherCount", "OtherAmount"}, _
        New String() {"AutoCount", "AutoAmount", "AutoProposed", "AutoFinal"}, _
        New String() {"UnPostedAutoCount", "UnPostedAutoAmount", "", "UnPostedAutoFinal"}, _
        New String() {"ManualCount", "", "", "ManualFinal"}, _
        New String() {"UnMatchededCount", "UnMatchedAmount", "", "UnMatchedFinal"}}
    ' The columns' places, as in rp_Sub_952_AutoMatch: count, amount, proposed, final.
    Private ReadOnly aLeft() As Single = {4.0625!, 5.75!, 7.0625!, 7.75!}
    ''' <summary>
    ''' Widths are indexed by the same column position j as aLeft, so a line's j-th column gets
    ''' aLeft(j) and aWidth(j), and both arrays need an entry for each of the four positions;
    ''' AutoFinal at j = 3 starts at 7.75 and ends at 8.45.
    ''' </summary>
    Private ReadOnly aWidth() As Single = {1.0!, 1.0!, 0.7!, 0.7!}

    'Report specific variables
    Private sReportName As String
    ''' <summary>
    ''' These settings are filled by the write-only properties below; ReportStart reads bUseLongDate
    ''' and sReportName, and ReportEnd reads the three printer settings.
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
    ''' InitializeComponent builds the layout from aLines: each line has a label and one
    ''' right-aligned box per non-empty column, and moves 0.2 down. The AutoCount line adds another
    ''' 0.2 for the subreport, so eight lines give a Detail height of 1.8.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Dim i, j As Integer
        Dim nTop As Single

        Me.PageHeader = New DataDynamics.ActiveReports.PageHeader
        Me.Detail = New DataDynamics.ActiveReports.Detail
        Me.PageFooter = New DataDynamics.ActiveReports.PageFooter
        Me.lblrptHeader = New DataDynamics.ActiveReports.Label
        Me.rptInfoPageHeaderDate = New DataDynamics.ActiveReports.ReportInfo
        Me.rptInfoPageFooterDate = New DataDynamics.ActiveReports.ReportInfo
        Me.SubRptAutoMatch = New DataDynamics.ActiveReports.SubReport

        Me.lblrptHeader.Name = "lblrptHeader"
        Me.lblrptHeader.Style = "font-size: 14pt; font-weight: bold; "
        Me.lblrptHeader.Text = "Statistics"
        Me.lblrptHeader.Left = 0!
        Me.lblrptHeader.Width = 6.0!
        Me.lblrptHeader.Height = 0.3!
        Me.rptInfoPageHeaderDate.Name = "rptInfoPageHeaderDate"
        Me.rptInfoPageHeaderDate.Style = "text-align: right; "
        Me.rptInfoPageHeaderDate.Left = 7.0!
        Me.rptInfoPageHeaderDate.Width = 1.5!
        Me.rptInfoPageHeaderDate.Height = 0.2!
        Me.PageHeader.Name = "PageHeader"
        Me.PageHeader.Height = 0.4!
        Me.PageHeader.Controls.Add(Me.lblrptHeader)
        Me.PageHeader.Controls.Add(Me.rptInfoPageHeaderDate)

        Me.Detail.Name = "Detail"
        For i = 0 To aLines.Length - 1
            Dim oLabel As New DataDynamics.ActiveReports.Label
            oLabel.Name = "lbl" & aLines(i)(0)
            oLabel.Text = aLines(i)(0)
            oLabel.Left = 0!
            oLabel.Top = nTop
            oLabel.Width = 4.0!
            oLabel.Height = 0.15!
            Me.Detail.Controls.Add(oLabel)
            For j = 0 To aLines(i).Length - 1
                If aLines(i)(j) <> "" Then
                    Dim oText As New DataDynamics.ActiveReports.TextBox
                    oText.Name = "txt" & aLines(i)(j)
                    oText.DataField = aLines(i)(j)
                    oText.OutputFormat = IIf(aLines(i)(j).EndsWith("Amount"), "#,##0.00", "#,##0")
                    oText.Style = "text-align: right; "
                    oText.Left = aLeft(j)
                    oText.Top = nTop
                    oText.Width = aWidth(j)
                    oText.Height = 0.15!
                    Me.Detail.Controls.Add(oText)
                End If
            Next
            nTop = nTop + 0.2!
            If aLines(i)(0) = "AutoCount" Then
                ' The automatic figures by type and client print under their total.
                Me.SubRptAutoMatch.Name = "SubRptAutoMatch"
                Me.SubRptAutoMatch.Left = 0!
                Me.SubRptAutoMatch.Top = nTop
                Me.SubRptAutoMatch.Width = 9.5!
                Me.SubRptAutoMatch.Height = 0.2!
                Me.Detail.Controls.Add(Me.SubRptAutoMatch)
                nTop = nTop + 0.2!
            End If
        Next
        Me.Detail.Height = nTop

        Me.rptInfoPageFooterDate.Name = "rptInfoPageFooterDate"
        Me.rptInfoPageFooterDate.Left = 0!
        Me.rptInfoPageFooterDate.Width = 1.5!
        Me.rptInfoPageFooterDate.Height = 0.2!
        Me.PageFooter.Name = "PageFooter"
        Me.PageFooter.Height = 0.25!
        Me.PageFooter.Controls.Add(Me.rptInfoPageFooterDate)

        Me.PrintWidth = 9.5!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.PageFooter)
    End Sub
    Friend WithEvents PageHeader As DataDynamics.ActiveReports.PageHeader
    Friend WithEvents Detail As DataDynamics.ActiveReports.Detail
    Friend WithEvents PageFooter As DataDynamics.ActiveReports.PageFooter
    Friend WithEvents lblrptHeader As DataDynamics.ActiveReports.Label
    Friend WithEvents rptInfoPageHeaderDate As DataDynamics.ActiveReports.ReportInfo
    Friend WithEvents rptInfoPageFooterDate As DataDynamics.ActiveReports.ReportInfo
    ''' <summary>
    ''' Placed directly under the AutoCount line; Detail_Format replaces its report on every format,
    ''' or leaves it with none.
    ''' </summary>
    Friend WithEvents SubRptAutoMatch As DataDynamics.ActiveReports.SubReport

    Private Sub rp_952_Statistics_NoData(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.NoData
        ' Callers read EmptyReport to tell a cancelled empty run from a finished one.
        bEmptyReport = True
        ' The run is cancelled in every case, whatever ReportFromDatabase was set to.
        Me.Cancel()
    End Sub

    Private Sub rp_952_Statistics_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
        ' "D" is the culture's long date pattern and "d" the short one, applied to the time the
        ' run started.
        If bUseLongDate Then
            rptInfoPageHeaderDate.FormatString = "{RunDateTime:D}"
            rptInfoPageFooterDate.FormatString = "{RunDateTime:D}"
        Else
            rptInfoPageHeaderDate.FormatString = "{RunDateTime:d}"
            rptInfoPageFooterDate.FormatString = "{RunDateTime:d}"
        End If
        ' The 9.5 print width set in InitializeComponent is wider than a portrait letter or A4
        ' page.
        Me.PageSettings.Orientation = DataDynamics.ActiveReports.Document.PageOrientation.Landscape
        ' Without a name the header keeps the text "Statistics" given in InitializeComponent.
        If Not EmptyString(sReportName) Then
            Me.lblrptHeader.Text = sReportName
        End If
    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        Dim oRpSub As rp_Sub_952_AutoMatch
        Dim oDs As DataDynamics.ActiveReports.DataSources.OleDBDataSource
        Dim sSQL As String
        Dim iPos As Integer

        ' The lines by type and client read Statistics with the Date_Run range of this report's
        ' own SQL; without that range (a special SQL) they are left out.
        Me.SubRptAutoMatch.Report = Nothing
        ' Only an OleDB source carries SQL text to parse; any other source leaves the subreport
        ' empty.
        If TypeOf DataSource Is DataDynamics.ActiveReports.DataSources.OleDBDataSource Then
            sSQL = CType(DataSource, DataDynamics.ActiveReports.DataSources.OleDBDataSource).SQL
            ' InStrRev takes the last match, and under the default binary compare the text must
            ' match case exactly.
            iPos = InStrRev(sSQL, "FROM [Statistics] WHERE Date_Run")
            If iPos > 0 Then
                ' Mid is 1-based, so the cut starts at "Date_Run". For "... WHERE Date_Run >= a
                ' AND Date_Run <= b AND InfoType = x" this leaves "Date_Run >= a AND Date_Run <= b
                ' AND InfoType = x".
                sSQL = Mid(sSQL, iPos + Len("FROM [Statistics] WHERE "))
                iPos = InStr(sSQL, " AND InfoType")
                ' Cutting before " AND InfoType" turns the example into "Date_Run >= a AND
                ' Date_Run <= b". Without that text the whole rest is kept.
                If iPos > 0 Then sSQL = Left(sSQL, iPos - 1)
                oRpSub = New rp_Sub_952_AutoMatch
                oDs = New DataDynamics.ActiveReports.DataSources.OleDBDataSource
                ' The subreport reads the same database as this report.
                oDs.ConnectionString = CType(DataSource, DataDynamics.ActiveReports.DataSources.OleDBDataSource).ConnectionString
                ' The copied range is combined with its own InfoType filter and the 'Open item'
                ' exclusion. Grouping gives one row per Type and ClientNo pair, in that order.
                oDs.SQL = "SELECT Type, ClientNo, SUM(NoOfPayments) AS TypeCount, SUM(Amount)/100 AS TypeAmount, SUM(Proposed) AS TypeProposed, SUM(Finally) AS TypeFinal " & _
                    "FROM [Statistics] WHERE " & sSQL & " AND Type <> 'Open item' AND InfoType = 'Auto' GROUP BY Type, ClientNo ORDER BY Type, ClientNo"
                oRpSub.DataSource = oDs
                ' The percentages are of the automatic payments, and of their proposed and final invoices.
                oRpSub.SetAutoCount(FieldAsNumber("AutoCount"))
                ' The invoice base adds proposed and final, e.g. 30 proposed and 50 final give 80.
                oRpSub.SetAutoCountInv(FieldAsNumber("AutoProposed") + FieldAsNumber("AutoFinal"))
                ' Assigned only after its data source and bases are set.
                Me.SubRptAutoMatch.Report = oRpSub
            End If
        End If
    End Sub

    ' A SUM over no rows gives NULL, which counts as 0.
    Private Function FieldAsNumber(ByVal sField As String) As Long
        If IsDBNull(Fields.Item(sField).Value) Or Fields.Item(sField).Value Is Nothing Then
            FieldAsNumber = 0
        Else
            ' CLng rounds a fraction to the nearest whole number, halves to even, so 2.5 gives 2.
            FieldAsNumber = CLng(Fields.Item(sField).Value)
        End If
    End Function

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
    ''' Only NoData sets this flag, and nothing here sets it back to False.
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
    ''' This runs once the document is complete, so every page exists before printing.
    ''' </summary>
    Private Sub rptPrint_ReportEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportEnd
        If bPrintReport Then
            ' An empty name or "Default" leaves the printer the document already has.
            If Not EmptyString(sPrinterName) And sPrinterName <> "Default" Then
                Me.Document.Printer.PrinterName = sPrinterName
            End If
            ' The first argument decides whether the print dialog is shown.
            Me.Document.Print(bAskForPrinter, False, False)
        End If
    End Sub

End Class
