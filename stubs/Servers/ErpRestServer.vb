' Stand-in for the ERPs' REST services of open customer entries that the core's DAL asks for its
' matching lookups: an HTTP server on this machine (System.Net.HttpListener) at the address given
' to Start, which the ERP profile's connection string (Url=) or the connectors' settings name.
' It keeps the entries it is given in memory, asks for the user and password it was given (Basic
' authentication), and answers as JSON, each reply in the form its connector reads:
' - GET .../companies(<id>)/customers?$filter=... (DAL.RunWCF_ZENRITEC): the entries that the
'   OData filter picks ("field eq value", joined by spaces or "and", and "contains(field, 'text')");
' - POST .../accounting/invoices/search with one form pair "Key=value" (DAL.RunWCF_Naviga): the
'   entries whose InvoiceID, CustomerID, ExternalRef or InvoiceBalanceValue is the value, or whose
'   name (NameSearchString) or address (AddressSearchString) holds it;
' - GET .../ZenlaFen_Customer_Ledger_Entries, ZenlaFen_Customers or ZenlaFen_Customer_Bank_Accounts
'   ?$filter=... (DAL.RunWCF_Syvoza): OData sets of the open entries, their customers (one row
'   each) and the customers' bank accounts;
' - GET .../objects/<object>?filter=... (DAL.RunWCF_Evdemex): the entries as a JSON array;
' - POST .../Rest/CremulSokBetaler, CremulSokBankkonto or CremulKidKonto with form pairs
'   "BBRET_<field>=pattern", % a wildcard (DAL.RunWCF_GARRALIXTorsaVex): the customers whose
'   fields all fit (one row each); the bank account search gives each account's owner;
' - GET .../R025ApnePostRestbelopWeb, R025ApnePostRestbelopVendorWeb, R025InnBetKundeNavnWeb or
'   CurrencyExchangeRatesWeb?$filter=... (DAL.RunWCF_Pelbevia, signed in with the token of
'   stubs/MicrosoftIdentityClient.vb): OData sets of the open customer and vendor entries, the
'   customers (one row each, with their number of open entries) and the exchange rates given
'   (by code and starting date);
'   POST .../R025InnBetKundeNavnWeb of a new KundeNr and Navn adds that customer.
Option Strict Off
Option Explicit On

Imports System.Globalization
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading

Namespace Servers

    Public Class ErpRestServer

        ''' <summary>One open customer ledger entry.</summary>
        Public Class Entry
            Public Name As String = ""
            Public CustomerNo As String = ""
            Public DocumentNo As String = ""
            Public Amount As Decimal
            Public CurrencyCode As String = ""
            Public Address As String = ""
            Public City As String = ""
            Public PostCode As String = ""
            Public Reference As String = ""
            Public DueDate As Date
            Public PostingDate As Date
            Public Open As Boolean = True
            Public BankAccount As String = ""
            Public Vendor As Boolean ' an entry of a vendor (Pelbevia's vendor set), not of a customer
        End Class

        Private oListener As New HttpListener
        Protected sUser As String
        Protected sPassword As String
        Protected aEntries As New List(Of Entry)
        ' The exchange rates, each as an entry of its currency code, rate (Amount) and starting date
        ' (PostingDate).
        Private aRates As New List(Of Entry)

        Public Sub New(ByVal sServiceUser As String, ByVal sServicePassword As String)
            sUser = sServiceUser
            sPassword = sServicePassword
        End Sub

        Public Sub Start(ByVal sAddress As String)
            oListener.Prefixes.Add(sAddress.TrimEnd("/"c) & "/")
            oListener.Start()
            Dim oThread As New Thread(AddressOf Listen)
            oThread.IsBackground = True
            oThread.Start()
        End Sub

        Public Sub [Stop]()
            oListener.Close()
        End Sub

        Public Sub Add(ByVal oEntry As Entry)
            SyncLock aEntries
                aEntries.Add(oEntry)
            End SyncLock
        End Sub

        ''' <summary>The exchange rate of a currency from a date: the company's own currency for one unit of it.</summary>
        Public Sub AddRate(ByVal sCurrencyCode As String, ByVal nRate As Decimal, ByVal dStartingDate As Date)
            SyncLock aEntries
                aRates.Add(New Entry With {.CurrencyCode = sCurrencyCode, .Amount = nRate, .PostingDate = dStartingDate})
            End SyncLock
        End Sub

        Private Sub Listen()
            Do
                Dim oContext As HttpListenerContext
                Try
                    oContext = oListener.GetContext()
                Catch ex As Exception
                    Exit Do
                End Try
                Dim iStatus As Integer = HttpStatusCode.OK
                Dim sBody As String
                Try
                    sBody = Answer(oContext.Request, iStatus)
                Catch ex As Exception
                    iStatus = HttpStatusCode.BadRequest
                    sBody = "{""error"":{""message"":" & Quote(ex.Message) & "}}"
                End Try
                Dim aBytes() As Byte = Encoding.UTF8.GetBytes(sBody)
                oContext.Response.StatusCode = iStatus
                oContext.Response.ContentType = "application/json; charset=utf-8"
                oContext.Response.OutputStream.Write(aBytes, 0, aBytes.Length)
                oContext.Response.Close()
            Loop
        End Sub

        Private Function Answer(ByVal oRequest As HttpListenerRequest, ByRef iStatus As Integer) As String
            Dim sExpected As String = "Basic " & Convert.ToBase64String(Encoding.ASCII.GetBytes(sUser & ":" & sPassword))
            Dim sGiven As String = If(oRequest.Headers("Authorization"), "")
            If sGiven.StartsWith("Bearer ") Then
                ' The sign-in stand-in's token: the client id and secret, the secret being the password.
                Dim sToken As String = Encoding.UTF8.GetString(Convert.FromBase64String(sGiven.Substring(7)))
                If sToken.Substring(sToken.IndexOf(":"c) + 1) = sPassword Then sGiven = sExpected
            End If
            If sGiven <> sExpected Then
                iStatus = HttpStatusCode.Unauthorized
                Return "{""error"":{""message"":""Authentication failed""}}"
            End If
            If oRequest.HttpMethod = "POST" AndAlso oRequest.Url.AbsolutePath.EndsWith("/accounting/invoices/search") Then
                Return Search(New IO.StreamReader(oRequest.InputStream).ReadToEnd())
            End If
            Dim oSet As Match = Regex.Match(oRequest.Url.AbsolutePath, "/(ZenlaFen_\w+|R025\w+Web|CurrencyExchangeRatesWeb|objects/\w+|Rest/Cremul\w+)$")
            If oRequest.HttpMethod = "POST" AndAlso oSet.Groups(1).Value = "R025InnBetKundeNavnWeb" Then
                ' A new customer ({"KundeNr":"...","Navn":"..."}), answered as it is kept.
                Dim sPosted As String = New IO.StreamReader(oRequest.InputStream).ReadToEnd()
                Dim oCustomer As New Entry With {.Open = False, .CustomerNo = Posted(sPosted, "KundeNr"), .Name = Posted(sPosted, "Navn")}
                Add(oCustomer)
                iStatus = HttpStatusCode.Created
                Return CustomerRow(oCustomer, New List(Of Entry))
            End If
            If oSet.Success Then
                Dim sForm As String = New IO.StreamReader(oRequest.InputStream).ReadToEnd()
                Dim sFilter As String = If(oRequest.QueryString("$filter"), oRequest.QueryString("filter"))
                Dim aFound As New List(Of Entry)
                SyncLock aEntries
                    For Each oEntry As Entry In If(oSet.Groups(1).Value = "CurrencyExchangeRatesWeb", aRates, aEntries)
                        If If(oRequest.HttpMethod = "POST", FitsForm(sForm, oEntry), Picks(sFilter, oEntry)) Then aFound.Add(oEntry)
                    Next
                End SyncLock
                Return Rows(oSet.Groups(1).Value, aFound)
            End If
            Dim oPath As Match = Regex.Match(oRequest.Url.AbsolutePath, "/companies\(([^)]*)\)/([^/]+)$")
            If Not oPath.Success OrElse oPath.Groups(2).Value <> "customers" Then
                iStatus = HttpStatusCode.NotFound
                Return "{""error"":{""message"":""No such resource""}}"
            End If
            Dim aPicked As New List(Of Entry)
            SyncLock aEntries
                For Each oEntry As Entry In aEntries
                    If Picks(oRequest.QueryString("$filter"), oEntry) Then aPicked.Add(oEntry)
                Next
            End SyncLock
            Dim oJson As New StringBuilder("{""@odata.context"":""customers"",""value"":[")
            For i As Integer = 0 To aPicked.Count - 1
                Dim e As Entry = aPicked(i)
                If i > 0 Then oJson.Append(",")
                oJson.Append("{""name"":").Append(Quote(e.Name))
                oJson.Append(",""customerNo"":").Append(Quote(e.CustomerNo))
                oJson.Append(",""documentNo"":").Append(Quote(e.DocumentNo))
                oJson.Append(",""amount"":").Append(e.Amount.ToString("0.00", CultureInfo.InvariantCulture))
                oJson.Append(",""debitAmount"":").Append(e.Amount.ToString("0.00", CultureInfo.InvariantCulture))
                oJson.Append(",""currencyCode"":").Append(Quote(e.CurrencyCode))
                oJson.Append(",""address"":").Append(Quote(e.Address))
                oJson.Append(",""city"":").Append(Quote(e.City))
                oJson.Append(",""postCode"":").Append(Quote(e.PostCode))
                oJson.Append(",""dueDate"":").Append(Quote(e.DueDate.ToString("yyyy-MM-dd")))
                oJson.Append(",""postingDate"":").Append(Quote(e.PostingDate.ToString("yyyy-MM-dd")))
                oJson.Append(",""open"":").Append(If(e.Open, "true", "false")).Append("}")
            Next
            Return oJson.Append("]}").ToString()
        End Function

        ' The invoices whose field, as the form pair "Key=value" names it, is or holds the value.
        Private Function Search(ByVal sForm As String) As String
            Dim iEquals As Integer = sForm.IndexOf("="c)
            If iEquals < 0 Then Throw New ArgumentException("No search: " & sForm)
            Dim sKey As String = sForm.Substring(0, iEquals)
            Dim sValue As String = Uri.UnescapeDataString(sForm.Substring(iEquals + 1).Replace("+", " "))
            Dim oJson As New StringBuilder("{""items"":[")
            Dim bFirst As Boolean = True
            SyncLock aEntries
                For Each e As Entry In aEntries
                    Dim bPicked As Boolean
                    Select Case sKey
                        Case "InvoiceID" : bPicked = e.DocumentNo = sValue
                        Case "CustomerID" : bPicked = e.CustomerNo = sValue
                        Case "ExternalRef" : bPicked = e.Reference = sValue
                        Case "InvoiceBalanceValue" : bPicked = e.Amount = Decimal.Parse(sValue, CultureInfo.InvariantCulture)
                        Case "NameSearchString" : bPicked = e.Name.IndexOf(sValue, StringComparison.OrdinalIgnoreCase) >= 0
                        Case "AddressSearchString" : bPicked = e.Address.IndexOf(sValue, StringComparison.OrdinalIgnoreCase) >= 0
                        Case Else : Throw New ArgumentException("Unknown search: " & sKey)
                    End Select
                    If bPicked Then
                        If Not bFirst Then oJson.Append(",")
                        bFirst = False
                        oJson.Append("{""name"":").Append(Quote(e.Name))
                        oJson.Append(",""ID"":").Append(Quote(e.DocumentNo))
                        oJson.Append(",""CustomerNo"":").Append(Quote(e.CustomerNo))
                        oJson.Append(",""CustomerName"":").Append(Quote(e.Name))
                        oJson.Append(",""ExternalRef"":").Append(Quote(e.Reference))
                        oJson.Append(",""Balance"":").Append(If(e.Open, e.Amount, 0D).ToString("0.00", CultureInfo.InvariantCulture))
                        oJson.Append(",""TotalAmount"":").Append(e.Amount.ToString("0.00", CultureInfo.InvariantCulture))
                        oJson.Append(",""DueDate"":").Append(Quote(e.DueDate.ToString("yyyy-MM-dd")))
                        oJson.Append(",""CurrencyCode"":").Append(Quote(e.CurrencyCode))
                        oJson.Append(",""Address"":").Append(Quote(e.Address)).Append("}")
                    End If
                Next
            End SyncLock
            Return oJson.Append("]}").ToString()
        End Function

        ' The picked entries in the form of the set asked for; a set of customers (or of their bank
        ' accounts) has one row for each.
        Private Shared Function Rows(ByVal sSet As String, ByVal aPicked As List(Of Entry)) As String
            Dim aRows As New List(Of String)
            Dim aSeen As New HashSet(Of String)
            For Each e As Entry In aPicked
                Select Case sSet
                    Case "ZenlaFen_Customer_Ledger_Entries"
                        aRows.Add(Row(e, "Remaining_Amount", "Open", "Document_No", "Customer_No", "Currency_Code", "Due_Date"))
                    Case "ZenlaFen_Customers"
                        If aSeen.Add(e.CustomerNo) Then aRows.Add(Row(e, "Customer_No", "Name", "Search_Name", "Address", "Post_Code", "City"))
                    Case "ZenlaFen_Customer_Bank_Accounts"
                        If e.BankAccount <> "" AndAlso aSeen.Add(e.CustomerNo & " " & e.BankAccount) Then aRows.Add(Row(e, "Customer_No", "Bank_Account_No"))
                    Case "R025ApnePostRestbelopWeb", "R025ApnePostRestbelopVendorWeb"
                        If e.Open AndAlso e.Vendor = sSet.Contains("Vendor") Then aRows.Add(ODataEtag & Row(e, "BBRET_InvoiceNo", If(e.Vendor, "BBRET_VendorNo", "BBRET_CustomerNo"),
                            "Name", "BBRET_Amount", "BBRET_Currency", "Forfallsdato", "Bilagsdato").Substring(1).TrimEnd("}"c) & ",""Avdeling"":""""}")
                    Case "R025InnBetKundeNavnWeb"
                        If Not e.Vendor AndAlso aSeen.Add(e.CustomerNo) Then aRows.Add(CustomerRow(e, aPicked))
                    Case "CurrencyExchangeRatesWeb"
                        aRows.Add(ODataEtag & Row(e, "Currency_Code", "Relational_Exch_Rate_Amount").Substring(1))
                    Case "Rest/CremulSokBankkonto"
                        If aSeen.Add(e.CustomerNo) Then aRows.Add("{""BBRET_Type"":""Bankkonto""," & Row(e, "BBRET_Bankkonto", "BBRET_CustomerNo", "BBRET_Name").Substring(1))
                    Case "Rest/CremulSokBetaler", "Rest/CremulKidKonto"
                        If aSeen.Add(e.CustomerNo) Then aRows.Add("{""BBRET_MyField"":""""," & Row(e, "BBRET_CustomerNo", "BBRET_Name", "BBRET_Adr2", "BBRET_Zip", "BBRET_City").Substring(1))
                    Case Else ' objects/<object>
                        If Not sSet.StartsWith("objects/") Then Throw New ArgumentException("No such resource: " & sSet)
                        ' (The fields it does not keep come empty.)
                        aRows.Add(Row(e, "address", "aparId", "aparName", "amount", "bankAccount", "currency", "dueDate", "extInvRef", "kid", "place", "restAmount", "voucherNo").TrimEnd("}"c) &
                            ",""arAccount"":"""",""orderId"":"""",""sequenceNo"":"""",""soknadsnr"":"""",""type"":""""}")
                End Select
            Next
            If sSet.StartsWith("objects/") Then Return "[" & String.Join(",", aRows) & "]"
            If sSet.StartsWith("Rest/") Then Return "{""Result"":[" & String.Join(",", aRows) & "]}"
            Return "{""@odata.context"":""$metadata#" & sSet & """,""value"":[" & String.Join(",", aRows) & "]}"
        End Function

        ' The start of a row of Pelbevia's sets: its OData etag (the row's version) first, where the
        ' connector's parsers look for it.
        Private Const ODataEtag As String = "{""@odata.etag"":""W/\""1\"""","

        ' A customer of Pelbevia's R025InnBetKundeNavnWeb, with the number of its open entries
        ' among those given.
        Private Shared Function CustomerRow(ByVal oCustomer As Entry, ByVal aPicked As List(Of Entry)) As String
            Return ODataEtag & Row(oCustomer, "id", "KundeNr", "Navn").Substring(1).TrimEnd("}"c) &
                ",""Antall"":" & aPicked.FindAll(Function(e) e.Open AndAlso e.CustomerNo = oCustomer.CustomerNo).Count & "}"
        End Function

        ' The value of a string field of a posted JSON object.
        Private Shared Function Posted(ByVal sJson As String, ByVal sField As String) As String
            Return Regex.Match(sJson, """" & sField & """\s*:\s*""([^""]*)""").Groups(1).Value
        End Function

        ' One JSON object of the entry's fields under the names given; amounts are numbers.
        Protected Shared Function Row(ByVal oEntry As Entry, ByVal ParamArray aNames() As String) As String
            Dim aPairs As New List(Of String)
            For Each sName As String In aNames
                Dim sValue As String = Field(oEntry, sName)
                If Not (sName.ToLowerInvariant().Contains("amount") OrElse sName = "Open") Then sValue = Quote(sValue)
                aPairs.Add(Quote(sName) & ":" & sValue)
            Next
            Return "{" & String.Join(",", aPairs) & "}"
        End Function

        ' True when every field of the form ("BBRET_<field>=pattern&...") fits the entry, whatever
        ' the case.
        Private Shared Function FitsForm(ByVal sForm As String, ByVal oEntry As Entry) As Boolean
            For Each sPair As String In sForm.Split("&"c)
                Dim aPair() As String = sPair.Split("="c)
                If Not Fits(Field(oEntry, Uri.UnescapeDataString(aPair(0))), "@" & Uri.UnescapeDataString(aPair(1).Replace("+", " "))) Then Return False
            Next
            Return True
        End Function

        ' True when the value fits the pattern: * and % stand for any text, @ before it ignores case
        ' and | separates alternatives (as the ERPs' filters have it); numbers compare by value.
        Protected Shared Function Fits(ByVal sValue As String, ByVal sPattern As String) As Boolean
            For Each sAlternative As String In sPattern.Split("|"c)
                Dim nValue, nPattern As Decimal
                If Decimal.TryParse(sValue, NumberStyles.Number, CultureInfo.InvariantCulture, nValue) AndAlso
                    Decimal.TryParse(sAlternative.Replace(",", "."), NumberStyles.Number, CultureInfo.InvariantCulture, nPattern) Then
                    If nValue = nPattern Then Return True
                ElseIf Regex.IsMatch(sValue, "^" & Regex.Escape(sAlternative.TrimStart("@"c)).Replace("\*", ".*").Replace("%", ".*") & "$",
                    If(sAlternative.StartsWith("@"), RegexOptions.IgnoreCase, RegexOptions.None)) Then
                    Return True
                End If
            Next
            Return False
        End Function

        ' True when every condition of the filter holds for the entry; an empty filter picks all.
        Private Shared Function Picks(ByVal sFilter As String, ByVal oEntry As Entry) As Boolean
            If String.IsNullOrEmpty(sFilter) Then Return True
            Dim iConditions As Integer = 0
            For Each oCondition As Match In Regex.Matches(sFilter, "contains\(\s*(\w+)\s*,\s*'((?:[^']|'')*)'\s*\)|(\w+)\s+eq\s+('(?:[^']|'')*'|[^\s)]+)", RegexOptions.IgnoreCase)
                iConditions += 1
                If oCondition.Groups(1).Success Then
                    If Field(oEntry, oCondition.Groups(1).Value).IndexOf(oCondition.Groups(2).Value.Replace("''", "'"), StringComparison.OrdinalIgnoreCase) < 0 Then Return False
                Else
                    Dim sValue As String = oCondition.Groups(4).Value
                    If sValue.StartsWith("'") Then
                        If Not String.Equals(Field(oEntry, oCondition.Groups(3).Value), sValue.Substring(1, sValue.Length - 2).Replace("''", "'"), StringComparison.OrdinalIgnoreCase) Then Return False
                    Else
                        Dim nValue As Decimal = Decimal.Parse(sValue, CultureInfo.InvariantCulture)
                        Dim sField As String = Field(oEntry, oCondition.Groups(3).Value)
                        Dim nField As Decimal
                        If Not Decimal.TryParse(sField, NumberStyles.Number, CultureInfo.InvariantCulture, nField) OrElse nField <> nValue Then Return False
                    End If
                End If
            Next
            If iConditions = 0 Then Throw New ArgumentException("Invalid filter: " & sFilter)
            Return True
        End Function

        ' The entry's field under any of the names the ERPs give it (case, underscores and a BBRET_
        ' prefix aside).
        Protected Shared Function Field(ByVal oEntry As Entry, ByVal sName As String) As String
            Select Case sName.ToLowerInvariant().Replace("bbret_", "").Replace("_", "")
                Case "name", "name2", "searchname", "aparname", "customername", "navn" : Return oEntry.Name
                Case "customerno", "aparid", "vendorno", "kundenr", "id" : Return oEntry.CustomerNo
                Case "documentno", "invoiceno", "voucherno" : Return oEntry.DocumentNo
                Case "amount", "belop", "relationalexchrateamount" : Return oEntry.Amount.ToString("0.00", CultureInfo.InvariantCulture)
                Case "remainingamount", "grossamount", "restamount", "restbelop" : Return If(oEntry.Open, oEntry.Amount, 0D).ToString("0.00", CultureInfo.InvariantCulture)
                Case "currencycode", "currency" : Return oEntry.CurrencyCode
                Case "address", "adr2" : Return oEntry.Address
                Case "city", "place" : Return oEntry.City
                Case "postcode", "zip" : Return oEntry.PostCode
                Case "bankaccount", "bankaccountno", "bankkonto" : Return oEntry.BankAccount
                Case "kid", "extinvref", "externalref", "externaldocumentno", "yourreference" : Return oEntry.Reference
                Case "duedate", "forfallsdato" : Return oEntry.DueDate.ToString("yyyy-MM-dd")
                Case "bilagsdato", "startingdate" : Return oEntry.PostingDate.ToString("yyyy-MM-dd")
                Case "open" : Return If(oEntry.Open, "true", "false")
                Case "trsourcecode" : Return "AR"
                Case Else : Throw New ArgumentException("Unknown field: " & sName)
            End Select
        End Function

        Protected Shared Function Quote(ByVal s As String) As String
            Return """" & s.Replace("\", "\\").Replace("""", "\""") & """"
        End Function

    End Class

End Namespace
