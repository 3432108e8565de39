' Copies an input or output file into a backup folder under a time-stamped name, optionally
' deletes the source, and later prunes backups past a given age. Callers set the write-only
' properties first, then call BackupPathExists or CreateFolderOK to check the folder, then
' CreateBackup, and RemoveOldFiles for housekeeping. The check methods and RemoveOldFiles put any
' failure text into sMessage, which the Message property returns. CreateBackup instead raises
' errors. Option Compare Text makes string comparisons here case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
<System.Runtime.InteropServices.ProgIdAttribute("BabelFileHandling_NET.BabelFileHandling")> Public Class BabelFileHandling
    Private sSourceFile As String
    Private sBackUpPath As String
    Private bDeleteOriginalFile As Boolean
    Private sMessage As String
    Private sMessageHeader As String
    Private sBankAccounting As String
    Private sInOut As String
    Private sClient As String
    ''' <summary>
    ''' Padded with zeros to two digits in the backup name, so 3 becomes "03"; a value of 100 or
    ''' more keeps all its digits.
    ''' </summary>
    Private iFilesetupID As Short
    Private iFilenameNo As Short
    ''' <summary>
    ''' When set, SourceFile is treated as a base name, and CreateBackup probes numbered variants of
    ''' it instead of the literal path.
    ''' </summary>
    Private bTheFilenameHasACounter As Boolean
    ''' <summary>
    ''' When set, "Orig_" is put in front of the original file name inside the backup name.
    ''' </summary>
    Private bAddOrigToFileName As Boolean

    Public WriteOnly Property SourceFile() As String
        Set(ByVal Value As String)
            sSourceFile = Value
        End Set
    End Property
    Public WriteOnly Property TheFilenameHasACounter() As Boolean
        Set(ByVal Value As Boolean)
            bTheFilenameHasACounter = Value
        End Set
    End Property
    Public WriteOnly Property DeleteOriginalFile() As Boolean
        Set(ByVal Value As Boolean)
            bDeleteOriginalFile = Value
        End Set
    End Property
    Public WriteOnly Property BackupPath() As String
        Set(ByVal Value As String)
            sBackUpPath = Value
        End Set
    End Property
    Public WriteOnly Property AddOrigToFileName() As Boolean
        Set(ByVal Value As Boolean)
            bAddOrigToFileName = Value
        End Set
    End Property

    Public ReadOnly Property Message() As String
        Get
            ' The header, when present, goes on its own line above the message text.
            If Not EmptyString(sMessageHeader) Then
                Message = sMessageHeader & vbCrLf & sMessage
            Else
                Message = sMessage
            End If
        End Get
    End Property
    Public WriteOnly Property MessageHeader() As String
        Set(ByVal Value As String)
            sMessageHeader = Value
        End Set
    End Property
    Public WriteOnly Property InOut() As String
        Set(ByVal Value As String)
            sInOut = Value
        End Set
    End Property
    Public WriteOnly Property FilenameNo() As Short
        Set(ByVal Value As Short)
            iFilenameNo = Value
        End Set
    End Property
    Public WriteOnly Property BankAccounting() As String
        Set(ByVal Value As String)
            sBankAccounting = Value
        End Set
    End Property
    Public WriteOnly Property Client() As String
        Set(ByVal Value As String)
            sClient = Value
        End Set
    End Property
    Public WriteOnly Property FilesetupID() As Short
        Set(ByVal Value As Short)
            iFilesetupID = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns True whenever it finishes; failures surface only as raised errors 30023, 30026 or
    ''' 30027. Example: with FilesetupID 3, InOut "I", FilenameNo 7, Client "X" and source
    ''' "C:\Import\BBS_IN.818", the copy is
    ''' "&lt;BackupPath&gt;\&lt;yyyymmdd&gt;_&lt;hhmm&gt;_03I&lt;BankAccounting&gt;7_X_BBS_IN.818".
    ''' The BankAccounting text sits directly between InOut and FilenameNo with no separator.
    ''' </summary>
    Public Function CreateBackup() As Boolean
        ' Krav nummer 2:
        ' Rename each file with yyyymmdd_hhmm_NN_C_XXX.UTV, where NN is the filesetupID, yyyymmdd_hhmm is date and time, C is I if it
        ' is a IN-file or O if it is a out-file, and XXX is the number of the incoming or outgoing files in
        ' the specific filesetup. You give me this number together with the sourcedfile.
        Dim objFileSystemObject As Scripting.FileSystemObject
        Dim sBackupFileName As String
        Dim RootPath As String
        Dim sFilename As String
        Dim sDateStamp As String
        Dim sTimeStamp As String
        Dim sFilesetupID As String
        Dim lCounter As Integer = 0
        ' Added Aug 2015
        'added in 2.5
        Dim bContinue As Boolean
        Dim iCounter As Short
        Dim iPos As Short
        Dim iReturn As Short
        ' End 2.5

        objFileSystemObject = New Scripting.FileSystemObject

        bContinue = True
        iCounter = 0
        ' Without a counter, the body runs once. With a counter, it keeps backing up numbered
        ' files until one is missing, or until the delete path below gives up.
        Do While bContinue
            If bTheFilenameHasACounter Then
                ' Builds new filename with if sourcefile is e.:
                ' C:\Import\BBS_IN.818
                ' where Telepay + / PbixML delivers BBS_IN.818 every minute
                ' New filename given every time through the program
                ' C:\Import\BBS_IN1.818, C:\Import\BBS_IN2.818 and so on
                iCounter = iCounter + 1
                iPos = CShort(InStrRev(sSourceFile, "."))
                ' The counter goes just before the last dot. For "C:\Import\BBS_IN.818" on the
                ' first pass, Left gives "C:\Import\BBS_IN", then "1" and ".818" are added, giving
                ' "C:\Import\BBS_IN1.818".
                RootPath = Left(sSourceFile, iPos - 1) + Trim(Str(iCounter)) + Mid(sSourceFile, iPos)
            Else
                RootPath = sSourceFile
                bContinue = False
            End If
            ' Date and time are read again on each pass, so numbered files backed up across a
            ' minute boundary get different stamps.
            sDateStamp = VB6.Format(Now, "YYYYMMDD")
            sTimeStamp = VB6.Format(Now, "HHMM")

            ' Keeps only the part after the last backslash. A bare name with no backslash is kept
            ' whole, because InStrRev returns 0.
            sFilename = Mid(RootPath, InStrRev(RootPath, "\") + 1)
            ' Added Nov 2015
            If bAddOrigToFileName Then
                sFilename = "Orig_" & sFilename
            End If
            ' end 2015
            sFilesetupID = PadLeft(Trim(Str(iFilesetupID)), 2, "0")

            sBackupFileName = sBackUpPath & "\" & sDateStamp & "_" & sTimeStamp & "_" & sFilesetupID & sInOut & sBankAccounting & Trim(Str(iFilenameNo)) & "_" & sClient & "_" & sFilename

            If objFileSystemObject.FileExists(RootPath) Then
                ' Any return above 50 stops the backup before copying. Only 51 and 52 have their
                ' own error numbers; every other code above 50 is reported as 30023.
                iReturn = CheckFolder(sBackupFileName, ErrorMessageType.Dont_Show, False, LRS(12006), False, False)
                If iReturn > 50 Then
                    ' Cannot create backupfolder or
                    ' Backupfolder could not be found
                    If iReturn = 51 Then
                        Err.Raise(30027, "CreateBackup", "CreateBackup:" & vbCrLf & "30027 " & LRSCommon(30027, sBackupFileName))
                    ElseIf iReturn = 52 Then
                        Err.Raise(30026, "CreateBackup", "CreateBackup:" & vbCrLf & "30026 " & LRSCommon(30026, sBackupFileName))
                    Else
                        Err.Raise(30023, "CreateBackup", "CreateBackup:" & vbCrLf & "30023 " & LRSCommon(30023, sBackupFileName))
                    End If
                Else
                    ' The copy overwrites an existing backup of the same name, such as a second
                    ' run in the same minute.
                    objFileSystemObject.CopyFile(RootPath, sBackupFileName, True)
                    ' The source is deleted only after the copy call has returned without raising.
                    If bDeleteOriginalFile Then
                        'Changes 11.12.2018
                        ' Before Delete, ensure file exists
                        iReturn = CheckFile(RootPath, ErrorMessageType.Dont_Show, "CreateBackup")
                        If iReturn > 50 Then
                            ' File could not be found or
                            ' file is not accessible
                            If iReturn = 51 Then
                                Err.Raise(30027, "CreateBackup", "CreateBackup:" & vbCrLf & "30027 " & LRSCommon(30027, RootPath))
                            ElseIf iReturn = 52 Then
                                ' Try 10 times to set attributes and timestamp
                                lCounter = 1
                                ' Up to ten tries: each one clears the file attributes, lets
                                ' pending window events run, waits half a second, and checks the
                                ' file again. It leaves early once the check stops returning 52,
                                ' so the worst case waits about five seconds.
                                Do
                                    System.IO.File.SetAttributes(RootPath, System.IO.FileAttributes.Normal)
                                    System.Windows.Forms.Application.DoEvents()
                                    System.Threading.Thread.Sleep(500)
                                    iReturn = CheckFile(RootPath, ErrorMessageType.Dont_Show, "CreateBackup")
                                    If iReturn <> 52 Then
                                        Exit Do
                                    End If
                                    lCounter = lCounter + 1
                                Loop Until lCounter > 10
                                ' Any code other than 51 or 52 after the retries is reported as
                                ' 30023, as on the direct path below.
                                If iReturn > 50 Then
                                    Err.Raise(30023, "CreateBackup", "CreateBackup:" & vbCrLf & "30023 " & LRSCommon(30023, RootPath))
                                Else
                                    objFileSystemObject.DeleteFile(RootPath)
                                End If

                            Else
                                Err.Raise(30023, "CreateBackup", "CreateBackup:" & vbCrLf & "30023 " & LRSCommon(30023, RootPath))
                            End If
                            ' Reached only when the first check did not return 51 or 52 and no
                            ' error was raised, so counter mode stops after this file.
                            bContinue = False
                        Else
                            objFileSystemObject.DeleteFile(RootPath)
                        End If
                        ' 11.12.2018
                    End If
                End If
            Else
                ' A missing source ends the loop. In counter mode this is the normal way out;
                ' otherwise the call quietly does nothing.
                bContinue = False
            End If


        Loop

        If Not objFileSystemObject Is Nothing Then
            objFileSystemObject = Nothing
        End If

        CreateBackup = True

    End Function
    ''' <summary>
    ''' False both for an empty BackupPath and for a folder that is not there. In either case
    ''' sMessage gets the two-part explanation for the caller to show.
    ''' </summary>
    Public Function BackupPathExists() As Boolean
        Dim objFileSystemObject As Scripting.FileSystemObject
        Dim bReturnValue As Boolean

        bReturnValue = False

        objFileSystemObject = New Scripting.FileSystemObject
        If sBackUpPath <> "" Then
            If objFileSystemObject.FolderExists(sBackUpPath) Then
                bReturnValue = True
            End If
        End If
        If Not objFileSystemObject Is Nothing Then
            objFileSystemObject = Nothing
        End If

        If Not bReturnValue Then
            sMessage = LRS(60005, sBackUpPath) & vbCrLf & LRS(60006)
        End If

        BackupPathExists = bReturnValue

    End Function
    ''' <summary>
    ''' Turns CheckFolder's result into a status: 0 and 1 both count as success and return 0, known
    ''' failure codes pass through unchanged with a matching sMessage, and any other code becomes
    ''' 92. The trailing backslash passes the folder itself rather than a file path.
    ''' </summary>
    Public Function CreateFolderOK() As Short
        Select Case CheckFolder(sBackUpPath & "\", ErrorMessageType.Dont_Show, True, "", False, False)

            Case 0
                ' All is well
                CreateFolderOK = 0

            Case 1
                ' All is well
                CreateFolderOK = 0

            Case 11
                ' Internal Error
                sMessage = LRS(60007, sBackUpPath)
                CreateFolderOK = 11

            Case 13
                ' Not sufficient access rights/n/nFatal error
                sMessage = LRS(60008, sBackUpPath)
                CreateFolderOK = 13

            Case 14
                ' Harddisk full/n/nFatal error
                sMessage = LRS(60009, sBackUpPath) & vbCrLf & LRS(60010)  ' Stop the program
                CreateFolderOK = 14

            Case 17
                ' Folder does not exists
                sMessage = LRS(60009, sBackUpPath) & vbCrLf & LRS(60011)
                CreateFolderOK = 17

            Case 90
                ' Folder is not empty \n\n; overwrite
                sMessage = LRS(60009, sBackUpPath) & vbCrLf & LRS(60012)
                CreateFolderOK = 90

            Case 91
                ' Folder is not empty \n\n; append
                sMessage = LRS(60009, sBackUpPath) & vbCrLf & LRS(60013)
                CreateFolderOK = 91
            Case Else
                ' Unknown, should not happen
                sMessage = LRS(60014, sBackUpPath)
                CreateFolderOK = 92

        End Select


    End Function

    ''' <summary>
    ''' Sets defaults for the flags and the main paths. The fields not set here, such as Client and
    ''' InOut, stay Nothing, and Nothing joins into the backup name as empty text.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        bDeleteOriginalFile = False
        sSourceFile = ""
        bDeleteOriginalFile = False
        sBackUpPath = ""
        bTheFilenameHasACounter = False
        sMessageHeader = ""
        ' Added 07.11.2017:
        bAddOrigToFileName = False
        ' End 07.11.2017
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Deletes backups whose names begin with an eight-digit date followed by "_", as written by
    ''' CreateBackup. Any runtime error jumps to the handler, which returns False and records in
    ''' sMessage the last step marker reached.
    ''' </summary>
    Public Function RemoveOldFiles(ByVal iLifeTime As Integer) As Boolean
        ' Sjekk om vi har eldre filer enn X dager som vi skal kutte
        Dim sTempDate As String
        Dim sFile As String
        Dim dDateStamp As Date

        Dim sWhichVersion As String

        On Error GoTo ErrorHandler

        RemoveOldFiles = True

        'Just used for errormessage:
        sWhichVersion = "Before Dir()"

        ' Dir returns bare file names, one per later Dir() call, and vbNullString when there are
        ' no more.
        sFile = Dir(sBackUpPath & "\*.*", FileAttribute.Normal)


        sWhichVersion = "Before BackupPathExists"
        ' When the folder check fails, nothing is deleted and the function still returns True; the
        ' reason stays in sMessage.
        If BackupPathExists() Then

            Do While Not sFile = vbNullString
                If Not sFile = "." And Not sFile = ".." Then

                    sWhichVersion = "Before Mid$(sTempname, Instr(..))"
                    ' Bare names hold no backslash, so InStr returns 0 and Mid starts at position
                    ' 1, taking the first eight characters, for example the date part of
                    ' "<yyyymmdd>_<hhmm>_03I....".
                    sTempDate = Mid(sFile, InStr(sFile, "\") + 1, 8)
                    sWhichVersion = "vbIsNumeric(sTmpDate)"
                    If vbIsNumeric(sTempDate, "") And (Mid(sFile, 9, 1) = "_") Then
                        ' Ser ut til å ha riktig format;
                        dDateStamp = StringToDate(sTempDate)
                        sWhichVersion = "If dDateStamp..."
                        ' The cut-off is today minus iLifeTime days, and the comparison is strict.
                        ' With iLifeTime 30, a file stamped 31 days ago is deleted, while one
                        ' stamped exactly 30 days ago is kept.
                        If (dDateStamp) < Date.FromOADate((Date.Today.ToOADate) - iLifeTime) Then
                            sWhichVersion = "Before Kill.."
                            Kill((sBackUpPath & "\") + sFile)
                        End If
                    End If
                End If
                sFile = Dir()
            Loop

        End If
        Exit Function

ErrorHandler:

        ' sWhichVersion names the last step reached before the error, so the message shows roughly
        ' where the loop failed.
        sMessage = LRS(60016) & vbCrLf & sWhichVersion & vbCrLf & Err.Description

        RemoveOldFiles = False

    End Function

End Class
