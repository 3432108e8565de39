' Holds shared break-mode and voucher-number codes, Win32 declarations for process and shell
' control, and lookups for the database and license locations. BB_DatabasePath picks an SQL Server
' connection string or the BabelBase environment value. BB_LicensePath reads BabelLicense. Both
' show a message box on any exception and then return an empty string.
Partial Module bb_utils
	Public Const NOBREAK As Short = 0
	Public Const BREAK_ON_ACCOUNT As Short = 1
	Public Const BREAK_ON_BATCH As Short = 2
	Public Const BREAK_ON_PAYMENT As Short = 3
	Public Const BREAK_ON_ACCOUNTONLY As Short = 4
	Public Const DontAddVoucherNo As Short = 0
	Public Const AddVoucherNoFromERP As Short = 1
	Public Const AddVoucherNoFromBB As Short = 2

	' Shell
	' =====

	Public Declare Function ExitProcess Lib "kernel32" (ByVal exitCode As Integer) As Integer
	Public Declare Sub CoUninitialize Lib "ole32" ()

	Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
	Public Const SW_SHOW As Short = 5

	Private Const PROCESS_QUERY_INFORMATION As Integer = 1024
	Private Const STATUS_PENDING As Integer = &H103

	Private Declare Function OpenProcess Lib "kernel32" (ByVal dwDesiredAccess As Integer, ByVal bInheritHandle As Integer, ByVal dwProcessId As Integer) As Integer
	Private Declare Function GetExitCodeProcess Lib "kernel32" (ByVal hProcess As Integer, ByRef lpExitCode As Integer) As Integer
	Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Integer) As Integer

	Function BB_DatabasePath(Optional ByVal bDEBUG As Boolean = False, Optional ByVal bTestLicense As Boolean = True, Optional ByVal bDecryptPassword As Boolean = True) As String
		Dim sTmp As String
		' Preset so that a failed lookup returns an empty string instead of Nothing.
		sTmp = ""
		Try

			' bDecryptPassword only takes effect on the SQL Server branch.
			If BB_UseSQLServer() Then
				sTmp = FindBBConnectionString(bDecryptPassword)
			Else
				sTmp = vb_Utils.GetEnvironment("BabelBase")
			End If

		Catch ex As Exception
			' Execution continues after the message, so callers get the preset empty string.
			MsgBox("Error in BB_DatabasePath - Please restart PelnoVik")
		End Try

		Return sTmp

	End Function
	Function BB_LicensePath() As String
		Dim sTmp As String
		sTmp = ""

		Try
			' Any failure leaves the preset empty string as the result.
			sTmp = vb_Utils.GetEnvironment("BabelLicense")
		Catch ex As Exception
			MsgBox("Error in BB_LicensePath - Please restart PelnoVik")
		End Try

		Return sTmp

	End Function

End Module
