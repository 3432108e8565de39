' Stand-in for the Microsoft Scripting Runtime (scrrun.dll, COM, used through its interop assembly
' "Scripting"): FileSystemObject, TextStream, File, Folder, Drive, Files and the enums, with the
' members that the files call, written over System.IO so that the files really are read and written.
'
' Rules kept from the COM original:
' - TextStream writes CRLF after each line; ReadLine ends a line at LF and drops a CR just before
'   it (a CR alone does not end a line); Line counts as the original does.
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
        Directory = 16
        Archive = 32
        Compressed = 2048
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

        ' The files a source spec names: a plain path, or wildcards in its last part.
        Friend Function ExpandSpec(ByVal sSpec As String) As String()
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

    End Module

    ' The FileSystemObject (an interface with the coclass FileSystemObjectClass in the interop
    ' assembly; here both are classes, and New works on either).
    Public Class FileSystemObject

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

        Public Sub DeleteFile(ByVal FileSpec As String, Optional ByVal Force As Boolean = False)
            Dim aFiles() As String = ExpandSpec(FileSpec)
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

        ' Destination: a file name, or a folder when it ends with a separator.
        Private Function TargetFor(ByVal sSourceFile As String, ByVal sDestination As String, ByVal bMany As Boolean) As String
            Dim sDest As String = ToLocal(sDestination)
            If sDest.Length > 0 AndAlso (IsSeparator(sDestination(sDestination.Length - 1)) OrElse bMany OrElse Directory.Exists(sDest)) Then
                Return System.IO.Path.Combine(sDest, System.IO.Path.GetFileName(sSourceFile))
            End If
            Return sDest
        End Function

        Public Sub CopyFile(ByVal Source As String, ByVal Destination As String, Optional ByVal OverWriteFiles As Boolean = True)
            Dim aFiles() As String = ExpandSpec(Source)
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
            Dim aFiles() As String = ExpandSpec(Source)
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

    End Class

    Public Class FileSystemObjectClass
        Inherits FileSystemObject
    End Class

    ' A text file opened by OpenTextFile or CreateTextFile.
    Public Class TextStream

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

        ' Moves the position nCount characters on in msText (already taken from the file), counting lines.
        Private Sub Advance(ByVal nCount As Integer)
            For i As Integer = mnPos To mnPos + nCount - 1
                If msText(i) = ControlChars.Lf Then
                    mnLine += 1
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

    End Class

    Public Class File

        Private ReadOnly msPath As String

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

        Public ReadOnly Property Name() As String
            Get
                Return System.IO.Path.GetFileName(msPath)
            End Get
        End Property

        Public ReadOnly Property Size() As Object
            Get
                ' The COM property is a Variant holding a Double when the size needs it.
                Return CDbl(Info.Length)
            End Get
        End Property

        Public ReadOnly Property DateLastModified() As Date
            Get
                Return Info.LastWriteTime
            End Get
        End Property

        Public ReadOnly Property Attributes() As FileAttribute
            Get
                Return ToScriptingAttributes(Info.Attributes)
            End Get
        End Property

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

        Public ReadOnly Property Attributes() As FileAttribute
            Get
                Return ToScriptingAttributes(Info.Attributes)
            End Get
        End Property

        Public ReadOnly Property Files() As Files
            Get
                Return New Files(Info)
            End Get
        End Property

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

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return moItems.GetEnumerator()
        End Function

    End Class

    ' Only declared by the files (and set to Nothing); nothing creates one.
    Public Class Drive
    End Class

End Namespace
