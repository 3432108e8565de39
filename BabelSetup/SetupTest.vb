' Declares two COM-visible classes, each holding a Name string, with constructors that call an
' empty initializer. SetupTestNoCom.Starttest creates a frmSequence and sets its localized
' caption.
Option Strict Off
Option Explicit On


Imports VB = Microsoft.VisualBasic
Imports System
Imports System.IO.Directory
Imports System.IO.DirectoryInfo
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports valdeNia
Imports System.Security.Cryptography

<ComClass()> _
Public Class SetupTest
    Private sName As String

    Public Sub Class_Initialize_Renamed()

    End Sub

    Public Sub New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' The function value is never assigned, so a call returns False.
    ''' </summary>
    Public Function Start() As Boolean

    End Function

    Public Property Name() As String
        Get
            Name = sName
        End Get
        Set(ByVal Value As String)
            sName = Value
        End Set
    End Property
End Class

<ComClass()> _
Public Class SetupTestNoCom
    Private sName As String
    ''' <summary>
    ''' The field is Shared, so all instances use one form, and each Starttest call replaces it with
    ''' a new one.
    ''' </summary>
    Private Shared frmSequence As frmSequence

    Public Sub Class_Initialize_Renamed()

    End Sub

    Public Sub New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' The function value is never assigned, so Starttest returns False after setting up the form.
    ''' </summary>
    Public Function Starttest() As Boolean
        frmSequence = New frmSequence
        frmSequence.Text = LRS(60105)

    End Function

    Public Property Name() As String
        Get
            Name = sName
        End Get
        Set(ByVal Value As String)
            sName = Value
        End Set
    End Property

End Class
