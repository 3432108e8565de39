' Holds one imported line of text with a numeric index and a short qualifier, where the qualifier
' starts at 1 rather than 0 on every new instance.
Option Strict Off
Option Explicit On
<System.Runtime.InteropServices.ProgId("ImportedLine_NET.ImportedLine")> Public Class ImportedLine

    '03.11.2020 - Implement Default qualifier to avoid not initialized value

    Private nIndex As Double
    Private iQualifier As Short
    Private sText As String

    Public Property Index() As Double
        Get
            Index = nIndex
        End Get
        Set(ByVal Value As Double)

            nIndex = Value

        End Set
    End Property

    Public Property Text() As String
        Get
            Text = sText
        End Get
        Set(ByVal Value As String)

            sText = Value

        End Set
    End Property

    Public Property Qualifier() As Short
        Get
            Qualifier = iQualifier
        End Get
        Set(ByVal Value As Short)

            iQualifier = Value

        End Set
    End Property

    Private Sub Class_Initialize_Renamed()
        ' Called from New, so each new line has qualifier 1 until a caller sets another value.
        iQualifier = 1
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

End Class
