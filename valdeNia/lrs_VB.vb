Option Strict Off
Option Explicit On
''' <summary>
''' The core's message texts. The files hold none of the texts for its message numbers, so every
''' number gives what BabelSetup's lrs_Setup.LRS gives for a number it has no text for: the notice that
''' names the number.
''' </summary>
Module lrs_VB
    Public Function LRS(ByVal StringIndex As Long, Optional ByVal sString1 As String = Nothing, Optional ByVal sString2 As String = Nothing, Optional ByVal sString3 As String = Nothing) As String
        LRS = CStr(StringIndex) & " languagestring is missing."
    End Function
End Module
