' Stand-in for DDCssLib, the style sheet library of the ActiveReports engine (not to be had here):
' the reports' designer code adds named style rules, which the plain text output of the stand-in
' engine keeps but does not apply.
Option Strict Off
Option Explicit On

Namespace DDCssLib

    Public Class StyleSheetRule
        Public Property Name As String

        Public Sub New(ByVal sRuleText As String, ByVal sName As String)
            Me.New(sRuleText, sName, "")
        End Sub

        Public Sub New(ByVal sRuleText As String, ByVal sName As String, ByVal sBaseName As String)
            Name = sName
        End Sub
    End Class

End Namespace
