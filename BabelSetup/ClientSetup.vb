Option Strict Off
Option Explicit On

''' <summary>
''' Client setup: clients, their accounts, profiles, difference accounts, patterns and
''' notifications, stored in the program's database by frmClientSettings as the user goes.
''' </summary>
<System.Runtime.InteropServices.ProgId("ClientSetup_NET.ClientSetup")> Public Class ClientSetup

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
    ''' Shows the client setup; True when it was closed with OK.
    ''' </summary>
    Public Function StartNew() As Boolean
        Dim frm As New frmClientSettings

        StartNew = (frm.ShowDialog() = System.Windows.Forms.DialogResult.OK)
        frm.Dispose()

    End Function

End Class
