' Visma mode (README, "Visma mode"), from frmVisma_Start's Load as Sub Main opens it for a Visma
' command line, against the stand-in Visma Business: a server folder with the system database VBSYS
' and the company database F0001 made from VismaBusiness.sql. The command line can't be set in the
' test's own process, so the job runs in VismaStart (VismaStart/VismaStart.vb), which answers the
' program's windows as a user would and writes what they showed to its output.
Imports Xunit

Public Class VismaTests

    Private sServer As String

    ' The server folder with Visma's data for company 1, whose supplier payments (payment type
    ' Remittance, from account 12345678903) have two open lines: 125,00 to Ola Hansen (payment 1)
    ' and 300,00 to Kari Berg (payment 2), each paying an open supplier entry that is held back from
    ' remittance while it is on its way.
    Private Sub NewServer()
        sServer = IO.Path.Combine(IO.Path.GetTempPath(), "visma" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(IO.Path.Combine(sServer, "out"))
        IO.Directory.CreateDirectory(IO.Path.Combine(sServer, "in"))
        Dim sSchema As String = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "VismaBusiness.sql"))
        MatchingData.Execute(Database("VBSYS"), sSchema &
            "INSERT INTO EftInf (PK, ActHst, BankProc, EftDtP) VALUES (1, 30, 0, ''), (2, 30, 0, '" & WindowsPath("") & "');" &
            "INSERT INTO Frm VALUES (1, 'Nordlys AS');" &
            "INSERT INTO BB_UserAccView (Usr, UserRemittanceAccess) VALUES ('ADMIN', 'BB_UsrRmAcc');" &
            "INSERT INTO BB_UsrRmAcc (Usr, DatabaseName, FrmNo) VALUES ('ADMIN', 'F0001', 1);")
        MatchingData.Execute(Database("F0001"), sSchema &
            "INSERT INTO FrmData VALUES (578);" &
            "INSERT INTO BB_RemitDef (BPartNo, StdBPartNo, FirmAd1, FirmPNo, FirmPArea, FirmOrg, ISOCurrency, FirmCurrency, FirmCountry, OurBankCustNo, BankAcc) VALUES (1, 1, 'Storgata 1', '0150', 'OSLO', '987654321', 'NOK', 578, 'NO', '00987654321', '12345678903');" &
            "INSERT INTO BB_BPmtLnBal (BPartNo, OurPmtAcc, PaymentTypes, NoDebitBalance) VALUES (1, '12345678903', 'Remittance', 0);" &
            "INSERT INTO BB_BPmtLn (BPartNo, OurPmtAcc, PaymentTypes, PmtLineNo, ""LineNo"", LineType, BankName, CustNoBank, PayISO, InvoISO, Cur, AmountCurrency, AmountDomestic, DebitDate, InvoiceNo, SupNo, ReceiptAcc, ReceiptNm, ReceiptAd1, ReceiptPNo, ReceiptPArea, ReceiptCountry) VALUES " &
            "(1, '12345678903', 'Remittance', 1, 1, '21', 'DNB', '00987654321', 'NOK', 'NOK', 578, -125, -125, '20240520', '1001', 10, '99991111111', 'Ola Hansen', 'Storgata 2', '0150', 'OSLO', 'NO')," &
            "(1, '12345678903', 'Remittance', 2, 1, '21', 'DNB', '00987654321', 'NOK', 'NOK', 578, -300, -300, '20240520', '1002', 11, '99992222222', 'Kari Berg', 'Storgata 3', '0150', 'OSLO', 'NO');" &
            "INSERT INTO BPmt (BPmtNo) VALUES (1), (2);" &
            "INSERT INTO BPmtLn (BPmtNo, LnNo, SupNo, JNo, EntNo) VALUES (1, 1, 10, 7, 1), (2, 1, 11, 7, 2);" &
            "INSERT INTO OpSupTr VALUES (7, 1, 1), (7, 2, 1);")
    End Sub

    Private Function Database(ByVal sName As String) As String
        Return IO.Path.Combine(sServer, sName & ".db")
    End Function

    ' A Windows path, as the setup keeps it.
    Private Function WindowsPath(ByVal sName As String) As String
        Return IO.Path.Combine(sServer, sName).Replace("/"c, "\"c)
    End Function

    ' The Visma command line of the job (/U or /D, or none for the setup and its menu item sMenu)
    ' for user ADMIN in company F0001 of VBSYS, SQL sign-in with no password, version 16
    ' (SqlClient), on the server sServer.
    Private Function Start(ByVal sJob As String, Optional ByVal sMenu As String = "") As String
        Dim oStart As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "VismaStart.exe") & """ ""x;" & sJob & ";F0001;VBSYS;ADMIN;sa;;" & sServer & ";VB;16;;VismaBusiness""")
        oStart.UseShellExecute = False
        oStart.RedirectStandardOutput = True
        oStart.RedirectStandardError = True
        oStart.EnvironmentVariables("VismaStart_Menu") = sMenu
        Using oProcess As Process = Process.Start(oStart)
            Dim oOutput As Threading.Tasks.Task(Of String) = oProcess.StandardOutput.ReadToEndAsync()
            oProcess.StandardError.ReadToEndAsync()
            If Not oProcess.WaitForExit(120000) Then oProcess.Kill()
            Assert.True(oProcess.HasExited AndAlso oProcess.ExitCode = 0, "VismaStart: " & oOutput.Result)
            Return oOutput.Result
        End Using
    End Function

    ' The first start makes PelnoVik's database on the server (PelnoVik_VBSYS); the setup then
    ' keeps, as its screens do, a profile group with an export profile (Telepay 2 to the file
    ' out\telepay.txt) and an import profile (Telepay 2 returns from the folder in), and the
    ' client: company 1's business partner 1 paying from 12345678903.
    Private Sub NewSetup()
        Dim sOutput As String = Start("/U")
        Assert.Contains("MESSAGE: 35207", sOutput) ' no client set up yet
        MatchingData.Execute(Database("PelnoVik_VBSYS"),
            "INSERT INTO bbProfileGroup VALUES (1, 'Nordlys', 20240101, 1200, 'ADMIN');" &
            "INSERT INTO bbProfile VALUES (1, 'Telepay ut', 1, 1, " & CInt(valdeNia.BabelFiles.FileType.Telepay2) & ", '" & WindowsPath("out/telepay.txt") & "', 20240101, 1200, 'ADMIN');" &
            "INSERT INTO bbProfile VALUES (2, 'Telepay retur', 1, 0, " & CInt(valdeNia.BabelFiles.FileType.Telepay2) & ", '" & WindowsPath("in") & "', 20240101, 1200, 'ADMIN');" &
            "INSERT INTO bbClient VALUES (1, 1, 1, '1', 'Nordlys AS', '12345678903', 1, '', '', 20240101, 1200, 'ADMIN');")
    End Sub

    Private Function Query(ByVal sFile As String, ByVal sSQL As String) As String
        Using c As Data.Common.DbConnection = Data.Common.DbProviderFactories.GetFactory("Mono.Data.Sqlite").CreateConnection
            c.ConnectionString = "Data Source=" & sFile
            c.Open()
            Using k As Data.Common.DbCommand = c.CreateCommand
                k.CommandText = sSQL
                Using r As Data.Common.DbDataReader = k.ExecuteReader
                    Dim aRows As New List(Of String)
                    Do While r.Read
                        aRows.Add(String.Join("|", Enumerable.Range(0, r.FieldCount).Select(Function(i) Convert.ToString(r.GetValue(i)))))
                    Loop
                    Return String.Join(";", aRows)
                End Using
            End Using
        End Using
    End Function

    ' /U: the open lines are read for the client and offered, ticked, for approval; once approved
    ' the export profile writes them, and that asks the licence, which refuses (no licence file
    ' here): nothing is written and the lines stay open in Visma.
    <Fact>
    Public Sub ExportRun_OffersTheOpenLinesForApproval_ThenStopsAtTheLicenceBeforeTheFile()
        NewServer()
        NewSetup()
        Assert.Equal("1.0.0", Query(Database("PelnoVik_VBSYS"), "SELECT bbDBVersion FROM bbSetup"))
        Assert.Equal("1.0.0|PelnoVik_VBSYS", Query(Database("VBSYS"), "SELECT EftVer, EftDbNm FROM EftInf WHERE PK = 2"))

        Dim sOutput As String = Start("/U")

        Assert.Matches("GRID: Payment \|  \| True \| 1 \| 12345678903 \| [^|]* \| Ola Hansen \| 99991111111 \| 10 \| 1001 \| NOK \| 125 \| OK ", sOutput)
        Assert.Matches("GRID: Payment \|  \| True \| 1 \| 12345678903 \| [^|]* \| Kari Berg \| 99992222222 \| 11 \| 1002 \| NOK \| 300 \| OK ", sOutput)
        Assert.Matches("MESSAGE: FunctionX: LicRead\s+10056", sOutput)
        Assert.False(IO.File.Exists(IO.Path.Combine(sServer, "out", "telepay.txt")))
        Assert.Equal("1|1|0;2|1|0", Query(Database("F0001"), "SELECT BPmtNo, LnNo, LnSt FROM BPmtLn ORDER BY BPmtNo"))
    End Sub

    ' /D: the bank's Telepay answer to the two payments (the own references that the export gave
    ' them: company;business partner;payment[;line]) accepts payment 1 (return code 01) and rejects
    ' payment 2 (13): the lines are marked cleared (3) and rejected (7, with the code and its text),
    ' the rejected line's supplier entry can be paid again, and the file is backed up and noted as
    ' read. The same file again is not read a second time.
    <Fact>
    Public Sub ImportRun_MarksTheLinesTheBankAccepted_AndRejected_AndReadsAFileOnce()
        NewServer()
        NewSetup()
        Dim sAnswer As String = IO.Path.Combine(sServer, "in", "retur.txt")
        IO.File.WriteAllLines(sAnswer, BankAnswer())
        ' A PelnoVik database of an older version is brought up to the program's (Visma_CheckVersion).
        MatchingData.Execute(Database("PelnoVik_VBSYS"), "UPDATE bbSetup SET bbDBVersion = '0.9.0'")

        Dim sOutput As String = Start("/D")

        Assert.Equal("1.0.0", Query(Database("PelnoVik_VBSYS"), "SELECT bbDBVersion FROM bbSetup"))
        Assert.Contains("Telepay retur: " & WindowsPath("in/retur.txt"), sOutput)
        Assert.DoesNotContain("MESSAGE:", sOutput)
        Assert.Equal("1|1|3|;2|1|7|13", Query(Database("F0001"), "SELECT BPmtNo, LnNo, LnSt, TxtCd FROM BPmtLn ORDER BY BPmtNo"))
        Assert.Equal("7|1|1;7|2|0", Query(Database("F0001"), "SELECT * FROM OpSupTr ORDER BY EntNo"))
        Assert.False(IO.File.Exists(sAnswer))
        Assert.Single(IO.Directory.GetFiles(IO.Path.Combine(sServer, "in", "Backup"), "*retur.txt"))
        Assert.Equal("33|True", Query(Database("PelnoVik_VBSYS"), "SELECT FormatType, Succeeded FROM bbImportedFiles"))

        IO.File.WriteAllLines(sAnswer, BankAnswer())
        MatchingData.Execute(Database("F0001"), "UPDATE BPmtLn SET LnSt = 2")
        Start("/D")
        Assert.Equal("1|1|2;2|1|2", Query(Database("F0001"), "SELECT BPmtNo, LnNo, LnSt FROM BPmtLn ORDER BY BPmtNo"))
        Assert.True(IO.File.Exists(sAnswer))
    End Sub

    ' The setup's log (menu Log): the log file in Visma's program data folder (EftInf), its lines
    ' (ended as Windows ends them) shown newest first.
    <Fact>
    Public Sub SetupLog_ShowsTheLogFileNewestLineFirst()
        NewServer()
        NewSetup()
        IO.File.WriteAllText(IO.Path.Combine(sServer, "Log.txt"), "20.05.2024 10:00;first run" & vbCrLf & "21.05.2024 10:00;second run" & vbCrLf)

        Dim sOutput As String = Start("", "mnuLog")

        Assert.Matches("LOG: " & Text.RegularExpressions.Regex.Escape(WindowsPath("Log.txt")) & "\s+21.05.2024 10:00;second run\s+20.05.2024 10:00;first run", sOutput)
    End Sub

    ' The companies the user pays from (Visma_RetrieveCompaniesAndPayments, behind the licence, on
    ' a connection to the server as the start makes it): the user has two access rows for F0001,
    ' the user's own (Origin UsrAcc, full access) and the firm's (FrmAcc, only the active payment),
    ' and Visma takes the user's own (BB_ETFInf.OnlyUserRmAcc 1): full access, the companies listed.
    <Fact>
    Public Sub CompaniesAndPayments_TakeTheAccessRowOfTheOriginVismaNames()
        NewServer()
        MatchingData.Execute(Database("VBSYS"), "UPDATE BB_UsrRmAcc SET Origin = 'UsrAcc';" &
            "INSERT INTO BB_UsrRmAcc (Usr, DatabaseName, FrmNo, OnlyActivePayment, Origin) VALUES ('ADMIN', 'F0001', 1, 1, 'FrmAcc');" &
            "INSERT INTO BB_ETFInf (OnlyUserRmAcc) VALUES (1);")
        Dim oDal As New valdeNia.DAL
        oDal.Provider = valdeNia.DAL.ProviderType.SqlClient
        oDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
        oDal.Connectionstring = "Server=" & sServer
        Assert.True(oDal.ConnectToDB())
        Dim bOnlyActivePayment As Boolean

        Dim aCompanies(,) As String = PelnoVik.Start.Visma_RetrieveCompaniesAndPayments("F0001", bOnlyActivePayment, "ADMIN", oDal, "VBSYS")
        oDal.Close()

        Assert.False(bOnlyActivePayment)
        Assert.NotNull(aCompanies)
        Assert.Equal("F0001", aCompanies(0, 0))
        Assert.Equal("1", aCompanies(1, 0))
    End Sub

    ' A Telepay return file (TBRI): BETFOR00, a BETFOR21 and BETFOR23 for each payment, BETFOR99;
    ' the return code of each record in its header.
    Private Shared Function BankAnswer() As List(Of String)
        Dim aLines As New List(Of String)
        Dim iSeq As Integer = 1
        Dim AddRecord = Sub(sCode As String, sBody As String)
                            Dim sRecord As String = ("AH2" & sCode & "TBRI0515" & iSeq.ToString("000000") & Space(19) & "04" & sBody).PadRight(320)
                            For i As Integer = 0 To 3
                                aLines.Add(sRecord.Substring(i * 80, 80))
                            Next
                            iSeq += 1
                        End Sub
        Dim sHead As String = "00987654321" & "12345678903"
        AddRecord("01", "BETFOR00" & "00987654321" & Space(11) & "0001" & Space(6) & "0515")
        Dim n As Integer = 2
        For Each p In {({"01", "1;1;1", "99991111111", "Ola Hansen", "12500"}), ({"13", "1;1;2", "99992222222", "Kari Berg", "30000"})}
            AddRecord(p(0), "BETFOR21" & sHead & n.ToString("0000") & Space(6) & "240520" & p(1).PadRight(30) & " " & p(2) & p(3).PadRight(30) & "Storgata 1".PadRight(60) & "0150" & "OSLO".PadRight(26) & New String("0"c, 15) & "602F " & p(4).PadLeft(15, "0"c))
            AddRecord(p(0), "BETFOR23" & sHead & (n + 1).ToString("0000") & Space(6) & "Faktura".PadRight(147) & (p(1) & ";1").PadRight(30) & p(4).PadLeft(15, "0"c) & "D")
            n += 2
        Next
        AddRecord("01", "BETFOR99" & "00987654321" & Space(11) & n.ToString("0000") & Space(6) & "0515" & Space(9) & "00002")
        Return aLines
    End Function

    ' The credit notes of the payment lines read from Visma are set off against the lines of the
    ' same merge criteria: a credit of -300,00 that no single line covers is spread over two lines
    ' of 200,00 as -200,00 and -100,00, and what is left of each is also the amount it transfers.
    <Fact>
    Public Sub CreditNote_SpreadOverTwoLines_LeavesEachTheAmountItTransfers()
        Dim oFile As valdeNia.BabelFile = MatchingData.NewFiles(New valdeNia.Profile)(1)
        Dim oBatch As valdeNia.Batch = oFile.Batches(1)
        For Each nAmount As Double In {20000, 20000, -30000}
            Dim oPayment As valdeNia.Payment = oBatch.Payments.Add()
            oPayment.MergeCriteria = "12345678903"
            oPayment.DATE_Payment = "20240520"
            oPayment.MON_InvoiceAmount = nAmount
            oPayment.MON_TransferredAmount = nAmount
            oPayment.Invoices.Add().MON_InvoiceAmount = nAmount
        Next

        oFile.Visma_MergeCreditNotes()

        Assert.Equal({0.0, 10000.0}, oBatch.Payments.Cast(Of valdeNia.Payment).Select(Function(p) p.MON_TransferredAmount))
    End Sub

    ' Company views (Visma_CheckIfBBViewsExists): a second company in the system database, 2, has
    ' no database on the server (no F0002). It is passed over, and /U goes on to offer company 1's
    ' open lines.
    <Fact>
    Public Sub ExportRun_PassesOverACompanyWithoutADatabase()
        NewServer()
        NewSetup()
        MatchingData.Execute(Database("VBSYS"), "INSERT INTO Frm VALUES (2, 'Sør AS');")

        Dim sOutput As String = Start("/U")

        Assert.DoesNotContain("Visma_CheckIfBBViewsExists", sOutput)
        Assert.Matches("GRID: Payment \|  \| True \| 1 \| 12345678903 \| [^|]* \| Ola Hansen ", sOutput)
    End Sub

    ' The approved payments that make up one check in Visma (the same ExtraD1), every invoice of
    ' them finished there (status 98), get status 99 only when no invoice of the check has errors:
    ' check A, whose second payment has an invoice with an error, leaves both its payments without
    ' a status; check B, without errors, gets 99 on both.
    <Fact>
    Public Sub ApprovedChecks_GetStatus99_OnlyWhenNoPaymentOfTheCheckHasErrors()
        Dim oFiles As valdeNia.BabelFiles = MatchingData.NewFiles(New valdeNia.Profile)
        Dim oBatch As valdeNia.Batch = oFiles(1).Batches(1)
        For Each sCheck As String In {"A", "A", "B", "B"}
            Dim oPayment As valdeNia.Payment = oBatch.Payments.Add()
            oPayment.ExtraD1 = sCheck
            oPayment.Invoices.Add().Visma_StatusCode = "98"
        Next
        oBatch.Payments(2).Invoices(1).ErrorObjects.Add()

        GetType(PelnoVik.Start).GetMethod("Visma_CheckIfAllPaymentlinesAreUnselected", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, {oFiles})

        Assert.Equal({Nothing, Nothing, "99", "99"}, oBatch.Payments.Cast(Of valdeNia.Payment).Select(Function(p) p.Visma_StatusCode))
    End Sub

End Class
