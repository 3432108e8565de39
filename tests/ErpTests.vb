Imports System.Configuration
Imports Xunit

' The program's database is named by one setting of the process (BabelBase), which the tests that
' use it set each to a new database: they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The DAL's ERP lookups for matching, against the stand-in ERP services of stubs/Servers on this
''' machine, at the ERP_Server address of tests/app.config, which the ERP profile's connection
''' string (DB_Profile) names.
''' </summary>
Public Class ErpTests
    Implements IDisposable

    Private ReadOnly oCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly oServer As New Servers.ErpRestServer("pelnovik", "erp-secret")

    Public Sub New()
        ' The connector reads amounts as its users' machines do, with a decimal comma.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("nb-NO")
        oServer.Start(ConfigurationManager.AppSettings("ERP_Server"))
        oServer.Add(New Servers.ErpRestServer.Entry With {.Name = "Fjordkraft AS", .CustomerNo = "C100", .DocumentNo = "10023",
            .Amount = 1250.5D, .CurrencyCode = "NOK", .Address = "Kaigata 3", .City = "Bergen", .PostCode = "5016",
            .Reference = "0001002300", .BankAccount = "15030012345",
            .DueDate = New Date(2024, 3, 15), .PostingDate = New Date(2024, 2, 15)})
        oServer.Add(New Servers.ErpRestServer.Entry With {.Name = "Havbruk AS", .CustomerNo = "C200", .DocumentNo = "10024",
            .Amount = 300D, .CurrencyCode = "", .DueDate = New Date(2024, 3, 20), .PostingDate = New Date(2024, 2, 20)})
        oServer.Add(New Servers.ErpRestServer.Entry With {.Name = "Havbruk AS", .CustomerNo = "C200", .DocumentNo = "10019",
            .Amount = 450D, .CurrencyCode = "NOK", .Reference = "0001001900", .Open = False, .DueDate = New Date(2024, 1, 20)})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        oServer.Stop()
        Threading.Thread.CurrentThread.CurrentCulture = oCulture
    End Sub

    ' The program's database with company 1's ERP profile 1: a web service for user pelnovik, with
    ' the connection string given (the service's company, password and address).
    Friend Shared Function NewERPDal(ByVal sConnection As String) As valdeNia.DAL
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "Profile" & Guid.NewGuid.ToString("N") & ".mdb")
        Using c As Data.Common.DbConnection = Data.Common.DbProviderFactories.GetFactory("Mono.Data.Sqlite").CreateConnection
            c.ConnectionString = "Data Source=" & sFile
            c.Open()
            Using k As Data.Common.DbCommand = c.CreateCommand
                k.CommandText = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Profile.sql"))
                k.ExecuteNonQuery()
                k.CommandText = "INSERT INTO DB_Profile (Constring1, Constring2, UID, PWD, DBProfile_ID, Name, ProviderType, DatabaseType, Company_ID) " &
                    "VALUES (@c, '', 'pelnovik', '', 1, 'ERP', @p, 0, 1)"
                AddParameter(k, "@c", sConnection)
                AddParameter(k, "@p", CInt(valdeNia.DAL.ProviderType.WCF))
                k.ExecuteNonQuery()
            End Using
        End Using
        Environment.SetEnvironmentVariable("BabelBase", sFile)
        ' As the automatic matching opens its ERP lookups.
        Dim oDal As New valdeNia.DAL
        oDal.TypeOfMatching = valdeNia.DAL.MatchingType.Automatic
        oDal.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB
        oDal.Company_ID = 1
        oDal.DBProfile_ID = 1
        Assert.True(oDal.ConnectToDB(), oDal.ErrorMessage & oDal.InnerException?.ToString())
        Return oDal
    End Function

    Private Shared Sub AddParameter(ByVal k As Data.Common.DbCommand, ByVal sName As String, ByVal oValue As Object)
        Dim p As Data.Common.DbParameter = k.CreateParameter()
        p.ParameterName = sName
        p.Value = oValue
        k.Parameters.Add(p)
    End Sub

    ' The OData service of company ZENRITEC_NO, at the address its profile gives.
    Private Shared Function ZenritecDal(ByVal sPassword As String) As valdeNia.DAL
        Return NewERPDal("Url=" & ConfigurationManager.AppSettings("ERP_Server") & "/;PWD=" & sPassword & ";Company=ZENRITEC_NO")
    End Function

    <Fact>
    Public Sub RestLookup_FindsTheOpenEntryOfTheInvoiceNo()
        Dim oDal As valdeNia.DAL = ZenritecDal("erp-secret")
        oDal.SQL = "customers,""documentNo"",""10023"""
        Assert.True(oDal.Reader_Execute(-1), oDal.ErrorMessage)
        Assert.True(oDal.Reader_ReadRecord())
        Assert.Equal("10023", oDal.Reader_GetString("BBRET_InvoiceNo"))
        Assert.Equal("125050", oDal.Reader_GetString("BBRET_Amount"))
        Assert.Equal("C100", oDal.Reader_GetString("BBRET_CustomerNo"))
        Assert.Equal("Fjordkraft AS", oDal.Reader_GetString("BBRET_Name"))
        Assert.Equal("NOK", oDal.Reader_GetString("BBRET_Currency"))
        Assert.Equal("1", oDal.Reader_GetString("BBRET_Filter"))
        Assert.False(oDal.Reader_ReadRecord())
    End Sub

    <Fact>
    Public Sub RestLookup_ByAmountShareGivesEachPart_AndAWrongPasswordIsReported()
        ' "600/2": the amount looked for is a share of the payment; an entry without currency is
        ' in the company's own.
        Dim oDal As valdeNia.DAL = ZenritecDal("erp-secret")
        oDal.SQL = "customers,""amount"",""600/2"""
        Assert.True(oDal.Reader_Execute(-1), oDal.ErrorMessage)
        Assert.True(oDal.Reader_ReadRecord())
        Assert.Equal("10024", oDal.Reader_GetString("BBRET_InvoiceNo"))
        Assert.Equal("NOK", oDal.Reader_GetString("BBRET_Currency"))
        ' "300": the amount itself, without a share.
        oDal.SQL = "customers,""amount"",""300"""
        Assert.True(oDal.Reader_Execute(-1), oDal.ErrorMessage)
        Assert.True(oDal.Reader_ReadRecord())
        Assert.Equal("10024", oDal.Reader_GetString("BBRET_InvoiceNo"))

        Dim oRefused As valdeNia.DAL = ZenritecDal("wrong")
        oRefused.SQL = "customers,""documentNo"",""10023"""
        Assert.False(oRefused.Reader_Execute(-1))
        Assert.Contains("401", oRefused.ErrorMessage)
    End Sub

    ' The invoice search of company SOLVETRO, at the WEBSERVICE_URL setting: an invoice found by its
    ' customer; one that is paid comes back, filtered out.
    <Fact>
    Public Sub InvoiceSearch_FindsTheCustomersInvoices_AndMarksAPaidOneFilteredOut()
        Dim oDal As valdeNia.DAL = NewERPDal("PWD=erp-secret;Company=SOLVETRO")
        oDal.SQL = "invoices,""CustomerID"",""C200"""
        Assert.True(oDal.Reader_Execute(-1), oDal.ErrorMessage)
        Dim aRows As New List(Of String)
        Do While oDal.Reader_ReadRecord()
            aRows.Add(oDal.Reader_GetString("BBRET_InvoiceNo") & " " & oDal.Reader_GetString("BBRET_Amount") & " " &
                oDal.Reader_GetString("BBRET_MatchID") & " " & oDal.Reader_GetString("BBRET_Filter"))
        Loop
        Assert.Equal({"10024 30000  1", "10019 0 0001001900 0"}, aRows)
    End Sub

    ' The OData service of company SYVOZA_NO, at the SYVOZA_RESTAPI_URL_NO setting: the open entry of
    ' the amount, with its customer's name and address from the customers' set.
    <Fact>
    Public Sub SyvozaLookup_FindsTheEntryOfTheAmountAndItsCustomer()
        Dim oDal As valdeNia.DAL = NewERPDal("PWD=erp-secret;Company=SYVOZA_NO")
        oDal.SQL = "ZenlaFen_Customer_Ledger_Entries,""Amount"",""125050"""
        Assert.True(oDal.Reader_Execute(-1), oDal.ErrorMessage)
        Assert.True(oDal.Reader_ReadRecord())
        Assert.Equal("10023 125050 NOK C100 Fjordkraft AS Kaigata 3 5016 Bergen", String.Join(" ",
            From s In {"InvoiceNo", "Amount", "Currency", "CustomerNo", "Name", "Address", "Zip", "City"} Select oDal.Reader_GetString("BBRET_" & s)))
        Assert.False(oDal.Reader_ReadRecord())
        ' "125050/100": the amount divided out, with its decimal point.
        oDal.SQL = "ZenlaFen_Customer_Ledger_Entries,""Amount"",""125050/100"""
        Assert.True(oDal.Reader_Execute(-1), oDal.ErrorMessage)
        Assert.True(oDal.Reader_ReadRecord())
        Assert.Equal("10023", oDal.Reader_GetString("BBRET_InvoiceNo"))
    End Sub

    ' The OData sets of company Pelbevia, at the address its profile gives, signed in with the
    ' token that the sign-in stand-in gives for the profile's password (the client secret): the
    ' open item of an invoice number and amount, the open items of a customer (all of them) by its
    ' number and found by name, and exchange rates, by code and by code and date (NOK is 1 without
    ' asking the service, which refuses a wrong password).
    <Fact>
    Public Sub PelbeviaLookup_FindsOpenItemsAndRates_AndAWrongPasswordIsRefused()
        oServer.Add(New Servers.ErpRestServer.Entry With {.Name = "Havbruk AS", .CustomerNo = "C200", .DocumentNo = "10031",
            .Amount = 80D, .CurrencyCode = "EUR", .DueDate = New Date(2024, 3, 25), .PostingDate = New Date(2024, 2, 25)})
        oServer.AddRate("EUR", 11.2D, New Date(2026, 11, 1))
        oServer.AddRate("EUR", 11.5D, New Date(2026, 12, 1))
        Dim oDal As valdeNia.DAL = NewERPDal("Url=" & ConfigurationManager.AppSettings("ERP_Server") & "/;PWD=erp-secret;Company=Pelbevia")
        Dim aRows As New List(Of String)
        For Each sSQL As String In {"R025ApnePostRestbelopWeb,""BBRET_InvoiceNo+BBRET_Amount"",""10023"",""125050""",
            "R025ApnePostRestbelopWeb,""BBRET_CustomerNo"",""C200""", "R025InnBetKundeNavnWeb,""Navn"",""Havbruk AS""",
            "CurrencyExchangeRatesWeb,""Currency_Code+Starting_Date"",""EUR"",""2026-11-01""", "CurrencyExchangeRatesWeb,""Currency_Code"",""EUR"""}
            oDal.SQL = sSQL
            Assert.True(oDal.Reader_Execute(-1), oDal.ErrorMessage)
            Do While oDal.Reader_ReadRecord()
                aRows.Add(String.Join(" ", From s In If(sSQL.StartsWith("Currency"), {"CurrencyCode", "CurrencyRate"},
                    {"InvoiceNo", "Amount", "Currency", "CustomerNo", "Name", "MatchID"}) Select oDal.Reader_GetString("BBRET_" & s)))
            Loop
        Next
        Assert.Equal({"10023 125050 NOK C100 Fjordkraft AS 10023", "10024 30000 NOK C200 Havbruk AS 10024", "10031 8000 EUR C200 Havbruk AS 10031",
            "10024 30000 NOK C200 Havbruk AS 10024", "10031 8000 EUR C200 Havbruk AS 10031", "EUR 11,2", "EUR 11,5"}, aRows)

        Dim oRefused As valdeNia.DAL = NewERPDal("Url=" & ConfigurationManager.AppSettings("ERP_Server") & "/;PWD=wrong;Company=Pelbevia")
        oRefused.SQL = "CurrencyExchangeRatesWeb,""Currency_Code"",""NOK"""
        Assert.True(oRefused.Reader_Execute(-1), oRefused.ErrorMessage)
        Assert.True(oRefused.Reader_ReadRecord())
        Assert.Equal("1.00", oRefused.Reader_GetString("BBRET_CurrencyRate").Trim())
        oRefused.SQL = "R025InnBetKundeNavnWeb,""Navn"",""Havbruk AS"""
        Assert.False(oRefused.Reader_Execute(-1))
        Assert.Contains("401", oRefused.ErrorMessage)
    End Sub

    ' The object service of company EvdeMex, at the Patent_Fase1URL setting: the item of the KID.
    <Fact>
    Public Sub EvdemexLookup_FindsTheItemOfTheKid()
        Dim oDal As valdeNia.DAL = NewERPDal("PWD=erp-secret;Company=EvdeMex")
        oDal.SQL = "evvipelnoviks,""kid"",""0001002300"""
        Assert.True(oDal.Reader_Execute(-1), oDal.ErrorMessage)
        Assert.True(oDal.Reader_ReadRecord())
        Assert.Equal("10023 125050 C100 Fjordkraft AS", String.Join(" ",
            From s In {"InvoiceNo", "Amount", "CustomerNo", "Name"} Select oDal.Reader_GetString("BBRET_" & s)))
        Assert.False(oDal.Reader_ReadRecord())
    End Sub

    ' The payer service of company GARRALIX, at the address its profile gives: the owner of a bank
    ' account, with the address that a second search by customer number finds.
    <Fact>
    Public Sub GarralixLookup_FindsTheOwnerOfTheBankAccount()
        Dim oDal As valdeNia.DAL = NewERPDal("Url=" & ConfigurationManager.AppSettings("ERP_Server") & "/Rest/;PWD=erp-secret;Company=GARRALIX")
        oDal.SQL = "CremulSokBankkonto,""BBRET_Bankkonto"",""15030012345"""
        Assert.True(oDal.Reader_Execute(-1), oDal.ErrorMessage)
        Assert.True(oDal.Reader_ReadRecord())
        Assert.Equal("C100 Fjordkraft AS Kaigata 3 5016 Bergen", String.Join(" ",
            From s In {"CustomerNo", "Name", "Adr2", "Zip", "City"} Select oDal.Reader_GetString("BBRET_" & s)))
        Assert.False(oDal.Reader_ReadRecord())
    End Sub

End Class
