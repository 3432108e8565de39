' Resolves connection strings for the main database and the license store, and declares Windows
' API imports and shared constants. The database path comes from the "BabelBase" environment
' setting, or from an SQL Server lookup when BB_UseSQLServer is true. The license path always
' comes from the "BabelLicense" setting.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports Microsoft.Identity.Client

Public Partial Module bb_utils
    ''' <summary>
    ''' ExitProcess ends the whole process at once with the given exit code.
    ''' </summary>
    Public Declare Function ExitProcess Lib "kernel32" (ByVal exitCode As Integer) As Integer
    Public Declare Sub CoUninitialize Lib "ole32" ()
    Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer

    ''' <summary>
    ''' Break-mode codes run 0 to 4, with 0 meaning no break.
    ''' </summary>
    Public Const NOBREAK As Short = 0
    Public Const BREAK_ON_ACCOUNT As Short = 1
    Public Const BREAK_ON_BATCH As Short = 2
    Public Const BREAK_ON_PAYMENT As Short = 3
    Public Const BREAK_ON_ACCOUNTONLY As Short = 4

    ''' <summary>
    ''' Voucher number source codes run 0 to 2, with 0 adding none.
    ''' </summary>
    Public Const DontAddVoucherNo As Short = 0
    Public Const AddVoucherNoFromERP As Short = 1
    Public Const AddVoucherNoFromBB As Short = 2

    Public Const SW_SHOW As Short = 5
    ''' <summary>
    ''' OpenProcess needs the query right before GetExitCodeProcess can be called, which reports 259
    ''' (STATUS_PENDING) while the process still runs.
    ''' </summary>
    Private Const PROCESS_QUERY_INFORMATION As Integer = &H400
    Private Const STATUS_PENDING As Integer = &H103

    Private Declare Function OpenProcess Lib "kernel32" (ByVal dwDesiredAccess As Integer, ByVal bInheritHandle As Integer, ByVal dwProcessId As Integer) As Integer
    Private Declare Function GetExitCodeProcess Lib "kernel32" (ByVal hProcess As Integer, ByRef lpExitCode As Integer) As Integer
    Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Integer) As Integer

    ''' <summary>
    ''' Only bDecryptPassword reaches the lookup, and only on the SQL Server branch.
    ''' </summary>
    Function BB_DatabasePath(Optional ByVal bDEBUG As Boolean = False, Optional ByVal bTestLicense As Boolean = True, Optional ByVal bDecryptPassword As Boolean = True) As String
        Dim sErrDescription As String = ""
        Dim sConnString As String = ""
        Try
            If Not BB_UseSQLServer() Then
                ' If OLE-DB / MSAccess (Jet):
                sConnString = GetEnvironment("BabelBase")
            Else
                ' If MSSQL:
                sConnString = FindBBConnectionString(bDecryptPassword)
            End If

        Catch ex As Exception
            ' On any exception the user is told to restart and the function still returns, usually
            ' with an empty string.
            MsgBox("Error in BB_DatabasePath - Please restart PelnoVik")
        End Try
        Return sConnString
    End Function
    Function BB_LicensePath() As String
        Dim sErrDescription As String = ""
        Dim sConnString As String = ""
        Try
            sConnString = GetEnvironment("BabelLicense")
        Catch ex As Exception
            ' Failure shows a message and returns an empty string.
            MsgBox("Error in BB_LicensePath - Please restart PelnoVik")
        End Try
        Return sConnString
    End Function
End Module
