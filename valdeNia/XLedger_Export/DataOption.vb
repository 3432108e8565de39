' Defines a data-contract enum whose three members are serialized by name. The values 0, 1 and 2
' fix only the CLR numbers, not the message text.
Option Strict Off
Option Explicit On

Imports System.Runtime.Serialization

Namespace XLedger_Export
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
 System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://ws.xledger.net/", Name:="DataOption")>  _
Public Enum DataOption
    
    <System.Runtime.Serialization.EnumMemberAttribute()>  _
    Open = 0
    
    <System.Runtime.Serialization.EnumMemberAttribute()>  _
    Closed = 1
    
    <System.Runtime.Serialization.EnumMemberAttribute()>  _
    All = 2
End Enum
End Namespace
