' Stand-in for Microsoft.VisualBasic.Compatibility.VB6 (the VB6 compatibility library, not on this
' machine): the members that the parts call, written over the VB run-time and WinForms.
Option Strict Off
Option Explicit On

Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support

        ' VB6 measured forms in twips: 1440 a logical inch, 96 pixels a logical inch here.
        Private Const nTwipsPerInch As Double = 1440.0
        Private Const nPixelsPerInch As Double = 96.0

        Public Function TwipsPerPixelX() As Single
            Return CSng(nTwipsPerInch / nPixelsPerInch)
        End Function

        Public Function TwipsPerPixelY() As Single
            Return CSng(nTwipsPerInch / nPixelsPerInch)
        End Function

        Public Function TwipsToPixelsX(ByVal X As Double) As Double
            Return X / TwipsPerPixelX()
        End Function

        Public Function TwipsToPixelsY(ByVal Y As Double) As Double
            Return Y / TwipsPerPixelY()
        End Function

        Public Function PixelsToTwipsX(ByVal X As Double) As Double
            Return X * TwipsPerPixelX()
        End Function

        Public Function PixelsToTwipsY(ByVal Y As Double) As Double
            Return Y * TwipsPerPixelY()
        End Function

    End Module

End Namespace
