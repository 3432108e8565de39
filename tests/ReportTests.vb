' The core's reports (BabelReport and the rp_* reports through the ActiveReports stand-in) on a
' Telepay file of three payments imported by the core's own import: exported to text from the
' program's database, previewed, and refused for a report number the program has no report for.
Imports Xunit

Friend Module ReportData

    Friend ReadOnly Amounts() As Long = {125000, 30050, 9999}

    ' A new program database from Profile.sql with the profile that the setup screens save (company
    ' 1, a Telepay file setup, one client and its account), named as the program's start names it.
    Friend Function NewProfile() As valdeNia.Profile
        Environment.SetEnvironmentVariable("BabelBase", IO.Path.Combine(IO.Path.GetTempPath(), "Profile" & Guid.NewGuid.ToString("N") & ".mdb"))
        Execute(IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Profile.sql")) &
                    "INSERT INTO Company (Company_ID, Name) VALUES (1, 'Nordlys');" &
                    "INSERT INTO FileSetup (Company_ID, FileSetup_ID, Format_ID, EnumID, Bank_ID, ShortName) VALUES (1, 1, 4, " & CInt(valdeNia.BabelFiles.FileType.Telepay) & ", 0, 'Telepay');" &
                    "INSERT INTO FileSetup2 (Company_ID, FileSetup_ID2) VALUES (1, 1);" &
                    "INSERT INTO Client (Company_ID, Client_ID, ClientNo, Name) VALUES (1, 1, '1001', 'Nordlys');" &
                    "INSERT INTO ClientFormat (Company_ID, ClientFormat_ID, Client_ID, FormatIn, FormatOut) VALUES (1, 1, 1, 1, 1);" &
                    "INSERT INTO Account (Company_ID, Account_ID, Client_ID, Account) VALUES (1, 1, 1, '15030012345');")
        Dim oProfile As New valdeNia.Profile
        oProfile.Load(1)
        Return oProfile
    End Function

    ' Runs SQL on the program's database, as the setup screens store their rows.
    Friend Sub Execute(ByVal sSQL As String)
        Using c As Data.Common.DbConnection = Data.Common.DbProviderFactories.GetFactory("Mono.Data.Sqlite").CreateConnection
            c.ConnectionString = "Data Source=" & Environment.GetEnvironmentVariable("BabelBase")
            c.Open()
            Using k As Data.Common.DbCommand = c.CreateCommand
                k.CommandText = sSQL
                k.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' A Telepay record: the 40-character header, the record type and the fields at their positions.
    Private Function Record(ByVal sType As String, ByVal ParamArray aFields() As Object) As String
        Dim c() As Char = ("AH200TBII0315000001        00000000000" & "04" & sType).PadRight(320).ToCharArray()
        For i As Integer = 0 To aFields.Length - 1 Step 2
            CStr(aFields(i + 1)).CopyTo(0, c, CInt(aFields(i)) - 1, CStr(aFields(i + 1)).Length)
        Next
        Return New String(c)
    End Function

    ' Imports a Telepay file of one payment (BETFOR21) and one invoice (BETFOR23) per amount, as the
    ' program imports a file of its profile's file setup.
    Friend Function ImportedFile(ByVal oProfile As valdeNia.Profile) As valdeNia.BabelFiles
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "telepay_" & Guid.NewGuid.ToString("N") & ".txt")
        Dim aRecords As New List(Of String)
        aRecords.Add(Record("BETFOR00", 49, "00987654321", 71, "0001", 81, "0315"))
        For i As Integer = 0 To Amounts.Length - 1
            aRecords.Add(Record("BETFOR21", 49, "00987654321", 60, "15030012345", 71, (i * 2 + 2).ToString("0000"), 75, (i + 1).ToString("000000"), 81, "240320", 87, "Own ref " & (i + 1), 118, "6001234567" & (i + 1), 129, "Receiver " & (i + 1), 159, "Street " & (i + 1), 219, "0150", 223, "Oslo", 264, "601"))
            aRecords.Add(Record("BETFOR23", 49, "00987654321", 60, "15030012345", 71, (i * 2 + 3).ToString("0000"), 75, (i + 1).ToString("000000"), 81, "Invoice " & (i + 1), 228, "Inv own " & (i + 1), 258, Amounts(i).ToString("000000000000000"), 273, "D"))
        Next
        aRecords.Add(Record("BETFOR99", 49, "00987654321", 71, (Amounts.Length * 2 + 2).ToString("0000"), 81, "0315"))
        IO.File.WriteAllLines(sFile, aRecords.SelectMany(Function(r) {r.Substring(0, 80), r.Substring(80, 80), r.Substring(160, 80), r.Substring(240, 80)}))

        Dim oBabelFiles As New valdeNia.BabelFiles
        oBabelFiles.VB_Profile = oProfile
        Dim oBabelFile As valdeNia.BabelFile = oBabelFiles.Add("")
        oBabelFile.VB_Profile = oProfile
        oBabelFile.VB_FileSetupID = 1
        oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.Telepay
        oBabelFile.FilenameIn = sFile
        Assert.Equal(1, CInt(oBabelFile.Import()))
        Return oBabelFiles
    End Function

    ' A report run from memory, as the viewer's report dialog runs one, exported to a text file;
    ' sSpecial is the report's special layout, if any.
    Friend Function TextReport(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal iReportNumber As Integer, Optional ByVal sSpecial As String = Nothing) As String
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "report_" & Guid.NewGuid.ToString("N") & ".txt")
        Dim oReport As New valdeNia.BabelReport
        oReport.BabelFiles = oBabelFiles
        oReport.ReportNumber = iReportNumber
        oReport.Special = sSpecial
        oReport.ExportType = "TXT"
        ' The program's paths: it finds the folder before the last backslash.
        oReport.ExportFilename = sFile.Replace("/", "\")
        oReport.BBIsInSilentMode()
        Assert.True(oReport.RunReport())
        Return IO.File.ReadAllText(sFile)
    End Function

End Module

Public Class ReportTests

    ' Report 2 (payments) as the program runs a file setup's reports after import, from its Reports
    ' row: on the database, the imported payments are saved, read back through the report's SQL
    ' and exported as text, each payment with its amount and under them their count and sum.
    <Fact>
    Public Sub PaymentReport_FromItsReportsRow_ListsThePaymentsAndTheirTotal()
        Dim oBabelFiles As valdeNia.BabelFiles = ReportData.ImportedFile(ReportData.NewProfile())
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "report_" & Guid.NewGuid.ToString("N") & ".txt")
        ReportData.Execute("INSERT INTO Reports (Company_ID, FileSetup_ID, Report_ID, ReportNO, ReportWhen, ExportType, ExportFilename, Heading, ReportOnDatabase, SaveBeforeReport) " &
            "VALUES (1, 1, 1, 2, " & CInt(valdeNia.BabelFiles.ReportTime.After_Import) & ", 'TXT', '" & sFile.Replace("/", "\") & "', 'Betalinger', -1, -1)")
        Dim oReport As New valdeNia.BabelReport
        oReport.BabelFiles = oBabelFiles
        oReport.VB_ReportTime = valdeNia.BabelFiles.ReportTime.After_Import
        oReport.BBIsInSilentMode()

        Assert.True(oReport.RunReports(1))

        Dim aLines() As String = IO.File.ReadAllLines(sFile)
        Assert.Contains("Betalinger", aLines(0))
        Assert.Contains(aLines, Function(s) s.StartsWith("Receiver 1") AndAlso s.EndsWith("NOK    1,250.00"))
        Assert.Contains(aLines, Function(s) s.StartsWith("Receiver 2") AndAlso s.EndsWith("NOK      300.50"))
        Assert.Contains(aLines, Function(s) s.StartsWith("Receiver 3") AndAlso s.EndsWith("NOK       99.99"))
        Assert.Contains(" 3 ", aLines.Single(Function(s) s.EndsWith(" 1,650.49")))
    End Sub

    ' Preview: the report's first page in the viewer shows the clients' count and sum (report 990);
    ' the viewer's End tool closes it and the run goes on.
    <Fact>
    Public Sub ClientReport_Preview_ShowsTheTotalsUntilEnd()
        Dim oBabelFiles As valdeNia.BabelFiles = ReportData.ImportedFile(ReportData.NewProfile())
        Dim sPage As String = Nothing
        Dim oReport As New valdeNia.BabelReport
        oReport.BabelFiles = oBabelFiles
        oReport.ReportNumber = 990
        oReport.Preview = True
        oReport.ExportType = ""
        oReport.ExportFilename = ""

        Dim bRan As Boolean
        Dim bDone As Boolean = UiScript.Run(Sub() bRan = oReport.RunReport(),
            UiScript.On("arBBView", Sub(f)
                sPage = UiScript.All(Of Windows.Forms.TextBox)(f).Single().Text
                UiScript.Tool(f, 107)
            End Sub))

        Assert.True(bDone)
        Assert.True(bRan)
        Assert.Matches("\s3\s+1,650\.49", sPage)
    End Sub

    ' A report number with no report (a Reports row of another version) stops the run with 13012.
    <Fact>
    Public Sub UnknownReportNumber_IsRefused()
        Dim oReport As New valdeNia.BabelReport
        oReport.ReportNumber = 4711
        oReport.BBIsInSilentMode()

        Dim oError As Exception = Assert.ThrowsAny(Of Exception)(Function() oReport.RunReport())

        Assert.StartsWith("13012", oError.Message)
    End Sub

    ' Report 990 (clients) from its Reports row, on the payments the database holds for client
    ' 1001, sorted by client (break level 5): the SQL groups the payments per client before it sorts
    ' them, and the client's count and sum are exported.
    <Fact>
    Public Sub ClientReport_OnDatabaseSortedByClient_ListsTheClientsTotal()
        ReportData.NewProfile()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "report_" & Guid.NewGuid.ToString("N") & ".txt")
        ReportData.Execute("INSERT INTO Payment (Company_ID, BabelFile_ID, Batch_ID, Payment_ID, VB_ClientNo, MON_InvoiceAmount) VALUES (1, 1, 1, 1, '1001', 125000), (1, 1, 1, 2, '1001', 30050), (1, 1, 1, 3, '1001', 9999);" &
            "INSERT INTO Reports (Company_ID, FileSetup_ID, Report_ID, ReportNO, ReportWhen, ExportType, ExportFilename, Heading, ReportOnDatabase, ReportSort) " &
            "VALUES (1, 1, 1, 990, " & CInt(valdeNia.BabelFiles.ReportTime.After_Import) & ", 'TXT', '" & sFile.Replace("/", "\") & "', 'Klienter', -1, 5)")
        Dim oReport As New valdeNia.BabelReport
        oReport.VB_ReportTime = valdeNia.BabelFiles.ReportTime.After_Import
        oReport.BBIsInSilentMode()

        Assert.True(oReport.RunReports(1))

        Assert.Matches("\s3\s+1,650\.49", IO.File.ReadAllText(sFile))
    End Sub

    ' Two reports after import, the first mailed to the notification addresses as its row names
    ' none of its own: the second report is exported after it.
    <Fact>
    Public Sub MailedReport_ToTheNotificationAddresses_IsFollowedByTheNextReport()
        Dim oServer As New Servers.SmtpServer
        oServer.Start()
        Try
            Dim oProfile As valdeNia.Profile = ReportData.NewProfile()
            oProfile.EmailSMTP = True
            oProfile.EmailSender = "pelnovik@nordlys.no"
            Dim oBabelFiles As valdeNia.BabelFiles = ReportData.ImportedFile(oProfile)
            Dim sMailed As String = IO.Path.Combine(IO.Path.GetTempPath(), "report_" & Guid.NewGuid.ToString("N") & ".txt")
            Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "report_" & Guid.NewGuid.ToString("N") & ".txt")
            ReportData.Execute("INSERT INTO Notification (Company_ID, Notification_ID, EMail_Adress) VALUES (1, 1, 'clerk@nordlys.no');" &
                "INSERT INTO ClientNotifications (Company_ID, Notification_ID, Client_ID) VALUES (1, 1, 0);" &
                "INSERT INTO Reports (Company_ID, FileSetup_ID, Report_ID, ReportNO, ReportWhen, ExportType, ExportFilename, Heading, EMail) " &
                "VALUES (1, 1, 1, 2, " & CInt(valdeNia.BabelFiles.ReportTime.After_Import) & ", 'TXT', '" & sMailed.Replace("/", "\") & "', 'Betalinger', -1), " &
                "(1, 1, 2, 990, " & CInt(valdeNia.BabelFiles.ReportTime.After_Import) & ", 'TXT', '" & sFile.Replace("/", "\") & "', 'Klienter', 0)")
            Dim oReport As New valdeNia.BabelReport
            oReport.BabelFiles = oBabelFiles
            oReport.VB_ReportTime = valdeNia.BabelFiles.ReportTime.After_Import
            oReport.BBIsInSilentMode()

            Assert.True(oReport.RunReports(1))

            Assert.Equal({"clerk@nordlys.no"}, oServer.Messages().Single().Recipients)
            Assert.Matches("\s3\s+1,650\.49", IO.File.ReadAllText(sFile))
        Finally
            oServer.Stop()
        End Try
    End Sub

    ' Report 510 (day totals) for client 1001 of two clients with day totals: only that client's
    ' totals are read.
    <Fact>
    Public Sub DayTotals_ForOneClient_ListOnlyThatClientsTotals()
        ReportData.NewProfile()
        ReportData.Execute("INSERT INTO Client (Company_ID, Client_ID, ClientNo, Name) VALUES (1, 2, '1002', 'Sorlys');" &
            "INSERT INTO DayTotals (Company_ID, Client_ID, ProdDate, AccountNo, Imported) VALUES (1, 1, '20261201', '15030012345', 125000), (1, 2, '20261201', '15030054321', 30050)")
        Dim sSQL As String = valdeNia.bb_utils.RetrieveSQLForReports(False, "510", 0, True, False, "1001")

        Dim aClients As New List(Of String)
        Using c As Data.Common.DbConnection = Data.Common.DbProviderFactories.GetFactory("Mono.Data.Sqlite").CreateConnection
            c.ConnectionString = "Data Source=" & Environment.GetEnvironmentVariable("BabelBase")
            c.Open()
            Using k As Data.Common.DbCommand = c.CreateCommand
                k.CommandText = sSQL
                Using r As Data.Common.DbDataReader = k.ExecuteReader()
                    While r.Read()
                        aClients.Add(CStr(r("Client")))
                    End While
                End Using
            End Using
        End Using

        Assert.Equal({"1001"}, aClients)
    End Sub

    ' Report 1 (batches) in the special layout with day/month/year dates: the batch's production
    ' date is shown in that order and the report runs to its end.
    <Fact>
    Public Sub BatchReport_WithDayMonthYearDates_ShowsTheProductionDate()
        Dim oBabelFiles As valdeNia.BabelFiles = ReportData.ImportedFile(ReportData.NewProfile())
        Dim sDate As String = oBabelFiles(1).Batches(1).DATE_Production

        Assert.Contains(sDate.Substring(6, 2) & "/" & sDate.Substring(4, 2) & "/" & sDate.Substring(0, 4), ReportData.TextReport(oBabelFiles, 1, "LORNEZO"))
    End Sub

    ' Report 11 (errors) on a file whose own status is an error (12) while its payments carry
    ' none: as the first file of the run, its payments are listed.
    <Fact>
    Public Sub ErrorReport_OnTheFirstFileInError_ListsItsPayments()
        Dim oBabelFiles As valdeNia.BabelFiles = ReportData.ImportedFile(ReportData.NewProfile())
        oBabelFiles.Item(1).StatusCode = "12"

        Dim sReport As String = ReportData.TextReport(oBabelFiles, 11)

        Assert.Contains("Receiver 1", sReport)
        Assert.Contains("Receiver 2", sReport)
    End Sub

    ' Report 1001 (matched KID) from memory on three matched OCR payments of one invoice each: each
    ' is listed and the report ends after the last.
    <Fact>
    Public Sub MatchedKidReport_OnMatchedOcrPayments_Ends()
        Dim oBabelFiles As valdeNia.BabelFiles = ReportData.ImportedFile(ReportData.NewProfile())
        For Each oPayment As valdeNia.Payment In oBabelFiles.Item(1).Batches.Item(1).Payments
            oPayment.PayCode = "510"
            oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
        Next
        Dim sReport As String = Nothing

        Dim oRun As Threading.Tasks.Task = Threading.Tasks.Task.Run(Sub() sReport = ReportData.TextReport(oBabelFiles, 1001))

        Assert.True(oRun.Wait(TimeSpan.FromMinutes(1)))
        Assert.Contains("Receiver 3", sReport)
    End Sub

    ' A report exported to a name with a stamp: %y% gives the year's last two digits.
    <Fact>
    Public Sub ExportedReport_NameStampedWithTheShortYear_GetsTwoDigits()
        Dim oBabelFiles As valdeNia.BabelFiles = ReportData.ImportedFile(ReportData.NewProfile())
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "report_" & Guid.NewGuid.ToString("N") & "_")
        Dim oReport As New valdeNia.BabelReport
        oReport.BabelFiles = oBabelFiles
        oReport.ReportNumber = 2
        oReport.ExportType = "TXT"
        oReport.ExportFilename = (sFile & "%y%.txt").Replace("/", "\")
        oReport.BBIsInSilentMode()

        Assert.True(oReport.RunReport())

        Assert.True(IO.File.Exists(sFile & Now.ToString("yy") & ".txt"))
    End Sub

    ' Report 504 (matched) from memory, as the viewer's report dialog runs it, on three matched
    ' payments of one final invoice each: the payments' totals are summed and each is listed.
    <Fact>
    Public Sub MatchedReport_FromMemory_ListsEachPaymentWithItsTotal()
        Dim oBabelFiles As valdeNia.BabelFiles = ReportData.ImportedFile(ReportData.NewProfile())
        For Each oPayment As valdeNia.Payment In oBabelFiles.Item(1).Batches.Item(1).Payments
            oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
            oPayment.Invoices.Item(1).MATCH_Final = True
            oPayment.Invoices.Item(1).MATCH_Matched = True
        Next

        Dim sReport As String = ReportData.TextReport(oBabelFiles, 504)

        Assert.Contains("Receiver 3", sReport)
    End Sub

End Class
