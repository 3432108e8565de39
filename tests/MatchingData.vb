' The databases the matching tests run on: a new program database from Profile.sql with one
' company, file setup, client and account, and a new stand-in ERP database from ERP.sql that the
' company's DB profile 1 points at, with the ERP queries stored as the ERP query setup stores them.
Friend Module MatchingData

    Friend Const ClientAccount As String = "15030012345"

    Friend Sub Execute(ByVal sFile As String, ByVal sSQL As String)
        Using c As Data.Common.DbConnection = Data.Common.DbProviderFactories.GetFactory("Mono.Data.Sqlite").CreateConnection
            c.ConnectionString = "Data Source=" & sFile
            c.Open()
            Using k As Data.Common.DbCommand = c.CreateCommand
                k.CommandText = sSQL
                k.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Function NewFile(ByVal sName As String, ByVal sSchema As String) As String
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), sName & Guid.NewGuid.ToString("N") & ".mdb")
        Execute(sFile, IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sSchema)))
        Return sFile
    End Function

    ' aRules holds type, name and SQL of each automatic query, in the order they are tried.
    Friend Function NewSetup(ByVal sERPRows As String, ByVal sProgramRows As String, ByVal ParamArray aRules() As String) As valdeNia.Profile
        Dim sProgram As String = NewFile("Profile", "Profile.sql")
        Dim sERP As String = NewFile("ERP", "ERP.sql")
        Dim i As Integer
        Dim s As String

        ' The company, file setup, client and account as the setup stores them (a new company is
        ' saved through the licence, clients and accounts by the client setup's own SQL).
        s = "INSERT INTO Bank (Bank_ID, Name, Country) VALUES (0, 'Bank', 1);"
        s = s & "INSERT INTO Company (Company_ID, Name) VALUES (1, 'Nordlys');"
        s = s & "INSERT INTO FileSetup (Company_ID, FileSetup_ID, Shortname, AutoMatch) VALUES (1, 1, 'Innbetalinger', 1); INSERT INTO FileSetup2 (Company_ID, FileSetup_ID2) VALUES (1, 1);"
        s = s & "INSERT INTO Client (Company_ID, Client_ID, ClientNo, Name, DBProfile_ID) VALUES (1, 1, '1001', 'Nordlys', 1);"
        s = s & "INSERT INTO ClientFormat (Company_ID, ClientFormat_ID, Client_ID, FormatIn) VALUES (1, 1, 1, 1);"
        s = s & "INSERT INTO Account (Company_ID, Account_ID, Client_ID, Account) VALUES (1, 1, 1, '" & ClientAccount & "');"
        s = s & "INSERT INTO DB_Profile (Constring1, Constring2, UID, PWD, DBProfile_ID, Name, ProviderType, DatabaseType, Company_ID) VALUES ('Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sERP & "', '', '', '', 1, 'ERP', 0, 0, 1);"
        s = s & "INSERT INTO PatternGroup (Company_ID, PatternGroup_ID, DBProfile_ID, Name) VALUES ('1', 1, 1, 'Fakturanr');"
        s = s & "INSERT INTO Pattern (Company_ID, PatternGroup_ID, Description, Client_ID, Pattern_ID, DBProfile_ID, KID) VALUES (1, 1, '@#####@', 1, 1, 1, 'False');"
        s = s & "INSERT INTO Match_DiffAccounts (DiffAccount_ID, Company_ID, Client_ID, Name, Pattern, Type, Txt, [Function]) VALUES (9, '1', 1, 'Observasjon', '2999', '2', 'Observasjon', 'NOMATCH');"
        For i = 0 To UBound(aRules) Step 3
            s = s & "INSERT INTO ERPQuery (Company_ID, DBProfile_ID, ERPQuery_ID, Name, MatchType, DescGroup, Qorder, Type, SpecialMatch, UseAdjustment, ProposeMatch, UseAdjustmentFinal, CustomerNoSearch, IncludeOCR, Roundings) VALUES (1, 1, " & (i \ 3 + 1) & ", '" & aRules(i + 1) & "', '1', '1', " & (i \ 3 + 1) & ", '" & aRules(i) & "', '', 'True', 'False', 'False', 'False', 'False', '0');"
            s = s & "INSERT INTO ERPQueryLine (Company_ID, DBProfile_ID, ERPQuery_ID, ERPQueryLine_ID, QueryLine) VALUES (1, 1, " & (i \ 3 + 1) & ", 1, '" & valdeNia.vb_Utils.BBEncrypt(aRules(i + 2), 3).Replace("'", "''") & "');"
        Next i
        Execute(sProgram, s & sProgramRows)
        Execute(sERP, sERPRows)
        valdeNia.vb_Utils.SetEnvironment("BabelBase", sProgram)

        Dim oProfile As New valdeNia.Profile
        oProfile.Load(1)
        Return oProfile
    End Function

    Friend Function FinalInvoice(ByVal oPayment As valdeNia.Payment) As valdeNia.Invoice
        For Each oInvoice As valdeNia.Invoice In oPayment.Invoices
            If oInvoice.MATCH_Final And oInvoice.MATCH_Matched Then Return oInvoice
        Next
        Return Nothing
    End Function

End Module
