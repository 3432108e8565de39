' Builds an ActiveReports listing of CONTRL status records, marking each fetched row as OK or as
' an error and keeping a running error count. The caller sets the write-only properties before the
' report runs, because the event handlers read them. ReportStart uses BreakLevel and UseLongDate
' to choose which fields are visible and which date formats apply, and it resets the error counter
' to zero. For each record, FetchData builds a BreakField string from the same BreakLevel, turns
' the eight-character production date into a Date, and fills in the status text. NoData sets the
' EmptyReport flag and cancels the run, and ReportEnd can send the finished document to a printer.
Option Compare Text
Option Strict Off
Option Explicit On

Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document

Public Class rp_012_CONTRL

    Private sOldI_Account, sI_Account, sClientInfo As String
    Private iBabelFile_ID, iBatch_ID As Integer
    Private sBreakField As String
    Private iDetailLevel As Integer
    ''' <summary>
    ''' ReportStart sets these flags from iBreakLevel, and each flag that ends up False hides its
    ''' matching control or section.
    ''' </summary>
    Private bShowBatchfooterTotals, bShowDATE_Production, bShowClientName, bShowI_Account As Boolean
    Private sReportName, sSpecial As String
    Private bSQLServer As Boolean = False
    Private iBreakLevel As Integer
    Private bUseLongDate As Boolean
    Private sReportNumber As String
    Private bReportFromDatabase As Boolean
    ''' <summary>
    ''' Starts as False and is set only by NoData, so after a run a caller can read EmptyReport to
    ''' tell whether the data source returned any rows.
    ''' </summary>
    Private bEmptyReport As Boolean
    Private bPrintReport As Boolean
    Private sPrinterName As String
    Private bAskForPrinter As Boolean

    ''' <summary>
    ''' Registers these field names so that FetchData can address them through Me.Fields, since
    ''' BreakField does not come from the data and is filled in for each row.
    ''' </summary>
    Private Sub rp_012_CONTRL_DataInitialize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DataInitialize
        Me.Fields.Add("BreakField")
        Me.Fields.Add("DATE_Production")

    End Sub

    ''' <summary>
    ''' When the data source has no rows, the report is cancelled instead of rendering an empty
    ''' page, and the flag lets the caller detect this case.
    ''' </summary>
    Private Sub rp_012_CONTRL_NoData(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.NoData
        bEmptyReport = True
        Me.Cancel()
    End Sub

    Private Sub rp_012_CONTRL_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart

        iBabelFile_ID = -1
        iBatch_ID = -1
        ' Batch footer totals stay on at every break level except 0, which turns the flag off in
        ' the Select below.
        bShowBatchfooterTotals = True
        sBreakField = ""

        'Check which fields to show on the Detailfooter-section
        Select Case iBreakLevel
            Case 0 ' No breaks used, vise everything on Detailfooter
                bShowBatchfooterTotals = False
                bShowDATE_Production = True
                bShowClientName = False
                bShowI_Account = False
            Case 1 'Break on I_Account
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
            Case 2 'Break on Babelfiles
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
            Case 3 'Break on Batch
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
            ' Levels 1 to 4 show the same three fields and differ only in how FetchData composes
            ' BreakField.
            Case 4 'Break on I_Account
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = True
            Case 5 'Break on Client
                bShowDATE_Production = True
                bShowClientName = True
                bShowI_Account = False
            ' Any value outside 0 to 5, negative ones included, shows only the production date.
            Case Else
                bShowDATE_Production = True
                bShowClientName = False
                bShowI_Account = False

        End Select

        ' "D" and "d" are the .NET long and short date patterns, and the same choice is applied to
        ' both page dates and both date text boxes so that they match.
        If bUseLongDate Then
            rptInfoPageHeaderDate.FormatString = "{RunDateTime:D}"
            txtDATE_Production.OutputFormat = "D"
            txtStatus.OutputFormat = "D"
            rptInfoPageFooterDate.FormatString = "{RunDateTime:D}"
        Else
            rptInfoPageHeaderDate.FormatString = "{RunDateTime:d}"
            txtDATE_Production.OutputFormat = "d"
            txtStatus.OutputFormat = "d"
            rptInfoPageFooterDate.FormatString = "{RunDateTime:d}"
        End If

        Me.PageSettings.DefaultPaperSize = True
        Me.PageSettings.DefaultPaperSource = True
        Me.PageSettings.Margins.Bottom = 1
        Me.PageSettings.Margins.Left = 1
        Me.PageSettings.Margins.Right = 0.75
        Me.PageSettings.Margins.Top = 1
        Me.PageSettings.Orientation = PageOrientation.Portrait

        ' With no ReportName set, the header falls back to the fixed title.
        If EmptyString(sReportName) Then
            lblrptHeader.Text = "CONTRL"
        Else
            lblrptHeader.Text = sReportName
        End If

        ' Set status bar
        rptInfoPageCounterGB.Visible = False
        rptInfoPageCounterNO.Visible = True
        rptInfoPageCounterNO.Left = 4.2

        ' Translate labels:
        lblDate_Production.Text = LRS(40027, Nothing, Nothing, Nothing)
        lblClient.Text = LRS(40030, Nothing, Nothing, Nothing)
        lblI_Account.Text = LRS(40020, Nothing, Nothing, Nothing)
        lblSender.Text = LRS(40100, Nothing, Nothing, Nothing) & ":"
        lblReceiver.Text = LRS(48011, Nothing, Nothing, Nothing)
        lblFileID.Text = LRS(40099, Nothing, Nothing, Nothing) & ":"
        lblNoOfErrors.Text = LRS(40111, Nothing, Nothing, Nothing)

        ' Remove breakfields if activated by runtime
        If Not bShowBatchfooterTotals Then
            ' Controls are only hidden here and never shown again, so the visible layout depends
            ' solely on the flags chosen earlier in this handler.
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
        ' Resets the running error count that FetchData raises once for each failing row, so that
        ' each run counts from zero.
        txtNoOfErrors.Text = "0"

    End Sub
    ''' <summary>
    ''' Runs once per record, and at end of data it leaves every field and control untouched.
    ''' </summary>
    Private Sub rp_012_CONTRL_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles MyBase.FetchData
        Dim s As String

        If Not eArgs.EOF Then
            'Define string for Sorting/breaks in the Detailfooter-section
            Select Case iBreakLevel
                Case 0 ' No breaks
                    Me.Fields("BreakField").Value = ""
                Case 1 'Break on I_Account
                    ' Rows fall into the same break only when both the account and the payment
                    ' date match, because the two values are joined with no separator.
                    Me.Fields("BreakField").Value = Me.Fields("I_Account").Value & Me.Fields("DATE_Payment").Value
                Case 2 ' Break on Babelfile
                    ' Str puts a leading space before positive numbers, which Trim$ removes, so
                    ' BabelFile_ID 12 and Batch_ID 3 give "12-3".
                    Me.Fields("BreakField").Value = Trim$(Str(Me.Fields("BabelFile_ID").Value)) & "-" & _
                        Trim$(Str(Me.Fields("Batch_ID").Value))
                Case 3 ' Break on Batch
                    Me.Fields("BreakField").Value = Trim$(Str(Me.Fields("BabelFile_ID").Value)) & "-" & _
                        Trim$(Str(Me.Fields("Batch_ID").Value)) & "-" & Trim$(Str(Me.Fields("Payment_ID").Value))
                Case 4 ' Break on Account
                    Me.Fields("BreakField").Value = Me.Fields("I_Account").Value
                Case 5 ' Break on Client
                    Me.Fields("BreakField").Value = Me.Fields("Client").Value
                Case Else
                    Me.Fields("BreakField").Value = ""
            End Select

            ' Expects an eight-character year-month-day string: the year comes from the first four
            ' characters, the month from characters 5 and 6, and the day from the last two. An
            ' empty value leaves the text box as it was.
            s = CStr(Me.Fields("DATE_Production").Value)
            If Not EmptyString(s) Then
                txtDATE_Production.Value = DateSerial(CInt(Left$(s, 4)), CInt(Mid$(s, 5, 2)), CInt(Right$(s, 2)))
            End If

            'Check on status
            If Me.Fields("BabelStatusCode").Value <> "7" And Not (Me.Fields("BabelStatusCode").Value = "01" Or Me.Fields("BabelStatusCode").Value = "02") Then

                ' Status text is chosen in priority order: the XText detail first, then
                ' StatusText, and otherwise the bare code.
                If IsDBNull(Me.Fields("XText").Value) Then
                    txtStatus.Text = "CONTRL FEIL, Statuskode : " & Me.Fields("BabelStatusCode").Value
                ElseIf EmptyString(Me.Fields("XText").Value) Then
                    If EmptyString(Me.Fields("StatusText").Value) Then
                        txtStatus.Text = "CONTRL FEIL, Statuskode : " & Me.Fields("BabelStatusCode").Value
                    Else
                        txtStatus.Text = "CONTRL FEIL, Statuskode : " & Me.Fields("BabelStatusCode").Value & " - " & Me.Fields("StatusText").Value
                    End If

                Else
                    txtStatus.Text = "CONTRL FEIL, Statuskode : " & Me.Fields("BabelStatusCode").Value & " - " & Me.Fields("XText").Value
                End If
                ' Val reads the current count, so "0" followed by two failing rows gives "2".
                ' txtErrorMark then records 1 for an error row and 0 for an OK row.
                txtNoOfErrors.Text = CStr(Val(txtNoOfErrors.Text) + 1)
                txtErrorMark.Text = "1"

            ElseIf Me.Fields("BatchStatusCode").Value <> "7" And Not (Me.Fields("BatchStatusCode").Value = "01" Or Me.Fields("BatchStatusCode").Value = "02") Then

                ' Reached only when the file-level code is OK, so a row is counted at most once
                ' even when both codes fail.
                If EmptyString(Me.Fields("XText").Value) Then
                    If EmptyString(Me.Fields("StatusText").Value) Then
                        txtStatus.Text = "CONTRL FEIL, Statuskode : " & Me.Fields("BatchStatusCode").Value
                    Else
                        txtStatus.Text = "CONTRL FEIL, Statuskode : " & Me.Fields("BatchStatusCode").Value & " - " & Me.Fields("StatusText").Value
                    End If

                Else
                    txtStatus.Text = "CONTRL FEIL, Statuskode : " & Me.Fields("BatchStatusCode").Value & " - " & Me.Fields("XText").Value
                End If
                txtNoOfErrors.Text = CStr(Val(txtNoOfErrors.Text) + 1)
                txtErrorMark.Text = "1"

            Else
                ' Rows that pass both checks get the fixed OK text and do not change the error
                ' count.
                txtStatus.Text = "CONTRL OK"
                txtErrorMark.Text = "0"
            End If
        End If

    End Sub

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
    ''' <summary>
    ''' Read by both ReportStart and FetchData, so it must be set before the report runs, and the
    ''' two Select blocks must be kept in step when levels are added.
    ''' </summary>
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
    ''' This is the only readable property, and it is True only after NoData has fired during a run.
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
        Set(ByVal value As String)
            sPrinterName = value
        End Set
    End Property
    Public WriteOnly Property AskForPrinter() As Boolean
        Set(ByVal value As Boolean)
            bAskForPrinter = value
        End Set
    End Property

    ''' <summary>
    ''' Printing happens only after the whole document has been generated, and only when PrintReport
    ''' was set to True.
    ''' </summary>
    Private Sub rptPrint_ReportEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportEnd
        If bPrintReport Then
            ' An empty name or the literal "Default" leaves the document's current printer
            ' selection unchanged.
            If Not EmptyString(sPrinterName) And sPrinterName <> "Default" Then
                Me.Document.Printer.PrinterName = sPrinterName
            End If
            ' The first argument decides whether a print dialog is shown, which lets the user pick
            ' a printer when AskForPrinter is True.
            Me.Document.Print(bAskForPrinter, False, False)
        End If
    End Sub

End Class
