' Stand-in for the order service and its identity server (neither is to be had here): an HTTP
' server on this machine (System.Net.HttpListener) at the address of the Patent_Server setting.
' It keeps payables and orders in memory, issues bearer tokens to the client of the Patent_Client
' and Patent_Secret settings for the Patent_Scope scope (any user name with a password: it has no
' user store), and answers the endpoints that BB_Special.EvdemexUpdate calls with what it computes.
' A refusal comes back as an Orders.Contracts.ValidationError; ViolationCode 0 means "not found".
Option Strict Off
Option Explicit On

Imports System.Configuration
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json
Imports Orders.Contracts

Namespace OrderService

    Public Class StandInServer

        ' The order states that the service itself sets: an order is open when placed.
        Private Const iStateOpen As Short = 1
        Private Const iStatePaidByBaOrCard As Short = 5

        Private oListener As New HttpListener
        Private sClient As String = ConfigurationManager.AppSettings("Patent_Client")
        Private sSecret As String = ConfigurationManager.AppSettings("Patent_Secret")
        Private sScope As String = ConfigurationManager.AppSettings("Patent_Scope")
        Private aTokens As New HashSet(Of String)
        Private aPayables As New Dictionary(Of Long, ReadOrderPayable)
        Private aLatePaymentItems As New HashSet(Of Long)
        Private aOrders As New Dictionary(Of Long, ReadOrder)
        Private aOrderByPelnoVikId As New Dictionary(Of Long, Long)
        Private lLastId As Long = 0

        Private Class Refusal
            Inherits Exception
            Public Status As HttpStatusCode
            Public Body As Object
            Public Sub New(ByVal iStatus As HttpStatusCode, ByVal oBody As Object)
                Status = iStatus
                Body = oBody
            End Sub
        End Class

        Public Sub Start()
            oListener.Prefixes.Add(ConfigurationManager.AppSettings("Patent_Server").TrimEnd("/"c) & "/")
            oListener.Start()
            Dim oThread As New Thread(AddressOf Listen)
            oThread.IsBackground = True
            oThread.Start()
        End Sub

        Public Sub [Stop]()
            oListener.Close()
        End Sub

        ''' <summary>Registers a payable of one fee item (and a late-payment item when its fee is given); returns its id.</summary>
        Public Function AddPayable(ByVal lFeeCode As Long, ByVal nAmount As Decimal, Optional ByVal nLatePaymentFee As Decimal = 0) As Long
            SyncLock Me
                lLastId += 1
                Dim oPayable As New ReadOrderPayable With {.Id = lLastId, .SourcePayableId = lLastId, .ApplicationId = CStr(lLastId), .Domain = 1,
                    .DueDate = Date.Today, .RenewalExpireDate = Date.Today.AddYears(1), .Created = Now, .ReadOrderPayableItems = New List(Of ReadOrderPayableItem)}
                lLastId += 1
                oPayable.ReadOrderPayableItems.Add(New ReadOrderPayableItem With {.Id = lLastId, .FeeCode = lFeeCode, .Amount = nAmount})
                If nLatePaymentFee <> 0 Then
                    lLastId += 1
                    oPayable.ReadOrderPayableItems.Add(New ReadOrderPayableItem With {.Id = lLastId, .FeeDescription = "Late payment", .Amount = nLatePaymentFee})
                    aLatePaymentItems.Add(lLastId)
                End If
                oPayable.TotalAmount = oPayable.ReadOrderPayableItems.Sum(Function(i) i.Amount)
                aPayables.Add(oPayable.Id, oPayable)
                Return oPayable.Id
            End SyncLock
        End Function

        Public Function Orders() As List(Of ReadOrder)
            SyncLock Me
                Return aOrders.Values.ToList()
            End SyncLock
        End Function

        Private Sub Listen()
            Do
                Dim oContext As HttpListenerContext
                Try
                    oContext = oListener.GetContext()
                Catch ex As Exception
                    Exit Do ' closed by Stop
                End Try
                Answer(oContext)
            Loop
        End Sub

        Private Sub Answer(ByVal oContext As HttpListenerContext)
            Dim oRequest As HttpListenerRequest = oContext.Request
            Dim sBody As String = New StreamReader(oRequest.InputStream, Encoding.UTF8).ReadToEnd()
            Dim aPath() As String = oRequest.Url.AbsolutePath.Trim("/"c).ToLowerInvariant().Split("/"c)
            Dim sRoute As String = oRequest.HttpMethod & " " & String.Join("/", aPath.Select(Function(s) If(IsNumeric(s), "{id}", s)))
            Dim lId As Long = If(IsNumeric(aPath.Last()), CLng(aPath.Last()), 0)
            Dim iStatus As HttpStatusCode = HttpStatusCode.OK
            Dim oResult As Object
            SyncLock Me
                Try
                    If sRoute = "POST connect/token" Then
                        oResult = IssueToken(oRequest.Headers("Authorization"), sBody)
                    ElseIf Not aTokens.Contains(Mid(oRequest.Headers("Authorization") & "", 8)) Then
                        Throw Refused(HttpStatusCode.Unauthorized, 1, "The bearer token is missing or unknown.")
                    Else
                        oResult = Route(sRoute, lId, sBody)
                        If oRequest.HttpMethod = "POST" Then iStatus = HttpStatusCode.Created
                    End If
                Catch ex As Refusal
                    iStatus = ex.Status
                    oResult = ex.Body
                Catch ex As Exception
                    iStatus = HttpStatusCode.BadRequest
                    oResult = New ValidationError With {.ViolationCode = 1, .Message = ex.Message}
                End Try
            End SyncLock
            Dim aBytes() As Byte = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(oResult))
            oContext.Response.StatusCode = iStatus
            oContext.Response.ContentType = "application/json; charset=utf-8"
            oContext.Response.ContentLength64 = aBytes.Length
            oContext.Response.OutputStream.Write(aBytes, 0, aBytes.Length)
            oContext.Response.Close()
        End Sub

        Private Function Refused(ByVal iStatus As HttpStatusCode, ByVal iViolationCode As Integer, ByVal sMessage As String) As Refusal
            Return New Refusal(iStatus, New ValidationError With {.ViolationCode = iViolationCode, .Message = sMessage})
        End Function

        ''' <summary>The token endpoint: a resource owner password grant from the known client.</summary>
        Private Function IssueToken(ByVal sAuthorization As String, ByVal sBody As String) As Object
            Dim aForm As New Dictionary(Of String, String)
            For Each sField As String In sBody.Split("&"c)
                aForm(WebUtility.UrlDecode(Split(sField, "=")(0))) = WebUtility.UrlDecode(Mid(sField, InStr(sField, "=") + 1))
            Next
            Dim sCredentials As String = ""
            If Left(sAuthorization & "", 6) = "Basic " Then sCredentials = Encoding.UTF8.GetString(Convert.FromBase64String(Mid(sAuthorization, 7)))
            Dim aCredentials() As String = sCredentials.Split(":"c)
            Dim Field = Function(sName As String) If(aForm.ContainsKey(sName), aForm(sName), "")
            Dim sError As String = ""
            If aCredentials.Length <> 2 OrElse WebUtility.UrlDecode(aCredentials(0)) <> sClient OrElse WebUtility.UrlDecode(aCredentials(1)) <> sSecret Then
                Throw New Refusal(HttpStatusCode.Unauthorized, New With {.error = "invalid_client"})
            ElseIf Field("grant_type") <> "password" Then
                sError = "unsupported_grant_type"
            ElseIf Field("username") = "" OrElse Field("password") = "" Then
                sError = "invalid_grant"
            ElseIf Field("scope") <> sScope Then
                sError = "invalid_scope"
            End If
            If sError <> "" Then Throw New Refusal(HttpStatusCode.BadRequest, New With {.error = sError})
            Dim sToken As String = Guid.NewGuid().ToString("N")
            aTokens.Add(sToken)
            Return New With {.access_token = sToken, .token_type = "Bearer"}
        End Function

        Private Function Route(ByVal sRoute As String, ByVal lId As Long, ByVal sBody As String) As Object
            Select Case sRoute
                Case "GET orders/orders/pelnovikid/{id}"
                    If Not aOrderByPelnoVikId.ContainsKey(lId) Then Throw Refused(HttpStatusCode.NotFound, 0, "No order is reconciled with PelnoVik id " & lId & ".")
                    Return aOrders(aOrderByPelnoVikId(lId))
                Case "GET orders/orders/{id}"
                    Return FindOrder(lId)
                Case "POST orders/orders"
                    Return PlaceOrder(JsonConvert.DeserializeObject(Of OrderToPlace)(sBody))
                Case "PUT orders/orders/header"
                    Dim oHeader As OrderHeader = JsonConvert.DeserializeObject(Of OrderHeader)(sBody)
                    Dim oOrder As ReadOrder = FindOrder(oHeader.Id)
                    oOrder.ExternalComment = oHeader.ExternalComment
                    oOrder.InternalComment = oHeader.InternalComment
                    Return oOrder
                Case "PUT orders/orders/bt"
                    Return Reconcile(JsonConvert.DeserializeObject(Of OrderToReconcile)(sBody))
                Case "PUT orders/orders/bacard"
                    Return ReconcilePaidByBaOrCard(JsonConvert.DeserializeObject(Of OrderToReconcilePaidByBaOrCard)(sBody))
                Case "PUT orders/payables/deletelatepayment/{id}"
                    If Not aPayables.ContainsKey(lId) Then Throw Refused(HttpStatusCode.NotFound, 2, "Payable " & lId & " does not exist.")
                    Dim oPayable As ReadOrderPayable = aPayables(lId)
                    oPayable.ReadOrderPayableItems = oPayable.ReadOrderPayableItems.Where(Function(i) Not aLatePaymentItems.Contains(i.Id)).ToList()
                    oPayable.TotalAmount = oPayable.ReadOrderPayableItems.Sum(Function(i) i.Amount)
                    Return oPayable
            End Select
            Throw Refused(HttpStatusCode.NotFound, 1, "There is no endpoint " & sRoute & ".")
        End Function

        Private Function FindOrder(ByVal lId As Long) As ReadOrder
            If Not aOrders.ContainsKey(lId) Then Throw Refused(HttpStatusCode.NotFound, 2, "Order " & lId & " does not exist.")
            Return aOrders(lId)
        End Function

        ''' <summary>Places an open order for payables that exist and are in no other order.</summary>
        Private Function PlaceOrder(ByVal oToPlace As OrderToPlace) As ReadOrder
            If oToPlace.PayableIds Is Nothing OrElse oToPlace.PayableIds.Count = 0 Then Throw Refused(HttpStatusCode.BadRequest, 1, "An order needs at least one payable.")
            Dim oOrder As New ReadOrder With {.ReadOrderPayables = New List(Of ReadOrderPayable)}
            For Each lPayableId As Long In oToPlace.PayableIds
                If Not aPayables.ContainsKey(lPayableId) Then Throw Refused(HttpStatusCode.BadRequest, 2, "Payable " & lPayableId & " does not exist.")
                Dim oHolder As ReadOrder = aOrders.Values.FirstOrDefault(Function(o) o.ReadOrderPayables.Any(Function(p) p.Id = lPayableId))
                If oHolder IsNot Nothing Then Throw Refused(HttpStatusCode.Conflict, 3, "Payable " & lPayableId & " is already in order " & oHolder.RefNr & ".")
                oOrder.ReadOrderPayables.Add(aPayables(lPayableId))
            Next
            lLastId += 1
            oOrder.Id = lLastId
            oOrder.RefNr = "SO" & lLastId.ToString("000000")
            oOrder.TotalAmount = oOrder.ReadOrderPayables.Sum(Function(p) p.TotalAmount.Value)
            oOrder.StateCode = iStateOpen
            oOrder.PaymentMethodCode = oToPlace.PaymentMethodCode
            oOrder.Created = Now
            oOrder.DueDate = oOrder.ReadOrderPayables.Min(Function(p) p.DueDate.Value)
            aOrders.Add(oOrder.Id, oOrder)
            Return oOrder
        End Function

        ''' <summary>A bank payment of an open order: the order takes the state it is sent, and each payable and item its amount paid.</summary>
        Private Function Reconcile(ByVal oToReconcile As OrderToReconcile) As ReadOrder
            Dim oOrder As ReadOrder = FindOrder(oToReconcile.Id)
            If oOrder.StateCode <> iStateOpen Then Throw Refused(HttpStatusCode.Conflict, 4, "Order " & oOrder.RefNr & " is not open.")
            If oToReconcile.TotalPaid Is Nothing Then Throw Refused(HttpStatusCode.BadRequest, 1, "TotalPaid is required.")
            Dim aPaid As ICollection(Of OrderPayableToReconcile) = If(oToReconcile.OrderPayablesToReconcile, New List(Of OrderPayableToReconcile))
            For Each oPaid As OrderPayableToReconcile In aPaid
                If Not oOrder.ReadOrderPayables.Any(Function(p) p.Id = oPaid.Id) Then Throw Refused(HttpStatusCode.BadRequest, 5, "Payable " & oPaid.Id & " is not in order " & oOrder.RefNr & ".")
            Next
            TakePelnoVikId(oToReconcile.PelnoVikId, oOrder)
            oOrder.StateCode = oToReconcile.StateCode
            oOrder.TotalPaid = oToReconcile.TotalPaid
            oOrder.PaymentReceived = oToReconcile.PaymentReceived
            oOrder.PayeeCremulName = oToReconcile.PayeeCremulName
            oOrder.PayeeCremulAddress = oToReconcile.PayeeCremulAddress
            oOrder.Reimbursement = oToReconcile.Reimbursement
            oOrder.Rounding = oToReconcile.Rounding
            oOrder.AcceptedDevience = oToReconcile.AcceptedDevience
            For Each oPaid As OrderPayableToReconcile In aPaid
                Dim oPayable As ReadOrderPayable = oOrder.ReadOrderPayables.First(Function(p) p.Id = oPaid.Id)
                oPayable.TotalPaid = oPaid.TotalPaid
                For Each oItemPaid As OrderPayableItemToReconcile In If(oPaid.OrderPayableItemsToReconcile, New List(Of OrderPayableItemToReconcile))
                    For Each oItem As ReadOrderPayableItem In oPayable.ReadOrderPayableItems.Where(Function(i) i.Id = oItemPaid.Id)
                        oItem.TotalPaid = oItemPaid.TotalPaid
                    Next
                Next
            Next
            Return oOrder
        End Function

        ''' <summary>Books the bank details of an order that was paid by bank agreement or card.</summary>
        Private Function ReconcilePaidByBaOrCard(ByVal oToReconcile As OrderToReconcilePaidByBaOrCard) As ReadOrder
            Dim oOrder As ReadOrder = FindOrder(oToReconcile.Id)
            If oOrder.StateCode <> iStatePaidByBaOrCard Then Throw Refused(HttpStatusCode.Conflict, 4, "Order " & oOrder.RefNr & " is not paid by bank agreement or card.")
            If oToReconcile.PaymentReceived Is Nothing Then Throw Refused(HttpStatusCode.BadRequest, 1, "PaymentReceived is required.")
            TakePelnoVikId(oToReconcile.PelnoVikId, oOrder)
            oOrder.PaymentReceived = oToReconcile.PaymentReceived
            oOrder.Reimbursement = oToReconcile.Reimbursement
            oOrder.Rounding = oToReconcile.Rounding
            oOrder.AcceptedDevience = oToReconcile.AcceptedDevience
            Return oOrder
        End Function

        ''' <summary>A PelnoVik id (one bank payment) reconciles one order only.</summary>
        Private Sub TakePelnoVikId(ByVal lPelnoVikId As Long?, ByVal oOrder As ReadOrder)
            If lPelnoVikId Is Nothing Then Exit Sub
            If aOrderByPelnoVikId.ContainsKey(lPelnoVikId) Then Throw Refused(HttpStatusCode.Conflict, 6, "PelnoVik id " & lPelnoVikId & " is already reconciled on order " & aOrders(aOrderByPelnoVikId(lPelnoVikId)).RefNr & ".")
            aOrderByPelnoVikId.Add(lPelnoVikId, oOrder.Id)
        End Sub

    End Class

End Namespace
