Option Strict Off
Option Explicit On

' The request and response messages of the authentication service, in the form that its client
' builds and reads them: each request carries a body with the call's arguments, each response
' a body with its result.

Namespace XLedger_Authentication

''' <summary>
''' With IsWrapped set to False no element named after LogonKeyRequest is written. Body itself
''' becomes the one child of the SOAP body, an element named LogonKey in the service namespace, so
''' LogonKeyRequestBody stands in for the operation's wrapper element.
''' AuthenticationSoapClient.LogonKey creates this object, attaches a new body, fills it and sends
''' it through the channel.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class LogonKeyRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="LogonKey", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As LogonKeyRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class LogonKeyResponse
    ''' <summary>
    ''' The reply is matched by the element name LogonKeyResponse. The client's three-string
    ''' LogonKey overload keeps only Body.LogonKeyResult and drops this wrapper.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="LogonKeyResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As LogonKeyResponseBody
End Class

''' <summary>
''' Each DataMember field is written as a child element named exactly after the field, because no
''' Name is given. Renaming sLogonID, sPassword or sApplication therefore changes the XML the
''' service receives.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class LogonKeyRequestBody
    ''' <summary>
    ''' With EmitDefaultValue False, a field left as Nothing is left out rather than sent. Order 0,
    ''' 1 and 2 fix the sequence sLogonID, sPassword, sApplication in which the elements are written
    ''' and expected.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sLogonID As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sPassword As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class LogonKeyResponseBody
    ''' <summary>
    ''' If the reply has no LogonKeyResult element, the field stays Nothing, and that Nothing is
    ''' what the client's string overload of LogonKey returns.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public LogonKeyResult As String
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class LogonTicketRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="LogonTicket", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As LogonTicketRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class LogonTicketResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="LogonTicketResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As LogonTicketResponseBody
End Class

''' <summary>
''' Same layout as LogonKeyRequestBody, except that the second element is sKey. The client's
''' LogonTicket copies its sKey argument into it.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class LogonTicketRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sLogonID As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class LogonTicketResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public LogonTicketResult As String
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class LogonRoleAccessRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="LogonRoleAccess", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As LogonRoleAccessRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class LogonRoleAccessResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="LogonRoleAccessResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As LogonRoleAccessResponseBody
End Class

<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class LogonRoleAccessRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sLogonID As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    ''' <summary>
    ''' lRoleID is a Long, so it is written as a 64-bit integer. It has no EmitDefaultValue False,
    ''' so it is always sent: a role ID left unset goes out as 0 at position 2 rather than being
    ''' left out.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=2)>  _
    Public lRoleID As Long
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=3)>  _
    Public sApplication As String
End Class

<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class LogonRoleAccessResponseBody
    ''' <summary>
    ''' A reply without this element leaves the field at False, its default. LogonRoleAccess then
    ''' returns False, the same result it gives when the service answers false.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=0)>  _
    Public LogonRoleAccessResult As Boolean
End Class

End Namespace
