' Builds the free-text subreport for each detail row of a report and handles its header layout and
' printing. In database mode the subreport reads free-text rows through a query built from the
' current company, file, batch, payment and invoice identifiers. Otherwise it joins the current
' invoice's in-memory free texts into one string. The write-only properties store caller settings
' in class fields before the report runs. The report-end handler reads the print fields to send
' the finished document to a printer.
Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.DataLayer
Partial Public Class rp_603_AML_Report
    Inherits DataDynamics.ActiveReports.ActiveReport

    ''' <summary>
    ''' Runs for every detail section, so each row gets a new subreport instance bound to its own
    ''' free text.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        Dim sMySQL As String
        Dim objSub As rp_Sub_Freetext
        Dim oDs As DataDynamics.ActiveReports.DataSources.OleDBDataSource
        Dim iCounter As Long = 1
        Dim sFreeTextCompressed As String
        objSub = New rp_Sub_Freetext
        oDs = New DataDynamics.ActiveReports.DataSources.OleDBDataSource
        If bReportFromDatabase Then
            ' The report's own DataSource must be an OleDBDataSource, or this CType throws. The
            ' subreport reuses its connection string.
            oDs.ConnectionString = CType(Me.DataSource, DataDynamics.ActiveReports.DataSources.OleDBDataSource).ConnectionString

            ' Str puts a leading space before non-negative numbers and Trim removes it, so 42
            ' becomes "42". Only rows with Qualifier below 3 are read, in ascending Freetext_ID
            ' order, with an empty Label column.
            sMySQL = "SELECT XText AS [Freetext], '' AS Label FROM [Freetext] WHERE Company_ID = " & Trim(Str(iCompany_ID))
            sMySQL = sMySQL & " AND BabelFile_ID = " & Trim(Str(iBabelfile_ID))
            sMySQL = sMySQL & " AND Batch_ID = " & Trim(Str(iBatch_ID))
            sMySQL = sMySQL & " AND Payment_ID = " & Trim(Str(iPayment_ID))
            sMySQL = sMySQL & " AND Invoice_ID = " & Trim(Str(iInvoice_ID))
            sMySQL = sMySQL & " AND Qualifier < 3 ORDER BY Freetext_ID ASC"

            objSub.ReportFromDatabase = True
            oDs.SQL = sMySQL
            objSub.Label = LRS(40010) ' fritekst
            objSub.DataSource = oDs
            SubRptFreetext.Report = objSub
        Else
            ' In in-memory mode, each free text is appended followed by a CRLF.
            If oInvoice.Freetexts.Count > 0 Then
                sFreeTextCompressed = ""
                For Each oFreeText In oInvoice.Freetexts
                    sFreeTextCompressed = sFreeTextCompressed & oFreeText.Text
                    sFreeTextCompressed = sFreeTextCompressed & vbCrLf
                    iCounter = iCounter + 1
                Next
                ' Removes the final CRLF. For the texts "A" and "B" the string is "A", CRLF, "B",
                ' CRLF, which is six characters, and Left keeps the first four. Any text that
                ' passed through the loop has at least two characters.
                If Len(sFreeTextCompressed) > 1 Then
                    sFreeTextCompressed = Left(sFreeTextCompressed, Len(sFreeTextCompressed) - 2)
                End If
                objSub.Label = LRS(40010) ' fritekst
                objSub.Text = sFreeTextCompressed
                objSub.ReportFromDatabase = False
                SubRptFreetext.Report = objSub
            Else
                ' With no free texts, the subreport still gets an empty text, so the section is
                ' bound to a fresh, blank subreport.
                objSub.ReportFromDatabase = False
                objSub.Text = ""
                SubRptFreetext.Report = objSub
            End If
        End If
        ' This only drops the local reference; SubRptFreetext keeps the instance alive for
        ' rendering.
        If Not objSub Is Nothing Then
            objSub = Nothing
        End If

    End Sub

    Private Sub grFreetextHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles grFreetextHeader.Format

    End Sub


    ''' <summary>
    ''' These setters only store values in class fields and have no getters, so they must be set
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
    ''' Returns the stored empty-report flag.
    ''' </summary>
    Public ReadOnly Property EmptyReport() As Boolean
        Get
            EmptyReport = bEmptyReport
        End Get
    End Property
    ''' <summary>
    ''' The only property here that can be both read and set.
    ''' </summary>
    Public Property BabelFiles() As BabelFiles
        Get
            BabelFiles = oBabelFiles
        End Get
        Set(ByVal Value As BabelFiles)
            oBabelFiles = Value
        End Set
    End Property
    Public WriteOnly Property ClientNumber() As String
        Set(ByVal Value As String)
            sClientNumber = Value
        End Set
    End Property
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
    ''' When the filename box is shown, it is moved into the row at Y 0.3 and widened to 4.5. The
    ''' account label is relabelled as the filename caption and the account value is hidden, so the
    ''' two never overlap.
    ''' </summary>
    Private Sub grBatchHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles grBatchHeader.Format

        Dim pt As New PointF
        Dim s As New SizeF

        If txtFilename.Visible Then
            ' Move
            pt.X = 1.5
            pt.Y = 0.3
            txtFilename.Location = pt
            s.Height = 0.19
            s.Width = 4.5
            txtFilename.Size = s

            pt.X = 0.125
            pt.Y = 0.3
            lblI_Account.Location = pt
            lblI_Account.Value = LRS(20007) ' Filnavn:

            txtI_Account.Visible = False
        End If


    End Sub
    ''' <summary>
    ''' Runs once after the whole report has been generated, so the complete document is printed.
    ''' </summary>
    Private Sub rptPrint_ReportEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ReportEnd
        'Print the report
        If bPrintReport Then

            ' Change the configuration to use this printer
            If Not EmptyString(sPrinterName) And sPrinterName <> "Default" Then
                ' Under Option Compare Text the comparison ignores case, so "default" also keeps
                ' the current printer. An empty name keeps it too.
                Me.Document.Printer.PrinterName = sPrinterName
            End If
            ' The first argument decides whether the user is asked to choose a printer before
            ' printing.
            Me.Document.Print(bAskForPrinter, False, False)

        End If


    End Sub

End Class
