' Stand-in for the debt-collection and factoring service that the core's remittance import and
' export talk to (the WCF client Gardavex.PelnoVikServiceClient, basicHttpBinding): an HTTP server
' on this machine (System.Net.HttpListener) at the address given to Start, which the ERP profile
' (DB_Profile.Constring1) names. It keeps the transactions it is given in memory and answers the
' SOAP 1.1 calls that the client sends (the operation by the body's element, the arguments as its
' DataContractSerializer writes them): IsAlive, GetTransactionsToRemit, GetCreditorBankAccountNumber
' and the SetTransactionStatus... calls, which move a transaction on. A transaction it does not
' know comes back as a SOAP fault.
Option Strict Off
Option Explicit On

Imports System.Globalization
Imports System.Net
Imports System.Security
Imports System.Text
Imports System.Threading
Imports System.Xml

Namespace Servers

    ''' <summary>
    ''' Start adds the address, with one trailing slash, as the listener's prefix and runs Listen on
    ''' a background thread, which serves requests one at a time until Stop closes the listener and
    ''' GetContext throws. Listen parses the envelope, wraps what Answer returns in an element named
    ''' after the call plus Response, and turns any exception into a fault with status 500,
    ''' including a missing argument from Argument or a bad number from CInt. A test seeds state
    ''' through Add and SetCreditorAccount and reads it back through Item. Item returns the same
    ''' Transaction objects that the status calls change, so a test sees a move once the call's
    ''' response has come back. GetTransactionsToRemit lists only transactions for the given
    ''' creditor and kind that are still in ToRemit.
    ''' </summary>
    Public Class GardavexServer

        Private Const sTempUri As String = "http://tempuri.org/"
        Private Const sContracts As String = "http://schemas.datacontract.org/2004/07/Gardavex.ServiceContracts"

        ''' <summary>One transaction to remit to a creditor, and where it stands.</summary>
        Public Class Transaction
            Public Id As Integer
            Public CreditorPartyId As Integer
            Public GroupPaymentId As Integer
            Public IsDebtCollection As Boolean
            Public Amount As Decimal
            Public Text As String = ""
            Public BankAccount As String = ""
            Public Name As String = ""
            Public Address As String = ""
            Public ZipCode As String = ""
            Public City As String = ""
            ''' <summary>ToRemit, then ReadToPelnoVik, ConfirmedReceivedByBank, Remitted or RemitationFailed.</summary>
            Public Status As String = "ToRemit"
            Public RemittedAmount As Decimal
            Public BankReference As String = ""
            Public ErrorMessage As String = ""
        End Class

        Private oListener As New HttpListener
        Private aTransactions As New Dictionary(Of Integer, Transaction)
        Private aCreditorAccounts As New Dictionary(Of Integer, String)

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

        Public Sub Add(ByVal oTransaction As Transaction)
            SyncLock aTransactions
                aTransactions(oTransaction.Id) = oTransaction
            End SyncLock
        End Sub

        Public Sub SetCreditorAccount(ByVal iCreditorPartyId As Integer, ByVal sAccount As String)
            aCreditorAccounts(iCreditorPartyId) = sAccount
        End Sub

        Public Function Item(ByVal iId As Integer) As Transaction
            SyncLock aTransactions
                Return aTransactions(iId)
            End SyncLock
        End Function

        Private Sub Listen()
            Do
                Dim oContext As HttpListenerContext
                Try
                    oContext = oListener.GetContext()
                Catch ex As Exception
                    Exit Do
                End Try
                Dim sBody As String
                Try
                    Dim oRequest As New XmlDocument
                    oRequest.Load(oContext.Request.InputStream)
                    Dim oNames As New XmlNamespaceManager(oRequest.NameTable)
                    oNames.AddNamespace("s", "http://schemas.xmlsoap.org/soap/envelope/")
                    Dim oCall As XmlElement = CType(oRequest.SelectSingleNode("/s:Envelope/s:Body/*", oNames), XmlElement)
                    sBody = "<" & oCall.LocalName & "Response xmlns=""" & sTempUri & """>" & Answer(oCall) & "</" & oCall.LocalName & "Response>"
                    oContext.Response.StatusCode = HttpStatusCode.OK
                Catch ex As Exception
                    sBody = "<s:Fault><faultcode>s:Client</faultcode><faultstring>" & SecurityElement.Escape(ex.Message) & "</faultstring></s:Fault>"
                    oContext.Response.StatusCode = HttpStatusCode.InternalServerError
                End Try
                Dim aBytes() As Byte = Encoding.UTF8.GetBytes("<s:Envelope xmlns:s=""http://schemas.xmlsoap.org/soap/envelope/""><s:Body>" & sBody & "</s:Body></s:Envelope>")
                oContext.Response.ContentType = "text/xml; charset=utf-8"
                oContext.Response.OutputStream.Write(aBytes, 0, aBytes.Length)
                oContext.Response.Close()
            Loop
        End Sub

        ' The result element of the operation (empty for one that returns nothing).
        Private Function Answer(ByVal oCall As XmlElement) As String
            Select Case oCall.LocalName
                Case "IsAlive"
                    Return "<IsAliveResult>true</IsAliveResult>"
                Case "GetCreditorBankAccountNumber"
                    Dim iCreditor As Integer = CInt(Argument(oCall, "creditorPartyId"))
                    If Not aCreditorAccounts.ContainsKey(iCreditor) Then Throw New ArgumentException("Unknown creditor " & iCreditor)
                    Return "<GetCreditorBankAccountNumberResult>" & SecurityElement.Escape(aCreditorAccounts(iCreditor)) & "</GetCreditorBankAccountNumberResult>"
                Case "GetTransactionsToRemit"
                    Dim iCreditor As Integer = CInt(Argument(oCall, "creditorPartyId"))
                    Dim bDebtCollection As Boolean = XmlConvert.ToBoolean(Argument(oCall, "isDebtCollection"))
                    Dim oResult As New StringBuilder("<GetTransactionsToRemitResult xmlns:a=""" & sContracts & """ xmlns:i=""http://www.w3.org/2001/XMLSchema-instance"">")
                    SyncLock aTransactions
                        For Each t As Transaction In aTransactions.Values
                            If t.CreditorPartyId = iCreditor And t.IsDebtCollection = bDebtCollection And t.Status = "ToRemit" Then
                                ' The members in the serializer's order (by name).
                                oResult.Append("<a:BabelTransactionDto>")
                                oResult.Append(Member("Adress", t.Address)).Append(Member("Adress2", ""))
                                oResult.Append(Member("BBRET_NAME", t.Name)).Append(Member("BBRET_ZIPCODE", t.ZipCode))
                                oResult.Append(Member("GroupPaymentId", t.GroupPaymentId.ToString(CultureInfo.InvariantCulture)))
                                oResult.Append(Member("RemitAmount", t.Amount.ToString(CultureInfo.InvariantCulture)))
                                oResult.Append(Member("RemitBankAccountNumber", t.BankAccount)).Append(Member("RemitText", t.Text))
                                oResult.Append(Member("Trans_OpId", t.Id.ToString(CultureInfo.InvariantCulture))).Append(Member("ZipAddressPlace", t.City))
                                oResult.Append("</a:BabelTransactionDto>")
                            End If
                        Next
                    End SyncLock
                    Return oResult.Append("</GetTransactionsToRemitResult>").ToString()
                Case "SetTransactionStatusSuccessfullyReadToPelnoVik", "SetTransactionStatusConfirmedReceivedByBank"
                    For Each oId As XmlNode In Argument(oCall, "transactionIds", True).ChildNodes
                        Find(CInt(oId.InnerText)).Status = If(oCall.LocalName.EndsWith("ReadToPelnoVik"), "ReadToPelnoVik", "ConfirmedReceivedByBank")
                    Next
                    Return ""
                Case "SetTransactionStatusSuccessfullyRemitted", "SetTransactionStatusRemitationFailed"
                    For Each oDto As XmlNode In Argument(oCall, "babelRemitInfoSaveDtos", True).ChildNodes
                        Dim t As Transaction = Find(CInt(DtoMember(oDto, "TransactionId")))
                        If oCall.LocalName.EndsWith("Remitted") Then
                            t.Status = "Remitted"
                            t.RemittedAmount = Decimal.Parse(DtoMember(oDto, "Amount"), CultureInfo.InvariantCulture)
                            t.BankReference = DtoMember(oDto, "BankReference")
                        Else
                            t.Status = "RemitationFailed"
                            t.ErrorMessage = DtoMember(oDto, "ErrorMessage")
                        End If
                    Next
                    Return ""
                Case Else
                    Throw New NotSupportedException("Operation " & oCall.LocalName)
            End Select
        End Function

        Private Function Find(ByVal iId As Integer) As Transaction
            SyncLock aTransactions
                If Not aTransactions.ContainsKey(iId) Then Throw New ArgumentException("Unknown transaction " & iId)
                Return aTransactions(iId)
            End SyncLock
        End Function

        Private Shared Function Argument(ByVal oCall As XmlElement, ByVal sName As String, Optional ByVal bNode As Boolean = False) As Object
            For Each oNode As XmlNode In oCall.ChildNodes
                If oNode.LocalName = sName Then Return If(bNode, CObj(oNode), oNode.InnerText)
            Next
            Throw New ArgumentException("Missing " & sName)
        End Function

        Private Shared Function DtoMember(ByVal oDto As XmlNode, ByVal sName As String) As String
            For Each oNode As XmlNode In oDto.ChildNodes
                If oNode.LocalName = sName Then Return oNode.InnerText
            Next
            Return ""
        End Function

        Private Shared Function Member(ByVal sName As String, ByVal sValue As String) As String
            Return "<a:" & sName & ">" & SecurityElement.Escape(sValue) & "</a:" & sName & ">"
        End Function

    End Class

End Namespace
