' Restoring the database (File menu): BackupView lists the copies of the database in the backup
' folder, and Copy puts the chosen one back over the database that BabelBase names. Copying and
' compacting the database (File menu) on the main window, with the database the start finds from
' the config as shipped (tests/app.config's company 1: a name without a folder).
Imports System.IO
Imports System.Windows.Forms
Imports Xunit

Public Class BackupTests
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        MatchingData.Timers.ForEach(Sub(t) t.Stop())
        MatchingData.Timers.Clear()
        UiScript.Release()
        For Each sName As String In {"BabelBase", "BabelLicense", "SQL_SERVER"}
            Environment.SetEnvironmentVariable(sName, Nothing)
        Next
    End Sub

    ' Nordlys.mdb made from Profile.sql beside the program, found by the start, and the main window
    ' handed the profile its Load would load.
    Private Shared Function ShippedSetup() As PelnoVik.frmStart
        Dim sDatabase As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Nordlys.mdb")
        File.Delete(sDatabase)
        MatchingData.Execute(sDatabase, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Profile.sql")) & "INSERT INTO Company (Company_ID, Name) VALUES (1, 'Nordlys');")
        PelnoVik.Start.BB_DatabasePathInitiate(False, 1)
        Dim oProfile As New valdeNia.Profile
        oProfile.Load(1)
        Return MatchingData.MainWindow(oProfile)
    End Function

    <Fact>
    Public Sub CopyDatabase_WritesAReadableCopyIntoTheFolderChosen()
        Dim frm As PelnoVik.frmStart = ShippedSetup()
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "copy" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(sDir)
        MatchingData.AnswerMessages()

        Assert.True(UiScript.Run(Sub() MatchingData.Member(frm, "mnuCopyDatabase_Click", Nothing, Nothing),
            Function(f As Form) As Boolean
                ' The folder dialog (Mono's own form): the folder chosen, and OK.
                If f.GetType.Name <> "DialogForm" Then Return False
                CType(MatchingData.Member(UiScript.All(Of TreeView)(f).Single(), "parentDialog"), FolderBrowserDialog).SelectedPath = sDir
                Dim oOK As Button = UiScript.All(Of Button)(f).Single(Function(b) b.Text = "OK")
                f.BeginInvoke(New Action(AddressOf oOK.PerformClick))
                Return True
            End Function))

        Assert.Equal("Nordlys" & vbLf, MatchingData.Rows(Path.Combine(sDir, "xprofile_1.mdb"), "SELECT Name FROM Company"))
    End Sub

    <Fact>
    Public Sub CompactDatabase_LeavesTheDatabaseInItsPlace()
        Dim frm As PelnoVik.frmStart = ShippedSetup()
        Dim sDatabase As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Nordlys.mdb")
        ' Free pages for the compacting to drop.
        MatchingData.Execute(sDatabase, "CREATE TABLE Filler (x); INSERT INTO Filler VALUES (randomblob(100000)); DROP TABLE Filler")
        MatchingData.AnswerMessages()

        frm.CompressDB_Click(Nothing, Nothing)

        Assert.Equal("Nordlys|0" & vbLf, MatchingData.Rows(sDatabase, "SELECT Name, (SELECT freelist_count FROM pragma_freelist_count) FROM Company"))
        Assert.False(File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Nordlys_repairing.mdb")))
    End Sub

    <Fact>
    Public Sub RestoreDatabase_CopiesTheChosenCopyOverTheDatabase()
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "PelnoVikBackupTest")
        If Directory.Exists(sDir) Then Directory.Delete(sDir, True)
        Directory.CreateDirectory(sDir)
        File.WriteAllText(Path.Combine(sDir, "xprofile_1.mdb"), "the copy")
        File.WriteAllText(Path.Combine(sDir, "20240315_1200_01I1_C1_bank.txt"), "a file's backup")
        File.WriteAllText(Path.Combine(sDir, "Profile.mdb"), "the database")
        Environment.SetEnvironmentVariable("BabelBase", Path.Combine(sDir, "Profile.mdb"))
        Dim iRows As Integer
        ' The user presses Copy in the backup window.
        Dim oTimer As New Timer With {.Interval = 500}
        AddHandler oTimer.Tick, Sub()
                                    oTimer.Stop()
                                    Dim oForm As Form = Application.OpenForms(0)
                                    iRows = CType(oForm.Controls.Find("gridFiles", True)(0), DataGridView).Rows.Count
                                    CType(oForm.Controls.Find("cmdCopy", True)(0), Button).PerformClick()
                                End Sub
        Try
            oTimer.Start()
            Dim oBackupView As New valdeNia.BackupView
            oBackupView.BackupPath = sDir
            oBackupView.SetMode = "DATABASE"
            oBackupView.Show()

            Assert.Equal(1, CInt(oBackupView.ReturnValue))
            Assert.Equal(2, iRows) ' the one copy of the database, and the grid's new row
            Assert.Equal("the copy", File.ReadAllText(Path.Combine(sDir, "Profile.mdb")))
        Finally
            Environment.SetEnvironmentVariable("BabelBase", Nothing)
        End Try
    End Sub

End Class
