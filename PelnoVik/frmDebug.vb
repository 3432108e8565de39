' Collects diagnostic details about the installation into the shared sInfoString buffer and shows
' them in txtInfoString. Each of the three report buttons rebuilds the buffer from scratch, so
' only one report is shown at a time. The database button runs a fixed sequence: INI file,
' database file, read-only flag, folder write and delete, CLR version, connection, then a version
' read. Each step adds a line to the buffer, and a failed check shows Picture1 as a warning
' marker. Load only applies styling and captions.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Friend Class frmDebug
	Inherits System.Windows.Forms.Form
	Private Structure RGB_WINVER
		Public PlatformID As Integer
		Public VersionName As String
		Public VersionNo As String
		Public ServicePack As String
		Public BuildNo As String
	End Structure

    Private Const VER_PLATFORM_WIN32s As Short = 0
    Private Const VER_PLATFORM_WIN32_WINDOWS As Short = 1
    Private Const VER_PLATFORM_WIN32_NT As Short = 2
	
	''' <summary>
	''' Report text shared by the button handlers. Each handler overwrites it first and then
	''' appends, so output from different buttons never mixes.
	''' </summary>
	Private sInfoString As String
	
	
	Private Sub cmdDatabase_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDatabase.Click
		Dim sVersion As String
		Dim oDB As valdeNia.DAL = Nothing
		Dim sSQL As String = ""
		Dim oFs As Scripting.FileSystemObject
		Dim oTs As Scripting.TextStream
		Dim sCLRVersion As String
		
        Picture1.Visible = False

        ' Each check has its own handler that shows a message, may append a note and uses Resume
        ' Next, so one failing check never stops the later ones; a failed database open skips only
        ' the read test.
        On Error GoTo L0
		' When RunTime() is True, the INI file is looked for beside the running executable;
		' otherwise a fixed project path is checked. Dir returns a name only when the file exists,
		' so a length above zero means it was found.
		If RunTime() Then
			'Check if an INI-file is used
            If VB.Len(VB.Dir(My.Application.Info.DirectoryPath & "\PelnoVik.ini", Microsoft.VisualBasic.FileAttribute.Normal)) > 0 Then
                sInfoString = "PelnoVik INI-file: " & My.Application.Info.DirectoryPath & "\PelnoVik.ini" & vbCrLf
			Else
				sInfoString = "No INI-file in use" & vbCrLf
			End If
		Else
            If VB.Len(VB.Dir("c:\projects\PelnoVik\PelnoVik.ini", Microsoft.VisualBasic.FileAttribute.Normal)) > 0 Then
                sInfoString = "PelnoVik INI-file: c:\projects\PelnoVik\Profiles\PelnoVik.ini" & vbCrLf
			Else
				sInfoString = "No INI-file in use" & vbCrLf
			End If
		End If
		On Error GoTo 0
		
        On Error GoTo L1
        ' BB_DatabasePath is called with True as its third argument for every file-system test and
        ' with False for every path written into the report.
        If VB.Len(VB.Dir(BB_DatabasePath(False, True, True), Microsoft.VisualBasic.FileAttribute.Normal)) = 0 Then
            sInfoString = sInfoString & "NB! Can not find PelnoVik's database " & BB_DatabasePath(False, True, False) & vbCrLf
            Picture1.Visible = True
        Else
            sInfoString = sInfoString & "PelnoVik database: " & BB_DatabasePath(False, True, False) & vbCrLf
        End If
        On Error GoTo 0

        On Error GoTo L2
        ' GetAttr returns a bitmask, and And vbReadOnly isolates the read-only flag; any nonzero
        ' result means the flag is set.
        If (GetAttr(BB_DatabasePath(False, True, True)) And vbReadOnly) > 0 Then
            sInfoString = sInfoString & vbCrLf & "NB! PelnoVik database is READONLY. " & vbCrLf
            sInfoString = sInfoString & "This will prevent Pelnovik from opening the database correctly." & vbCrLf & vbCrLf
            Picture1.Visible = True
        End If
        On Error GoTo 0

        'Testing read/write access
        On Error GoTo L3

        ' Test write
        oFs = New Scripting.FileSystemObject
        ' The folder is the tested database path up to its last backslash, e.g.
        ' "C:\Data\PelnoVik.mdb" gives "C:\Data". A path with no backslash makes the length -1,
        ' which raises and lands in L3.
        Dim sPath As String = VB.Left(BB_DatabasePath(False, True, True), InStrRev(BB_DatabasePath(False, True, True), "\") - 1)
        ' ForAppending with create set to True creates the file when it is missing and reuses one
        ' left by an earlier run, so either way the write itself is what is tested. TristateFalse
        ' writes it as ASCII.
        oTs = oFs.OpenTextFile(sPath & "\xzcvTestfile.txt", _
            Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)
        oTs.Write("Hello PelnoVik!")
        ' Close the file
        If oTs Is Nothing = False Then
            oTs.Close()
            oTs = Nothing
        End If
        If oFs Is Nothing = False Then
            oFs = Nothing
        End If
        On Error GoTo 0

        On Error GoTo L4
        ' Test delete
        If VB.Len(VB.Dir(sPath & "\xzcvTestfile.txt", Microsoft.VisualBasic.FileAttribute.Normal)) > 0 Then
            Kill(sPath & "\xzcvTestfile.txt")
        End If

        On Error GoTo L5
        'Check .NET framework
        sCLRVersion = Environment.Version.ToString()
        sInfoString = sInfoString & "CLR version: " & sCLRVersion & vbCrLf
        On Error GoTo 0

        On Error GoTo L6
        ' Test open database
        oDB = New valdeNia.DAL
        oDB.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
        ' ConnectToDB reports failure by returning False rather than raising. Err.Raise turns that
        ' into an error handled at L6, which shows the DAL's ErrorMessage through Err.Description.
        If Not oDB.ConnectToDB() Then
            Err.Raise(1000, , oDB.ErrorMessage)
        End If
        On Error GoTo 0

        On Error GoTo L7
        ' Test read
        sSQL = "Select VersionNo From Version"
        oDB.SQL = sSQL
        ' Every row is read and sVersion is overwritten each time, so with several rows in Version
        ' the last one read is reported.
        If oDB.Reader_Execute(-1) Then
            Do While oDB.Reader_ReadRecord
                sVersion = oDB.Reader_GetString("VersionNo", True)
            Loop
        Else
            Err.Raise(1000, , oDB.ErrorMessage)
        End If

        sInfoString = sInfoString & "Databaseversjon: " & sVersion & vbCrLf
' L6 resumes here, so a failed connection skips the read test but still displays the report
' gathered so far.
L8:
        On Error GoTo L7
        txtInfoString.Text = sInfoString

		
		' oDB stays Nothing when its creation failed, so Close is only called on an object that
		' exists.
		If Not oDB Is Nothing Then
			oDB.Close()
			oDB = Nothing
		End If
		
		Exit Sub
		

        'MAIN ERROR HANDLER
L0:
        MsgBox("Error when trying to find PelnoVik's INI-file", MsgBoxStyle.Critical, "Debug info")
		Resume Next

L1:
        MsgBox("Error when trying to find PelnoVik's database", MsgBoxStyle.Critical, "Debug info")
		Resume Next

L2:
        MsgBox("Error when trying to check if PelnoVik's database is ReadOnly", MsgBoxStyle.Critical, "Debug info")
        Picture1.Visible = True
        Resume Next

L3:
        Picture1.Visible = True
        ' The current user's name comes from the Username environment variable, so the message
        ' names the account whose folder permissions need checking.
        MsgBox("Error when trying to write to database folder. Please check permissions for user " & VB.Environ("Username"), MsgBoxStyle.Critical, "Debug info")
        sInfoString = sInfoString & vbCrLf & "NB! No permission to write to " & sPath
        Resume Next

L4:
        Picture1.Visible = True
        MsgBox("Error when trying to delete from database folder. Please check permissions!", MsgBoxStyle.Critical, "Debug info")
        sInfoString = sInfoString & vbCrLf & "NB! No permission to delete from " & sPath
        Resume Next

L5:
        Picture1.Visible = True
        MsgBox("Error testing .NET framework!", MsgBoxStyle.Critical, "Debug info")
        Resume Next

L6:
        Picture1.Visible = True
        MsgBox("Error opening database" & vbCrLf & Err.Description, MsgBoxStyle.Critical, "Debug info")
        sInfoString = sInfoString & vbCrLf & "NB! Error opening database " & BB_DatabasePath(False, True, False)
        Resume L8

L7:
        Picture1.Visible = True
        MsgBox("Error finding versionno from database" & vbCrLf & Err.Description, MsgBoxStyle.Critical, "Debug info")
        sInfoString = sInfoString & vbCrLf & "NB! Error finding versionno from database " & BB_DatabasePath(False, True, False)
        Resume Next

    End Sub
	''' <summary>
	''' Lists the file version summaries of the executable and two DLLs in the application folder.
	''' GetVersionInfo throws when a file is missing; L0 then shows one message and Resume Next
	''' carries on with the next file.
	''' </summary>
	Private Sub cmdDLL_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDLL.Click
		
        On Error GoTo L0
        Picture1.Visible = False
		sInfoString = ""
        sInfoString = sInfoString & FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\PelnoVik.exe").ToString & vbCrLf

		'UPGRADE_WARNING: App property App.Path has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
        sInfoString = sInfoString & FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\valdeNia.dll").ToString & vbCrLf
        sInfoString = sInfoString & FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\babelSetup.dll").ToString & vbCrLf
		txtInfoString.Text = sInfoString
		Exit Sub
		
L0:
		MsgBox("Error retreving versioninfo for DLL's", MsgBoxStyle.Critical, "Debug info")
		Resume Next
		
	End Sub
	''' <summary>
	''' Hide keeps the form instance, so its last report is still there the next time the form is
	''' shown.
	''' </summary>
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		Me.Hide()
	End Sub
	
	''' <summary>
	''' Builds an OS and CLR summary from My.Computer.Info and Environment.OSVersion. If any line
	''' fails, L0 shows one message and Resume Next moves on to the next line, so the rest of the
	''' report is still produced.
	''' </summary>
	Private Sub cmdSystemInfo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSystemInfo.Click

        On Error GoTo L0
        Picture1.Visible = False
		sInfoString = ""
        sInfoString = sInfoString & "Windows version: " & My.Computer.Info.OSFullName & vbCrLf

        sInfoString = sInfoString & "Windows version number: " & My.Computer.Info.OSVersion & vbCrLf

        sInfoString = sInfoString & "Windows build: " & Environment.OSVersion.Version.Build.ToString & vbCrLf

        sInfoString = sInfoString & "Windows servicepack " & Environment.OSVersion.ServicePack & vbCrLf

        sInfoString = sInfoString & "Windows platform ID " & My.Computer.Info.OSPlatform & vbCrLf

        sInfoString = sInfoString & "CLR version: " & Environment.Version.ToString & vbCrLf
        On Error GoTo 0
		
		txtInfoString.Text = sInfoString
		Exit Sub
		
L0:
		MsgBox("Error retreving system information", MsgBoxStyle.Critical, "Debug info")
		Resume Next
		
	End Sub
	
	''' <summary>
	''' Styling and caption setup run once, before any button can be pressed.
	''' </summary>
	Private Sub frmDebug_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		FormvbStyle(Me, "dollar.jpg", 0, 110)
		FormLRSCaptions(Me)
		
	End Sub
End Class
