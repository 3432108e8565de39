' The password scrambling that frmVisma_SQLPassword (Forward) and VismaCommandLine (Backward) call.
' Its code is not in the sources, and it hides the stored password from a reader: neither way is
' written here. Both refuse, so a Visma start runs with Windows sign-in (VismaSQLWINAUTH TRUE) or
' with no password on its command line (see README, "Visma mode").
Option Strict Off
Option Explicit On

Namespace Visma1410.TempNamespace

    Public NotInheritable Class Forward
        Public Shared Function Match(ByVal sText As String, ByVal sKey1 As String, ByVal sKey2 As String, ByVal eOptions As System.Text.RegularExpressions.RegexOptions) As String
            Throw New NotSupportedException("Visma Payment (PelnoVik): the password scrambling is not in this build; use Windows sign-in.")
        End Function
    End Class

    Public NotInheritable Class Backward
        Public Shared Function Match(ByVal sText As String, ByVal sKey1 As String, ByVal sKey2 As String, ByVal eOptions As System.Text.RegularExpressions.RegexOptions) As String
            Throw New NotSupportedException("Visma Payment (PelnoVik): the password scrambling is not in this build; use Windows sign-in.")
        End Function
    End Class

End Namespace
