' The program's start, through its own code: BB_DatabasePathInitiate finds the company's database
' and licence and hands them on in the environment (BabelBase, BabelLicense, and the chosen
' company's SQL_SERVER and BB_CONNECTIONSTRING), from the COMPANYNAME<n> keys of tests/app.config
' or, for a company with no key, beside the program.
Imports Xunit

' The program hands its settings on through the process environment, which every test shares:
' the tests run one at a time (ErpTests.vb's CollectionBehavior).

Public Class StartTests

    <Fact>
    Public Sub DatabaseAndLicence_FromTheCompanyKeys_OrBesideTheProgram()
        Try
            ' No COMPANYNAME3: Profile.mdb and Babel.Lic beside the program.
            Assert.Equal("", PelnoVik.Start.BB_DatabasePathInitiate(False, 3))
            Assert.EndsWith("\Profile.mdb", Environment.GetEnvironmentVariable("BabelBase"))
            Assert.EndsWith("\Babel.Lic", Environment.GetEnvironmentVariable("BabelLicense"))

            ' Company 1, the Access-type database, named without a folder: beside the program.
            Assert.Equal("Nordlys", PelnoVik.Start.BB_DatabasePathInitiate(False, 1))
            Assert.Equal(PelnoVik.My.MyProject.Application.Info.DirectoryPath & "\Nordlys.mdb", Environment.GetEnvironmentVariable("BabelBase"))
            Assert.Equal("Nordlys.Lic", Environment.GetEnvironmentVariable("BabelLicense"))
            Assert.False(PelnoVik.bb_utils.BB_UseSQLServer())

            ' Company 2, on SQL Server: its connection string reaches the code that reads it.
            Assert.Equal("Sorlys", PelnoVik.Start.BB_DatabasePathInitiate(False, 2))
            Assert.True(PelnoVik.bb_utils.BB_UseSQLServer())
            Assert.Equal("Server=sql;Database=Sorlys", PelnoVik.bb_utils.FindBBConnectionString())
            Assert.Equal("Sorlys.Lic", Environment.GetEnvironmentVariable("BabelLicense"))
        Finally
            For Each sName As String In {"BabelBase", "BabelLicense", "SQL_SERVER", "BB_CONNECTIONSTRING"}
                Environment.SetEnvironmentVariable(sName, Nothing)
            Next
        End Try
    End Sub

    ' PelnoVik.ini is read as Windows reads it: names without regard to case, a missing key or
    ' file gives the default.
    <Fact>
    Public Sub IniFile_ReadWithoutRegardToCase_DefaultWhenMissing()
        Dim sIni As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(sIni, "[BBLicense]" & vbCrLf & "BBLicensePath = /data/Babel.Lic" & vbCrLf & "[Company1]" & vbCrLf & "BBName=Nordlys" & vbCrLf)

        Assert.Equal("/data/Babel.Lic", PelnoVik.vb_Utils.ProfileGetItem("bblicense", "BBLICENSEPATH", "x", sIni))
        Assert.Equal("Nordlys", PelnoVik.vb_Utils.ProfileGetItem("Company1", "BBName", "", sIni))
        Assert.Equal("default", PelnoVik.vb_Utils.ProfileGetItem("Company1", "BBDatabasePath", "default", sIni))
        Assert.Equal("default", PelnoVik.vb_Utils.ProfileGetItem("Company2", "BBName", "default", sIni))
        Assert.Equal("default", PelnoVik.vb_Utils.ProfileGetItem("Company1", "BBName", "default", sIni & ".none"))
    End Sub

End Class
