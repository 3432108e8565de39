' Fills the freetext subreport for each detail row of an ActiveReports report and holds the
' settings its event handlers read. Detail_Format takes the text from one of three places: a
' PatentDoubleCheck query when sSpecial is "EVDEMEX_DOUBLE", a Freetext table query when
' bReportFromDatabase is set, or otherwise the Freetexts of oInvoice. It keys every query on the
' class fields iCompany_ID, iBabelfile_ID, iBatch_ID, iPayment_ID and iInvoice_ID, which it reads
' but never sets. The write-only properties only store values in fields, so they must be assigned
' before the report runs. Option Compare Text makes every string comparison here case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Document

Partial Public Class rp_003_PaymentInvoice
    Inherits DataDynamics.ActiveReports.ActiveReport

    ''' <summary>
    ''' Builds a new rp_Sub_Freetext and, where needed, a new OleDB source for each row, then
    ''' attaches it to SubRptFreetext so no row reuses the previous row's content.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        Dim oRpSub As New rp_Sub_Freetext
        Dim oDs As New DataDynamics.ActiveReports.DataSources.OleDBDataSource
        Dim sMySQL As String
        Dim lCounter As Long = 1
        Dim s As String

        '-------- Special for double payment check
        If sSpecial = "EVDEMEX_DOUBLE" Then
            ' Fixes the subreport at 5 wide by 0.15 high before its content is assigned in the
            ' double-check case.
            Dim szZero As New System.Drawing.SizeF(5, 0.15)
            SubRptFreetext.Size = szZero

            ' Copies the main report's connection string; the CType throws if DataSource is not an
            ' OleDBDataSource.
            oDs.ConnectionString = CType(DataSource, DataDynamics.ActiveReports.DataSources.OleDBDataSource).ConnectionString
            ' SQL Server needs CASE while the other OleDB branch uses IIf, but both give the same
            ' three texts: type 1 is paid twice, type 2 was paid before and updated, and any other
            ' positive type, e.g. 3, gets the combined message.
            If bSQLServer Then
                sMySQL = "SELECT PDC.InvoiceNo, Doubletttype, " & _
                " Case WHEN PDC.Doubletttype = 1 THEN 'Betalbarhet " & "' + PDC.InvoiceNo + '" & " er betalt to ganger i PelnoVik' ELSE" & _
                " Case WHEN PDC.Doubletttype = 2 THEN 'Betalbarhet " & "' + PDC.InvoiceNo + '" & " er tidligere betalt og oppdatert i ordresystem' ELSE "
                sMySQL = sMySQL & "'Betalbarhet " & "' + PDC.InvoiceNo + '" & " er betalt to ganger i PelnoVik samt" & _
                " også tidligere betalt og oppdatert i ordresystem' " & _
                "END END AS Freetext, '" & "Dublett" & "' AS Label "
            Else
                sMySQL = "SELECT PDC.InvoiceNo, Doubletttype," & _
                " IIf(PDC.Doubletttype = 1, 'Betalbarhet " & "' + PDC.InvoiceNo + '" & " er betalt to ganger i PelnoVik', " & _
                "IIf(PDC.Doubletttype = 2, 'Betalbarhet " & "' + PDC.InvoiceNo + '" & " er tidligere betalt og oppdatert i ordresystem', "
                sMySQL = sMySQL & "'Betalbarhet " & "' + PDC.InvoiceNo + '" & " er betalt to ganger i PelnoVik samt" & _
                " også tidligere betalt og oppdatert i ordresystem')) AS Freetext, '" & "Dublett" & "' AS Label "
            End If
            ' The LEFT JOIN on the five keys selects no Invoice columns, so it keeps every
            ' matching PatentDoubleCheck row.
            sMySQL = sMySQL & "FROM PatentDoubleCheck PDC LEFT JOIN Invoice I ON " & _
            "PDC.Company_ID = I.Company_ID AND PDC.BabelFile_ID = I.BabelFile_ID AND PDC.Batch_ID = I.Batch_ID AND PDC.Payment_ID = I.Payment_ID AND PDC.Invoice_ID = I.Invoice_ID "
            sMySQL = sMySQL & "WHERE PDC.Doubletttype > 0"

            ' Str pads non-negative numbers with a leading space, e.g. Str(12) gives " 12", which
            ' Trim reduces to "12" before it is appended.
            sMySQL = sMySQL & " AND PDC.BabelFile_ID = " & Trim(Str(iBabelfile_ID))
            sMySQL = sMySQL & " AND PDC.Batch_ID = " & Trim$(Str(iBatch_ID))
            sMySQL = sMySQL & " AND PDC.Payment_ID = " & Trim$(Str(iPayment_ID))
            sMySQL = sMySQL & " AND PDC.Invoice_ID = " & Trim$(Str(iInvoice_ID))
            sMySQL = sMySQL & " AND PDC.Company_ID = " & Trim$(Str(iCompany_ID))
            ' The EvdeMexTeller filter keeps rows from other double-check runs on the same
            ' invoice out of this report.
            sMySQL = sMySQL & " AND PDC.EvdeMexTeller = " & iEvdeMexTeller.ToString()

            oRpSub.ReportFromDatabase = True
            oDs.SQL = sMySQL
            ' The label comes from this literal because the query's own Label column holds a
            ' different text.
            oRpSub.Label = "Årsak: "
            oRpSub.DataSource = oDs
            SubRptFreetext.Report = oRpSub

        Else

            If bReportFromDatabase Then
                If sSpecial = "EVDAREL" Then
                    oDs.ConnectionString = CType(DataSource, DataDynamics.ActiveReports.DataSources.OleDBDataSource).ConnectionString
                    ' The label is produced by the query itself, so oRpSub.Label is not set in
                    ' this branch.
                    sMySQL = "SELECT XText AS [Freetext], 'Kommentar: ' AS Label FROM [Freetext] WHERE Company_ID = " & Trim$(Str(iCompany_ID))
                    sMySQL = sMySQL & " AND BabelFile_ID = " & Trim$(Str(iBabelfile_ID))
                    sMySQL = sMySQL & " AND Batch_ID = " & Trim$(Str(iBatch_ID))
                    sMySQL = sMySQL & " AND Payment_ID = " & Trim$(Str(iPayment_ID))
                    ' The EVDAREL comments use Qualifier above 2 and have no Invoice_ID filter, so
                    ' they are per payment, not per invoice.
                    sMySQL = sMySQL & " AND Qualifier > 2 ORDER BY Freetext_ID ASC"
                    oRpSub.ReportFromDatabase = True
                    oDs.SQL = sMySQL
                    oRpSub.DataSource = oDs
                    SubRptFreetext.Report = oRpSub
                Else
                    oDs.ConnectionString = CType(DataSource, DataDynamics.ActiveReports.DataSources.OleDBDataSource).ConnectionString
                    ' Qualifier < 3 here and Qualifier > 2 in the EVDAREL branch split the
                    ' Freetext rows into two groups that do not overlap. This query also filters
                    ' on Invoice_ID.
                    sMySQL = "SELECT XText AS [Freetext], '' AS Label FROM [Freetext] WHERE Company_ID = " & Trim$(Str(iCompany_ID))
                    sMySQL = sMySQL & " AND BabelFile_ID = " & Trim$(Str(iBabelfile_ID))
                    sMySQL = sMySQL & " AND Batch_ID = " & Trim$(Str(iBatch_ID))
                    sMySQL = sMySQL & " AND Payment_ID = " & Trim$(Str(iPayment_ID))
                    sMySQL = sMySQL & " AND Invoice_ID = " & Trim$(Str(iInvoice_ID))
                    sMySQL = sMySQL & " AND Qualifier < 3 ORDER BY Freetext_ID ASC"
                    oRpSub.ReportFromDatabase = True
                    oDs.SQL = sMySQL
                    oRpSub.Label = LRS(40010, Nothing, Nothing, Nothing)
                    oRpSub.DataSource = oDs
                    SubRptFreetext.Report = oRpSub
                End If
            Else
                ' The in-memory path joins each freetext's Text, putting vbCrLf after each one.
                If oInvoice.Freetexts.Count > 0 Then
                    s = ""
                    For Each oFreeText In oInvoice.Freetexts
                        s = s & oFreeText.Text
                        s = s & vbCrLf
                        lCounter = lCounter + 1
                    Next oFreeText
                    ' Each item adds at least the two vbCrLf characters, so this check passes
                    ' whenever there was at least one item. For example "A" and "B" build
                    ' "A\r\nB\r\n", 6 characters, and Left keeps 4: "A\r\nB".
                    If s.Length > 1 Then
                        ' Remove extra vbCrLf
                        s = Microsoft.VisualBasic.Left$(s, Len(s) - 2)
                    End If
                    oRpSub.Label = LRS(40010, Nothing, Nothing, Nothing)  'Freetext;
                    oRpSub.Text = s
                    oRpSub.ReportFromDatabase = False
                    SubRptFreetext.Report = oRpSub
                Else
                    ' The subreport is replaced with an empty one even when there is no text, so
                    ' nothing is carried over from an earlier invoice.
                    oRpSub.ReportFromDatabase = False
                    oRpSub.Text = ""
                    SubRptFreetext.Report = oRpSub
                End If
            End If
        End If
        ' Only the local reference is cleared; the subreport stays reachable through
        ' SubRptFreetext.Report.
        If Not oRpSub Is Nothing Then
            oRpSub = Nothing
        End If

    End Sub

    Private Sub grFreetextHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles grFreetextHeader.Format
    End Sub
    Public WriteOnly Property ReportName() As String
        Set(ByVal Value As String)
            sReportName = Value
        End Set
    End Property
    ''' <summary>
    ''' Detail_Format tests for "EVDEMEX_DOUBLE" and "EVDAREL". Because of Option Compare Text,
    ''' these tests ignore case.
    ''' </summary>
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
    ''' <summary>
    ''' Outside the double-check mode, True reads the Freetext table and False uses
    ''' oInvoice.Freetexts.
    ''' </summary>
    Public WriteOnly Property ReportFromDatabase() As Boolean
        Set(ByVal Value As Boolean)
            bReportFromDatabase = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposes bEmptyReport as it stands; this file never assigns it.
    ''' </summary>
    Public ReadOnly Property EmptyReport() As Boolean
        Get
            EmptyReport = bEmptyReport
        End Get
    End Property
    ''' <summary>
    ''' The only property with both a getter and a setter; it hands back the same object it was
    ''' given.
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
    ''' <summary>
    ''' Chooses between the CASE and IIf syntax for the double-check query in Detail_Format.
    ''' </summary>
    Public WriteOnly Property SQLServer() As Boolean
        Set(ByVal Value As Boolean)
            bSQLServer = Value
        End Set
    End Property
    ''' <summary>
    ''' Read in rptPrint_ReportEnd to decide whether the finished document is sent to a printer.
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
    ''' <summary>
    ''' When the filename box is shown, it is moved into the account field's row at x 1.5 and
    ''' widened to 4.5. The account label moves to x 0.125, gets text 20007, and the account value
    ''' is hidden, so the filename takes the account's place.
    ''' </summary>
    Private Sub grBatchHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles grBatchHeader.Format
        ' When Filenameout is reported, the txtname is usually first in line, so move it;
        Dim oPoint As New Drawing.PointF
        Dim oSize As New Drawing.SizeF


        If Me.txtFilename.Visible = True Then
            ' These X/Y values are the same report units as the sizes set in Detail_Format.
            oPoint.X = 1.5
            oPoint.Y = 0.3
            Me.txtFilename.Location = oPoint

            oSize.Height = 0.19
            oSize.Width = 4.5
            Me.txtFilename.Size = oSize
            oPoint.X = 0.125
            oPoint.Y = 0.3
            Me.lblI_Account.Location = oPoint
            Me.lblI_Account.Value = LRS(20007, Nothing, Nothing, Nothing)
            Me.txtI_Account.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Printing runs once the report has finished, so every page exists before the document is
    ''' printed.
    ''' </summary>
    Private Sub rptPrint_ReportEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportEnd

        If bPrintReport Then
            ' A printer name is applied only when it is non-empty and not "Default"; with Option
            ' Compare Text, "default" is also skipped. Otherwise the document's current printer is
            ' kept.
            If Not EmptyString(sPrinterName) And sPrinterName <> "Default" Then Me.Document.Printer.PrinterName = sPrinterName
            ' The first argument decides whether the printer dialog is shown; the next two are
            ' passed as False.
            Me.Document.Print(bAskForPrinter, False, False)
            'One side-effect of the print settings is that the pages are printed in reverse order
            'if the 3rd parameter is undefined. To overcome this behaviour the third parameter is set to false
        End If
    End Sub
End Class
