' Stand-in for Microsoft.VisualBasic.Interaction.CreateObject, which throws here ("Cannot create
' ActiveX component": no COM under Mono). Declared in the global namespace, so an unqualified
' CreateObject in the parts binds here before the imported Interaction: it makes the program's
' own class whose ProgId attribute, or else full name, is the name asked for.
Option Strict Off
Option Explicit On

Imports System.Reflection
Imports System.Runtime.InteropServices

Public Module ComObjects

    Public Function CreateObject(ByVal ProgId As String, Optional ByVal ServerName As String = "") As Object
        Dim aTypes As New List(Of Type)
        For Each oAssembly As Assembly In AppDomain.CurrentDomain.GetAssemblies()
            If Not oAssembly.GlobalAssemblyCache AndAlso Not oAssembly.IsDynamic Then
                Try
                    aTypes.AddRange(oAssembly.GetTypes())
                Catch ex As ReflectionTypeLoadException
                    aTypes.AddRange(ex.Types.Where(Function(t) t IsNot Nothing))
                End Try
            End If
        Next
        Dim oType As Type = aTypes.FirstOrDefault(Function(t) t.GetCustomAttributes(GetType(ProgIdAttribute), False).Cast(Of ProgIdAttribute)().Any(Function(a) String.Equals(a.Value, ProgId, StringComparison.OrdinalIgnoreCase)))
        If oType Is Nothing Then oType = aTypes.FirstOrDefault(Function(t) String.Equals(t.FullName, ProgId, StringComparison.OrdinalIgnoreCase))
        If oType Is Nothing Then Return Interaction.CreateObject(ProgId, ServerName)
        Return Activator.CreateInstance(oType)
    End Function

End Module
