' Finds files and folders that match path patterns, checks an output filename before it is
' written, and sorts file types into two groups. FindFiles splits a pattern at its last backslash
' and treats runs of £ or § in the file name or in a folder name as variable letters. It
' enumerates the candidate folders with Dir and asks ListFiles for the files. It returns a
' String(1, n) array: slot 0 holds the full path and slot 1 holds the text that filled the
' pattern's variable part. ListFiles_OLD walks a folder through the declared
' FindFirstFile/FindNextFile calls, while ListFiles uses My.Computer.FileSystem.GetFiles.
' CheckFilename may delete an existing file, after an optional Yes/No prompt.
Option Strict Off
Option Explicit On

Imports System.IO
Imports VB = Microsoft.VisualBasic
Module Utils

    ' ----- FILE-SHELL
    Public Structure WIN32_FIND_DATA
        ''' <summary>
        ''' Fields follow the Win32 find-data layout in order, so FindFirstFile and FindNextFile can
        ''' fill this structure directly; ListFiles_OLD compares this attribute value with 16.
        ''' </summary>
        Dim dwFileAttributes As Integer
        Dim ftCreationTime As FILETIME
        Dim ftLastAccessTime As FILETIME
        Dim ftLastWriteTime As FILETIME
        Dim nFileSizeHigh As Integer
        Dim nFileSizeLow As Integer
        Dim dwReserved0 As Integer
        Dim dwReserved1 As Integer
        ''' <summary>
        ''' A fixed 260-character buffer (MAX_PATH) holding a null-terminated name, so readers must
        ''' cut it at the first vbNullChar.
        ''' </summary>
        <VBFixedString(260), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=260)> Dim cFileName() As Char
        <VBFixedString(14), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=14)> _
        Dim cAlternate() As Char
    End Structure

    ''' <summary>
    ''' A 64-bit file time held as two 32-bit halves, low part first.
    ''' </summary>
    Public Structure FILETIME

        Dim dwLowDateTime As Integer

        Dim dwHighDateTime As Integer

    End Structure


    Public Structure SECURITY_ATTRIBUTES
        Dim nLength As Integer
        Dim lpSecurityDescriptor As Integer
        Dim bInheritHandle As Integer
    End Structure

    ''' <summary>
    ''' The A aliases are the ANSI entry points, and a Declare without a charset marshals String
    ''' arguments as ANSI, so paths pass through the system ANSI code page.
    ''' </summary>
    Public Declare Function CopyFile Lib "kernel32" Alias "CopyFileA" (ByVal lpExistingFileName As String, ByVal lpNewFileName As String, ByVal bFailIfExists As Integer) As Integer
    Public Declare Function GetFileAttributes Lib "kernel32" Alias "GetFileAttributesA" (ByVal lpFileName As String) As Integer
Public Declare Function FindClose Lib "kernel32" (ByVal hFindFile As Integer) As Integer
Public Declare Function FindFirstFile Lib "kernel32" Alias "FindFirstFileA" (ByVal lpFileName As String, ByRef lpFindFileData As WIN32_FIND_DATA) As Integer
Public Declare Function FindNextFile Lib "kernel32" Alias "FindNextFileA" (ByVal hFindFile As Integer, ByRef lpFindFileData As WIN32_FIND_DATA) As Integer
    Public Declare Function LockWindowUpdate Lib "user32" (ByVal hwndLock As Integer) As Integer
    Public Declare Function CreateDirectory Lib "kernel32" Alias "CreateDirectoryA" (ByVal lpPathName As String, ByRef lpSecurityAttributes As SECURITY_ATTRIBUTES) As Integer
    ''' <summary>
    ''' Compared with the Integer handle from FindFirstFile; the Short widens to -1, the failure
    ''' value that ListFiles_OLD checks.
    ''' </summary>
    Public Const INVALID_HANDLE_VALUE As Short = -1
    Public Const MAX_PATH As Short = 260
    ' File and Directory Attributes
    ' From winnt.h
    Public Const FILE_ATTRIBUTE_READONLY As Integer = &H1        '  0x00000001  
    Public Const FILE_ATTRIBUTE_HIDDEN As Integer = &H2        '  0x00000002  
    Public Const FILE_ATTRIBUTE_SYSTEM As Integer = &H4        '  0x00000004  
    ''' <summary>
    ''' Attribute values combine these flags with Or, so a single flag is tested by masking with
    ''' And; FindFiles masks with FileAttribute.Directory, which has the same value 16.
    ''' </summary>
    Public Const FILE_ATTRIBUTE_DIRECTORY As Integer = &H10       '  0x00000010  
    Public Const FILE_ATTRIBUTE_ARCHIVE As Integer = &H20       '  0x00000020  
    Public Const FILE_ATTRIBUTE_NORMAL As Integer = &H80       '  0x00000080  
    Public Const FILE_ATTRIBUTE_TEMPORARY As Integer = &H100      '  0x00000100  
Public Const FILE_ATTRIBUTE_COMPRESSED As Integer = &H800      '  0x00000800  

    ''' <summary>
    ''' Window style bits for the GWL_STYLE slot; among the WS and GWL constants only GWL_STYLE is
    ''' public.
    ''' </summary>
    Private Const WS_BORDER As Integer = &H800000
    Private Const WS_CAPTION As Integer = &HC00000 '  WS_BORDER Or WS_DLGFRAME 
    Private Const WS_CHILD As Integer = &H40000000
    Private Const WS_CHILDWINDOW As Integer = (WS_CHILD)
    Private Const WS_CLIPCHILDREN As Integer = &H2000000
    Private Const WS_CLIPSIBLINGS As Integer = &H4000000
    Private Const WS_DISABLED As Integer = &H8000000
    Private Const WS_DLGFRAME As Integer = &H400000
    Private Const WS_EX_ACCEPTFILES As Integer = &H10
    Private Const WS_EX_DLGMODALFRAME As Integer = &H1
    Private Const WS_EX_NOPARENTNOTIFY As Integer = &H4
    Private Const WS_EX_TOPMOST As Integer = &H8
    Private Const WS_EX_TRANSPARENT As Integer = &H20
    Private Const WS_GROUP As Integer = &H20000
    Private Const WS_HSCROLL As Integer = &H100000
    Private Const WS_MINIMIZE As Integer = &H20000000
    Private Const WS_ICONIC As Integer = WS_MINIMIZE
    Private Const WS_MAXIMIZE As Integer = &H1000000
    Private Const WS_MAXIMIZEBOX As Integer = &H10000
    Private Const WS_MINIMIZEBOX As Integer = &H20000
    Private Const WS_OVERLAPPED As Integer = &H0
    Private Const WS_SYSMENU As Integer = &H80000
    Private Const WS_THICKFRAME As Integer = &H40000
    Private Const WS_OVERLAPPEDWINDOW As Boolean = (WS_OVERLAPPED Or WS_CAPTION Or WS_SYSMENU Or WS_THICKFRAME Or WS_MINIMIZEBOX Or WS_MAXIMIZEBOX)
    Private Const WS_POPUP As Integer = &H80000000
    Private Const WS_POPUPWINDOW As Boolean = (WS_POPUP Or WS_BORDER Or WS_SYSMENU)
    Private Const WS_SIZEBOX As Integer = WS_THICKFRAME
    Private Const WS_TABSTOP As Integer = &H10000
    Private Const WS_TILED As Integer = WS_OVERLAPPED
    Private Const WS_TILEDWINDOW As Boolean = (WS_OVERLAPPED Or WS_CAPTION Or WS_SYSMENU Or WS_THICKFRAME Or WS_MINIMIZEBOX Or WS_MAXIMIZEBOX)
    Private Const WS_VISIBLE As Integer = &H10000000
    Private Const WS_VSCROLL As Integer = &H200000
    Private Const GWL_EXSTYLE As Short = (-20)
    Private Const GWL_HINSTANCE As Short = (-6)
    Private Const GWL_HWNDPARENT As Short = (-8)
    Private Const GWL_ID As Short = (-12)
    Public Const GWL_STYLE As Short = (-16)
    Private Const GWL_USERDATA As Short = (-21)
    Private Const GWL_WNDPROC As Short = (-4)

    ''' <summary>
    ''' Resolves a pattern whose file name or one folder name may hold runs of £ or §, or a *
    ''' wildcard. The branches are tried in this order: £ in the folders, £ in the file name, § in
    ''' the file name, § in the folders, * in the file name, then a literal name. sFilename is only
    ''' read, never written back.
    ''' </summary>
    Public Function FindFiles(ByRef sFilename As String) As String(,)

        ' Only the §-folder branch uses this, to test one composed path with FileExists.
        Dim oFs As New Scripting.FileSystemObject

        Dim sParentPath As String

        Dim sFileInDir As String

        Dim sDrivename As String

        Dim sPrePath As String

        Dim iPathDepth As Short

        Dim sPath As String

        Dim sSpesificDirPattern As String

        Dim sSpesificDirPattern1 As String

        Dim sSpesificDirPattern2 As String

        Dim sSpesificDirName As String

        Dim iLengthOfSpesificDirName As Short

        Dim sLegalFixedChars As String = ""

        Dim iLengthOfLegalFixedChars As Short

        Dim sUpperLeftPartOfFilename As String

        Dim sModFilename As String

        Dim sNEWFilename As String
        'Major enhancement to support pattern with § instead of £
        ' enables 1024 possible letters to be used
        Dim iPosOfFirstDupSign As Short

        Dim iNoOfLastDupSigns As Short

        Dim bExit As Boolean

        Dim bFixedName As Boolean

        Dim bSlash As Boolean

        Dim lStringPosition As Short

        Dim sSecondFilename As String
        'First version of FindFiles only supported one £
        'Later versions handles filenames with more than one £
        Dim sUpperPathAndFirstPartOfFilename As String

        'Generic * above FixedFilename
        Dim sFilenameAndTrailingPath As String

        Dim bGenericUpperPath As Boolean

        Dim iCount As Short

        Dim vArray As Object

        ' Rows sit in the second dimension because ReDim Preserve can only resize the last
        ' dimension; slot 0 is the full path and slot 1 the variable text.
        Dim aFilesPath As String(,)

        Dim aFilesSubPath As String(,)

        Dim x, y As Short

        Dim iPos As Short

        Dim iPos2 As Short

        Dim bContinue As Boolean

        Dim sFileNameInDir As String

        Dim i As Short

        Dim iLastSubFolderLen As Short

        Dim sFilesInDir As String

        Dim sLastSubfolder As String

        Dim iLastChar As Short

        Dim aDirArray As String()

        Dim aFileDetailsArray As String(,)

        Dim j As Short

        Dim sFullPath As String

        Dim k As Short

        Dim bDirectories As Boolean

        Dim sFixedTrailingPath As String = ""

        'Parse the filename
        '1.
        'Temppath is "go back" (the path) from the last backslash in sFilename
        'Returns the path up to the backslash
        sParentPath = VB.Left(sFilename, InStrRev(sFilename, "\"))
        ' For "C:\in\pre£££.txt" this gives sParentPath "C:\in\" (trailing backslash kept) and
        ' sFileInDir "pre£££.txt"; with no backslash at all, the parent is empty and the whole
        ' string is the name.
        sFileInDir = VB.Right(sFilename, Len(sFilename) - InStrRev(sFilename, "\")) 'Returns the filename
        ' Length of the whole pattern; the § file-name, §-folder, * and literal branches pass this
        ' on, while the £ file-name branch replaces it before its ListFiles call.
        iLastChar = CShort(Len(sFilename))
        ' A * anywhere in the pattern, folder part included, sets this; in the §-folder branch it
        ' chooses a ListFiles listing over a single FileExists test.
        If InStr(sFilename, "*") Then
            'Check if we want to return only directories
            bDirectories = True
        Else
            bDirectories = False
        End If

        'Added the support for letter patterns also on directory names
        'Before this update it was only support directory names without patterns
        'Now it is possible to have patterns in both filenames and directory names
        If InStr(sParentPath, "£") <> 0 Then

            ' The last folder name is the pattern. For "C:\data\in£££x\*.txt" the steps give sPath
            ' "in£££x", search root "C:\data\", prefix "IN" and suffix "X". Matching checks only
            ' prefix and suffix, case-insensitively, not length, so "inx" and "in12345x" match as
            ' well.
            sUpperPathAndFirstPartOfFilename = VB.Left(sParentPath, Len(sParentPath) - 1)
            sPath = VB.Right(sUpperPathAndFirstPartOfFilename, Len(sUpperPathAndFirstPartOfFilename) - InStrRev(sUpperPathAndFirstPartOfFilename, "\"))
            sUpperPathAndFirstPartOfFilename = VB.Left(sUpperPathAndFirstPartOfFilename, InStrRev(sUpperPathAndFirstPartOfFilename, "\"))

            sSpesificDirName = UCase(VB.Left(sPath, InStr(sPath, "£") - 1))
            'to be used shortly
            iLengthOfSpesificDirName = CShort(Len(sSpesificDirName))

            sLegalFixedChars = UCase(VB.Right(sPath, Len(sPath) - InStrRev(sPath, "£")))
            iLengthOfLegalFixedChars = CShort(Len(sLegalFixedChars))

            ' Dir with the Directory attribute also returns ordinary files, hence the GetAttr
            ' test; "." and ".." are skipped.
            sFullPath = Dir(sUpperPathAndFirstPartOfFilename, FileAttribute.Directory)
            k = 0
            While sFullPath <> ""
                If sFullPath <> "." Then
                    If sFullPath <> ".." Then
                        If (GetAttr(sUpperPathAndFirstPartOfFilename & "\" & sFullPath) And FileAttribute.Directory) <> 0 AndAlso UCase(VB.Left(sFullPath, iLengthOfSpesificDirName)) = sSpesificDirName AndAlso UCase(VB.Right(sFullPath, iLengthOfLegalFixedChars)) = sLegalFixedChars Then
                            ' aDirArray stays unassigned when no folder matches, and the loop
                            ' below runs only when vb_Utils.Array_IsEmpty reports it filled.
                            ReDim Preserve aDirArray(k)
                            aDirArray(k) = sUpperPathAndFirstPartOfFilename & sFullPath
                            k = CShort(k + 1)
                        End If
                    End If
                End If
                sFullPath = Dir()
            End While

            'If there are directories
            k = 0

            If Not vb_Utils.Array_IsEmpty(aDirArray) Then
                For j = 0 To UBound(aDirArray) Step 1 ' For each subfolder
                    sFullPath = Dir(aDirArray(j) & "\" & sFileInDir, FileAttribute.Normal)
                    Do While sFullPath <> ""
                        sFilesInDir = aDirArray(j) & "\" & sFullPath

                        ' Dir keeps a single enumeration, so every matching subfolder was
                        ' collected into aDirArray before this inner Dir call starts a new one;
                        ' calling Dir inside the folder loop would end that loop early.
                        If Not (GetAttr(sFilesInDir) And FileAttribute.Directory) Then
                            ' Slot 1 gets the whole matched folder name, e.g. "in001x" for
                            ' "C:\data\in001x\a.txt", not only the letters the £ signs stood for.
                            ReDim Preserve aFilesPath(1, k)
                            aFilesPath(0, k) = sFilesInDir
                            aFilesPath(1, k) = Mid(aDirArray(j), InStrRev(aDirArray(j), "\") + 1)
                            k = CShort(k + 1)
                        End If
                        sFullPath = Dir()
                    Loop
                Next j
            End If
            FindFiles = VB.Compatibility.VB6.CopyArray(aFilesPath)

        Else

            ' Each £ becomes *, so "pre£££.txt" under "C:\in\" becomes "pre***.txt"; iLastChar is
            ' the match length without the £ signs: 6 + 7 = 13.
            If InStr(sFileInDir, "£") <> 0 Then

                'Return full paths with filenames.
                iPos = InStr(sFileInDir, "£") 'The position of the first £ in sNewFileName (because sFilenames only contains £'s)
                ' This is the pattern's full length less its £ signs.
                iLastChar = CShort(Len(sParentPath) + Len(Replace(sFileInDir, "£", "")))
                sFileInDir = Replace(sFileInDir, "£", "*")
                ' GetFiles treats *** as a single *, so the variable part can be any length;
                ' "pre1.txt" matches as well as "pre123.txt".
                aFilesPath = ListFiles(sParentPath, sFileInDir, iLastChar, True)
                If Not vb_Utils.Array_IsEmpty(aFilesPath) Then
                    ' The slice starts at the first £ position inside the full path and takes
                    ' whatever length exceeds the fixed characters: "C:\in\pre123.txt" (16
                    ' characters) gives Mid(path, 6 + 4, 16 - 13) = "123".
                    For k = 0 To UBound(aFilesPath, 2) Step 1
                        'Populate the second dimension of the array aFilesPath with only filenames (no subfolders).
                        aFilesPath(1, k) = Mid(aFilesPath(0, k), Len(sParentPath) + iPos, Len(aFilesPath(0, k)) - iLastChar)
                    Next k
                End If
                FindFiles = VB.Compatibility.VB6.CopyArray(aFilesPath)


            ElseIf InStr(sFileInDir, "§") <> 0 Then
                'Major enhancement to support pattern with § instead of £
                'Allows 1024 possible letters in file/foldernames
                'Find the first § sign and store position in variable
                iPos = InStr(sFileInDir, "§")
                'Find the number of §-signs
                x = 1
                ' Counts the run of § that starts at the first one; Mid past the end returns "",
                ' which stops the loop. bExit stays True while counting goes on.
                bExit = True
                Do While bExit
                    'Check next signs for ongoing §
                    If Mid(sFileInDir, iPos + x, 1) = "§" Then
                        x = CShort(x + 1)
                    Else
                        bExit = False
                    End If
                Loop
                'Replace the § with *
                sFileInDir = Replace(sFileInDir, New String("§"c, x), "*")
                ' Replace turned every occurrence of x consecutive § signs into one *, e.g.
                ' "ab§§§.dat" into "ab*.dat".
                aFilesPath = ListFiles(sParentPath, sFileInDir, iLastChar, bDirectories)
                If Not vb_Utils.Array_IsEmpty(aFilesPath) Then
                    ' Slot 1 takes exactly x characters from where the run started: under
                    ' "C:\in\", "C:\in\ab123.dat" gives Mid(path, 6 + 3, 3) = "123", and a longer
                    ' match such as "ab12345.dat" still yields "123".
                    For k = 0 To UBound(aFilesPath, 2) Step 1
                        'Populate the second dimension of the array aFilesPath with only filenames (no subfolders).
                        aFilesPath(1, k) = Mid(aFilesPath(0, k), Len(sParentPath) + iPos, x)
                    Next k
                End If
                FindFiles = VB.Compatibility.VB6.CopyArray(aFilesPath)

            ElseIf InStr(sParentPath, "§") <> 0 Then
                'If there is a letterpattern in Directory-structure preceeding the filename

                'Four possibilities : 
                'sFilename = "H:\TEMP\Bankperfektinnfil\products\00£££middle\12*.in"
                '=======================================================================================
                'or like this
                'sFilename = "H:\Sjekkliste\upgrade\namepattern£test\*.txt"
                '=======================================================================================
                'or sort of both - with §-signs in first folder, fixed name as last folder
                'sFilename = "H:\Sjekkliste\prefixtest§§§\*.txt"
                '=======================================================================================
                'or like this (pattern both in filename and folder)
                'sFilename = "H:\Sjekkliste\culture§§d\pre£££post.txt"

                sUpperPathAndFirstPartOfFilename = VB.Left(sParentPath, Len(sParentPath) - 1)


                ' Everything from the first § onward with the § signs removed:
                ' "H:\a\pre§§§\fix\*.txt" gives "\fix\*.txt". Two backslashes there mean a
                ' fixed-name folder follows the § folder.
                sModFilename = Mid(sFilename, InStr(sFilename, "§"))
                sModFilename = Replace(sModFilename, "§", "")
                'there must be atleast one backslash.
                If Len(sModFilename) - Len(Replace(sModFilename, "\", "")) > 1 Then
                    'i.e. there is at least one legal named folder
                    'copy the right part of filename thats not to be mod. ex. sStart12.in
                    sFileInDir = Mid(sModFilename, 2)

                    ' Tracing "H:\a\pre§§§\fix\*.txt": sFileInDir becomes "fix\*.txt", the first
                    ' and last § sit at positions 9 and 11, sModFilename shrinks to "\fix", and
                    ' removing it leaves "H:\a\pre§§§", whose last part is 6 characters long.
                    sPath = VB.Right(sUpperPathAndFirstPartOfFilename, Len(sUpperPathAndFirstPartOfFilename) - InStrRev(sUpperPathAndFirstPartOfFilename, "\"))

                    iPosOfFirstDupSign = CShort(InStr(sFilename, "§"))
                    iNoOfLastDupSigns = CShort(InStrRev(sFilename, "§"))
                    'Remove the legal part of the foldername
                    sModFilename = VB.Left(sModFilename, InStrRev(sModFilename, "\") - 1)
                    sUpperPathAndFirstPartOfFilename = Replace(sUpperPathAndFirstPartOfFilename, sModFilename, "")

                    iLastSubFolderLen = CShort(Len(Mid(sUpperPathAndFirstPartOfFilename, InStrRev(sUpperPathAndFirstPartOfFilename, "\") + 1)))

                    'Set the specificName of the last Subdir.
                    If InStr(sUpperPathAndFirstPartOfFilename, "\") > 0 Then
                        ' In the trace this is "fix\", which is handed to ListFiles so listings
                        ' look inside the fixed folder.
                        sFixedTrailingPath = VB.Left(sFileInDir, InStr(sFileInDir, "\"))
                    End If
                    sPath = Replace(sFilename, sModFilename, "")
                    ' In the trace the search root becomes "H:\a\" and the prefix "PRE";
                    ' sLegalFixedChars keeps its initial "" with length 0, so any suffix matches.
                    sUpperPathAndFirstPartOfFilename = VB.Left(sUpperPathAndFirstPartOfFilename, InStrRev(sUpperPathAndFirstPartOfFilename, "\"))
                    sModFilename = VB.Left(sFilename, InStr(sFilename, "§") - 1)
                    sSpesificDirName = UCase(Mid(sModFilename, InStrRev(sModFilename, "\") + 1))
                    iLengthOfSpesificDirName = CShort(Len(sSpesificDirName))
                Else
                    'there is only one backslash and 1 legal name.
                    sPath = VB.Right(sUpperPathAndFirstPartOfFilename, Len(sUpperPathAndFirstPartOfFilename) - InStrRev(sUpperPathAndFirstPartOfFilename, "\"))
                    'Destroy the last dir from the parent path, ex. h:\temp will be H:\
                    sUpperPathAndFirstPartOfFilename = VB.Left(sUpperPathAndFirstPartOfFilename, InStrRev(sUpperPathAndFirstPartOfFilename, "\"))
                    ' For "H:\Sjekkliste\prefixtest§§§\*.txt" the root is "H:\Sjekkliste\", the
                    ' prefix "PREFIXTEST", the suffix empty and the required folder length 13.
                    ' iPosOfFirstDupSign stays 0 here, which selects the folder-name slices below.
                    sSpesificDirName = UCase(VB.Left(sPath, InStr(sPath, "§") - 1))
                    iLengthOfSpesificDirName = CShort(Len(sSpesificDirName))
                    sLegalFixedChars = UCase(VB.Right(sPath, Len(sPath) - InStrRev(sPath, "§")))
                    iLengthOfLegalFixedChars = CShort(Len(sLegalFixedChars))
                    iLastSubFolderLen = CShort(Len(sPath))
                End If
                ' iCount indexes rows added in directory mode and k indexes rows added in file
                ' mode; bDirectories is fixed for the call, so only one of them is used.
                iCount = -1
                sFullPath = Dir(sUpperPathAndFirstPartOfFilename, FileAttribute.Directory)
                k = 0


                Do While sFullPath <> ""
                    If sFullPath <> "." Then
                        If sFullPath <> ".." Then
                            If (GetAttr(sUpperPathAndFirstPartOfFilename & sFullPath) And FileAttribute.Directory) = FileAttribute.Directory Then
                                ' Unlike the £ folder branch, a candidate must also have exactly
                                ' the pattern's length, so each § stands for one character.
                                If Len(sFullPath) = iLastSubFolderLen Then
                                    If UCase(VB.Left(sFullPath, iLengthOfSpesificDirName)) = sSpesificDirName Then
                                        If UCase(VB.Right(sFullPath, iLengthOfLegalFixedChars)) = sLegalFixedChars Then
                                            sFilesInDir = sUpperPathAndFirstPartOfFilename & sFullPath & "\" & sFileInDir

                                            ' In directory mode, ListFiles runs inside each
                                            ' matching folder, and each folder's results are
                                            ' appended after the rows already stored.
                                            If bDirectories Then
                                                'We want only directories
                                                aFilesSubPath = ListFiles(sUpperPathAndFirstPartOfFilename & sFullPath & "\", sFileInDir, iLastChar, bDirectories, sFixedTrailingPath)
                                                If Not vb_Utils.Array_IsEmpty(aFilesSubPath) Then
                                                    ' Grows the array to fit the earlier rows plus this
                                                    ' folder's: with iCount 4 (five rows) and three new
                                                    ' results, the upper bound becomes 2 + 1 + 4 = 7.
                                                    ReDim Preserve aFilesPath(1, UBound(aFilesSubPath, 2) + 1 + iCount)
                                                    For i = 0 To UBound(aFilesSubPath, 2) Step 1 ' For each directory found, redim the array and populate it
                                                        iCount = CShort(iCount + 1)
                                                        aFilesPath(0, iCount) = aFilesSubPath(0, i)
                                                        If iPosOfFirstDupSign > 0 Then
                                                            ' A matching folder has the pattern's prefix and
                                                            ' length, so the § positions line up with the found
                                                            ' path: "H:\a\pre123\fix\..." gives Mid(path, 9, 11
                                                            ' - 9 + 1) = "123".
                                                            aFilesPath(1, iCount) = Mid(aFilesSubPath(0, i), iPosOfFirstDupSign, iNoOfLastDupSigns - iPosOfFirstDupSign + 1)
                                                        Else
                                                            ' With no § position recorded, slot 1 holds the
                                                            ' whole folder name.
                                                            aFilesPath(1, iCount) = sFullPath
                                                        End If
                                                    Next i
                                                End If
                                            Else
                                                ' File mode tests one composed path, so sFileInDir
                                                ' is a literal name here; a * anywhere would have
                                                ' set bDirectories.
                                                If oFs.FileExists(sFilesInDir) Then
                                                    'If there are files
                                                    ReDim Preserve aFilesPath(1, k)
                                                    aFilesPath(0, k) = sFilesInDir

                                                    If iPosOfFirstDupSign > 0 Then
                                                        aFilesPath(1, k) = Mid(sFilesInDir, iPosOfFirstDupSign, iNoOfLastDupSigns - iPosOfFirstDupSign + 1)
                                                    Else
                                                        ' The variable letters sit between prefix and
                                                        ' suffix: for "ab§§§cd", a folder "ab123cd" gives
                                                        ' Mid(name, 2 + 1, 7 - 2 - 2) = "123".
                                                        aFilesPath(1, k) = Mid(sFullPath, iLengthOfSpesificDirName + 1, iLastSubFolderLen - iLengthOfSpesificDirName - iLengthOfLegalFixedChars)
                                                    End If
                                                    k = CShort(k + 1)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    sFullPath = Dir()
                Loop
                FindFiles = VB.Compatibility.VB6.CopyArray(aFilesPath)
                ' This branch releases oFs itself and returns early, skipping the shared tail
                ' below.
                If Not (oFs Is Nothing) Then oFs = Nothing
                Exit Function

            ElseIf InStr(sFileInDir, "*") <> 0 Then
                'Just return the filenames
                aFilesPath = ListFiles(sParentPath, sFileInDir, iLastChar, bDirectories)
                ' A plain * pattern has no variable letters to report, so slot 1 is cleared on
                ' each row.
                If Not vb_Utils.Array_IsEmpty(aFilesPath) Then
                    For k = 0 To UBound(aFilesPath, 2) Step 1
                        aFilesPath(1, k) = ""
                    Next k
                End If
                FindFiles = VB.Compatibility.VB6.CopyArray(aFilesPath)
            Else
                'If no wildcard in path name
                aFilesPath = ListFiles(sParentPath, sFileInDir, iLastChar, False)
                ' A name without wildcards is the GetFiles search pattern itself, so there is one
                ' row when that file exists and none otherwise; only this branch returns the array
                ' without CopyArray.
                FindFiles = aFilesPath

            End If
            If Not (oFs Is Nothing) Then oFs = Nothing
            y = 1
        End If

    End Function
    'Routine to list files
    Public Function ListFiles_OLD(ByRef sSourcePath As String, ByRef sFileType As String, ByRef iTotalLength As Short, ByRef bAsterixIncluded As Boolean, Optional ByRef sFixedTrailingPath As String = "") As String(,)

        ' Lists a folder through FindFirstFile/FindNextFile. With bAsterixIncluded False it keeps
        ' only entries whose sSourcePath & sFixedTrailingPath & name has exactly iTotalLength
        ' characters, and returns them upper-cased. With True it keeps all entries except ".",
        ' ".." and THUMBS.DB (any case), with their casing unchanged. Both modes compare the whole
        ' attribute value with 16, so they drop only entries whose sole attribute is the directory
        ' flag.
        Dim fFileDtl As WIN32_FIND_DATA
        Dim aFileDetailsArray As String(,)
        Dim lFileHandle As Integer
        Dim lMoreFiles As Integer
        Dim iCount As Integer
        Dim n As Short
        Dim sName As String
        Dim sCompleteFilename As String
        sCompleteFilename = sSourcePath & sFileType
        lFileHandle = FindFirstFile(sCompleteFilename, fFileDtl)

        ' -1 means no entry matched or the path is invalid; then no handle is open and FindClose
        ' is skipped.
        If lFileHandle <> INVALID_HANDLE_VALUE Then 'If there is no directory
            If lFileHandle <> 0 Then
                n = 0
                'Do the listing while there are more files to get information about
                Do
                    ' The name is the buffer text before its first null character.
                    sName = Left(New String(fFileDtl.cFileName), InStr(New String(fFileDtl.cFileName), vbNullChar) - 1)
                    If bAsterixIncluded = False Then
                        If Len(sSourcePath & sFixedTrailingPath & sName) = iTotalLength Then
                            If fFileDtl.dwFileAttributes <> 16 Then
                                'ReDim Preserve to keep the information about the previous files.
                                ReDim Preserve aFileDetailsArray(1, n)
                                aFileDetailsArray(0, n) = UCase(sSourcePath & sFixedTrailingPath & sName)
                                aFileDetailsArray(1, n) = ""
                                n = CShort(n + 1)
                            End If
                        End If
                    Else
                        If sName <> "." Then
                            If sName <> ".." Then
                                If sName.ToUpper() <> "THUMBS.DB" Then
                                    If fFileDtl.dwFileAttributes <> 16 Then
                                        ReDim Preserve aFileDetailsArray(1, n)
                                        aFileDetailsArray(0, n) = sSourcePath & sFixedTrailingPath & sName
                                        aFileDetailsArray(1, n) = ""
                                        n = CShort(n + 1)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' FindFirstFile already filled the first entry, hence the bottom-tested loop;
                    ' FindNextFile returns 0 when no entries remain.
                    lMoreFiles = FindNextFile(lFileHandle, fFileDtl)
                Loop While lMoreFiles <> 0

            End If
            ' Closes every handle FindFirstFile opened, even one that produced no kept rows.
            iCount = FindClose(lFileHandle)
        End If
        ListFiles_OLD = VB.Compatibility.VB6.CopyArray(aFileDetailsArray)

    End Function
    ''' <summary>
    ''' Lists the files, not folders, directly in sSourcePath whose names match sFileType, one row
    ''' each, with the full path in slot 0 and an empty slot 1 for FindFiles to fill. GetFiles
    ''' throws when the folder does not exist, and the array stays unassigned when nothing matches.
    ''' </summary>
    Public Function ListFiles(ByRef sSourcePath As String, ByRef sFileType As String, ByRef iTotalLength As Short, ByRef bAsterixIncluded As Boolean, Optional ByRef sFixedTrailingPath As String = "") As String(,)

        Dim aFileDetailsArray As String(,)

        Dim n As Short = 0

        For Each foundFile As String In My.Computer.FileSystem.GetFiles(sSourcePath, FileIO.SearchOption.SearchTopLevelOnly, sFileType)

            ReDim Preserve aFileDetailsArray(1, n)


            aFileDetailsArray(0, n) = foundFile
            aFileDetailsArray(1, n) = ""
            n = CShort(n + 1)

        Next

        ListFiles = VB.Compatibility.VB6.CopyArray(aFileDetailsArray)

    End Function

    ''' <summary>
    ''' Returns True for the return formats, FileTypeBoth and any value not listed; only FileTypeIn
    ''' and FileTypeOut give False.
    ''' </summary>
    Public Function DetectFormatInOut(ByVal eFormat As valdeNia.BabelFiles.FileType) As Boolean

        Select Case eFormat
            Case valdeNia.BabelFiles.FileType.FileTypeIn
                DetectFormatInOut = False
            Case valdeNia.BabelFiles.FileType.FileTypeOut
                DetectFormatInOut = False
            Case valdeNia.BabelFiles.FileType.FileTypeInReturn
                DetectFormatInOut = True
            Case valdeNia.BabelFiles.FileType.FileTypeOutReturn
                DetectFormatInOut = True
            Case valdeNia.BabelFiles.FileType.FileTypeBoth
                DetectFormatInOut = True
            Case Else
                DetectFormatInOut = True
        End Select

    End Function
    ''' <summary>
    ''' Decides whether sFilename may be written: a missing file gives True. With bOverWrite an
    ''' existing file is deleted and True returned, after a Yes/No prompt when bWarning is set (No
    ''' keeps the file and gives False). Without bOverWrite an OK-only message is shown and False
    ''' returned, leaving the file in place.
    ''' </summary>
    Public Function CheckFilename(ByRef sFilename As String, ByRef bOverWrite As Boolean, ByRef bWarning As Boolean) As Boolean

        Dim oFs As Scripting.FileSystemObject
        'UPGRADE_NOTE: yesno was upgraded to yesno_Renamed. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
        Dim yesno_Renamed As Short
        'UPGRADE_NOTE: blnReturnValue was upgraded to blnReturnValue_Renamed. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
        Dim blnReturnValue_Renamed As Boolean

        blnReturnValue_Renamed = False

        oFs = New Scripting.FileSystemObject

        If oFs.FileExists(sFilename) Then
            'File exists
            If bOverWrite Then
                'Overwrite
                If bWarning Then
                    'Warning
                    yesno_Renamed = MsgBox(LRS(60010) & " " & sFilename & " " & LRS(60011) & "?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Filnavn finnes fra før!")
                    ' Only Yes and No are offered, so any answer other than No leads to deletion.
                    If yesno_Renamed = MsgBoxResult.No Then
                        'Don't find new name
                        blnReturnValue_Renamed = False
                    Else
                        'Delete the file
                        blnReturnValue_Renamed = True
                        ' If DeleteFile fails, for example on a locked file, the error leaves this
                        ' function before any value is returned.
                        oFs.DeleteFile(sFilename)
                    End If
                Else
                    'Overwrite without warning
                    blnReturnValue_Renamed = True
                    oFs.DeleteFile(sFilename)

                End If
            Else
                yesno_Renamed = MsgBox(LRS(60012) & " " & sFilename & " " & LRS(60013) & vbNewLine & LRS(60014) & vbNewLine & vbNewLine & LRS(60015), MsgBoxStyle.OkOnly, LRS(60016) & "!")
                blnReturnValue_Renamed = False

            End If 'Overwrite - No-sub
        Else
            blnReturnValue_Renamed = True
        End If

        If Not (oFs Is Nothing) Then oFs = Nothing
        CheckFilename = blnReturnValue_Renamed


    End Function
End Module
