' Stand-in for the ERPs' SOAP services over HTTPS that the core's DAL asks for its matching lookups:
' a TLS server on this machine (TcpListener and SslStream, with the server certificate it is given)
' at the address given to Start, which the config's client endpoints or the ERP profile's
' connection string (Url=) name. It keeps the open customer entries it is given in memory (as
' ErpRestServer does) and answers the SOAP 1.1 calls by their body's element:
' - LogonKey (XLedger's authentication service, DAL.RunWCF_XLedger): a new key, for the user and
'   password it was given;
' - GetCustomerTransactionsData (XLedger's export service): the entries that its filter picks
'   ("[column] = "value"" or LIKE with %, joined by AND and OR), as the XML text of
'   CustomerTransactions; "Invalid User Access" for a key it did not give, and a fault unless the
'   connection's client certificate was issued by the client authority it was given;
' - ReadMultiple (the page BB_GetInvoiceItems of the EvriTor companies' NAV, DAL.RunWCF_EvriTor_BCNY
'   and RunWCF_EvriTorUS): the entries that fit every filter ("@" ignores case, "*" any text, "|"
'   alternatives), for the user and password as Basic credentials, else 401.
Option Strict Off
Option Explicit On

Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Xml

Namespace Servers

    Public Class ErpSoapServer
        Inherits ErpRestServer

        Private Const sXLedger As String = "http://ws.xledger.net/"
        Private Const sNav As String = "urn:microsoft-dynamics-schemas/page/bb_getinvoiceitems"

        Private oTcp As TcpListener
        Private oCertificate As X509Certificate2
        Private oClientAuthority As X509Certificate2
        Private aKeys As New HashSet(Of String)

        ''' <summary>The server's certificate (with its key), and the authority whose client certificates XLedger's export takes.</summary>
        Public Sub New(ByVal sServiceUser As String, ByVal sServicePassword As String, ByVal oServerCertificate As X509Certificate2, ByVal oClientCertificateAuthority As X509Certificate2)
            MyBase.New(sServiceUser, sServicePassword)
            oCertificate = oServerCertificate
            oClientAuthority = oClientCertificateAuthority
        End Sub

        Public Shadows Sub Start(ByVal sAddress As String)
            Dim oAddress As New Uri(sAddress)
            oTcp = New TcpListener(IPAddress.Parse(oAddress.Host), oAddress.Port)
            oTcp.Start()
            Dim oThread As New Thread(AddressOf Listen)
            oThread.IsBackground = True
            oThread.Start()
        End Sub

        Public Shadows Sub [Stop]()
            oTcp.Stop()
        End Sub

        Private Sub Listen()
            Do
                Dim oClient As TcpClient
                Try
                    oClient = oTcp.AcceptTcpClient()
                Catch ex As Exception
                    Exit Do
                End Try
                Try
                    Serve(oClient)
                Catch ex As Exception
                    ' A client that breaks off its connection gets no answer.
                End Try
                oClient.Close()
            Loop
        End Sub

        ' One request a connection: a client certificate is asked for, and checked by the call that needs it.
        Private Sub Serve(ByVal oClient As TcpClient)
            Dim oTls As New SslStream(oClient.GetStream(), False, Function(o, c, ch, e) True)
            oTls.ReadTimeout = 30000
            oTls.AuthenticateAsServer(oCertificate, True, Authentication.SslProtocols.Tls12, False)
            Dim aHeaders As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            ReadLine(oTls)
            Do
                Dim sHeader As String = ReadLine(oTls)
                If sHeader = "" Then Exit Do
                aHeaders(sHeader.Substring(0, sHeader.IndexOf(":"c)).Trim()) = sHeader.Substring(sHeader.IndexOf(":"c) + 1).Trim()
            Loop
            If aHeaders.ContainsKey("Expect") Then Send(oTls, "HTTP/1.1 100 Continue" & vbCrLf & vbCrLf)
            Dim aBody(CInt(aHeaders("Content-Length")) - 1) As Byte
            Dim iRead As Integer = 0
            Do While iRead < aBody.Length
                Dim iCount As Integer = oTls.Read(aBody, iRead, aBody.Length - iRead)
                If iCount = 0 Then Throw New IO.EndOfStreamException()
                iRead += iCount
            Loop
            Dim iStatus As Integer = HttpStatusCode.OK
            Dim sBody As String
            Try
                Dim sAuthorization As String = ""
                aHeaders.TryGetValue("Authorization", sAuthorization)
                sBody = Answer(Encoding.UTF8.GetString(aBody), sAuthorization, oTls.RemoteCertificate, iStatus)
            Catch ex As Exception
                iStatus = HttpStatusCode.InternalServerError
                sBody = "<s:Fault><faultcode>s:Client</faultcode><faultstring>" & SecurityElement.Escape(ex.Message) & "</faultstring></s:Fault>"
            End Try
            Dim aAnswer() As Byte = Encoding.UTF8.GetBytes("<s:Envelope xmlns:s=""http://schemas.xmlsoap.org/soap/envelope/""><s:Body>" & sBody & "</s:Body></s:Envelope>")
            Send(oTls, "HTTP/1.1 " & iStatus & If(iStatus = HttpStatusCode.OK, " OK", If(iStatus = HttpStatusCode.Unauthorized, " Unauthorized", " Internal Server Error")) & vbCrLf &
                If(iStatus = HttpStatusCode.Unauthorized, "WWW-Authenticate: Basic realm=""NAV""" & vbCrLf, "") &
                "Content-Type: text/xml; charset=utf-8" & vbCrLf & "Content-Length: " & aAnswer.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
            oTls.Write(aAnswer, 0, aAnswer.Length)
            oTls.Flush()
        End Sub

        Private Shared Function ReadLine(ByVal oStream As IO.Stream) As String
            Dim oLine As New StringBuilder
            Do
                Dim iByte As Integer = oStream.ReadByte()
                If iByte < 0 Then Throw New IO.EndOfStreamException()
                If iByte = AscW(ControlChars.Lf) Then Return oLine.ToString().TrimEnd(ControlChars.Cr)
                oLine.Append(ChrW(iByte))
            Loop
        End Function

        Private Shared Sub Send(ByVal oStream As IO.Stream, ByVal sText As String)
            Dim aBytes() As Byte = Encoding.ASCII.GetBytes(sText)
            oStream.Write(aBytes, 0, aBytes.Length)
        End Sub

        ' The response element of the call in the body of the envelope.
        Private Function Answer(ByVal sEnvelope As String, ByVal sAuthorization As String, ByVal oClientCertificate As X509Certificate, ByRef iStatus As Integer) As String
            Dim oRequest As New XmlDocument
            oRequest.LoadXml(sEnvelope)
            Dim oNames As New XmlNamespaceManager(oRequest.NameTable)
            oNames.AddNamespace("s", "http://schemas.xmlsoap.org/soap/envelope/")
            Dim oCall As XmlElement = CType(oRequest.SelectSingleNode("/s:Envelope/s:Body/*", oNames), XmlElement)
            Dim oResult As New StringBuilder
            Select Case oCall.LocalName
                Case "LogonKey"
                    If Argument(oCall, "sLogonID") <> sUser OrElse Argument(oCall, "sPassword") <> sPassword Then Throw New ArgumentException("Invalid logon")
                    Dim sKey As String = Guid.NewGuid().ToString("N")
                    SyncLock aKeys
                        aKeys.Add(sKey)
                    End SyncLock
                    Return "<LogonKeyResponse xmlns=""" & sXLedger & """><LogonKeyResult>" & sKey & "</LogonKeyResult></LogonKeyResponse>"
                Case "GetCustomerTransactionsData"
                    If Not Issued(oClientCertificate) Then Throw New ArgumentException("No client certificate of the service's authority")
                    SyncLock aKeys
                        If Argument(oCall, "sUserName") <> sUser OrElse Not aKeys.Contains(Argument(oCall, "sKey")) Then oResult.Append("Invalid User Access")
                    End SyncLock
                    If oResult.Length = 0 Then
                        oResult.Append("<CustomerTransactions>")
                        SyncLock aEntries
                            For Each e As Entry In aEntries
                                If (e.Open OrElse Argument(oCall, "eOption") <> "Open") AndAlso XLedgerPicks(Argument(oCall, "sFilter"), e) Then
                                    oResult.Append("<CustomerTransaction>").Append(Elements(e, "InvoiceNo", "Amount", "CurrencyCode", "DueDate", "CustomerNo", "CustomerName", "KID")).Append("</CustomerTransaction>")
                                End If
                            Next
                        End SyncLock
                        oResult.Append("</CustomerTransactions>")
                    End If
                    Return "<GetCustomerTransactionsDataResponse xmlns=""" & sXLedger & """><GetCustomerTransactionsDataResult>" &
                        SecurityElement.Escape(oResult.ToString()) & "</GetCustomerTransactionsDataResult></GetCustomerTransactionsDataResponse>"
                Case "ReadMultiple"
                    If sAuthorization <> "Basic " & Convert.ToBase64String(Encoding.ASCII.GetBytes(sUser & ":" & sPassword)) Then
                        iStatus = HttpStatusCode.Unauthorized
                        Return ""
                    End If
                    Dim iSize As Integer = CInt(Argument(oCall, "setSize"))
                    SyncLock aEntries
                        For Each e As Entry In aEntries
                            Dim bFits As Boolean = iSize > 0
                            For Each oFilter As XmlElement In oCall.GetElementsByTagName("filter", sNav)
                                If Argument(oFilter, "Criteria") <> "" AndAlso Not Fits(Field(e, Argument(oFilter, "Field")), Argument(oFilter, "Criteria")) Then bFits = False
                            Next
                            If bFits Then
                                iSize -= 1
                                oResult.Append("<BB_GetInvoiceItems><Key>").Append(SecurityElement.Escape(e.DocumentNo)).Append("</Key>").Append(Elements(e, "Document_No", "Amount", "GrossAmount"))
                                oResult.Append("<Original_Pmt_Disc_Possible>0</Original_Pmt_Disc_Possible>")
                                oResult.Append(Elements(e, "Currency_Code", "Due_Date", "Customer_No", "Open", "Name", "Address", "PostCode", "City", "ExternalDocumentNo", "YourReference")).Append("</BB_GetInvoiceItems>")
                            End If
                        Next
                    End SyncLock
                    Return "<ReadMultiple_Result xmlns=""" & sNav & """><ReadMultiple_Result>" & oResult.ToString() & "</ReadMultiple_Result></ReadMultiple_Result>"
                Case Else
                    Throw New ArgumentException("Unknown operation " & oCall.LocalName)
            End Select
        End Function

        Private Shared Function Argument(ByVal oCall As XmlElement, ByVal sName As String) As String
            For Each oNode As XmlNode In oCall.ChildNodes
                If oNode.LocalName = sName Then Return oNode.InnerText
            Next
            Return ""
        End Function

        Private Shared Function Elements(ByVal oEntry As Entry, ByVal ParamArray aNames() As String) As String
            Dim oXml As New StringBuilder
            For Each sName As String In aNames
                oXml.Append("<").Append(sName).Append(">").Append(SecurityElement.Escape(Field(oEntry, sName))).Append("</").Append(sName).Append(">")
            Next
            Return oXml.ToString()
        End Function

        ' True when every part of the filter joined by AND has a condition joined by OR that holds.
        Private Shared Function XLedgerPicks(ByVal sFilter As String, ByVal oEntry As Entry) As Boolean
            For Each sPart As String In Regex.Split(sFilter, "\s+AND\s+", RegexOptions.IgnoreCase)
                Dim oConditions As MatchCollection = Regex.Matches(sPart, "\[(\w+)\]\s*(?:=|LIKE)\s*""([^""]*)""", RegexOptions.IgnoreCase)
                If oConditions.Count = 0 Then Throw New ArgumentException("Invalid filter: " & sFilter)
                Dim bHolds As Boolean = False
                For Each oCondition As Match In oConditions
                    If Fits(Field(oEntry, oCondition.Groups(1).Value), "@" & oCondition.Groups(2).Value) Then bHolds = True
                Next
                If Not bHolds Then Return False
            Next
            Return True
        End Function

        ' True when the certificate chains up to the client authority.
        Private Function Issued(ByVal oClientCertificate As X509Certificate) As Boolean
            If oClientCertificate Is Nothing Then Return False
            Dim oChain As New X509Chain
            oChain.ChainPolicy.ExtraStore.Add(oClientAuthority)
            oChain.ChainPolicy.RevocationMode = X509RevocationMode.NoCheck
            oChain.ChainPolicy.VerificationFlags = X509VerificationFlags.AllowUnknownCertificateAuthority
            Return oChain.Build(New X509Certificate2(oClientCertificate)) AndAlso
                oChain.ChainElements(oChain.ChainElements.Count - 1).Certificate.Thumbprint = oClientAuthority.Thumbprint
        End Function

    End Class

End Namespace
