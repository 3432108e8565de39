' Checks and prepares file-system paths before the program reads or writes files. CheckFolder
' tests the parent folder of a path and can create missing folders, first through MakeFolder and
' then through its own step-by-step walk. It can also pass the full path to CheckFile, which tests
' whether the file exists, is read-only or is locked. Each check returns a numeric code and,
' depending on ErrorMessageType, stays silent, shows a MsgBox or raises an error in the 30000
' range with text from LRSCommon. DeleteFilename removes a file unless it is read-only, and
' RunTime reports whether a marker file was present.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO

Partial Module vb_Utils
    ''' <summary>
    ''' Returns True unless C:\vb_Debug.lsk existed at the first call. The answer is cached in
    ''' Static variables, so creating or deleting the marker later changes nothing until the process
    ''' restarts.
    ''' </summary>
    Public Function RunTime() As Boolean
        ' Used to check if the program is in runtime or on dev machine
        Static nRuntime As Boolean
        Static bFirstTime As Boolean
        ' bFirstTime starts False and is set after the first check, so only the first call touches
        ' the disk.
        If Not bFirstTime Then
            nRuntime = True
            If File.Exists("C:\vb_Debug.lsk") Then
                nRuntime = False
            End If
            bFirstTime = True
        End If
        RunTime = nRuntime
    End Function
    ''' <summary>
    ''' Works on the parent of sPath, which is the text before the last backslash. For "C:\a\b" the
    ''' folder "b" itself is never checked, only "C:\a". Codes: 0 parent exists and is writable, 1
    ''' parent created, 11 parent read-only, 13 parent missing and not created, 14 ancestor
    ''' read-only, 17 drive missing, 90 empty path, 91 no backslash or parent unreachable, 99
    ''' unexpected error. bCreateFolder is ByRef and is overwritten with the decision taken.
    ''' </summary>
    Public Function CheckFolder(ByRef sPath As String, ByRef iErrorMessageType As ErrorMessageType, Optional ByRef bCreateFolder As Boolean = True, Optional ByRef sMessageHeader As String = "", Optional ByRef bCheckFileAlso As Boolean = False, Optional ByRef bSilent As Boolean = False) As Short
        ' Util to check if path exists;
        ' Path can be: directory or filename

        Dim oFs As Scripting.FileSystemObject = New Scripting.FileSystemObjectClass
        Dim oFolder As Scripting.Folder
        Dim oDrive As Scripting.Drive
        Dim oDirInfo As System.IO.DirectoryInfo
        Dim sParentFoldername As String
        Dim nPos As Short, sStartPath As String, sPrevPath As String, bContinueLoop As Boolean
        Dim nAnswer As Short
        Dim nRetValue As Short = 0

        ' With this handler active, every Err.Raise below jumps to CheckFolder_Error rather than
        ' returning. In Use_ERR_Raise mode the assignment to nRetValue that follows a raise is
        ' therefore skipped.
        On Error GoTo CheckFolder_Error

        If sPath <> "" Then

            ' A path without any backslash, such as "data.txt", has no parent folder to test and
            ' yields 91.
            If InStr(1, sPath, "\", CompareMethod.Text) = 0 Then
                Select Case iErrorMessageType

                    Case ErrorMessageType.Dont_Show
                    Case ErrorMessageType.Use_ERR_Raise
                        Err.Raise(30011, sMessageHeader, LRSCommon(30011, sPath))
                    Case ErrorMessageType.Use_MsgBox
                        MsgBox(LRSCommon(30011, sPath), MsgBoxStyle.Critical, sMessageHeader)
                End Select
                nRetValue = 91
            Else
                ' For "C:\Work\Out\file.txt" this gives "C:\Work\Out". For "C:\Work\" it gives
                ' "C:\Work".
                sParentFoldername = VB.Left(sPath, InStrRev(sPath, "\") - 1)

                If oFs.FolderExists(sParentFoldername) Then
                    oDirInfo = My.Computer.FileSystem.GetDirectoryInfo(sParentFoldername)
                    ' Only the read-only attribute of the existing parent is inspected; nothing is
                    ' written to the folder to prove access.
                    If (oDirInfo.Attributes And IO.FileAttributes.ReadOnly) = IO.FileAttributes.ReadOnly Then
                        ' Readonly; can not write to this folder;
                        Select Case iErrorMessageType

                            Case ErrorMessageType.Dont_Show
                            Case ErrorMessageType.Use_ERR_Raise
                                Err.Raise(30012, sMessageHeader, LRSCommon(30012, sPath) & vbCrLf & LRSCommon(30013))
                            Case ErrorMessageType.Use_MsgBox
                                MsgBox(LRSCommon(30012, sParentFoldername) & vbCrLf & LRSCommon(30013), MsgBoxStyle.Critical, sMessageHeader)
                        End Select
                        nRetValue = 11
                    Else
                        nRetValue = 0
                    End If

                Else

                    ' Make sure sFolderName exists. If not, create it (if wanted);

                    If bCreateFolder Then
                        ' The decision depends on the message mode. Dont_Show creates without
                        ' asking. Use_ERR_Raise creates silently when bSilent is set and otherwise
                        ' asks with a Yes/No box. Use_MsgBox always asks. Answering No turns
                        ' creation off and leads to code 13.
                        Select Case iErrorMessageType

                            Case ErrorMessageType.Dont_Show
                                bCreateFolder = True
                            Case ErrorMessageType.Use_ERR_Raise
                                If bSilent Then
                                    bCreateFolder = True
                                Else

                                    nAnswer = MsgBox(LRSCommon(30014, sParentFoldername) & vbCrLf & LRSCommon(30015), MsgBoxStyle.YesNo + MsgBoxStyle.Question, sMessageHeader)
                                    If nAnswer = MsgBoxResult.Yes Then
                                        bCreateFolder = True
                                    Else
                                        bCreateFolder = False
                                    End If
                                End If
                            Case ErrorMessageType.Use_MsgBox
                                nAnswer = MsgBox(LRSCommon(30014, sParentFoldername) & vbCrLf & LRSCommon(30015), MsgBoxStyle.YesNo + MsgBoxStyle.Question, sMessageHeader)
                                If nAnswer = MsgBoxResult.Yes Then
                                    bCreateFolder = True
                                Else
                                    bCreateFolder = False
                                End If
                        End Select
                    Else
                        ' When the caller disallowed creation, the missing folder is reported and
                        ' 13 is returned. In Use_ERR_Raise mode the caller receives error 30014
                        ' instead.
                        Select Case iErrorMessageType

                            Case ErrorMessageType.Dont_Show
                            Case ErrorMessageType.Use_ERR_Raise
                                Err.Raise(30014, sMessageHeader, LRSCommon(30014, sParentFoldername) & vbCrLf & LRSCommon(30016))
                            Case ErrorMessageType.Use_MsgBox
                                MsgBox(LRSCommon(30014, sParentFoldername) & vbCrLf & LRSCommon(30016), MsgBoxStyle.Information, sMessageHeader)
                        End Select
                        bCreateFolder = False
                    End If

                    If bCreateFolder Then
                        ' check if we can create this folder (path);
                        ' run through folder by folder;
                        ' create all folders in path;

                        If Not (MakeFolder(sParentFoldername)) Then

                            nPos = 1
                            ' The first backslash ends the drive part, e.g. "C:" from
                            ' "C:\Work\Out\file.txt". A drive that FileSystemObject does not know
                            ' gives 17.
                            nPos = InStr(CInt(nPos), sPath, "\", CompareMethod.Text)
                            sStartPath = VB.Left(sPath, nPos - 1)
                            If Not oFs.DriveExists(sStartPath) Then

                                Select Case iErrorMessageType
                                    Case ErrorMessageType.Dont_Show
                                    Case ErrorMessageType.Use_ERR_Raise
                                        Err.Raise(30011, sMessageHeader, LRSCommon(30011, sParentFoldername) & vbCrLf & LRSCommon(30017, sStartPath))
                                    Case ErrorMessageType.Use_MsgBox
                                        MsgBox(LRSCommon(30011, sParentFoldername) & vbCrLf & LRSCommon(30017, sStartPath), MsgBoxStyle.Critical, sMessageHeader)
                                End Select
                                nRetValue = 17
                            Else
                                bContinueLoop = True
                                ' Each pass takes the next prefix of the path, creates it if it is
                                ' absent, and stops with 1 once the prefix equals the parent
                                ' folder. Trace for "C:\Work\Out\file.txt": nPos 3, then prefix
                                ' "C:\Work" (nPos 8), then "C:\Work\Out" (nPos 12), which matches
                                ' the parent.
                                Do While bContinueLoop
                                    bContinueLoop = False
                                    ' The search starts two characters past the previous
                                    ' backslash. A doubled backslash directly after it is
                                    ' therefore not taken as a separator.
                                    nPos = InStr(CInt(nPos + 2), sPath, "\", CompareMethod.Text)
                                    sPrevPath = sStartPath

                                    ' Running out of backslashes before the parent folder is
                                    ' reached ends the walk with 91.
                                    If nPos = 0 Then
                                        sStartPath = sPath
                                        Select Case iErrorMessageType

                                            Case ErrorMessageType.Dont_Show
                                            Case ErrorMessageType.Use_ERR_Raise
                                                Err.Raise(30011, sMessageHeader, LRSCommon(30011, sPath))
                                            Case ErrorMessageType.Use_MsgBox
                                                MsgBox(LRSCommon(30011, sPath), MsgBoxStyle.Information, sMessageHeader)
                                        End Select
                                        nRetValue = 91
                                        Exit Do
                                    Else
                                        sStartPath = VB.Left(sPath, nPos - 1)
                                        If Not oFs.FolderExists(sStartPath) Then
                                            ' Before a missing level is created, the folder one
                                            ' level up is checked. If it carries the read-only
                                            ' attribute, the walk stops with 14 and names that
                                            ' folder.
                                            oFolder = oFs.GetFolder(sPrevPath)
                                            If (oFolder.Attributes And vbReadOnly) Then
                                                bContinueLoop = False

                                                Select Case iErrorMessageType

                                                    Case ErrorMessageType.Dont_Show
                                                    Case ErrorMessageType.Use_ERR_Raise
                                                        Err.Raise(30011, sMessageHeader, LRSCommon(30011, sParentFoldername) & vbCrLf & LRSCommon(30012, sPrevPath))
                                                    Case ErrorMessageType.Use_MsgBox
                                                        MsgBox(LRSCommon(30011, sParentFoldername) & vbCrLf & LRSCommon(30012, sPrevPath), MsgBoxStyle.Information, sMessageHeader)
                                                End Select
                                                nRetValue = 14
                                            Else
                                                oFs.CreateFolder((sStartPath))
                                                bContinueLoop = True
                                            End If
                                        Else
                                            bContinueLoop = True
                                        End If

                                        ' Option Compare Text makes this comparison
                                        ' case-insensitive, so "c:\work\out" matches
                                        ' "C:\Work\Out".
                                        If bContinueLoop And sStartPath = sParentFoldername Then
                                            nRetValue = 1
                                            bContinueLoop = False
                                        End If
                                    End If
                                Loop

                            End If

                        Else
                            ' Folder is created
                            nRetValue = 1
                        End If

                    Else ' Don' create folder
                        nRetValue = 13
                    End If

                End If

                oFs = Nothing
                oFolder = Nothing
                oDrive = Nothing
            End If

        Else
            Select Case iErrorMessageType
                Case ErrorMessageType.Dont_Show
                Case ErrorMessageType.Use_ERR_Raise
                    Err.Raise(30011, sMessageHeader, LRSCommon(30011, sPath))
                Case ErrorMessageType.Use_MsgBox
                    MsgBox(LRSCommon(30011, sPath), MsgBoxStyle.Information, sMessageHeader)
            End Select
            nRetValue = 90
        End If
        ' Only the success codes 0 and 1 go on to CheckFile. Its code (0, 5, 51, 52, 92 or 99)
        ' then replaces the folder code, so 0 here means the file does not exist.
        If bCheckFileAlso And nRetValue < 10 Then
            nRetValue = CheckFile(sPath, iErrorMessageType, sMessageHeader)
        End If
        CheckFolder = nRetValue

        If Not oFolder Is Nothing Then
            oFolder = Nothing
        End If
        If Not oDrive Is Nothing Then
            oDrive = Nothing
        End If
        If Not oFs Is Nothing Then
            oFs = Nothing
        End If

        On Error GoTo 0

        Exit Function

' Errors numbered 30001–30199 are raised again with their own text and with sMessageHeader as
' source. Any other runtime error becomes 30023. A raise inside the handler goes straight to the
' caller, while the other modes fall through and return a code.
CheckFolder_Error:

        If Not oFolder Is Nothing Then
            oFolder = Nothing
        End If
        If Not oDrive Is Nothing Then
            oDrive = Nothing
        End If
        If Not oFs Is Nothing Then
            oFs = Nothing
        End If
        Select Case iErrorMessageType

            Case ErrorMessageType.Dont_Show
            Case ErrorMessageType.Use_ERR_Raise
                If Err.Number > 30000 And Err.Number < 30200 Then
                    Err.Raise(Err.Number, sMessageHeader, Err.Description)
                Else
                    Err.Raise(30023, sMessageHeader, LRSCommon(30023, sPath))
                End If

            Case ErrorMessageType.Use_MsgBox
                If Err.Number > 30000 And Err.Number < 30200 Then
                    MsgBox(Err.Description, MsgBoxStyle.Information, sMessageHeader)
                Else
                    MsgBox(LRSCommon(30023, sPath), MsgBoxStyle.Information, sMessageHeader)
                End If
                Err.Clear()
        End Select

        ' A code set before the failure is kept, e.g. 13 stays 13. Only a code still at zero
        ' becomes 99.
        If nRetValue = 0 Then nRetValue = 99

        CheckFolder = nRetValue

    End Function
    ''' <summary>
    ''' sPath is ByRef and is trimmed in place, so the caller's variable loses its surrounding
    ''' spaces. Read-only is tested before locking, so a read-only file that is also open elsewhere
    ''' reports 51.
    ''' </summary>
    Public Function CheckFile(ByRef sPath As String, ByRef iErrorMessageType As ErrorMessageType, Optional ByRef sMessageHeader As String = "") As Short
        ' Utils to check if filename exists, is readonly or locked;
        'Return Values:
        ' 0 = File doesn't exist
        ' 5 = File exists and OK
        '51 = File exists and is readonly
        '52 = File locked by other user
        '92 = No path sent in
        '99 = Error


        Dim oFs As Scripting.FileSystemObject = New Scripting.FileSystemObjectClass
        Dim oFile As Scripting.File
        Dim sFileName As String
        Dim nFreeFile As Short
        Dim bLocked As Boolean
        Dim nRetValue As Short = 0

        ' As in CheckFolder, the Err.Raise calls below land in CheckFile_Error, which passes codes
        ' 30001–30199 on to the caller.
        On Error GoTo CheckFile_Error

        sPath = Trim(sPath)
        ' Right takes one character more than the position of the last backslash, and at least
        ' one. Any non-empty trimmed path therefore yields some text, and reaching code 92 depends
        ' on what EmptyString returns for that text.
        sFileName = Microsoft.VisualBasic.Right(sPath, InStrRev(sPath, "\") + 1)
        If Not EmptyString(sFileName) Then

            If oFs.FileExists(sPath) Then

                oFile = oFs.GetFile(sPath)
                If oFile.Attributes And vbReadOnly Then
                    ' 51 = File exists and is readonly

                    Select Case iErrorMessageType

                        Case ErrorMessageType.Dont_Show
                        Case ErrorMessageType.Use_ERR_Raise
                            Err.Raise(30020, sMessageHeader, LRSCommon(30020, sPath))
                        Case ErrorMessageType.Use_MsgBox
                            MsgBox(LRSCommon(30020, sPath), MsgBoxStyle.Information, sMessageHeader)

                    End Select
                    nRetValue = 51
                Else
                    ' Check if locked
                    bLocked = False
                    ' FreeFile supplies an unused file number for the probe open below.
                    nFreeFile = FreeFile()

                    ' The probe opens the file for binary read while denying all sharing, so
                    ' FileOpen fails if another process holds the file. Lock then tries a
                    ' whole-file lock. Either failure counts as locked, and Resume Next catches
                    ' both inline instead of the handler.
                    If Dir(sPath) <> "" Then
                        On Error Resume Next
                        FileOpen(nFreeFile, sPath, OpenMode.Binary, OpenAccess.Read, OpenShare.LockReadWrite)
                        If Err.Number <> 0 Then
                            bLocked = True
                            Err.Clear()
                        Else
                            Lock(nFreeFile)
                            If Err.Number <> 0 Then
                                bLocked = True
                                Err.Clear()
                            Else
                                ' The lock is released and the file closed straight away, so the
                                ' probe leaves no open handle behind.
                                Unlock(nFreeFile)
                            End If
                            FileClose(nFreeFile)
                        End If

                    End If

                    If bLocked Then

                        ' The handler is restored before the raise, so error 30021 travels through
                        ' CheckFile_Error to the caller.
                        On Error GoTo CheckFile_Error

                        Select Case iErrorMessageType

                            Case ErrorMessageType.Dont_Show
                            Case ErrorMessageType.Use_ERR_Raise
                                Err.Raise(30021, sMessageHeader, LRSCommon(30021, sPath))
                            Case ErrorMessageType.Use_MsgBox
                                MsgBox(LRSCommon(30021, sPath), MsgBoxStyle.Information, sMessageHeader)
                        End Select
                        nRetValue = 52
                    Else
                        ' 5 = File exists and OK
                        nRetValue = 5
                    End If

                End If

            Else
                ' 0 = File doesn't exist
                nRetValue = 0
            End If

        Else
            Select Case iErrorMessageType
                Case ErrorMessageType.Dont_Show
                Case ErrorMessageType.Use_ERR_Raise
                    Err.Raise(30022, sMessageHeader, LRSCommon(30022, sPath))
                Case ErrorMessageType.Use_MsgBox
                    MsgBox(LRSCommon(30022, sPath), MsgBoxStyle.Critical, sMessageHeader)
            End Select
            nRetValue = 92
        End If

        If Not oFile Is Nothing Then
            oFile = Nothing
        End If
        If Not oFs Is Nothing Then
            oFs = Nothing
        End If
        CheckFile = nRetValue

        On Error GoTo 0

        Exit Function

' Routes errors the same way as CheckFolder_Error: codes 30001–30199 keep their text, anything
' else becomes 30023, and a still-zero code is returned as 99.
CheckFile_Error:

        If Not oFile Is Nothing Then
            oFile = Nothing
        End If
        If Not oFs Is Nothing Then
            oFs = Nothing
        End If

        Select Case iErrorMessageType

            Case ErrorMessageType.Dont_Show
            Case ErrorMessageType.Use_ERR_Raise
                If Err.Number > 30000 And Err.Number < 30200 Then
                    Err.Raise(Err.Number, sMessageHeader, Err.Description)
                Else
                    Err.Raise(30023, sMessageHeader, LRSCommon(30023, sPath))
                End If

            Case ErrorMessageType.Use_MsgBox
                If Err.Number > 30000 And Err.Number < 30200 Then
                    MsgBox(Err.Description, MsgBoxStyle.Information, sMessageHeader)
                Else
                    MsgBox(LRSCommon(30023, sPath), MsgBoxStyle.Critical, sMessageHeader)
                End If
        End Select

        If nRetValue = 0 Then nRetValue = 99

        CheckFile = nRetValue

    End Function
    ''' <summary>
    ''' Performs the same steps and returns the same codes as CheckFile, line for line, with its own
    ''' copy of the error handler. A change made to one is not carried over to the other.
    ''' </summary>
    Public Function OLD_CheckFile(ByRef sPath As String, ByRef iErrorMessageType As ErrorMessageType, Optional ByRef sMessageHeader As String = "") As Short
        ' Utils to check if filename exists, is readonly or locked;
        'Return Values:
        ' 0 = File doesn't exist
        ' 5 = File exists and OK
        '51 = File exists and is readonly
        '52 = File locked by other user
        '92 = No path sent in
        '99 = Error


        Dim oFs As Scripting.FileSystemObject = New Scripting.FileSystemObjectClass
        Dim oFile As Scripting.File
        Dim sFileName As String
        Dim nFreeFile As Short
        Dim bLocked As Boolean
        Dim nRetValue As Short = 0

        On Error GoTo CheckFile_Error

        sPath = Trim(sPath)
        sFileName = Microsoft.VisualBasic.Right(sPath, InStrRev(sPath, "\") + 1)
        If Not EmptyString(sFileName) Then

            If oFs.FileExists(sPath) Then

                oFile = oFs.GetFile(sPath)
                If oFile.Attributes And vbReadOnly Then
                    ' 51 = File exists and is readonly

                    Select Case iErrorMessageType

                        Case ErrorMessageType.Dont_Show
                        Case ErrorMessageType.Use_ERR_Raise
                            Err.Raise(30020, sMessageHeader, LRSCommon(30020, sPath))
                        Case ErrorMessageType.Use_MsgBox
                            MsgBox(LRSCommon(30020, sPath), MsgBoxStyle.Information, sMessageHeader)
                    End Select
                    nRetValue = 51
                Else
                    ' Check if locked
                    bLocked = False
                    nFreeFile = FreeFile()

                    If Dir(sPath) <> "" Then
                        On Error Resume Next
                        FileOpen(nFreeFile, sPath, OpenMode.Binary, OpenAccess.Read, OpenShare.LockReadWrite)
                        If Err.Number <> 0 Then
                            bLocked = True
                            Err.Clear()
                        Else
                            Lock(nFreeFile)
                            If Err.Number <> 0 Then
                                bLocked = True
                                Err.Clear()
                            Else
                                Unlock(nFreeFile)
                            End If
                            FileClose(nFreeFile)
                        End If

                    End If

                    If bLocked Then

                        On Error GoTo CheckFile_Error

                        Select Case iErrorMessageType

                            Case ErrorMessageType.Dont_Show
                            Case ErrorMessageType.Use_ERR_Raise
                                Err.Raise(30021, sMessageHeader, LRSCommon(30021, sPath))
                            Case ErrorMessageType.Use_MsgBox
                                MsgBox(LRSCommon(30021, sPath), MsgBoxStyle.Information, sMessageHeader)
                        End Select
                        nRetValue = 52
                    Else
                        ' 5 = File exists and OK
                        nRetValue = 5
                    End If

                End If

            Else
                ' 0 = File doesn't exist
                nRetValue = 0
            End If

        Else
            Select Case iErrorMessageType
                Case ErrorMessageType.Dont_Show
                Case ErrorMessageType.Use_ERR_Raise
                    Err.Raise(30022, sMessageHeader, LRSCommon(30022, sPath))
                Case ErrorMessageType.Use_MsgBox
                    MsgBox(LRSCommon(30022, sPath), MsgBoxStyle.Critical, sMessageHeader)
            End Select
            nRetValue = 92
        End If

        If Not oFile Is Nothing Then
            oFile = Nothing
        End If
        If Not oFs Is Nothing Then
            oFs = Nothing
        End If
        OLD_CheckFile = nRetValue

        On Error GoTo 0

        Exit Function

CheckFile_Error:

        If Not oFile Is Nothing Then
            oFile = Nothing
        End If
        If Not oFs Is Nothing Then
            oFs = Nothing
        End If

        Select Case iErrorMessageType

            Case ErrorMessageType.Dont_Show
            Case ErrorMessageType.Use_ERR_Raise
                If Err.Number > 30000 And Err.Number < 30200 Then
                    Err.Raise(Err.Number, sMessageHeader, Err.Description)
                Else
                    Err.Raise(30023, sMessageHeader, LRSCommon(30023, sPath))
                End If

            Case ErrorMessageType.Use_MsgBox
                If Err.Number > 30000 And Err.Number < 30200 Then
                    MsgBox(Err.Description, MsgBoxStyle.Information, sMessageHeader)
                Else
                    MsgBox(LRSCommon(30023, sPath), MsgBoxStyle.Critical, sMessageHeader)
                End If
        End Select

        If nRetValue = 0 Then nRetValue = 99

        OLD_CheckFile = nRetValue

    End Function

    ''' <summary>
    ''' Creates every missing folder along sFolderName from the root down and returns True only if
    ''' the full path exists at the end. Resume Next swallows errors, so a failed CreateFolder shows
    ''' only through Err.Number and ends the walk with False.
    ''' </summary>
    Private Function MakeFolder(ByRef sFolderName As String) As Boolean

        Dim oFs As Scripting.FileSystemObject
        Dim sPath As String = ""
        Dim sMakePath As String = ""
        ' Starting at 4 skips a drive root such as "C:\", so the first prefix taken is the first
        ' folder under it.
        Dim nPos As Integer = 4

        On Error Resume Next

        oFs = New Scripting.FileSystemObjectClass

        sMakePath = sFolderName
        ' Trace for "C:\a\bb": the search from 4 finds the backslash at 5, so "C:\a" is made. nPos
        ' becomes 6, and the next search finds none, so the whole "C:\a\bb" is made. nPos then
        ' becomes 1 and the loop exits.
        Do
            ' check if we can create this folder (path);
            ' run through folder by folder;
            ' create all folders in path;
            If InStr(CInt(nPos), sMakePath, "\", CompareMethod.Text) > 0 Then
                sPath = VB.Left(sMakePath, InStr(CInt(nPos), sMakePath, "\", CompareMethod.Text) - 1)
            Else
                sPath = sMakePath
            End If

            If Not oFs.FolderExists(sPath) Then
                oFs.CreateFolder((sPath))
                If Err.Number > 0 Then
                    'We couldn't create this folder so get out;
                    MakeFolder = False
                    Exit Function
                End If
            End If
            nPos = InStr(CInt(nPos), sMakePath, "\", CompareMethod.Text) + 1
            ' nPos <= 1 means no backslash is left. nPos > Len means the last backslash ends the
            ' string, so a trailing backslash adds no empty segment.
            If nPos <= 1 Or nPos > Len(sMakePath) Then Exit Do

        Loop

        ' Success is judged by the final folder existing, not by the loop, so a folder that
        ' already existed also returns True.
        If oFs.FolderExists(sFolderName) Then
            MakeFolder = True
        Else
            MakeFolder = False
        End If
        If Not oFs Is Nothing Then
            oFs = Nothing
        End If

    End Function
    ''' <summary>
    ''' Codes: 0 deleted, 1 file not found, 11 read-only and left in place, 90 empty name, 99 any
    ''' runtime error. Messages use LRS rather than LRSCommon and appear only when bShowErrorMessage
    ''' is set. Nothing is raised to the caller.
    ''' </summary>
    Public Function DeleteFilename(ByRef sFilename As String, Optional ByRef bShowErrorMessage As Boolean = False, Optional ByRef sMessageHeader As String = "") As Short
        'Function deletes a file

        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.File
        Dim nRetValue As Short

        On Error GoTo ERR_DeleteFilename

        oFs = New Scripting.FileSystemObjectClass

        If Len(sFilename) <> 0 Then
            If oFs.FileExists(sFilename) Then

                oFile = oFs.GetFile(sFilename)
                ' Read-only files are never removed, and their attribute is not cleared.
                If oFile.Attributes And vbReadOnly Then
                    If bShowErrorMessage Then
                        MsgBox(LRS(30008, sFilename) & vbCrLf & LRS(15001), MsgBoxStyle.Information, sMessageHeader)
                    End If
                    nRetValue = 11
                Else
                    Kill(sFilename)
                    nRetValue = 0
                End If
            Else
                nRetValue = 1
            End If
        Else
            nRetValue = 90
        End If

        If Not oFile Is Nothing Then
            oFile = Nothing
        End If
        If Not oFs Is Nothing Then
            oFs = Nothing
        End If
        DeleteFilename = nRetValue

        Exit Function

' Any runtime error above, including a failed Kill, ends here and returns 99 whatever code was set
' before.
ERR_DeleteFilename:
        If bShowErrorMessage Then
            MsgBox(LRS(30009, sFilename) & vbCrLf & LRS(15001), MsgBoxStyle.Information, sMessageHeader)
        End If
        If Not oFile Is Nothing Then
            oFile = Nothing
        End If
        If Not oFs Is Nothing Then
            oFs = Nothing
        End If
        DeleteFilename = 99

    End Function
End Module
