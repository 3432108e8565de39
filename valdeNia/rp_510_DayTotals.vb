' Lays out and fills a daily totals report built on ActiveReports. A caller sets the write-only
' properties before the run. ReportStart then sets labels, date formats, margins and the special
' ERP fields, and FetchData fills the per-row client name and production date. DataInitialize adds
' an unbound BreakField, which FetchData fills from AccountNo or Client depending on the break
' level. If no rows arrive, NoData marks the report empty and cancels it; otherwise ReportEnd can
' send the finished document to a printer.
Option Compare Text
Option Strict Off
Option Explicit On

Imports DataDynamics.ActiveReports
Public Class rp_510_DayTotals
	Inherits DataDynamics.ActiveReports.ActiveReport

	''' <summary>
	''' sOldI_Account holds the last account looked up and sClientInfo holds its client name, and
	''' both keep their values from one FetchData call to the next.
	''' </summary>
	Private sOldI_Account As String
	Private sI_Account As String
	Private sClientInfo As String

	Private iBabelFile_ID As Integer
	Private iBatch_ID As Integer
	Private sBreakField As String
	Private iDetailLevel As Integer

	Private bShowBatchfooterTotals As Boolean
	Private bShowDATE_Production As Boolean
	Private bShowClientName As Boolean
	Private bShowI_Account As Boolean

	'Report specific variables
	Private sReportName As String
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
	''' BreakField has no column behind it, so it must be added here before any fetching, and
	''' FetchData assigns its value on each row.
	''' </summary>
	Private Sub rp_510_DayTotals_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DataInitialize
    Fields.Add("BreakField")
	End Sub

	''' <summary>
	''' bEmptyReport is set before cancelling so that a caller can read EmptyReport after the run
	''' and skip showing an empty document.
	''' </summary>
	Private Sub rp_510_DayTotals_NoData(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.NoData
		bEmptyReport = True
		Me.Cancel()
	End Sub
	Private Sub rp_510_DayTotals_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart

    iBabelFile_ID = -1
    iBatch_ID = -1
    bShowBatchfooterTotals = True
    sBreakField = ""
    bEmptyReport = False

    ' Each branch sets both flags, and only break level 0 hides the client name.
    Select Case iBreakLevel
      Case 0
        ' 0 - One page for every client
        bShowDATE_Production = True
        bShowClientName = False
      Case 5
        ' 5 - Specified break
        bShowDATE_Production = True
        bShowClientName = True
      Case 999
        ' 999 - One long list
        bShowDATE_Production = True
        bShowClientName = True
      Case Else
        bShowDATE_Production = True
        bShowClientName = True
    End Select

    ' Upper-case D selects the long date pattern and lower-case d the short one, for both the run
    ' date and the production date.
    If bUseLongDate Then
      rptInfoPageHeaderDate.FormatString = "{RunDateTime:D}"
      txtDATE_Production.OutputFormat = "D"
      rptInfoPageFooterDate.FormatString = "{RunDateTime:D}"
    Else
      rptInfoPageHeaderDate.FormatString = "{RunDateTime:d}"
      txtDATE_Production.OutputFormat = "d"
      rptInfoPageFooterDate.FormatString = "{RunDateTime:d}"
    End If

    Me.PageSettings.DefaultPaperSize = True
    Me.PageSettings.DefaultPaperSource = True

      Me.PageSettings.Margins.Bottom = 1
      Me.PageSettings.Margins.Left = 1
      Me.PageSettings.Margins.Right = 0.75
      Me.PageSettings.Margins.Top = 1
      Me.PageSettings.Orientation = DataDynamics.ActiveReports.Document.PageOrientation.Portrait

    ' A report name supplied by the caller replaces the default header text.
    If EmptyString(sReportName) Then
      Me.lblrptHeader.Text = LRS(40076)
    Else
      Me.lblrptHeader.Text = sReportName
    End If

    Me.rptInfoPageCounterGB.Visible = False
    Me.rptInfoPageCounterNO.Visible = True
    Me.rptInfoPageCounterNO.Left = 4.2

    Me.lblDate_Production.Text = LRS(40027)
    Me.lblClient.Text = LRS(40030)
    Me.lblI_Account.Text = LRS(40020)

    Me.lblIB.Text = LRS(40118)
    Me.lblImported.Text = LRS(40119)
    Me.lblTotalAfterImport.Text = LRS(40120)
    Me.lblProductionToday.Text = LRS(40121)
    Me.lblOCR.Text = LRS(40122)
    Me.lblMatched.Text = LRS(40123)
    Me.lblMatchedGL.Text = LRS(40124)
    Me.lblUB.Text = LRS(40125)
    Me.lblUnMatched.Text = LRS(40126)
    Me.lblDiff.Text = LRS(40127)

    ' For this Special value, the extra fields are bound by expression: the balance shows
    ' Matched_GL, and the deviation shows Matched_GL minus Unmatched_BB.
    If sSpecial = "GARDAVEX_OP" Then
      Me.lblUnmatchedERP.Text = "Saldo 99999994"
      Me.lblUnmatchedERP.Visible = True
      Me.txtUnmatchedERP.DataField = "= Matched_GL"
      Me.txtUnmatchedERP.Visible = True
      Me.lblDiffERP.Text = "Avvik: "
      Me.lblDiffERP.Visible = True
      Me.txtDiffERP.DataField = "= Matched_GL - Unmatched_BB"
      Me.txtDiffERP.Visible = True
      Me.Line4.Visible = True
      Me.Line5.Visible = True
    End If

	End Sub
	
	Private Sub rp_510_DayTotals_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles MyBase.FetchData

    ' Nothing is assigned once the data source reports EOF.
    If Not eArgs.EOF Then

      ' Set up Breakfield
      Select Case iBreakLevel
        ' Level 0 groups by AccountNo and level 5 by Client, while any other level except 999
        ' gives every row the same empty value.
        Case 0 ' 0 - One page for every client
          Fields.Item("BreakField").Value = Fields.Item("AccountNo").Value
        Case 5 ' 5 - Specified break
          Fields.Item("BreakField").Value = Fields.Item("Client").Value
        Case 999 ' 999 - One long list
        Case Else
          Fields.Item("BreakField").Value = ""
      End Select

      ' A null AccountNo becomes an empty string, which the next test treats as no change, so the
      ' row keeps the previous client name.
      If Not IsDBNull((Fields.Item("AccountNo").Value)) Then
        sI_Account = Fields.Item("AccountNo").Value
      Else
        sI_Account = ""
      End If
      ' The lookup runs only when the account changes, so rows with accounts A, A, B call
      ' FindClientName twice, once for A and once for B.
      If sI_Account <> sOldI_Account And Not EmptyString(sI_Account) Then
        sClientInfo = FindClientName((sI_Account), False)
        sOldI_Account = sI_Account
      End If
      Me.txtClientName.Value = sClientInfo

      ' The production date is read as eight-character yyyyMMdd text: characters 1-4 give the
      ' year, 5-6 the month and 7-8 the day, and DateSerial builds the date from them.
      Dim sDate As String = Fields.Item("DATE_Production").Value

      Me.txtDATE_Production.Value = DateSerial(Left(sDate, 4), Mid(sDate, 5, 2), Right(sDate, 2))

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
  ''' <summary>
  ''' These setters must run before the report starts, because ReportStart and FetchData read the
  ''' stored values.
  ''' </summary>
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
  ''' This stays False unless NoData fired during the run.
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

  Private Sub rptPrint_ReportEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportEnd
    ' 07.04.2014 - Print report
    If bPrintReport Then
      ' A blank name or the literal "Default" keeps the document's current printer.
      If Not EmptyString(sPrinterName) And sPrinterName <> "Default" Then
        Me.Document.Printer.PrinterName = sPrinterName
      End If
      ' The first argument shows the print dialog when AskForPrinter was set, and the other two
      ' turn off the status dialog and the separate printing thread.
      Me.Document.Print(bAskForPrinter, False, False)
    End If

  End Sub

End Class
