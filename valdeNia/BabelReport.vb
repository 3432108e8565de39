' Runs configured reports through the ActiveReports library and delivers each one to a screen
' preview, export files and e-mail. RunReports opens a DAL connection and reads the matching rows
' of the Reports table in ReportNO order. For each row it copies the values into the private
' fields and calls RunReport, stopping at the first False. RunReport creates the report object for
' the current number and feeds it either an OleDB query on the application database or the
' in-memory BabelFiles collection. It then runs the report and previews, exports or mails it,
' repeating once per client when the export filename carries a client placeholder. Option Compare
' Text makes the plain string comparisons here case-insensitive, including Select Case on strings,
' so an export type of pdf matches PDF.
Option Compare Text

Imports valdeNia.BabelFiles
Imports System.Runtime.InteropServices
Imports DataDynamics.ActiveReports

''' <summary>
''' The ProgId attribute registers the class for COM creation under this name. Callers either set
''' the properties and call RunReport, or set BabelFiles, VB_ReportTime and the flags that are not
''' table-backed and call RunReports.
''' </summary>
<ProgId("BabelReport_NET.BabelReport")> Public Class BabelReport

    ''' <summary>
    ''' Preview window; RunReport creates a new one for each preview and releases it after its modal
    ''' dialog closes.
    ''' </summary>
    Private arView As arBBView
    ''' <summary>
    ''' Owner passed to ShowDialog for the preview. When it is Nothing the preview opens without an
    ''' owner.
    ''' </summary>
    Dim oOwnerForm As System.Windows.Forms.Form

    ''' <summary>
    ''' Connection RunReports uses to read the Reports table. It is created there and closed and
    ''' cleared in that method's Finally block, so it is Nothing between calls.
    ''' </summary>
    Private oMyDal As DAL = Nothing
    ''' <summary>
    ''' Log sink. Every log call in the class is guarded by bLog, or by bLogReports, which requires
    ''' bLog, so this must be set whenever LoggingActivated is True.
    ''' </summary>
    Private oBabelLog As vbLog.vbLogging
    Private bLog As Boolean

    Private oBabelFiles As BabelFiles
    Private bPreview As Boolean
    ''' <summary>
    ''' Selects which Reports rows RunReports loads; the Before_End value also triggers the early
    ''' exit in its loop.
    ''' </summary>
    Private eReportTime As BabelFiles.ReportTime
    ''' <summary>
    ''' Mode code compared against fixed strings in RunReport and ReportSendMail. RunReports does
    ''' not load it, so one value applies to every report in a run.
    ''' </summary>
    Private sSpecial As String
    ''' <summary>
    ''' Loaded from the SpecialReport column. When the first file has a profile in use, it makes
    ''' RunReport take the row's SQL verbatim.
    ''' </summary>
    Private bSpecialReport As Boolean
    ''' <summary>
    ''' Current report number; it is also the number quoted in the PaymentException text when
    ''' anything fails.
    ''' </summary>
    Private iReportNumber As Integer
    Private bPrinter As Boolean
    Private bAskForPrinter As Boolean
    Private bEmail As Boolean
    ''' <summary>
    ''' Reset to False before each report is built and set True when the report says it has no data.
    ''' A True value suppresses preview, export and mail for that pass and stays readable through
    ''' EmptyReport afterwards.
    ''' </summary>
    Private bEmptyReport As Boolean
    Private sExportType As String
    Private sExportFilename As String
    Private iBreakLevel As Integer
    Private sHeading As String
    Private sPrinterName As String
    Private bUseLongDate As Boolean
    Private bIncludeOCR As Boolean
    Private iReportSort As Integer
    Private bReportOnDatabase As Boolean
    Private bSavebeforeReport As Boolean
    Private sMyReportSQL As String
    ''' <summary>
    ''' Semicolon-separated receivers from the eMailAddresses column. RunReport splits them into
    ''' aEMailAddresses only when no receivers were added beforehand.
    ''' </summary>
    Private sEMailAddresses As String
    Private bActivateSpecialSQL As Boolean
    Private sVISMA_ConnectionString As String
    Private sVISMA_BBDB As String
    ''' <summary>
    ''' Set only by BBIsInSilentMode. While True, no preview or message box is shown, and the flag
    ''' is passed on to CheckFolder and the mailer.
    ''' </summary>
    Private bBBIsInSilentMode As Boolean
    ''' <summary>
    ''' Path of the file attached to mail. RunReport points it at a temporary PDF beside the
    ''' database file or at the export file itself.
    ''' </summary>
    Private sTmpPDF As String
    ''' <summary>
    ''' Set to 1 by RunReports, its only assignment; both the Reports query and the notification
    ''' query in RunReport use it.
    ''' </summary>
    Private iMyCompanyID As Integer
    ''' <summary>
    ''' File setup given to RunReports. The default -1 goes into the Reports query unchanged.
    ''' </summary>
    Private iMyFileSetupID As Integer
    ''' <summary>
    ''' Zero-based mail receivers. AddEmailAddress or RunReport fill it and ReportSendMail reads it.
    ''' It is set to Nothing after each sent mail, so the next report resolves its own receivers.
    ''' </summary>
    Private aEMailAddresses As String()

    ''' <summary>
    ''' Tells reports 1, 2, 3 and 503 whether to group on selected items; report 912 always gets
    ''' True. Report 3 with one special code sets this field True, and it stays True for later
    ''' reports of the same object.
    ''' </summary>
    Private bReportOnSelectedItems As Boolean

    ''' <summary>
    ''' Typed Object so COM callers can pass a form. A value that is not a Form fails the implicit
    ''' conversion at run time.
    ''' </summary>
    Public WriteOnly Property OwnerForm() As Object
        Set(ByVal Value As Object)
            oOwnerForm = Value
        End Set
    End Property
    Public WriteOnly Property BabelLog() As vbLog.vbLogging
        Set(ByVal Value As vbLog.vbLogging)
            oBabelLog = Value
        End Set
    End Property
    ''' <summary>
    ''' Both this and BabelLog must be set for any logging. The extra report tracing in RunReport
    ''' also needs this flag.
    ''' </summary>
    Public Property LoggingActivated() As Boolean
        Get
            LoggingActivated = bLog
        End Get
        Set(ByVal Value As Boolean)
            bLog = Value
        End Set
    End Property
    Public Property ReportOnSelectedItems() As Boolean
        Get
            ReportOnSelectedItems = bReportOnSelectedItems
        End Get
        Set(ByVal Value As Boolean)
            bReportOnSelectedItems = Value
        End Set
    End Property
    ''' <summary>
    ''' Payment collection the reports read. RunReport dereferences it for save-before-report, the
    ''' per-client split and sending mail, so those paths need it set.
    ''' </summary>
    Public Property BabelFiles() As BabelFiles
        Get
            BabelFiles = oBabelFiles
        End Get
        Set(ByVal Value As BabelFiles)
            oBabelFiles = Value
        End Set
    End Property
    ''' <summary>
    ''' Chooses the ReportWhen value RunReports queries. With Before_End, RunReports also stops
    ''' early while files are loaded; see its loop.
    ''' </summary>
    Public Property VB_ReportTime() As ReportTime
        '- Returns the value for ReportTime
        Get
            VB_ReportTime = eReportTime
        End Get
        '- Sets the value for ReportTime
        Set(ByVal Value As ReportTime)
            eReportTime = Value
        End Set
    End Property
    ''' <summary>
    ''' Preview, ReportNumber, ToPrint, AskForPrinter, ToEmail, ExportType, ExportFilename,
    ''' BreakLevel, Heading, PrinterName, UseLongDate, IncludeOCR, ReportSort, ReportOnDatabase,
    ''' SavebeforeReport and ActivateSpecialSQL are overwritten by RunReports from each Reports row.
    ''' Values set through them therefore only matter when RunReport is called directly.
    ''' </summary>
    Public Property Preview() As Boolean
        '- Returns the value for Preview
        Get
            Preview = bPreview
        End Get
        '- Sets the value for Preview
        Set(ByVal Value As Boolean)
            bPreview = Value
        End Set
    End Property
    Public Property Special() As String
        '- Returns the value for Special
        Get
            Special = sSpecial
        End Get
        '- Sets the value for Special
        Set(ByVal Value As String)
            sSpecial = Value
        End Set
    End Property
    Public Property ReportNumber() As Integer
        '- Returns the value for ReportNumber
        Get
            ReportNumber = iReportNumber
        End Get
        '- Sets the value for ReportNumber
        Set(ByVal Value As Integer)
            iReportNumber = Value
        End Set
    End Property
    Public Property ToPrint() As Boolean
        '- Returns the value for Printer
        Get
            ToPrint = bPrinter
        End Get
        '- Sets the value for Printer
        Set(ByVal Value As Boolean)
            bPrinter = Value
        End Set
    End Property
    ''' <summary>
    ''' Read after a run to learn whether the last report produced no data. RunReport resets it at
    ''' the start of each report.
    ''' </summary>
    Public Property EmptyReport() As Boolean
        '- Returns the value for EmptyReport
        Get
            EmptyReport = bEmptyReport
        End Get
        '- Sets the value for EmptyReport
        Set(ByVal Value As Boolean)
            bEmptyReport = Value
        End Set
    End Property
    Public Property AskForPrinter() As Boolean
        '- Returns the value for AskForPrinter
        Get
            AskForPrinter = bAskForPrinter
        End Get
        '- Sets the value for AskForPrinter
        Set(ByVal Value As Boolean)
            bAskForPrinter = Value
        End Set
    End Property
    Public Property ToEmail() As Boolean
        '- Returns the value for Email
        Get
            ToEmail = bEmail
        End Get
        '- Sets the value for Email
        Set(ByVal Value As Boolean)
            bEmail = Value
        End Set
    End Property
    ''' <summary>
    ''' Matched case-insensitively against PDF, RTF, TXT, HTML, TIFF and XLS. Any other non-empty
    ''' value still passes the export checks but writes no export file of its own.
    ''' </summary>
    Public Property ExportType() As String
        '- Returns the value for ExportType
        Get
            ExportType = sExportType
        End Get
        '- Sets the value for ExportType
        Set(ByVal Value As String)
            sExportType = Value
        End Set
    End Property
    ''' <summary>
    ''' A § here is replaced by the client number and a £ by the client name; either one turns on
    ''' one file per client. Two or more % characters send the name through ReplaceDateTimeStamp.
    ''' </summary>
    Public Property ExportFilename() As String
        '- Returns the value for ExportFilename
        Get
            ExportFilename = sExportFilename
        End Get
        '- Sets the value for ExportFilename
        Set(ByVal Value As String)
            sExportFilename = Value
        End Set
    End Property
    ''' <summary>
    ''' Group break level handed to the report. RunReports loads it from the ReportSort column, the
    ''' same column as ReportSort.
    ''' </summary>
    Public Property BreakLevel() As Integer
        '- Returns the value for BreakLevel
        Get
            BreakLevel = iBreakLevel
        End Get
        '- Sets the value for BreakLevel
        Set(ByVal Value As Integer)
            iBreakLevel = Value
        End Set
    End Property
    Public Property Heading() As String
        '- Returns the value for Heading
        Get
            Heading = sHeading
        End Get
        '- Sets the value for Heading
        Set(ByVal Value As String)
            sHeading = Value
        End Set
    End Property
    Public Property PrinterName() As String
        '- Returns the value for PrinterName
        Get
            PrinterName = sPrinterName
        End Get
        '- Sets the value for Printername
        Set(ByVal Value As String)
            sPrinterName = Value
        End Set
    End Property
    Public Property UseLongDate() As Boolean
        '- Returns the value for UseLongDate
        Get
            UseLongDate = bUseLongDate
        End Get
        '- Sets the value for UseLongDate
        Set(ByVal Value As Boolean)
            bUseLongDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to True in the constructor. Together with SavebeforeReport it also switches on OCR
    ''' matching in BabelFiles before the data is saved.
    ''' </summary>
    Public Property IncludeOCR() As Boolean
        '- Returns the value for IncludeOCR
        Get
            IncludeOCR = bIncludeOCR
        End Get
        '- Sets the value for IncludeOCR
        Set(ByVal Value As Boolean)
            bIncludeOCR = Value
        End Set
    End Property
    Property ReportSort() As Integer
        '- Returns the value for ReportSort
        Get
            ReportSort = iReportSort
        End Get
        '- Sets the value for ReportSort
        Set(ByVal Value As Integer)
            iReportSort = Value
        End Set
    End Property
    ''' <summary>
    ''' True makes the report read an OleDB query on the application database. False makes it read
    ''' the in-memory BabelFiles, with only a Company query as its data source.
    ''' </summary>
    Property ReportOnDatabase() As Boolean
        '- Returns the value for ReportOnDatabase
        Get
            ReportOnDatabase = bReportOnDatabase
        End Get
        '- Sets the value for ReportOnDatabase
        Set(ByVal Value As Boolean)
            bReportOnDatabase = Value
        End Set
    End Property
    ''' <summary>
    ''' Applies only with ReportOnDatabase: the in-memory data is saved to the database before the
    ''' report runs, and that report data is removed afterwards.
    ''' </summary>
    Property SavebeforeReport() As Boolean
        '- Returns the value for SavebeforeReport
        Get
            SavebeforeReport = bSavebeforeReport
        End Get
        '- Sets the value for SavebeforeReport
        Set(ByVal Value As Boolean)
            bSavebeforeReport = Value
        End Set
    End Property
    ''' <summary>
    ''' Applies only with ReportOnDatabase: the row's own SQL is used instead of
    ''' RetrieveSQLForReports, and an AS BreakField column in it switches the break level to 999.
    ''' </summary>
    Property ActivateSpecialSQL() As Boolean
        '- Returns the value for ActivateSpecialSQL
        Get
            ActivateSpecialSQL = bActivateSpecialSQL
        End Get
        '- Sets the value for ActivateSpecialSQL
        Set(ByVal Value As Boolean)
            bActivateSpecialSQL = Value
        End Set
    End Property
    ''' <summary>
    ''' Appends one receiver to aEMailAddresses, growing the array by one slot per call. An empty
    ''' array becomes one slot at index 0; an array with upper bound 1 gets a third slot at index 2.
    ''' Receivers added here take precedence over the row's list and the notification tables in
    ''' RunReport, and are cleared after the next sent mail.
    ''' </summary>
    Public Function AddEmailAddress(ByVal sEmailAddress As String) As Boolean
        Dim iNumberOfReceivers As Integer

        With Me
            If Array_IsEmpty(.aEMailAddresses) Then
                ' ReDim Preserve on an empty or Nothing array creates a one-element array.
                ReDim Preserve .aEMailAddresses(0)
                iNumberOfReceivers = 0
            Else
                ' The new index is one past the current upper bound, so existing receivers keep
                ' their positions.
                iNumberOfReceivers = .aEMailAddresses.GetUpperBound(0) + 1
                ReDim Preserve .aEMailAddresses(iNumberOfReceivers)
            End If
            .aEMailAddresses(iNumberOfReceivers) = sEmailAddress

        End With

    End Function
    ''' <summary>
    ''' Connection string for the external database from which total reports 992, 1002 and 1010 read
    ''' their client table. It must be non-empty for those reports.
    ''' </summary>
    Property VISMA_ConnectionString() As String
        '- Returns the value for VISMA_ConnectionString
        Get
            VISMA_ConnectionString = sVISMA_ConnectionString
        End Get
        '- Sets the value for VISMA_ConnectionString
        Set(ByVal Value As String)
            sVISMA_ConnectionString = Value
        End Set
    End Property

    ''' <summary>
    ''' Database name put in front of .dbo.bbClient in the total-report query.
    ''' </summary>
    Property VISMA_BBDB() As String
        '- Returns the value for VISMA_BBDB
        Get
            VISMA_BBDB = sVISMA_BBDB
        End Get
        '- Sets the value for VISMA_BBDB
        Set(ByVal Value As String)
            sVISMA_BBDB = Value
        End Set
    End Property
    ''' <summary>
    ''' One-way switch; after construction nothing in the class sets silent mode back to False.
    ''' </summary>
    Public Sub BBIsInSilentMode()
        ' set a property to indicate silentmode;
        Me.bBBIsInSilentMode = True
    End Sub

    ''' <summary>
    ''' Sets the defaults the rest of the class relies on. OCR is included, silent mode is off,
    ''' neither flag for a special or empty report is set, and the external database strings are
    ''' empty, so a total report fails with a message until they are assigned.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        ' we will always include OCR'ed text unless opposed:
        Me.bIncludeOCR = True
        Me.bBBIsInSilentMode = False
        Me.bSpecialReport = False
        Me.bEmptyReport = False
        Me.sVISMA_ConnectionString = ""
        Me.sVISMA_BBDB = ""
    End Sub
    Public Sub New()

        Class_Initialize_Renamed()

    End Sub
    ''' <summary>
    ''' Runs every configured report for the current report time and file setup. It returns False
    ''' when no database path exists or when a RunReport call returns False, and True otherwise,
    ''' including the Before_End early exit. Every exception is rethrown as a PaymentException, and
    ''' the DAL connection is closed in Finally.
    ''' </summary>
    Public Function RunReports(Optional ByVal iFileSetup_ID As Integer = -1) As Boolean
        ' 12.08.2019 - setting FileSetup_ID, passed as parameter
        Try
            ' Wait cursor for the whole run. RunReport puts it back after each preview dialog.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            iMyCompanyID = 1

            iMyFileSetupID = iFileSetup_ID

            Dim sMySQLServer As String
            sMySQLServer = BB_DatabasePath()

            ' An empty database path means nothing can be read. The method then returns False
            ' without running any report.
            If sMySQLServer <> "" Then

                oMyDal = New DAL

                oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
                ' A connection failure becomes an exception. The Catch below wraps it with
                ' whatever report number is current before any row is read.
                If Not oMyDal.ConnectToDB() Then
                    Throw New System.Exception(oMyDal.ErrorMessage)
                End If

                Dim sOldSQL As String

                ' Example: report time 2, company 1 and file setup 7 give WHERE ReportWhen = 2 AND
                ' Company_ID = 1 AND FileSetup_ID = 7 ORDER BY ReportNO, so reports run in
                ' ascending number. Str puts a leading space before a non-negative number, which
                ' Trim removes.
                sOldSQL = "SELECT * FROM Reports WHERE ReportWhen = " & Trim(Str(eReportTime)) & " AND Company_ID = " & iMyCompanyID.ToString & " AND FileSetup_ID = " & iMyFileSetupID.ToString & " ORDER BY ReportNO"

                oMyDal.SQL = sOldSQL
                If oMyDal.Reader_Execute() Then

                    Do While oMyDal.Reader_ReadRecord
                        ' Columns are read as strings and converted implicitly to the Boolean and
                        ' Integer fields. Each column's text must convert to its target type, or
                        ' the cast error ends the run through the Catch.
                        bSpecialReport = oMyDal.Reader_GetString("SpecialReport")

                        iReportNumber = oMyDal.Reader_GetString("ReportNO")
                        bPreview = oMyDal.Reader_GetString("Preview")
                        bPrinter = oMyDal.Reader_GetString("Printer")
                        bAskForPrinter = oMyDal.Reader_GetString("AskForPrinter")
                        bEmail = oMyDal.Reader_GetString("EMail")
                        sExportType = oMyDal.Reader_GetString("ExportType")
                        sExportFilename = oMyDal.Reader_GetString("ExportFilename")
                        iBreakLevel = oMyDal.Reader_GetString("ReportSort")
                        sHeading = oMyDal.Reader_GetString("Heading")
                        sPrinterName = oMyDal.Reader_GetString("PrinterName")
                        bUseLongDate = oMyDal.Reader_GetString("LongDate")
                        bIncludeOCR = oMyDal.Reader_GetString("IncludeOCR")
                        iReportSort = oMyDal.Reader_GetString("ReportSort")
                        bReportOnDatabase = oMyDal.Reader_GetString("ReportOnDatabase")
                        ' 13.04.2020 - 2 New columns
                        bSavebeforeReport = oMyDal.Reader_GetString("SaveBeforeReport")
                        sMyReportSQL = oMyDal.Reader_GetString("ReportSQL")
                        ' 02.06.2020 - New eMailadresses field, allows more than one eMailadress
                        sEMailAddresses = oMyDal.Reader_GetString("eMailAddresses")
                        ' New 07.8.2020
                        bActivateSpecialSQL = oMyDal.Reader_GetString("ActivateSpecialSQL")

                        ' For Before_End, any report other than 510, 512 and 1003 ends the whole
                        ' run with True when BabelFiles is Nothing or holds files. That skips this
                        ' row and every later one. Example: rows 2 and 510 with 3 files loaded
                        ' return True before anything runs, while the same rows with 0 files run
                        ' both.
                        If eReportTime = BabelFiles.ReportTime.Before_End And Not iReportNumber = 1003 Then
                            If Not iReportNumber = 510 And Not iReportNumber = 512 Then
                                If oBabelFiles Is Nothing Then
                                    RunReports = True
                                    Exit Function
                                End If
                                If oBabelFiles.Count > 0 Then
                                    RunReports = True
                                    Exit Function
                                End If
                            End If
                        End If

                        ' A False from RunReport, which comes only from a non-empty report 505,
                        ' stops the remaining rows. The Finally still closes the connection.
                        If Not RunReport() Then
                            RunReports = False
                            Exit Function
                        End If

                    Loop

                Else

                    Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)

                End If

                ' Reached after the last row, or at once when no row matches the query.
                RunReports = True

            Else
                RunReports = False
            End If


        Catch ex As System.Exception

            ' Every failure, including those thrown inside RunReport, surfaces as a
            ' PaymentException whose text names the report being processed. The original exception
            ' becomes its inner exception.
            Throw New Payment.PaymentException("Function: RunReport" & vbNewLine & LRS(40026) & ": " & Me.iReportNumber.ToString & vbNewLine & ex.Message, ex)

        Finally

            ' oMyDal is Nothing once RunReports ends.
            If Not (oMyDal Is Nothing) Then
                Me.oMyDal.Close()
                Me.oMyDal = Nothing
            End If


        End Try

        ' Runs only when control leaves the Try normally; the Exit Function paths above return
        ' before it.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Function


    ''' <summary>
    ''' Builds, runs and delivers the report described by the current fields, and returns False only
    ''' when report 505 comes back non-empty. With a profile in use and an export filename holding §
    ''' or £, it loops over the clients of the first file's setup that have payments on one of their
    ''' accounts. Clients already handled are marked with tmpFlag 9, and all flags return to 0 at
    ''' the end. For a positive report number without that split, a single pass is made.
    ''' </summary>
    Public Function RunReport() As Boolean
        Dim myReport As Object
        Dim sMySQL As String
        Dim sFilename As String
        Dim sLogFilename As String = ""
        Dim bReturnValue As Boolean = True
        Dim sMyConnectionString As String = ""
        Dim iResult As Short
        Dim sMyCLIENTNO As String
        Dim iMyClientID As Integer

        Dim bClientPassed As Boolean = False
        Dim oClient As valdeNia.Client
        Dim bNoMoreClients As Boolean
        Dim oPayment As valdeNia.Payment
        Dim oBatch As valdeNia.Batch
        Dim oFile As valdeNia.BabelFile
        Dim oFBackAccount As valdeNia.Account
        Dim sAccount As String

        ' Exporters are created up front. Each export branch recreates its exporter when an
        ' earlier per-client pass has set it to Nothing.
        Dim htmlExport As New DataDynamics.ActiveReports.Export.Html.HtmlExport
        Dim pdfExport As New DataDynamics.ActiveReports.Export.Pdf.PdfExport
        Dim rtfExport As New DataDynamics.ActiveReports.Export.Rtf.RtfExport
        Dim txtExport As New DataDynamics.ActiveReports.Export.Text.TextExport
        Dim tiffExport As New DataDynamics.ActiveReports.Export.Tiff.TiffExport
        Dim xlsExport As New DataDynamics.ActiveReports.Export.Xls.XlsExport

        Dim myOleDbDataSource As New DataDynamics.ActiveReports.DataSources.OleDBDataSource

        ' For OleDB - VismaDB
        Dim MyOleDbConnection As New System.Data.OleDb.OleDbConnection
        ' OleDb objects for total reports; they are replaced before use and disposed at the end of
        ' each pass.
        Dim MyOleDbCommand As New System.Data.OleDb.OleDbCommand
        Dim MyOleDataAdapter As New System.Data.OleDb.OleDbDataAdapter
        Dim dataTable As DataTable = New DataTable()

        ' Set True for 992, 1002 and 1010, whose data is the external client table. The value is
        ' kept across passes of the client loop.
        Dim bTotalReport As Boolean = False

        ' True when the client picked in this pass has at least one payment on one of its
        ' accounts. It governs client file naming, preview and whether the loop continues.
        Dim bSomethingFound As Boolean = False
        ' Cleared when a non-database report number has no data wiring below. Running and
        ' delivering are then skipped.
        Dim bGoOn As Boolean = True

        ' Extra logging of the report run, for report 504 for one company when logging is activated
        Dim bLogReports As Boolean = False
        ' Extra tracing is switched on only for report 504, a profile in use on the first file,
        ' one fixed company name in the profile, and LoggingActivated.
        If Not oBabelFiles Is Nothing Then
            If oBabelFiles.Count > 0 Then
                If oBabelFiles(1).VB_ProfileInUse Then
                    If iReportNumber = 504 And oBabelFiles.VB_Profile.CompanyName = "ALRETIX" And bLog Then
                        bLogReports = True
                    End If
                End If
            End If
        End If

        ' Tells RetrieveSQLForReports and the reports which database engine is in use; it is
        ' passed on as SQLServer.
        Dim iSQLServer As Boolean = BB_UseSQLServer()

        ' The temporary PDF sits in the same folder as the database file, e.g. "C:\Data\bb.mdb"
        ' gives "C:\Data\PelnoVik.pdf". It is recomputed on each call because the mail code below
        ' may point it at the export file.
        sTmpPDF = Left$(BB_DatabasePath(, True), InStrRev(BB_DatabasePath(, True), "\")) & "PelnoVik.pdf"

        If bLog Then
            oBabelLog.Heading = "PelnoVik info: "
            oBabelLog.AddLogEvent("BabelReport.RunReport: Øverst i RunReport. Rapport " & iReportNumber, 8)
        End If

        ' bGoOn is still True here, so this block always runs.
        If bGoOn Then
            Dim bVismaIntegrator As Boolean
            ' Profile flag: True only when at least one file is loaded and the first one has a
            ' profile in use. It enables the per-client split and the verbatim special-report SQL.
            If Not oBabelFiles Is Nothing Then
                If oBabelFiles.Count > 0 Then
                    If oBabelFiles(1).VB_ProfileInUse Then
                        bVismaIntegrator = True
                    Else
                        bVismaIntegrator = False
                    End If
                Else
                    bVismaIntegrator = False
                End If
            Else
                bVismaIntegrator = False
            End If

            If bLog Then
                oBabelLog.Heading = "PelnoVik info: "
                oBabelLog.AddLogEvent("BabelReport.RunReport: Før kall til frmViewer. Rapport " & iReportNumber, 8)
            End If

            ' A database report first clears old report data. With save-before-report, the current
            ' in-memory data is then written so that the report query can see it; a failed save
            ' throws with the matching error text.
            If bReportOnDatabase Then
                If Not oBabelFiles Is Nothing Then
                    oBabelFiles.RemoveReportData()
                End If
                If bSavebeforeReport Then
                    If bIncludeOCR Then
                        oBabelFiles.MATCH_MatchOCR = True
                    End If
                    ' One special code is blanked before saving. The cleared value stays for the
                    ' rest of this object's life, so the report and the mail subject see it empty
                    ' too.
                    If sSpecial = "SISMO" Then
                        sSpecial = ""
                    End If
                    If Not oBabelFiles.MATCH_SaveData(False, False, False, False, sSpecial, True, True) Then
                        Throw New System.Exception(LRSCommon(45002) & oBabelFiles.MATCH_ErrorText)
                    End If
                End If
            End If

            ' 12.02.2021 - Create one report for each client;
            Do
                If bLogReports Then
                    oBabelLog.Heading = "PelnoVik info: "
                    oBabelLog.AddLogEvent("BabelReport.RunReport: I starten av rapportloop " & iReportNumber.ToString, 8)
                End If

                ' Needs to have a new instance here:
                myOleDbDataSource = New DataDynamics.ActiveReports.DataSources.OleDBDataSource

                ' Divide reports into ClientNo;
                If bVismaIntegrator Then

                    ' Per-client mode needs an export type and at least one § or £ in the export
                    ' filename. Each count is the length lost by deleting that character:
                    ' Rep_§.pdf is 9 long and Rep_.pdf is 8, so the difference of 1 enables the
                    ' split.
                    If Len(sExportType) > 0 And (Len(sExportFilename) - Len(Replace(sExportFilename, "§", "")) > 0 Or _
                    Len(sExportFilename) - Len(Replace(sExportFilename, "£", "")) > 0) Then
                        bClientPassed = True ' Only when we export one file for each client.

                        ' Starts True and is cleared by the first unflagged client, so it stays
                        ' True only when every client already carries tmpFlag 9.
                        bNoMoreClients = True
                        ' Clients come from the file setup of the first file. Each unflagged
                        ' client is marked 9 before its payments are searched, so no client is
                        ' picked twice in one call, even when it has no matching payments.
                        For Each oClient In oBabelFiles.VB_Profile.FileSetups(oBabelFiles.Item(1).VB_FileSetupID).Clients
                            bSomethingFound = False
                            If oClient.tmpFlag <> 9 Then
                                bNoMoreClients = False
                                sMyCLIENTNO = oClient.ClientNo
                                iMyClientID = oClient.Client_ID
                                oClient.tmpFlag = 9

                                ' The search stops at the first payment whose I_Account equals one
                                ' of the client's accounts. The chain of Exit For checks then
                                ' unwinds to the client loop, leaving oClient, sMyCLIENTNO and
                                ' iMyClientID on the client found.
                                For Each oFBackAccount In oClient.Accounts
                                    sAccount = oFBackAccount.Account

                                    For Each oFile In oBabelFiles
                                        For Each oBatch In oFile.Batches
                                            For Each oPayment In oBatch.Payments
                                                ' Check if this client's payment's from the account just found
                                                If oPayment.I_Account = sAccount Then
                                                    bSomethingFound = True
                                                    Exit For
                                                End If
                                            Next oPayment
                                            If bSomethingFound = True Then
                                                Exit For
                                            End If
                                        Next
                                        If bSomethingFound = True Then
                                            Exit For
                                        End If
                                    Next oFile

                                    If bSomethingFound = True Then
                                        Exit For
                                    End If

                                Next

                                If bSomethingFound = True Then
                                    Exit For
                                End If

                            End If
                        Next oClient

                        ' Every client is handled. Saved report data is dropped when it was saved
                        ' for this run, and the loop ends without building another report.
                        If bNoMoreClients Then
                            ' No more Clients to report
                            If bLogReports Then
                                oBabelLog.Heading = "PelnoVik info: "
                                oBabelLog.AddLogEvent("BabelReport.RunReport: Ikke flere klienter " & iReportNumber.ToString, 8)
                            End If

                            If bReportOnDatabase Then
                                If bSavebeforeReport Then
                                    oBabelFiles.RemoveReportData()
                                End If
                            End If
                            Exit Do
                        Else
                            If bLogReports Then
                                oBabelLog.Heading = "PelnoVik info: "
                                oBabelLog.AddLogEvent("BabelReport.RunReport: Funnet ny klient " & oClient.ClientNo, 8)
                            End If
                        End If
                    End If
                End If

                If bLog Then
                    oBabelLog.Heading = "PelnoVik info: "
                    oBabelLog.AddLogEvent("BabelReport.RunReport: Før ArViewer.Show. Rapport " & iReportNumber.ToString, 8)
                End If

                ' A report number of zero or less builds nothing in this pass.
                If iReportNumber > 0 Then

                    bEmptyReport = False
                    ' Several numbers share a report class: 11 and 912 use rp_003, 507 and 508 use
                    ' rp_504, 512 uses rp_510, 1002 uses rp_002 and 1003 uses rp_1002_Melvario.
                    ' They differ by the ReportNumber and settings passed below.
                    Select Case iReportNumber

                        Case 1 ' Batches/totals
                            myReport = New rp_001_Batches
                        Case 2 ' Payments
                            myReport = New rp_002_Payment
                        Case 3 ' PaymentInvoice(After match)
                            myReport = New rp_003_PaymentInvoice
                            ' This special code forces selected-item grouping for report 3; the
                            ' field stays True afterwards.
                            If sSpecial = "QUANERIA_AML" Then
                                bReportOnSelectedItems = True
                            End If

                        Case 4 ' Incoming OCR
                            myReport = New rp_004_IncomingOCR

                        Case 5 ' Incoming FIK
                            myReport = New rp_005_IncomingFIK
                        Case 7 ' Incoming ACH Lockbox
                            myReport = New rp_007_IncomingACHLockbox

                        Case 11
                            myReport = New rp_003_PaymentInvoice

                        Case 12 ' CONTRL
                            myReport = New rp_012_CONTRL

                        Case 503 ' Cremul, unmatched
                            myReport = New rp_503_Cremul_Unmatched
                            If bLogReports Then
                                oBabelLog.Heading = "PelnoVik info: "
                                oBabelLog.AddLogEvent("BabelReport.RunReport: laget ny instans av rapport " & iReportNumber.ToString, 8)
                            End If

                        Case 504 ' Matched cremul
                            myReport = New rp_504_Cremul_Matched
                            If bLogReports Then
                                oBabelLog.Heading = "PelnoVik info: "
                                oBabelLog.AddLogEvent("BabelReport.RunReport: laget ny instans av rapport " & iReportNumber.ToString, 8)
                            End If
                        Case 505 ' Cremul control
                            myReport = New rp_505_Cremul_Control
                        Case 506 ' Matching summary
                            myReport = New rp_506_Matching_summary

                        Case 507
                            myReport = New rp_504_Cremul_Matched

                        Case 508
                            myReport = New rp_504_Cremul_Matched

                        Case 510 '(Day totals)
                            myReport = New rp_510_DayTotals

                        Case 512 '(Cremul total)
                            myReport = New rp_510_DayTotals

                        Case 603 '(AML-report)
                            myReport = New rp_603_AML_Report

                        Case 912 '(Profile report)
                            myReport = New rp_003_PaymentInvoice
                        Case 950 '(PostalReports)
                            ' Report 950 exists only for one special code; with any other code it
                            ' is treated as an unknown number.
                            If sSpecial = "RALNOFEN_CREMUL" Then
                                myReport = New rp_1005_RalnoFen_CREMUL
                            Else
                                Throw New System.Exception(LRS(13012, iReportNumber.ToString))
                            End If
                        Case 952 '(Statistics)
                            myReport = New rp_952_Statistics
                        Case 990 '(Clients)
                            myReport = New rp_990_Clients
                        Case 992 '(Visma detail)
                            myReport = New rp_992_GalbemexDetail
                            ' Marks a report whose data source is the external client table loaded
                            ' further down.
                            bTotalReport = True
                        Case 1001 '(Autogiro)
                            myReport = New rp_1001_Matched_KID
                        Case 1002
                            myReport = New rp_002_Payment
                            bTotalReport = True
                        Case 1003
                            myReport = New rp_1002_Melvario
                            bTotalReport = False
                        Case 1010 '(VISMA)
                            myReport = New rp_1010_Visma
                            bTotalReport = True
                        Case Else
                            ' unknown report number
                            Throw New System.Exception(LRS(13012, iReportNumber.ToString))
                    End Select

                    ' decide wether to use the report's own SQL or the standard SQL-statement
                    If (bSpecialReport) And (bVismaIntegrator) Then
                        ' A special report with a profile in use takes the row's SQL verbatim.
                        ' Otherwise a database report uses the row's SQL with @?@ turned into
                        ' quotes, or the SQL generated from number, break level, OCR and save
                        ' flags and client. A non-database report leaves sMySQL unchanged.
                        sMySQL = sMyReportSQL
                    ElseIf bReportOnDatabase Then
                        If bActivateSpecialSQL Then
                            ' use the sMyReportSQL
                            sMySQL = Replace(sMyReportSQL, "@?@", "'")
                        Else
                            sMySQL = RetrieveSQLForReports(iSQLServer, CStr(iReportNumber), iBreakLevel, bIncludeOCR, bSavebeforeReport, sMyCLIENTNO, "", "", "", "")
                        End If
                    End If

                    If sMySQL Is Nothing Then
                        myReport.BreakLevel = iBreakLevel
                    Else
                        ' With special SQL containing AS BreakField in any letter case, such as
                        ' SELECT ClientNo AS BreakField, the report gets break level 999;
                        ' otherwise it gets the configured level.
                        If bReportOnDatabase And bActivateSpecialSQL And sMySQL.IndexOf("AS BreakField", 0, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                            ' Special break after individual client
                            myReport.BreakLevel = 999
                        Else
                            myReport.BreakLevel = iBreakLevel
                        End If
                    End If
                    ' The report is late bound as Object, so each property assigned below must
                    ' exist on every report class chosen above, or the assignment throws at run
                    ' time.
                    myReport.ReportName = sHeading

                    myReport.Special = sSpecial

                    myReport.UseLongDate = bUseLongDate

                    myReport.ReportNumber = iReportNumber
                    myReport.ReportFromDatabase = bReportOnDatabase
                    '09.06.2021
                    myReport.PrintReport = bPrinter
                    myReport.PrinterName = sPrinterName
                    myReport.AskForPrinter = bAskForPrinter

                    If iReportNumber = 503 And bLogReports Then
                        myReport.babelLog = oBabelLog
                    End If

                    ' These five reports are limited to one client only in per-client mode.
                    If iReportNumber = 503 Or iReportNumber = 504 Or iReportNumber = 3 Or iReportNumber = 1 Or iReportNumber = 1001 Then
                        If bClientPassed Then
                            myReport.ClientNumber = sMyCLIENTNO
                        End If
                    End If

                    If bLogReports Then
                        oBabelLog.Heading = "PelnoVik info: "
                        oBabelLog.AddLogEvent("BabelReport.RunReport: Satt verdier i rapport " & iReportNumber.ToString, 8)
                    End If

                    ' for grouping items based on selected items in tmp-table
                    If iReportNumber = 1 Or iReportNumber = 2 Or iReportNumber = 3 Or iReportNumber = 503 Then
                        If bReportOnSelectedItems Then
                            myReport.ReportOnSelectedItems = True
                        Else
                            myReport.ReportOnSelectedItems = False
                        End If
                    End If

                    ' Report 912 always works on selected items, whatever the property says.
                    If iReportNumber = 912 Then
                        myReport.ReportOnSelectedItems = True
                    End If

                    If bLogReports Then
                        oBabelLog.Heading = "PelnoVik info: "
                        oBabelLog.AddLogEvent("BabelReport.RunReport: Rett før IsThisVismaIntegrator " & iReportNumber.ToString, 8)
                    End If

                    ' Total reports load the external client table into dataTable. The connection
                    ' opens before the inner Try, and its Finally closes it even when Fill fails.
                    If bTotalReport Then

                        If bLogReports Then
                            oBabelLog.Heading = "PelnoVik info: "
                            oBabelLog.AddLogEvent("BabelReport.RunReport: Etter IsThisVismaIntegrator " & iReportNumber.ToString, 8)
                        End If

                        ' Without a connection string the report fails with a localized message
                        ' that carries the report number.
                        If EmptyString(sVISMA_ConnectionString) Then
                            Throw New System.Exception(LRSCommon(30052, iReportNumber.ToString))
                        End If
                        ' set up a connection against the Visma integration database;
                        MyOleDbConnection = New System.Data.OleDb.OleDbConnection
                        MyOleDbCommand = New System.Data.OleDb.OleDbCommand
                        MyOleDataAdapter = New System.Data.OleDb.OleDbDataAdapter
                        dataTable = New DataTable()
                        MyOleDbConnection.ConnectionString = sVISMA_ConnectionString
                        MyOleDbConnection.Open()
                        Try

                        ' Example: a database name BBData gives Select * FROM BBData.dbo.bbClient.
                        MyOleDbCommand.CommandText = "Select * FROM " & sVISMA_BBDB & ".dbo.bbClient"
                        MyOleDbCommand.Connection = MyOleDbConnection

                        MyOleDataAdapter.SelectCommand = MyOleDbCommand

                        dataTable.TableName = "bbClient"

                        ' fill table from DB
                        MyOleDataAdapter.Fill(dataTable)
                        Finally
                            MyOleDbConnection.Close()
                        End Try

                    Else

                        If bLogReports Then
                            oBabelLog.Heading = "PelnoVik info: "
                            oBabelLog.AddLogEvent("BabelReport.RunReport: Etter IsThisVismaIntegrator " & iReportNumber.ToString, 8)
                        End If

                        ' Other reports read the application database through the connection
                        ' string from FindBBConnectionString.
                        sMyConnectionString = FindBBConnectionString(True)

                        myOleDbDataSource.ConnectionString = sMyConnectionString

                    End If

                    ' Database reports run the chosen SQL, and the engine flag goes to the report
                    ' as well.
                    If bReportOnDatabase Then

                        myOleDbDataSource.SQL = sMySQL

                        myReport.DataSource = myOleDbDataSource
                        ' 13.04.2020
                        myReport.SQLServer = iSQLServer

                    Else
                        ' Non-database reports get a Company query as data source, or the client
                        ' table for total reports, and read payments from BabelFiles.
                        myOleDbDataSource.SQL = "SELECT * FROM Company"

                        If bTotalReport Then
                            myReport.DataSource = dataTable
                        Else
                            myReport.DataSource = myOleDbDataSource
                        End If

                        ' Only these numbers, plus 1003 and 12 below, run without the database.
                        ' Numbers 5, 7, 505, 506, 507, 510, 512, 603 and 952 reach the final Else
                        ' and are neither run nor delivered.
                        If iReportNumber = 1 Or iReportNumber = 2 Or iReportNumber = 3 Or iReportNumber = 4 Or iReportNumber = 11 Or iReportNumber = 503 _
                            Or iReportNumber = 504 Or iReportNumber = 508 Or iReportNumber = 912 Or iReportNumber = 950 Or iReportNumber = 990 _
                            Or iReportNumber = 992 Or iReportNumber = 1001 Or iReportNumber = 1002 Or iReportNumber = 1010 Then

                            ' sMyCLIENTNO is set only by the per-client search.
                            myReport.clientnumber = sMyCLIENTNO
                            myReport.BabelFiles = Me.oBabelFiles
                            myReport.SQLServer = iSQLServer
                            If bIncludeOCR Then
                                myReport.IncludeOCR = True
                            Else
                                myReport.IncludeOCR = False
                            End If
                            If bLogReports Then
                                oBabelLog.Heading = "PelnoVik info: "
                                oBabelLog.AddLogEvent("BabelReport.RunReport: Populert myReport for " & iReportNumber.ToString, 8)
                            End If

                        ElseIf iReportNumber = 1003 Then
                            myReport.BabelFiles = oBabelFiles
                            myReport.SQLServer = iSQLServer
                        ElseIf iReportNumber = 12 Then
                            ' CONTRL
                        Else
                            ' Skips running and delivery. bGoOn is never set back, so any later
                            ' pass of this call is skipped as well.
                            bGoOn = False
                        End If
                    End If

                    If bGoOn Then

                        If bLogReports Then
                            oBabelLog.Heading = "PelnoVik info: "
                            oBabelLog.AddLogEvent("BabelReport.RunReport: Før myReport.Run", 8)
                        End If

                        ' Generates the report's Document, which the preview and every export
                        ' below use.
                        myReport.Run()

                        If bLogReports Then
                            oBabelLog.Heading = "PelnoVik info: "
                            oBabelLog.AddLogEvent("BabelReport.RunReport: Etter myReport.Run", 8)
                        End If

                        ' An empty report suppresses preview, export and mail below.
                        If myReport.EmptyReport Then
                            bEmptyReport = True

                            If bLogReports Then
                                oBabelLog.Heading = "PelnoVik info: "
                                oBabelLog.AddLogEvent("BabelReport.RunReport: Tom rapport", 8)
                            End If

                        ElseIf iReportNumber = 505 Then
                            ' For report 505 any content counts as an error. It is logged with the
                            ' export filename, shown in a message box unless silent, and makes
                            ' this method return False, which stops RunReports.
                            If bLog Then
                                oBabelLog.Heading = "PelnoVik error: "
                                If Len(sExportType) > 0 And Not EmptyString(sExportFilename) Then
                                    sLogFilename = sExportFilename
                                Else
                                    sLogFilename = ""
                                End If
                                oBabelLog.AddLogEvent("BabelReport.RunReport: " & LRS(13010, sLogFilename), vbLog.vbLogging.LogErrorLevel.Error)
                            End If

                            If Not bBBIsInSilentMode Then
                                MsgBox(Replace(LRS(13010), "%1", "") & vbCrLf & LRS(10015), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, LRS(13011))
                            End If

                            bReturnValue = False

                        End If

                        ' Saved report data is removed right after the run. In per-client mode it
                        ' stays for the next client's report and is removed once no client is
                        ' left.
                        If bReportOnDatabase Then
                            If bSavebeforeReport Then
                                If bClientPassed = False Then
                                    oBabelFiles.RemoveReportData()
                                End If
                            End If
                        End If

                        ' Preview needs Preview set, no silent mode and a non-empty report. In
                        ' per-client mode it also needs a client with payments.
                        If bPreview And Not bBBIsInSilentMode And (bClientPassed = False Or (bClientPassed = True And bSomethingFound = True)) And Not bEmptyReport Then

                            If bLogReports Then
                                oBabelLog.Heading = "PelnoVik info: "
                                oBabelLog.AddLogEvent("BabelReport.RunReport: Skal vise rapport på skjerm.", 8)
                            End If
                            ' New viewer per preview. ShowDialog blocks until the user closes it;
                            ' the wait cursor then returns for the rest of the run.
                            arView = New arBBView
                            arView.SetDocument(myReport)

                            ' 2 special reports are shown in landscape;
                            If iReportNumber = 950 And sSpecial = "RALNOFEN_CREMUL" Then
                                arView.SetPageOrientation_ToLandscape()
                            End If
                            If iReportNumber = 1003 Then
                                arView.SetPageOrientation_ToLandscape()
                            End If

                            If oOwnerForm Is Nothing Then
                                arView.ShowDialog()
                            Else
                                arView.ShowDialog(oOwnerForm)
                            End If
                            arView = Nothing
                            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                        End If

                        ' Receivers are resolved in this order: addresses already in
                        ' aEMailAddresses, then the row's eMailAddresses list, then the
                        ' notification tables for the current client.
                        If bEmail Then
                            Dim iNumberOfReceivers As Integer
                            Dim iStartCounter As Integer
                            Dim iPosition As Integer
                            With Me
                                iNumberOfReceivers = 0
                                iStartCounter = 1
                                If Not Array_IsEmpty(.aEMailAddresses) Then
                                    ' receivers are already added
                                Else
                                    ' iMyClientID is set only by the per-client loop, so outside
                                    ' it this query asks for Client_ID 0. It runs on its own DAL
                                    ' connection.
                                    If EmptyString(sEMailAddresses) Then
                                        'Get all mailaddresses for the client from Notification and ClientNotifications
                                        sMySQL = "SELECT N.EMail_Adress FROM Notification N, ClientNotifications CN WHERE CN.Notification_ID = N.Notification_ID AND CN.Client_ID = " & iMyClientID.ToString & " AND CN.Company_ID = " & iMyCompanyID.ToString
                                        Dim oNotificationDal As New DAL
                                        oNotificationDal.TypeOfDB = DAL.DatabaseType.BBDB
                                        If Not oNotificationDal.ConnectToDB() Then
                                            Throw New System.Exception(oNotificationDal.ErrorMessage)
                                        End If
                                        Try
                                        oNotificationDal.SQL = sMySQL
                                        ' Starts at -1 so the first record lands at index 0. With
                                        ' no records the array stays empty.
                                        iNumberOfReceivers = -1
                                        If oNotificationDal.Reader_Execute() Then

                                            Do While oNotificationDal.Reader_ReadRecord
                                                iNumberOfReceivers = iNumberOfReceivers + 1
                                                ReDim Preserve .aEMailAddresses(iNumberOfReceivers)
                                                .aEMailAddresses(iNumberOfReceivers) = oNotificationDal.Reader_GetString("EMail_Adress")

                                            Loop

                                        Else

                                            Throw New System.Exception(LRSCommon(45002) & oNotificationDal.ErrorMessage)

                                        End If
                                        Finally
                                            oNotificationDal.Close()
                                        End Try

                                    Else
                                        ' Splits on semicolons and trims each part. Example: a@x;
                                        ' b@y gives a@x and b@y, while a trailing semicolon as in
                                        ' a@x; leaves an empty last slot that is cut away, giving
                                        ' one receiver.
                                        Do While True
                                            ' Searches the rest of the string from iStartCounter.
                                            ' iPosition is relative to that rest, so adding it to
                                            ' iStartCounter moves just past the semicolon: in
                                            ' a@x;b@y the first ; is at 4, and the next part
                                            ' starts at 5.
                                            iPosition = InStr(Mid(sEMailAddresses, iStartCounter), ";", CompareMethod.Text)
                                            ReDim Preserve .aEMailAddresses(iNumberOfReceivers)
                                            If iPosition > 0 Then
                                                .aEMailAddresses(iNumberOfReceivers) = Trim(Mid(sEMailAddresses, iStartCounter, iPosition - 1))
                                                iStartCounter = iStartCounter + iPosition
                                                iNumberOfReceivers = iNumberOfReceivers + 1
                                            Else
                                                .aEMailAddresses(iNumberOfReceivers) = Trim(Mid(sEMailAddresses, iStartCounter))
                                                ' An empty last part is dropped unless it is the
                                                ' only one, so an all-blank list leaves a single
                                                ' empty receiver.
                                                If .aEMailAddresses(iNumberOfReceivers) = "" And iNumberOfReceivers > 0 Then
                                                    ReDim Preserve .aEMailAddresses(iNumberOfReceivers - 1)
                                                End If
                                                Exit Do
                                            End If
                                        Loop

                                    End If
                                End If

                            End With
                        End If

                        ' Delivery needs either an export type with a filename or mail with
                        ' receivers, and a non-empty report. And binds tighter than Or, so type
                        ' and filename form one condition.
                        If (Len(sExportType) > 0 And Not EmptyString(sExportFilename) Or (bEmail And Not Array_IsEmpty(aEMailAddresses))) And Not bEmptyReport Then

                            If Len(sExportType) > 0 Then
                                ' 24.01.2023
                                If Len(sExportFilename) - Len(Replace(sExportFilename, "%", "")) > 1 Then
                                    sFilename = ReplaceDateTimeStamp((sExportFilename), True)
                                Else
                                    sFilename = sExportFilename
                                End If

                                ' § takes precedence over £. Only the first § becomes the client
                                ' number and any further § are removed, so Rep_§_§.pdf for client
                                ' 1234 gives Rep_1234_.pdf. Without §, every £ becomes the trimmed
                                ' client name.
                                If bClientPassed And bSomethingFound Then
                                    If Len(sFilename) - Len(Replace(sFilename, "§", "")) > 0 Then
                                        ' insert clientno where ever the first §-sign is
                                        sFilename = Replace(sFilename, "§", sMyCLIENTNO, 1, 1)
                                        sFilename = Replace(sFilename, "§", "")
                                    Else
                                        ' 20.07.2018 - added possibility to replace £ with the client's name
                                        sFilename = Replace(sFilename, "£", oClient.Name.Trim)
                                    End If

                                End If

                                If bLogReports Then
                                    oBabelLog.Heading = "PelnoVik info: "
                                    oBabelLog.AddLogEvent("BabelReport.RunReport: Lag fil:" & sFilename, 8)
                                End If

                                ' Postal report numbers skip the folder check here, and so does a
                                ' name that still holds § or £. Any other name has its folder part
                                ' checked: C:\Out\Rep.pdf checks C:\Out\.
                                If iReportNumber = 950 Or iReportNumber = -950 Or iReportNumber = 951 Or iReportNumber = -951 Then
                                    ' Changed 16.06.2008
                                    ' Do the checking on export_report in postalreports.vb and rp_951.vb

                                ElseIf InStr(sFilename, "§") > 0 Or InStr(sFilename, "£") > 0 Then
                                    ' If § or £ are still in the filename, we'll accept this

                                Else
                                    iResult = CheckFolder(Left$(sFilename, InStrRev(sFilename, "\")), ErrorMessageType.Use_ERR_Raise, True, LRS(13009), False, bBBIsInSilentMode)
                                End If
                                ' A CheckFolder result above 1 aborts with error 13006, naming the
                                ' file and the result code.
                                If iResult > 1 Then
                                    Err.Raise(13006, , LRS(13006, sFilename) & " (" & Trim(Str(iResult)) & ")")
                                End If
                            End If


                            If Not bClientPassed Or (bClientPassed And bSomethingFound) Then

                                If bLog Then
                                    oBabelLog.Heading = "PelnoVik info: "
                                    oBabelLog.AddLogEvent("BabelReport.RunReport: Før start av rapport til PDF, RTF, etc. Rapport " & iReportNumber, 8)
                                End If

                            End If

                            If Len(sExportType) > 0 And Not EmptyString((sExportFilename)) Or (bEmail And Not Array_IsEmpty(aEMailAddresses)) Then
                                ' Under Option Compare Text the export-type cases match in any
                                ' letter case.
                                Select Case sExportType
                                    Case "PDF"

                                        If (pdfExport Is Nothing) Then
                                            pdfExport = New DataDynamics.ActiveReports.Export.Pdf.PdfExport
                                        End If

                                        If sExportType = "EMAIL" Then
                                            pdfExport.Export(myReport.Document, sTmpPDF)
                                        Else
                                            pdfExport.Export(myReport.Document, sFilename)
                                        End If

                                        ' The PDF branch releases the report here; the end-of-pass
                                        ' cleanup then skips it because it is Nothing.
                                        myReport.document.dispose()
                                        myReport.dispose()
                                        myReport = Nothing
                                        pdfExport = Nothing

                                        If bLogReports Then
                                            oBabelLog.Heading = "PelnoVik info: "
                                            oBabelLog.AddLogEvent("BabelReport.RunReport: Skrevet PDF-rapport.", 8)
                                        End If

                                    Case "RTF"
                                        If (rtfExport Is Nothing) Then
                                            rtfExport = New DataDynamics.ActiveReports.Export.Rtf.RtfExport
                                        End If
                                        rtfExport.Export(myReport.Document, sFilename)
                                        rtfExport = Nothing

                                    Case "TXT"
                                        If (txtExport Is Nothing) Then
                                            txtExport = New DataDynamics.ActiveReports.Export.Text.TextExport
                                        End If
                                        ' Text export separates pages with three line breaks and
                                        ' drops blank lines.
                                        txtExport.PageDelimiter = vbCrLf & vbCrLf & vbCrLf
                                        txtExport.SuppressEmptyLines = True
                                        txtExport.Export(myReport.Document, sFilename)
                                        txtExport = Nothing

                                    Case "HTML"
                                        If (htmlExport Is Nothing) Then
                                            htmlExport = New DataDynamics.ActiveReports.Export.Html.HtmlExport
                                        End If

                                        ' HTML export keeps page margins and uses the library's
                                        ' multi-page mode.
                                        htmlExport.IncludePageMargins = True
                                        htmlExport.MultiPage = True

                                        htmlExport.Export(myReport.Document, sFilename)
                                        htmlExport = Nothing

                                    Case "TIFF"
                                        If (tiffExport Is Nothing) Then
                                            tiffExport = New DataDynamics.ActiveReports.Export.Tiff.TiffExport
                                        End If

                                        tiffExport.Export(myReport.Document, sFilename)
                                        tiffExport = Nothing

                                    Case "XLS"

                                        If (xlsExport Is Nothing) Then
                                            xlsExport = New DataDynamics.ActiveReports.Export.Xls.XlsExport
                                        End If

                                        xlsExport.Export(myReport.Document, sFilename)
                                        xlsExport = Nothing

                                End Select
                                ' Without an export filename, a PDF is written to the temporary
                                ' path and attached. Otherwise the exported file itself, of
                                ' whatever type, becomes the attachment.
                                If bEmail Then
                                    If EmptyString(sFilename) Then

                                        If (pdfExport Is Nothing) Then
                                            pdfExport = New DataDynamics.ActiveReports.Export.Pdf.PdfExport
                                        End If

                                        pdfExport.Export(myReport.Document, sTmpPDF)

                                        pdfExport = Nothing

                                    Else
                                        sTmpPDF = sFilename

                                    End If

                                    ' Mail is sent only when BabelFiles has a profile. After
                                    ' sending, the receivers are cleared so the next pass or
                                    ' report resolves them again; without a profile nothing is
                                    ' sent and the receivers stay.
                                    If (oBabelFiles.VB_Profile IsNot Nothing) Then
                                        ReportSendMail()
                                        If bLog Then
                                            oBabelLog.Heading = "PelnoVik info: "
                                            oBabelLog.AddLogEvent("BabelReport.ReportSendMail: Successfully sent mail, reportnumber " & iReportNumber, 8)
                                        End If
                                        aEMailAddresses = Nothing
                                    End If
                                End If
                                If bLog Then
                                    oBabelLog.Heading = "PelnoVik info: "
                                    oBabelLog.AddLogEvent("BabelReport.RunReport: Etter rapport til PDF, RTF, etc. Rapport " & iReportNumber, 8)
                                End If
                            End If
                        End If

                    End If  ' bGoOn = True

                    If bLogReports Then
                        oBabelLog.Heading = "PelnoVik info: "
                        oBabelLog.AddLogEvent("BabelReport.RunReport: Ferdig med rapport", 8)
                    End If

                    ' End-of-pass cleanup releases the report and, for total reports, the external
                    ' table and OleDb objects; the next pass recreates them.
                    myOleDbDataSource = Nothing
                    If Not myReport Is Nothing Then
                        myReport.document.dispose()
                        myReport.dispose()
                        myReport = Nothing
                    End If

                    If bTotalReport Then
                        If Not dataTable Is Nothing Then
                            dataTable.Dispose()
                            dataTable = Nothing
                        End If
                        If Not MyOleDataAdapter Is Nothing Then
                            MyOleDataAdapter.Dispose()
                            MyOleDataAdapter = Nothing
                        End If
                        If Not MyOleDbCommand Is Nothing Then
                            MyOleDbCommand.Dispose()
                            MyOleDbCommand = Nothing
                        End If
                        If Not MyOleDbConnection Is Nothing Then
                            MyOleDbConnection.Dispose()
                            MyOleDbConnection = Nothing
                        End If
                    End If

                    ' Only per-client mode with a client found loops again to pick the next
                    ' unflagged client.
                    If Not bClientPassed Or Not bSomethingFound Then
                        Exit Do
                    End If

                End If
            Loop

            ' Resets every client's tmpFlag so the next RunReport call starts with all clients
            ' unhandled.
            If bClientPassed Then
                For Each oClient In oBabelFiles.VB_Profile.FileSetups(oBabelFiles.Item(1).VB_FileSetupID).Clients
                    oClient.tmpFlag = 0
                Next
            End If

        End If ' bGoOn Then

        If bLog Then
            oBabelLog.Heading = "PelnoVik info: "
            oBabelLog.AddLogEvent("BabelReport.RunReport: Siste linje i RunReport. Rapport " & iReportNumber, 8)
        End If

        Return bReturnValue

    End Function

    ''' <summary>
    ''' Sends one mail with the file at sTmpPDF attached, to every address in aEMailAddresses, using
    ''' sender and SMTP settings from the BabelFiles profile. It returns True once Send returns, and
    ''' send errors propagate to RunReport. The caller must fill aEMailAddresses first, because the
    ''' loop runs from 0 to its upper bound.
    ''' </summary>
    Private Function ReportSendMail() As Boolean
        Dim oMyMail As New vbMail

        ' SMTP is used when the profile asks for it. The host is assigned only when the profile's
        ' host is non-blank.
        If oBabelFiles.VB_Profile.EmailSMTP Then
            oMyMail.EMail_SMTP = True
            If Len(Trim$(oBabelFiles.VB_Profile.EmailSMTPHost)) > 0 Then
                oMyMail.EMail_SMTP = True
                oMyMail.eMailSMTPHost = oBabelFiles.VB_Profile.EmailSMTPHost
            End If
        Else
            oMyMail.EMail_SMTP = False
        End If

        oMyMail.eMailSender = oBabelFiles.VB_Profile.EmailSender
        oMyMail.eMailSenderDisplayName = oBabelFiles.VB_Profile.EmailDisplayName
        oMyMail.BBIsInSilentMode = bBBIsInSilentMode

        Dim iCount As Integer
        For iCount = 0 To UBound(aEMailAddresses)
            oMyMail.AddReceivers(aEMailAddresses(iCount))
        Next iCount

        ' One special code gets only today's date in day/month/year form in the subject; other
        ' codes get Now in the current culture's date and time format.
        If sSpecial = "LORNEZO" Then
            oMyMail.Subject = "PelnoVik " & sHeading & " - " & Format(Date.Today, "dd/MM/yyyy")

        Else
            oMyMail.Subject = "PelnoVik " & sHeading & " - " & Now()
        End If

        ' The attachment path is whatever RunReport last put in sTmpPDF: the temporary PDF or the
        ' export file.
        oMyMail.AddAttachment(sTmpPDF)

        ' AML changed text 04.05.2023
        oMyMail.Body = LRS(60200)
        oMyMail.Send()

        oMyMail = Nothing
        Return True

    End Function

    Private Function CalculateReport506() As Object

    End Function

End Class
