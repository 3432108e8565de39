' Shared helper module: Win32 declarations and constant tables, plus routines for INI-file
' profiles, a responsive wait, delimited-field parsing, a file-open dialog, string splitting,
' array checks and date literals. ProfileSaveItem and the delete routines write through the ANSI
' WritePrivateProfileString. ProfileGetItem reads the file itself in managed code with the same
' ANSI code page. Filenamepicker calls DetermineIfDirectoryExists to walk up from a starting path
' to a folder that exists. It returns Nothing on cancel, which Array_IsEmpty reports as empty.
' xDelim passes its field to Strip and builds error text from LRS resources.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.IO
Partial Module vb_Utils

    Private bValidationErrorExists As Boolean
    Private bValidationWarningExists As Boolean
    Private aValidationError As New ArrayList
    '----- Constants for Setup of overrides
    Public Const SGRounding As Short = 5003
    Public Const SGAdjCharges As Short = 5017
    Public Const SGCreditNoteUsedFromAnotherDebtorAccount As Short = 5020
    Public Const SGCreditNoteTakenByDebtorForAnotherAccount As Short = 5021
    Public Const SGCreditRounding As Short = 5022
    Public Const SGDebitRounding As Short = 5027
    Public Const SGInkassoInterest As Short = 5040
    Public Const SGDiscount As Short = 5041
    Public Const SGInkassoVAT As Short = 5042

#Region "Register functions"

    ''' <summary>
    ''' GetLongPathName writes into the caller's lpLongPath string, so callers must pass a string
    ''' already padded to at least nBufferLength characters; MAX_PATH is the usual size for such
    ''' buffers.
    ''' </summary>
    Public Const MAX_PATH As Short = 260
    ''' <summary>
    ''' The A alias marshals strings as ANSI, and pointer and handle arguments throughout this
    ''' region are declared as 32-bit Integer.
    ''' </summary>
    Public Declare Function GetLongPathName Lib "kernel32" Alias "GetLongPathNameA" (ByVal lpShortPath As String, ByVal lpLongPath As String, ByVal nBufferLength As Integer) As Integer
    '--- Selects a directory
    ' For the BrowseForFolder function:
    Public Const WM_USER As Integer = 1024
    ' For the BrowseCallBackProc function:
    Public Const BFFM_INITIALIZED As Short = 1
    ''' <summary>
    ''' These messages are sent to the folder-browse dialog from its callback; the A and W pairs
    ''' differ only in whether lParam points to an ANSI or a Unicode string.
    ''' </summary>
    Public Const BFFM_SETSTATUSTEXTA As Integer = (WM_USER + 100)
    Public Const BFFM_SETSTATUSTEXTW As Integer = (WM_USER + 104)
    Public Const BFFM_ENABLEOK As Integer = (WM_USER + 101)
    Public Const BFFM_SETSELECTIONA As Integer = (WM_USER + 102)
    Public Const BFFM_SETSELECTIONW As Integer = (WM_USER + 103)

    ''' <summary>
    ''' Converts an item ID list into a file system path written into pszPath, which must be
    ''' preallocated; a zero return means the list has no file system path.
    ''' </summary>
    Public Declare Function SHGetPathFromIDList Lib "shell32" Alias "SHGetPathFromIDListA" (ByVal pidl As Integer, ByVal pszPath As String) As Integer


    ''' <summary>
    ''' LocalAlloc flags: LMEM_FIXED returns a handle that is directly a pointer, and LMEM_ZEROINIT
    ''' zeroes the block.
    ''' </summary>
    Public Const LMEM_FIXED As Integer = &H0 ' Flags for local memory allocations
    Public Const LMEM_ZEROINIT As Integer = &H40 ' Flags for local memory allocations
    Public Const lPtr As Boolean = True ' Flags for local memory allocations
    ''' <summary>
    ''' Frees memory from the COM task allocator, such as item ID lists returned by shell calls.
    ''' </summary>
    Public Declare Sub CoTaskMemFree Lib "ole32" (ByVal pv_Renamed As Integer)

    '--- SendMessage:
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As Integer) As Integer

    '--- CopyMemory
    Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef pDest As Integer, ByRef pSource As String, ByVal dwLength As Integer)
    ''' <summary>
    ''' Two declarations share RtlMoveMemory and differ only in parameter types, so VB picks the
    ''' marshalling (string or VS_FIXEDFILEINFO structure) from the argument types at each call.
    ''' </summary>
    Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef pDest As VS_FIXEDFILEINFO, ByRef pSource As Integer, ByVal dwLength As Integer)
    ''' <summary>
    ''' The # alias imports this shell export by ordinal rather than by name.
    ''' </summary>
    Public Declare Function SHSimpleIDListFromPath Lib "shell32" Alias "#162" (ByVal szPath As String) As Integer
    ''' <summary>
    ''' A block from LocalAlloc stays allocated until LocalFree is called on the same handle.
    ''' </summary>
    Public Declare Function LocalAlloc Lib "kernel32" (ByVal uFlags As Integer, ByVal uBytes As Integer) As Integer
    Public Declare Function LocalFree Lib "kernel32" (ByVal hMem As Integer) As Integer

    '--- Find OS Version
    '--Get info about version of Windows
    Public Declare Function GetVersionEx Lib "kernel32" Alias "GetVersionExA" (ByRef lpVersionInformation As OSVERSIONINFO) As Integer
    '--Find available drives:
    Public Declare Function GetLogicalDriveStrings Lib "kernel32" Alias "GetLogicalDriveStringsA" (ByVal nBufferLength As Integer, ByVal lpBuffer As String) As Integer
    '--GetUserDefaultLCID requires NT4 or Win95/98 with DCOM installed!
    Public Declare Function GetUserDefaultLCID Lib "kernel32" () As Integer

    '-- Information about memory
    Private Declare Sub GlobalMemoryStatus Lib "kernel32" (ByRef lpBuffer As MEMORYSTATUS)

    '-- Read/Write from/to INI files
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpSectionName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' A write creates the file, section and key as needed.
    ''' </summary>
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpSectionName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    '-- Clipboard management
    Public Declare Function EmptyClipboard Lib "user32" () As Integer
    ''' <summary>
    ''' The usual clipboard order is OpenClipboard, EmptyClipboard, GlobalAlloc, GlobalLock, copy,
    ''' GlobalUnlock, SetClipboardData, CloseClipboard. After SetClipboardData succeeds the
    ''' clipboard owns the memory handle, so it must not be freed.
    ''' </summary>
    Public Declare Function SetClipboardData Lib "user32" (ByVal wFormat As Integer, ByVal hMem As Integer) As Integer
    Public Declare Function OpenClipboard Lib "user32" (ByVal hwnd As Integer) As Integer
    Public Declare Function CloseClipboard Lib "user32" () As Integer
    Public Declare Function GetClipboardData Lib "user32" (ByVal wFormat As Integer) As Integer
    Public Const CF_TEXT As Short = 1
    Public Declare Function GlobalAlloc Lib "kernel32" (ByVal wFlags As Integer, ByVal dwBytes As Integer) As Integer
    Public Declare Function GlobalLock Lib "kernel32" (ByVal hMem As Integer) As Integer
    Public Declare Function GlobalUnlock Lib "kernel32" (ByVal hMem As Integer) As Integer
    ''' <summary>
    ''' GHND is GMEM_MOVEABLE Or GMEM_ZEROINIT (&amp;H2 Or &amp;H40); a moveable block must be
    ''' locked with GlobalLock before its address is used.
    ''' </summary>
    Public Const GHND As Integer = &H42
    Public Const MAXSIZE As Short = 4096
    Public Declare Function GlobalSize Lib "kernel32" (ByVal hMem As Integer) As Integer

    ''' <summary>
    ''' Two overloads set the copy direction: this one copies a VB string into memory at a pointer,
    ''' and the next copies from a pointer into a preallocated VB string.
    ''' </summary>
    Public Declare Function lstrcpy Lib "kernel32" (ByVal lpString1 As Integer, ByVal lpString2 As String) As Integer
    Public Declare Function lstrcpy Lib "kernel32" (ByVal lpString1 As String, ByVal lpString2 As Integer) As Integer

    '-- Used in CenterForm
    Public Declare Function SetWindowPos Lib "user32" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer

    '-- Register functions
    Private Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    Private Declare Function DrawMenuBar Lib "user32" (ByVal hwnd As Integer) As Integer
    Private Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer
    Private Declare Function SetEnvironmentVariable Lib "kernel32" Alias "SetEnvironmentVariableA" (ByVal lpName As String, ByVal lpvalue As String) As Integer
    ''' <summary>
    ''' GetEnvironmentVariable writes into a preallocated buffer; if the buffer is too small it
    ''' returns the size it needs instead of the value.
    ''' </summary>
    Private Declare Function GetEnvironmentVariable Lib "kernel32" Alias "GetEnvironmentVariableA" (ByVal lpName As String, ByVal lpBuffer As String, ByVal nSize As Integer) As Integer

#End Region

#Region "API constants"

    ''' <summary>
    ''' Compared with the dwPlatformId field that GetVersionEx fills in, after the caller has set
    ''' dwOSVersionInfoSize in the structure.
    ''' </summary>
    Public Const VER_PLATFORM_WIN32_NT As Short = 2

#End Region

#Region "API Help"
    '--- Help
    '-----------------------------------
    '26.01.2011  Need da discusion on how to use F1
    'It is creating failure on application close so
    'we resolved by disableing the F1 key press
    '------------------------------------


    '' Commands
    '''-----------
    Public Const HELPINFO_WINDOW As Integer = &H1
    Public Const HELPINFO_MENUITEM As Integer = &H2
    ''

    '' Windows API Help constants
    '''----------------------------
    Public Const HELP_COMMAND As Integer = &H102
    ''' <summary>
    ''' HELP_CONTENTS and HELP_INDEX share &amp;H3, and HELP_SETCONTENTS and HELP_SETINDEX share
    ''' &amp;H5, so these pairs are interchangeable.
    ''' </summary>
    Public Const HELP_CONTENTS As Integer = &H3
    Public Const HELP_CONTEXT As Integer = &H1
    Public Const HELP_CONTEXTPOPUP As Integer = &H8
    Public Const HELP_CONTEXTNOFOCUS As Integer = &H108
    Public Const HELP_POPUPID As Integer = &H104
    Public Const HELP_FORCEFILE As Integer = &H9
    Public Const HELP_HELPONHELP As Integer = &H4
    Public Const HELP_INDEX As Integer = &H3
    Public Const HELP_KEY As Integer = &H101
    Public Const HELP_MULTIKEY As Integer = &H201
    Public Const HELP_PARTIALKEY As Integer = &H105
    Public Const HELP_CLOSEWINDOW As Integer = &H107
    Public Const HELP_QUIT As Integer = &H2
    Public Const HELP_SETCONTENTS As Integer = &H5
    Public Const HELP_SETINDEX As Integer = &H5
    Public Const HELP_SETWINPOS As Integer = &H203
    Public Const HELP_TCARD As Integer = &H8000
    Public Const HELP_TCARD_DATA As Integer = &H10
    Public Const HELP_WM_HELP As Integer = &HC
    ''' <summary>
    ''' Name of the registered window message that common dialogs send when their Help button is
    ''' pressed.
    ''' </summary>
    Public Const HELPMSGSTRING As String = "commdlg_help"


    '--- Filenamepicker
    '--- API/constants used when selecting a directory only
    Public Const BIF_RETURNONLYFSDIRS As Integer = &H1
    ''' <summary>
    ''' These are bit flags combined with Or; for example BIF_RETURNONLYFSDIRS Or BIF_NEWDIALOGSTYLE
    ''' gives &amp;H41. BIF_VALIDATE takes effect together with BIF_EDITBOX.
    ''' </summary>
    Public Const BIF_DONTGOBELOWDOMAIN As Integer = &H2
    Public Const BIF_STATUSTEXT As Integer = &H4
    Public Const BIF_RETURNFSANCESTORS As Integer = &H8
    Public Const BIF_EDITBOX As Integer = &H10
    Public Const BIF_VALIDATE As Integer = &H20        '  insist on valid result (or CANCEL)
    Public Const BIF_NEWDIALOGSTYLE As Integer = &H40
    Public Const BIF_BROWSEINCLUDEURLS As Integer = &H80
    Public Const BIF_BROWSEFORCOMPUTER As Integer = &H1000  '  Browsing for Computers.
    Public Const BIF_BROWSEFORPRINTER As Integer = &H2000   '  Browsing for Printers
    Public Const BIF_BROWSEINCLUDEFILES As Integer = &H4000
    Public Const BIF_SHAREABLE As Integer = &H8000          '  sharable resources (remote shares)

    '---
    Private Const CCM_FIRST As Integer = &H2000         ' Common control shared messages
    ''' <summary>
    ''' CCM_SETBKCOLOR works out to &amp;H2001, and PBM_SETBARCOLOR to 1024 + 9 = 1033; both are
    ''' sent to a progress bar to change its background and bar colours.
    ''' </summary>
    Private Const CCM_SETBKCOLOR As Integer = (CCM_FIRST + 1)
    Private Const PBM_SETBKCOLOR As Integer = CCM_SETBKCOLOR  ' Actual fn is same as of CCM_SETBKCOLOR
    Private Const PBM_SETBARCOLOR As Integer = (WM_USER + 9)

    ' SLE Valid AccountType
    Public Const TypeCustomerNoAccount As Short = 1
    Public Const TypeGLAccount As Short = 2
    Public Const TypeKIDNumber As Short = 3
    Public Const TypeFromERP As Short = 4
    Public Const TypeDontPostSeparately As Short = 5
    Public Const TypeSupplierAccount As Short = 6

#End Region

#Region "Profiles, Etc"

    ''' <summary>
    ''' The parameters are ByRef but never changed. The API's return value is stored and not
    ''' checked, so a failed write raises no error.
    ''' </summary>
    Public Sub ProfileSaveItem(ByRef lpSectionName As String, ByRef lpKeyName As String, ByRef lpvalue As String, ByRef inifile As String)
        Dim lRet As Integer
        lRet = WritePrivateProfileString(lpSectionName, lpKeyName, lpvalue, inifile)

    End Sub
    Public Function ProfileGetItem(ByRef lpSectionName As String, ByRef lpKeyName As String, ByRef defaultValue As String, ByRef inifile As String) As String
        Dim sSection As String = ""
        Dim sLine As String

        ' Read as Windows reads an INI file: [section] and key=value lines, names matched without
        ' regard to case. A missing file, section or key yields defaultValue; an empty result
        ' returns Nothing rather than "".
        ProfileGetItem = defaultValue
        ' The file is read with the system ANSI code page, the same encoding the A-suffixed API
        ' uses when writing it.
        If System.IO.File.Exists(inifile) Then
            For Each sLine In System.IO.File.ReadAllLines(inifile, System.Text.Encoding.Default)
                sLine = Trim(sLine)
                ' Only a trimmed line that starts with [ and ends with ] changes the current
                ' section. Keys before any header belong to section "" and so match only when
                ' lpSectionName is empty.
                If Left(sLine, 1) = "[" And Right(sLine, 1) = "]" Then
                    sSection = Mid(sLine, 2, Len(sLine) - 2)
                ElseIf InStr(sLine, "=") > 0 And StrComp(sSection, lpSectionName, CompareMethod.Text) = 0 Then
                    ' The key is the text before the first =, and the value is everything after
                    ' it; a line "a=b=c" gives key "a" and value "b=c".
                    If StrComp(Trim(Left(sLine, InStr(sLine, "=") - 1)), lpKeyName, CompareMethod.Text) = 0 Then
                        ProfileGetItem = Trim(Mid(sLine, InStr(sLine, "=") + 1))
                        ' The first matching key wins, so later duplicates in the same section are
                        ' never returned.
                        Exit For
                    End If
                End If
            Next
        End If
        ' This also turns an empty defaultValue into Nothing when the key is missing.
        If ProfileGetItem = "" Then
            ProfileGetItem = Nothing
        End If
    End Function
    Public Sub ProfileDeleteItem(ByRef lpSectionName As String, ByRef lpKeyName As String, ByRef inifile As String)
        Dim lRet As Integer
        ' Writes an empty value rather than removing the line, so ProfileGetItem later finds the
        ' key and returns Nothing instead of its default.
        lRet = WritePrivateProfileString(lpSectionName, lpKeyName, "", inifile)

    End Sub

    Public Sub ProfileDeleteSection(ByRef lpSectionName As String, ByRef inifile As String)
        Dim lRet As Integer
        lRet = WritePrivateProfileString(lpSectionName, "", "", inifile)

    End Sub

    ''' <summary>
    ''' Busy-waits while calling DoEvents, so the UI stays responsive and other event handlers can
    ''' run during the pause. iSeconds is ByRef but not changed.
    ''' </summary>
    Public Sub Pause(ByRef iSeconds As Double)

        Dim sngStartTime As Double

        sngStartTime = Microsoft.VisualBasic.DateAndTime.Timer()

        Do While Microsoft.VisualBasic.DateAndTime.Timer() < sngStartTime + iSeconds
            System.Windows.Forms.Application.DoEvents()
            ' Timer counts seconds since midnight and restarts at 0. Example: start 86399.5, wait
            ' 1; after midnight Timer reads 0.2, start becomes -0.5, and the loop ends once Timer
            ' reaches 0.5.
            If Microsoft.VisualBasic.DateAndTime.Timer() < sngStartTime Then
                sngStartTime = sngStartTime - 86400
            End If
        Loop
    End Sub
    ''' <summary>
    ''' Returns field iFieldNo (1-based) of sInString, treating delimiters inside sSurround pairs as
    ''' text. A missing field yields "". Positions are Short, so strings over 32767 characters
    ''' overflow into the error handler, which raises error 11002.
    ''' </summary>
    Function xDelim(ByRef sInString As String, ByRef sDelimiter As String, ByRef iFieldNo As Short, Optional ByRef sSurround As String = "", Optional ByRef sFilename As String = "", Optional ByRef sFieldname As String = "") As String
        'Special Delim Function, without Scriptomatic
        On Error GoTo ErrXdelim
        Dim iCurrPos As Short
        Dim iStart As Short, i As Short, iPosStart As Short
        Dim iPosEnd As Short
        Dim sTmp As String
        Dim bSurroundOpen As Boolean
        Dim sErrorString As String

        ' Empty or whitespace-only input returns "" without parsing.
        If Len(Trim(sInString)) > 0 Then
            iCurrPos = 0
            If iFieldNo = 1 Then
                'First subitem
                iStart = 1
                If Len(sSurround) > 0 Then
                    ' A leading surround moves the delimiter search past its closing partner.
                    ' Example '"a,b",c' with "," and '"': the closing quote is at 5, so the search
                    ' starts at 6 and the field is '"a,b"'. With no closing partner, InStr gives 0
                    ' and the search starts at 1.
                    If Left(sInString, Len(sSurround)) = sSurround Then
                        iStart = InStr(Len(sSurround) + 1, sInString, sSurround, CompareMethod.Binary) + 1
                    End If
                End If
                If InStr(iStart, sInString, sDelimiter, CompareMethod.Binary) > 0 Then
                    sTmp = Left(sInString, InStr(iStart, sInString, sDelimiter, CompareMethod.Binary) - 1)
                Else
                    sTmp = sInString
                End If
            Else
                'Remove surround from string
                If Len(sSurround) > 0 Then
                    iCurrPos = 1
                    bSurroundOpen = False
                    ' Each surround toggles the open state, and only delimiters outside a surround
                    ' are counted. The scan stops on the delimiter just before the wanted field,
                    ' leaving iCurrPos on it. Only one character is compared here, so the
                    ' delimiter is effectively one character.
                    For iStart = 1 To Len(sInString)
                        If Mid(sInString, iCurrPos, Len(sSurround)) = sSurround Then
                            If bSurroundOpen Then
                                bSurroundOpen = False
                            Else
                                bSurroundOpen = True
                            End If
                        End If
                        If Mid(sInString, iCurrPos, 1) = sDelimiter Then
                            If bSurroundOpen = False Then
                                i = i + 1
                                If i = iFieldNo - 1 Then
                                    Exit For
                                End If
                            End If
                        End If
                        iCurrPos = iCurrPos + 1
                    Next iStart
                    If iCurrPos = 0 Then
                        xDelim = ""
                        Exit Function
                    End If
                    iPosStart = iCurrPos
                    ' When the field starts with a surround, its end is the position just past the
                    ' closing surround. Example 'x,"a,b",y' field 2: iCurrPos=2, closing quote at
                    ' 7, iPosEnd=8, field '"a,b"'. The +2 start assumes a one-character surround.
                    If Mid(sInString, iCurrPos + 1, Len(sSurround)) = sSurround Then
                        iPosEnd = InStr(iCurrPos + 2, sInString, sSurround) + 1
                    Else
                        iPosEnd = InStr(iCurrPos + 1, sInString, sDelimiter)
                    End If
                Else
                    'The rest

                    For iStart = 1 To iFieldNo - 1
                        ' Finds the (iFieldNo-1)th delimiter. Example "a;b;c" field 2: first ";"
                        ' at 2, next at 4, so the field is Mid(s,3,1)="b". Field 4 finds no third
                        ' delimiter and returns "".
                        iCurrPos = InStr(iCurrPos + 1, sInString, sDelimiter, CompareMethod.Binary)
                        If iCurrPos = 0 Then
                            Exit For
                        End If
                    Next iStart
                    If iCurrPos = 0 Then
                        xDelim = ""
                        Exit Function
                    End If
                    iPosStart = iCurrPos
                    iPosEnd = InStr(iCurrPos + 1, sInString, sDelimiter, CompareMethod.Binary)
                End If
                ' No later delimiter means the field runs to the end: for "a;b;c" field 3, iPosEnd
                ' becomes 6 and the field is "c".
                If iPosEnd < iPosStart Then
                    iPosEnd = Len(sInString) + 1
                End If
                If iPosEnd > iPosStart + 1 Then
                    sTmp = Mid(sInString, iPosStart + 1, iPosEnd - iPosStart - 1)
                Else
                    sTmp = ""
                End If
            End If
            'Take away premiere
            If Len(sSurround) > 0 Then
                ' Only the surround path goes through Strip; without a surround the field keeps
                ' its spaces.
                sTmp = Strip(RTrim(Trim(sTmp)), sSurround)
            End If
            xDelim = sTmp
        Else
            xDelim = ""
        End If
        Exit Function
ErrXdelim:
        ' The message joins LRS texts with the input line, the optional file name, the field
        ' number and the optional field name, then re-raises them as error 11002.
        sErrorString = LRS(11002) & vbCrLf & vbCrLf
        sErrorString = sErrorString & LRS(11003) & sInString
        If Len(sFilename) > 0 Then
            sErrorString = sErrorString & vbCrLf & LRS(20007) & sFilename
        End If
        sErrorString = sErrorString & vbCrLf & LRS(11005) & Trim(Str(iFieldNo))
        If Len(sFieldname) > 0 Then
            sErrorString = sErrorString & vbCrLf & LRS(11004) & sFieldname
        End If

        Err.Raise(11002, , sErrorString) 'Delim error

    End Function

    ''' <summary>
    ''' The dialog is a reference type, so settings made here stay on the caller's dialog. An empty
    ''' title or filter leaves whatever the dialog already held. On cancel returnStr is never
    ''' assigned and Nothing is returned.
    ''' </summary>
    Public Function Filenamepicker(ByVal dlgFileNameOpen As System.Windows.Forms.OpenFileDialog, ByVal bMultiSelect As Boolean, Optional ByVal sTitle As String = "", Optional ByVal sInitialString As String = "", Optional ByVal sFilter As String = "") As String()

        Dim returnStr() As String
        Dim m_sFileName As String = ""
        Dim bFound As Boolean, I As Integer, sInitialDir As String
        bFound = False
        I = 0
        If Not EmptyString(sInitialString) Then
            sInitialDir = sInitialString
            ' Walks up one folder per pass until an existing one is found. "C:\data\x\f.txt" tries
            ' that path, then "C:\data\x", then "C:\data". It gives up with no initial folder when
            ' no backslash remains past the first character, or after 20 passes.
            Do While Not bFound
                I = I + 1
                If DetermineIfDirectoryExists(sInitialDir) Then
                    bFound = True
                Else
                    If InStrRev(sInitialDir, "\", -1, CompareMethod.Text) > 1 Then
                        sInitialDir = Mid(sInitialDir, 1, InStrRev(sInitialDir, "\", -1, CompareMethod.Text) - 1)
                    Else
                        sInitialDir = ""
                        bFound = True
                    End If
                End If
                If I = 20 Then
                    sInitialDir = ""
                    bFound = True
                End If
            Loop
        End If

        'This function will replace the filenameOpen as well.
        'This function will replace the CeareDirMy in previous versions
        'Acts as a replacement for the MSComDlg control.
        With dlgFileNameOpen
            .AutoUpgradeEnabled = True
            If Not EmptyString(sInitialDir) Then
                .InitialDirectory = sInitialDir
            End If
            If Not EmptyString(sTitle) Then
                .Title = sTitle
            End If
            If Not EmptyString(sFilter) Then
                .Filter = sFilter
            End If
            .Multiselect = bMultiSelect
            If .ShowDialog() = DialogResult.OK Then
                If bMultiSelect = True Then
                    returnStr = .FileNames
                Else
                    m_sFileName = .FileName
                    ' ReDim Preserve on the unassigned array creates a one-element array.
                    ReDim Preserve returnStr(0)
                    returnStr(0) = m_sFileName
                End If
            End If
        End With
        Return returnStr

    End Function

    ''' <summary>
    ''' Returns False for a path that names a file rather than a folder.
    ''' </summary>
    Private Function DetermineIfDirectoryExists(ByVal sDirName As String) As Boolean
        'Added 20.02.2018 - Checks if a directory exists.
        Dim dirInfo As DirectoryInfo = New DirectoryInfo(sDirName)
        If dirInfo.Exists Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Only one character is compared at each position, so a multi-character parser never matches.
    ''' A parser in the first position returns "" and removes it: ";abc" returns "" and leaves
    ''' "abc". An empty startStrg returns "".
    ''' </summary>
    Function StripItem(ByRef startStrg As String, ByRef parser As String) As String

        Dim stopLoc, i As Short
        Dim workStrg As String
        i = 1
        ' When parser is missing, the whole of startStrg is returned and startStrg is left empty. Example: "abc;def"
        ' with ";" returns "abc" and leaves startStrg as "def".
        Do
            If Mid(startStrg, i, 1) = parser Then
                stopLoc = i - 1
                workStrg = Mid(startStrg, 1, stopLoc)
                startStrg = Mid(startStrg, stopLoc + 2, Len(startStrg))
                StripItem = workStrg
                Exit Do
            End If
            i = i + 1
            If i > Len(startStrg) Then
                StripItem = startStrg
                startStrg = ""
                Exit Do
            End If
        Loop

    End Function
    Public Function Array_IsEmpty(ByRef x As Object) As Boolean
        ' On Error Resume Next turns a failing LBound into a nonzero Err.Number, which the test
        ' below reads; OrElse then skips UBound.
        On Error Resume Next
        If x Is Nothing Then Return True
        ' Nothing, non-array values and a zero-length array (upper bound below its lower bound)
        ' return True.
        Dim Y As Integer = LBound(x) ' Assuming x is a valid array, you will get an exception ...
        If Err.Number > 0 OrElse UBound(x) < Y Then       ' ... if x is not a valid array.
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds a hash-delimited date literal for SQL text as year/month/day with zero-padded month
    ''' and day; the time part is dropped. The year-first order avoids day/month ambiguity.
    ''' </summary>
    Public Function DateToDatabase(ByRef dDate As Date) As String
        DateToDatabase = "#" & VB6.Format(dDate, "YYYY") & "/" & VB6.Format(dDate, "MM") & "/" & VB6.Format(dDate, "DD") & "#"
    End Function

#End Region

End Module
