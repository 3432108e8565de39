' Client proxy for a SOAP authentication service built on WCF ClientBase, covering three
' operations: LogonKey, LogonTicket and LogonRoleAccess. Each operation has two overloads. One
' takes and returns the request and response message objects and passes them straight to the
' channel. The other takes plain arguments, fills a new request body, calls the first overload
' through the AuthenticationSoap interface and returns only the result field. The constructors
' only choose how the endpoint is found: from configuration, or from a binding and address given
' in code.
Option Strict Off
Option Explicit On

Imports System
Imports System.ServiceModel

Namespace XLedger_Authentication

    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class AuthenticationSoapClient
        Inherits System.ServiceModel.ClientBase(Of XLedger_Authentication.AuthenticationSoap)
        Implements XLedger_Authentication.AuthenticationSoap

        ''' <summary>
        ''' Uses the default endpoint configured for the AuthenticationSoap contract in the
        ''' application configuration.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Selects a named endpoint element from configuration.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub

        ''' <summary>
        ''' Takes the binding and settings from the named configuration entry but sends to the given
        ''' address instead of the configured one.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        ''' <summary>
        ''' Needs no configuration entry, because the binding and address are supplied entirely in
        ''' code.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function LogonKey(ByVal request As XLedger_Authentication.LogonKeyRequest) As XLedger_Authentication.LogonKeyResponse Implements XLedger_Authentication.AuthenticationSoap.LogonKey
            ' Channel is the proxy channel ClientBase opens for this contract. The call is
            ' synchronous, and any communication or SOAP fault surfaces as an exception here.
            Return MyBase.Channel.LogonKey(request)
        End Function

        Public Function LogonKey(ByVal sLogonID As String, ByVal sPassword As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Authentication.LogonKeyRequest = New XLedger_Authentication.LogonKeyRequest()
            inValue.Body = New XLedger_Authentication.LogonKeyRequestBody()
            inValue.Body.sLogonID = sLogonID
            inValue.Body.sPassword = sPassword
            inValue.Body.sApplication = sApplication
            ' Casting Me to the interface dispatches to the Implements method above, so the
            ' message goes out over Channel.
            Dim retVal As XLedger_Authentication.LogonKeyResponse = CType(Me,XLedger_Authentication.AuthenticationSoap).LogonKey(inValue)
            Return retVal.Body.LogonKeyResult
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function LogonTicket(ByVal request As XLedger_Authentication.LogonTicketRequest) As XLedger_Authentication.LogonTicketResponse Implements XLedger_Authentication.AuthenticationSoap.LogonTicket
            Return MyBase.Channel.LogonTicket(request)
        End Function

        ''' <summary>
        ''' Follows the same build, call and unwrap steps as the string LogonKey, with sKey sent
        ''' instead of sPassword.
        ''' </summary>
        Public Function LogonTicket(ByVal sLogonID As String, ByVal sKey As String, ByVal sApplication As String) As String
            Dim inValue As XLedger_Authentication.LogonTicketRequest = New XLedger_Authentication.LogonTicketRequest()
            inValue.Body = New XLedger_Authentication.LogonTicketRequestBody()
            inValue.Body.sLogonID = sLogonID
            inValue.Body.sKey = sKey
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Authentication.LogonTicketResponse = CType(Me,XLedger_Authentication.AuthenticationSoap).LogonTicket(inValue)
            Return retVal.Body.LogonTicketResult
        End Function

        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function LogonRoleAccess(ByVal request As XLedger_Authentication.LogonRoleAccessRequest) As XLedger_Authentication.LogonRoleAccessResponse Implements XLedger_Authentication.AuthenticationSoap.LogonRoleAccess
            Return MyBase.Channel.LogonRoleAccess(request)
        End Function

        Public Function LogonRoleAccess(ByVal sLogonID As String, ByVal sKey As String, ByVal lRoleID As Long, ByVal sApplication As String) As Boolean
            Dim inValue As XLedger_Authentication.LogonRoleAccessRequest = New XLedger_Authentication.LogonRoleAccessRequest()
            inValue.Body = New XLedger_Authentication.LogonRoleAccessRequestBody()
            inValue.Body.sLogonID = sLogonID
            inValue.Body.sKey = sKey
            ' The role is sent as a Long alongside the same logon ID, key and application fields
            ' used by LogonTicket.
            inValue.Body.lRoleID = lRoleID
            inValue.Body.sApplication = sApplication
            Dim retVal As XLedger_Authentication.LogonRoleAccessResponse = CType(Me,XLedger_Authentication.AuthenticationSoap).LogonRoleAccess(inValue)
            Return retVal.Body.LogonRoleAccessResult
        End Function
    End Class
End Namespace
