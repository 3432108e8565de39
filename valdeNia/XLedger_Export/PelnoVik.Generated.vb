' Holds the body of a payroll summary data request as a data contract. Its twenty-one public
' fields carry credentials, an entity code, a date range, text filters and display switches. The
' data contract serializer writes them as elements in the ascending order of their Order values.
' Callers either use the empty constructor and set fields one by one, or pass every value at once
' to the full constructor, whose parameters follow that same order.
Option Strict Off
Option Explicit On

Namespace XLedger_Export
'''<summary>
'''A class representing the request message body for the GetPayrollSummaryData operation.
'''</summary>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
 System.Runtime.Serialization.DataContractAttribute(Namespace:="http://ws.xledger.net/")>  _
Public Class GetPayrollSummaryDataRequestBody
    
    ''' <summary>
    ''' String members marked EmitDefaultValue false are left out of the message while they are
    ''' Nothing, so an unset filter is omitted rather than sent as an empty element.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
    Public sUserName As String
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
    Public sKey As String
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
    Public sApplication As String
    
    ''' <summary>
    ''' Value-type members have no EmitDefaultValue setting, so they are always written; an entity
    ''' code left at 0 is still sent as 0.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    
    ''' <summary>
    ''' An unassigned Date field holds Date.MinValue and is still serialized, so leaving either date
    ''' unset sends that minimum value instead of omitting the element.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
    Public dDateFrom As Date
    
    <System.Runtime.Serialization.DataMemberAttribute(Order:=5)>  _
    Public dDateTo As Date
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=6)>  _
    Public sFreeText As String
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=7)>  _
    Public sFilter As String
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=8)>  _
    Public sEmployeeId As String
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=9)>  _
    Public sPD As String
    
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=10)>  _
    Public sAccount As String
    
    ''' <summary>
    ''' Every Boolean switch from here to the end of the fields is always emitted, so a False flag
    ''' is sent explicitly as false rather than left out.
    ''' </summary>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=11)>  _
    Public bPaymentPeriod As Boolean
    
    <System.Runtime.Serialization.DataMemberAttribute(Order:=12)>  _
    Public bShowEmployee As Boolean
    
    <System.Runtime.Serialization.DataMemberAttribute(Order:=13)>  _
    Public bShowEmployeeId As Boolean
    
    <System.Runtime.Serialization.DataMemberAttribute(Order:=14)>  _
    Public bShowPosition As Boolean
    
    <System.Runtime.Serialization.DataMemberAttribute(Order:=15)>  _
    Public bShowPD As Boolean
    
    <System.Runtime.Serialization.DataMemberAttribute(Order:=16)>  _
    Public bShowAccount As Boolean
    
    <System.Runtime.Serialization.DataMemberAttribute(Order:=17)>  _
    Public bShowGLAnalysis As Boolean
    
    <System.Runtime.Serialization.DataMemberAttribute(Order:=18)>  _
    Public bShowProposal As Boolean
    
    <System.Runtime.Serialization.DataMemberAttribute(Order:=19)>  _
    Public bShowSequences As Boolean
    
    <System.Runtime.Serialization.DataMemberAttribute(Order:=20)>  _
    Public bShowGenerated As Boolean
    
    ''' <summary>
    ''' Leaves every string Nothing, every Boolean False, the entity code 0 and both dates at
    ''' Date.MinValue until fields are assigned.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Copies each argument into the field of the same name. Me is required because the parameters
    ''' shadow the fields. Passing Nothing for a string argument makes that member absent from the
    ''' serialized message.
    ''' </summary>
    Public Sub New(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal dDateFrom As Date, ByVal dDateTo As Date, ByVal sFreeText As String, ByVal sFilter As String, ByVal sEmployeeId As String, ByVal sPD As String, ByVal sAccount As String, ByVal bPaymentPeriod As Boolean, ByVal bShowEmployee As Boolean, ByVal bShowEmployeeId As Boolean, ByVal bShowPosition As Boolean, ByVal bShowPD As Boolean, ByVal bShowAccount As Boolean, ByVal bShowGLAnalysis As Boolean, ByVal bShowProposal As Boolean, ByVal bShowSequences As Boolean, ByVal bShowGenerated As Boolean)
        MyBase.New
        Me.sUserName = sUserName
        Me.sKey = sKey
        Me.sApplication = sApplication
        Me.iEntityCode = iEntityCode
        Me.dDateFrom = dDateFrom
        Me.dDateTo = dDateTo
        Me.sFreeText = sFreeText
        Me.sFilter = sFilter
        Me.sEmployeeId = sEmployeeId
        Me.sPD = sPD
        Me.sAccount = sAccount
        Me.bPaymentPeriod = bPaymentPeriod
        Me.bShowEmployee = bShowEmployee
        Me.bShowEmployeeId = bShowEmployeeId
        Me.bShowPosition = bShowPosition
        Me.bShowPD = bShowPD
        Me.bShowAccount = bShowAccount
        Me.bShowGLAnalysis = bShowGLAnalysis
        Me.bShowProposal = bShowProposal
        Me.bShowSequences = bShowSequences
        Me.bShowGenerated = bShowGenerated
    End Sub
End Class

End Namespace
