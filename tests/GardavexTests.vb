Imports System.Configuration
Imports Xunit

''' <summary>
''' Remittance from the debt-collection service: the import Connect_WCF_Remit fetches a creditor's
''' transactions through its WCF client from the stand-in of stubs/Servers, at the address of the
''' ERP profile named by the import's file name (DB_Profile), and marks them read there.
''' </summary>
Public Class GardavexTests
    Implements IDisposable

    Private ReadOnly oServer As New Servers.GardavexServer

    Public Sub New()
        oServer.Start(ConfigurationManager.AppSettings("Gardavex_Server"))
        oServer.SetCreditorAccount(4711, "15030012345")
        oServer.Add(New Servers.GardavexServer.Transaction With {.Id = 901, .CreditorPartyId = 4711, .Amount = 1250.5D,
            .Text = "Case 77", .BankAccount = "12345678903", .Name = "Kari Nordmann", .Address = "Bakken 2", .ZipCode = "0150", .City = "Oslo"})
        oServer.Add(New Servers.GardavexServer.Transaction With {.Id = 902, .CreditorPartyId = 4711, .Amount = 99D, .IsDebtCollection = True})
        oServer.Add(New Servers.GardavexServer.Transaction With {.Id = 903, .CreditorPartyId = 5000, .Amount = 10D})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        oServer.Stop()
    End Sub

    ' The program's database with company 1's ERP profile REMIT (the service's address), and a
    ' profile whose file setup 1 has the clients given.
    Private Shared Function NewRemitImport(ByVal ParamArray aClientNo() As String) As valdeNia.BabelFile
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "Profile" & Guid.NewGuid.ToString("N") & ".mdb")
        Using c As Data.Common.DbConnection = Data.Common.DbProviderFactories.GetFactory("Mono.Data.Sqlite").CreateConnection
            c.ConnectionString = "Data Source=" & sFile
            c.Open()
            Using k As Data.Common.DbCommand = c.CreateCommand
                k.CommandText = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Profile.sql"))
                k.ExecuteNonQuery()
                k.CommandText = "INSERT INTO DB_Profile (Constring1, Constring2, UID, PWD, DBProfile_ID, Name, ProviderType, DatabaseType, Company_ID) " &
                    "VALUES (@c, '', 'pelnovik', '', 1, 'REMIT', " & CInt(valdeNia.DAL.ProviderType.WCF) & ", 0, 1)"
                Dim p As Data.Common.DbParameter = k.CreateParameter()
                p.ParameterName = "@c"
                p.Value = ConfigurationManager.AppSettings("Gardavex_Server") & "/PelnoVikService.svc"
                k.Parameters.Add(p)
                k.ExecuteNonQuery()
            End Using
        End Using
        Environment.SetEnvironmentVariable("BabelBase", sFile)

        ' As the setup screens build it: the import's file setup and its out setup, the creditor
        ' as a client with its account.
        Dim oProfile As New valdeNia.Profile
        Dim oFileSetup As valdeNia.FileSetup = oProfile.FileSetups.Add()
        oFileSetup.FileSetup_ID = 1
        oFileSetup.FileSetupOut = 2
        Dim oOut As valdeNia.FileSetup = oProfile.FileSetups.Add()
        oOut.FileSetup_ID = 2
        oOut.FileSetupOut = 1
        For Each sClientNo As String In aClientNo
            Dim oClient As valdeNia.Client = oFileSetup.Clients.Add()
            oClient.Client_ID = oFileSetup.Clients.Count
            oClient.ClientNo = sClientNo
            oClient.FormatIn = 1
            oClient.FormatOut = 2
            Dim oAccount As valdeNia.Account = oClient.Accounts.Add()
            oAccount.Client_ID = oClient.Client_ID
            oAccount.Account_ID = 1
            oAccount.Account = "15030012345"
        Next
        Dim oBabelFiles As New valdeNia.BabelFiles
        oBabelFiles.VB_Profile = oProfile
        Dim oBabelFile As valdeNia.BabelFile = oBabelFiles.Add()
        oBabelFile.VB_Profile = oProfile
        oBabelFile.VB_FileSetupID = oFileSetup.FileSetup_ID
        oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.Connect_WCF_Remit
        oBabelFile.FilenameIn = "DSN=remit"
        Return oBabelFile
    End Function

    <Fact>
    Public Sub Import_FetchesTheCreditorsTransactionsAndMarksThemRead_AndNeedsAClient()
        Dim oBabelFile As valdeNia.BabelFile = NewRemitImport("4711")
        oBabelFile.Import()

        Dim oPayment As valdeNia.Payment = oBabelFile.Batches(1).Payments.Cast(Of valdeNia.Payment).Single()
        Assert.Equal("901", oPayment.REF_Own)
        Assert.Equal("12345678903", oPayment.E_Account)
        Assert.Equal("Kari Nordmann", oPayment.E_Name)
        Assert.Equal("15030012345", oPayment.I_Account)
        Assert.Equal(-125050.0, oPayment.Invoices(1).MON_InvoiceAmount)
        Assert.Equal("ReadToPelnoVik", oServer.Item(901).Status)
        Assert.Equal("ToRemit", oServer.Item(902).Status)
        Assert.Equal("ToRemit", oServer.Item(903).Status)

        ' A file setup without a client has no creditor to fetch for: the import stops.
        Assert.Contains("11011", Assert.ThrowsAny(Of Exception)(Function() NewRemitImport().Import()).ToString())
    End Sub

End Class
