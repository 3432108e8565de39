' Automatic matching against the stand-in ERP database (ERP.sql), through the program's own
' matching module, on a new program database made from Profile.sql: the rules it rests on.
Imports Xunit

Public Class MatchingTests

    ' ERP open items: invoice 10001 of customer 501 (1 250,00), invoice 20002 of customer 502, whose
    ' bank account is 98765432103 (800,00), and two items of customer 503 (300,00 and 450,00).
    Private Const ERPItems As String = "INSERT INTO Customer VALUES ('501', 'Kari Nordmann', '', '0150', '12345678903'); " &
        "INSERT INTO Customer VALUES ('502', 'Ola Hansen', '', '5003', '98765432103'); " &
        "INSERT INTO Customer VALUES ('503', 'Per Olsen', '', '7010', '11112222333'); " &
        "INSERT INTO OpenItem VALUES ('1001', '501', '10001', 1250, 'NOK', '2024-03-01', 'M10001'); " &
        "INSERT INTO OpenItem VALUES ('1001', '502', '20002', 800, 'NOK', '2024-03-01', 'M20002'); " &
        "INSERT INTO OpenItem VALUES ('1001', '503', '30003', 300, 'NOK', '2024-03-01', 'M30003'); " &
        "INSERT INTO OpenItem VALUES ('1001', '503', '30004', 450, 'NOK', '2024-03-01', 'M30004'); " &
        "INSERT INTO OpenItem VALUES ('1001', '501', '40004', 99, 'SEK', '2024-03-01', 'M40004')"

    Private Const OnInvoice As String = "SELECT O.ClientNo AS BBRET_ClientNo, O.CustomerNo AS BBRET_CustomerNo, O.InvoiceNo AS BBRET_InvoiceNo, O.Amount*100 AS BBRET_Amount, O.Currency AS BBRET_Currency, O.MatchID AS BBRET_MatchID, C.Name AS BBRET_Name FROM OpenItem O, Customer C WHERE O.CustomerNo = C.CustomerNo AND O.InvoiceNo = 'BB_InvoiceIdentifier'"
    Private Const OnCustomer As String = "SELECT O.ClientNo AS BBRET_ClientNo, O.CustomerNo AS BBRET_CustomerNo, O.InvoiceNo AS BBRET_InvoiceNo, O.Amount*100 AS BBRET_Amount, O.Currency AS BBRET_Currency, O.MatchID AS BBRET_MatchID, C.Name AS BBRET_Name FROM OpenItem O, Customer C WHERE O.CustomerNo = C.CustomerNo AND C.BankAccount = 'BB_AccountNo'"

    Private Shared Function Payment(ByVal oBatch As valdeNia.Batch, ByVal sName As String, ByVal sAccount As String, ByVal nAmount As Double, ByVal sText As String, Optional ByVal sCurrency As String = "NOK") As valdeNia.Payment
        Dim oPayment As valdeNia.Payment = oBatch.Payments.Add()
        oPayment.VB_Profile = oBatch.VB_Profile
        oPayment.E_Name = sName
        oPayment.E_Account = sAccount
        oPayment.I_Account = MatchingData.ClientAccount
        oPayment.PayCode = "601"
        oPayment.MON_InvoiceAmount = nAmount
        oPayment.MON_TransferredAmount = nAmount
        oPayment.MON_InvoiceCurrency = sCurrency
        oPayment.MON_TransferCurrency = sCurrency
        Dim oInvoice As valdeNia.Invoice = oPayment.Invoices.Add()
        oInvoice.MON_InvoiceAmount = nAmount
        oInvoice.MATCH_Original = True
        oInvoice.MATCH_Final = True
        Dim oFreetext As valdeNia.Freetext = oInvoice.Freetexts.Add()
        oFreetext.Qualifier = 1
        oFreetext.Text = sText
        Return oPayment
    End Function

    Private Shared Function NewFiles(ByVal oProfile As valdeNia.Profile) As valdeNia.BabelFiles
        Dim oBabelFiles As New valdeNia.BabelFiles
        oBabelFiles.VB_Profile = oProfile
        Dim oBabelFile As valdeNia.BabelFile = oBabelFiles.Add()
        oBabelFile.VB_Profile = oProfile
        oBabelFile.VB_FileSetupID = 1
        oBabelFile.CreateBatches()
        oBabelFile.Batches.Add().VB_Profile = oProfile
        Return oBabelFiles
    End Function

    <Fact>
    Public Sub AutoMatching_MatchesOnInvoiceNumberAndOnCustomerAndLeavesTheRestOpen()
        Dim oProfile As valdeNia.Profile = MatchingData.NewSetup(ERPItems, "", "1", "On invoice", OnInvoice, "2", "On customer", OnCustomer)
        Dim oBabelFiles As valdeNia.BabelFiles = NewFiles(oProfile)
        Dim oBatch As valdeNia.Batch = oBabelFiles(1).Batches(1)
        Dim oOnInvoice As valdeNia.Payment = Payment(oBatch, "Kari Nordmann", "", 125000, "Faktura 10001")
        Dim oOnCustomer As valdeNia.Payment = Payment(oBatch, "Ola Hansen", "98765432103", 80000, "Husleie mars")
        Dim oOpen As valdeNia.Payment = Payment(oBatch, "Per Hansen", "55556666777", 33300, "Gave")
        Dim sError As String = ""

        Assert.Equal(1S, PelnoVik.AutoMatch.AutoMatching(oBabelFiles, 1, 1, False, 10, 1, sError, "", True, False))

        Assert.Equal(valdeNia.BabelFiles.MatchStatus.Matched, oOnInvoice.MATCH_Matched)
        Assert.Equal("M10001", MatchingData.FinalInvoice(oOnInvoice).MATCH_ID)
        Assert.Equal("On invoice", oOnInvoice.MATCH_HowMatched)
        Assert.Equal(valdeNia.BabelFiles.MatchStatus.Matched, oOnCustomer.MATCH_Matched)
        Assert.Equal("502", MatchingData.FinalInvoice(oOnCustomer).CustomerNo)
        Assert.Equal("On customer", oOnCustomer.MATCH_HowMatched)
        Assert.Equal(valdeNia.BabelFiles.MatchStatus.NotMatched, oOpen.MATCH_Matched)
    End Sub

    <Fact>
    Public Sub MatchOnInvoiceID_PostsADifferenceWithinTheAdjustmentOnItsAccount_AndLeavesAnotherCurrencyOpen()
        Dim oProfile As valdeNia.Profile = MatchingData.NewSetup(ERPItems, "INSERT INTO Match_DiffAccounts (DiffAccount_ID, Company_ID, Client_ID, Name, Pattern, Type, Txt) VALUES (1, '1', 1, 'Øreavrunding', '8160', '2', 'Avrunding'); INSERT INTO Match_Diff (Company_ID, MatchDiff_ID, Amount, Currency, Exact, MATCH_DiffAccountID) VALUES (1, 1, '500', 'NOK', 0, 1)", "1", "On invoice", OnInvoice)
        Dim oBabelFiles As valdeNia.BabelFiles = NewFiles(oProfile)
        Dim oBatch As valdeNia.Batch = oBabelFiles(1).Batches(1)
        Dim oShort As valdeNia.Payment = Payment(oBatch, "Kari Nordmann", "", 124800, "Faktura 10001")
        Dim oSEK As valdeNia.Payment = Payment(oBatch, "Kari Nordmann", "", 9900, "Faktura 40004")
        Dim sError As String = ""

        Assert.Equal(1S, PelnoVik.AutoMatch.AutoMatching(oBabelFiles, 1, 1, False, 10, 1, sError, "", True, False))

        Assert.Equal(valdeNia.BabelFiles.MatchStatus.Matched, oShort.MATCH_Matched)
        Dim oDifference As valdeNia.Invoice = Nothing
        For Each oInvoice As valdeNia.Invoice In oShort.Invoices
            If oInvoice.MATCH_Final And oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnGL Then oDifference = oInvoice
        Next
        Assert.Equal("8160", oDifference.MATCH_ID)
        Assert.Equal(-200.0, oDifference.MON_InvoiceAmount)
        Assert.Equal(valdeNia.BabelFiles.MatchStatus.NotMatched, oSEK.MATCH_Matched)
    End Sub

    <Fact>
    Public Sub MatchOnCustomer_MatchesTheOpenItemsThatAddUpToThePayment()
        Dim oProfile As valdeNia.Profile = MatchingData.NewSetup(ERPItems, "", "2", "On customer", OnCustomer)
        Dim oBabelFiles As valdeNia.BabelFiles = NewFiles(oProfile)
        Dim oPayment As valdeNia.Payment = Payment(oBabelFiles(1).Batches(1), "Per Olsen", "11112222333", 75000, "Husleie")
        Dim sError As String = ""

        Assert.Equal(1S, PelnoVik.AutoMatch.AutoMatching(oBabelFiles, 1, 1, False, 10, 1, sError, "", True, False))

        Assert.Equal(valdeNia.BabelFiles.MatchStatus.Matched, oPayment.MATCH_Matched)
        Dim sIDs As String = ""
        For Each oInvoice As valdeNia.Invoice In oPayment.Invoices
            If oInvoice.MATCH_Final Then sIDs = sIDs & oInvoice.MATCH_ID & " "
        Next
        Assert.Equal("M30003 M30004 ", sIDs)
    End Sub

    <Fact>
    Public Sub AutoMatching_ReturnsTheERPConnectionsErrorWhenTheERPDatabaseIsMissing()
        Dim oProfile As valdeNia.Profile = MatchingData.NewSetup(ERPItems, "UPDATE DB_Profile SET Constring1 = 'Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & IO.Path.Combine(IO.Path.GetTempPath(), "no such folder", "ERP.mdb") & "'", "1", "On invoice", OnInvoice)
        Dim oBabelFiles As valdeNia.BabelFiles = NewFiles(oProfile)
        Dim oPayment As valdeNia.Payment = Payment(oBabelFiles(1).Batches(1), "Kari Nordmann", "", 125000, "Faktura 10001")
        Dim sError As String = ""

        Assert.Equal(-1S, PelnoVik.AutoMatch.AutoMatching(oBabelFiles, 1, 1, False, 10, 1, sError, "", True, False))

        Assert.Contains("ERP.mdb", sError)
        Assert.Equal(valdeNia.BabelFiles.MatchStatus.NotMatched, oPayment.MATCH_Matched)
    End Sub

End Class
