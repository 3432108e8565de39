' Groups unrelated helper routines: inserting text into a file path, defaulting Nothing or DBNull
' values, turning packed-decimal strings into numbers, validating an XML file against a schema,
' replacing certain characters and character pairs with Nordic and German letters, reading a
' language code, guessing a file's encoding, trimming a trailing line break, and GZip
' decompression. XML validation shares state with its event handler through the module-level list
' aValidationError and the flags bValidationErrorExists and bValidationWarningExists.
' ValidateXMLFile resets that state, the handler fills it while the document loads, and the
' function then hands it back. GZIPUnCompress delegates to GZIPDeCompress, which pumps the GZip
' stream through CopyStreamToStream. The structures keep their field order because VB structures
' default to sequential layout when marshaled.
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility
Imports System.Collections

Partial Module vb_Utils
    'Used in STRUCTURE BROWSEINFO

    Public Function AddTextToFilename(ByVal sOriginalFilename As String, ByVal sTextToAdd As String, ByVal bAddBeforeExtension As Boolean, ByVal bAddBeforeFilename As Boolean) As String

        '**************************************************************************************
        'Purpose:   This Function will add sTextToAdd either before extension or before filename
        'Copy of function in BabelExport
        '**************************************************************************************

        On Error GoTo L0

        Dim sTmp As String
        Dim i As Integer

        ' Extension insertion takes precedence: bAddBeforeFilename is read only when
        ' bAddBeforeExtension is False, and with both flags False the name comes back unchanged.
        If bAddBeforeExtension = True Then

            ' With no backslash i is 0 and the whole name is searched as the file part.
            i = InStrRev(sOriginalFilename, "\", , CompareMethod.Text)
            Dim lCount As Integer
            ' Prefixing a backslash shifts positions by one, so the Mid starts exactly at the last
            ' backslash, or at the added one when there is none. lCount is therefore the dot's
            ' offset from that backslash, and dots in folder names are never seen. Example:
            ' "C:\dir\file.txt" gives i = 7, the searched text "\file.txt" and lCount = 6.
            lCount = InStrRev(Mid("\" & sOriginalFilename, i + 1), ".", , CompareMethod.Text)
            ' lCount cannot be 1 because position 1 of the searched text is always the backslash,
            ' so 0 means no dot and the text is appended at the end.
            If lCount > 1 Then
                ' Continuing the example with "_x": Left(..., 11) is "C:\dir\file" and Mid(...,
                ' 12) is ".txt", giving "C:\dir\file_x.txt".
                sTmp = Left(sOriginalFilename, i + lCount - 2) & sTextToAdd & Mid(sOriginalFilename, i + lCount - 1)
            Else
                sTmp = sOriginalFilename & sTextToAdd
            End If

        Else
            If bAddBeforeFilename Then
                i = InStrRev(sOriginalFilename, "\", , CompareMethod.Text)
                ' Inserts right after the last backslash; with no backslash i is 0, so the text
                ' goes in front of the whole name.
                sTmp = Left(sOriginalFilename, i) & sTextToAdd & Mid(sOriginalFilename, i + 1)
            Else
                sTmp = sOriginalFilename
            End If
        End If

        On Error GoTo 0
        AddTextToFilename = sTmp

        Exit Function

' Any runtime error above lands here and the original name is returned unchanged.
L0:
        AddTextToFilename = sOriginalFilename

    End Function
    ''' <summary>
    ''' For an unconstrained value type such as Integer, Is Nothing is False, so a zero is returned
    ''' as is; only DBNull or a null reference yields DefaultValue.
    ''' </summary>
    Public Function NotNull(Of T)(ByVal Value As T, ByVal DefaultValue As T) As T
        'Check is the value from registry read by oOptions is empty or notexisting
        If Value Is Nothing OrElse IsDBNull(Value) Then
            Return DefaultValue
        Else
            Return Value
        End If
    End Function
    Structure OSVERSIONINFO
        Dim OSVSize As Integer
        Dim dwVerMajor As Integer
        Dim dwVerMinor As Integer
        Dim dwBuildNumber As Integer
        Dim PlatformID As Integer
        ''' <summary>
        ''' Marshaled as an inline array of exactly 128 characters, and VBFixedString gives the same
        ''' fixed length to VB file I/O.
        ''' </summary>
        <VBFixedString(128), MarshalAs(UnmanagedType.ByValArray, SizeConst:=128)> Dim szCSDVersion() As Char
    End Structure 'OSVERSIONINFO

    ''' <summary>
    ''' Each character is read as one byte through Asc. Every byte but the last adds two digits
    ''' (high nibble, then low nibble), while the last adds only its low nibble, and a high nibble
    ''' of 13 puts a minus sign in front. Example: bytes &amp;H12 and &amp;HD4 build "-124", and
    ''' pScale 2 gives -1.24. Asc maps characters above 127 through the current code page, so the
    ''' string has to come from that same code page.
    ''' </summary>
    Function TranslatePackedDecimal(ByVal pd As String, ByVal pScale As Integer) As Double
        ' Translate a packed decimal value.  Must pass the string
        ' the first 'digit' contains the sign of the value.

        ' Apparently, +ve sign is represented by &0C and -ve sign by &0D.
        ' (This was found by looking at a data file dump of the packed decimal sign
        ' once the rest of the data had been translated!!)

        Dim outstring As String
        Dim i As Integer
        Dim b As Byte
        Dim ch
        Dim pValue As Double
        For i = 1 To Len(pd)
            b = Asc(Mid(pd, i, 1))
            ch = Mid(pd, i, 1)
            If i = Len(pd) Then
                If (b And &HF0) / 16 = 13 Then
                    ' negative value
                    outstring = "-" & outstring
                End If
            Else
                outstring = outstring & CInt((CInt((b And &HF0)) / 16))
            End If

            outstring = outstring & (CInt(b And &HF))

        Next
        pValue = CDbl(outstring)
        ' Any non-zero pScale divides by that power of ten; zero keeps the whole number.
        If pScale Then
            pValue = pValue / (10 ^ pScale)
        End If

        TranslatePackedDecimal = pValue

    End Function
    ''' <summary>
    ''' Schema is passed to XmlSchemaCollection.Add as a schema location, and XMLDoc goes to
    ''' XmlTextReader as a file path or URL, not as XML text. The returned ArrayList is the shared
    ''' aValidationError itself, so the next call clears a list that a caller may still hold.
    ''' </summary>
    Public Function ValidateXMLFile(ByVal Schema As String, ByVal sNameSpace As String, ByVal XMLDoc As String, ByRef bErrorExists As Boolean, ByRef bWarningExists As Boolean) As ArrayList

        'This function will Validate a XMLDocument against a Schema
        ' You will have to decide in code how to handle Warnings and/or Errors.

        Dim oXMLDoc As New System.Xml.XmlDocument
        Dim oValidator As System.Xml.XmlValidatingReader
        Dim schemaCollection As New System.Xml.Schema.XmlSchemaCollection

        ' Clear the local Errorlist before checking
        aValidationError.Clear()
        bValidationErrorExists = False
        bValidationWarningExists = False

        schemaCollection.Add(sNameSpace, Schema)
        oValidator = New System.Xml.XmlValidatingReader(New System.Xml.XmlTextReader(XMLDoc))
        ' Do not resolve external entities in the document
        oValidator.XmlResolver = Nothing
        oValidator.Schemas.Add(schemaCollection)

        ' Set up the callback for any validation info.
        AddHandler oValidator.ValidationEventHandler, AddressOf XMLValidationCallBack
        ' Load drives the validating reader to the end, raising the callback for each problem. A
        ' fatal exception, such as malformed XML, stops loading and its message is added in the
        ' Catch without touching the error flag, so the list can hold entries while bErrorExists
        ' is False.
        Try
            oXMLDoc.Load(oValidator)
        Catch ex As Exception
            aValidationError.Add(ex.Message)
            If Not oValidator Is Nothing Then
                oValidator.Close()
                oValidator = Nothing
            End If

            If Not oXMLDoc Is Nothing Then
                oXMLDoc = Nothing
            End If

            If Not schemaCollection Is Nothing Then
                schemaCollection = Nothing
            End If

        Finally
            If Not oValidator Is Nothing Then
                oValidator.Close()
            End If
            oValidator = Nothing
            oXMLDoc = Nothing
            schemaCollection = Nothing
        End Try

        ' Copied after Finally, so the flags reflect every callback raised before loading stopped.
        bErrorExists = bValidationErrorExists
        bWarningExists = bValidationWarningExists

        Return aValidationError

    End Function
    ''' <summary>
    ''' Each entry holds a severity header, the line number and position taken from e.Exception, and
    ''' the message, separated by CRLF.
    ''' </summary>
    Private Sub XMLValidationCallBack(ByVal sender As Object, ByVal e As System.Xml.Schema.ValidationEventArgs)
        ' Handle the validation error or warning messages.
        Select Case e.Severity
            Case System.Xml.Schema.XmlSeverityType.Error
                bValidationErrorExists = True
                aValidationError.Add("Error: " & vbCrLf & "LineNo: " & e.Exception.LineNumber.ToString & "      LinePos: " & e.Exception.LinePosition & vbCrLf & e.Message & vbCrLf)
            Case System.Xml.Schema.XmlSeverityType.Warning
                bValidationWarningExists = True
                aValidationError.Add("Warning: " & vbCrLf & "LineNo: " & e.Exception.LineNumber.ToString & "      LinePos: " & e.Exception.LinePosition & vbCrLf & e.Message & vbCrLf)
        End Select
    End Sub
    ''' <summary>
    ''' Chr converts each number to a character through the current ANSI code page, so which
    ''' characters these rules match depends on the machine's code page. Replacements run in order:
    ''' each Chr(195) pair is replaced as a unit, and the single-character rules below then run on
    ''' whatever is left.
    ''' </summary>
    Public Function ReplaceUTF8Characters(ByVal s As String) As String


        s = s.Replace(Chr("142").ToString, "Ö")
        s = s.Replace("Â", "Æ")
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
    ''' is empty. OpenTextFile with create set to False raises an error if the file is absent, and
    ''' TristateFalse opens the file as ASCII.
    ''' </summary>
    Public Function GetLanguageCodeFromFile() As String
        ' 06.02.2012 - retrieve languagecode from file "language.txt"

        Dim fso As Scripting.FileSystemObject
        Dim tsInput As Scripting.TextStream

        Dim sTxt As String

        fso = New Scripting.FileSystemObject

        tsInput = fso.OpenTextFile(My.Application.Info.DirectoryPath & "\language.txt", Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)

        ' Finally closes the stream even if ReadLine fails.
        Try
            If Not tsInput.AtEndOfStream Then sTxt = tsInput.ReadLine
        Finally
            tsInput.Close()
        End Try
        fso = Nothing

        Return sTxt


    End Function
    ''' <summary>
    ''' Returns "" for a missing file. The XML test runs first, so a file starting with a UTF-8 byte
    ''' order mark followed by "&lt;" (EF BB BF 3C) reports "XML", not "UTF-8". Files shorter than
    ''' five bytes leave the rest of bom as zeros, so an empty file reports "ASCII".
    ''' </summary>
    Public Function DetectEncoding(ByVal filename As String) As String
        ' Find the encoding of a file from its first bytes
        Dim sEncoding As String = ""

        If System.IO.File.Exists(filename) Then
            Dim oFile As New System.IO.FileStream(filename, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            If oFile.CanSeek Then
                ' bom(4) declares five bytes, at indexes 0 to 4, matching the five read next.
                Dim bom(4) As Byte
                oFile.Read(bom, 0, 5)
                If Chr(bom(0)) = "<" Or Chr(bom(3)) = "<" Then
                    sEncoding = "XML"
                ElseIf bom(0) = &HEF And bom(1) = &HBB And bom(2) = &HBF Then
                    sEncoding = "UTF-8"
                ElseIf bom(0) = &HFF And bom(1) = &HFE Then
                    sEncoding = "ucs-21e, ucs-41e or ucs-161e"
                ElseIf bom(0) = &HFE And bom(1) = &HFF Then
                    sEncoding = "utf-16 or ucs-2"
                ElseIf bom(0) = 0 And bom(1) = 0 And bom(2) = &HFE And bom(3) = &HFF Then
                    sEncoding = "ucs-4"
                Else
                    sEncoding = "ASCII"
                End If
                oFile.Seek(0, System.IO.SeekOrigin.Begin)
            End If
            oFile.Close()
        End If

        Return sEncoding
    End Function

    'Memory Status Structure
    Private Structure MEMORYSTATUS
        Dim dwLength As Integer
        Dim dwMemoryLoad As Integer
        Dim dwTotalPhys As Integer
        Dim dwAvailPhys As Integer
        Dim dwTotalPageFile As Integer
        Dim dwAvailPageFile As Integer
        Dim dwTotalVirtual As Integer
        Dim dwAvailVirtual As Integer
    End Structure 'MEMORYSTATUS

    'POINT API Type
    Structure POINTAPI
        Dim x As Integer
        Dim y As Integer
    End Structure 'POINTAPI

    'HELPWININFO API Type
    Structure HELPWININFO
        Dim wStructSize As Integer
        Dim x As Integer
        Dim y As Integer
        Dim dx As Integer
        Dim dy As Integer
        Dim wMax As Integer
        <VBFixedString(2), MarshalAs(UnmanagedType.ByValArray, SizeConst:=2)> Dim rgchMember() As Char
    End Structure 'HELPWININFO

    'HELPINFO API Type
    Structure HELPINFO
        Dim cbSize As Integer
        Dim iContextType As Integer
        Dim iCtrlId As Integer
        Dim hItemHandle As Integer
        Dim dwContextId As Integer
        ''' <summary>
        ''' The nested POINTAPI is laid out inline after dwContextId as two Integers.
        ''' </summary>
        Dim MousePos As POINTAPI
    End Structure 'HELPINFO

    'VS_FIXEDFILEINFO API Type
    Structure VS_FIXEDFILEINFO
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
    End Structure 'VS_FIXEDFILEINFO

    Structure BROWSEINFO
        Dim hOwner As Integer
        Dim pidlRoot As Integer
        Dim pszDisplayName As String
        Dim lpszTitle As String
        Dim ulFlags As Integer
        Dim lpfn As Integer
        Dim lParam As Integer
        Dim iImage As Integer
    End Structure
    Public Enum ErrorMessageType
        Dont_Show
        Use_ERR_Raise
        Use_MsgBox
    End Enum
    ''' <summary>
    ''' Pairs a display string with an integer tag; list controls show the item through ToString.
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
                Return m_ItemData
            End Get
            Set(ByVal Value As Integer)
                m_ItemData = Value
            End Set
        End Property
        Public Property ItemString() As String
            Get
                Return m_ItemString
            End Get
            Set(ByVal Value As String)
                m_ItemString = Value
            End Set
        End Property
        Public Overrides Function ToString() As String
            Return m_ItemString
        End Function

        ''' <summary>
        ''' Compares only the text: a plain String equal to ItemString also counts as equal,
        ''' ItemData is ignored, and a Nothing argument throws NullReferenceException.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Return (obj.ToString = m_ItemString)
        End Function

    End Class
    ''' <summary>
    ''' Runs under On Error Resume Next, so a control whose BackColor cannot be set is passed over.
    ''' TypeName gives the runtime class name, and only controls placed directly on frm are visited;
    ''' those inside a GroupBox or Panel keep their colours.
    ''' </summary>
    Sub FormVismaStyle(ByVal frm As System.Windows.Forms.Form, Optional ByVal sPic As String = "", Optional ByVal lHeight As Long = 650)
        Dim oObject As Object
        Dim sObjectName As String

        On Error Resume Next

        If lHeight = 0 Then
            lHeight = 650
        End If

        ' set all formcontrols backcolor; use same way as in VB6 for compatibility reasons

        frm.BackColor = System.Drawing.Color.LightGray

        For Each oObject In frm.Controls

            sObjectName = TypeName(oObject)
            Select Case sObjectName
                Case "Label"
                    oObject.BackColor = System.Drawing.Color.LightGray
                Case "CheckBox"
                    oObject.BackColor = System.Drawing.Color.LightGray
                Case "TextBox"
                    oObject.BackColor = System.Drawing.Color.LightGray
                Case "OptionButton", "RadioButton"
                    oObject.BackColor = System.Drawing.Color.LightGray
                Case "CommandButton", "Button"
                    oObject.BackColor = System.Drawing.Color.LightGray
                Case "Menu"
                    oObject.BackColor = System.Drawing.Color.LightGray
                Case "Toolbar"
                    oObject.BackColor = System.Drawing.Color.LightGray
                Case "ListView"
                    oObject.BackColor = System.Drawing.Color.LightGray
                Case "Frame", "GroupBox"

                    If oObject.Name = "frameLabels" Then
                        oObject.BackColor = System.Drawing.Color.LightGray
                    Else
                        oObject.BackColor = System.Drawing.Color.LightGray
                    End If
            End Select

        Next oObject
    End Sub
    ''' <summary>
    ''' Rebuilds the date with DaysInMonth as the day, which also drops the time part; any date in
    ''' February of a leap year gives the 29th.
    ''' </summary>
    Public Function vb_LastDayOfMonth(ByVal aDate As Date) As Date
        Return (New Date(aDate.Year, aDate.Month, System.DateTime.DaysInMonth(aDate.Year, aDate.Month)))
    End Function
    ''' <summary>
    ''' Scans backward from the end for the newline sequence and truncates the file at its first
    ''' byte, so the last line break and anything after it are removed. Example: bytes "ab" CR LF
    ''' "x" (length 5): i = 0 reads LF and "x", i = 1 reads CR LF, and SetLength(5 - 3) leaves "ab".
    ''' With no match, the file is left untouched.
    ''' </summary>
    Public Sub RemoveLastCRLFInFile(ByVal sFilename As String)
        ' Removes the last CRLF in a specific file
        Dim sCRLF = Environment.NewLine
        Dim fileByte = System.Text.Encoding.ASCII.GetBytes((sCRLF))
        Dim CRLFByte((fileByte.Length - 1)) As Byte
        Dim i As Integer = 0
        Dim CRLF As String

        ' The file is opened only when CheckFile returns less than 50.
        If CheckFile(sFilename, ErrorMessageType.Dont_Show, "") < 50 Then
            Using fileStream = System.IO.File.Open(sFilename, IO.FileMode.Open, System.IO.FileAccess.ReadWrite)
                ' Stops once the window would start before byte 0, so files shorter than the
                ' sequence are never read.
                Do While i + fileByte.Length <= fileStream.Length
                    fileStream.Seek(-(fileByte.Length + i), IO.SeekOrigin.End)
                    fileStream.Read(CRLFByte, 0, fileByte.Length)
                    CRLF = System.Text.Encoding.ASCII.GetString(CRLFByte)
                    If CRLF = sCRLF Then
                        fileStream.SetLength((fileStream.Length - (fileByte.Length + i)))
                        Exit Do
                    End If
                    i += 1
                Loop
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Decodes Base64, decompresses with GZip and reads the result as text; StreamReader uses UTF-8
    ''' unless a byte order mark says otherwise. Invalid Base64 throws FormatException.
    ''' </summary>
    Public Function GZ_UnZip(ByVal compressedText As String) As String
        Dim uncompressedText As String = ""

        Dim buffer() As Byte = Convert.FromBase64String(compressedText)

        Using memoryStream As New IO.MemoryStream(buffer)
            Using gzipStream As New IO.Compression.GZipStream(memoryStream, IO.Compression.CompressionMode.Decompress)
                Using streamReader As New IO.StreamReader(gzipStream)
                    uncompressedText = streamReader.ReadToEnd()
                End Using
            End Using
        End Using

        Return uncompressedText
    End Function
    Public Function GZIPUnCompress(ByVal compressed As Byte()) As Byte()
        Return GZIPDeCompress(compressed)
    End Function
    ''' <summary>
    ''' compress is ByRef but is only read. The inner Usings close the GZip and input streams before
    ''' ToArray, and output is disposed only after its bytes are taken.
    ''' </summary>
    Public Function GZIPDeCompress(ByRef compress() As Byte) As Byte()
        Using output As New IO.MemoryStream()
            Using input As New IO.MemoryStream(compress)
                Using gzipStream As New IO.Compression.GZipStream(input, IO.Compression.CompressionMode.Decompress)

                    CopyStreamToStream(gzipStream, output)

                End Using
                Return output.ToArray()
            End Using
        End Using
    End Function
    Public Sub CopyStreamToStream(ByVal input As IO.Stream, ByVal output As IO.Stream)
        ' The buffer length is the value of BIF_BROWSEINCLUDEFILES.
        Dim buffer As Byte() = New Byte(BIF_BROWSEINCLUDEFILES - 1) {}
        Dim cbSize As Integer
        ' InlineAssignHelper stores the count and returns it, so the loop runs until Read returns
        ' 0 at end of stream and writes only the bytes actually read on each pass.
        Do While InlineAssignHelper(cbSize, input.Read(buffer, 0, buffer.Length)) > 0
            output.Write(buffer, 0, cbSize)
        Loop
    End Sub
    Private Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
        target = value
        Return value
    End Function

    ''' <summary>
    ''' ASCII encoding counts one byte per character, even for characters it cannot represent, while
    ''' UTF-8 needs two to four bytes for anything above 127. The counts therefore differ exactly
    ''' when the string holds a non-ASCII character. Example: "abc" gives 3 and 3 (False), while "æ"
    ''' gives 1 and 2 (True). A Nothing input throws ArgumentNullException.
    ''' </summary>
    Public Function IsUnicode(ByVal input As String) As Boolean
        Dim asciiBytesCount As Object = System.Text.Encoding.ASCII.GetByteCount(input)
        Dim unicodBytesCount As Object = System.Text.Encoding.UTF8.GetByteCount(input)
        Return (asciiBytesCount <> unicodBytesCount)
    End Function

End Module
