' Supplies the XML export helpers shared by the ISO 20022 writers in this module: Base64
' conversion, a file encoder that wraps Base64 output in 80-character lines under a header line, a
' writer that builds, saves and validates a skeleton payment document, and schema validation.
' Validation results pass through module-level state. XMLValidate clears the shared
' aValidationError list and the warning flag, ValidationCallBack fills that list and sets the
' flags, and callers read bValidationErrorExists and bValidationWarningExists afterwards. The
' document writer sets eControlLevel, which gates both its own validation check and the error
' recording in ValidateISO20022Characters, whose allowed characters depend on eExportBank.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System
Imports System.IO

Partial Module WriteISO20022


    ''' <summary>
    ''' Throws for Nothing instead of returning an empty string, so a missing buffer stays
    ''' distinguishable from an empty one; an empty array gives an empty string.
    ''' </summary>
    Public Function ToBase64(ByVal data As Byte()) As String
        If (data Is Nothing) Then Throw New ArgumentNullException("data")
        Return Convert.ToBase64String(data)
    End Function
    ''' <summary>
    ''' Convert.FromBase64String throws FormatException when the text is not valid Base64, so
    ''' callers get either the decoded bytes or an exception.
    ''' </summary>
    Public Function FromBase64(ByVal base64 As String) As Byte()
        If (base64 Is Nothing) Then Throw New ArgumentNullException("base64")
        Return Convert.FromBase64String(base64)
    End Function


    ''' <summary>
    ''' Replaces the content of sourceFile with its Base64 text split into 80-character lines,
    ''' leaves the result at targetFile with sPreJCL as the first line, and deletes sourceFile at
    ''' the end. The work takes two passes on disk: the whole Base64 string is written to targetFile
    ''' and moved over sourceFile, then sourceFile is re-read in chunks and wrapped into targetFile.
    ''' </summary>
    Private Sub EncodeFromFile(ByVal sourceFile As String, ByVal targetFile As String, ByVal sPreJCL As String)

        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oTarget As Scripting.TextStream

        Dim sReadString As String
        Dim sReadChunk As String
        ' Offsets and lengths into the carried buffer; they are Doubles but only ever hold string
        ' lengths or whole multiples of 80.
        Dim nStartPos As Double
        Dim nOutputLen As Double
        Dim nTextLen As Double
        ' Characters read per Read call, so the wrapping pass holds at most one chunk plus a
        ' partial line at a time.
        Const nStepLen As Integer = 1000000
        Dim bFound As Boolean = False

        Try

            sReadString = ""

            ' String.Contains is case-sensitive regardless of Option Compare Text; the progress
            ' message boxes below appear only for this file name.
            If sourceFile.Contains("ToBank.XML") Then
                bFound = True
            End If

            oFs = New Scripting.FileSystemObject

            If bFound Then
                MsgBox("Laget oFs før Base64 konvertering")
            End If

            Dim sBase64String As String = ""
            ' 08.04.2020

            If My.Computer.FileSystem.FileExists(sourceFile) Then

                ' The whole source is read into memory. A missing source leaves sBase64String
                ' empty, so an empty target is written. Example: a 300-byte file gives 400 Base64
                ' characters, four for every three bytes.
                Using fs As New System.IO.FileStream(sourceFile, System.IO.FileMode.Open)
                    Dim br As New BinaryReader(fs)
                    Dim bytesFile() As Byte = br.ReadBytes(CInt(fs.Length))
                    sBase64String = Convert.ToBase64String(bytesFile)
                    fs.Close()
                End Using

            End If

            If bFound Then
                MsgBox("Før skriving av Base64 fil")
            End If

            ' ForWriting with create set to True makes targetFile if it is absent and overwrites
            ' any existing content.
            oTarget = oFs.OpenTextFile(targetFile, Scripting.IOMode.ForWriting, True)
            oTarget.Write(sBase64String)
            oTarget.Close()

            If bFound Then
                MsgBox("Skrevet Base64 fil")
            End If

            oTarget = Nothing
            oFs = Nothing
            sBase64String = ""

            ' Forces a collection after the references to the large Base64 string and the file
            ' objects have been dropped.
            GC.Collect()
            If bFound Then
                MsgBox("Frigjort alt etter å Skrevet Base64 fil")
            End If

            ' Any old sourceFile is deleted first because FileSystemObject.MoveFile fails when the
            ' destination exists. After the move the Base64 text lives under sourceFile, and
            ' targetFile is free for the wrapped output.
            oFs = New Scripting.FileSystemObject
            If oFs.FileExists(sourceFile) Then
                oFs.DeleteFile(sourceFile)
            End If
            oFs.MoveFile(targetFile, sourceFile)

            If bFound Then
                MsgBox("Kopiert filer før Split80")
            End If

            'This is the part that converts the file and adds new lines for every 80 position, CR/LR
            If oFs.FileExists(targetFile) Then
                oFs.DeleteFile(targetFile)
            End If

            If bFound Then
                MsgBox("Slettet fil før Split80")
            End If


            oFile = oFs.OpenTextFile(sourceFile, Scripting.IOMode.ForReading, False)
            oTarget = oFs.OpenTextFile(targetFile, Scripting.IOMode.ForWriting, True)

            ' The header line comes before all data lines: sPreJCL passed through PadRight with
            ' width 80 and a space filler.
            oTarget.WriteLine(PadRight(sPreJCL, 80, " "))


            If bFound Then
                MsgBox("Åpnet filer for lesing og skriving før Split80")
            End If


            nStartPos = 0
            nOutputLen = 0
            nTextLen = 80
            sReadString = ""

            ' Each chunk is appended to the partial line the previous chunk left in sReadString,
            ' then all complete 80-character lines are written and the tail is kept.
            Do Until oFile.AtEndOfStream
                sReadChunk = oFile.Read(nStepLen)
                If sReadChunk = "" Then
                    Exit Do
                End If
                sReadString = sReadString & sReadChunk

                nStartPos = 0
                nOutputLen = sReadString.Length

                '01.06.2020
                Do While Len(sReadString) > 0
                    ' Example: with 250 characters buffered, lines start at 0, 80 and 160; at 240,
                    ' 240+80 exceeds 250, so the 10-character tail is carried to the next chunk.
                    ' With exactly 1,000,000 characters, the tail taken at 1,000,000 is empty and
                    ' the inner loop ends.
                    If nStartPos + 80 > nOutputLen Then
                        sReadString = sReadString.Substring(nStartPos)
                        Exit Do
                    Else
                        oTarget.WriteLine(sReadString.Substring(nStartPos, nTextLen))
                    End If
                    nStartPos = nStartPos + nTextLen
                Loop

            Loop

            ' The last partial line, shorter than 80, is written as it is; a total length that is
            ' an exact multiple of 80 leaves nothing here.
            If sReadString.Length > 0 Then
                oTarget.WriteLine(sReadString)
            End If

            If bFound Then
                MsgBox("Ferdig med å skrive Split80")
            End If


            oFile.Close()
            oTarget.Close()

            oFile = Nothing
            oTarget = Nothing

            ' Removes the intermediate unwrapped Base64 copy, so only targetFile remains.
            oFs.DeleteFile(sourceFile)
            oFs = Nothing

            GC.Collect()
            If bFound Then
                MsgBox("Ferdig med opprydning etter Split80")
            End If

        Catch exThrown As System.Exception

            ' Both streams are closed before the rethrow so the files are not left open; only the
            ' original Message is carried into the new exception, prefixed with the method name.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oTarget Is Nothing Then
                oTarget.Close()
                oTarget = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

            Throw New System.Exception("Function: EncodeFromFile" & vbCrLf & exThrown.Message)

        Finally

            If Not oFile Is Nothing Then
                oFile = Nothing
            End If
            If Not oTarget Is Nothing Then
                oTarget = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Builds a minimal ISO 20022 document: a declaration, a Document root with namespace and
    ''' schema-location attributes, and one pain.001.001.02 element holding a GrpHdr with empty
    ''' NbOfTxs and CtrlSum. It saves this to sFILE_Name and validates the saved file against the
    ''' schema file beside the application. Returns True on success; validation failures and other
    ''' errors are thrown, wrapped with a function label.
    ''' </summary>
    Public Function Write_Pain002_NordeaeGateway(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef sFILE_Name As String, ByRef iVB_Format_ID As Integer, ByRef sVB_I_Account As String, ByRef sVB_AdditionalID As String, ByRef sVB_CompanyNo As String, ByRef sVB_Branch As String, ByRef sVB_ClientNo As String, ByRef sSpecial As String, ByRef eBank As BabelFiles.Bank) As Boolean

        'Threshold level for testing validation, should be matched with similar variable in bb_Utils.SetupCOntrolLevel
        eControlLevel = BabelFiles.ControlLevel.NormalControl

        Dim oExportXml As System.Xml.XmlDocument
        Dim oLevel As System.Xml.XmlElement
        Dim oDeclaration As System.Xml.XmlDeclaration
        Dim oRoot As System.Xml.XmlElement
        Dim sPain002NameSpace As String
        Dim sPain002SchemaInstance As String
        Dim oAttributeSubGroup As System.Xml.XmlElement
        Dim oAttributeGroup As System.Xml.XmlElement
        Dim oAttributeItem As System.Xml.XmlElement
        Dim oFs As Scripting.FileSystemObject
        Dim bValidateFile As Boolean = True

        Try

            oExportXml = New System.Xml.XmlDocument
            ' With PreserveWhitespace set, Save adds no indentation, so the file carries no
            ' whitespace text beyond what the code creates.
            oExportXml.PreserveWhitespace = True

            oDeclaration = oExportXml.CreateXmlDeclaration("1.0", "UTF-8", "yes")

            oRoot = oExportXml.CreateElement("Document")
            ' DocumentElement is still Nothing here, so InsertBefore appends; the declaration
            ' becomes the first node and the root follows it.
            oExportXml.InsertBefore(oDeclaration, oExportXml.DocumentElement)
            oExportXml.AppendChild(oRoot)

            oLevel = oExportXml.CreateElement("pain.001.001.02")
            oRoot.AppendChild(oLevel)
            Using oWriter As System.Xml.XmlWriter = oLevel.CreateNavigator.AppendChild()
                oWriter.Close()
            End Using

            ''The need for these three lines was proved by testing
            sPain002NameSpace = "urn:iso:std:iso:20022:tech:xsd:pain.001.001.02"
            sPain002SchemaInstance = "http://www.w3.org/2001/XMLSchema-instance"
            oRoot.SetAttribute("xmlns", sPain002NameSpace)
            oRoot.SetAttribute("xmlns:xsi", sPain002SchemaInstance)
            ' This overload places schemaLocation in the XMLSchema-instance namespace declared on
            ' the line above.
            oRoot.SetAttribute("schemaLocation", sPain002SchemaInstance, "urn:iso:std:iso:20022:tech:xsd:pain.001.001.02 pain.001.001.02.xsd")

            oAttributeGroup = oExportXml.CreateElement("GrpHdr")
            oLevel.AppendChild(oAttributeGroup)
            ' Grpg is the preferred insertion point, with InitgPty as the fallback. GrpHdr has just
            ' been created empty, so neither exists here and InsertBefore with Nothing appends at
            ' the end of GrpHdr.
            oAttributeSubGroup = oExportXml.SelectSingleNode("/Document/pain.001.001.02/GrpHdr/Grpg")
            If oAttributeSubGroup Is Nothing Then
                oAttributeSubGroup = oExportXml.SelectSingleNode("/Document/pain.001.001.02/GrpHdr/InitgPty")
            End If
            oAttributeItem = oExportXml.CreateElement("NbOfTxs")
            oAttributeGroup.InsertBefore(oAttributeItem, oAttributeSubGroup)
            oAttributeItem = oExportXml.CreateElement("CtrlSum")
            oAttributeGroup.InsertBefore(oAttributeItem, oAttributeSubGroup)

            oAttributeGroup = Nothing
            oAttributeSubGroup = Nothing
            oAttributeItem = Nothing

            oLevel = Nothing
            oRoot = Nothing

            ' Validation below reads the saved file back from disk, not the in-memory document.
            oExportXml.Save(sFILE_Name)
            oExportXml = Nothing

            If Not bValidateFile Then
                oFs = New Scripting.FileSystemObject
                oFs.DeleteFile(sFILE_Name, True)

            Else
                oFs = New Scripting.FileSystemObject
                ' RunTime() chooses where the schema is looked up: the Mapping subfolder when it
                ' is true, otherwise the application folder itself. When the schema file is not
                ' found, no validation runs.
                If RunTime() Then
                    If oFs.FileExists(My.Application.Info.DirectoryPath & "\Mapping\pain.001.001.02_Valvoro.xsd") Then
                        '26.10.2015 - New check before validation
                        If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                            Call XMLValidate(My.Application.Info.DirectoryPath & "\Mapping\pain.001.001.02_Valvoro.xsd", "urn:iso:std:iso:20022:tech:xsd:pain.001.001.02", sFILE_Name)
                        End If
                    End If
                Else
                    If oFs.FileExists(My.Application.Info.DirectoryPath & "\pain.001.001.02_Valvoro.xsd") Then
                        '26.10.2015 - New check before validation
                        If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                            Call XMLValidate(My.Application.Info.DirectoryPath & "\pain.001.001.02_Valvoro.xsd", "urn:iso:std:iso:20022:tech:xsd:pain.001.001.02", sFILE_Name)
                        End If
                    End If
                End If

                ' Errors and warnings end the same way: every collected message is joined with
                ' CRLF and passed to LRS with id 35074 as the exception text.
                If bValidationErrorExists Then

                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                        Dim sTekst As String
                        Dim sValidation As String = ""
                        For Each sTekst In aValidationError
                            sValidation = sValidation & sTekst & vbCrLf
                        Next
                        Throw New System.Exception(LRS(35074, sValidation, Nothing, Nothing))
                    End If

                ElseIf bValidationWarningExists Then
                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                        Dim sTekst As String
                        Dim sValidation As String = ""
                        For Each sTekst In aValidationError
                            sValidation = sValidation & sTekst & vbCrLf
                        Next
                        Throw New System.Exception(LRS(35074, sValidation, Nothing, Nothing))
                    End If

                End If

            End If

        Catch exThrown As System.Exception


            If Not oAttributeGroup Is Nothing Then
                oAttributeGroup = Nothing
            End If
            If Not oAttributeSubGroup Is Nothing Then
                oAttributeSubGroup = Nothing
            End If
            If Not oAttributeItem Is Nothing Then
                oAttributeItem = Nothing
            End If
            If Not oRoot Is Nothing Then
                oRoot = Nothing
            End If
            If Not oLevel Is Nothing Then
                oLevel = Nothing
            End If

            If Not oExportXml Is Nothing Then
                oExportXml = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
            Throw New System.Exception("Function: WriteISO_20022Valvoro" & vbCrLf & exThrown.Message)

        Finally

            If Not oAttributeGroup Is Nothing Then
                oAttributeGroup = Nothing
            End If
            If Not oAttributeSubGroup Is Nothing Then
                oAttributeSubGroup = Nothing
            End If
            If Not oAttributeItem Is Nothing Then
                oAttributeItem = Nothing
            End If
            If Not oRoot Is Nothing Then
                oRoot = Nothing
            End If
            If Not oLevel Is Nothing Then
                oLevel = Nothing
            End If

            If Not oExportXml Is Nothing Then
                oExportXml = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try


        Return True

    End Function

    ''' <summary>
    ''' Loads XMLDoc, a file path, through a validating reader against Schema, which is registered
    ''' for sNameSpace. ValidationCallBack records each problem in the module's aValidationError.
    ''' The same list is returned and handed back through aValidationErrors, and bValidationError
    ''' receives bValidationErrorExists.
    ''' </summary>
    Public Function XMLValidate(ByVal Schema As String, ByVal sNameSpace As String, ByVal XMLDoc As String, Optional ByRef bValidationError As Boolean = False, Optional ByRef aValidationErrors As System.Collections.ArrayList = Nothing) As System.Collections.ArrayList

        Dim XmlDoc1 As New System.Xml.XmlDocument
        Dim XmlValReader As System.Xml.XmlValidatingReader
        Dim Schemas As New System.Xml.Schema.XmlSchemaCollection

        'Vi rydder opp i aValidationError før validereing, slik at denne bare inneholder valideringsfeil fra dette XML-dokumentet
        aValidationError.Clear()
        bValidationWarningExists = False

        Schemas.Add(sNameSpace, Schema)

        XmlValReader = New System.Xml.XmlValidatingReader(New System.Xml.XmlTextReader(XMLDoc))
        ' With no resolver, external resources referenced from the document are not fetched while
        ' reading.
        XmlValReader.XmlResolver = Nothing
        XmlValReader.Schemas.Add(Schemas)

        ' Without a handler, XmlValidatingReader raises validation errors as exceptions from Load;
        ' with this one, the messages are collected and reading continues.
        AddHandler XmlValReader.ValidationEventHandler, New System.Xml.Schema.ValidationEventHandler(AddressOf ValidationCallBack)

        Try
            ' A Load failure that does not go through the handler, such as malformed XML or a
            ' missing file, is added to the list as its Message but does not set
            ' bValidationErrorExists.
            XmlDoc1.Load(XmlValReader)
        Catch exThrown As System.Exception
            aValidationError.Add(exThrown.Message)
            If Not XmlValReader Is Nothing Then
                XmlValReader.Close()
                XmlValReader = Nothing
            End If
            If Not XmlDoc1 Is Nothing Then
                XmlDoc1 = Nothing
            End If
            If Not Schemas Is Nothing Then
                Schemas = Nothing
            End If
        Finally
            If Not XmlValReader Is Nothing Then
                XmlValReader.Close()
            End If
            XmlValReader = Nothing
            XmlDoc1 = Nothing
            Schemas = Nothing
        End Try

        bValidationError = bValidationErrorExists
        ' aValidationErrors receives a reference to the shared list, so the next XMLValidate call
        ' clears what the caller holds as well.
        aValidationErrors = aValidationError

        XMLValidate = aValidationError

    End Function

    Private Sub ValidationCallBack(ByVal sender As Object, ByVal e As System.Xml.Schema.ValidationEventArgs)
        Select Case e.Severity
            Case System.Xml.Schema.XmlSeverityType.Error
                bValidationErrorExists = True
                aValidationError.Add("Error: " & vbCrLf & "LineNo: " & (e.Exception.LineNumber).ToString & "      LinePos: " & e.Exception.LinePosition & vbCrLf & e.Message & vbCrLf)
            Case System.Xml.Schema.XmlSeverityType.Warning
                bValidationWarningExists = True
                aValidationError.Add("Warning: " & vbCrLf & "LineNo: " & (e.Exception.LineNumber).ToString & "      LinePos: " & e.Exception.LinePosition & vbCrLf & e.Message & vbCrLf)
        End Select
    End Sub

    ''' <summary>
    ''' Turns a compact YYYYMMDD string into YYYY-MM-DD by taking characters 1–4, 5–6 and the last
    ''' two. Length is not checked, so a six-character input ABCDEF becomes ABCD-EF-EF.
    ''' </summary>
    Private Function FormatISO20022Date(ByVal sDate As String) As String

        Dim sNewDate As String

        sNewDate = ""
        sNewDate = Left(sDate, 4) & "-"
        sNewDate = sNewDate & Mid(sDate, 5, 2) & "-"
        sNewDate = sNewDate & Right(sDate, 2)
        FormatISO20022Date = sNewDate

    End Function

    ''' <summary>
    ''' Cleans s for an ISO 20022 field and returns the string produced by CheckForValidCharacters.
    ''' The allowed extra characters are chosen by the module-level eExportBank. bKeepLastChar and
    ''' bReturnRemains are set only in some cases and otherwise stay False.
    ''' </summary>
    Private Function ValidateISO20022Characters(ByVal s As String, Optional ByVal sFieldName As String = "") As String

        Dim sOKChars As String = ""
        Dim bKeepLastChar As Boolean = False
        Dim sInvalidChar As String = ""
        Dim bReturnRemains As Boolean = False

        '1) Hvilken bank
        '2) Norsk/Svensk bank
        '3) Hva er godkjente tegn og skal en beholde siste tegn

        Select Case eExportBank

            ' Each case supplies its own list of extra characters; the Case Else list applies to
            ' any bank value not named here.
            Case BabelFiles.Bank.SEB_SE, BabelFiles.Bank.SEB_NO
                sOKChars = "|':?,- (+.)/ÄäÖö"

            Case BabelFiles.Bank.Danske_Bank_dk, BabelFiles.Bank.DnBNOR_SE, BabelFiles.Bank.ZenmeTro, BabelFiles.Bank.DnBNOR_INPS
                bKeepLastChar = True
                sOKChars = "|':?,- (+.)/*äöåÄÖÅ"

            Case BabelFiles.Bank.Swedbank
                bKeepLastChar = False
                sOKChars = "/-?:().,'+ åÅäÄöÖ"
            Case BabelFiles.Bank.DnBNOR_D
                sOKChars = "|:?,- (+.)/"

            Case BabelFiles.Bank.Valvoro
                bKeepLastChar = True
                sOKChars = "|+()?:-/,.ÄäÖö"
                bReturnRemains = True

            Case BabelFiles.Bank.Svenska_Valvoro
                bReturnRemains = True
                sOKChars = "|+()?:-/,.ÄäÖö"

            Case BabelFiles.Bank.Miderel_eGateway, BabelFiles.Bank.Miderel_CorporateAccess, BabelFiles.Bank.Miderel_NO
                bKeepLastChar = True
                sOKChars = "|öäÖÄ§|!@#£¤$%€&/{([)]=}?+`\áàèéòóùúÀÁÈÉÒÓÙÚÊÊüÜ~e*;,:._-+:""'"

            Case BabelFiles.Bank.HSBC_SG
                sOKChars = "|öäÖÄ§|!@£¤$%€/{([)]=}?+`\áàèéòóùúÀÁÈÉÒÓÙÚÊÊüÜ~e*;,:._-+:""'"

            Case BabelFiles.Bank.DanskeBank_SE, BabelFiles.Bank.Danske_Bank_NO
                sOKChars = "|äÄ§|!@#£¤$%€&/{([)]=}?+`\áàèéòóùúÀÁÈÉÒÓÙÚÊÊ~e*;,:._-+:""'"
            Case Else
                sOKChars = "|öäÖÄ§|!@#£¤$%€&/{([)]=}?+`\áàèéòóùúÀÁÈÉÒÓÙÚÊÊüÜ~e*;,:._-+:""'"

        End Select

        ' sInvalidChar starts empty and is read afterwards, so a non-empty value means the helper
        ' reported characters it rejected.
        ValidateISO20022Characters = bb_utils.CheckForValidCharacters(s, True, _
                                                        True, _
                                                        bKeepLastChar, True, _
                                                        sOKChars, False, _
                                                        sInvalidChar, bReturnRemains)

        If Not EmptyString(sInvalidChar) Then
            ' Rejected characters are recorded only under TightControl, through AddToErrorArray
            ' with the field name and the first 50 characters of the input; at other levels the
            ' cleaned string is returned with no record.
            If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                AddToErrorArray(sFieldName, LRS(15162, sInvalidChar, Left$(s, 50), Nothing), "0")
            End If
        End If

    End Function


End Module
