' A grab-bag of helpers: Win32 interop structures, string and filename tools, a packed-decimal
' reader, XML schema validation, encoding sniffing, form colouring, file trimming and GZip
' decompression. ValidateXMLFile and XMLValidationCallBack share the module-level aValidationError
' list and the two validation flags: the validator resets them, the callback fills them while the
' document loads, and the validator copies them out afterwards. GZIPUnCompress and GZIPDeCompress
' copy streams through CopyStreamToStream. Option Compare Text makes every string "=" in this file
' case-insensitive, including _MyListBoxItem.Equals, but not String.Replace.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Text
Imports System.IO.Directory
Imports System.IO
Imports System.Data.SqlClient
Imports System.IO.Compression
Imports DGVPrinterHelper
Imports Microsoft.Identity.Client
Imports BabelEvents.Invoices

Partial Module vb_Utils
	''' <summary>
	''' Mirrors the Win32 folder-browse structure; handle and pointer members are 32-bit Integer,
	''' and field order and widths must stay as they are if it is passed to native code.
	''' </summary>
	Public Structure BROWSEINFO
		Dim hOwner As Integer
		Dim pidlRoot As Integer
		Dim pszDisplayName As String
		Dim lpszTitle As String
		Dim ulFlags As Integer
		Dim lpfn As Integer
		Dim lParam As Integer
		Dim iImage As Integer
	End Structure
	''' <summary>
	''' By the Win32 convention the caller sets OSVSize to the structure size before the call;
	''' szCSDVersion is marshalled inline as exactly 128 chars.
	''' </summary>
	Public Structure OSVERSIONINFO
		Dim OSVSize As Integer
		Dim dwVerMajor As Integer
		Dim dwVerMinor As Integer
		Dim dwBuildNumber As Integer
		Dim PlatformID As Integer
		<VBFixedString(128), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=128)> Dim szCSDVersion() As Char
	End Structure
	'Recourceinfo
	Private Structure MEMORYSTATUS
		Dim dwLength As Integer
		Dim dwMemoryLoad As Integer
		Dim dwTotalPhys As Integer
		Dim dwAvailPhys As Integer
		Dim dwTotalPageFile As Integer
		Dim dwAvailPageFile As Integer
		Dim dwTotalVirtual As Integer
		Dim dwAvailVirtual As Integer
	End Structure
	Public Structure VS_FIXEDFILEINFO
		Dim dwSignature As Integer
		Dim dwStrucVersion As Integer
		Dim dwFileVersionMS As Integer
		Dim dwFileVersionLS As Integer
		Dim dwProductVersionMS As Integer
		Dim dwProductVersionLS As Integer
		Dim dwFileFlagsMask As Integer
		Dim dwFileFlags As Integer
		Dim dwFileOS As Integer
		Dim dwFileType As Integer
		Dim dwFileSubtype As Integer
		Dim dwFileDateMS As Integer
		Dim dwFileDateLS As Integer
	End Structure
	''' <summary>
	''' rgchMember is marshalled inline as a fixed two-char array.
	''' </summary>
	Public Structure HELPWININFO
		Dim wStructSize As Integer
		Dim x As Integer
		Dim y As Integer
		Dim dx As Integer
		Dim dy As Integer
		Dim wMax As Integer
		<VBFixedString(2), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=2)> Dim rgchMember() As Char
	End Structure
	''' <summary>
	''' MousePos is embedded by value, so POINTAPI's two Integers are part of this layout.
	''' </summary>
	Public Structure HELPINFO
		Dim cbSize As Integer
		Dim iContextType As Integer
		Dim iCtrlId As Integer
		Dim hItemHandle As Integer
		Dim dwContextId As Integer
		Dim MousePos As POINTAPI
	End Structure
	Public Structure POINTAPI
		Dim x As Integer
		Dim y As Integer
	End Structure

	Public Enum ErrorMessageType
		Dont_Show = 0
		Use_ERR_Raise = 1
		Use_MsgBox = 2
	End Enum

    ''' <summary>
    ''' bAddBeforeExtension wins if both flags are set; if neither is set, or any step raises an
    ''' error, the name comes back unchanged.
    ''' </summary>
    Public Function AddTextToFilename(ByVal sOriginalFilename As String, ByVal sTextToAdd As String, ByVal bAddBeforeExtension As Boolean, ByVal bAddBeforeFilename As Boolean) As String
        On Error GoTo skip

        Dim iLastBackSlash As Integer ' Mark the position of the last backslash, which is assume to mark last folder in path

        If bAddBeforeExtension Then
            ' i.e add test etc. before extention;
            iLastBackSlash = InStrRev(sOriginalFilename, "\", , CompareMethod.Text)
            ' The "\" prefix keeps the search one position ahead, so a dot found only as the
            ' name's first character gives 2, while no dot gives 0. Example: "C:\dir\file.txt" has
            ' its last backslash at 7; Mid gives "\file.txt", whose dot is at 6.
            Dim iPlaceOfExtention As Integer = InStrRev(Mid("\" & sOriginalFilename, iLastBackSlash + 1), ".", , CompareMethod.Text)
            If iPlaceOfExtention > 1 Then
                ' Continuing the example, Left(s, 7+6-2=11) is "C:\dir\file", and the text goes
                ' before ".txt", giving "C:\dir\file_x.txt" for "_x".
                AddTextToFilename = Left(sOriginalFilename, iLastBackSlash + iPlaceOfExtention - 2) & sTextToAdd & Mid(sOriginalFilename, iLastBackSlash + iPlaceOfExtention - 1)
            Else
                ' No dot in the last segment, so the text goes at the very end.
                AddTextToFilename = sOriginalFilename & sTextToAdd
            End If
            Exit Function
        End If

        If bAddBeforeFilename Then
            iLastBackSlash = InStrRev(sOriginalFilename, "\", , CompareMethod.Text)
            ' With no backslash, iLastBackSlash is 0 and the text is simply prepended.
            AddTextToFilename = Left(sOriginalFilename, iLastBackSlash) & sTextToAdd & Mid(sOriginalFilename, iLastBackSlash + 1)
            Exit Function
        End If

        Return sOriginalFilename

skip:
        Return sOriginalFilename
    End Function
    ''' <summary>
    ''' Covers both Nothing and DBNull, so values read from a DataRow can be passed straight in.
    ''' </summary>
    Public Function NotNull(Of T)(ByVal Value As T, ByVal DefaultValue As T) As T
        If Value Is Nothing OrElse IsDBNull(Value) Then
            Return DefaultValue
        Else
            Return Value
        End If
    End Function
    Public Function TranslatePackedDecimal(ByVal pd As String, ByVal pScale As Integer) As Double
        ' Translates IBM pakket decimal to "strings" decimals
        ' Used primary for PostgreSQL

        Dim pdLen, I As Integer
        Dim sStr As String

        pdLen = Len(pd)
        ' Every byte adds its low nibble as a digit; every byte except the last also adds its high
        ' nibble first. Example: bytes &H12, &HD5 give "12", then the last byte's high nibble 13
        ' turns it into "-12" and its low nibble gives "-125".
        For I = 1 To pdLen
            Dim this_char As Byte = Asc(Mid(pd, I, 1))
            Dim ch As Object = Mid(pd, I, 1)
            If I = Len(pd) Then 'sjekken og minus forran tallet når vi er sist i felt
                If (this_char And &HF0) / &H10 = 13 Then
                    sStr = "-" & sStr
                End If
            Else
                sStr = sStr & CInt((this_char And &HF0) / &H10)
            End If
            sStr = sStr & (this_char And &HF)
        Next I
        '--- Convert to double
        TranslatePackedDecimal = CDbl(sStr)
        '--- Set scale
        If pScale Then
            TranslatePackedDecimal = TranslatePackedDecimal / (10 ^ pScale)
        End If
    End Function
    ''' <summary>
    ''' Schema and XMLDoc are handed to XmlSchemaCollection.Add and XmlTextReader as locations, not
    ''' as XML text. The returned list is the shared module list, so the next call clears it.
    ''' </summary>
    Public Function ValidateXMLFile(ByVal Schema As String, ByVal sNameSpace As String, ByVal XMLDoc As String, ByRef bErrorExists As Boolean, ByRef bWarningExists As Boolean) As System.Collections.ArrayList
        Dim xmlDom As New System.Xml.XmlDocument
        Dim sr As System.Xml.XmlTextReader
        Dim oReader As System.Xml.XmlValidatingReader
        Dim sc As System.Xml.Schema.XmlSchemaCollection

        sc = New System.Xml.Schema.XmlSchemaCollection
        ' InitialiseSchema class variables
        aValidationError.Clear()
        bValidationErrorExists = False
        bValidationWarningExists = False

        sc.Add(sNameSpace, Schema)

        ' Initialise the XmlTextReader, XmlValidatingReader
        sr = New System.Xml.XmlTextReader(XMLDoc)
        oReader = New System.Xml.XmlValidatingReader(sr)
        ' Do not resolve external entities
        oReader.XmlResolver = Nothing
        oReader.Schemas.Add(sc)

        ' Set namespace and the validation event handler.
        AddHandler oReader.ValidationEventHandler, AddressOf XMLValidationCallBack

        Try
            ' Validate the XML document against the schema
            xmlDom.Load(oReader)
        Catch ex As Exception
            aValidationError.Add(ex.Message)
            If Not oReader Is Nothing Then
                oReader.Close()
                oReader = Nothing
            End If
            If Not xmlDom Is Nothing Then xmlDom = Nothing
            If Not sc Is Nothing Then sc = Nothing
        Finally
            If Not oReader Is Nothing Then oReader.Close()
            oReader = Nothing
            xmlDom = Nothing
            sc = Nothing

        End Try
        bErrorExists = bValidationErrorExists
        bWarningExists = bValidationWarningExists
        ValidateXMLFile = aValidationError

    End Function
    ''' <summary>
    ''' Runs during xmlDom.Load for each schema problem; severities other than Error and Warning are
    ''' ignored.
    ''' </summary>
    Private Sub XMLValidationCallBack(ByVal sender As Object, ByVal e As System.Xml.Schema.ValidationEventArgs)
        Select Case e.Severity
            Case Xml.Schema.XmlSeverityType.Error
                ' Handle error
                bValidationErrorExists = True
                aValidationError.Add("Error: " & vbCrLf & "LineNo: " & e.Exception.LineNumber.ToString & "      LinePos: " & e.Exception.LinePosition & vbCrLf & e.Message & vbCrLf)
            Case Xml.Schema.XmlSeverityType.Warning
                ' Handle warning
                bValidationWarningExists = True
                aValidationError.Add("Warning: " & vbCrLf & "LineNo: " & e.Exception.LineNumber.ToString & "      LinePos: " & e.Exception.LinePosition & vbCrLf & e.Message & vbCrLf)
        End Select

    End Sub
    ''' <summary>
    ''' Chr with codes above 127 maps through the system ANSI code page, so the characters searched
    ''' for depend on the machine's locale.
    ''' </summary>
    Public Function ReplaceUTF8Characters(ByVal s As String) As String

        'added 06.12.2007 :

        ' In ANSI and UNICODE coding scheme ?90F (and small case ?90f) comes before Æ and æ
        ' so in order to compare proper they should be replaced before comparation
        ' ÷90f where ÷ = CHR(195) in ANSI = "ö"
        ' ÷90F where ÷ = CHR(195) in ANSI = "Ö"

        ' CHR() values different from ANSI and UNICODE
        ' Replacements run in the listed order over the whole string, so each later line also sees
        ' the output of the earlier ones.
        s = s.Replace(Chr("142").ToString, "Ö")

        ' Hvis fil importert som UTF-8 feks opprettet med Notepad bruker vi denne:
        s = s.Replace("Â", "Æ")
        ' Each two-character sequence is replaced by a single character.
        s = s.Replace((Chr("195") & Chr("166")).ToString, "æ")
        s = s.Replace((Chr("195") & Chr("134")).ToString, "Æ")
        s = s.Replace((Chr("195") & Chr("184")).ToString, "ø")
        s = s.Replace((Chr("195") & Chr("152")).ToString, "Ø")
        s = s.Replace((Chr("195") & Chr("165")).ToString, "å")
        s = s.Replace((Chr("195") & Chr("133")).ToString, "Å")

        s = s.Replace((Chr("195") & Chr("188")).ToString, "ü")
        s = s.Replace((Chr("195") & Chr("156")).ToString, "Ü")

        s = s.Replace((Chr("195") & Chr("164")).ToString, "ä")
        s = s.Replace((Chr("195") & Chr("132")).ToString, "Ä")

        s = s.Replace((Chr("195") & Chr("182")).ToString, "ö")
        s = s.Replace((Chr("195") & Chr("150")).ToString, "Ö")

        s = s.Replace((Chr("195") & Chr("169")).ToString, "é")
        s = s.Replace((Chr("195") & Chr("137")).ToString, "É")
        s = s.Replace("©", "ö")

        s = s.Replace(Chr("128").ToString, "ä")
        s = s.Replace(Chr("190").ToString, "ö")
        s = s.Replace(Chr("142").ToString, "Ö")
        s = s.Replace(Chr("220").ToString, "Ä")
        s = s.Replace(Chr("136").ToString, "Ö")

        Return s
    End Function
    ''' <summary>
    ''' Returns the first line of language.txt in the application folder, or Nothing when the file
    ''' is empty. Because the file is opened with create set to False, a missing file raises an
    ''' error instead.
    ''' </summary>
    Public Function GetLanguageCodeFromFile() As String
        Dim FSo As Scripting.FileSystemObject
        Dim f1 As Scripting.TextStream

        'Read the LanguageChoice from File
        FSo = New Scripting.FileSystemObject
        f1 = FSo.OpenTextFile(My.Application.Info.DirectoryPath & "\language.txt", Scripting.IOMode.ForReading, False)

        If Not f1.AtEndOfStream Then GetLanguageCodeFromFile = f1.ReadLine
        f1.Close()
        FSo = Nothing

    End Function

    ''' <summary>
    ''' Returns "" when the file does not exist; otherwise the first five bytes are classified.
    ''' </summary>
    Public Function DetectEncoding(filename As String) As String

        Dim sResult As String = ""

        If File.Exists(filename) Then
            ' open file to read only
            Dim oStream As FileStream = New FileStream(filename, FileMode.Open, FileAccess.Read)

            ' check that the stream supports seeking
            If oStream.CanSeek = True Then
                ' read the first 5 bytes
                Dim buffer(4) As Byte
                oStream.Read(buffer, 0, 5)

                ' The "<" test comes before the byte-order-mark tests, so a UTF-8 file with a BOM
                ' followed by "<" (EF BB BF 3C) is reported as "XML".
                If Chr(buffer(0)) = "<" Or Chr(buffer(3)) = "<" Then ' Ikke godt nok !!!!!
                    sResult = "XML"
                ElseIf buffer(0) = &HEF And buffer(1) = &HBB And buffer(2) = &HBF Then ' &hEF = -17 &hBB = -69 &hBF = -65
                    sResult = "UTF-8"
                ElseIf buffer(0) = &HFF And buffer(1) = &HFE Then
                    sResult = "ucs-21e, ucs-41e or ucs-161e"
                ElseIf buffer(0) = &HFE And buffer(1) = &HFF Then
                    sResult = "utf-16 or ucs-2"
                ElseIf buffer(0) = &H0 And buffer(1) = &H0 And buffer(2) = &HFE And buffer(3) = &HFF Then
                    sResult = "ucs-4"
                Else
                    sResult = "ASCII" ' Can't be sure, this is all I dare to set it to
                End If

                ' reset position of reader
                oStream.Seek(0, SeekOrigin.Begin)

            End If

            ' close the file stream
            oStream.Close()

        End If

        Return sResult
    End Function
    ''' <summary>
    ''' On Error Resume Next makes any failing assignment skip to the next statement instead of
    ''' stopping the loop.
    ''' </summary>
    Public Sub FormGalbemexStyle(ByVal frm As System.Windows.Forms.Form, Optional ByVal sPic As String = "", Optional ByVal lHeight As Long = 650)
        Dim i As Integer
        Dim sTmp As String

        On Error Resume Next
        If lHeight = 0 Then
            lHeight = 650

        End If

        ' Sett fargen på bakgrunnen
        frm.BackColor = System.Drawing.Color.FromArgb(CType(231, Byte), CType(233, Byte), CType(236, Byte))

        ' Sett Gråfarge på alle kontrollene
        For Each ctl As System.Windows.Forms.Control In frm.Controls
            ' TypeName gives the exact runtime class name, so a derived control class with another
            ' name matches no branch.
            sTmp = TypeName(ctl)
            If UCase(sTmp) = "LABEL" Then
                ctl.BackColor = System.Drawing.Color.FromArgb(CType(231, Byte), CType(233, Byte), CType(236, Byte))

            ElseIf UCase(sTmp) = "CHECKBOX" Then
                ctl.BackColor = System.Drawing.Color.FromArgb(CType(231, Byte), CType(233, Byte), CType(236, Byte))

            ElseIf UCase(sTmp) = "TEXTBOX" Then
                ctl.BackColor = System.Drawing.Color.FromArgb(CType(231, Byte), CType(233, Byte), CType(236, Byte))

            ElseIf UCase(sTmp) = "OPTIONBUTTON" Then
                ctl.BackColor = System.Drawing.Color.FromArgb(CType(231, Byte), CType(233, Byte), CType(236, Byte))

            ElseIf UCase(sTmp) = "COMMANDBUTTON" Then
                ctl.BackColor = System.Drawing.Color.FromArgb(CType(231, Byte), CType(233, Byte), CType(236, Byte))

            ElseIf UCase(sTmp) = "MENU" Then
                ctl.BackColor = System.Drawing.Color.FromArgb(CType(231, Byte), CType(233, Byte), CType(236, Byte))

            ElseIf UCase(sTmp) = "TOOLBAR" Then
                ctl.BackColor = System.Drawing.Color.FromArgb(CType(231, Byte), CType(233, Byte), CType(236, Byte))

            ElseIf UCase(sTmp) = "LISTVIEW" Then
                ctl.BackColor = System.Drawing.Color.FromArgb(CType(231, Byte), CType(233, Byte), CType(236, Byte))

            ElseIf UCase(sTmp) = "FRAME" Then

                ' Inside a frame, the one named FRAMELABELS (any case) is grey, and all others get
                ' the form colour.
                If UCase(ctl.Name) = "FRAMELABELS" Then
                    ctl.BackColor = System.Drawing.Color.Gray
                Else
                    ctl.BackColor = System.Drawing.Color.FromArgb(CType(231, Byte), CType(233, Byte), CType(236, Byte))
                End If
            End If
        Next ctl

    End Sub
    ''' <summary>
    ''' The result is at midnight, whatever the input's time part; a February date in a leap year
    ''' gives the 29th, otherwise the 28th.
    ''' </summary>
    Public Function vb_LastDayOfMonth(ByVal aDate As Date) As Date
        ' Return last day of month
        vb_LastDayOfMonth = New DateTime(aDate.Year, aDate.Month, DateTime.DaysInMonth(aDate.Year, aDate.Month))
    End Function

    ''' <summary>
    ''' Scans backwards for the last newline sequence and cuts the file at its start, dropping
    ''' anything after it. Example: "A" CR LF "B" (4 bytes) fails at Index 0, matches at Index 1,
    ''' and is cut to length 1, leaving "A".
    ''' </summary>
    Public Sub RemoveLastCRLFInFile(ByVal sFilename As String)
        'The file may finish with one Silent Line - check this for the lines in the file
        'We will also loop thru the entire file. It is tempting just to loop the last striings,
        'but we want to cover also CRLF on each line
        Dim CrLfAscii As Object = System.Environment.NewLine
        Dim CrLfBytes As Object
        Dim ByteArray As Byte()
        Dim Index As Integer = 0
        Dim Temp As String
        Dim rc As vb_Utils.ErrorMessageType = ErrorMessageType.Dont_Show

        CrLfBytes = System.Text.ASCIIEncoding.ASCII.GetBytes(CrLfAscii)
        ReDim ByteArray(CrLfBytes.Length - 1)

        ' The file is only touched when CheckFile returns less than 50; no error message is shown
        ' because rc is Dont_Show.
        If CheckFile(sFilename, rc, "") < 50 Then

            Using BinaryReader As Object = File.Open(sFilename, FileMode.Open, FileAccess.ReadWrite)

                'loop through the complete file until EOF
                While Index + CrLfBytes.Length <= BinaryReader.Length
                    BinaryReader.Seek(-((CrLfBytes.Length) + Index), SeekOrigin.End) 'Starting from end of file go to the beginning of the crlf text
                    BinaryReader.Read(ByteArray, 0, CrLfBytes.Length) 'copy the Crlf text to a array
                    Temp = System.Text.Encoding.ASCII.GetString(ByteArray) 'Change the byte to a String
                    If Temp = CrLfAscii Then 'check if it is Crlf at the end of the file
                        BinaryReader.SetLength(BinaryReader.Length - (CrLfBytes.Length + Index))  'cut the file at the Crlf
                        Exit While
                    End If
                    Index += 1
                End While
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Input must be Base64 of GZip data, or Convert.FromBase64String throws. StreamReader decodes
    ''' as UTF-8 unless it detects a byte-order mark.
    ''' </summary>
    Public Function GZ_UnZip(ByVal compressedText As String) As String
        Dim uncompressedText As String = ""
        Dim compressedStream As Byte() = Convert.FromBase64String(compressedText)

        Using compressedStreamReader As New MemoryStream(compressedStream)
            Using zipStream As New GZipStream(compressedStreamReader, CompressionMode.Decompress)
                Using outputStream As New StreamReader(zipStream)
                    uncompressedText = outputStream.ReadToEnd()
                End Using
            End Using
        End Using

        Return uncompressedText
    End Function
    Public Function GZIPUnCompress(ByVal compressed As Byte()) As Byte()
        Return GZIPDeCompress(compressed)
    End Function
    ''' <summary>
    ''' The GZipStream is closed before ToArray, so all decompressed bytes are already in
    ''' decompressedStream.
    ''' </summary>
    Public Function GZIPDeCompress(ByRef compress As Byte()) As Byte()
        Using decompressedStream = New MemoryStream()
            Using compressStream = New MemoryStream(compress)
                Using zipstream = New GZipStream(compressStream, CompressionMode.Decompress)
                    CopyStreamToStream(zipstream, decompressedStream)
                End Using
                ' flush to byte array ...
                Return decompressedStream.ToArray()
            End Using
        End Using
    End Function
    Public Sub CopyStreamToStream(ByVal input As Stream, ByVal output As Stream)
        ' The buffer's length equals the constant BIF_BROWSEINCLUDEFILES, since VB array bounds
        ' are upper indexes.
        Dim buffer(BIF_BROWSEINCLUDEFILES - 1) As Byte
        Dim iLen As Integer
        ' InlineAssignHelper stores the count in iLen and returns it, so the loop ends when Read
        ' returns 0 at end of stream.
        Do While (InlineAssignHelper(iLen, input.Read(buffer, 0, buffer.Length))) > 0
            output.Write(buffer, 0, iLen)
        Loop
    End Sub
    Private Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
        target = value
        Return value
    End Function
    ''' <summary>
    ''' Pairs a display string with an integer tag; ToString makes list controls show ItemString.
    ''' </summary>
    Public Class _MyListBoxItem

        Private m_ItemData As Integer
        Private m_ItemString As String = ""

        Public Sub New(Optional ByVal sItemString As String = "", Optional ByVal iItemData As Integer = 0)
            m_ItemString = sItemString
            m_ItemData = iItemData
        End Sub

        Public Property ItemData() As Integer
            Get
                Return Me.m_ItemData
            End Get
            Set(ByVal Value As Integer)
                Me.m_ItemData = Value
            End Set
        End Property

        Public Property ItemString() As String
            Get
                Return Me.m_ItemString
            End Get
            Set(ByVal Value As String)
                Me.m_ItemString = Value
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return m_ItemString
        End Function

        ''' <summary>
        ''' Compares only the text, case-insensitively under Option Compare Text, so an item equals
        ''' a plain string or another item with the same text whatever their ItemData.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return obj.ToString = m_ItemString
        End Function

    End Class

    ''' <summary>
    ''' True only when the text contains a character outside ASCII: "æ" counts 1 ASCII byte but 2
    ''' UTF-8 bytes, while "abc" counts 3 in both; an empty string gives False.
    ''' </summary>
    Public Function IsUnicode(ByVal input As String) As Boolean
        Dim asciiBytesCount As Object = System.Text.Encoding.ASCII.GetByteCount(input)
        Dim unicodeBytesCount As Object = System.Text.Encoding.UTF8.GetByteCount(input)
        Return asciiBytesCount <> unicodeBytesCount
    End Function

End Module
