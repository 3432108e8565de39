' Exposes the setup entry points to COM callers. Callers set a filesetup ID and a profile object
' on the class, then call Setup or Start_ZenmeTro_TBIW_SendProfile, each of which passes both
' stored values to a module routine and returns its result.
Option Strict Off
Option Explicit On


Imports VB = Microsoft.VisualBasic
Imports System.IO.Directory
Imports System.IO.DirectoryInfo

<System.Runtime.InteropServices.ProgId("vbBabelSetup_NET.vbBabelSetup")> _
Public Class vbBabelSetup
    ''' <summary>
    ''' Starts at -1 in the initializer and stays -1 until Filesetup_ID is assigned.
    ''' </summary>
    Private iFileSetup_ID As Short
    Private oProfile As valdeNia.Profile

    Public WriteOnly Property Filesetup_ID() As Short
        Set(ByVal Value As Short)
            iFileSetup_ID = Value
        End Set
    End Property
    Public Property Profile() As Object
        Get
            Profile = oProfile
        End Get
        Set(ByVal Value As Object)
            ' Both branches make the same assignment, so any value is stored as the profile.
            If IsReference(Value) And Not TypeOf Value Is String Then
                oProfile = Value
            Else
                oProfile = Value
            End If
        End Set
    End Property

    Public Sub Class_Initialize_Renamed()
        ' A setup call made before Filesetup_ID is assigned passes -1.
        iFileSetup_ID = -1
        MonoDialogs.Watch()
        If vb_Utils.RunTime() Then
        Else
        End If


    End Sub

    Public Sub New()
        Class_Initialize_Renamed()
    End Sub

    Public Function Setup() As Boolean
        ' Profile and Filesetup_ID should be set before this call, because their stored values are
        ' passed on as they are.
        Setup = Main_Renamed(oProfile, iFileSetup_ID)
    End Function
    Public Function Start_ZenmeTro_TBIW_SendProfile() As Boolean
        Start_ZenmeTro_TBIW_SendProfile = ZenmeTro_TBIW_SendProfile(oProfile, iFileSetup_ID)
    End Function

End Class
