Option Strict Off
Option Explicit On


Namespace XLedger_Export
'''<remarks/>
<System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
 System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/")>  _
Public Class GetTimesheetSummaryDataRequestBody
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
    Public sUserName As String
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
    Public sKey As String
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
    Public sApplication As String
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
    Public iEntityCode As Integer
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=4)>  _
    Public lPMProjectFilter As Long
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=5)>  _
    Public lPMFieldFlag As Long
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=6)>  _
    Public dDateFrom As Date
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=7)>  _
    Public dDateTo As Date
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=8)>  _
    Public bShowEmployeeManager As Boolean
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=9)>  _
    Public bShowEmployee As Boolean
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=10)>  _
    Public bShowProjectGroup As Boolean
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=11)>  _
    Public bShowProjectManager As Boolean
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=12)>  _
    Public bShowProject As Boolean
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=13)>  _
    Public bShowSubledger As Boolean
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=14)>  _
    Public bShowAssignment As Boolean
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=15)>  _
    Public bShowActivity As Boolean
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=16)>  _
    Public bShowObject As Boolean
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=17)>  _
    Public bShowObjectValue As Boolean
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=18)>  _
    Public bShowTimeType As Boolean
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=19)>  _
    Public bShowGLObject1 As Boolean
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=20)>  _
    Public bShowGLObject2 As Boolean
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=21)>  _
    Public bShowXGL As Boolean
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=22)>  _
    Public bShowHours As Boolean
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=23)>  _
    Public sFreeText As String
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=24)>  _
    Public sFilter As String
    
    '''<remarks/>
    <System.Runtime.Serialization.DataMemberAttribute(Order:=25)>  _
    Public eOption As XLedger_Export.DataOption
    
    ''' <summary>
    ''' Leaves each field at its language default: strings Nothing (so omitted when serialized),
    ''' numbers 0, booleans False, dates at the Date default and eOption at the enum's zero value,
    ''' all of which except the strings still go on the wire.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    
    ''' <summary>
    ''' Parameters follow the same sequence as the Order values, so a positional call lines up with
    ''' the serialized element order. No argument is validated or transformed. Each is stored
    ''' exactly as passed.
    ''' </summary>
    Public Sub New(ByVal sUserName As String, ByVal sKey As String, ByVal sApplication As String, ByVal iEntityCode As Integer, ByVal lPMProjectFilter As Long, ByVal lPMFieldFlag As Long, ByVal dDateFrom As Date, ByVal dDateTo As Date, ByVal bShowEmployeeManager As Boolean, ByVal bShowEmployee As Boolean, ByVal bShowProjectGroup As Boolean, ByVal bShowProjectManager As Boolean, ByVal bShowProject As Boolean, ByVal bShowSubledger As Boolean, ByVal bShowAssignment As Boolean, ByVal bShowActivity As Boolean, ByVal bShowObject As Boolean, ByVal bShowObjectValue As Boolean, ByVal bShowTimeType As Boolean, ByVal bShowGLObject1 As Boolean, ByVal bShowGLObject2 As Boolean, ByVal bShowXGL As Boolean, ByVal bShowHours As Boolean, ByVal sFreeText As String, ByVal sFilter As String, ByVal eOption As XLedger_Export.DataOption)
        MyBase.New
        ' Each parameter shadows the field of the same name, so the Me qualifier is required.
        ' Without it the assignment would write the parameter back to itself and leave the field
        ' unset.
        Me.sUserName = sUserName
        Me.sKey = sKey
        Me.sApplication = sApplication
        ' The entity code, project filter and field flag are value types, so a 0 passed here is
        ' still serialized rather than dropped.
        Me.iEntityCode = iEntityCode
        Me.lPMProjectFilter = lPMProjectFilter
        Me.lPMFieldFlag = lPMFieldFlag
        ' Both dates are copied without comparing them, and as value types they are always
        ' emitted, even when left at the Date default.
        Me.dDateFrom = dDateFrom
        Me.dDateTo = dDateTo
        ' The fifteen show flags from here through bShowHours are all plain booleans that always
        ' serialize, so False is sent explicitly instead of being omitted.
        Me.bShowEmployeeManager = bShowEmployeeManager
        Me.bShowEmployee = bShowEmployee
        Me.bShowProjectGroup = bShowProjectGroup
        Me.bShowProjectManager = bShowProjectManager
        Me.bShowProject = bShowProject
        Me.bShowSubledger = bShowSubledger
        Me.bShowAssignment = bShowAssignment
        Me.bShowActivity = bShowActivity
        Me.bShowObject = bShowObject
        Me.bShowObjectValue = bShowObjectValue
        Me.bShowTimeType = bShowTimeType
        Me.bShowGLObject1 = bShowGLObject1
        Me.bShowGLObject2 = bShowGLObject2
        Me.bShowXGL = bShowXGL
        Me.bShowHours = bShowHours
        ' A Nothing passed for either text field removes that element from the serialized body
        ' because of EmitDefaultValue False.
        Me.sFreeText = sFreeText
        Me.sFilter = sFilter
        ' eOption is always written, so a caller that never chooses an option still sends the
        ' enum's zero value.
        Me.eOption = eOption
    End Sub
End Class
End Namespace
