Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility

Imports System.IO
Public Partial Module vb_Utils

    Private bValidationErrorExists As Boolean
    Private bValidationWarningExists As Boolean

    Public Const SGRounding As Short = 5003
    Public Const SGAdjCharges As Short = 5017
    Public Const SGCreditNoteUsedFromAnotherDebtorAccount As Short = 5020
    Public Const SGCreditNoteTakenByDebtorForAnotherAccount As Short = 5021
    Public Const SGCreditRounding As Short = 5022
    Public Const SGDebitRounding As Short = 5027
    Public Const SGInkassoInterest As Short = 5040
    Public Const SGDiscount As Short = 5041
    Public Const SGInkassoVAT As Short = 5042

    Public Const MAX_PATH As Short = 260
    Public Const WM_USER As Integer = 1024
    Public Const BFFM_INITIALIZED As Short = 1
    Public Const BFFM_SETSTATUSTEXTA As Integer = 1124
    Public Const BFFM_SETSTATUSTEXTW As Integer = 1128
    Public Const BFFM_ENABLEOK As Integer = 1125
    Public Const BFFM_SETSELECTIONA As Integer = 1126
    Public Const BFFM_SETSELECTIONW As Integer = 1127
    Public Const LMEM_FIXED As Integer = 0
    Public Const LMEM_ZEROINIT As Integer = 64
    Public Const lPtr As Boolean = True
    Public Const VER_PLATFORM_WIN32_NT As Short = 2

    Public Const HELPINFO_WINDOW As Integer = 1
    Public Const HELPINFO_MENUITEM As Integer = 2
    Public Const HELP_COMMAND As Integer = 258
    Public Const HELP_CONTENTS As Integer = 3
    Public Const HELP_CONTEXT As Integer = 1
    Public Const HELP_CONTEXTMENU As Integer = 10
    Public Const HELP_CONTEXTPOPUP As Integer = 8
    Public Const HELP_CONTEXTNOFOCUS As Integer = 264
    Public Const HELP_POPUPID As Integer = 260
    Public Const HELP_FINDER As Integer = 11
    Public Const HELP_FORCEFILE As Integer = 9
    Public Const HELP_HELPONHELP As Integer = 4
    Public Const HELP_INDEX As Integer = 3
    Public Const HELP_KEY As Integer = 257
    Public Const HELP_MULTIKEY As Integer = 513
    Public Const HELP_PARTIALKEY As Integer = 261
    Public Const HELP_CLOSEWINDOW As Integer = 263
    Public Const HELP_QUIT As Integer = 2
    Public Const HELP_SETCONTENTS As Integer = 5
    Public Const HELP_SETINDEX As Integer = 5
    Public Const HELP_SETWINPOS As Integer = 515
    Public Const HELP_TCARD As Integer = 32768
    Public Const HELP_TCARD_DATA As Integer = 16
    Public Const HELP_WM_HELP As Integer = 12
    Public Const HELPMSGSTRING As String = "commdlg_help"

    Public Const BIF_RETURNONLYFSDIRS As Integer = 1
    Public Const BIF_DONTGOBELOWDOMAIN As Integer = 2
    Public Const BIF_STATUSTEXT As Integer = 4
    Public Const BIF_RETURNFSANCESTORS As Integer = 8
    Public Const BIF_EDITBOX As Integer = 16
    Public Const BIF_VALIDATE As Integer = 32
    Public Const BIF_NEWDIALOGSTYLE As Integer = 64
    Public Const BIF_BROWSEINCLUDEURLS As Integer = 128
    Public Const BIF_BROWSEFORCOMPUTER As Integer = 4096
    Public Const BIF_BROWSEFORPRINTER As Integer = 8192
    Public Const BIF_BROWSEINCLUDEFILES As Integer = 16384
    Public Const BIF_SHAREABLE As Integer = 32768

    Private Const CCM_FIRST As Integer = 8192
    Private Const CCM_SETBKCOLOR As Integer = 8193
    Private Const PBM_SETBKCOLOR As Integer = 8193
    Private Const PBM_SETBARCOLOR As Integer = 1033

    Public Const TypeCustomerNoAccount As Short = 1
    Public Const TypeGLAccount As Short = 2
    Public Const TypeKIDNumber As Short = 3
    Public Const TypeFromERP As Short = 4
    Public Const TypeDontPostSeparately As Short = 5
    Public Const TypeSupplierAccount As Short = 6

    Public Const GHND As Integer = 66
    Public Const CF_TEXT As Short = 1
    Public Const MAXSIZE As Short = 4096

    'Declarations from owrections
    Public Declare Function GetLongPathName Lib "kernel32" Alias "GetLongPathNameA" (ByVal lpShortPath As String, ByVal lpLongPath As String, ByVal nBufferLength As Integer) As Integer
    ''' <summary>
    ''' Pointers and handles in these declarations are 32-bit Integer, so they only match a 32-bit
    ''' process.
    ''' </summary>
    Public Declare Function SHGetPathFromIDList Lib "shell32" Alias "SHGetPathFromIDListA" (ByVal pidl As Integer, ByVal pszPath As String) As Integer
    Public Declare Sub CoTaskMemFree Lib "ole32" (ByVal pv_Renamed As Integer)
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As Integer) As Integer
    Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef pDest As Integer, ByRef pSource As String, ByVal dwLength As Integer)
    Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef pDest As VS_FIXEDFILEINFO, ByRef pSource As Integer, ByVal dwLength As Integer)
    ''' <summary>
    ''' Imported from shell32 by ordinal 162, not by name.
    ''' </summary>
    Public Declare Function SHSimpleIDListFromPath Lib "shell32" Alias "#162" (ByVal szPath As String) As Integer

    Public Declare Function LocalAlloc Lib "kernel32" _
  (ByVal uFlags As Integer, _
   ByVal uBytes As Integer) As Integer

    Public Declare Function LocalFree Lib "kernel32" _
   (ByVal hMem As Integer) As Integer


    'To retreive the verson informaiton for the OS we are on:
    Public Declare Function GetVersionEx Lib "kernel32" Alias "GetVersionExA" (ByRef lpVersionInformation As OSVERSIONINFO) As Integer
    Public Declare Function GetLogicalDriveStrings Lib "kernel32" Alias "GetLogicalDriveStringsA" (ByVal nBufferLength As Integer, ByVal lpBuffer As String) As Integer
    Public Declare Function GetUserDefaultLCID Lib "kernel32" () As Integer
    Private Declare Sub GlobalMemoryStatus Lib "kernel32" (ByRef lpBuffer As MEMORYSTATUS)

    ''' <summary>
    ''' These are the ANSI entry points, so section, key, value and file name pass through the
    ''' system code page and characters outside it do not survive.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpSectionName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpSectionName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    Public Declare Function EmptyClipboard Lib "user32" () As Integer
    Public Declare Function SetClipboardData Lib "user32" (ByVal wFormat As Integer, ByVal hMem As Integer) As Integer
    Public Declare Function OpenClipboard Lib "user32" (ByVal hwnd As Integer) As Integer
    Public Declare Function CloseClipboard Lib "user32" () As Integer
    Public Declare Function GetClipboardData Lib "user32" (ByVal wFormat As Integer) As Integer
    Public Declare Function GlobalAlloc Lib "kernel32" (ByVal wFlags As Integer, ByVal dwBytes As Integer) As Integer
    Public Declare Function GlobalLock Lib "kernel32" (ByVal hMem As Integer) As Integer
    Public Declare Function GlobalUnlock Lib "kernel32" (ByVal hMem As Integer) As Integer
    Public Declare Function GlobalSize Lib "kernel32" (ByVal hMem As Integer) As Integer
    Public Declare Function lstrcpy Lib "kernel32" (ByVal lpString1 As Integer, ByVal lpString2 As String) As Integer
    Public Declare Function lstrcpy Lib "kernel32" (ByVal lpString1 As String, ByVal lpString2 As Integer) As Integer

    Public Declare Function SetWindowPos Lib "user32" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    Private Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    Private Declare Function DrawMenuBar Lib "user32" (ByVal hwnd As Integer) As Integer
    Private Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer
    Private Const GWL_STYLE As Integer = -16
    Private Const WS_BORDER As Integer = &H800000
    Private Const WS_CAPTION As Integer = &HC00000
    Private Const HWND_TOPMOST As Integer = -1
    Private Const HWND_NOTOPMOST As Integer = -2

    Private Declare Function SetEnvironmentVariable Lib "kernel32" Alias "SetEnvironmentVariableA" (ByVal lpName As String, ByVal lpvalue As String) As Integer
    Private Declare Function GetEnvironmentVariable Lib "kernel32" Alias "GetEnvironmentVariableA" (ByVal lpName As String, ByVal lpBuffer As String, ByVal nSize As Integer) As Integer

    Private aValidationError As New System.Collections.ArrayList

    'WritePrivateProfileString will create a blank entry
    Public Sub ProfileSaveItem(ByRef lpSectionName As String, ByRef lpKeyName As String, ByRef lpvalue As String, ByRef inifile As String)
        WritePrivateProfileString(lpSectionName, lpKeyName, lpvalue, inifile)

    End Sub
    'GetPrivateProfileString will return an empty string ("") if noting is found
    Public Function ProfileGetItem(ByRef lpSectionName As String, ByRef lpKeyName As String, ByRef defaultValue As String, ByRef inifile As String) As String

        Dim i As String
        Dim num As Integer
        Dim cnt As Integer

        i = Space(2048)
        cnt = Len(i)
        ' nSize is the buffer length. The API returns the number of characters copied, without the
        ' terminating null, and a value longer than the buffer is cut to 2047 characters.
        num = GetPrivateProfileString(lpSectionName, lpKeyName, defaultValue, i, cnt, inifile)
        ' When nothing is copied the function returns Nothing. A missing key with a non-empty
        ' default still returns that default, because the API copies it into the buffer.
        If num <> 0 Then
            ProfileGetItem = Left(i, num)

        End If

    End Function
    Public Sub ProfileDeleteItem(ByRef lpSectionName As String, ByRef lpKeyName As String, ByRef inifile As String)
        WritePrivateProfileString(lpSectionName, lpKeyName, vbNullString, inifile)

    End Sub
    Public Sub ProfileDeleteSection(ByRef lpSectionName As String, ByRef inifile As String)

        WritePrivateProfileString(lpSectionName, vbNullString, vbNullString, inifile)

    End Sub

    Public Sub Pause(ByRef iSeconds As Double)
        Dim currentSeconds As Double

        currentSeconds = VB.Timer
        ' VB.Timer counts seconds since midnight. iSeconds may be fractional.
        Do While VB.Timer < currentSeconds + iSeconds
            ' DoEvents keeps the form painting and handling input while it waits, so event
            ' handlers can run again during the pause.
            System.Windows.Forms.Application.DoEvents()
            If VB.Timer < currentSeconds Then
                currentSeconds = currentSeconds - 86400
            End If
        Loop

    End Sub

    Public Function xDelim(ByRef sInString As String, Optional ByRef sDelimiter As String = """", Optional ByRef iFieldNo As Short = 1, Optional ByRef sSurround As String = "", Optional ByRef sFilename As String = "", Optional ByRef sFieldname As String = "") As String
        ' Finner et element i en datastreng.
        ' Eks: stringen "NO;07830085;2922,12;NOK;0500352071" vil med iFieldNo = 4 gi svaret "NOK"
        ' Stringverdien mellom to semikolon, countet som "ellementer" er en streng
        ' Funksjonen returnerer brukket streng.
        ' Hvis sSurround og sDelimiter er like, vil markeringstegnet
        ' bare tolkes ved første og siste forekomst.
        ' Eks: Hvis SDelimiter = LF, er LF = sSurrond og det kommer CRLF i stringen, kan
        ' delimiteren være på plass nr 2, og en ln-feed på plass to, uten at denne feltdelimiteren
        ' blir tolket. Det som returneres er en string som starter med en linefeed og slutter på CR

        ' 09.07.02 - Lagt inn strip
        ' With the string alone it gives what stands before the first quote: a MergeCriteria without its "/d date.

        Dim i As Short
        Dim iNoOfFields As Short
        Dim iStart As Short
        Dim iEnd As Short
        Dim j As Short
        Dim bIsText As Boolean
        Dim sError As String

        On Error GoTo ERR_xDelim

        ' Blank or whitespace-only input gives an empty string for any field number.
        If Len(Trim(sInString)) > 0 Then 'Added 16.03.2022 due to task #1152
            iStart = 0

            If iFieldNo = 1 Then
                ' A first field that opens with sSurround is cut at the first delimiter after its
                ' closing sSurround, so a delimiter inside it does not end it.
                iStart = 1
                If Len(sSurround) > 0 Then
                    If Left(sInString, Len(sSurround)) = sSurround Then
                        iStart = InStr(Len(sSurround) + 1, sInString, sSurround, CompareMethod.Text) + 1
                    End If
                End If
                If InStr(iStart, sInString, sDelimiter, CompareMethod.Text) > 0 Then
                    'Changed 4/9 07 for a bank that returns the whole text the first time
                    xDelim = Left(sInString, InStr(iStart, sInString, sDelimiter, CompareMethod.Text) - 1)
                Else
                    xDelim = sInString
                End If
            Else

                'Is surround same as Delimiter?
                If Len(sSurround) > 0 Then
                    iStart = 1
                    bIsText = False
                    For j = 1 To Len(sInString)
                        ' Surround marks switch the quoted state on and off, so a delimiter
                        ' between an opening and a closing surround is not counted as a field
                        ' break. Only a one-character delimiter can match in this scan.
                        If Mid(sInString, iStart, Len(sSurround)) = sSurround Then
                            If bIsText Then
                                bIsText = False
                            Else
                                bIsText = True
                            End If
                        End If
                        If Mid(sInString, iStart, 1) = sDelimiter Then
                            If Not bIsText Then
                                iNoOfFields = iNoOfFields + 1
                                If iNoOfFields = (iFieldNo - 1) Then
                                    Exit For
                                End If
                            End If
                        End If

                        iStart = iStart + 1
                    Next j
                    If iStart = 0 Then
                        xDelim = ""
                        Exit Function
                    End If
                    iEnd = iStart
                    ' A field that starts with the surround ends one past its closing surround.
                    ' The surrounds stay in the slice and are passed to Strip at the end.
                    If Mid(sInString, iStart + 1, Len(sSurround)) = sSurround Then
                        iEnd = InStr(iStart + 2, sInString, sSurround, CompareMethod.Text) + 1
                    Else
                        iEnd = InStr(iStart + 1, sInString, sDelimiter, CompareMethod.Text)
                    End If
                Else
                    ' Without a surround, delimiter number iFieldNo - 1 is found by repeated
                    ' InStr. Eks: "NO;07830085;2922,12;NOK;0500352071" with field 4 leaves iStart
                    ' at 20 and iEnd at 24, giving Mid(s, 21, 3) = "NOK".
                    For i = 1 To iFieldNo - 1
                        iStart = InStr(iStart + 1, sInString, sDelimiter, CompareMethod.Text)
                        ' Fewer delimiters than iFieldNo - 1 means the field does not exist, so an
                        ' empty string is returned.
                        If iStart = 0 Then
                            xDelim = ""
                            Exit Function
                        End If
                    Next i

                    iEnd = InStr(iStart + 1, sInString, sDelimiter, CompareMethod.Text)
                End If
                ' The last field has no closing delimiter, so InStr gives 0 and the field runs to
                ' the end of the string.
                If iEnd < iStart Then
                    iEnd = Len(sInString) + 1
                End If
                ' Two adjacent delimiters give an empty field.
                If iEnd > iStart + 1 Then
                    'Some terminals shows the delimiter as the whole text when pressing F?
                    xDelim = Mid(sInString, iStart + 1, iEnd - iStart - 1)
                Else
                    xDelim = ""
                End If

            End If

            If Len(sSurround) > 0 Then
                xDelim = Strip(RTrim(Trim(xDelim)), sSurround)
            End If
        Else
            xDelim = ""
        End If

        Exit Function

ERR_xDelim:

        sError = LRS(11002) & vbCrLf & vbCrLf '"Funksjonen xDelim i Module vb_Utils fikk følgende parametere:"
        sError = sError & LRS(11003) & sInString '"Streng som skulle deles: "

        If Len(sFilename) > 0 Then
            sError = sError & vbCrLf & LRS(20007) & sFilename  ' Filnavn
        End If

        sError = sError & vbCrLf & LRS(11005) & Trim(Str(iFieldNo)) '"Feltnr: "

        If Len(sFieldname) > 0 Then
            sError = sError & vbCrLf & LRS(11004) & sFieldname '"Feltnavn: "
        End If

        ' Any runtime error is raised again as error 11002, for example a position too large for
        ' the Short counters on a very long line. The message carries the input, the field number
        ' and, when given, the file and field name.
        Err.Raise(11002, , sError)

    End Function
    Public Function Filenamepicker(ByVal dlgFileNameOpen As System.Windows.Forms.OpenFileDialog, ByVal bMultiSelect As Boolean, Optional ByVal sTitle As String = "", Optional ByVal sInitialString As String = "", Optional ByVal sFilter As String = "") As String()
        Dim sString As String
        Dim FName() As String
        Dim sDirectory As String
        Dim bFound As Boolean = False
        Dim iCount As Integer = 0
        'if there is an initialstring find the directory. For the windows open and save as dialog, all paths are valid.
        If Not EmptyString(sInitialString) Then
            sDirectory = sInitialString

            ' Walks up one folder at a time until an existing directory is found. After 20 tries,
            ' or when no "\" is left past the first character, it leaves the initial directory unset.
            While Not bFound
                iCount += 1
                ' A path to a file is not a directory, so its file name is the first part removed.
                If DetermineIfDirectoryExists(sDirectory) Then
                    bFound = True
                Else
                    If InStrRev(sDirectory, "\", -1, vbTextCompare) > 1 Then
                        sDirectory = VB.Mid(sDirectory, 1, InStrRev(sDirectory, "\", -1, vbTextCompare) - 1)
                    Else
                        sDirectory = ""
                        bFound = True
                    End If
                End If
                If iCount = 20 Then
                    sDirectory = ""
                    bFound = True
                End If
            End While
        End If
        dlgFileNameOpen.AutoUpgradeEnabled = True
        With dlgFileNameOpen
            If Not EmptyString(sDirectory) Then .InitialDirectory = sDirectory
            If Not EmptyString(sTitle) Then .Title = sTitle
            If Not EmptyString(sFilter) Then .Filter = sFilter

            .Multiselect = bMultiSelect
            ' On Cancel nothing is assigned and the function returns Nothing, so callers must
            ' check before indexing.
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                If bMultiSelect Then
                    Filenamepicker = .FileNames
                Else
                    sString = .FileName
                    ' A single selection is still returned as a one-element array, so callers
                    ' handle both modes alike.
                    ReDim Preserve FName(0)
                    FName(0) = sString
                    Filenamepicker = FName
                End If
            End If
        End With
    End Function
    Private Function DetermineIfDirectoryExists(ByVal sDirName As String) As Boolean
        Dim oInfo As System.IO.DirectoryInfo

        oInfo = New System.IO.DirectoryInfo(sDirName)
        If oInfo.Exists Then
            DetermineIfDirectoryExists = True
        Else
            DetermineIfDirectoryExists = False
        End If

    End Function
    Public Function StripItem(ByRef startStrg As String, ByRef parser As String) As String
        Dim length As Short
        Dim remainder As String

        length = 1

        ' Returns the text before the first parser and shortens startStrg, passed ByRef, to the
        ' text after it. Eks: "ab;cd" with ";" returns "ab" and leaves "cd". Without parser the
        ' whole of startStrg is returned and startStrg is left empty.
        Do
            If VB.Mid(startStrg, length, 1) = parser Then
                remainder = VB.Mid(startStrg, 1, length - 1)
                startStrg = VB.Mid(startStrg, length + 1, Len(startStrg))
                StripItem = remainder
                Exit Do
            Else
                length = length + 1
            End If
            If length > Len(startStrg) Then
                StripItem = startStrg
                startStrg = ""
                Exit Do
            End If
        Loop

    End Function
    Public Function Array_IsEmpty(ByRef x As Object) As Boolean
        On Error Resume Next

        If x Is Nothing Then
            Array_IsEmpty = True
        Else
            ' LBound raises an error for a value that is not an array. On Error Resume Next lets
            ' that error be read from Err.Number instead of being thrown. A zero-length array has
            ' an upper bound below its lower bound.
            Dim lCode As Integer = LBound(x, 1)
            If Err.Number > 0 OrElse UBound(x, 1) < lCode Then
                Array_IsEmpty = True
            Else
                Array_IsEmpty = False
            End If
        End If
        ' Clearing Err keeps the probe's error from reaching the caller's own Err checks.
        Err.Clear()

    End Function

    Public Function DateToDatabase(ByRef dDate As Date) As String
        ' Builds a #-delimited SQL date literal, #YYYY/MM/DD# with zero-padded month and day. The
        ' fixed year-first order keeps day and month from swapping under locale settings.
        DateToDatabase = "#" & VB6.Format(dDate, "YYYY") & "/" & VB6.Format(dDate, "MM") & "/" & VB6.Format(dDate, "DD") & "#"

    End Function
    ' The key of a new member of a keyed collection: Str(Count + 1), raised while a member still
    ' holds it, as after a Remove. Str puts a leading space before the number.
    Friend Function NextFreeKey(ByVal oCol As Collection) As String
        Dim n As Integer = oCol.Count + 1
        Do While oCol.Contains(Str(n))
            n += 1
        Loop
        Return Str(n)
    End Function
End Module
