' Running a profile and converting a file, through the main program's own code (Start.ImportExport
' and Start.ImportBabel) on a database made from the program's schema. The licence stays in force
' and no key is made, so every export stops at it: the runs are followed up to that point.
Imports Xunit

Public Class RunTests

    Private Shared sFolder As String

    ' A database from Profile.sql with a send pair (Telepay from the accounting system to the
    ' bank) and a return pair (Telepay from the bank to the accounting system), as the setup
    ' screens number them; the input file of each is sInFile.
    Private Shared Function NewProfile(ByVal sInFile As String, Optional ByVal sLogFile As String = "") As valdeNia.Profile
        sFolder = IO.Path.Combine(IO.Path.GetTempPath(), "run" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(sFolder)
        Dim sDatabase As String = IO.Path.Combine(sFolder, "Profile.mdb")
        Using c As Data.Common.DbConnection = Data.Common.DbProviderFactories.GetFactory("Mono.Data.Sqlite").CreateConnection
            c.ConnectionString = "Data Source=" & sDatabase
            c.Open()
            Using k As Data.Common.DbCommand = c.CreateCommand
                k.CommandText = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Profile.sql")) &
                    "INSERT INTO Bank (Bank_ID, Name, Country) VALUES (0, 'Bank', 1); INSERT INTO Company (Company_ID, Name) VALUES (1, 'Nordlys');"
                k.ExecuteNonQuery()
            End Using
        End Using
        Environment.SetEnvironmentVariable("BabelBase", sDatabase)

        Dim oProfile As New valdeNia.Profile
        oProfile.Status = valdeNia.Profile.CollectionStatus.ChangeUnder
        For Each sName As String In {"Utbetaling", "Retur"}
            Dim oIn As valdeNia.FileSetup = oProfile.FileSetups.Add()
            oIn.FileSetup_ID = oProfile.FileSetups.Count
            oIn.FileSetupOut = oIn.FileSetup_ID + 1
            oIn.ShortName = sName
            oIn.FromAccountingSystem = (sName = "Utbetaling")
            oIn.Enum_ID = valdeNia.BabelFiles.FileType.Telepay
            oIn.FileNameIn1 = sInFile
            oIn.Log = sLogFile <> ""
            oIn.LogFilename = sLogFile
            oIn.Status = valdeNia.Profile.CollectionStatus.NewCol
            Dim oOut As valdeNia.FileSetup = oProfile.FileSetups.Add()
            oOut.FileSetup_ID = oProfile.FileSetups.Count
            oOut.FileSetupOut = oIn.FileSetup_ID
            oOut.ShortName = sName & " ut"
            oOut.Enum_ID = valdeNia.BabelFiles.FileType.Telepay2
            oOut.FileNameOut1 = IO.Path.Combine(sFolder, sName & ".out")
            oOut.Status = valdeNia.Profile.CollectionStatus.NewCol
        Next
        oProfile.Save(1)
        oProfile = New valdeNia.Profile
        oProfile.Load(1)
        Return oProfile
    End Function

    ' A Telepay file (BETFOR00, a BETFOR21 and BETFOR23 per payment, BETFOR99) from the account
    ' 12345678903 to Ola Hansen (125,00) and Kari Berg (300,00).
    Private Shared Function NewTelepayFile() As String
        Dim aLines As New List(Of String)
        Dim iSeq As Integer = 1
        Dim AddRecord = Sub(sBody As String)
                            Dim sRecord As String = ("AH200TBII0515" & iSeq.ToString("000000") & Space(19) & "04" & sBody).PadRight(320)
                            For i As Integer = 0 To 3
                                aLines.Add(sRecord.Substring(i * 80, 80))
                            Next
                            iSeq += 1
                        End Sub
        Dim sHead As String = "00987654321" & "12345678903"
        AddRecord("BETFOR00" & "00987654321" & Space(11) & "0001" & Space(6) & "0515")
        Dim n As Integer = 2
        For Each p In {({"Ola Hansen", "99991111111", "12500", "Faktura 1001"}), ({"Kari Berg", "99992222222", "30000", "Faktura 1002"})}
            AddRecord("BETFOR21" & sHead & n.ToString("0000") & Space(6) & "240520" & "R" & n.ToString().PadRight(29) & " " & p(1) & p(0).PadRight(30) & "Storgata 1".PadRight(60) & "0150" & "OSLO".PadRight(26) & New String("0"c, 15) & "602F " & p(2).PadLeft(15, "0"c))
            AddRecord("BETFOR23" & sHead & (n + 1).ToString("0000") & Space(6) & p(3).PadRight(147) & Space(30) & p(2).PadLeft(15, "0"c) & "D")
            n += 2
        Next
        AddRecord("BETFOR99" & "00987654321" & Space(11) & n.ToString("0000") & Space(6) & "0515" & Space(9) & "00002")
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "tp" & Guid.NewGuid.ToString("N") & ".txt")
        IO.File.WriteAllLines(sFile, aLines)
        Return sFile
    End Function

    ' One column per file, as PickAFile fills it for Convert and View.
    Private Shared Function PickedFile(ByVal sFile As String) As String(,)
        Dim aFiles(12, 0) As String
        aFiles(0, 0) = CStr(valdeNia.BabelFiles.FileType.Telepay)
        aFiles(1, 0) = sFile
        aFiles(2, 0) = ""
        aFiles(3, 0) = "0"
        aFiles(4, 0) = "1"
        aFiles(5, 0) = "0"
        Return aFiles
    End Function

    Private Shared Function Run(ByVal sSetup As String, ByVal oProfile As valdeNia.Profile, ByVal oLog As vbLog.vbLogging) As Boolean
        Return PelnoVik.Start.ImportExport({sSetup}, oProfile, 1, True, True, oLog, False, False, False, Nothing, "", True, True, False)
    End Function

    Private Shared Function NewLog() As vbLog.vbLogging
        Dim oLog As New vbLog.vbLogging
        oLog.LogPath = IO.Path.Combine(sFolder, "log.txt")
        Return oLog
    End Function

    <Fact>
    Public Sub SendAndReturnProfilesReadTheirFilesAndStopAtTheLicenceBeforeWriting()
        Dim sIn As String = NewTelepayFile()
        Dim oProfile As valdeNia.Profile = NewProfile(sIn)
        Dim oLog As vbLog.vbLogging = NewLog()

        Assert.False(PelnoVik.Start.ImportExport({"Utbetaling", "Retur"}, oProfile, 2, True, True, oLog, False, False, False, Nothing, "", True, True, False))

        ' For each profile the log names the file read, then the licence's refusal (10056: no
        ' licence file) when the export is prepared; nothing is written and the input stays.
        Dim sLog As String = IO.File.ReadAllText(oLog.LogPath)
        Assert.Matches("Utbetaling(.|\n)*" & sIn & "(.|\n)*10056(.|\n)*Retur(.|\n)*" & sIn & "(.|\n)*10056", sLog)
        Assert.False(IO.File.Exists(IO.Path.Combine(sFolder, "Utbetaling.out")))
        Assert.False(IO.File.Exists(IO.Path.Combine(sFolder, "Retur.out")))
        Assert.True(IO.File.Exists(sIn))
    End Sub

    <Fact>
    Public Sub ConvertAndViewReadTheFileThePickerChose()
        Dim oFiles As valdeNia.BabelFiles = PelnoVik.Start.ImportBabel(PickedFile(NewTelepayFile()), New valdeNia.Profile, True, False, Nothing, False)

        Dim oBatch As valdeNia.Batch = oFiles(1).Batches(1)
        Assert.Equal(2, oBatch.Payments.Count)
        Assert.Equal("Ola Hansen", oBatch.Payments(1).E_Name)
        Assert.Equal(12500.0, oBatch.Payments(1).MON_InvoiceAmount)
        Assert.Equal("99992222222", oBatch.Payments(2).E_Account)
    End Sub

    <Fact>
    Public Sub RunByProfileNameIsSilentAndWritesTheSetupsOwnLog()
        Dim sIn As String = NewTelepayFile()
        Dim sLogFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "runlog" & Guid.NewGuid.ToString("N") & ".txt")
        Dim oProfile As valdeNia.Profile = NewProfile(sIn, sLogFile)

        ' The name as the desktop shortcut gives it, no log handed in: the setup's own log is used.
        PelnoVik.Start.ImportExport({"utbetaling"}, oProfile, 1, True, True, Nothing, False, False, False, Nothing, "", True, True, False)

        Assert.Contains("Utbetaling", IO.File.ReadAllText(sLogFile))
    End Sub

    <Fact>
    Public Sub InputFileThatDoesNotExistIsReportedAndNothingRuns()
        Dim oProfile As valdeNia.Profile = NewProfile(IO.Path.Combine(IO.Path.GetTempPath(), "missing" & Guid.NewGuid.ToString("N") & ".txt"))
        Dim oLog As vbLog.vbLogging = NewLog()

        Assert.False(Run("Utbetaling", oProfile, oLog))
        Assert.Contains("15707", IO.File.ReadAllText(oLog.LogPath))
    End Sub

    <Fact>
    Public Sub PeriodFilterRemovesPaymentsBookedAfterTheDateAndWhatIsLeftEmpty()
        ' Both payments of the file are to be paid 20.05.2024.
        Dim oFiles As valdeNia.BabelFiles = PelnoVik.Start.ImportBabel(PickedFile(NewTelepayFile()), New valdeNia.Profile, True, False, Nothing, False)

        Assert.True(PelnoVik.Start.TreatFilter(oFiles, 1, False, "DATE_BOOK>", "20240520", Nothing))
        Assert.Equal(2, oFiles(1).Batches(1).Payments.Count)

        Assert.True(PelnoVik.Start.TreatFilter(oFiles, 1, False, "DATE_BOOK>", "20240519", Nothing))
        Assert.Equal(0, oFiles.Count)
    End Sub

End Class
