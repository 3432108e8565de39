' Checks folders and files on disk before use and reports each problem in the way the caller picks
' through ErrorMessageType: silently, through Err.Raise, or in a message box. CheckFolder looks at
' the parent folder of a path and, if it is missing, can create the chain of folders through
' MakeFolder, falling back to a walk along the path one level at a time. It can then pass the same
' path on to CheckFile. CheckFile reports whether a file exists, is read-only, or cannot be opened
' with an exclusive lock, and DeleteFilename removes a file unless it is read-only. RunTime
' caches, once per process, whether a marker file exists on C:\.
Option Strict Off
Option Explicit On

Imports System.IO
Partial Module vb_Utils

    ''' <summary>
    ''' Used in CheckFolder as a threshold: only folder results below 10, such as 0 and 1, count as
    ''' good enough to go on and check the file.
    ''' </summary>
    Public Const HELP_CONTEXTMENU = 10
    ''' <summary>
    ''' Reused as the status value 11 for a read-only target in CheckFolder and DeleteFilename.
    ''' </summary>
    Public Const HELP_FINDER = 11

    ''' <summary>
    ''' Cached answer of RunTime; it only means something once bDebugRunTimeSet is True.
    ''' </summary>
    Private bDebugRuntime As Boolean
    ''' <summary>
    ''' Set after the first RunTime call, so the marker file on disk is checked only once per
    ''' process.
    ''' </summary>
    Private bDebugRunTimeSet As Boolean


    ''' <summary>
    ''' Returns True unless C:\vb_Debug.lsk exists. The value is fixed on the first call, so
    ''' creating or removing the marker file later has no effect until the process restarts.
    ''' </summary>
    Public Function RunTime() As Boolean
        If Not bDebugRunTimeSet Then
            ' Start from True and switch to False only when the marker file is found.
            bDebugRuntime = True
            ' Get info from textfile on disk telling if running in debugmode
            '  If so, no callback on error
            ' Check for existence of a file lsk on C:\. If exist - developing environment.
            If File.Exists("C:\vb_Debug.lsk") Then
                bDebugRuntime = False
            End If
            ' Mark the cache as filled so later calls skip the File.Exists check.
            bDebugRunTimeSet = True
        End If

        ' Every call, first or later, returns the cached value.
        RunTime = bDebugRuntime

    End Function


    ' -----------------------------------------------
    ' General Checkup-functions
    ' -----------------------------------------------
    Public Function CheckFolder(ByRef sPath As String, ByRef iErrorMessageType As ErrorMessageType, Optional ByRef bCreateFolder As Boolean = True, Optional ByRef sMessageHeader As String = "", Optional ByRef bCheckFileAlso As Boolean = False, Optional ByRef bSilent As Boolean = False) As Short
        ' Function returns:
        ' 0                 No errors found
        ' 1                 Exists, no errors
        ' 90                Folder does not exists,
        ' 91                Must specify a foldername
        ' 11,14             Readonly, can't create folder
        Dim oFSO As Scripting.FileSystemObject
        ' Holds everything before the last backslash of sPath. The last segment is treated as a
        ' file name, so for "C:\Data\Out\report.txt" the folder checked or created is
        ' "C:\Data\Out", and for "C:\Data\Out" it is only "C:\Data".
        Dim sMaybeExistentFolder As String
        Dim sMaybeExistentPath As String
        ' Status code built up through the branches. 0 means the parent exists and is writable, 1
        ' means it exists after creation, and 90, 91, 11 and 14 are failures. Some branches return
        ' HELP_TCARD_OTHER_CALLER or HELP_SETPOPUP_POS instead.
        Dim lRetValue As Short
        ' Character position of the backslash reached so far while walking sPath from the drive
        ' toward the parent folder.
        Dim iSlashPos As Short
        Dim oFolder As Scripting.Folder
        Dim oDrive As Scripting.Drive
        Dim oDirInfo As System.IO.DirectoryInfo

        ' Every Err.Raise in the body jumps to ErrorCheckFolder. There the error is raised again
        ' for the caller, so with Use_ERR_Raise the call ends by throwing rather than by returning
        ' a code.
        On Error GoTo ErrorCheckFolder

        oFSO = New Scripting.FileSystemObject

        'Set default returnvalue
        lRetValue = 0

        ' An empty path goes straight to status 90 below and is never passed on to CheckFile,
        ' since 90 is not below HELP_CONTEXTMENU.
        If sPath <> "" Then
            ' A path with no backslash has no parent folder to check, so it is refused with 91.
            If InStr(1, sPath, "\") = 0 Then
                ' No slashes in pathname;
                Select Case iErrorMessageType
                    Case ErrorMessageType.Dont_Show
                    Case ErrorMessageType.Use_ERR_Raise
                        ' Raising here jumps to the handler, which raises 30011 again with the
                        ' same description because it lies between 30000 and 30200.
                        Err.Raise(30011, sMessageHeader, LRSCommon(30011, sPath))
                    Case ErrorMessageType.Use_MsgBox
                        MsgBox(LRSCommon(30011, sPath), MsgBoxStyle.Critical, sMessageHeader)
                End Select
                lRetValue = 91
            Else

                ' Get the parentfolder;
                sMaybeExistentFolder = Left(sPath, InStrRev(sPath, "\") - 1)

                ' An existing parent is only checked for the read-only attribute, read through
                ' .NET DirectoryInfo. It is never created or changed.
                If oFSO.FolderExists(sMaybeExistentFolder) Then
                    oDirInfo = My.Computer.FileSystem.GetDirectoryInfo(sMaybeExistentFolder)
                    'Check Readonly
                    If (oDirInfo.Attributes And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                        Select Case iErrorMessageType
                            Case ErrorMessageType.Dont_Show
                            Case ErrorMessageType.Use_ERR_Raise
                                Err.Raise(30012, sMessageHeader, LRSCommon(30012, sPath) & vbCrLf & LRSCommon(30013))
                            Case ErrorMessageType.Use_MsgBox
                                MsgBox(LRSCommon(30012, sMaybeExistentFolder) & vbCrLf & LRSCommon(30013), MsgBoxStyle.Critical, sMessageHeader)
                        End Select
                        ' A read-only parent gives status 11. That is above HELP_CONTEXTMENU, so
                        ' CheckFile is skipped.
                        lRetValue = HELP_FINDER
                    Else
                        ' An existing, writable parent gives 0, not 1. Status 1 is kept for a
                        ' folder that had to be created.
                        lRetValue = 0
                    End If
                Else

                    ' Check if we can create the folder;
                    If bCreateFolder Then
                        ' bCreateFolder is ByRef, so from here on the caller's own variable is
                        ' overwritten with the final decision, including a No answer from the
                        ' user.
                        Select Case iErrorMessageType
                            Case ErrorMessageType.Dont_Show
                                ' With Dont_Show the folder is created without asking.
                                bCreateFolder = True
                            Case ErrorMessageType.Use_ERR_Raise
                                ' Use_ERR_Raise still asks the user in a message box before
                                ' creating, unless bSilent is set.
                                If bSilent Then
                                    bCreateFolder = True
                                Else
                                    Dim lAnswer As Short = 0
                                    ' MsgBox returns a MsgBoxResult, which is stored in a Short
                                    ' and compared with MsgBoxResult.Yes.
                                    lAnswer = MsgBox(LRSCommon(30014, sMaybeExistentFolder) & vbCrLf & LRSCommon(30015), MsgBoxStyle.YesNo + MsgBoxStyle.Question, sMessageHeader)
                                    If lAnswer = MsgBoxResult.Yes Then
                                        bCreateFolder = True
                                    Else
                                        bCreateFolder = False
                                    End If
                                End If
                            Case ErrorMessageType.Use_MsgBox
                                Dim lAnswer As Short = 0
                                lAnswer = MsgBox(LRSCommon(30014, sMaybeExistentFolder) & vbCrLf & LRSCommon(30015), MsgBoxStyle.YesNo + MsgBoxStyle.Question, sMessageHeader)
                                If lAnswer = MsgBoxResult.Yes Then
                                    bCreateFolder = True
                                Else
                                    bCreateFolder = False
                                End If
                        End Select
                    Else
                        ' The caller did not allow creation, so the missing folder is only
                        ' reported. The result becomes HELP_SETPOPUP_POS further down.
                        Select Case iErrorMessageType
                            Case ErrorMessageType.Dont_Show
                            Case ErrorMessageType.Use_ERR_Raise
                                Err.Raise(30014, sMessageHeader, LRSCommon(30014, sMaybeExistentFolder) & vbCrLf & LRSCommon(30016))
                            Case ErrorMessageType.Use_MsgBox
                                MsgBox(LRSCommon(30014, sMaybeExistentFolder) & vbCrLf & LRSCommon(30016), MsgBoxStyle.Information, sMessageHeader)
                        End Select
                        bCreateFolder = False
                    End If

                    ' MakeFolder is tried first. Only if it fails does the walk below run: it
                    ' first checks the drive, then goes one path level at a time, so that a
                    ' failure can be reported with a specific code.
                    If bCreateFolder Then
                        ' Try to create the folder.

                        If MakeFolder(sMaybeExistentFolder) = False Then

                            ' Finds the first backslash so that sMaybeExistentPath becomes the
                            ' drive part. For "C:\Data\Out\report.txt" this is "C:".
                            iSlashPos = 1
                            iSlashPos = InStr(iSlashPos, sPath, "\")
                            sMaybeExistentPath = Left(sPath, iSlashPos - 1)

                            ' A missing drive ends the attempt at once, with no folders created.
                            If Not oFSO.DriveExists(sMaybeExistentPath) Then
                                ' Drive do not exists, give up!
                                Select Case iErrorMessageType
                                    Case ErrorMessageType.Dont_Show
                                    Case ErrorMessageType.Use_ERR_Raise
                                        Err.Raise(30011, sMessageHeader, LRSCommon(30011, sMaybeExistentFolder) & vbCrLf & LRSCommon(30017, sMaybeExistentPath))
                                    Case ErrorMessageType.Use_MsgBox
                                        MsgBox(LRSCommon(30011, sMaybeExistentFolder) & vbCrLf & LRSCommon(30017, sMaybeExistentPath), MsgBoxStyle.Critical, sMessageHeader)
                                End Select
                                lRetValue = HELP_TCARD_OTHER_CALLER
                            Else
                                Dim sMaybeExistentSubFolder As String
                                Dim bContinue As Boolean
                                bContinue = True
                                ' Each pass moves to the next backslash. The search starts two
                                ' characters after the previous one. For "C:\Data\Out\report.txt",
                                ' the first pass finds position 8 and looks at "C:\Data"; the next
                                ' pass finds position 12 and looks at "C:\Data\Out".
                                While bContinue
                                    bContinue = False
                                    iSlashPos = InStr(iSlashPos + 2, sPath, "\")
                                    ' Remember the previous level before moving on; it is the
                                    ' parent that must not be read-only for the next folder to be
                                    ' created in it.
                                    sMaybeExistentSubFolder = sMaybeExistentPath
                                    ' The end of sPath was reached without matching
                                    ' sMaybeExistentFolder, so the walk gives up with 91.
                                    If iSlashPos = 0 Then
                                        sMaybeExistentPath = sPath
                                        Select Case iErrorMessageType
                                            Case ErrorMessageType.Dont_Show
                                            Case ErrorMessageType.Use_ERR_Raise
                                                Err.Raise(30011, sMessageHeader, LRSCommon(30011, sPath))
                                            Case ErrorMessageType.Use_MsgBox
                                                MsgBox(LRSCommon(30011, sPath), MsgBoxStyle.Information, sMessageHeader)
                                        End Select
                                        lRetValue = 91
                                        Exit While
                                    Else
                                        ' Get Next part of pathname
                                        sMaybeExistentPath = Left(sPath, iSlashPos - 1)
                                    End If

                                    If Not oFSO.FolderExists(sMaybeExistentPath) Then

                                        ' The previous level either existed already or was created
                                        ' in the last pass, so GetFolder can be called on it.
                                        oFolder = oFSO.GetFolder(sMaybeExistentSubFolder)

                                        'Test existence and readonly;
                                        If oFolder.Attributes And 1 Then
                                            bContinue = False
                                            Select Case iErrorMessageType
                                                Case ErrorMessageType.Dont_Show
                                                Case ErrorMessageType.Use_ERR_Raise
                                                    Err.Raise(30011, sMessageHeader, LRSCommon(30011, sMaybeExistentFolder) & vbCrLf & LRSCommon(30012, sMaybeExistentSubFolder))
                                                Case ErrorMessageType.Use_MsgBox
                                                    MsgBox(LRSCommon(30011, sMaybeExistentFolder) & vbCrLf & LRSCommon(30012, sMaybeExistentSubFolder), MsgBoxStyle.Information, sMessageHeader)
                                            End Select
                                            lRetValue = 14
                                        Else
                                            ' Create this level and go on to the next one. If
                                            ' creation fails, the handler is reached instead.
                                            oFSO.CreateFolder(sMaybeExistentPath)
                                            bContinue = True
                                        End If
                                    Else
                                        ' Folder do exists, continue to next part of pathname, if not at end of pathname.
                                        bContinue = True
                                    End If
                                    ' Stop as soon as the parent of the last segment exists. The
                                    ' last segment of sPath itself is never created as a folder.
                                    If bContinue And sMaybeExistentPath = sMaybeExistentFolder Then
                                        lRetValue = 1
                                        bContinue = False
                                    End If
                                End While

                            End If
                        Else
                            lRetValue = 1
                        End If
                    Else
                        lRetValue = HELP_SETPOPUP_POS
                    End If
                End If
                ' Drop the COM references on this path; the checks after the If block see them as
                ' Nothing.
                oFSO = Nothing
                oFolder = Nothing
                oDrive = Nothing
            End If
        Else

            'No pathname given
            Select Case iErrorMessageType
                Case ErrorMessageType.Dont_Show
                Case ErrorMessageType.Use_ERR_Raise
                    Err.Raise(30011, sMessageHeader, LRSCommon(30011, sPath))
                Case ErrorMessageType.Use_MsgBox
                    MsgBox(LRSCommon(30011, sPath), MsgBoxStyle.Information, sMessageHeader)
            End Select
            lRetValue = 90

        End If

        ' Only a folder status below 10, such as 0 or 1, leads to a file check. The CheckFile code
        ' then replaces the folder code completely, so the caller sees, for example, 5 rather than
        ' 1.
        If bCheckFileAlso And lRetValue < HELP_CONTEXTMENU Then
            lRetValue = CheckFile(sPath, iErrorMessageType, sMessageHeader)
        End If

        CheckFolder = lRetValue

        If Not oFolder Is Nothing Then
            oFolder = Nothing
        End If
        If Not oDrive Is Nothing Then
            oDrive = Nothing
        End If
        If Not oFSO Is Nothing Then
            oFSO = Nothing
        End If
        On Error GoTo 0
        Exit Function

' Releases the COM objects and then reports the error according to iErrorMessageType.
ErrorCheckFolder:
        If Not oFolder Is Nothing Then
            oFolder = Nothing
        End If
        If Not oDrive Is Nothing Then
            oDrive = Nothing
        End If
        If Not oFSO Is Nothing Then
            oFSO = Nothing
        End If
        Select Case iErrorMessageType
            Case ErrorMessageType.Dont_Show
            Case ErrorMessageType.Use_ERR_Raise
                ' Numbers between 30001 and 30199 come from this module's own Err.Raise calls and
                ' pass on unchanged. Any other runtime error is replaced by 30023 with the path.
                ' The raise happens inside the handler, so it leaves the function for the caller.
                If Err.Number > 30000 And Err.Number < 30200 Then
                    ' Check if we have a Pelnovik errornumber, if so, let new code pass on ErrorNumbers
                    Err.Raise(Err.Number, sMessageHeader, Err.Description)
                Else
                    Err.Raise(30023, sMessageHeader, LRSCommon(30023, sPath))
                End If
            Case ErrorMessageType.Use_MsgBox
                If Err.Number > 30000 And Err.Number < 30200 Then
                    ' Check if we have a Pelnovik errornumber, if so, let new code pass on ErrorNumbers
                    MsgBox(Err.Description, MsgBoxStyle.Information, sMessageHeader)
                Else
                    MsgBox(LRSCommon(30023, sPath), MsgBoxStyle.Information, sMessageHeader)
                End If
                ' Only the message-box mode clears Err here.
                Err.Clear()
        End Select
        ' A failure that happened while the status was still 0 must not read as success, so it
        ' becomes 99. A status already set before the error is kept.
        If lRetValue = 0 Then lRetValue = 99
        CheckFolder = lRetValue

    End Function
    ''' <summary>
    ''' Checks one file path and returns 0 for a missing file, 5 for a usable file, 51 for
    ''' read-only, 52 when it cannot be opened and locked, and 92 for an empty path. sPath is ByRef
    ''' and is trimmed in place, so the caller's string changes.
    ''' </summary>
    Public Function CheckFile(ByRef sPath As String, ByRef iErrorMessageType As ErrorMessageType, Optional ByRef sMessageHeader As String = "") As Short
        ' Function returns:
        ' 0                 No errors found
        ' 5                 File exists, no errors
        ' 51                Readonly, can't open file
        ' 52                File in use and cant be locked by me
        ' 92                Must specify a filename
        Dim oFSO As Scripting.FileSystemObject
        Dim sFileName As String
        Dim lRetValue As Short
        Dim oFile As Scripting.File

        On Error GoTo ErrorCheckFile

        ' The FileSystemObject is used for the existence and attribute checks. The open and lock
        ' test further down uses the VB file-number functions.
        oFSO = New Scripting.FileSystemObject

        'Default setting of returnvalue
        lRetValue = 0

        'Split file into pathname and filename
        sPath = Trim(sPath)
        ' Only whether sFileName is empty is used. Right keeps at least one character, so
        ' sFileName is empty only when the trimmed sPath is empty.
        sFileName = Right(sPath, InStrRev(sPath, "\") + 1)

        If Not EmptyString(sFileName) Then
            'Check if file exists

            If oFSO.FileExists(sPath) Then
                oFile = oFSO.GetFile(sPath)
                'Check Readonly
                If oFile.Attributes And 1 Then
                    Select Case iErrorMessageType
                        Case ErrorMessageType.Dont_Show
                        Case ErrorMessageType.Use_ERR_Raise
                            Err.Raise(30020, sMessageHeader, LRSCommon(30020, sPath))
                        Case ErrorMessageType.Use_MsgBox
                            MsgBox(LRSCommon(30020, sPath), MsgBoxStyle.Information, sMessageHeader)
                    End Select
                    lRetValue = 51
                Else
                    Dim iFilenum As Short
                    Dim bDoClose As Boolean
                    bDoClose = False

                    ' FreeFile hands out an unused VB file number. It is closed again after a
                    ' successful open.
                    iFilenum = FreeFile()

                    ' Dir must also find the file before the lock test runs. If it does not,
                    ' bDoClose stays False and the result is 5.
                    If Dir(sPath) <> "" Then
                        ' Check not in use
                        'Error Jump
                        On Error Resume Next
                        ' Opening with LockReadWrite fails if another process already holds the
                        ' file open in a way that conflicts. That failure is the sign of "in use".
                        FileOpen(iFilenum, sPath, OpenMode.Binary, OpenAccess.Read, OpenShare.LockReadWrite)

                        If Err.Number <> 0 Then
                            bDoClose = True
                            Err.Clear()
                        Else
                            ' Lock is also attempted on the whole file. It is released at once
                            ' when it succeeds, so the test leaves no lock behind.
                            Lock(iFilenum)
                            If Err.Number <> 0 Then
                                bDoClose = True
                                Err.Clear()
                            Else
                                Unlock(iFilenum)
                            End If
                            FileClose(iFilenum)
                        End If

                    End If

                    ' bDoClose here means that the open or lock failed. Only this branch restores
                    ' the ErrorCheckFile handler; when the test succeeds, Resume Next stays in
                    ' effect for the rest of the function.
                    If bDoClose Then
                        'Reactivate ErrorHandling
                        On Error GoTo ErrorCheckFile
                        Select Case iErrorMessageType
                            Case ErrorMessageType.Dont_Show
                            Case ErrorMessageType.Use_ERR_Raise
                                Err.Raise(30021, sMessageHeader, LRSCommon(30021, sPath))
                            Case ErrorMessageType.Use_MsgBox
                                MsgBox(LRSCommon(30021, sPath), MsgBoxStyle.Information, sMessageHeader)
                        End Select
                        ' Status 52 tells the caller the file is in use by someone else.
                        lRetValue = 52
                    Else
                        ' O.K. file exists.
                        lRetValue = 5
                    End If

                End If
            Else
                ' No file at this path: 0, the same as no error.
                lRetValue = 0
            End If
        Else

            'No Filename given
            Select Case iErrorMessageType
                Case ErrorMessageType.Dont_Show
                Case ErrorMessageType.Use_ERR_Raise
                    Err.Raise(30022, sMessageHeader, LRSCommon(30022, sPath))
                Case ErrorMessageType.Use_MsgBox
                    MsgBox(LRSCommon(30022, sPath), MsgBoxStyle.Critical, sMessageHeader)
            End Select
            ' An empty or all-blank path gives 92 after reporting.
            lRetValue = 92

        End If
        If Not oFile Is Nothing Then
            oFile = Nothing
        End If
        If Not oFSO Is Nothing Then
            oFSO = Nothing
        End If
        CheckFile = lRetValue
        On Error GoTo 0
        Exit Function

' Same reporting as the CheckFolder handler: error numbers between 30001 and 30199 pass on, any
' other error becomes 30023.
ErrorCheckFile:
        If Not oFile Is Nothing Then
            oFile = Nothing
        End If
        If Not oFSO Is Nothing Then
            oFSO = Nothing
        End If
        Select Case iErrorMessageType
            Case ErrorMessageType.Dont_Show
            Case ErrorMessageType.Use_ERR_Raise
                If Err.Number > 30000 And Err.Number < 30200 Then
                    ' Check if we have a Pelnovik errornumber, if so, let new code pass on ErrorNumbers
                    Err.Raise(Err.Number, sMessageHeader, Err.Description)
                Else
                    Err.Raise(30023, sMessageHeader, LRSCommon(30023, sPath))
                End If
            Case ErrorMessageType.Use_MsgBox
                If Err.Number > 30000 And Err.Number < 30200 Then
                    ' Check if we have a Pelnovik errornumber, if so, let new code pass on
                    MsgBox(Err.Description, MsgBoxStyle.Information, sMessageHeader)
                Else
                    MsgBox(LRSCommon(30023, sPath), MsgBoxStyle.Critical, sMessageHeader)
                End If
        End Select
        ' An error while the status was still 0 is returned as 99 so it cannot pass for success.
        If lRetValue = 0 Then lRetValue = 99
        CheckFile = lRetValue

    End Function

    ''' <summary>
    ''' Follows the same steps, codes and handler as CheckFile line for line. A change meant for
    ''' both has to be made in each.
    ''' </summary>
    Public Function OLD_CheckFile(ByRef sPath As String, ByRef iErrorMessageType As ErrorMessageType, Optional ByRef sMessageHeader As String = "") As Short
        ' Function returns:
        ' 0                 No errors found
        ' 5                 File exists, no errors
        ' 51                Readonly, can't open file
        ' 52                File in use and cant be locked by me
        ' 92                Must specify a filename
        Dim oFSO As Scripting.FileSystemObject
        Dim sFileName As String
        Dim lRetValue As Short
        Dim oFile As Scripting.File

        On Error GoTo ErrorCheckFile

        oFSO = New Scripting.FileSystemObject

        'Default setting of returnvalue
        lRetValue = 0

        'Split file into pathname and filename
        sPath = Trim(sPath)
        ' As in CheckFile, this value is empty only for an empty trimmed path.
        sFileName = Right(sPath, InStrRev(sPath, "\") + 1)

        If Not EmptyString(sFileName) Then
            'Check if file exists

            If oFSO.FileExists(sPath) Then
                oFile = oFSO.GetFile(sPath)
                'Check Readonly
                If oFile.Attributes And 1 Then
                    Select Case iErrorMessageType
                        Case ErrorMessageType.Dont_Show
                        Case ErrorMessageType.Use_ERR_Raise
                            Err.Raise(30020, sMessageHeader, LRSCommon(30020, sPath))
                        Case ErrorMessageType.Use_MsgBox
                            MsgBox(LRSCommon(30020, sPath), MsgBoxStyle.Information, sMessageHeader)
                    End Select
                    lRetValue = 51
                Else
                    Dim iFilenum As Short
                    Dim bDoClose As Boolean
                    bDoClose = False

                    iFilenum = FreeFile()

                    ' As in CheckFile, the file must be openable with LockReadWrite and lockable,
                    ' or the result is 52.
                    If Dir(sPath) <> "" Then
                        ' Check not in use
                        'Error Jump
                        On Error Resume Next
                        FileOpen(iFilenum, sPath, OpenMode.Binary, OpenAccess.Read, OpenShare.LockReadWrite)

                        If Err.Number <> 0 Then
                            bDoClose = True
                            Err.Clear()
                        Else
                            Lock(iFilenum)
                            If Err.Number <> 0 Then
                                bDoClose = True
                                Err.Clear()
                            Else
                                Unlock(iFilenum)
                            End If
                            FileClose(iFilenum)
                        End If

                    End If

                    ' Only the failure branch restores ErrorCheckFile; after a successful test
                    ' Resume Next stays active.
                    If bDoClose Then
                        'Reactivate ErrorHandling
                        On Error GoTo ErrorCheckFile
                        Select Case iErrorMessageType
                            Case ErrorMessageType.Dont_Show
                            Case ErrorMessageType.Use_ERR_Raise
                                Err.Raise(30021, sMessageHeader, LRSCommon(30021, sPath))
                            Case ErrorMessageType.Use_MsgBox
                                MsgBox(LRSCommon(30021, sPath), MsgBoxStyle.Information, sMessageHeader)
                        End Select
                        lRetValue = 52
                    Else
                        ' O.K. file exists.
                        lRetValue = 5
                    End If

                End If
            Else
                lRetValue = 0
            End If
        Else

            'No Filename given
            Select Case iErrorMessageType
                Case ErrorMessageType.Dont_Show
                Case ErrorMessageType.Use_ERR_Raise
                    Err.Raise(30022, sMessageHeader, LRSCommon(30022, sPath))
                Case ErrorMessageType.Use_MsgBox
                    MsgBox(LRSCommon(30022, sPath), MsgBoxStyle.Critical, sMessageHeader)
            End Select
            lRetValue = 92

        End If
        If Not oFile Is Nothing Then
            oFile = Nothing
        End If
        If Not oFSO Is Nothing Then
            oFSO = Nothing
        End If
        OLD_CheckFile = lRetValue
        On Error GoTo 0
        Exit Function

ErrorCheckFile:
        If Not oFile Is Nothing Then
            oFile = Nothing
        End If
        If Not oFSO Is Nothing Then
            oFSO = Nothing
        End If
        Select Case iErrorMessageType
            Case ErrorMessageType.Dont_Show
            Case ErrorMessageType.Use_ERR_Raise
                If Err.Number > 30000 And Err.Number < 30200 Then
                    ' Check if we have a Pelnovik errornumber, if so, let new code pass on ErrorNumbers
                    Err.Raise(Err.Number, sMessageHeader, Err.Description)
                Else
                    Err.Raise(30023, sMessageHeader, LRSCommon(30023, sPath))
                End If
            Case ErrorMessageType.Use_MsgBox
                If Err.Number > 30000 And Err.Number < 30200 Then
                    ' Check if we have a Pelnovik errornumber, if so, let new code pass on
                    MsgBox(Err.Description, MsgBoxStyle.Information, sMessageHeader)
                Else
                    MsgBox(LRSCommon(30023, sPath), MsgBoxStyle.Critical, sMessageHeader)
                End If
        End Select
        ' An error before any status was set is returned as 99.
        If lRetValue = 0 Then lRetValue = 99
        OLD_CheckFile = lRetValue

    End Function
    ''' <summary>
    ''' Creates each missing folder level of sFolderName from the root down. It returns True only if
    ''' the full folder exists at the end. No message is shown, and the first failed CreateFolder
    ''' returns False at once.
    ''' </summary>
    Private Function MakeFolder(ByRef sFolderName As String) As Boolean
        Dim oFSO As Scripting.FileSystemObject
        Dim sSearchFor As String
        Dim sMakeFolder As String
        Dim iLoopPos As Integer

        sSearchFor = ""
        sMakeFolder = ""
        ' The search starts at character 4, so the drive root such as "C:\" is never looked at and
        ' never created.
        iLoopPos = 4

        On Error Resume Next

        oFSO = New Scripting.FileSystemObject

        sMakeFolder = sFolderName

        ' Trace for "C:\Data\Out": the search from 4 finds position 8, so "C:\Data" is made. It
        ' then resumes at 9 and finds no further backslash, so the whole "C:\Data\Out" is made.
        ' iLoopPos becomes 0+1=1, which ends the loop.
        Do
            If InStr(iLoopPos, sMakeFolder, "\") > 0 Then
                sSearchFor = Left(sMakeFolder, InStr(iLoopPos, sMakeFolder, "\") - 1)
            Else
                sSearchFor = sMakeFolder
            End If
            If Not oFSO.FolderExists(sSearchFor) Then
                oFSO.CreateFolder(sSearchFor)
                ' On Error Resume Next is active, so a failed CreateFolder shows up only as a
                ' non-zero Err.Number.
                If Err.Number > 0 Then
                    MakeFolder = False
                    Exit Function
                End If

            End If

            ' When no further backslash exists, InStr gives 0 and iLoopPos becomes 1, which fails
            ' the Loop While test. A trailing backslash ends the loop through the length test
            ' instead.
            iLoopPos = InStr(iLoopPos, sMakeFolder, "\") + 1
        Loop While iLoopPos > 1 And iLoopPos <= Len(sMakeFolder)

        ' The result comes from a final existence check, not from the loop, so a folder that
        ' already existed also gives True.
        If oFSO.FolderExists(sFolderName) Then
            MakeFolder = True
        Else
            MakeFolder = False
        End If

        If Not oFSO Is Nothing Then
            oFSO = Nothing
        End If

    End Function
    ''' <summary>
    ''' Deletes one file and returns 0 on success, 1 when the file does not exist, 11 for read-only,
    ''' 90 for an empty name and 99 for any runtime error. Messages appear only when
    ''' bShowErrorMessage is set, and no error is ever raised to the caller.
    ''' </summary>
    Public Function DeleteFilename(ByRef sFilename As String, Optional ByRef bShowErrorMessage As Boolean = False, Optional ByRef sMessageHeader As String = "") As Short
        ' Function returns
        ' 0                 No errors found
        ' 1                 File does not exists,
        ' 11                Readonly, can't remove file
        ' 90                No filename given
        ' 99                No delete specified, error in program
        'Can't delete null filename.

        Dim lRetvalue As Short
        Dim oFSO As Scripting.FileSystemObject
        Dim oFi As Scripting.File

        On Error GoTo ErrorDeleteFile

        oFSO = New Scripting.FileSystemObject

        ' An empty name is refused with 90 before the FileSystemObject is asked anything.
        If Len(sFilename) <> 0 Then

            If oFSO.FileExists(sFilename) Then

                oFi = oFSO.GetFile(sFilename)
                ' Bit 1 is the read-only flag. Such a file is left in place with status 11 rather
                ' than forced.
                If oFi.Attributes And 1 Then
                    ' Can not remove a ReadOnly file.
                    If bShowErrorMessage Then
                        MsgBox(LRS(30008, sFilename) & vbCrLf & LRS(15001), MsgBoxStyle.Information, sMessageHeader)
                    End If
                    lRetvalue = HELP_FINDER
                Else
                    ' Kill deletes the file. If it fails, for example on a file in use, control
                    ' goes to ErrorDeleteFile and the result is 99.
                    Kill(sFilename)
                    lRetvalue = 0

                End If
            Else
                ' A missing file is reported as 1 with no message, even when bShowErrorMessage is
                ' set.
                lRetvalue = 1
            End If
        Else
            lRetvalue = 90
        End If

        DeleteFilename = lRetvalue

        If Not oFi Is Nothing Then
            oFi = Nothing
        End If
        If Not oFSO Is Nothing Then
            oFSO = Nothing
        End If
        Exit Function

' Any runtime error ends here. It is never raised again, so the caller only gets status 99 and, if
' asked, a message.
ErrorDeleteFile:

        If bShowErrorMessage Then
            MsgBox(LRS(30009, sFilename) & vbCrLf & LRS(15001), MsgBoxStyle.Information, sMessageHeader)
        End If

        If Not oFi Is Nothing Then
            oFi = Nothing
        End If
        If Not oFSO Is Nothing Then
            oFSO = Nothing
        End If

        DeleteFilename = 99

    End Function


End Module
