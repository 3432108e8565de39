' Stand-in for the ERPs' REST services of open customer entries that the core's DAL asks for its
' matching lookups: an HTTP server on this machine (System.Net.HttpListener) at the address given
' to Start, which the ERP profile's connection string (Url=) or the WEBSERVICE_URL setting names.
' It keeps the entries it is given in memory, asks for the user and password it was given (Basic
' authentication), and answers, as JSON with each entry's "name" first:
' - GET .../companies(<id>)/customers?$filter=... (DAL.RunWCF_ZENRITEC): the entries that the
'   OData filter picks ("field eq value", joined by spaces or "and", and "contains(field, 'text')");
' - POST .../accounting/invoices/search with one form pair "Key=value" (DAL.RunWCF_Naviga): the
'   entries whose InvoiceID, CustomerID, ExternalRef or InvoiceBalanceValue is the value, or whose
'   name (NameSearchString) or address (AddressSearchString) holds it.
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
        End Class

        Private oListener As New HttpListener
        Private sUser As String
        Private sPassword As String
        Private aEntries As New List(Of Entry)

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

        Private Sub Listen()
            Do
                Dim oContext As HttpListenerContext
                Try
                    oContext = oListener.GetContext()
                Catch ex As Exception
                    Exit Do
                End Try
                Dim iStatus As Integer = 200
                Dim sBody As String
                Try
                    sBody = Answer(oContext.Request, iStatus)
                Catch ex As Exception
                    iStatus = 400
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
            If oRequest.Headers("Authorization") <> sExpected Then
                iStatus = 401
                Return "{""error"":{""message"":""Authentication failed""}}"
            End If
            If oRequest.HttpMethod = "POST" AndAlso oRequest.Url.AbsolutePath.EndsWith("/accounting/invoices/search") Then
                Return Search(New IO.StreamReader(oRequest.InputStream).ReadToEnd())
            End If
            Dim oPath As Match = Regex.Match(oRequest.Url.AbsolutePath, "/companies\(([^)]*)\)/([^/]+)$")
            If Not oPath.Success OrElse oPath.Groups(2).Value <> "customers" Then
                iStatus = 404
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

        Private Shared Function Field(ByVal oEntry As Entry, ByVal sName As String) As String
            Select Case sName.ToLowerInvariant()
                Case "name", "name2" : Return oEntry.Name
                Case "customerno" : Return oEntry.CustomerNo
                Case "documentno" : Return oEntry.DocumentNo
                Case "amount" : Return oEntry.Amount.ToString(CultureInfo.InvariantCulture)
                Case "currencycode" : Return oEntry.CurrencyCode
                Case "address" : Return oEntry.Address
                Case "city" : Return oEntry.City
                Case "postcode" : Return oEntry.PostCode
                Case Else : Throw New ArgumentException("Unknown field: " & sName)
            End Select
        End Function

        Private Shared Function Quote(ByVal s As String) As String
            Return """" & s.Replace("\", "\\").Replace("""", "\""") & """"
        End Function

    End Class

End Namespace
