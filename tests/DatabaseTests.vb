' The program's own database, through the core's own code: a profile saved and loaded back, and
' imported payments saved and read back for matching, on a new database made from the schema
' that ships with the program.
Imports Xunit

Public Class DatabaseTests

    ' A new database from Profile.sql, named as the program's start names it (BabelBase), with
    ' the bank that the profile's file setup points at and the company the licence set up (saving
    ' company details reads the licence, which stays in force: the tests begin behind it).
    Private Shared Sub NewDatabase()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "Profile" & Guid.NewGuid.ToString("N") & ".mdb")
        Using c As Data.Common.DbConnection = Data.Common.DbProviderFactories.GetFactory("Mono.Data.Sqlite").CreateConnection
            c.ConnectionString = "Data Source=" & sFile
            c.Open()
            Using k As Data.Common.DbCommand = c.CreateCommand
                k.CommandText = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Profile.sql"))
                k.ExecuteNonQuery()
                k.CommandText = "INSERT INTO Company (Company_ID, Name) VALUES (1, 'Nordlys')"
                k.ExecuteNonQuery()
            End Using
        End Using
        Environment.SetEnvironmentVariable("BabelBase", sFile)
    End Sub

    ' A profile as the setup screens build it: a pair of file setups, each naming the other as its
    ' out setup, and a client and account that the screens number themselves.
    Private Shared Function NewProfile() As valdeNia.Profile
        Dim oProfile As New valdeNia.Profile
        oProfile.Status = valdeNia.Profile.CollectionStatus.ChangeUnder
        Dim oFileSetup As valdeNia.FileSetup = oProfile.FileSetups.Add()
        oFileSetup.FileSetup_ID = oProfile.FileSetups.Count
        oFileSetup.FileSetupOut = oProfile.FileSetups.Count + 1
        oFileSetup.ShortName = "OCR in"
        oFileSetup.Status = valdeNia.Profile.CollectionStatus.NewCol
        Dim oReturn As valdeNia.FileSetup = oProfile.FileSetups.Add()
        oReturn.FileSetup_ID = oProfile.FileSetups.Count
        oReturn.FileSetupOut = oFileSetup.FileSetup_ID
        oReturn.ShortName = "OCR out"
        oReturn.Status = valdeNia.Profile.CollectionStatus.NewCol
        Dim oClient As valdeNia.Client = oFileSetup.Clients.Add()
        oClient.Client_ID = 1
        oClient.ClientFormat_ID = 1
        oClient.FormatIn = oFileSetup.FileSetup_ID
        oClient.FormatOut = oReturn.FileSetup_ID
        oClient.ClientNo = "1001"
        oClient.Name = "Client one"
        oClient.Status = valdeNia.Profile.CollectionStatus.NewCol
        Dim oAccount As valdeNia.Account = oClient.Accounts.Add()
        oAccount.Client_ID = oClient.Client_ID
        oAccount.Account_ID = 1
        oAccount.Account = "12345678903"
        oAccount.Status = valdeNia.Profile.CollectionStatus.NewCol
        Return oProfile
    End Function

    <Fact>
    Public Sub ProfileSavedIsLoadedBack()
        NewDatabase()
        Assert.True(NewProfile().Save(1))

        Dim oLoaded As New valdeNia.Profile
        oLoaded.Load(1)
        Assert.Equal("Nordlys", oLoaded.CompanyName)
        Assert.Equal("OCR in", oLoaded.FileSetups(1).ShortName)
        Assert.Equal(2S, oLoaded.FileSetups(1).FileSetupOut)
        Assert.Equal("1001", oLoaded.FileSetups(1).Clients(1).ClientNo)
        Assert.Equal("12345678903", oLoaded.FileSetups(1).Clients(1).Accounts(1).Account)
    End Sub

    <Fact>
    Public Sub ImportedPaymentsAreSavedAndReadBackForMatching()
        NewDatabase()
        Dim oProfile As valdeNia.Profile = NewProfile()
        oProfile.Save(1)
        oProfile.Load(1)

        Dim oBabelFiles As New valdeNia.BabelFiles
        oBabelFiles.VB_Profile = oProfile
        Dim oBabelFile As valdeNia.BabelFile = oBabelFiles.Add()
        oBabelFile.VB_Profile = oProfile
        oBabelFile.CreateBatches()
        Dim oBatch As valdeNia.Batch = oBabelFile.Batches.Add()
        oBatch.VB_Profile = oProfile
        Dim oPayment As valdeNia.Payment = oBatch.Payments.Add()
        oPayment.VB_Profile = oProfile
        oPayment.E_Name = "Payer"
        oPayment.StatusText = "Beneficiary's account closed"
        oPayment.MON_InvoiceAmount = 12500
        Dim oInvoice As valdeNia.Invoice = oPayment.Invoices.Add()
        oInvoice.VB_Profile = oProfile
        oInvoice.MON_InvoiceAmount = 12500
        Assert.True(oBabelFiles.MATCH_SaveData(False, False, False))

        Dim oRead As New valdeNia.BabelFiles
        oRead.VB_Profile = oProfile
        Assert.True(oRead.MATCH_RetrieveData(False, 1, False, False))
        Dim oBack As valdeNia.Payment = oRead(1).Batches(1).Payments(1)
        Assert.Equal("Payer", oBack.E_Name)
        Assert.Equal("Beneficiary's account closed", oBack.StatusText)
        Assert.Equal(12500.0, oBack.MON_InvoiceAmount)
        Assert.Equal(12500.0, oBack.Invoices(1).MON_InvoiceAmount)
    End Sub

End Class
