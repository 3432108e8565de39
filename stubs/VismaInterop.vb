' Stand-in for Visma Business's interop library (Visma.Business.Core.Interop): BabelStream.Read
' turns the password that Visma Business keeps in its .ini file back into text. Its code is
' Visma's and hides that password from a reader: it is not written here, and Read refuses.
Option Strict Off
Option Explicit On

Namespace Visma.Business.Core.Interop

    Public NotInheritable Class BabelStream
        Public Shared Function Read(ByVal sText As String) As String
            Throw New NotSupportedException("Visma Business's password reading is not in this build; use Windows sign-in.")
        End Function
    End Class

End Namespace
