Option Strict On
Option Explicit On


Namespace XLedger_Export
    
    ''' <summary>
    ''' Data contract enums travel by member name, so renaming a member breaks the exchange with the
    ''' service even if its number stays the same.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")>  _
    <System.Runtime.Serialization.DataContractAttribute(Name:="DataOption", [Namespace]:="http://ws.xledger.net/")>  _
    Public Enum DataOption
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        [Open] = 0
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Closed = 1
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        All = 2
    End Enum
End Namespace

Namespace XLedger_Authentication
    
    ''' <summary>
    ''' ConfigurationName must match the contract attribute of an endpoint in the application
    ''' configuration, or the client finds no binding for it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute([Namespace]:="http://ws.xledger.net/", ConfigurationName:="XLedger_Authentication.AuthenticationSoap")>  _
    Public Interface AuthenticationSoap
        
        ''' <summary>
        ''' Each Action URI must match the SOAP action the service expects; ReplyAction "*" accepts
        ''' a reply with any action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/LogonKey", ReplyAction:="*")>  _
        Function LogonKey(ByVal request As LogonKeyRequest) As LogonKeyResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/LogonTicket", ReplyAction:="*")>  _
        Function LogonTicket(ByVal request As LogonTicketRequest) As LogonTicketResponse
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/LogonRoleAccess", ReplyAction:="*")>  _
        Function LogonRoleAccess(ByVal request As LogonRoleAccessRequest) As LogonRoleAccessResponse
    End Interface
    
End Namespace
