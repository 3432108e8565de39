' Stand-in for the Microsoft Scripting Runtime (scrrun.dll, COM, used through its interop assembly
' "Scripting"): FileSystemObject, TextStream, File, Folder, Drive, their collections and enums,
' written over System.IO so that the files really are read and written.
'
' Rules kept from the COM original:
' - TextStream writes CRLF after each line; ReadLine ends a line at LF and drops a CR just before
'   it (a CR alone does not end a line); Line and Column count as the original does.
' - Tristate: TristateTrue is Unicode (UTF-16 little endian, with the FF FE mark when a file is
'   written from its start, skipped when read); TristateFalse and TristateUseDefault are ANSI,
'   here the Windows-1252 code page. A character that ANSI can't hold raises error 5, as the
'   original does.
' - IOMode ForReading / ForWriting / ForAppending and the Create flag of OpenTextFile: opening a
'   missing file without Create raises error 53 (File not found).
' - DeleteFile, CopyFile and MoveFile take wildcards in the last part of the source path.
' - No file handle stays open: a stream for reading takes the whole file at open, a stream for
'   writing opens the file for each write. VB6 code often drops a stream without Close (the COM
'   object closed its file at once) and then reads, moves or reopens the file.
' Paths: VB6-era callers build paths with "\"; on a system whose separator is "/" every path
' given to these classes has its "\" turned into "/" before it reaches System.IO (see ToLocal).
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text

Namespace Scripting

    Public Enum IOMode
        ForReading = 1
        ForWriting = 2
        ForAppending = 8
    End Enum

    Public Enum Tristate
        TristateTrue = -1
        TristateFalse = 0
        TristateUseDefault = -2
        TristateMixed = -2
    End Enum

    <Flags()>
    Public Enum FileAttribute
        Normal = 0
        [ReadOnly] = 1
        Hidden = 2
        System = 4
        Volume = 8
        Directory = 16
        Archive = 32
        [Alias] = 1024
        Compressed = 2048
    End Enum

    Public Enum SpecialFolderConst
        WindowsFolder = 0
        SystemFolder = 1
        TemporaryFolder = 2
    End Enum

    Public Enum DriveTypeConst
        UnknownType = 0
        Removable = 1
        Fixed = 2
        Remote = 3
        CDRom = 4
        RamDisk = 5
    End Enum

    ' (The type library's CompareMethod is left out: files that import Scripting use VB's
    ' CompareMethod.Text, which a Scripting.CompareMethod would hide.)

    ' Shared helpers: path mapping, the VB error numbers the COM object raised, the encodings.
    Friend Module FsoHelpers

        ' VB run-time error numbers raised by scrrun.dll.
        Friend Const errInvalidCall As Integer = 5
        Friend Const errFileNotFound As Integer = 53
        Friend Const errBadFileMode As Integer = 54
        Friend Const errFileAlreadyExists As Integer = 58
        Friend Const errInputPastEnd As Integer = 62
        Friend Const errPermissionDenied As Integer = 70
        Friend Const errPathNotFound As Integer = 76

        Friend Sub RaiseError(ByVal nNumber As Integer, ByVal sDescription As String)
            Microsoft.VisualBasic.Information.Err().Raise(nNumber, "Microsoft VBScript runtime error", sDescription)
        End Sub

        ' A path as the caller wrote it, made usable on this system.
        Friend Function ToLocal(ByVal sPath As String) As String
            If sPath Is Nothing Then Return ""
            If Path.DirectorySeparatorChar = "/"c Then
                Return sPath.Replace("\"c, "/"c)
            End If
            Return sPath
        End Function

        Friend Function IsSeparator(ByVal c As Char) As Boolean
            Return c = "\"c OrElse c = "/"c
        End Function

        ' The path without trailing separators (but a bare root stays).
        Friend Function TrimTrailingSeparators(ByVal sPath As String) As String
            Dim s As String = sPath
            Do While s.Length > 1 AndAlso IsSeparator(s(s.Length - 1)) AndAlso Not (s.Length = 3 AndAlso s(1) = ":"c)
                s = s.Substring(0, s.Length - 1)
            Loop
            Return s
        End Function

        ' Position of the last "\" or "/" (or the ":" of a drive), -1 if none.
        Friend Function LastSeparator(ByVal sPath As String) As Integer
            For i As Integer = sPath.Length - 1 To 0 Step -1
                If IsSeparator(sPath(i)) OrElse sPath(i) = ":"c Then Return i
            Next
            Return -1
        End Function

        Friend ReadOnly Property AnsiEncoding() As Encoding
            Get
                ' Windows-1252 without a best-fit mapping: what ANSI can't hold raises error 5.
                Return Encoding.GetEncoding(1252, EncoderFallback.ExceptionFallback, DecoderFallback.ReplacementFallback)
            End Get
        End Property

        Friend Function EncodingFor(ByVal eFormat As Tristate) As Encoding
            If eFormat = Tristate.TristateTrue Then
                Return New UnicodeEncoding(False, False)
            End If
            Return AnsiEncoding
        End Function

        Friend Function HasWildcards(ByVal s As String) As Boolean
            Return s.IndexOf("*"c) >= 0 OrElse s.IndexOf("?"c) >= 0
        End Function

        ' The files (or folders) a source spec names: a plain path, or wildcards in its last part.
        Friend Function ExpandSpec(ByVal sSpec As String, ByVal bFolders As Boolean) As String()
            Dim sLocal As String = ToLocal(sSpec)
            Dim sName As String = Path.GetFileName(sLocal)
            If Not HasWildcards(sName) Then
                Return New String() {sLocal}
            End If
            Dim sDir As String = Path.GetDirectoryName(sLocal)
            If String.IsNullOrEmpty(sDir) Then sDir = "."
            If Not Directory.Exists(sDir) Then
                RaiseError(errPathNotFound, "Path not found")
            End If
            If bFolders Then
                Return Directory.GetDirectories(sDir, sName)
            End If
            Return Directory.GetFiles(sDir, sName)
        End Function

        Friend Function ToScriptingAttributes(ByVal a As FileAttributes) As FileAttribute
            Dim r As FileAttribute = FileAttribute.Normal
            If (a And FileAttributes.ReadOnly) <> 0 Then r = r Or FileAttribute.ReadOnly
            If (a And FileAttributes.Hidden) <> 0 Then r = r Or FileAttribute.Hidden
            If (a And FileAttributes.System) <> 0 Then r = r Or FileAttribute.System
            If (a And FileAttributes.Directory) <> 0 Then r = r Or FileAttribute.Directory
            If (a And FileAttributes.Archive) <> 0 Then r = r Or FileAttribute.Archive
            If (a And FileAttributes.Compressed) <> 0 Then r = r Or FileAttribute.Compressed
            Return r
        End Function

        Friend Function ToIOAttributes(ByVal a As FileAttribute, ByVal current As FileAttributes) As FileAttributes
            ' Only ReadOnly, Hidden, System and Archive can be set, as in the original.
            Dim r As FileAttributes = current And Not (FileAttributes.ReadOnly Or FileAttributes.Hidden Or FileAttributes.System Or FileAttributes.Archive)
            If (a And FileAttribute.ReadOnly) <> 0 Then r = r Or FileAttributes.ReadOnly
            If (a And FileAttribute.Hidden) <> 0 Then r = r Or FileAttributes.Hidden
            If (a And FileAttribute.System) <> 0 Then r = r Or FileAttributes.System
            If (a And FileAttribute.Archive) <> 0 Then r = r Or FileAttributes.Archive
            If r = 0 Then r = FileAttributes.Normal
            Return r
        End Function

        Friend Function TypeName(ByVal sPath As String, ByVal bFolder As Boolean) As String
            If bFolder Then Return "File Folder"
            Dim sExt As String = Path.GetExtension(sPath)
            If sExt.Length > 1 Then Return sExt.Substring(1).ToUpperInvariant() & " File"
            Return "File"
        End Function

    End Module

    ' The FileSystemObject (an interface with the coclass FileSystemObjectClass in the interop
    ' assembly; here both are classes, and New works on either).
    Public Class FileSystemObject

        Public ReadOnly Property Drives() As Drives
            Get
                Return New Drives()
            End Get
        End Property

        Public Function BuildPath(ByVal Path As String, ByVal Name As String) As String
            If Path Is Nothing OrElse Path.Length = 0 Then Return Name
            If Name Is Nothing OrElse Name.Length = 0 Then Return Path
            If IsSeparator(Path(Path.Length - 1)) OrElse Path(Path.Length - 1) = ":"c OrElse IsSeparator(Name(0)) Then
                Return Path & Name
            End If
            Return Path & "\" & Name
        End Function

        Public Function GetDriveName(ByVal Path As String) As String
            If Path Is Nothing Then Return ""
            If Path.Length >= 2 AndAlso Path(1) = ":"c Then Return Path.Substring(0, 2)
            If Path.StartsWith("\\") OrElse Path.StartsWith("//") Then
                ' \\server\share
                Dim nServerEnd As Integer = Path.IndexOfAny(New Char() {"\"c, "/"c}, 2)
                If nServerEnd < 0 Then Return ""
                Dim nShareEnd As Integer = Path.IndexOfAny(New Char() {"\"c, "/"c}, nServerEnd + 1)
                If nShareEnd < 0 Then Return Path
                Return Path.Substring(0, nShareEnd)
            End If
            Return ""
        End Function

        Public Function GetParentFolderName(ByVal Path As String) As String
            If Path Is Nothing Then Return ""
            Dim s As String = TrimTrailingSeparators(Path)
            Dim n As Integer = LastSeparator(s)
            If n < 0 Then Return ""
            If s(n) = ":"c Then Return s.Substring(0, n + 1)
            ' Keep the root separator ("C:\x" -> "C:\", "/x" -> "/").
            Dim sParent As String = s.Substring(0, n)
            Do While sParent.Length > 0 AndAlso IsSeparator(sParent(sParent.Length - 1))
                sParent = sParent.Substring(0, sParent.Length - 1)
            Loop
            If sParent.Length = 0 Then Return s.Substring(0, 1)
            If sParent.Length = 2 AndAlso sParent(1) = ":"c Then Return s.Substring(0, 3)
            Return sParent
        End Function

        Public Function GetFileName(ByVal Path As String) As String
            If Path Is Nothing Then Return ""
            Dim s As String = TrimTrailingSeparators(Path)
            Dim n As Integer = LastSeparator(s)
            Return s.Substring(n + 1)
        End Function

        Public Function GetBaseName(ByVal Path As String) As String
            Dim s As String = GetFileName(Path)
            Dim n As Integer = s.LastIndexOf("."c)
            If n < 0 Then Return s
            Return s.Substring(0, n)
        End Function

        Public Function GetExtensionName(ByVal Path As String) As String
            Dim s As String = GetFileName(Path)
            Dim n As Integer = s.LastIndexOf("."c)
            If n < 0 Then Return ""
            Return s.Substring(n + 1)
        End Function

        Public Function GetAbsolutePathName(ByVal Path As String) As String
            Return System.IO.Path.GetFullPath(ToLocal(If(String.IsNullOrEmpty(Path), ".", Path)))
        End Function

        Public Function GetTempName() As String
            Static oRandom As New Random()
            Return "rad" & Hex(oRandom.Next(&H10000, &H100000)).ToUpperInvariant() & ".tmp"
        End Function

        Public Function DriveExists(ByVal DriveSpec As String) As Boolean
            If String.IsNullOrEmpty(DriveSpec) Then Return False
            Dim sLocal As String = ToLocal(DriveSpec)
            If sLocal.Length = 2 AndAlso sLocal(1) = ":"c Then sLocal = sLocal & System.IO.Path.DirectorySeparatorChar
            Return Directory.Exists(sLocal)
        End Function

        Public Function FileExists(ByVal FileSpec As String) As Boolean
            If String.IsNullOrEmpty(FileSpec) Then Return False
            Return System.IO.File.Exists(ToLocal(FileSpec))
        End Function

        Public Function FolderExists(ByVal FolderSpec As String) As Boolean
            If String.IsNullOrEmpty(FolderSpec) Then Return False
            Return Directory.Exists(ToLocal(FolderSpec))
        End Function

        Public Function GetDrive(ByVal DriveSpec As String) As Drive
            Dim sLocal As String = ToLocal(DriveSpec)
            If sLocal.Length = 2 AndAlso sLocal(1) = ":"c Then sLocal = sLocal & System.IO.Path.DirectorySeparatorChar
            If Not Directory.Exists(sLocal) Then RaiseError(68, "Device unavailable")
            Return New Drive(System.IO.Path.GetPathRoot(System.IO.Path.GetFullPath(sLocal)))
        End Function

        Public Function GetFile(ByVal FilePath As String) As File
            Dim sLocal As String = ToLocal(FilePath)
            If Not System.IO.File.Exists(sLocal) Then RaiseError(errFileNotFound, "File not found")
            Return New File(System.IO.Path.GetFullPath(sLocal))
        End Function

        Public Function GetFolder(ByVal FolderPath As String) As Folder
            Dim sLocal As String = ToLocal(FolderPath)
            If Not Directory.Exists(sLocal) Then RaiseError(errPathNotFound, "Path not found")
            Return New Folder(System.IO.Path.GetFullPath(sLocal))
        End Function

        Public Function GetSpecialFolder(ByVal SpecialFolder As SpecialFolderConst) As Folder
            Dim sPath As String
            Select Case SpecialFolder
                Case SpecialFolderConst.TemporaryFolder
                    sPath = System.IO.Path.GetTempPath()
                Case SpecialFolderConst.SystemFolder
                    sPath = Environment.GetFolderPath(Environment.SpecialFolder.System)
                Case Else
                    sPath = Environment.GetFolderPath(Environment.SpecialFolder.Windows)
            End Select
            If String.IsNullOrEmpty(sPath) Then sPath = System.IO.Path.GetTempPath()
            Return New Folder(TrimTrailingSeparators(sPath))
        End Function

        Public Function GetFileVersion(ByVal FileName As String) As String
            Dim sLocal As String = ToLocal(FileName)
            If Not System.IO.File.Exists(sLocal) Then Return ""
            Try
                Dim v As FileVersionInfo = FileVersionInfo.GetVersionInfo(sLocal)
                Return If(v.FileVersion, "")
            Catch
                Return ""
            End Try
        End Function

        Public Sub DeleteFile(ByVal FileSpec As String, Optional ByVal Force As Boolean = False)
            Dim aFiles() As String = ExpandSpec(FileSpec, False)
            If aFiles.Length = 0 OrElse (aFiles.Length = 1 AndAlso Not System.IO.File.Exists(aFiles(0))) Then
                RaiseError(errFileNotFound, "File not found")
            End If
            For Each sFile As String In aFiles
                Dim a As FileAttributes = System.IO.File.GetAttributes(sFile)
                If (a And FileAttributes.ReadOnly) <> 0 Then
                    If Not Force Then RaiseError(errPermissionDenied, "Permission denied")
                    System.IO.File.SetAttributes(sFile, a And Not FileAttributes.ReadOnly)
                End If
                System.IO.File.Delete(sFile)
            Next
        End Sub

        Public Sub DeleteFolder(ByVal FolderSpec As String, Optional ByVal Force As Boolean = False)
            Dim aFolders() As String = ExpandSpec(TrimTrailingSeparators(FolderSpec), True)
            If aFolders.Length = 0 OrElse (aFolders.Length = 1 AndAlso Not Directory.Exists(aFolders(0))) Then
                RaiseError(errPathNotFound, "Path not found")
            End If
            For Each sFolder As String In aFolders
                Directory.Delete(sFolder, True)
            Next
        End Sub

        ' Destination: a file name, or a folder when it ends with a separator.
        Private Function TargetFor(ByVal sSourceFile As String, ByVal sDestination As String, ByVal bMany As Boolean) As String
            Dim sDest As String = ToLocal(sDestination)
            If sDest.Length > 0 AndAlso (IsSeparator(sDestination(sDestination.Length - 1)) OrElse bMany OrElse Directory.Exists(sDest)) Then
                Return System.IO.Path.Combine(sDest, System.IO.Path.GetFileName(sSourceFile))
            End If
            Return sDest
        End Function

        Public Sub CopyFile(ByVal Source As String, ByVal Destination As String, Optional ByVal OverWriteFiles As Boolean = True)
            Dim aFiles() As String = ExpandSpec(Source, False)
            If aFiles.Length = 0 OrElse (aFiles.Length = 1 AndAlso Not System.IO.File.Exists(aFiles(0))) Then
                RaiseError(errFileNotFound, "File not found")
            End If
            Dim bMany As Boolean = HasWildcards(GetFileName(Source))
            For Each sFile As String In aFiles
                Dim sTarget As String = TargetFor(sFile, Destination, bMany)
                If System.IO.File.Exists(sTarget) Then
                    If Not OverWriteFiles Then RaiseError(errFileAlreadyExists, "File already exists")
                    If (System.IO.File.GetAttributes(sTarget) And FileAttributes.ReadOnly) <> 0 Then RaiseError(errPermissionDenied, "Permission denied")
                End If
                System.IO.File.Copy(sFile, sTarget, True)
            Next
        End Sub

        Public Sub MoveFile(ByVal Source As String, ByVal Destination As String)
            Dim aFiles() As String = ExpandSpec(Source, False)
            If aFiles.Length = 0 OrElse (aFiles.Length = 1 AndAlso Not System.IO.File.Exists(aFiles(0))) Then
                RaiseError(errFileNotFound, "File not found")
            End If
            Dim bMany As Boolean = HasWildcards(GetFileName(Source))
            For Each sFile As String In aFiles
                Dim sTarget As String = TargetFor(sFile, Destination, bMany)
                If System.IO.File.Exists(sTarget) OrElse Directory.Exists(sTarget) Then RaiseError(errFileAlreadyExists, "File already exists")
                System.IO.File.Move(sFile, sTarget)
            Next
        End Sub

        Public Sub CopyFolder(ByVal Source As String, ByVal Destination As String, Optional ByVal OverWriteFiles As Boolean = True)
            Dim sSource As String = ToLocal(TrimTrailingSeparators(Source))
            If Not Directory.Exists(sSource) Then RaiseError(errPathNotFound, "Path not found")
            Dim sDest As String = ToLocal(Destination)
            If IsSeparator(Destination(Destination.Length - 1)) Then sDest = System.IO.Path.Combine(sDest, System.IO.Path.GetFileName(sSource))
            CopyTree(sSource, sDest, OverWriteFiles)
        End Sub

        Private Sub CopyTree(ByVal sSource As String, ByVal sDest As String, ByVal bOverwrite As Boolean)
            Directory.CreateDirectory(sDest)
            For Each sFile As String In Directory.GetFiles(sSource)
                Dim sTarget As String = System.IO.Path.Combine(sDest, System.IO.Path.GetFileName(sFile))
                If System.IO.File.Exists(sTarget) AndAlso Not bOverwrite Then RaiseError(errFileAlreadyExists, "File already exists")
                System.IO.File.Copy(sFile, sTarget, True)
            Next
            For Each sSub As String In Directory.GetDirectories(sSource)
                CopyTree(sSub, System.IO.Path.Combine(sDest, System.IO.Path.GetFileName(sSub)), bOverwrite)
            Next
        End Sub

        Public Sub MoveFolder(ByVal Source As String, ByVal Destination As String)
            Dim sSource As String = ToLocal(TrimTrailingSeparators(Source))
            If Not Directory.Exists(sSource) Then RaiseError(errPathNotFound, "Path not found")
            Dim sDest As String = ToLocal(Destination)
            If IsSeparator(Destination(Destination.Length - 1)) Then sDest = System.IO.Path.Combine(sDest, System.IO.Path.GetFileName(sSource))
            If Directory.Exists(sDest) OrElse System.IO.File.Exists(sDest) Then RaiseError(errFileAlreadyExists, "File already exists")
            Directory.Move(sSource, sDest)
        End Sub

        Public Function CreateFolder(ByVal Path As String) As Folder
            Dim sLocal As String = ToLocal(TrimTrailingSeparators(Path))
            If Directory.Exists(sLocal) OrElse System.IO.File.Exists(sLocal) Then RaiseError(errFileAlreadyExists, "File already exists")
            Dim sParent As String = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(sLocal))
            If Not String.IsNullOrEmpty(sParent) AndAlso Not Directory.Exists(sParent) Then RaiseError(errPathNotFound, "Path not found")
            Directory.CreateDirectory(sLocal)
            Return New Folder(System.IO.Path.GetFullPath(sLocal))
        End Function

        Public Function CreateTextFile(ByVal FileName As String, Optional ByVal Overwrite As Boolean = True, Optional ByVal Unicode As Boolean = False) As TextStream
            Dim sLocal As String = ToLocal(FileName)
            If Not Overwrite AndAlso System.IO.File.Exists(sLocal) Then RaiseError(errFileAlreadyExists, "File already exists")
            Return TextStream.OpenForWriting(sLocal, False, If(Unicode, Tristate.TristateTrue, Tristate.TristateFalse))
        End Function

        Public Function OpenTextFile(ByVal FileName As String, Optional ByVal Mode As IOMode = IOMode.ForReading, Optional ByVal Create As Boolean = False, Optional ByVal Format As Tristate = Tristate.TristateFalse) As TextStream
            Dim sLocal As String = ToLocal(FileName)
            If Not System.IO.File.Exists(sLocal) Then
                If Directory.Exists(sLocal) Then RaiseError(errPermissionDenied, "Permission denied")
                If Mode = IOMode.ForReading OrElse Not Create Then RaiseError(errFileNotFound, "File not found")
            End If
            Select Case Mode
                Case IOMode.ForReading
                    Return TextStream.OpenForReading(sLocal, Format)
                Case IOMode.ForWriting
                    Return TextStream.OpenForWriting(sLocal, False, Format)
                Case IOMode.ForAppending
                    Return TextStream.OpenForWriting(sLocal, True, Format)
                Case Else
                    RaiseError(errInvalidCall, "Invalid procedure call or argument")
                    Return Nothing
            End Select
        End Function

        Public Function GetStandardStream(ByVal StandardStreamType As Integer, Optional ByVal Unicode As Boolean = False) As TextStream
            RaiseError(errInvalidCall, "Invalid procedure call or argument")
            Return Nothing
        End Function

    End Class

    Public Class FileSystemObjectClass
        Inherits FileSystemObject
    End Class

    ' A text file opened by OpenTextFile, CreateTextFile or File.OpenAsTextStream.
    Public Class TextStream
        Implements IDisposable

        ' Reading: the whole file decoded at open, and a position in it.
        Private msText As String
        Private mnPos As Integer
        ' Writing: the file and its encoding. The file is opened for each write and closed again
        ' at once, so that no handle stays open: VB6 code often drops a stream without Close (the
        ' COM object closed its file right then), and the file is then read, moved or opened
        ' again, which an open handle would block under Mono's sharing rules.
        Private msPath As String
        Private moEncoding As Encoding
        Private mbReading As Boolean
        Private mbClosed As Boolean
        Private mnLine As Integer = 1
        Private mnColumn As Integer = 1

        Private Sub New()
        End Sub

        Friend Shared Function OpenForReading(ByVal sLocalPath As String, ByVal eFormat As Tristate) As TextStream
            Dim ts As New TextStream()
            ts.mbReading = True
            Dim aBytes() As Byte
            Using fs As New FileStream(sLocalPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete)
                Dim nLength As Integer = CInt(fs.Length)
                ReDim aBytes(nLength - 1)
                Dim nRead As Integer = 0
                Do While nRead < nLength
                    Dim n As Integer = fs.Read(aBytes, nRead, nLength - nRead)
                    If n <= 0 Then Exit Do
                    nRead += n
                Loop
            End Using
            If eFormat = Tristate.TristateTrue Then
                Dim nStart As Integer = 0
                If aBytes.Length >= 2 AndAlso aBytes(0) = &HFF AndAlso aBytes(1) = &HFE Then nStart = 2
                ts.msText = New UnicodeEncoding(False, False).GetString(aBytes, nStart, aBytes.Length - nStart)
            Else
                ts.msText = AnsiEncoding.GetString(aBytes)
            End If
            ts.mnPos = 0
            Return ts
        End Function

        Friend Shared Function OpenForWriting(ByVal sLocalPath As String, ByVal bAppend As Boolean, ByVal eFormat As Tristate) As TextStream
            Dim ts As New TextStream()
            ts.mbReading = False
            ts.moEncoding = EncodingFor(eFormat)
            ts.msPath = Path.GetFullPath(sLocalPath)
            Using fs As New FileStream(ts.msPath, If(bAppend, FileMode.Append, FileMode.Create), FileAccess.Write, FileShare.ReadWrite Or FileShare.Delete)
                If eFormat = Tristate.TristateTrue AndAlso fs.Length = 0 Then
                    ' A Unicode file written from its start gets the byte order mark.
                    fs.Write(New Byte() {&HFF, &HFE}, 0, 2)
                End If
            End Using
            Return ts
        End Function

        Private Sub CheckOpen()
            If mbClosed Then RaiseError(errBadFileMode, "Bad file mode")
        End Sub

        Private Sub CheckReading()
            CheckOpen()
            If Not mbReading Then RaiseError(errBadFileMode, "Bad file mode")
        End Sub

        Private Sub CheckWriting()
            CheckOpen()
            If mbReading Then RaiseError(errBadFileMode, "Bad file mode")
        End Sub

        ' Current line number, from 1.
        Public ReadOnly Property Line() As Integer
            Get
                CheckOpen()
                Return mnLine
            End Get
        End Property

        ' Current column number, from 1.
        Public ReadOnly Property Column() As Integer
            Get
                CheckOpen()
                Return mnColumn
            End Get
        End Property

        Public ReadOnly Property AtEndOfStream() As Boolean
            Get
                CheckReading()
                Return mnPos >= msText.Length
            End Get
        End Property

        ' True just before the end-of-line marker (or at the end of the file).
        Public ReadOnly Property AtEndOfLine() As Boolean
            Get
                CheckReading()
                If mnPos >= msText.Length Then Return True
                Dim c As Char = msText(mnPos)
                If c = ControlChars.Lf Then Return True
                If c = ControlChars.Cr AndAlso mnPos + 1 < msText.Length AndAlso msText(mnPos + 1) = ControlChars.Lf Then Return True
                Return False
            End Get
        End Property

        ' Moves the position over sText (already taken from the file), counting lines and columns.
        Private Sub Advance(ByVal nCount As Integer)
            For i As Integer = mnPos To mnPos + nCount - 1
                If msText(i) = ControlChars.Lf Then
                    mnLine += 1
                    mnColumn = 1
                Else
                    mnColumn += 1
                End If
            Next
            mnPos += nCount
        End Sub

        Public Function Read(ByVal Characters As Integer) As String
            CheckReading()
            If Characters < 0 Then RaiseError(errInvalidCall, "Invalid procedure call or argument")
            If mnPos >= msText.Length AndAlso Characters > 0 Then RaiseError(errInputPastEnd, "Input past end of file")
            Dim n As Integer = Math.Min(Characters, msText.Length - mnPos)
            Dim s As String = msText.Substring(mnPos, n)
            Advance(n)
            Return s
        End Function

        Public Function ReadLine() As String
            CheckReading()
            If mnPos >= msText.Length Then RaiseError(errInputPastEnd, "Input past end of file")
            Dim nLf As Integer = msText.IndexOf(ControlChars.Lf, mnPos)
            Dim s As String
            If nLf < 0 Then
                s = msText.Substring(mnPos)
                Advance(msText.Length - mnPos)
            Else
                s = msText.Substring(mnPos, nLf - mnPos)
                If s.EndsWith(ControlChars.Cr) Then s = s.Substring(0, s.Length - 1)
                Advance(nLf + 1 - mnPos)
            End If
            Return s
        End Function

        Public Function ReadAll() As String
            CheckReading()
            If mnPos >= msText.Length Then RaiseError(errInputPastEnd, "Input past end of file")
            Dim s As String = msText.Substring(mnPos)
            Advance(s.Length)
            Return s
        End Function

        Public Sub Skip(ByVal Characters As Integer)
            CheckReading()
            If Characters < 0 Then RaiseError(errInvalidCall, "Invalid procedure call or argument")
            If mnPos >= msText.Length AndAlso Characters > 0 Then RaiseError(errInputPastEnd, "Input past end of file")
            Advance(Math.Min(Characters, msText.Length - mnPos))
        End Sub

        Public Sub SkipLine()
            ReadLine()
        End Sub

        Private Sub WriteText(ByVal s As String)
            CheckWriting()
            If String.IsNullOrEmpty(s) Then Return
            Dim aBytes() As Byte
            Try
                aBytes = moEncoding.GetBytes(s)
            Catch ex As EncoderFallbackException
                RaiseError(errInvalidCall, "Invalid procedure call or argument")
                Return
            End Try
            Using fs As New FileStream(msPath, FileMode.Append, FileAccess.Write, FileShare.ReadWrite Or FileShare.Delete)
                fs.Write(aBytes, 0, aBytes.Length)
            End Using
            For Each c As Char In s
                If c = ControlChars.Lf Then
                    mnLine += 1
                    mnColumn = 1
                Else
                    mnColumn += 1
                End If
            Next
        End Sub

        Public Sub Write(ByVal Text As String)
            WriteText(Text)
        End Sub

        Public Sub WriteLine(Optional ByVal Text As String = "")
            WriteText(Text & ControlChars.CrLf)
        End Sub

        Public Sub WriteBlankLines(ByVal Lines As Integer)
            If Lines < 0 Then RaiseError(errInvalidCall, "Invalid procedure call or argument")
            Dim sb As New StringBuilder()
            For i As Integer = 1 To Lines
                sb.Append(ControlChars.CrLf)
            Next
            WriteText(sb.ToString())
        End Sub

        Public Sub Close()
            If mbClosed Then Return
            mbClosed = True
            msText = Nothing
        End Sub

        Private Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

    End Class

    Public Class File

        Private msPath As String

        Friend Sub New(ByVal sFullPath As String)
            msPath = sFullPath
        End Sub

        Private ReadOnly Property Info() As FileInfo
            Get
                Dim fi As New FileInfo(msPath)
                If Not fi.Exists Then RaiseError(errFileNotFound, "File not found")
                Return fi
            End Get
        End Property

        Public ReadOnly Property Path() As String
            Get
                Return msPath
            End Get
        End Property

        Public Property Name() As String
            Get
                Return System.IO.Path.GetFileName(msPath)
            End Get
            Set(ByVal value As String)
                Dim sNew As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(msPath), ToLocal(value))
                System.IO.File.Move(msPath, sNew)
                ' The object keeps pointing at the renamed file.
                msPath = sNew
            End Set
        End Property

        Public ReadOnly Property ShortName() As String
            Get
                Return Name
            End Get
        End Property

        Public ReadOnly Property ShortPath() As String
            Get
                Return Path
            End Get
        End Property

        Public ReadOnly Property Size() As Object
            Get
                ' The COM property is a Variant holding a Double when the size needs it.
                Return CDbl(Info.Length)
            End Get
        End Property

        Public ReadOnly Property DateCreated() As Date
            Get
                Return Info.CreationTime
            End Get
        End Property

        Public ReadOnly Property DateLastModified() As Date
            Get
                Return Info.LastWriteTime
            End Get
        End Property

        Public ReadOnly Property DateLastAccessed() As Date
            Get
                Return Info.LastAccessTime
            End Get
        End Property

        Public Property Attributes() As FileAttribute
            Get
                Return ToScriptingAttributes(Info.Attributes)
            End Get
            Set(ByVal value As FileAttribute)
                System.IO.File.SetAttributes(msPath, ToIOAttributes(value, Info.Attributes))
            End Set
        End Property

        Public ReadOnly Property Type() As String
            Get
                Return TypeName(msPath, False)
            End Get
        End Property

        Public ReadOnly Property ParentFolder() As Folder
            Get
                Return New Folder(System.IO.Path.GetDirectoryName(msPath))
            End Get
        End Property

        Public ReadOnly Property Drive() As Drive
            Get
                Return New Drive(System.IO.Path.GetPathRoot(msPath))
            End Get
        End Property

        Public Sub Copy(ByVal Destination As String, Optional ByVal OverWriteFiles As Boolean = True)
            Call New FileSystemObject().CopyFile(msPath, Destination, OverWriteFiles)
        End Sub

        Public Sub Move(ByVal Destination As String)
            Call New FileSystemObject().MoveFile(msPath, Destination)
        End Sub

        Public Sub Delete(Optional ByVal Force As Boolean = False)
            Call New FileSystemObject().DeleteFile(msPath, Force)
        End Sub

        Public Function OpenAsTextStream(Optional ByVal IOMode As IOMode = IOMode.ForReading, Optional ByVal Format As Tristate = Tristate.TristateFalse) As TextStream
            Return New FileSystemObject().OpenTextFile(msPath, IOMode, False, Format)
        End Function

        Public Overrides Function ToString() As String
            Return msPath
        End Function

    End Class

    Public Class Folder

        Private ReadOnly msPath As String

        Friend Sub New(ByVal sFullPath As String)
            msPath = sFullPath
        End Sub

        Private ReadOnly Property Info() As DirectoryInfo
            Get
                Dim di As New DirectoryInfo(msPath)
                If Not di.Exists Then RaiseError(errPathNotFound, "Path not found")
                Return di
            End Get
        End Property

        Public ReadOnly Property Path() As String
            Get
                Return msPath
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Dim s As String = System.IO.Path.GetFileName(TrimTrailingSeparators(msPath))
                Return If(s.Length = 0, msPath, s)
            End Get
        End Property

        Public ReadOnly Property ShortName() As String
            Get
                Return Name
            End Get
        End Property

        Public ReadOnly Property ShortPath() As String
            Get
                Return Path
            End Get
        End Property

        Public ReadOnly Property IsRootFolder() As Boolean
            Get
                Return Info.Parent Is Nothing
            End Get
        End Property

        Public ReadOnly Property ParentFolder() As Folder
            Get
                Dim p As DirectoryInfo = Info.Parent
                If p Is Nothing Then Return Nothing
                Return New Folder(p.FullName)
            End Get
        End Property

        Public Property Attributes() As FileAttribute
            Get
                Return ToScriptingAttributes(Info.Attributes)
            End Get
            Set(ByVal value As FileAttribute)
                Info.Attributes = ToIOAttributes(value, Info.Attributes) Or FileAttributes.Directory
            End Set
        End Property

        Public ReadOnly Property DateCreated() As Date
            Get
                Return Info.CreationTime
            End Get
        End Property

        Public ReadOnly Property DateLastModified() As Date
            Get
                Return Info.LastWriteTime
            End Get
        End Property

        Public ReadOnly Property DateLastAccessed() As Date
            Get
                Return Info.LastAccessTime
            End Get
        End Property

        Public ReadOnly Property Size() As Object
            Get
                Dim n As Double = 0
                For Each fi As FileInfo In Info.GetFiles("*", SearchOption.AllDirectories)
                    n += fi.Length
                Next
                Return n
            End Get
        End Property

        Public ReadOnly Property Type() As String
            Get
                Return TypeName(msPath, True)
            End Get
        End Property

        Public ReadOnly Property Drive() As Drive
            Get
                Return New Drive(System.IO.Path.GetPathRoot(msPath))
            End Get
        End Property

        Public ReadOnly Property Files() As Files
            Get
                Return New Files(Info)
            End Get
        End Property

        Public ReadOnly Property SubFolders() As Folders
            Get
                Return New Folders(Info)
            End Get
        End Property

        Public Function CreateTextFile(ByVal FileName As String, Optional ByVal Overwrite As Boolean = True, Optional ByVal Unicode As Boolean = False) As TextStream
            Return New FileSystemObject().CreateTextFile(System.IO.Path.Combine(msPath, ToLocal(FileName)), Overwrite, Unicode)
        End Function

        Public Sub Copy(ByVal Destination As String, Optional ByVal OverWriteFiles As Boolean = True)
            Call New FileSystemObject().CopyFolder(msPath, Destination, OverWriteFiles)
        End Sub

        Public Sub Move(ByVal Destination As String)
            Call New FileSystemObject().MoveFolder(msPath, Destination)
        End Sub

        Public Sub Delete(Optional ByVal Force As Boolean = False)
            Call New FileSystemObject().DeleteFolder(msPath, Force)
        End Sub

        Public Overrides Function ToString() As String
            Return msPath
        End Function

    End Class

    ' The files of a folder, in name order.
    Public Class Files
        Implements IEnumerable

        Private ReadOnly moItems As New List(Of File)

        Friend Sub New(ByVal di As DirectoryInfo)
            Dim a() As FileInfo = di.GetFiles()
            Array.Sort(a, Function(x, y) String.Compare(x.Name, y.Name, StringComparison.OrdinalIgnoreCase))
            For Each fi As FileInfo In a
                moItems.Add(New File(fi.FullName))
            Next
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return moItems.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Key As Object) As File
            Get
                For Each f As File In moItems
                    If String.Equals(f.Name, CStr(Key), StringComparison.OrdinalIgnoreCase) Then Return f
                Next
                RaiseError(errFileNotFound, "File not found")
                Return Nothing
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return moItems.GetEnumerator()
        End Function

    End Class

    ' The subfolders of a folder, in name order.
    Public Class Folders
        Implements IEnumerable

        Private ReadOnly moParent As DirectoryInfo
        Private ReadOnly moItems As New List(Of Folder)

        Friend Sub New(ByVal di As DirectoryInfo)
            moParent = di
            Dim a() As DirectoryInfo = di.GetDirectories()
            Array.Sort(a, Function(x, y) String.Compare(x.Name, y.Name, StringComparison.OrdinalIgnoreCase))
            For Each d As DirectoryInfo In a
                moItems.Add(New Folder(d.FullName))
            Next
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return moItems.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Key As Object) As Folder
            Get
                For Each f As Folder In moItems
                    If String.Equals(f.Name, CStr(Key), StringComparison.OrdinalIgnoreCase) Then Return f
                Next
                RaiseError(errPathNotFound, "Path not found")
                Return Nothing
            End Get
        End Property

        Public Function Add(ByVal Name As String) As Folder
            Dim f As Folder = New FileSystemObject().CreateFolder(System.IO.Path.Combine(moParent.FullName, ToLocal(Name)))
            moItems.Add(f)
            Return f
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return moItems.GetEnumerator()
        End Function

    End Class

    Public Class Drive

        Private ReadOnly msRoot As String

        Friend Sub New(ByVal sRoot As String)
            msRoot = If(String.IsNullOrEmpty(sRoot), System.IO.Path.GetPathRoot(System.IO.Path.GetFullPath(".")), sRoot)
        End Sub

        Private ReadOnly Property Info() As DriveInfo
            Get
                Return New DriveInfo(msRoot)
            End Get
        End Property

        Public ReadOnly Property Path() As String
            Get
                Return TrimTrailingSeparators(msRoot)
            End Get
        End Property

        Public ReadOnly Property DriveLetter() As String
            Get
                If msRoot.Length >= 2 AndAlso msRoot(1) = ":"c Then Return msRoot.Substring(0, 1)
                Return ""
            End Get
        End Property

        Public ReadOnly Property IsReady() As Boolean
            Get
                Return Directory.Exists(msRoot)
            End Get
        End Property

        Public ReadOnly Property RootFolder() As Folder
            Get
                Return New Folder(msRoot)
            End Get
        End Property

        Public ReadOnly Property AvailableSpace() As Object
            Get
                Return CDbl(Info.AvailableFreeSpace)
            End Get
        End Property

        Public ReadOnly Property FreeSpace() As Object
            Get
                Return CDbl(Info.TotalFreeSpace)
            End Get
        End Property

        Public ReadOnly Property TotalSize() As Object
            Get
                Return CDbl(Info.TotalSize)
            End Get
        End Property

        Public ReadOnly Property DriveType() As DriveTypeConst
            Get
                Select Case Info.DriveType
                    Case IO.DriveType.Removable : Return DriveTypeConst.Removable
                    Case IO.DriveType.Fixed : Return DriveTypeConst.Fixed
                    Case IO.DriveType.Network : Return DriveTypeConst.Remote
                    Case IO.DriveType.CDRom : Return DriveTypeConst.CDRom
                    Case IO.DriveType.Ram : Return DriveTypeConst.RamDisk
                    Case Else : Return DriveTypeConst.UnknownType
                End Select
            End Get
        End Property

        Public ReadOnly Property FileSystem() As String
            Get
                Return Info.DriveFormat
            End Get
        End Property

        Public ReadOnly Property VolumeName() As String
            Get
                Return Info.VolumeLabel
            End Get
        End Property

        Public ReadOnly Property ShareName() As String
            Get
                Return ""
            End Get
        End Property

        Public ReadOnly Property SerialNumber() As Integer
            Get
                Return 0
            End Get
        End Property

    End Class

    ' All drives of the machine.
    Public Class Drives
        Implements IEnumerable

        Private ReadOnly moItems As New List(Of Drive)

        Friend Sub New()
            For Each di As DriveInfo In DriveInfo.GetDrives()
                moItems.Add(New Drive(di.RootDirectory.FullName))
            Next
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return moItems.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Key As Object) As Drive
            Get
                For Each d As Drive In moItems
                    If String.Equals(d.Path, CStr(Key), StringComparison.OrdinalIgnoreCase) OrElse String.Equals(d.DriveLetter, CStr(Key), StringComparison.OrdinalIgnoreCase) Then Return d
                Next
                RaiseError(68, "Device unavailable")
                Return Nothing
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return moItems.GetEnumerator()
        End Function

    End Class

End Namespace
