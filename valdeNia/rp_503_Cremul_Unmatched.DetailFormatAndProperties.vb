' Fills the free-text subreports of an ActiveReports report for each detail row and payment group
' header, adds up matched and unmatched amounts, and prints the finished report when asked. Each
' Format handler builds a new rp_Sub_Freetext and feeds it in one of two ways. When
' bReportFromDatabase is true, it runs an OLE DB query on the Freetext table using the current
' company, file, batch, payment and invoice IDs. Otherwise it takes text from the in-memory
' oInvoice and oPayment objects. The write-only properties fill the class fields these handlers
' read, so they must be set before the report runs. Option Compare Text makes string comparisons
' here, such as sPrinterName <> "Default", ignore case.
Option Compare Text
Imports System.Drawing.Printing
Partial Public Class rp_503_Cremul_Unmatched
    Inherits DataDynamics.ActiveReports.ActiveReport

    ''' <summary>
    ''' Runs before each detail row is laid out. Fields(...) gives that row's values. A new
    ''' subreport and data source are built on every call and then assigned to the one
    ''' SubRptVoucherFreetext control.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As System.Object, ByVal eArgs As System.EventArgs) Handles Detail.Format
        ' ---------------------------------------------------------
        ' Different rotuines/actions for Unmatched/Matched postings 
        ' ---------------------------------------------------------
        Dim oMyField As DataDynamics.ActiveReports.Field
        Dim oDataSource As DataDynamics.ActiveReports.DataSources.OleDBDataSource
        Dim oSubReport As DataDynamics.ActiveReports.ActiveReport
        Dim oFreetextSub As rp_Sub_Freetext
        Dim sSQL As String
        Dim sOldSQL As String
        Dim i As Integer
        Dim iFreetextCounter As Long
        Dim sFreeText As String
        Dim sOldFreetext As String
        Dim sLabel As String

        oFreetextSub = New rp_Sub_Freetext
        oDataSource = New DataDynamics.ActiveReports.DataSources.OleDBDataSource
        If bLog Then
            oBabelLog.Heading = "PelnoVik info: "
            oBabelLog.AddLogEvent("Report_503:  Start of Detail.Format. Logcounter = " & nLogCounter.ToString, TraceEventType.Verbose)
        End If

        ' Added 10.08.2010:
        ' Suppress field if whitespaces
        oMyField = Fields("Unique_ID")
        ' When Unique_ID holds non-blank text, txtUniqueID is moved to the section's top-left
        ' corner at point (0,0).
        If Not EmptyString(oMyField.Value) Then
            Dim p As PointF
            p.X = 0
            p.Y = 0
            Me.txtUniqueID.Location = p
        End If

        ' The label goes into the query as a constant column, so every free-text row returned
        ' carries the same label.
        sLabel = LRS(40114)
        sFreeText = String.Empty

        If bReportFromDatabase Then
            ' Reusing the main report's connection string makes the subreport query the same
            ' database.
            oDataSource.ConnectionString = CType(Me.DataSource, DataDynamics.ActiveReports.DataSources.OleDBDataSource).ConnectionString
            ' Single quotes in the label are doubled so it can sit inside a SQL string literal,
            ' e.g. it's becomes 'it''s'. The IDs pass through Str and then Trim$ because Str puts
            ' a leading space before non-negative numbers: Str(12) is " 12".
            sSQL = "SELECT XText AS [Freetext], '" & Replace(sLabel, "'", "''") & "' AS Label FROM [Freetext] WHERE Company_ID = " & Trim$(Str(iCompany_ID))
            sSQL = sSQL & " AND BabelFile_ID = " & Trim$(Str(iBabelfile_ID))
            sSQL = sSQL & " AND Batch_ID = " & Trim$(Str(iBatch_ID))
            sSQL = sSQL & " AND Payment_ID = " & Trim$(Str(iPayment_ID))
            sSQL = sSQL & " AND Invoice_ID = " & Trim$(Str(iInvoice_ID))
            ' Only qualifier 1 or 4 rows for this one invoice are returned, in Freetext_ID order.
            sSQL = sSQL & " AND (Qualifier = 1 or Qualifier = 4) ORDER BY Freetext_ID ASC"

            If bLog Then
                oBabelLog.Heading = "PelnoVik info: "
                oBabelLog.AddLogEvent("Report_503:  Before running subReportFreetext (report from database). Logcounter = " & nLogCounter.ToString, TraceEventType.Verbose)
            End If
            oDataSource.SQL = sSQL
            oFreetextSub.DataSource = oDataSource
            ' Assigning Report is what makes the control render this row's subreport.
            SubRptVoucherFreetext.Report = oFreetextSub
            If bLog Then
                oBabelLog.Heading = "PelnoVik info: "
                oBabelLog.AddLogEvent("Report_503:  After running subReportFreetext (report from database). Logcounter = " & nLogCounter.ToString, TraceEventType.Verbose)
            End If

            ' When bValid is false, the subreport text is drawn in grey.
            If Not bValid Then
                oFreetextSub.SetColorToGrey(True)
            End If
        Else
            ' In the collection path, text is shown only if the invoice has free texts and
            ' MATCH_Original is true. Otherwise the control is hidden. VB's And evaluates both
            ' operands, so oInvoice.Freetexts is read in every case.
            If oInvoice.Freetexts.Count > 0 And oInvoice.MATCH_Original Then
                ' Vouchernumers for matched items (in same voucher) are concatenated
                ' If any, they are in the SubRptVoucherFreetext on the freetextheader
                sFreeText = ""
                ' Joins qualifier 1 texts, putting a CRLF after each one. Texts "A" and "B" give
                ' "A" CRLF "B" CRLF, and iFreetextCounter becomes 2.
                For Each oFreeText In oInvoice.Freetexts
                    If oFreeText.Qualifier = 1 Then '  Text on item
                        sFreeText = sFreeText & oFreeText.Text & vbCrLf
                        iFreetextCounter = iFreetextCounter + 1
                    End If
                Next oFreeText
                ' Then remove last CRLF:
                If sFreeText.Length > 1 Then
                    ' Cuts the final CRLF, so "A" CRLF "B" CRLF becomes "A" CRLF "B". Any
                    ' non-empty result ends in CRLF, so it is at least two characters long.
                    sFreeText = Left$(sFreeText, Len(sFreeText) - 2)
                End If

                If sFreeText.Length > 0 Then
                    ' bFirstVoucherFreetext is a class-level flag. Only the first row that has
                    ' voucher text gets the heading label. Later rows get an empty label, so the
                    ' heading is not repeated.
                    If bFirstVoucherFreetext Then
                        oFreetextSub.Label = LRS(40010)  ' Tekst på bilag
                        bFirstVoucherFreetext = False
                    Else
                        ' 05.04.2019 - added this test
                        oFreetextSub.Label = String.Empty
                    End If
                    oFreetextSub.Text = sFreeText
                    oFreetextSub.ReportFromDatabase = False
                    If Not bValid Then
                        oFreetextSub.SetColorToGrey(True)
                    End If
                    If bLog Then
                        oBabelLog.Heading = "PelnoVik info: "
                        oBabelLog.AddLogEvent("Report_503:  Before running subReportFreetext (report on collections). Logcounter = " & nLogCounter.ToString, TraceEventType.Verbose)
                    End If
                    ' The subreport still gets a data source on the report's connection. Its
                    ' content here is set through Label and Text rather than through a Freetext
                    ' query.
                    oDataSource.ConnectionString = CType(Me.DataSource, DataDynamics.ActiveReports.DataSources.OleDBDataSource).ConnectionString
                    oDataSource.SQL = "SELECT * FROM Company"
                    oFreetextSub.DataSource = oDataSource
                    ' Visible is set to true again because an earlier row may have hidden this
                    ' shared control.
                    Me.SubRptVoucherFreetext.Visible = True
                    SubRptVoucherFreetext.Report = oFreetextSub
                    If bLog Then
                        oBabelLog.Heading = "PelnoVik info: "
                        oBabelLog.AddLogEvent("Report_503:  Before running subReportFreetext (report on collections). Logcounter = " & nLogCounter.ToString, TraceEventType.Verbose)
                    End If
                Else
                    'nothing to display
                    Me.SubRptVoucherFreetext.Visible = False
                End If
            Else
                'nothing to display
                Me.SubRptVoucherFreetext.Visible = False
            End If
        End If

        ' Only Final rows add to the running totals. Each adds txtInvoiceAmount to the total
        ' payment and to the matched or unmatched amount. A final matched row of 100 followed by a
        ' final unmatched row of 40 gives matched 100, unmatched 40 and total 140. Non-final rows
        ' change nothing, and the + 0 lines leave their values as they were.
        If Fields("Matched").Value = True And Fields("Final").Value = True Then
            txtUnmatchedAmount.Value = txtUnmatchedAmount.Value + 0
            txtMatchedAmount.Value = txtMatchedAmount.Value + txtInvoiceAmount.Value
            txtTotalPayment.Value = txtTotalPayment.Value + txtInvoiceAmount.Value

        ElseIf Fields("Final").Value = True Then ' unmatched and final
            txtUnmatchedAmount.Value = txtUnmatchedAmount.Value + txtInvoiceAmount.Value
            txtMatchedAmount.Value = txtMatchedAmount.Value + 0
            txtTotalPayment.Value = txtTotalPayment.Value + txtInvoiceAmount.Value
        End If
        If bLog Then
            oBabelLog.Heading = "PelnoVik info: "
            oBabelLog.AddLogEvent("Report_503:  End of Detial.Format. Logcounter = " & nLogCounter.ToString, TraceEventType.Verbose)
        End If
    End Sub
    ''' <summary>
    ''' Runs for each free-text group header. It fills SubRptStatementText with the payment-level
    ''' statement text, which is qualifier 2. In the query path, rows are ordered by invoice and
    ''' then by free-text ID.
    ''' </summary>
    Private Sub grFreetextHeader_Format(ByVal sender As System.Object, ByVal eArgs As System.EventArgs) Handles grFreetextHeader.Format
        Dim oDataSource As DataDynamics.ActiveReports.DataSources.OleDBDataSource
        Dim oSubReport As DataDynamics.ActiveReports.ActiveReport
        Dim oFreetextSub As rp_Sub_Freetext
        Dim sSQL As String
        Dim sFreeText As String
        Dim sLabel As String

        oFreetextSub = New rp_Sub_Freetext
        oDataSource = New DataDynamics.ActiveReports.DataSources.OleDBDataSource
        sFreeText = String.Empty
        If bReportFromDatabase Then
            sLabel = LRS(40054)

            oDataSource.ConnectionString = CType(Me.DataSource, DataDynamics.ActiveReports.DataSources.OleDBDataSource).ConnectionString
            sSQL = "SELECT XText AS [Freetext], '" & Replace(sLabel, "'", "''") & "' AS Label FROM [Freetext] WHERE Company_ID = " & Trim$(Str(iCompany_ID))
            sSQL = sSQL & " AND BabelFile_ID = " & Trim$(Str(iBabelfile_ID))
            sSQL = sSQL & " AND Batch_ID = " & Trim$(Str(iBatch_ID))
            sSQL = sSQL & " AND Payment_ID = " & Trim$(Str(iPayment_ID))
            ' The blank-text filter differs by engine. SQL Server uses Len(LTrim(XText)) <> 0, and
            ' since Len there ignores trailing spaces, text made only of spaces counts as zero
            ' length. The other provider compares Trim(XText) with ''. Both leave out rows with
            ' only spaces.
            If bSQLServer Then
                sSQL = sSQL & " AND Qualifier = 2 AND Len(LTrim(XText)) <> 0 ORDER BY Invoice_ID ASC, Freetext_ID ASC"
            Else
                sSQL = sSQL & " AND Qualifier = 2 AND Trim(XText) <> '' ORDER BY Invoice_ID ASC, Freetext_ID ASC"
            End If

            If bLog Then
                oBabelLog.Heading = "PelnoVik info: "
                oBabelLog.AddLogEvent("Report_503:  Before running subReportFreetext - text on statement (report on database). Logcounter = " & nLogCounter.ToString, TraceEventType.Verbose)
            End If

            oDataSource.SQL = sSQL
            oFreetextSub.DataSource = oDataSource
            Me.SubRptStatementText.Report = oFreetextSub

            If bLog Then
                oBabelLog.Heading = "PelnoVik info: "
                oBabelLog.AddLogEvent("Report_503:  After running subReportFreetext - text on statement (report on database). Logcounter = " & nLogCounter.ToString, TraceEventType.Verbose)
            End If
        Else
            If Not EmptyString(oPayment.Text_I_Statement) Or Not EmptyString(oPayment.Text_E_Statement) Then
                ' 26.02.2009 added next If
                ' we will show Text_I_Statement for INBETALING,
                ' Text_E_Statement for UTBETALING;
                If Not EmptyString(oPayment.Text_I_Statement) Then
                    sFreeText = oPayment.Text_I_Statement.Trim
                Else
                    ' must be payment out, show text from field 21 (in PelnoVik field Text_E_Statement,
                    ' but in BabelFiles (oPayment) field Text_I_Statement)
                    sFreeText = oPayment.Text_E_Statement.Trim
                End If

                oFreetextSub.Label = LRS(40054)
                oFreetextSub.Text = sFreeText
                oFreetextSub.ReportFromDatabase = False
                oDataSource.ConnectionString = CType(Me.DataSource, DataDynamics.ActiveReports.DataSources.OleDBDataSource).ConnectionString
                oDataSource.SQL = "SELECT * FROM Company"

                If bLog Then
                    oBabelLog.Heading = "PelnoVik info: "
                    oBabelLog.AddLogEvent("Report_503:  Before running subReportFreetext - text on statement (report on collections). Logcounter = " & nLogCounter.ToString, TraceEventType.Verbose)
                End If
                oFreetextSub.DataSource = oDataSource
                ' Visible is set to true again because an earlier group with no text may have
                ' hidden this control.
                Me.SubRptStatementText.Visible = True
                Me.SubRptStatementText.Report = oFreetextSub
                If bLog Then
                    oBabelLog.Heading = "PelnoVik info: "
                    oBabelLog.AddLogEvent("Report_503:  After running subReportFreetext - text on statement (report on collections). Logcounter = " & nLogCounter.ToString, TraceEventType.Verbose)
                End If
            Else
                ' clear
                oFreetextSub.ReportFromDatabase = False
                ' With no statement text, an empty subreport that does not read the database is
                ' still assigned and the control is hidden. This stops the previous payment's text
                ' from showing.
                oFreetextSub.Text = String.Empty
                oFreetextSub.Label = String.Empty
                Me.SubRptStatementText.Visible = False
                Me.SubRptStatementText.Report = oFreetextSub
            End If
        End If

    End Sub
    ''' <summary>
    ''' This BeforePrint handler has no body, so the payment footer prints without any extra work
    ''' here.
    ''' </summary>
    Private Sub grPaymentFooter_BeforePrint(ByVal sender As System.Object, ByVal eArgs As System.EventArgs) Handles grPaymentFooter.BeforePrint


    End Sub
    ''' <summary>
    ''' Like the other write-only properties, this only stores the value in a class field that the
    ''' handlers read.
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
    ''' <summary>
    ''' Setting a log object also turns on bLog. Every handler's verbose logging depends on that
    ''' flag, and nothing in this class turns it off again.
    ''' </summary>
    Public WriteOnly Property BabelLog() As vbLog.vbLogging
        Set(ByVal Value As vbLog.vbLogging)
            oBabelLog = Value
            bLog = True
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
    ''' <summary>
    ''' This flag chooses between the query path and the collection path in both Format handlers. In
    ''' the collection path, the handlers read oInvoice and oPayment, so these must refer to the
    ''' current items.
    ''' </summary>
    Public WriteOnly Property ReportFromDatabase() As Boolean
        Set(ByVal Value As Boolean)
            bReportFromDatabase = Value
        End Set
    End Property
    ''' <summary>
    ''' This is the only readable property. It returns bEmptyReport as it stands.
    ''' </summary>
    Public ReadOnly Property EmptyReport() As Boolean
        Get
            Return bEmptyReport
        End Get
    End Property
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
    Public WriteOnly Property IncludeOCR() As Boolean
        Set(ByVal Value As Boolean)
            bIncludeOCR = Value
        End Set
    End Property
    ''' <summary>
    ''' This flag chooses which blank-text filter syntax grFreetextHeader_Format builds into its
    ''' query.
    ''' </summary>
    Public WriteOnly Property SQLServer() As Boolean
        Set(ByVal Value As Boolean)
            bSQLServer = Value
        End Set
    End Property
    ''' <summary>
    ''' PrintReport, PrinterName and AskForPrinter are read only in rptPrint_ReportEnd.
    ''' </summary>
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

    Public WriteOnly Property ReportOnSelectedItems() As Boolean
        Set(ByVal Value As Boolean)
            bReportOnSelectedItems = Value
        End Set
    End Property
    ''' <summary>
    ''' Runs once, after all sections are done. It prints only when PrintReport was set to true.
    ''' </summary>
    Private Sub rptPrint_ReportEnd(ByVal sender As System.Object, ByVal eArgs As System.EventArgs) Handles Me.ReportEnd
        If bLog Then
            oBabelLog.Heading = "PelnoVik info: "
            oBabelLog.AddLogEvent("Report_503:  In rptPrint_ReportEnd.", TraceEventType.Verbose)
        End If
        If bPrintReport Then
            ' The printer name is applied only when it is non-blank and not "Default". Because of
            ' Option Compare Text, "default" also keeps the current printer.
            If Not EmptyString(sPrinterName) And sPrinterName <> "Default" Then
                Me.Document.Printer.PrinterName = sPrinterName
            End If
            ' The first argument is bAskForPrinter, so the print dialog appears only when
            ' AskForPrinter was set.
            Me.Document.Print(bAskForPrinter, False, False)
        End If

    End Sub
End Class
