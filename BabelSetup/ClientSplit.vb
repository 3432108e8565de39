Option Strict Off
Option Explicit On

''' <summary>
''' Client split: the KID start, length and value that split an OCR or Telepay file per client.
''' </summary>
<System.Runtime.InteropServices.ProgId("ClientSplit_NET.ClientSplit")> Public Class ClientSplit

    Private oProfile As valdeNia.Profile

    Public Sub New()
        MonoDialogs.Watch()
    End Sub

    Public Property Profile() As valdeNia.Profile
        Get
            Profile = oProfile
        End Get
        Set(ByVal Value As valdeNia.Profile)
            oProfile = Value
        End Set
    End Property

    ''' <summary>
    ''' Shows the clients' split values; True when changes were saved into the profile.
    ''' </summary>
    Public Function Start() As Boolean
        Start = ClientOCRsplit.SplitSetup(oProfile)
    End Function

End Class
