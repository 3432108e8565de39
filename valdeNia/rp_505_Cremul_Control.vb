' Produces a paginated listing of payment rows with their matched, unmatched and booked amounts,
' highlighting each row where booked minus matched minus unmatched is not zero. The caller sets
' the write-only properties first, above all BreakLevel, UseLongDate, ReportName and the print
' options. ReportStart turns the break level into visibility flags and localized labels. FetchData
' then fills the computed BreakField, the client name and the production date for each record, and
' Detail_Format computes each row's difference and adds it to a running total. The file footer
' sets EmptyReport from that total, and ReportEnd can send the finished document to a printer.
Option Compare Text
Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document

Public Class rp_505_Cremul_Control
    Inherits DataDynamics.ActiveReports.ActiveReport
    Dim iCompany_ID, iBabelfile_ID, iBatch_ID, iPayment_ID, iInvoice_ID As Integer
    ''' <summary>
    ''' Last account number that was looked up, so FindClientName runs only when the account changes
    ''' between consecutive records; ReportStart resets it to "".
    ''' </summary>
    Dim sOldI_Account As String
    Dim sI_Account As String
    ''' <summary>
    ''' Client name shown on each row; it holds the localized not-found text until the first
    ''' successful lookup, and rows with an empty account reuse whatever name came before.
    ''' </summary>
    Dim sClientInfo As String
    Dim sClientName As String
    Dim nCalculatedMacthedAmount, nCalculatedUnMacthedAmount As Double
    Dim nACalculatedMacthedAmount, nACalculatedUnMacthedAmount As Double
    Dim nInvoiceCounter As Double
    Dim sBreakField As String
    Dim nTotalAmount As Double
    Dim bBreak As Boolean
    Dim sOrderBy As String

    Dim bShowBatchfooterTotals As Boolean
    Dim bShowDATE_Production As Boolean
    Dim bShowClientName As Boolean
    Dim bShowI_Account As Boolean

    Dim sReportName As String
    Dim sSpecial As String
    Dim iBreakLevel As Integer
    Dim bUseLongDate As Boolean
    Dim sReportNumber As String
    Dim bReportFromDatabase As Boolean
    Dim bEmptyReport As Boolean
    Dim bIncludeOCR As Boolean
    Dim bSQLServer As Boolean = False
    Dim bPrintReport As Boolean
    Dim sPrinterName As String
    Dim bAskForPrinter As Boolean

    Private Sub rp_505_Cremul_Unmatched_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DataInitialize
        ' Registers the computed field that FetchData fills for every record from the current
        ' break level.
        Me.Fields.Add("BreakField")
    End Sub
    Private Sub rp_505_Cremul_Unmatched_NoData(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.NoData
        ' Flags the run as empty before cancelling, so callers reading EmptyReport after Run can
        ' tell that no rows existed.
        bEmptyReport = True
        Me.Cancel()
    End Sub
    Private Sub rp_505_Cremul_Unmatched_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart

        ' Batch footer totals default to shown; only break level 0 turns them off below.
        bShowBatchfooterTotals = True
        ' Levels 1 to 4 and 999 show both client name and account, level 5 shows the client name
        ' only, and level 0 or any unlisted value shows neither.
        Select Case iBreakLevel
            Case 0 ' Ingen break
                bShowBatchfooterTotals = False
                bShowDATE_Production = True
                bShowClientName = False
                bShowI_Account = False
            Case 1 ' Pr klient
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
            Case 2 ' Pr Batch
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
            Case 3 ' Pr Betaling
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
            Case 4 ' Pr Client no
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
            Case 5 ' Pr Importformat
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = False
            Case 999 ' Prosjekt
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
            Case Else
                bShowDATE_Production = True
                bShowClientName = False
                bShowI_Account = False
        End Select

        ' Global change;
        If bUseLongDate Then
            ' "D" gives the culture's long date pattern and "d" the short one, applied alike to
            ' both page dates and the production date column.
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

        ' With no name supplied, the header falls back to a localized default title.
        If EmptyString(sReportName) Then
            Me.lblrptHeader.Text = LRS(40033)
        Else
            Me.lblrptHeader.Text = sReportName
        End If

        Me.rptInfoPageCounterGB.Visible = False
        Me.rptInfoPageCounterNO.Visible = True
        Me.rptInfoPageCounterNO.Left = 4

        'Alle labels:
        lblDate_Production.Text = LRS(40027)
        lblClient.Text = LRS(40030)
        lblI_Account.Text = LRS(40020)
        lblName.Text = LRS(60067) ' Name/
        lblRef.Text = LRS(40022) ' Ref.
        lblMatched.Text = LRS(60088) ' Matched
        lblUnMatched.Text = LRS(40029) ' unmatched
        lblAccount.Text = LRS(60089) ' Booked
        lblDiff.Text = LRS(40032) ' Diff.

        lblBatchfooterAmount.Text = LRS(40104)
        lblBatchfooterNoofPayments.Text = LRS(40105)

        lblTotalAmount.Text = LRS(40104)

        ' Per-run state is reset here because FetchData compares against these values from the
        ' very first record.
        sOldI_Account = ""
        sClientInfo = LRS(40107) 'Ikke funnet
        sBreakField = ""
        bBreak = True

        ' The running total starts at zero, since Detail_Format adds each row's difference to this
        ' control.
        txtTotalAmount.Value = 0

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

    End Sub
    Private Sub rp_505_Cremul_Unmatched_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles MyBase.FetchData

        ' FetchData also fires at end of data, when the bound fields hold no current record, so
        ' all per-record work is guarded.
        If Not eArgs.EOF Then
            ' Finn verdi for ditt breakfelt, og legg det inn i feltet BreakField

            Select Case iBreakLevel
                Case 0 ' Ingen break
                    Me.Fields.Item("BreakField").Value = ""
                Case 1 ' Pr klient
                    ' Joining account and payment date starts a new group whenever either of the
                    ' two changes.
                    Me.Fields.Item("BreakField").Value = Me.Fields("I_Account").Value & Me.Fields("DATE_Payment").Value
                Case 2 ' Pr Batch
                    ' Str puts a leading space before positive numbers, which Trim$ strips, so
                    ' BabelFile_ID 3 and Batch_ID 12 give the key "3-12".
                    Me.Fields.Item("BreakField").Value = Trim$(Str(Me.Fields("BabelFile_ID").Value)) & "-" & Trim$(Str(Me.Fields("Batch_ID").Value))
                Case 3 ' Pr Betaling
                    Me.Fields.Item("BreakField").Value = Trim$(Str(Me.Fields("BabelFile_ID").Value)) & "-" & Trim$(Str(Me.Fields("Batch_ID").Value)) & "-" & Trim$(Str(Me.Fields("Payment_ID").Value))
                Case 4 ' Pr Client no
                    Me.Fields.Item("BreakField").Value = Me.Fields("I_Account").Value
                Case 5 ' Pr Importformat
                    Me.Fields.Item("BreakField").Value = Me.Fields("Client").Value
                ' This level assigns nothing to BreakField in this handler.
                Case 999 ' Prosjekt

                Case Else ' Ingen break
                    Me.Fields.Item("BreakField").Value = ""
            End Select

            ' A null account becomes "", which the check below treats as nothing to look up.
            If Not IsDBNull(Me.Fields.Item("I_Account").Value) Then
                sI_Account = Me.Fields.Item("I_Account").Value
            Else
                sI_Account = ""
            End If
            ' Under Option Compare Text this comparison ignores case, so accounts differing only
            ' in letter case reuse the cached name.
            If sI_Account <> sOldI_Account And Not EmptyString(sI_Account) Then
                sClientInfo = FindClientName(sI_Account, False)
                sOldI_Account = sI_Account
            End If
            txtClientName.Value = sClientInfo

            Dim sDate As String
            ' The production date is read as a yyyymmdd string: the first four characters give the
            ' year, characters five and six the month, and the last two the day; any other shape
            ' makes CInt or DateSerial fail.
            sDate = Me.Fields.Item("DATE_Production").Value
            txtDATE_Production.Value = DateSerial(CInt(Left(sDate, 4)), CInt(Mid(sDate, 5, 2)), CInt(Right(sDate, 2)))

        End If

    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' Null amounts are forced to zero so the subtraction below always has numbers.
        If IsDBNull(Me.txtMatched.Value) Then
            Me.txtMatched.Value = 0
        End If
        If IsDBNull(Me.txtUnMatched.Value) Then
            Me.txtUnMatched.Value = 0
        End If
        ' For example, booked 1000, matched 600 and unmatched 300 give a difference of 100, which
        ' is added to the total, and the row is printed bold.
        Me.txtDiff.Value = Me.txtAccount.Value - Me.txtMatched.Value - Me.txtUnMatched.Value
        ' Only rows whose difference is not zero according to IsEqualAmount contribute to the
        ' total.
        If Not IsEqualAmount(txtDiff.Value, 0) Then
            Me.txtTotalAmount.Value = Me.txtTotalAmount.Value + Me.txtDiff.Value

            ' The same controls render every row, so both branches must set the font; otherwise
            ' bold from one row would carry over to the following rows.
            Me.txtName.Font = New Font("Arial", 8, FontStyle.Bold)
            Me.txtRef.Font = New Font("Arial", 8, FontStyle.Bold)
            Me.txtMatched.Font = New Font("Arial", 8, FontStyle.Bold)
            Me.txtUnMatched.Font = New Font("Arial", 8, FontStyle.Bold)
            Me.txtAccount.Font = New Font("Arial", 8, FontStyle.Bold)
            Me.txtDiff.Font = New Font("Arial", 8, FontStyle.Bold)
        Else
            Me.txtName.Font = New Font("Arial", 8, FontStyle.Regular)
            Me.txtRef.Font = New Font("Arial", 8, FontStyle.Regular)
            Me.txtMatched.Font = New Font("Arial", 8, FontStyle.Regular)
            Me.txtUnMatched.Font = New Font("Arial", 8, FontStyle.Regular)
            Me.txtAccount.Font = New Font("Arial", 8, FontStyle.Regular)
            Me.txtDiff.Font = New Font("Arial", 8, FontStyle.Regular)
        End If
    End Sub

    Private Sub grBabelFileFooter_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles grBabelFileFooter.BeforePrint
        ' The value is checked for Nothing first, so IsEqualAmount below is never handed a missing
        ' value.
        If txtTotalAmount.Value Is Nothing Then
            bEmptyReport = True
            Exit Sub
        End If
        ' A run whose rows all balance also counts as empty, so EmptyReport means no differences
        ' were found, not only that there were no rows.
        If IsEqualAmount(Me.txtTotalAmount.Value, 0) Then
            bEmptyReport = True
        Else
            bEmptyReport = False
        End If
    End Sub

    ''' <summary>
    ''' These setters only store values; ReportStart and FetchData read them, so they must be set
    ''' before the report runs.
    ''' </summary>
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
    ''' Meaningful only after the run, once NoData or the file footer has set the flag.
    ''' </summary>
    Public ReadOnly Property EmptyReport() As Boolean
        Get
            Return bEmptyReport
        End Get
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
        If bPrintReport Then
            ' check for special printername
            If Not EmptyString(sPrinterName) And sPrinterName <> "Default" Then
                Me.Document.Printer.PrinterName = sPrinterName
            End If
            ' The first argument decides whether a print dialog is shown, letting the user choose
            ' the printer.
            Me.Document.Print(bAskForPrinter, False, False)
        End If

    End Sub

End Class
