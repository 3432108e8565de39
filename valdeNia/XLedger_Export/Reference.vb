' Carries the parameters of a project summary query and a sales order query to a web service,
' serialized through System.ServiceModel and the DataContract serializer. Each class is a plain
' set of public fields. A caller fills it either field by field after the parameterless
' constructor, or all at once through the full constructor. The serializer then writes the fields
' as XML elements in the order number given on each member. Both bodies start with the same three
' strings and an entity code, and end with a free-text string, a filter string and a DataOption
' value; Option Strict On forbids implicit narrowing conversions and Option Explicit On requires
' every variable to be declared.
#Region "Option Statements"

Option Strict On
Option Explicit On

#End Region
Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace XLedger_Export
''' <summary>
''' Request body for the project summary call; its DataContract namespace must match the namespace
''' the service expects, or the elements will not be recognised on the receiving side.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
 System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class GetProjectSummaryDataRequestBody

    ''' <summary>
    ''' String members set EmitDefaultValue to false, so a field left as Nothing is left out of the
    ''' message entirely, while an empty string is still written.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)> _
    Public sUserName As String

    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)> _
    Public sKey As String

    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)> _
    Public sApplication As String

    ''' <summary>
    ''' Value-type members keep the default EmitDefaultValue, so they are always written; an
    ''' iEntityCode that was never assigned goes over the wire as 0 rather than being absent.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)> _
    Public iEntityCode As Integer

    <System.Runtime.Serialization.DataMemberAttribute(Order:=4)> _
    Public lPMProjectFilter As Long

    <System.Runtime.Serialization.DataMemberAttribute(Order:=5)> _
    Public lPMQryInvoiceFilter As Long

    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)> _
    Public lPMFieldFlag As Long

    ''' <summary>
    ''' An unassigned Date is not left out: it is serialized with the Date type's default value, so
    ''' both ends of the date range are always present in the request.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=7)> _
    Public dDateFrom As Date

    <System.Runtime.Serialization.DataMemberAttribute(Order:=8)> _
    Public dDateTo As Date

    ''' <summary>
    ''' The sixteen Boolean members at orders 9 through 24 are always sent, whether True or False.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=9)> _
    Public bShowProjectGroup As Boolean

    <System.Runtime.Serialization.DataMemberAttribute(Order:=10)> _
    Public bShowProjectManager As Boolean

    <System.Runtime.Serialization.DataMemberAttribute(Order:=11)> _
    Public bShowProject As Boolean

    <System.Runtime.Serialization.DataMemberAttribute(Order:=12)> _
    Public bShowSubledger As Boolean

    <System.Runtime.Serialization.DataMemberAttribute(Order:=13)> _
    Public bShowGLObject1 As Boolean

    <System.Runtime.Serialization.DataMemberAttribute(Order:=14)> _
    Public bShowGLObject2 As Boolean

    <System.Runtime.Serialization.DataMemberAttribute(Order:=15)> _
    Public bShowXGL As Boolean

    <System.Runtime.Serialization.DataMemberAttribute(Order:=16)> _
    Public bShowHours As Boolean

    <System.Runtime.Serialization.DataMemberAttribute(Order:=17)> _
    Public bShowPlanning As Boolean

    <System.Runtime.Serialization.DataMemberAttribute(Order:=18)> _
    Public bShowHoursMargin As Boolean

    <System.Runtime.Serialization.DataMemberAttribute(Order:=19)> _
    Public bShowExpenseLedger As Boolean

    <System.Runtime.Serialization.DataMemberAttribute(Order:=20)> _
    Public bShowPurchase As Boolean

    <System.Runtime.Serialization.DataMemberAttribute(Order:=21)> _
    Public bShowInvoiceTypes As Boolean

    <System.Runtime.Serialization.DataMemberAttribute(Order:=22)> _
    Public bShowInvoicing As Boolean

    <System.Runtime.Serialization.DataMemberAttribute(Order:=23)> _
    Public bShowEstimate As Boolean

    <System.Runtime.Serialization.DataMemberAttribute(Order:=24)> _
    Public bShowCompletion As Boolean

    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=25)> _
    Public sFreeText As String

    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=26)> _
    Public sFilter As String

    ''' <summary>
    ''' Order 27 is the highest in this class, so eOption is the last element written.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=27)> _
    Public eOption As DataOption

    ''' <summary>
    ''' Leaves every string Nothing, every number 0, every Boolean False and both dates at their
    ''' default, so a body built this way sends only the value-type members until fields are
    ''' assigned.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Copies each of the 28 arguments into the field of the same name. The arguments are
    ''' positional, so swapping two of the same type, such as the three Long filters or the two
    ''' dates, still compiles but sends the wrong values.
    ''' </summary>
    Public Sub New(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal lPMProjectFilter As Long, ByVal lPMQryInvoiceFilter As Long, ByVal lPMFieldFlag As Long, ByVal dDateFrom As Date, ByVal dDateTo As Date, ByVal bShowProjectGroup As Boolean, ByVal bShowProjectManager As Boolean, ByVal bShowProject As Boolean, ByVal bShowSubledger As Boolean, ByVal bShowGLObject1 As Boolean, ByVal bShowGLObject2 As Boolean, ByVal bShowXGL As Boolean, ByVal bShowHours As Boolean, ByVal bShowPlanning As Boolean, ByVal bShowHoursMargin As Boolean, ByVal bShowExpenseLedger As Boolean, ByVal bShowPurchase As Boolean, ByVal bShowInvoiceTypes As Boolean, ByVal bShowInvoicing As Boolean, ByVal bShowEstimate As Boolean, ByVal bShowCompletion As Boolean, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As DataOption)
        ' Calls Object's constructor; no other setup happens before the fields are assigned.
        MyBase.New()
        ' Me is required because each parameter shadows the field of the same name; without it the
        ' assignment would write the parameter to itself and leave the field unset.
        Me.sUserName = sUserName
        Me.sKey = sKey
        Me.sApplication = sApplication
        Me.iEntityCode = iEntityCode
        Me.lPMProjectFilter = lPMProjectFilter
        Me.lPMQryInvoiceFilter = lPMQryInvoiceFilter
        Me.lPMFieldFlag = lPMFieldFlag
        Me.dDateFrom = dDateFrom
        Me.dDateTo = dDateTo
        Me.bShowProjectGroup = bShowProjectGroup
        Me.bShowProjectManager = bShowProjectManager
        Me.bShowProject = bShowProject
        Me.bShowSubledger = bShowSubledger
        Me.bShowGLObject1 = bShowGLObject1
        Me.bShowGLObject2 = bShowGLObject2
        Me.bShowXGL = bShowXGL
        Me.bShowHours = bShowHours
        Me.bShowPlanning = bShowPlanning
        Me.bShowHoursMargin = bShowHoursMargin
        Me.bShowExpenseLedger = bShowExpenseLedger
        Me.bShowPurchase = bShowPurchase
        Me.bShowInvoiceTypes = bShowInvoiceTypes
        Me.bShowInvoicing = bShowInvoicing
        Me.bShowEstimate = bShowEstimate
        Me.bShowCompletion = bShowCompletion
        Me.sFreeText = sFreeText
        Me.sFilter = sFilter
        Me.eOption = eOption
    End Sub
End Class

''' <summary>
''' Request body for the sales order call, in the same namespace and with the same three strings at
''' orders 0 to 2 as the project summary body.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
 System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/"), _
 System.Diagnostics.DebuggerStepThroughAttribute(), _
 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class GetSalesOrdersDataRequestBody

    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)> _
    Public sUserName As String

    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)> _
    Public sKey As String

    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)> _
    Public sApplication As String

    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)> _
    Public iEntityCode As Integer

    ''' <summary>
    ''' Each From/To pair of order and invoice numbers is sent exactly as given; nothing in this
    ''' class enforces that From is not above To.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=4)> _
    Public lOrderNoFrom As Long

    <System.Runtime.Serialization.DataMemberAttribute(Order:=5)> _
    Public lOrderNoTo As Long

    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)> _
    Public lInvoiceNoFrom As Long

    <System.Runtime.Serialization.DataMemberAttribute(Order:=7)> _
    Public lInvoiceNoTo As Long

    <System.Runtime.Serialization.DataMemberAttribute(Order:=8)> _
    Public dInvoceDateFrom As Date

    <System.Runtime.Serialization.DataMemberAttribute(Order:=9)> _
    Public dInvoceDateTo As Date

    ''' <summary>
    ''' Follows the string rule: Nothing omits sExtSysOrderNo from the message, while an empty
    ''' string is still sent as an element.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=10)> _
    Public sExtSysOrderNo As String

    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=11)> _
    Public sFreeText As String

    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=12)> _
    Public sFilter As String

    ''' <summary>
    ''' Order 13 makes eOption the last element of this body, matching its position at the end of
    ''' the full constructor's parameter list.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=13)> _
    Public eOption As DataOption

    ''' <summary>
    ''' Leaves all strings Nothing, so a body built this way sends only the numbers, dates and
    ''' eOption until fields are assigned.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Copies each of the 14 arguments one to one into the field of the same name, with the same
    ''' positional risk as the project summary constructor.
    ''' </summary>
    Public Sub New(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal lOrderNoFrom As Long, ByVal lOrderNoTo As Long, ByVal lInvoiceNoFrom As Long, ByVal lInvoiceNoTo As Long, ByVal dInvoceDateFrom As Date, ByVal dInvoceDateTo As Date, ByVal sExtSysOrderNo As String, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As DataOption)
        MyBase.New()
        Me.sUserName = sUserName
        Me.sKey = sKey
        Me.sApplication = sApplication
        Me.iEntityCode = iEntityCode
        Me.lOrderNoFrom = lOrderNoFrom
        Me.lOrderNoTo = lOrderNoTo
        Me.lInvoiceNoFrom = lInvoiceNoFrom
        Me.lInvoiceNoTo = lInvoiceNoTo
        Me.dInvoceDateFrom = dInvoceDateFrom
        Me.dInvoceDateTo = dInvoceDateTo
        Me.sExtSysOrderNo = sExtSysOrderNo
        Me.sFreeText = sFreeText
        Me.sFilter = sFilter
        Me.eOption = eOption
    End Sub
End Class

End Namespace
