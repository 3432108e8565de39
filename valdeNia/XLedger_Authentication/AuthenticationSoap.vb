' Declares a WCF client contract for three logon operations of a SOAP service, each taking its own
' request message type and returning a matching response type. Every Action joins the contract
' namespace and the operation name. No Task variants are declared, so every call blocks.
Option Strict Off
Option Explicit On


Namespace XLedger_Authentication
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ServiceModel.ServiceContractAttribute([Namespace]:="http://ws.xledger.net/", ConfigurationName:="XLedger_Authentication.AuthenticationSoap")>  _
Public Interface AuthenticationSoap
    
    ''' <summary>
    ''' ReplyAction "*" lets the client accept the response whatever action header it carries.
    ''' </summary>
    <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/LogonKey", ReplyAction:="*")>  _
    Function LogonKey(ByVal request As XLedger_Authentication.LogonKeyRequest) As XLedger_Authentication.LogonKeyResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/LogonTicket", ReplyAction:="*")>  _
    Function LogonTicket(ByVal request As XLedger_Authentication.LogonTicketRequest) As XLedger_Authentication.LogonTicketResponse
    
    <System.ServiceModel.OperationContractAttribute(Action:="http://ws.xledger.net/LogonRoleAccess", ReplyAction:="*")>  _
    Function LogonRoleAccess(ByVal request As XLedger_Authentication.LogonRoleAccessRequest) As XLedger_Authentication.LogonRoleAccessResponse
    
End Interface
End Namespace
