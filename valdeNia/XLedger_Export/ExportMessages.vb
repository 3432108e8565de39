Option Strict Off
Option Explicit On

' The request and response messages of the export service, in the form that its client
' builds and reads them: each request carries a body with the call's arguments, each response
' a body with its result.

Namespace XLedger_Export

''' <summary>
''' With IsWrapped False nothing is written for GetCustomerSchemaRequest itself. Its Body member
''' becomes the single child of the SOAP body, an element named GetCustomerSchema in the service
''' namespace, so the body class stands in for the operation's wrapper element. The other message
''' classes below use the same layout.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetCustomerSchemaRequest
    ''' <summary>
    ''' Order 0 makes Body the first and only body part. The element name comes from Name, not from
    ''' the field, so the field can keep the name Body while the XML carries the operation name.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCustomerSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetCustomerSchemaRequestBody
End Class

''' <summary>
''' Body is filled only if the reply carries an element named GetCustomerSchemaResponse. Request and
''' response of an operation are paired only by these two names; the second is the first with
''' Response appended.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetCustomerSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCustomerSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetCustomerSchemaResponseBody
End Class

''' <summary>
''' As a data contract, only fields marked DataMember reach the XML. No Name is given on them, so
''' each field name becomes its element name. The contract namespace matches the body member's,
''' which keeps sUserName, sKey and sApplication in the same namespace as their GetCustomerSchema
''' parent.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetCustomerSchemaRequestBody
    ''' <summary>
    ''' EmitDefaultValue False means a String left as Nothing produces no element at all. For
    ''' example, with sUserName and sKey set and sApplication left Nothing, the GetCustomerSchema
    ''' element holds just two children, sUserName then sKey.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    ''' <summary>
    ''' Order values 0, 1 and 2 fix the sequence in which the three elements are written and in
    ''' which the data contract serializer expects to read them. Giving sKey another Order moves its
    ''' element and changes what the service sees.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema comes back as one string; these classes do not look inside it. The member is not
''' marked IsRequired, so a reply without a GetCustomerSchemaResult element still deserializes and
''' just leaves the field as Nothing.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetCustomerSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetCustomerSchemaResult As String
End Class

''' <summary>
''' The data call uses the same unwrapped layout, with its body written as the GetCustomerData
''' element. The schema and data requests are separate classes, so changing one leaves the other as
''' it is.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetCustomerDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCustomerData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetCustomerDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetCustomerDataResponse
    ''' <summary>
    ''' A reply element with any name other than GetCustomerDataResponse does not fill Body.
    ''' </summary>
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCustomerDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetCustomerDataResponseBody
End Class

''' <summary>
''' The first three members repeat the schema body at the same positions 0 to 2, so both calls of
''' the pair begin their body with the same elements. The filter arguments follow from position 3
''' on.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetCustomerDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    ''' <summary>
    ''' iEntityCode is an Integer without EmitDefaultValue False, so it is always written. A body
    ''' sent without setting it carries iEntityCode 0 rather than leaving the element out. Its range
    ''' is that of a 32-bit Integer.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    ''' <summary>
    ''' sFreeText and sFilter drop out of the XML when they are Nothing. With both Nothing,
    ''' iEntityCode is followed directly by eOption.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    ''' <summary>
    ''' eOption has no EmitDefaultValue setting, so whatever DataOption value the field holds, its
    ''' default included, is written as the last element at Order 6.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetCustomerDataResponseBody
    ''' <summary>
    ''' The data arrives as a single string in GetCustomerDataResult. As with the schema reply, a
    ''' missing element leaves Nothing rather than raising an error.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetCustomerDataResult As String
End Class

''' <summary>
''' Same three-member body shape as the customer schema request. Within the SOAP body, only the
''' element names GetCustomers2Schema and GetCustomers2SchemaResponse tell the two apart.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetCustomers2SchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCustomers2Schema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetCustomers2SchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetCustomers2SchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCustomers2SchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetCustomers2SchemaResponseBody
End Class

''' <summary>
''' This type is distinct from GetCustomerSchemaRequestBody even though their fields match, so an
''' instance of one cannot be assigned to the Body of the other's request.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetCustomers2SchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetCustomers2SchemaResponseBody
    ''' <summary>
    ''' Holds the Customers2 schema string, or Nothing when the reply carries no
    ''' GetCustomers2SchemaResult element.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetCustomers2SchemaResult As String
End Class

''' <summary>
''' Sends its body as the GetCustomers2Data element; the reply is read from
''' GetCustomers2DataResponse.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetCustomers2DataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCustomers2Data", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetCustomers2DataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetCustomers2DataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCustomers2DataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetCustomers2DataResponseBody
End Class

''' <summary>
''' Members and Order values match GetCustomerDataRequestBody one for one, so both can be filled the
''' same way. Each type must still be edited on its own if the layout changes.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetCustomers2DataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    ''' <summary>
    ''' Worked example: with the three strings set, iEntityCode 12, sFreeText Nothing, sFilter set
    ''' and eOption at its default, the body holds sUserName, sKey, sApplication, iEntityCode (12),
    ''' sFilter and eOption, six elements in that order.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetCustomers2DataResponseBody
    ''' <summary>
    ''' The Customers2 data string; Nothing when the reply omits the element.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetCustomers2DataResult As String
End Class

''' <summary>
''' Customer balance schema request, written as the GetCustomerBalanceSchema element. It follows the
''' same single-body-part layout as the other schema requests.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetCustomerBalanceSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCustomerBalanceSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetCustomerBalanceSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetCustomerBalanceSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCustomerBalanceSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetCustomerBalanceSchemaResponseBody
End Class

''' <summary>
''' This body has no field beyond the three strings, so the schema call sends no entity code, filter
''' or option.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetCustomerBalanceSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    ''' <summary>
    ''' sKey sits at Order 1 between sUserName and sApplication. If it is Nothing, sUserName is
    ''' followed directly by sApplication.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetCustomerBalanceSchemaResponseBody
    ''' <summary>
    ''' Holds the returned balance schema text; Nothing if the element is absent from the reply.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetCustomerBalanceSchemaResult As String
End Class

''' <summary>
''' Wraps the balance data body under the GetCustomerBalanceData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetCustomerBalanceDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCustomerBalanceData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetCustomerBalanceDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetCustomerBalanceDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCustomerBalanceDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetCustomerBalanceDataResponseBody
End Class

''' <summary>
''' The same seven members in the same order as the customer data body: three strings, iEntityCode,
''' sFreeText, sFilter, eOption.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetCustomerBalanceDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    ''' <summary>
    ''' iEntityCode holds a 32-bit Integer. Under Option Strict Off, assigning a Long such as
    ''' 3000000000 to it is an implicit narrowing conversion, which throws OverflowException under
    ''' VB's default integer overflow checks before any message is built.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    ''' <summary>
    ''' eOption closes the body at Order 6 and is sent even when left at its default.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetCustomerBalanceDataResponseBody
    ''' <summary>
    ''' The balance data string; these classes do not parse it.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetCustomerBalanceDataResult As String
End Class

''' <summary>
''' Customer transactions schema request, written as GetCustomerTransactionsSchema and answered by
''' GetCustomerTransactionsSchemaResponse.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetCustomerTransactionsSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCustomerTransactionsSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetCustomerTransactionsSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetCustomerTransactionsSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCustomerTransactionsSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetCustomerTransactionsSchemaResponseBody
End Class

''' <summary>
''' Only sUserName, sKey and sApplication. With all three left Nothing, the
''' GetCustomerTransactionsSchema element is written with no children.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetCustomerTransactionsSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetCustomerTransactionsSchemaResponseBody
    ''' <summary>
    ''' The schema string, or Nothing when absent.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetCustomerTransactionsSchemaResult As String
End Class

''' <summary>
''' Wraps the transactions data body under the GetCustomerTransactionsData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetCustomerTransactionsDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCustomerTransactionsData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetCustomerTransactionsDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetCustomerTransactionsDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetCustomerTransactionsDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetCustomerTransactionsDataResponseBody
End Class

''' <summary>
''' Standard data body with positions 0 to 6, identical in shape to GetCustomerDataRequestBody.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetCustomerTransactionsDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    ''' <summary>
    ''' Always sent, as 0 when unset, because value-type members here have no EmitDefaultValue
    ''' False.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    ''' <summary>
    ''' A Nothing sFreeText is skipped; the serializer then writes sFilter directly after
    ''' iEntityCode if sFilter is set.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetCustomerTransactionsDataResponseBody
    ''' <summary>
    ''' The transactions data string; Nothing when the reply lacks it.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetCustomerTransactionsDataResult As String
End Class

''' <summary>
''' Debt collection items schema request, element GetDebtCollectionItemsSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetDebtCollectionItemsSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetDebtCollectionItemsSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetDebtCollectionItemsSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetDebtCollectionItemsSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetDebtCollectionItemsSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetDebtCollectionItemsSchemaResponseBody
End Class

''' <summary>
''' The same three strings at Orders 0 to 2 as in the other schema bodies.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetDebtCollectionItemsSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetDebtCollectionItemsSchemaResponseBody
    ''' <summary>
    ''' The schema string, or Nothing when the element is missing.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetDebtCollectionItemsSchemaResult As String
End Class

''' <summary>
''' Wraps the debt collection items data body under the GetDebtCollectionItemsData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetDebtCollectionItemsDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetDebtCollectionItemsData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetDebtCollectionItemsDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetDebtCollectionItemsDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetDebtCollectionItemsDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetDebtCollectionItemsDataResponseBody
End Class

''' <summary>
''' This body inserts bIncludeFileContent at position 4, so sFreeText, sFilter and eOption sit at 5,
''' 6 and 7 instead of 4, 5 and 6 as in the customer data body. Copying fields between the two types
''' must follow names, not positions.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetDebtCollectionItemsDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    ''' <summary>
    ''' bIncludeFileContent is a Boolean without EmitDefaultValue False, so it is always sent. Left
    ''' unset, it goes out as false between iEntityCode and sFreeText.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
    Public bIncludeFileContent As Boolean
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=6)>  _
    Public sFilter As String
    ''' <summary>
    ''' eOption moves to Order 7 here because of the extra Boolean before it.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=7)>  _
    Public eOption As DataOption
End Class

<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetDebtCollectionItemsDataResponseBody
    ''' <summary>
    ''' The debt collection items data string; Nothing if the reply omits it.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetDebtCollectionItemsDataResult As String
End Class

''' <summary>
''' Debt payment items schema request, element GetDebtPaymentItemsSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetDebtPaymentItemsSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetDebtPaymentItemsSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetDebtPaymentItemsSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetDebtPaymentItemsSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetDebtPaymentItemsSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetDebtPaymentItemsSchemaResponseBody
End Class

''' <summary>
''' Three strings only, each dropped from the XML when Nothing.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetDebtPaymentItemsSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetDebtPaymentItemsSchemaResponseBody
    ''' <summary>
    ''' The debt payment items schema string.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetDebtPaymentItemsSchemaResult As String
End Class

''' <summary>
''' Wraps the debt payment items data body under the GetDebtPaymentItemsData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetDebtPaymentItemsDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetDebtPaymentItemsData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetDebtPaymentItemsDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetDebtPaymentItemsDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetDebtPaymentItemsDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetDebtPaymentItemsDataResponseBody
End Class

''' <summary>
''' Unlike the debt collection items body, this one has no bIncludeFileContent, so it keeps the
''' standard positions with eOption at 6.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetDebtPaymentItemsDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    ''' <summary>
    ''' Sent even when 0.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' Holds the returned data string, or Nothing when the GetDebtPaymentItemsDataResult element is
''' absent.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetDebtPaymentItemsDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetDebtPaymentItemsDataResult As String
End Class

''' <summary>
''' Debt collection item details schema request, element GetDebtCollectionItemDetailsSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetDebtCollectionItemDetailsSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetDebtCollectionItemDetailsSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetDebtCollectionItemDetailsSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetDebtCollectionItemDetailsSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetDebtCollectionItemDetailsSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetDebtCollectionItemDetailsSchemaResponseBody
End Class

''' <summary>
''' Standard three-string schema body.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetDebtCollectionItemDetailsSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The details schema string; Nothing when absent.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetDebtCollectionItemDetailsSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetDebtCollectionItemDetailsSchemaResult As String
End Class

''' <summary>
''' Wraps the details data body under the GetDebtCollectionItemDetailsData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetDebtCollectionItemDetailsDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetDebtCollectionItemDetailsData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetDebtCollectionItemDetailsDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetDebtCollectionItemDetailsDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetDebtCollectionItemDetailsDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetDebtCollectionItemDetailsDataResponseBody
End Class

''' <summary>
''' Same eight-member layout as GetDebtCollectionItemsDataRequestBody, bIncludeFileContent at 4
''' included.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetDebtCollectionItemDetailsDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    ''' <summary>
    ''' Always written; false unless set to True.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
    Public bIncludeFileContent As Boolean
    ''' <summary>
    ''' sFreeText is at Order 5 here, one later than in the seven-member bodies, because the Boolean
    ''' comes before it.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=6)>  _
    Public sFilter As String
    ''' <summary>
    ''' eOption at Order 7, last in the body.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=7)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The details data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetDebtCollectionItemDetailsDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetDebtCollectionItemDetailsDataResult As String
End Class

''' <summary>
''' Employee schema request, element GetEmployeeSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetEmployeeSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetEmployeeSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetEmployeeSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetEmployeeSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetEmployeeSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetEmployeeSchemaResponseBody
End Class

''' <summary>
''' Three strings, written in Order 0 to 2 and only when not Nothing.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetEmployeeSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The employee schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetEmployeeSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetEmployeeSchemaResult As String
End Class

''' <summary>
''' Wraps the employee data body under the GetEmployeeData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetEmployeeDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetEmployeeData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetEmployeeDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetEmployeeDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetEmployeeDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetEmployeeDataResponseBody
End Class

''' <summary>
''' Two Date members occupy positions 4 and 5, which pushes sFreeText, sFilter and eOption to 6, 7
''' and 8.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetEmployeeDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    ''' <summary>
    ''' Date fields are written as xs:dateTime values, and their DateTimeKind decides whether a
    ''' time-zone suffix is added. There is no EmitDefaultValue False, so a date left unset is sent
    ''' as Date.MinValue, its default, rather than omitted.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
    Public dDateFrom As Date
    ''' <summary>
    ''' dDateTo follows dDateFrom. Nothing in this class checks that dDateFrom is not later than
    ''' dDateTo; both go out exactly as assigned.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=5)>  _
    Public dDateTo As Date
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=6)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=7)>  _
    Public sFilter As String
    ''' <summary>
    ''' eOption sits at Order 8, after the two dates and two strings.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=8)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The employee data string; Nothing when the reply omits it.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetEmployeeDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetEmployeeDataResult As String
End Class

''' <summary>
''' Employee balance schema request, element GetEmployeeBalanceSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetEmployeeBalanceSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetEmployeeBalanceSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetEmployeeBalanceSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetEmployeeBalanceSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetEmployeeBalanceSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetEmployeeBalanceSchemaResponseBody
End Class

''' <summary>
''' Standard three-string body.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetEmployeeBalanceSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetEmployeeBalanceSchemaResponseBody
    ''' <summary>
    ''' The employee balance schema string.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetEmployeeBalanceSchemaResult As String
End Class

''' <summary>
''' Wraps the employee balance data body under the GetEmployeeBalanceData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetEmployeeBalanceDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetEmployeeBalanceData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetEmployeeBalanceDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetEmployeeBalanceDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetEmployeeBalanceDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetEmployeeBalanceDataResponseBody
End Class

''' <summary>
''' Ten members: the three strings, iEntityCode, three Integer period arguments at 4 to 6, then
''' sFreeText, sFilter and eOption at 7 to 9.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetEmployeeBalanceDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    ''' <summary>
    ''' iFiscalYear is always written; a body that never sets it sends 0.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
    Public iFiscalYear As Integer
    ''' <summary>
    ''' Worked example: iPeriodFrom 1 and iPeriodTo 12 give two elements at positions 5 and 6. A
    ''' reversed pair such as 12 and 1 is sent unchanged, because this class does not compare them.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=5)>  _
    Public iPeriodFrom As Integer
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public iPeriodTo As Integer
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=7)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=8)>  _
    Public sFilter As String
    ''' <summary>
    ''' eOption at Order 9 is the last element of the body.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=9)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The employee balance data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetEmployeeBalanceDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetEmployeeBalanceDataResult As String
End Class

''' <summary>
''' Employee position schema request, element GetEmployeePositionSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetEmployeePositionSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetEmployeePositionSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetEmployeePositionSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetEmployeePositionSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetEmployeePositionSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetEmployeePositionSchemaResponseBody
End Class

''' <summary>
''' Three strings at positions 0 to 2.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetEmployeePositionSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The position schema string; Nothing when absent.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetEmployeePositionSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetEmployeePositionSchemaResult As String
End Class

''' <summary>
''' Wraps the employee position data body under the GetEmployeePositionData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetEmployeePositionDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetEmployeePositionData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetEmployeePositionDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetEmployeePositionDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetEmployeePositionDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetEmployeePositionDataResponseBody
End Class

''' <summary>
''' Same nine-member date layout as GetEmployeeDataRequestBody: dates at 4 and 5, eOption at 8.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetEmployeePositionDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    ''' <summary>
    ''' Sent as Date.MinValue when unset; no element is ever left out for a Date member.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
    Public dDateFrom As Date
    <System.Runtime.Serialization.DataMemberAttribute(Order:=5)>  _
    Public dDateTo As Date
    ''' <summary>
    ''' Omitted when Nothing, so an unset sFreeText leaves dDateTo followed by sFilter.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=6)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=7)>  _
    Public sFilter As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=8)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The position data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetEmployeePositionDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetEmployeePositionDataResult As String
End Class

''' <summary>
''' Exchange rate schema request, element GetExchangeRateSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetExchangeRateSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetExchangeRateSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetExchangeRateSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetExchangeRateSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetExchangeRateSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetExchangeRateSchemaResponseBody
End Class

''' <summary>
''' Three strings only.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetExchangeRateSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The exchange rate schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetExchangeRateSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetExchangeRateSchemaResult As String
End Class

''' <summary>
''' Wraps the exchange rate data body under the GetExchangeRateData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetExchangeRateDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetExchangeRateData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetExchangeRateDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetExchangeRateDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetExchangeRateDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetExchangeRateDataResponseBody
End Class

''' <summary>
''' Adds sExchangeTypeID at position 4, shifting sFreeText, sFilter and eOption to 5, 6 and 7.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetExchangeRateDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    ''' <summary>
    ''' sExchangeTypeID is a String with EmitDefaultValue False, so unlike the Integer and Date
    ''' arguments elsewhere it can be left out entirely by leaving it Nothing.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sExchangeTypeID As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=6)>  _
    Public sFilter As String
    ''' <summary>
    ''' eOption at Order 7.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=7)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The exchange rate data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetExchangeRateDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetExchangeRateDataResult As String
End Class

''' <summary>
''' File imports schema request, element GetFileImportsSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetFileImportsSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetFileImportsSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetFileImportsSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetFileImportsSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetFileImportsSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetFileImportsSchemaResponseBody
End Class

''' <summary>
''' Three strings, each optional on the wire.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetFileImportsSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The file imports schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetFileImportsSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetFileImportsSchemaResult As String
End Class

''' <summary>
''' Wraps the file imports data body under the GetFileImportsData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetFileImportsDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetFileImportsData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetFileImportsDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetFileImportsDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetFileImportsDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetFileImportsDataResponseBody
End Class

''' <summary>
''' Standard seven-member data body.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetFileImportsDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    ''' <summary>
    ''' sFreeText and sFilter follow iEntityCode at 4 and 5; either may be Nothing.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The file imports data string; Nothing if absent.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetFileImportsDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetFileImportsDataResult As String
End Class

''' <summary>
''' General ledger schema request, element GetGeneralLedgerSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetGeneralLedgerSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetGeneralLedgerSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetGeneralLedgerSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetGeneralLedgerSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetGeneralLedgerSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetGeneralLedgerSchemaResponseBody
End Class

''' <summary>
''' Three strings at 0 to 2.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetGeneralLedgerSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The general ledger schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetGeneralLedgerSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetGeneralLedgerSchemaResult As String
End Class

''' <summary>
''' Wraps the general ledger data body under the GetGeneralLedgerData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetGeneralLedgerDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetGeneralLedgerData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetGeneralLedgerDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetGeneralLedgerDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetGeneralLedgerDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetGeneralLedgerDataResponseBody
End Class

''' <summary>
''' Standard seven-member body. eOption is last at 6 and is always written.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetGeneralLedgerDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    ''' <summary>
    ''' Written as 0 if never set; this class applies no range check to the value.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The general ledger data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetGeneralLedgerDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetGeneralLedgerDataResult As String
End Class

''' <summary>
''' General ledger balance schema request, element GetGeneralLedgerBalanceSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetGeneralLedgerBalanceSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetGeneralLedgerBalanceSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetGeneralLedgerBalanceSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetGeneralLedgerBalanceSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetGeneralLedgerBalanceSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetGeneralLedgerBalanceSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetGeneralLedgerBalanceSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The balance schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetGeneralLedgerBalanceSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetGeneralLedgerBalanceSchemaResult As String
End Class

''' <summary>
''' Wraps the general ledger balance data body under the GetGeneralLedgerBalanceData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetGeneralLedgerBalanceDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetGeneralLedgerBalanceData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetGeneralLedgerBalanceDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetGeneralLedgerBalanceDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetGeneralLedgerBalanceDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetGeneralLedgerBalanceDataResponseBody
End Class

''' <summary>
''' Same seven members as the general ledger data body. It has no fiscal year or period fields,
''' unlike the employee balance body.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetGeneralLedgerBalanceDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    ''' <summary>
    ''' Omitted when Nothing.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The general ledger balance data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetGeneralLedgerBalanceDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetGeneralLedgerBalanceDataResult As String
End Class

''' <summary>
''' Profit and loss schema request, element GetGeneralLedgerProfitAndLossSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetGeneralLedgerProfitAndLossSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetGeneralLedgerProfitAndLossSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetGeneralLedgerProfitAndLossSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetGeneralLedgerProfitAndLossSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetGeneralLedgerProfitAndLossSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetGeneralLedgerProfitAndLossSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetGeneralLedgerProfitAndLossSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The profit and loss schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetGeneralLedgerProfitAndLossSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetGeneralLedgerProfitAndLossSchemaResult As String
End Class

''' <summary>
''' Wraps the profit and loss data body under the GetGeneralLedgerProfitAndLossData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetGeneralLedgerProfitAndLossDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetGeneralLedgerProfitAndLossData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetGeneralLedgerProfitAndLossDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetGeneralLedgerProfitAndLossDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetGeneralLedgerProfitAndLossDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetGeneralLedgerProfitAndLossDataResponseBody
End Class

''' <summary>
''' Standard seven-member body.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetGeneralLedgerProfitAndLossDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    ''' <summary>
    ''' eOption at Order 6, sent whether or not it was set.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The profit and loss data string; Nothing when absent.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetGeneralLedgerProfitAndLossDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetGeneralLedgerProfitAndLossDataResult As String
End Class

''' <summary>
''' Journal headers schema request, element GetJournalHeadersSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetJournalHeadersSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetJournalHeadersSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetJournalHeadersSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetJournalHeadersSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetJournalHeadersSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetJournalHeadersSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetJournalHeadersSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The journal headers schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetJournalHeadersSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetJournalHeadersSchemaResult As String
End Class

''' <summary>
''' Wraps the journal headers data body under the GetJournalHeadersData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetJournalHeadersDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetJournalHeadersData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetJournalHeadersDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetJournalHeadersDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetJournalHeadersDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetJournalHeadersDataResponseBody
End Class

''' <summary>
''' Carries bIncludeFileContent at 4 like the two debt collection bodies, so its later members sit
''' at 5 to 7.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetJournalHeadersDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    ''' <summary>
    ''' Always sent; false by default.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
    Public bIncludeFileContent As Boolean
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=6)>  _
    Public sFilter As String
    ''' <summary>
    ''' eOption at Order 7.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=7)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The journal headers data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetJournalHeadersDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetJournalHeadersDataResult As String
End Class

''' <summary>
''' Link values schema request, element GetLinkValuesSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetLinkValuesSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetLinkValuesSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetLinkValuesSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetLinkValuesSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetLinkValuesSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetLinkValuesSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetLinkValuesSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The link values schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetLinkValuesSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetLinkValuesSchemaResult As String
End Class

''' <summary>
''' Wraps the link values data body under the GetLinkValuesData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetLinkValuesDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetLinkValuesData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetLinkValuesDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetLinkValuesDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetLinkValuesDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetLinkValuesDataResponseBody
End Class

''' <summary>
''' bExpand sits at position 4, so the free text, filter and option move to 5, 6 and 7.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetLinkValuesDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    ''' <summary>
    ''' bExpand is a Boolean written in every request; leaving it unset sends false.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
    Public bExpand As Boolean
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=6)>  _
    Public sFilter As String
    ''' <summary>
    ''' eOption at Order 7.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=7)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The link values data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetLinkValuesDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetLinkValuesDataResult As String
End Class

''' <summary>
''' Link values by project access schema request, element GetLinkValuesByProjectAccessSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetLinkValuesByProjectAccessSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetLinkValuesByProjectAccessSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetLinkValuesByProjectAccessSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetLinkValuesByProjectAccessSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetLinkValuesByProjectAccessSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetLinkValuesByProjectAccessSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetLinkValuesByProjectAccessSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema string for this call.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetLinkValuesByProjectAccessSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetLinkValuesByProjectAccessSchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetLinkValuesByProjectAccessData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetLinkValuesByProjectAccessDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetLinkValuesByProjectAccessData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetLinkValuesByProjectAccessDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetLinkValuesByProjectAccessDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetLinkValuesByProjectAccessDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetLinkValuesByProjectAccessDataResponseBody
End Class

''' <summary>
''' Unlike GetLinkValuesDataRequestBody there is no bExpand, so this body keeps the standard
''' positions 0 to 6.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetLinkValuesByProjectAccessDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    ''' <summary>
    ''' Sent as 0 when unset.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The data string for this call.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetLinkValuesByProjectAccessDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetLinkValuesByProjectAccessDataResult As String
End Class

''' <summary>
''' Objects schema request, element GetObjectsSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetObjectsSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetObjectsSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetObjectsSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetObjectsSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetObjectsSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetObjectsSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetObjectsSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The objects schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetObjectsSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetObjectsSchemaResult As String
End Class

''' <summary>
''' Wraps the objects data body under the GetObjectsData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetObjectsDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetObjectsData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetObjectsDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetObjectsDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetObjectsDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetObjectsDataResponseBody
End Class

''' <summary>
''' Standard seven-member body.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetObjectsDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    ''' <summary>
    ''' Omitted when Nothing; sFilter at 5 is handled the same way.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The objects data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetObjectsDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetObjectsDataResult As String
End Class

''' <summary>
''' Object values schema request, element GetObjectValuesSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetObjectValuesSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetObjectValuesSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetObjectValuesSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetObjectValuesSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetObjectValuesSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetObjectValuesSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetObjectValuesSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The object values schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetObjectValuesSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetObjectValuesSchemaResult As String
End Class

''' <summary>
''' Wraps the object values data body under the GetObjectValuesData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetObjectValuesDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetObjectValuesData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetObjectValuesDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetObjectValuesDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetObjectValuesDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetObjectValuesDataResponseBody
End Class

''' <summary>
''' Adds sObjectID at position 4, so sFreeText, sFilter and eOption are at 5, 6 and 7.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetObjectValuesDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    ''' <summary>
    ''' sObjectID is dropped from the XML when Nothing, so a request without it goes from
    ''' iEntityCode straight to whichever later string is set.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sObjectID As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=6)>  _
    Public sFilter As String
    ''' <summary>
    ''' eOption at Order 7.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=7)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The object values data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetObjectValuesDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetObjectValuesDataResult As String
End Class

''' <summary>
''' Object values for customers schema request, element GetObjectValuesCustomersSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetObjectValuesCustomersSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetObjectValuesCustomersSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetObjectValuesCustomersSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetObjectValuesCustomersSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetObjectValuesCustomersSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetObjectValuesCustomersSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetObjectValuesCustomersSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema string for this call.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetObjectValuesCustomersSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetObjectValuesCustomersSchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetObjectValuesCustomersData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetObjectValuesCustomersDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetObjectValuesCustomersData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetObjectValuesCustomersDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetObjectValuesCustomersDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetObjectValuesCustomersDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetObjectValuesCustomersDataResponseBody
End Class

''' <summary>
''' Has no sObjectID, unlike GetObjectValuesDataRequestBody, so it uses the standard seven
''' positions.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetObjectValuesCustomersDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    ''' <summary>
    ''' Always written.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The data string for this call.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetObjectValuesCustomersDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetObjectValuesCustomersDataResult As String
End Class

''' <summary>
''' Object values for suppliers schema request, element GetObjectValuesSuppliersSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetObjectValuesSuppliersSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetObjectValuesSuppliersSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetObjectValuesSuppliersSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetObjectValuesSuppliersSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetObjectValuesSuppliersSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetObjectValuesSuppliersSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetObjectValuesSuppliersSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema string for this call.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetObjectValuesSuppliersSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetObjectValuesSuppliersSchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetObjectValuesSuppliersData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetObjectValuesSuppliersDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetObjectValuesSuppliersData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetObjectValuesSuppliersDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetObjectValuesSuppliersDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetObjectValuesSuppliersDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetObjectValuesSuppliersDataResponseBody
End Class

''' <summary>
''' Standard seven-member layout, matching the customers variant field for field.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetObjectValuesSuppliersDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    ''' <summary>
    ''' eOption at Order 6.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The data string for this call.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetObjectValuesSuppliersDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetObjectValuesSuppliersDataResult As String
End Class

''' <summary>
''' Open items AR schema request, element GetOpenItemsARSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetOpenItemsARSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetOpenItemsARSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetOpenItemsARSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetOpenItemsARSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetOpenItemsARSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetOpenItemsARSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetOpenItemsARSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetOpenItemsARSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetOpenItemsARSchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetOpenItemsARData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetOpenItemsARDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetOpenItemsARData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetOpenItemsARDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetOpenItemsARDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetOpenItemsARDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetOpenItemsARDataResponseBody
End Class

''' <summary>
''' Standard seven-member body. It has none of the sClientId or sSubledgerId fields found in the
''' aging bodies further down.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetOpenItemsARDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    ''' <summary>
    ''' Sent as 0 if unset.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The open items AR data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetOpenItemsARDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetOpenItemsARDataResult As String
End Class

''' <summary>
''' Open items DG schema request, element GetOpenItemsDGSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetOpenItemsDGSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetOpenItemsDGSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetOpenItemsDGSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetOpenItemsDGSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetOpenItemsDGSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetOpenItemsDGSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetOpenItemsDGSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetOpenItemsDGSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetOpenItemsDGSchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetOpenItemsDGData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetOpenItemsDGDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetOpenItemsDGData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetOpenItemsDGDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetOpenItemsDGDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetOpenItemsDGDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetOpenItemsDGDataResponseBody
End Class

''' <summary>
''' Standard seven-member body.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetOpenItemsDGDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    ''' <summary>
    ''' Omitted when Nothing.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The open items DG data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetOpenItemsDGDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetOpenItemsDGDataResult As String
End Class

''' <summary>
''' Order details schema request, element GetOrderDetailsSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetOrderDetailsSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetOrderDetailsSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetOrderDetailsSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetOrderDetailsSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetOrderDetailsSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetOrderDetailsSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetOrderDetailsSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The order details schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetOrderDetailsSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetOrderDetailsSchemaResult As String
End Class

''' <summary>
''' Wraps the order details data body under the GetOrderDetailsData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetOrderDetailsDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetOrderDetailsData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetOrderDetailsDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetOrderDetailsDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetOrderDetailsDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetOrderDetailsDataResponseBody
End Class

''' <summary>
''' Date-range layout: dDateFrom and dDateTo at 4 and 5, then free text, filter and option at 6 to
''' 8.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetOrderDetailsDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    ''' <summary>
    ''' Written even when unset, as Date.MinValue.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
    Public dDateFrom As Date
    ''' <summary>
    ''' Not compared with dDateFrom here; an inverted range is sent as given.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=5)>  _
    Public dDateTo As Date
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=6)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=7)>  _
    Public sFilter As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=8)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The order details data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetOrderDetailsDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetOrderDetailsDataResult As String
End Class

''' <summary>
''' Payroll rates simple schema request, element GetPayrollRatesSimpleSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetPayrollRatesSimpleSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetPayrollRatesSimpleSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetPayrollRatesSimpleSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetPayrollRatesSimpleSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetPayrollRatesSimpleSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetPayrollRatesSimpleSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetPayrollRatesSimpleSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetPayrollRatesSimpleSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetPayrollRatesSimpleSchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetPayrollRatesSimpleData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetPayrollRatesSimpleDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetPayrollRatesSimpleData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetPayrollRatesSimpleDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetPayrollRatesSimpleDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetPayrollRatesSimpleDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetPayrollRatesSimpleDataResponseBody
End Class

''' <summary>
''' Has no eOption member, so the body ends with sFilter at Order 5. If both sFreeText and sFilter
''' are Nothing, iEntityCode is the last element written.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetPayrollRatesSimpleDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    ''' <summary>
    ''' sFilter is the final member here and is written only when set.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
End Class

''' <summary>
''' The payroll rates data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetPayrollRatesSimpleDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetPayrollRatesSimpleDataResult As String
End Class

''' <summary>
''' Payroll summary schema request, element GetPayrollSummarySchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetPayrollSummarySchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetPayrollSummarySchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetPayrollSummarySchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetPayrollSummarySchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetPayrollSummarySchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetPayrollSummarySchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetPayrollSummarySchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetPayrollSummarySchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetPayrollSummarySchemaResult As String
End Class

''' <summary>
''' Wraps a GetPayrollSummaryDataRequestBody under the GetPayrollSummaryData element; that type's
''' DataMember fields decide the child elements.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetPayrollSummaryDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetPayrollSummaryData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetPayrollSummaryDataRequestBody
End Class

''' <summary>
''' Read from the GetPayrollSummaryDataResponse element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetPayrollSummaryDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetPayrollSummaryDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetPayrollSummaryDataResponseBody
End Class

''' <summary>
''' The payroll summary data string; Nothing when absent.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetPayrollSummaryDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetPayrollSummaryDataResult As String
End Class

''' <summary>
''' Price list schema request, element GetPriceListSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetPriceListSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetPriceListSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetPriceListSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetPriceListSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetPriceListSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetPriceListSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetPriceListSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The price list schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetPriceListSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetPriceListSchemaResult As String
End Class

''' <summary>
''' Wraps the price list data body under the GetPriceListData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetPriceListDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetPriceListData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetPriceListDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetPriceListDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetPriceListDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetPriceListDataResponseBody
End Class

''' <summary>
''' Standard seven-member body.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetPriceListDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    ''' <summary>
    ''' Always present in the XML.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The price list data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetPriceListDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetPriceListDataResult As String
End Class

''' <summary>
''' Product schema request, element GetProductSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetProductSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetProductSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetProductSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetProductSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetProductSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetProductSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetProductSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The product schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetProductSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetProductSchemaResult As String
End Class

''' <summary>
''' Wraps the product data body under the GetProductData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetProductDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetProductData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetProductDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetProductDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetProductDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetProductDataResponseBody
End Class

''' <summary>
''' Standard seven-member body.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetProductDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    ''' <summary>
    ''' Omitted when Nothing.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The product data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetProductDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetProductDataResult As String
End Class

''' <summary>
''' Project schema request, element GetProjectSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetProjectSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetProjectSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetProjectSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetProjectSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetProjectSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetProjectSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetProjectSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The project schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetProjectSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetProjectSchemaResult As String
End Class

''' <summary>
''' Wraps the project data body under the GetProjectData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetProjectDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetProjectData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetProjectDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetProjectDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetProjectDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetProjectDataResponseBody
End Class

''' <summary>
''' Standard seven-member body.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetProjectDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    ''' <summary>
    ''' Always written at Order 6.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The project data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetProjectDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetProjectDataResult As String
End Class

''' <summary>
''' Project summary schema request, element GetProjectSummarySchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetProjectSummarySchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetProjectSummarySchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetProjectSummarySchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetProjectSummarySchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetProjectSummarySchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetProjectSummarySchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetProjectSummarySchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetProjectSummarySchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetProjectSummarySchemaResult As String
End Class

''' <summary>
''' Carries a GetProjectSummaryDataRequestBody as the GetProjectSummaryData element; the fields of
''' that type set the children.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetProjectSummaryDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetProjectSummaryData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetProjectSummaryDataRequestBody
End Class

''' <summary>
''' Read from GetProjectSummaryDataResponse.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetProjectSummaryDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetProjectSummaryDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetProjectSummaryDataResponseBody
End Class

''' <summary>
''' The project summary data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetProjectSummaryDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetProjectSummaryDataResult As String
End Class

''' <summary>
''' Sales orders schema request, element GetSalesOrdersSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSalesOrdersSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSalesOrdersSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSalesOrdersSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSalesOrdersSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSalesOrdersSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSalesOrdersSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSalesOrdersSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The sales orders schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSalesOrdersSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetSalesOrdersSchemaResult As String
End Class

''' <summary>
''' Carries a GetSalesOrdersDataRequestBody as the GetSalesOrdersData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSalesOrdersDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSalesOrdersData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSalesOrdersDataRequestBody
End Class

''' <summary>
''' Read from GetSalesOrdersDataResponse.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSalesOrdersDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSalesOrdersDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSalesOrdersDataResponseBody
End Class

''' <summary>
''' The sales orders data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSalesOrdersDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetSalesOrdersDataResult As String
End Class

''' <summary>
''' Sales orders simple schema request, element GetSalesOrdersSimpleSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSalesOrdersSimpleSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSalesOrdersSimpleSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSalesOrdersSimpleSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSalesOrdersSimpleSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSalesOrdersSimpleSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSalesOrdersSimpleSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSalesOrdersSimpleSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSalesOrdersSimpleSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetSalesOrdersSimpleSchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetSalesOrdersSimpleData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSalesOrdersSimpleDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSalesOrdersSimpleData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSalesOrdersSimpleDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSalesOrdersSimpleDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSalesOrdersSimpleDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSalesOrdersSimpleDataResponseBody
End Class

''' <summary>
''' Standard seven-member body.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSalesOrdersSimpleDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    ''' <summary>
    ''' Sent as 0 if unset.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The sales orders simple data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSalesOrdersSimpleDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetSalesOrdersSimpleDataResult As String
End Class

''' <summary>
''' Sales order details schema request, element GetSalesOrderDetailsSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSalesOrderDetailsSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSalesOrderDetailsSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSalesOrderDetailsSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSalesOrderDetailsSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSalesOrderDetailsSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSalesOrderDetailsSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSalesOrderDetailsSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSalesOrderDetailsSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetSalesOrderDetailsSchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetSalesOrderDetailsData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSalesOrderDetailsDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSalesOrderDetailsData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSalesOrderDetailsDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSalesOrderDetailsDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSalesOrderDetailsDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSalesOrderDetailsDataResponseBody
End Class

''' <summary>
''' Standard seven-member body with no date range, unlike GetOrderDetailsDataRequestBody.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSalesOrderDetailsDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    ''' <summary>
    ''' Omitted when Nothing.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The sales order details data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSalesOrderDetailsDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetSalesOrderDetailsDataResult As String
End Class

''' <summary>
''' Simple account balance schema request, element GetSimpleAccountBalanceSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSimpleAccountBalanceSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSimpleAccountBalanceSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSimpleAccountBalanceSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSimpleAccountBalanceSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSimpleAccountBalanceSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSimpleAccountBalanceSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSimpleAccountBalanceSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSimpleAccountBalanceSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetSimpleAccountBalanceSchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetSimpleAccountBalanceData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSimpleAccountBalanceDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSimpleAccountBalanceData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSimpleAccountBalanceDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSimpleAccountBalanceDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSimpleAccountBalanceDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSimpleAccountBalanceDataResponseBody
End Class

''' <summary>
''' Standard seven-member body.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSimpleAccountBalanceDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    ''' <summary>
    ''' eOption at Order 6, always sent.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The simple account balance data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSimpleAccountBalanceDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetSimpleAccountBalanceDataResult As String
End Class

''' <summary>
''' SoDetails schema request, element GetSoDetailsSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSoDetailsSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSoDetailsSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSoDetailsSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSoDetailsSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSoDetailsSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSoDetailsSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSoDetailsSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSoDetailsSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetSoDetailsSchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetSoDetailsData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSoDetailsDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSoDetailsData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSoDetailsDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSoDetailsDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSoDetailsDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSoDetailsDataResponseBody
End Class

''' <summary>
''' Standard seven-member body.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSoDetailsDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    ''' <summary>
    ''' Always written.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The SoDetails data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSoDetailsDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetSoDetailsDataResult As String
End Class

''' <summary>
''' Suppliers schema request, element GetSuppliersSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSuppliersSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSuppliersSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSuppliersSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSuppliersSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSuppliersSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSuppliersSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSuppliersSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The suppliers schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSuppliersSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetSuppliersSchemaResult As String
End Class

''' <summary>
''' Wraps the suppliers data body under the GetSuppliersData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSuppliersDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSuppliersData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSuppliersDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSuppliersDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSuppliersDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSuppliersDataResponseBody
End Class

''' <summary>
''' Standard seven-member body.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSuppliersDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    ''' <summary>
    ''' Omitted when Nothing.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The suppliers data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSuppliersDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetSuppliersDataResult As String
End Class

''' <summary>
''' Supplier transactions schema request, element GetSupplierTransactionsSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSupplierTransactionsSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSupplierTransactionsSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSupplierTransactionsSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSupplierTransactionsSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSupplierTransactionsSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSupplierTransactionsSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSupplierTransactionsSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSupplierTransactionsSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetSupplierTransactionsSchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetSupplierTransactionsData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSupplierTransactionsDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSupplierTransactionsData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSupplierTransactionsDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSupplierTransactionsDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSupplierTransactionsDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSupplierTransactionsDataResponseBody
End Class

''' <summary>
''' Standard seven-member body, the same shape as the customer transactions body.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSupplierTransactionsDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    ''' <summary>
    ''' Sent as 0 if unset.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The supplier transactions data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSupplierTransactionsDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetSupplierTransactionsDataResult As String
End Class

''' <summary>
''' TaxAssesment schema request, element GetTaxAssesmentSchema. The element name is spelled exactly
''' as the Name value, so correcting the spelling here would change the XML.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetTaxAssesmentSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetTaxAssesmentSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetTaxAssesmentSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetTaxAssesmentSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetTaxAssesmentSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetTaxAssesmentSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetTaxAssesmentSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetTaxAssesmentSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetTaxAssesmentSchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetTaxAssesmentData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetTaxAssesmentDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetTaxAssesmentData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetTaxAssesmentDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetTaxAssesmentDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetTaxAssesmentDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetTaxAssesmentDataResponseBody
End Class

''' <summary>
''' Only five members and no free text, filter or option. Apart from the three strings, every
''' element of this body is always present.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetTaxAssesmentDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    ''' <summary>
    ''' iFiscalYear closes the body at Order 4; it is sent as 0 when unset.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
    Public iFiscalYear As Integer
End Class

''' <summary>
''' The TaxAssesment data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetTaxAssesmentDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetTaxAssesmentDataResult As String
End Class

''' <summary>
''' Timesheet entries schema request, element GetTimesheetEntriesSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetTimesheetEntriesSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetTimesheetEntriesSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetTimesheetEntriesSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetTimesheetEntriesSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetTimesheetEntriesSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetTimesheetEntriesSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetTimesheetEntriesSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetTimesheetEntriesSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetTimesheetEntriesSchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetTimesheetEntriesData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetTimesheetEntriesDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetTimesheetEntriesData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetTimesheetEntriesDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetTimesheetEntriesDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetTimesheetEntriesDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetTimesheetEntriesDataResponseBody
End Class

''' <summary>
''' Date-range layout like the employee data body: dates at 4 and 5, eOption at 8.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetTimesheetEntriesDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    ''' <summary>
    ''' Sent as Date.MinValue if never assigned.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
    Public dDateFrom As Date
    ''' <summary>
    ''' Not checked against dDateFrom; both dates are sent as they stand.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=5)>  _
    Public dDateTo As Date
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=6)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=7)>  _
    Public sFilter As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=8)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The timesheet entries data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetTimesheetEntriesDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetTimesheetEntriesDataResult As String
End Class

''' <summary>
''' Timesheet summary schema request, element GetTimesheetSummarySchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetTimesheetSummarySchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetTimesheetSummarySchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetTimesheetSummarySchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetTimesheetSummarySchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetTimesheetSummarySchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetTimesheetSummarySchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetTimesheetSummarySchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetTimesheetSummarySchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetTimesheetSummarySchemaResult As String
End Class

''' <summary>
''' Carries a GetTimesheetSummaryDataRequestBody as the GetTimesheetSummaryData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetTimesheetSummaryDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetTimesheetSummaryData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetTimesheetSummaryDataRequestBody
End Class

''' <summary>
''' Read from GetTimesheetSummaryDataResponse.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetTimesheetSummaryDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetTimesheetSummaryDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetTimesheetSummaryDataResponseBody
End Class

''' <summary>
''' The timesheet summary data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetTimesheetSummaryDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetTimesheetSummaryDataResult As String
End Class

''' <summary>
''' Work orders schema request, element GetWorkOrdersSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetWorkOrdersSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetWorkOrdersSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetWorkOrdersSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetWorkOrdersSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetWorkOrdersSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetWorkOrdersSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetWorkOrdersSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetWorkOrdersSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetWorkOrdersSchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetWorkOrdersData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetWorkOrdersDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetWorkOrdersData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetWorkOrdersDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetWorkOrdersDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetWorkOrdersDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetWorkOrdersDataResponseBody
End Class

''' <summary>
''' A single Date at position 4 instead of a from-to pair, so free text, filter and option sit at 5,
''' 6 and 7.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetWorkOrdersDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    ''' <summary>
    ''' dDate is always written; unset, it goes out as Date.MinValue.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
    Public dDate As Date
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=6)>  _
    Public sFilter As String
    ''' <summary>
    ''' eOption at Order 7.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=7)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The work orders data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetWorkOrdersDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetWorkOrdersDataResult As String
End Class

''' <summary>
''' XCube schema request, element GetXCubeSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetXCubeSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetXCubeSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetXCubeSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetXCubeSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetXCubeSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetXCubeSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetXCubeSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The XCube schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetXCubeSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetXCubeSchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetXCubeData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetXCubeDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetXCubeData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetXCubeDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetXCubeDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetXCubeDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetXCubeDataResponseBody
End Class

''' <summary>
''' There is no sFreeText and no eOption. Positions 4 to 7 hold four strings, so after iEntityCode
''' every member can be left out by leaving it Nothing.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetXCubeDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sTemplate As String
    ''' <summary>
    ''' The periods are strings here, not Integers as in the employee balance body. They are passed
    ''' as text without any check, and a Nothing period is omitted rather than sent as 0.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sPeriodFrom As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=6)>  _
    Public sPeriodTo As String
    ''' <summary>
    ''' sFilter is last, at Order 7.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=7)>  _
    Public sFilter As String
End Class

''' <summary>
''' The XCube data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetXCubeDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetXCubeDataResult As String
End Class

''' <summary>
''' Task summary schema request, element GetTaskSummarySchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetTaskSummarySchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetTaskSummarySchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetTaskSummarySchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetTaskSummarySchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetTaskSummarySchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetTaskSummarySchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetTaskSummarySchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetTaskSummarySchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetTaskSummarySchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetTaskSummaryData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetTaskSummaryDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetTaskSummaryData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetTaskSummaryDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetTaskSummaryDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetTaskSummaryDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetTaskSummaryDataResponseBody
End Class

''' <summary>
''' sUserID at 4 is a separate element from sUserName at 0; both are sent when set, and neither is
''' filled from the other here.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetTaskSummaryDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sUserID As String
    ''' <summary>
    ''' lRsMenuGrp is a Long, written as a 64-bit value and always present, so an unset field sends
    ''' 0.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=5)>  _
    Public lRsMenuGrp As Long
    ''' <summary>
    ''' bPerOwner is always written, false by default.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public bPerOwner As Boolean
    ''' <summary>
    ''' sFilter closes the body at Order 7. There is no eOption in this body.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=7)>  _
    Public sFilter As String
End Class

''' <summary>
''' The task summary data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetTaskSummaryDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetTaskSummaryDataResult As String
End Class

''' <summary>
''' Approval tasks summary schema request, element GetApprovalTasksSummarySchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetApprovalTasksSummarySchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetApprovalTasksSummarySchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetApprovalTasksSummarySchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetApprovalTasksSummarySchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetApprovalTasksSummarySchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetApprovalTasksSummarySchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetApprovalTasksSummarySchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetApprovalTasksSummarySchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetApprovalTasksSummarySchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetApprovalTasksSummaryData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetApprovalTasksSummaryDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetApprovalTasksSummaryData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetApprovalTasksSummaryDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetApprovalTasksSummaryDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetApprovalTasksSummaryDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetApprovalTasksSummaryDataResponseBody
End Class

''' <summary>
''' Same as the task summary body but with sRoleCode inserted at 6, which moves bPerOwner to 7 and
''' sFilter to 8.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetApprovalTasksSummaryDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sUserID As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=5)>  _
    Public lRsMenuGrp As Long
    ''' <summary>
    ''' sRoleCode is a String with EmitDefaultValue False, omitted when Nothing.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=6)>  _
    Public sRoleCode As String
    ''' <summary>
    ''' Always sent, at Order 7 here instead of 6 as in the task summary body.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=7)>  _
    Public bPerOwner As Boolean
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=8)>  _
    Public sFilter As String
End Class

''' <summary>
''' The approval tasks summary data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetApprovalTasksSummaryDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetApprovalTasksSummaryDataResult As String
End Class

''' <summary>
''' Bank disposal schema request, element GetBankDisposalSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetBankDisposalSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetBankDisposalSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetBankDisposalSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetBankDisposalSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetBankDisposalSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetBankDisposalSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetBankDisposalSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetBankDisposalSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetBankDisposalSchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetBankDisposalData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetBankDisposalDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetBankDisposalData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetBankDisposalDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetBankDisposalDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetBankDisposalDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetBankDisposalDataResponseBody
End Class

''' <summary>
''' Five members only: the three strings, iEntityCode and sFilter at 4, with no free text or option.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetBankDisposalDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    ''' <summary>
    ''' With sFilter Nothing, iEntityCode is the last element written.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFilter As String
End Class

''' <summary>
''' The bank disposal data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetBankDisposalDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetBankDisposalDataResult As String
End Class

''' <summary>
''' Financial ratio schema request, element GetFinancialRatioSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetFinancialRatioSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetFinancialRatioSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetFinancialRatioSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetFinancialRatioSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetFinancialRatioSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetFinancialRatioSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetFinancialRatioSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetFinancialRatioSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetFinancialRatioSchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetFinancialRatioData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetFinancialRatioDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetFinancialRatioData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetFinancialRatioDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetFinancialRatioDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetFinancialRatioDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetFinancialRatioDataResponseBody
End Class

''' <summary>
''' Same five-member shape as the bank disposal body.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetFinancialRatioDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    ''' <summary>
    ''' Always written, 0 if unset.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFilter As String
End Class

''' <summary>
''' The financial ratio data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetFinancialRatioDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetFinancialRatioDataResult As String
End Class

''' <summary>
''' Open items AP aging schema request, element GetOpenItemsAPAgingSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetOpenItemsAPAgingSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetOpenItemsAPAgingSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetOpenItemsAPAgingSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetOpenItemsAPAgingSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetOpenItemsAPAgingSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetOpenItemsAPAgingSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetOpenItemsAPAgingSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetOpenItemsAPAgingSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetOpenItemsAPAgingSchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetOpenItemsAPAgingData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetOpenItemsAPAgingDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetOpenItemsAPAgingData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetOpenItemsAPAgingDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetOpenItemsAPAgingDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetOpenItemsAPAgingDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetOpenItemsAPAgingDataResponseBody
End Class

''' <summary>
''' sClientId and sSubledgerId at 4 and 5, then sFilter at 6; there is no free text or option
''' member.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetOpenItemsAPAgingDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    ''' <summary>
    ''' Both ID strings are dropped from the XML when Nothing, so a request can send either one,
    ''' both or neither.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sClientId As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sSubledgerId As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=6)>  _
    Public sFilter As String
End Class

''' <summary>
''' The AP aging data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetOpenItemsAPAgingDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetOpenItemsAPAgingDataResult As String
End Class

''' <summary>
''' Open items AR aging schema request, element GetOpenItemsARAgingSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetOpenItemsARAgingSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetOpenItemsARAgingSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetOpenItemsARAgingSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetOpenItemsARAgingSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetOpenItemsARAgingSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetOpenItemsARAgingSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetOpenItemsARAgingSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetOpenItemsARAgingSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetOpenItemsARAgingSchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetOpenItemsARAgingData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetOpenItemsARAgingDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetOpenItemsARAgingData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetOpenItemsARAgingDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetOpenItemsARAgingDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetOpenItemsARAgingDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetOpenItemsARAgingDataResponseBody
End Class

''' <summary>
''' Same seven-member layout as the AP aging body.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetOpenItemsARAgingDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    ''' <summary>
    ''' Omitted when Nothing; sSubledgerId at 5 behaves the same way.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sClientId As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sSubledgerId As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=6)>  _
    Public sFilter As String
End Class

''' <summary>
''' The AR aging data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetOpenItemsARAgingDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetOpenItemsARAgingDataResult As String
End Class

''' <summary>
''' Entities schema request, element GetEntitiesSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetEntitiesSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetEntitiesSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetEntitiesSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetEntitiesSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetEntitiesSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetEntitiesSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetEntitiesSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The entities schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetEntitiesSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetEntitiesSchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetEntitiesData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetEntitiesDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetEntitiesData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetEntitiesDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetEntitiesDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetEntitiesDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetEntitiesDataResponseBody
End Class

''' <summary>
''' Standard seven-member body.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetEntitiesDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    ''' <summary>
    ''' Sent as 0 when unset.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The entities data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetEntitiesDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetEntitiesDataResult As String
End Class

''' <summary>
''' Employee details schema request, element GetEmployeeDetailsSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetEmployeeDetailsSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetEmployeeDetailsSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetEmployeeDetailsSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetEmployeeDetailsSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetEmployeeDetailsSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetEmployeeDetailsSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetEmployeeDetailsSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetEmployeeDetailsSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetEmployeeDetailsSchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetEmployeeDetailsData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetEmployeeDetailsDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetEmployeeDetailsData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetEmployeeDetailsDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetEmployeeDetailsDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetEmployeeDetailsDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetEmployeeDetailsDataResponseBody
End Class

''' <summary>
''' Standard seven-member body without the date range that the employee data body has.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetEmployeeDetailsDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    ''' <summary>
    ''' Omitted when Nothing.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The employee details data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetEmployeeDetailsDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetEmployeeDetailsDataResult As String
End Class

''' <summary>
''' Users schema request, element GetUsersSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetUsersSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetUsersSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetUsersSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetUsersSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetUsersSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetUsersSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetUsersSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The users schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetUsersSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetUsersSchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetUsersData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetUsersDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetUsersData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetUsersDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetUsersDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetUsersDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetUsersDataResponseBody
End Class

''' <summary>
''' Standard seven-member body.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetUsersDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    ''' <summary>
    ''' Always written at Order 6.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The users data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetUsersDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetUsersDataResult As String
End Class

''' <summary>
''' Sales tax schema request, element GetSalesTaxSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSalesTaxSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSalesTaxSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSalesTaxSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSalesTaxSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSalesTaxSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSalesTaxSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSalesTaxSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSalesTaxSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetSalesTaxSchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetSalesTaxData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSalesTaxDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSalesTaxData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSalesTaxDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetSalesTaxDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetSalesTaxDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetSalesTaxDataResponseBody
End Class

''' <summary>
''' Ends with two Date members and has no filter. The dates are named dFrom and dTo, so their
''' elements differ in name from the dDateFrom and dDateTo elements of other bodies.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSalesTaxDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    ''' <summary>
    ''' Both dates are always sent, as Date.MinValue if unset, and are not compared with each other
    ''' here.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
    Public dFrom As Date
    <System.Runtime.Serialization.DataMemberAttribute(Order:=5)>  _
    Public dTo As Date
End Class

''' <summary>
''' The sales tax data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetSalesTaxDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetSalesTaxDataResult As String
End Class

''' <summary>
''' New users schema request, element GetNewUsersSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetNewUsersSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetNewUsersSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetNewUsersSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetNewUsersSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetNewUsersSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetNewUsersSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetNewUsersSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetNewUsersSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetNewUsersSchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetNewUsersData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetNewUsersDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetNewUsersData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetNewUsersDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetNewUsersDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetNewUsersDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetNewUsersDataResponseBody
End Class

''' <summary>
''' Date-range layout without eOption: dates at 4 and 5, sFreeText at 6, sFilter at 7 as the last
''' member.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetNewUsersDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    ''' <summary>
    ''' Sent as Date.MinValue if never set.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
    Public dDateFrom As Date
    <System.Runtime.Serialization.DataMemberAttribute(Order:=5)>  _
    Public dDateTo As Date
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=6)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=7)>  _
    Public sFilter As String
End Class

''' <summary>
''' The new users data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetNewUsersDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetNewUsersDataResult As String
End Class

''' <summary>
''' Payment approvers schema request, element GetPaymentApproversSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetPaymentApproversSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetPaymentApproversSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetPaymentApproversSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetPaymentApproversSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetPaymentApproversSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetPaymentApproversSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetPaymentApproversSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetPaymentApproversSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetPaymentApproversSchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetPaymentApproversData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetPaymentApproversDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetPaymentApproversData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetPaymentApproversDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetPaymentApproversDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetPaymentApproversDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetPaymentApproversDataResponseBody
End Class

''' <summary>
''' Same eight-member layout as the new users body, ending with sFilter at 7.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetPaymentApproversDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
    Public dDateFrom As Date
    ''' <summary>
    ''' Not checked against dDateFrom; both dates go out as assigned.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=5)>  _
    Public dDateTo As Date
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=6)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=7)>  _
    Public sFilter As String
End Class

''' <summary>
''' The payment approvers data string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetPaymentApproversDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetPaymentApproversDataResult As String
End Class

''' <summary>
''' Budget details schema request, element GetBudgetDetailsSchema.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetBudgetDetailsSchemaRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetBudgetDetailsSchema", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetBudgetDetailsSchemaRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetBudgetDetailsSchemaResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetBudgetDetailsSchemaResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetBudgetDetailsSchemaResponseBody
End Class

''' <summary>
''' Three strings.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetBudgetDetailsSchemaRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
End Class

''' <summary>
''' The budget details schema string.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetBudgetDetailsSchemaResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetBudgetDetailsSchemaResult As String
End Class

''' <summary>
''' Wraps the body under the GetBudgetDetailsData element.
''' </summary>
<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetBudgetDetailsDataRequest
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetBudgetDetailsData", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetBudgetDetailsDataRequestBody
End Class

<System.ServiceModel.MessageContractAttribute(IsWrapped:=False)>  _
Public Class GetBudgetDetailsDataResponse
    <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetBudgetDetailsDataResponse", [Namespace]:="http://ws.xledger.net/", Order:=0)>  _
    Public Body As GetBudgetDetailsDataResponseBody
End Class

''' <summary>
''' Standard seven-member body: three strings, iEntityCode, sFreeText, sFilter and eOption at Orders
''' 0 to 6.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetBudgetDetailsDataRequestBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public sUserName As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=1)>  _
    Public sKey As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=2)>  _
    Public sApplication As String
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=4)>  _
    Public sFreeText As String
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=5)>  _
    Public sFilter As String
    ''' <summary>
    ''' eOption is always written as the last element.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public eOption As DataOption
End Class

''' <summary>
''' The budget details data string; Nothing when the reply lacks the element.
''' </summary>
<System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetBudgetDetailsDataResponseBody
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=False, Order:=0)>  _
    Public GetBudgetDetailsDataResult As String
End Class

End Namespace
