' Restoring the database (File menu): BackupView lists the copies of the database in the backup
' folder, and Copy puts the chosen one back over the database that BabelBase names.
Imports System.IO
Imports System.Windows.Forms
Imports Xunit

Public Class BackupTests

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
