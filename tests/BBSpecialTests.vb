Imports System.ComponentModel.DataAnnotations
Imports System.Configuration
Imports Xunit

''' <summary>
''' Order-service reconciliation (003) against the stand-in order service of stubs/OrderService,
''' which the Patent_* keys of tests/app.config point at.
''' </summary>
Public Class BBSpecialTests
    Implements IDisposable

    Private oServer As New OrderService.StandInServer

    Public Sub New()
        oServer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        oServer.Stop()
    End Sub

    ' The caller's part, as in README: one bank payment of 1250.00 (PelnoVik id 7001) for a payable
    ' that has no order yet.
    Private Function NewUpdate(ByVal lPayableId As Long) As BB_Special.EvdemexUpdate
        ' Arrays are indexed (field, row) with one row each. "125000" is the amount in hundredths,
        ' which is why the first test expects TotalPaid 1250. "20240315" comes back as
        ' PaymentReceived of 15 March 2024.
        Dim aOrders(13, 0) As String, aPayables(3, 0) As String
        aOrders(0, 0) = "NY_ORDRE" : aOrders(2, 0) = "125000" : aOrders(3, 0) = "20240315"
        aOrders(4, 0) = "7001" : aOrders(13, 0) = "True"
        ' Both arrays carry "NY_ORDRE" in row 0. After DoTheUpdate, PassOrders(0, 0) holds the new
        ' order's id instead, as the first test asserts.
        aPayables(0, 0) = "NY_ORDRE" : aPayables(1, 0) = CStr(lPayableId)
        Dim oUpdate As New BB_Special.EvdemexUpdate
        oUpdate.ClientBaseAddress = ConfigurationManager.AppSettings("Patent_Server") & "/"
        oUpdate.LoginUser = "clerk" : oUpdate.LoginPassWord = "clerk-password"
        oUpdate.PassOrders = aOrders : oUpdate.PassPayables = aPayables
        ' The token is requested before any update. With the server stopped, this call throws, and
        ' the last test depends on that.
        oUpdate.RunRequestToken()
        Return oUpdate
    End Function

    <Fact>
    Public Sub DoTheUpdate_PlacesTheOrderMarksItPaid_UpdateCommentsWritesTheComments()
        ' The 101 given to AddPayable comes back in PassArticles(0, 0), with the amount 1250 in
        ' PassArticles(1, 0).
        Dim oUpdate As BB_Special.EvdemexUpdate = NewUpdate(oServer.AddPayable(101, 1250D))
        Assert.True(oUpdate.DoTheUpdate())
        Dim oOrder As Orders.Contracts.ReadOrder = oServer.Orders().Single()
        Assert.Equal(CStr(oOrder.Id), oUpdate.PassOrders(0, 0))
        Assert.Equal(oOrder.RefNr, oUpdate.ReturnedOrderRef)
        ' The full 1250.00 is paid against a 1250.00 payable, and the order is expected in the
        ' ReconciledByTotal state.
        Assert.Equal(CShort(SantOrders.OrderState.ReconciledByTotal), oOrder.StateCode.Value)
        Assert.Equal(1250D, oOrder.TotalPaid.Value)
        Assert.Equal(New Date(2024, 3, 15), oOrder.PaymentReceived.Value)
        Assert.Equal(1250D, oOrder.ReadOrderPayables.Single().TotalPaid.Value)
        Assert.Equal(101L, CLng(oUpdate.PassArticles(0, 0)))
        Assert.Equal(1250.0, CDbl(oUpdate.PassArticles(1, 0)))

        ' The first text is expected in ExternalComment and the second in InternalComment.
        Assert.True(oUpdate.Update_Comments(oOrder.Id, "Paid by bank", "Reconciled by PelnoVik"))
        Assert.Equal("Paid by bank", oOrder.ExternalComment)
        Assert.Equal("Reconciled by PelnoVik", oOrder.InternalComment)
    End Sub

    <Fact>
    Public Sub DoTheUpdate_ReportsAndLogsAnOrderTheServiceRefuses()
        ' Payable 999 was never added to the server, so the service refuses to create the order.
        Dim oUpdate As BB_Special.EvdemexUpdate = NewUpdate(999)
        Dim oLog As New vbLog.vbLogging
        ' The log is written to a temporary file so that the error line DoTheUpdate writes can be
        ' read back after it throws.
        oLog.LogPath = IO.Path.GetTempFileName()
        oUpdate.BabelLog = oLog

        ' The message holds both the call's own text and the service's reply, and the server keeps
        ' no order.
        Dim ex As Exception = Assert.Throws(Of Exception)(Function() oUpdate.DoTheUpdate())
        Assert.Contains("CreateNewOrder - Feil etter PostAsJsonAsync orders/Orders.", ex.Message)
        Assert.Contains("Payable 999 does not exist.", ex.Message)
        Assert.Empty(oServer.Orders())
        Assert.Contains("Ordremodul ERROR: ;Function: EvdemexUpdate.DoTheUpdate", IO.File.ReadAllText(oLog.LogPath))
    End Sub

    ' Orders.Contracts (005): a payable update that carries its URL passes the contracts' own checks.
    <Fact>
    Public Sub OrderPayableToUpdate_WithAnUrl_PassesValidation()
        Dim oUpdate As New Orders.Contracts.OrderPayableToUpdate With {.Id = 7001, .Url = New Uri("http://localhost/payables/7001"), .OrderPayableItemsToUpdate = New List(Of Orders.Contracts.OrderPayableItemToUpdate)}
        Dim aResults As New List(Of ValidationResult)
        ' Passing True validates every property's attributes. Any failures are joined into the
        ' assertion's message.
        Assert.True(Validator.TryValidateObject(oUpdate, New ValidationContext(oUpdate), aResults, True), String.Join("; ", aResults.Select(Function(o) o.ErrorMessage)))
    End Sub

    ' The service can't be reached: the token request says so, rather than leaving no token behind.
    <Fact>
    Public Sub RunRequestToken_ReportsAServiceItCannotReach()
        ' Stopping the server first makes the token request inside NewUpdate the call that fails.
        oServer.Stop()
        Assert.Throws(Of Exception)(Function() NewUpdate(101))
    End Sub
End Class
