' Converts bank EDI files into an XML document and writes EDI or XML output from payment objects.
' It works out which mapping files to use and passes the actual parsing or writing to an import or
' export worker. On import, InitImport must run before Convert. InitImport sniffs the first 300
' characters of the file for the EDI version, separators and sender id, picks a bank and a name
' suffix, builds and checks the mapping file paths and initialises the import worker; Convert then
' parses the file and keeps the resulting document. The header sniff writes back into shared
' fields such as format, EDI version, country and bank, so values set through properties can
' change during init. Option Compare Text makes the = operator and Select Case comparisons here
' case-insensitive.
Option Compare Text
Imports System.IO
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Xml
Imports MSXML2
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices

<ProgId("CEdi2Xml_NET.CEdi2Xml")>
Public Class CEdi2Xml

    ' Control class to convert from EDI to XML
    Private mbInitOk As Boolean
    ''' <summary>
    ''' Import worker that receives the init settings and parses the file. It owns the XML document
    ''' until Convert copies it to mrXmlDoc, and Convert sets this field to Nothing after a
    ''' successful run.
    ''' </summary>
    Private rAppAdmImport As New CAppAdmImport
    ''' <summary>
    ''' Export worker; Export re-initialises it through InitExport before CreateEDIFile runs.
    ''' </summary>
    Private rAppAdmExport As New CAppAdmExport
    ''' <summary>
    ''' Filled only by a successful Convert; stays Nothing before Convert and after a failed one.
    ''' </summary>
    Private mrXmlDoc As DOMDocument40
    ' Variables retreived from EDI file, used to find mapping file: ===================
    Private sImportFilename As String
    ''' <summary>
    ''' Passed unchanged to the import worker's Init; the header sniff in FindMappingFileName always
    ''' opens the file as ASCII whatever this holds.
    ''' </summary>
    Private iCharacterSet As FILEFORMAT
    Private sMappingFile As String
    ''' <summary>
    ''' Path of the companion map.xml file; it is set as a side effect of FindMappingFileName and
    ''' only checked for existence there.
    ''' </summary>
    Private sMappingFilevbBabel As String
    Private sTagSettingsFile As String
    Private sOutputPath As String
    Private sCodeValues As String
    Private sCONTRLStatusText As String
    Private oImportObject As BabelFiles ' Used in export only
    Private iFilesetupOut As Short
    ''' <summary>
    ''' Starts at -1 from Class_Initialize_Renamed, but Export forces it to 1 before each
    ''' InitExport, so a value set through FilenameInNo does not reach the export worker on that
    ''' path.
    ''' </summary>
    Private iFilenameInNo As Short
    ''' <summary>
    ''' Part of the mapping file name; several sender ids in FindMappingFileName overwrite whatever
    ''' the caller set.
    ''' </summary>
    Private sCountry As String
    Private bCreateCONTRLMessage As Boolean
    Private sFilenameCONTRL As String
    ''' <summary>
    ''' Both input and output: a caller value above zero is reconciled against the bank detected
    ''' from the file header, any other value is replaced by it, and Convert then hands the final
    ''' value to the import worker.
    ''' </summary>
    Private eBank As BabelFiles.Bank
    Private sVB_Version As String
    ''' <summary>
    ''' On import this is overwritten by the version read after the message type in UNH, or by a
    ''' fixed value for some sender ids, so the write-only property only shapes export mapping
    ''' names.
    ''' </summary>
    Private sEDIVersion As String
    ''' <summary>
    ''' Message type name; on import it is searched for after UNH and may be replaced by a fixed
    ''' value for some sender ids.
    ''' </summary>
    Private sFormat As String
    ''' <summary>
    ''' Set only by FindMappingFileName for one sender id and handed to the import worker by
    ''' Convert; only Class_Initialize_Renamed resets it.
    ''' </summary>
    Private bTransmittedFromFDByRJE As Boolean
    Private sSpecial As String
    Private sI_Account As String
    Private sClientNo As String
    Private sCompanyNo As String
    ''' <summary>
    ''' Forwarded to the CONTRL message builder in CreateCONTRL.
    ''' </summary>
    Private lBabelFile_ID As Integer

    ' Types:
    Public Enum FILEFORMAT
        ''' <summary>
        ''' The values match the Tristate values of the Scripting text stream API: 0 is ASCII, -1
        ''' Unicode, -2 the system default.
        ''' </summary>
        FMT_ASCII = 0
        FMT_UNICODE = -1
        FMT_DEFAULT = -2
    End Enum

    ''' <summary>
    ''' Status text from the last CreateCONTRL call; text starting with ERROR marks a failed CONTRL
    ''' message.
    ''' </summary>
    Public ReadOnly Property CONTRLStatusText() As String
        Get
            CONTRLStatusText = sCONTRLStatusText
        End Get
    End Property

    ' END: Variables retreived from EDI file, used to find mapping file: ===================

    Public Property ImportFilename() As String
        Get
            ImportFilename = sImportFilename
        End Get
        Set(ByVal Value As String)
            sImportFilename = Value
        End Set
    End Property
    Public Property CharacterSet() As FILEFORMAT
        Get
            CharacterSet = iCharacterSet
        End Get
        Set(ByVal Value As FILEFORMAT)
            iCharacterSet = Value
        End Set
    End Property
    Public Property MappingFile() As String
        Get
            MappingFile = sMappingFile
        End Get
        Set(ByVal Value As String)
            sMappingFile = Value
        End Set
    End Property
    Public Property TagSettingsFile() As String
        Get
            TagSettingsFile = sTagSettingsFile
        End Get
        Set(ByVal Value As String)
            sTagSettingsFile = Value
        End Set
    End Property
    Public Property OutputPath() As String
        Get
            OutputPath = sOutputPath
        End Get
        Set(ByVal Value As String)
            sOutputPath = Value
        End Set
    End Property
    Public Property CodeValues() As String
        Get
            CodeValues = sCodeValues
        End Get
        Set(ByVal Value As String)
            sCodeValues = Value
        End Set
    End Property
    Public WriteOnly Property FilesetupOut() As Short
        Set(ByVal Value As Short)
            iFilesetupOut = Value
        End Set
    End Property
    Public WriteOnly Property FilenameInNo() As Short
        Set(ByVal Value As Short)
            iFilenameInNo = Value
        End Set
    End Property
    Public WriteOnly Property BabelFile_ID() As Integer
        Set(ByVal Value As Integer)
            lBabelFile_ID = Value
        End Set
    End Property
    ''' <summary>
    ''' Source payment collection for Export; its Count decides whether any EDI file is written, and
    ''' it is passed to InitExport and to the TBI writer.
    ''' </summary>
    Public Property BabelFiles() As BabelFiles
        Get
            BabelFiles = oImportObject
        End Get
        Set(ByVal Value As BabelFiles)
            oImportObject = Value
        End Set
    End Property
    ''' <summary>
    ''' Nothing until Convert succeeds.
    ''' </summary>
    Public ReadOnly Property XMLDoc() As DOMDocument40
        Get
            XMLDoc = mrXmlDoc
        End Get
    End Property
    ''' <summary>
    ''' Returns Nothing once Convert has succeeded, because Convert releases the import worker after
    ''' taking its document.
    ''' </summary>
    Public ReadOnly Property AppAdmImport() As CAppAdmImport
        Get
            AppAdmImport = rAppAdmImport
        End Get
    End Property
    Public WriteOnly Property CompanyNo() As String
        Set(ByVal Value As String)
            sCompanyNo = Value
        End Set
    End Property
    Public WriteOnly Property Country() As String
        Set(ByVal Value As String)
            sCountry = Value
        End Set
    End Property
    Public WriteOnly Property Special() As String
        Set(ByVal Value As String)
            sSpecial = Value
        End Set
    End Property
    Public Property I_Account() As String
        Get
            I_Account = sI_Account
        End Get
        Set(ByVal Value As String)
            sI_Account = Value
        End Set
    End Property
    Public Property ClientNo() As String
        Get
            ClientNo = sClientNo
        End Get
        Set(ByVal Value As String)
            sClientNo = Value
        End Set
    End Property
    Public WriteOnly Property CreateCONTRLMessage() As Boolean
        Set(ByVal Value As Boolean)
            bCreateCONTRLMessage = Value
        End Set
    End Property
    Public WriteOnly Property FilenameCONTRL() As String
        Set(ByVal Value As String)
            sFilenameCONTRL = Value
        End Set
    End Property
    ''' <summary>
    ''' Meaningful only after an init call that reached the path-building step of
    ''' FindMappingFileName.
    ''' </summary>
    Public ReadOnly Property MappingFilevbBabel() As String
        Get
            MappingFilevbBabel = sMappingFilevbBabel
        End Get
    End Property
    ''' <summary>
    ''' Set before InitImport to force or check the bank against what the file header shows.
    ''' </summary>
    Public Property BankByCode() As BabelFiles.Bank
        Get
            BankByCode = eBank
        End Get
        Set(ByVal Value As BabelFiles.Bank)
            eBank = Value
        End Set
    End Property
    ''' <summary>
    ''' Used in the export mapping file name; on import FindMappingFileName overwrites it.
    ''' </summary>
    Public WriteOnly Property EDIVersion() As String
        Set(ByVal Value As String)
            sEDIVersion = Value
        End Set
    End Property
    Public WriteOnly Property VB_Version() As String
        Set(ByVal Value As String)
            sVB_Version = Value
        End Set
    End Property
    ''' <summary>
    ''' Chooses the Export branch, is searched for after UNH on import, and forms the first part of
    ''' every mapping file name.
    ''' </summary>
    Public WriteOnly Property Format_Renamed() As String
        Set(ByVal Value As String)
            sFormat = Value
        End Set
    End Property

    ''' <summary>
    ''' Runs the import after InitImport. It writes the XML declaration, copies the bank and
    ''' transmission flag found by the header sniff, parses the file, optionally builds a positive
    ''' CONTRL reply and keeps the document. On any error it builds a negative CONTRL reply when one
    ''' is requested and rethrows as a PaymentException, so the caller sees either True or an
    ''' exception.
    ''' </summary>
    Public Function Convert() As Boolean
        Dim lCounter As Integer
        Dim sErrString As String, sErrSource As String
        Dim bOK As Boolean
        Dim bReturnValue As Boolean

        Try
            ' mbInitOk is True after InitImport succeeds or meets an empty receipt file; an
            ' Err.Raise inside the Try is caught below and rethrown as a PaymentException.
            If Not mbInitOk Then
                Err.Raise(vbObjectError + 15004, , LRS(15004)) 'Edi2Xml: Call InitImport before you call Convert
            End If

            ' Start processing:
            If Not rAppAdmImport.CreateProcessingInstruction("xml", " version='1.0' encoding='ISO-8859-1' ") Then
                Err.Raise(vbObjectError + 15005, , LRS(15005)) 'Edi2Xml: Creation of initial XML processing instruction failed
            End If
            ' These three values come from FindMappingFileName, so assigning them after InitImport
            ' is what carries the sniffed bank, format and flag into the worker before ParseFile.
            rAppAdmImport.TransmittedFromFDByRJE = bTransmittedFromFDByRJE
            rAppAdmImport.FormatIn = sFormat
            rAppAdmImport.BankByCode = eBank
            rAppAdmImport.ParseFile()

            If bCreateCONTRLMessage Then
                ' The result is kept only in bOK; the reply's status text is available through
                ' CONTRLStatusText.
                bOK = CreateCONTRL(True)
            End If

            bReturnValue = True
            mrXmlDoc = rAppAdmImport.XMLDoc
            ' Releases the import worker after its document is copied out; AppAdmImport returns
            ' Nothing from here on.
            rAppAdmImport = Nothing
        Catch ex As Exception
            lCounter = Err.Number
            sErrString = Err.Source
            sErrSource = Err.Description
            ' A failed translation still produces a CONTRL reply, built with bTranslationOK False,
            ' before the exception is rethrown.
            If bCreateCONTRLMessage Then
                bOK = CreateCONTRL(False)
            End If
            bReturnValue = False
            ' When a file name is known, the exception records the last segment the parser reached
            ' (or an empty string) so the caller can report where parsing stopped.
            If Not EmptyString(sImportFilename) Then
                If Not EmptyString(rAppAdmImport.LastSegment) Then
                    Throw New valdeNia.Payment.PaymentException(ex.Message, ex, Nothing, rAppAdmImport.LastSegment, sImportFilename)
                Else
                    Throw New valdeNia.Payment.PaymentException(ex.Message, ex, Nothing, "", sImportFilename)
                End If
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If
        End Try

        Convert = bReturnValue

    End Function
    ''' <summary>
    ''' Writes output for the payment collection. The format names in the first case go to the XML
    ''' writer with the upper-cased format; every other format initialises the export worker and
    ''' writes one EDI file. Errors are re-raised with the same number and description rather than
    ''' turned into a False result.
    ''' </summary>
    Public Function Export() As Boolean

        Dim iCounter As Short
        Dim bReturnValue As Boolean

        On Error GoTo ERR_export

        ' The case labels are written in upper case; Option Compare Text would match them in any
        ' case anyway.
        Select Case UCase(sFormat)

            Case "ZENMETRO TBI PAYMENTS", "DNBNOR TBI PAYMENTS", "TBI_GENERAL", "TBI_FI", "TBI_ACH", "TBI_SALARY", "TBI_REFERENCE", "TBI_LOCAL", "TELEPAYPLUS", "PAIN.001 (ISO 20022)" 'TBI also to classic payments
                bReturnValue = WriteTBIXMLFile(oImportObject, sOutputPath, sVB_Version, UCase(sFormat))
            Case Else
                ' The loop body ends with Exit For, so at most one EDI file is created per call.
                ' If there are no files, nothing is written and False is returned.
                For iCounter = 0 To oImportObject.Count - 1
                    ' Each export starts from file number 1, overriding any FilenameInNo value set
                    ' by the caller.
                    iFilenameInNo = 1

                    ' InitExport swallows its own errors and reports failure only through
                    ' mbInitOk, which is checked next.
                    InitExport()

                    If Not mbInitOk Then
                        ' Raised with the number given as the string "-1"; the handler below
                        ' re-raises it.
                        Err.Raise("-1", "EDI2XML_Export", "Initiation failed") 'Edi2XML: Call InitExport before you call Export
                    End If

                    'Export the files
                    bReturnValue = rAppAdmExport.CreateEDIFile(sCompanyNo, eBank, sFormat)
                    Exit For
                Next iCounter

        End Select

        Export = bReturnValue

        Exit Function

ERR_export:
        ' Re-raises the current error with its number and description, leaving the source to
        ' default.
        Err.Raise(Err.Number, , Err.Description)

        Export = False

    End Function

    ''' <summary>
    ''' Finds the mapping files from the import file header and initialises the import worker with
    ''' them; Convert refuses to run until this has set mbInitOk. Errors from the header sniff or a
    ''' missing mapping file are re-raised to the caller.
    ''' </summary>
    Public Function InitImport() As Boolean
        On Error GoTo ERR_Init

        sMappingFile = FindMappingFileName(True)
        ' FindMappingFileName returns this sentinel for an empty receipt file; init counts as
        ' done, but the False result tells the caller there is nothing to translate.
        If sMappingFile = "EMPTY FILE" Then
            mbInitOk = True 'We are not able to initiate, but that is OK.
            InitImport = False
            Exit Function
        End If

        ' sFormat may already have been replaced here by a fixed value from FindMappingFileName.
        If Not (rAppAdmImport.Init(sImportFilename, _
        iCharacterSet, sMappingFile, sTagSettingsFile, sFormat, sOutputPath, sCodeValues, sSpecial)) Then
            mbInitOk = False
            InitImport = False
            Exit Function
        End If
        mbInitOk = True
        InitImport = True
        Exit Function

ERR_Init:
        ' Re-raises with the original number, source and description.
        Err.Raise(Err.Number, Err.Source, Err.Description)
        mbInitOk = False
        InitImport = False

    End Function
    ''' <summary>
    ''' Called by Export for each run. It resolves the mapping file from the preset bank alone,
    ''' without reading any file, and initialises the export worker. Any error is swallowed: the
    ''' function returns False and clears mbInitOk, so Export's check of mbInitOk is the only sign
    ''' of failure.
    ''' </summary>
    Public Function InitExport() As Boolean
        On Error GoTo ERR_Init

        ' For PAYMUL, BANSTA, CONTRL, DEBMUL, CREMUL, COACSU and BANSTA_NEGATIVE no mapping path
        ' is built on export, so this receives no path.
        sMappingFile = FindMappingFileName(False)

        If Not (rAppAdmExport.Init(oImportObject, iFilesetupOut, _
        iFilenameInNo, _
        sOutputPath, sMappingFile, sTagSettingsFile, sFormat, sSpecial, _
        sI_Account, sClientNo)) Then
            ' InitExport keeps its default False result on this path.
            mbInitOk = False
        Else
            mbInitOk = True
            InitExport = True
        End If

        Exit Function
ERR_Init:
        mbInitOk = False
        InitExport = False

    End Function
    ''' <summary>
    ''' Builds a CONTRL reply from the import worker's state and the given translation result,
    ''' storing the returned status text for CONTRLStatusText.
    ''' </summary>
    Public Function CreateCONTRL(ByRef bTranslationOK As Boolean) As Boolean

        Dim oContrl As CONTRL
        oContrl = New CONTRL
        sCONTRLStatusText = oContrl.CreateCONTRLMessage(rAppAdmImport, sFilenameCONTRL, bTranslationOK, lBabelFile_ID)
        ' Because of Option Compare Text, a status starting with ERROR in any letter case gives
        ' False.
        If Left(sCONTRLStatusText, 5) = "ERROR" Then
            CreateCONTRL = False
        Else
            CreateCONTRL = True
        End If

    End Function
    ''' <summary>
    ''' Works out the mapping file paths and, on import, identifies the file. It reads a short
    ''' header, checks for an empty receipt, extracts the EDI version after the message type in UNH,
    ''' the separators from UNA and the sender id from UNB, then maps that id to a bank and a name
    ''' suffix. Results are written into shared fields (version, format, country, bank, transmission
    ''' flag, companion map path). It returns the main mapping path and raises an error when the
    ''' file, header or either mapping file is missing or unknown.
    ''' </summary>
    Private Function FindMappingFileName(ByRef bImport As Boolean) As String
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sCharacter As String
        Dim lStartPosition As Integer

        oFs = New Scripting.FileSystemObject

        Dim sElementSeparator As String, sMarkupSignSeparator As String
        Dim i As Short, iCounter As Integer
        Dim sData As String, lFilePos As Integer
        Dim bReadOK As Boolean
        Dim sTEMP As String
        Dim dBankReceiverId As String
        Dim sSpecialFound As String
        Dim eBankFound As BabelFiles.Bank

        If bImport Then

            ' We have to check for an import file
            If Not oFs.FileExists(sImportFilename) Then
                Err.Raise(vbObjectError + 15001, , LRS(15001, sImportFilename))
            End If
            ' Mode 1 opens for reading, False means the file is not created, and format 0 reads it
            ' as ASCII.
            oFile = oFs.OpenTextFile(sImportFilename, 1, False, 0)
            sData = ""

            iCounter = 0
            'Read the first characters of the importfile, then find
            '(In IFX-messages we need to read more characters to find the DocType)
            Do While iCounter < 300
                ' Reading one character at a time lets the loop stop at 300 characters or at end
                ' of file, whichever comes first; a shorter file is read whole.
                sCharacter = oFile.Read(1)
                sData = sData & sCharacter
                iCounter = iCounter + 1
                If oFile.AtEndOfStream Then
                    Exit Do
                End If
            Loop
            oFile.Close()
            oFile = Nothing

            'Remove all vbCr and vbLf
            sData = Replace(sData, vbCr, "")
            ' Removing line breaks lets segments split across lines be searched as one string, and
            ' every offset used below counts on the stripped text.
            sData = Replace(sData, vbLf, "")

            ' XokNET 03.03.2011
            ' Always check for empty file from File_in_Nets

            'Hvis kvitteringsfilen mangler (fil i avregningsrør fra DnBKOR)
            If InStr(1, sData, "INGEN RETUR FOR ANGITTE PARAMETERE") > 0 Then
                ' Sentinel checked by InitImport; no mapping file is looked up for such a file.
                FindMappingFileName = "EMPTY FILE" ' Leave with empty file
                Exit Function
            End If

            'We can then search for UNH:
            lFilePos = InStr(1, sData, "UNH", vbTextCompare)
            ' The header must contain UNH, and the format name must follow it; if either is
            ' missing, error 15191 is raised with the first 40 characters for diagnosis.
            If lFilePos = 0 Then
                Err.Raise(15191, "FindMappingFilename", LRS(15191, sImportFilename, Left(sData, 40))) 'EDI-message have an unknown format. Filename: %1 First 40 letters found in file: %2.")
            Else
                'TBI has found UNH in a banklist, so we should look for the messagetype
                lFilePos = InStr(lFilePos, sData, sFormat, vbTextCompare)
            End If

            If lFilePos = 0 Then
                Err.Raise(15191, "FindMappingFilename", LRS(15191, sImportFilename, Left(sData, 40))) 'EDI-message have an unknown format. Filename: %1 First 40 letters found in file: %2.")
            Else
                ' Example: with sFormat PAYMUL and header text PAYMUL:D:96A:UN, lFilePos points at
                ' P, so offset +7 gives D and offsets +9 to +11 give 96A, making D96A.
                sEDIVersion = Mid(sData, lFilePos + Len(sFormat) + 1, 1)
            End If
            sEDIVersion = Trim(sEDIVersion) & Trim(Mid(sData, lFilePos + Len(sFormat) + 3, 3))
            ' Example: CONTRL:D:3:UN yields D3:U, whose second-to-last character is a colon, so it
            ' is cut to D3; a value ending in a colon loses just that colon.
            If Mid(sEDIVersion, Len(sEDIVersion) - 1, 1) = ":" Then
                ' : betyr versjon = ''
                sEDIVersion = Left(sEDIVersion, Len(sEDIVersion) - 2)
            ElseIf Right(sEDIVersion, 1) = ":" Then
                'NB ZenmeTro bruker : funnet 09.12.2009
                sEDIVersion = Left(sEDIVersion, Len(sEDIVersion) - 1)
            End If
            ' 30.03.2012 - Skrevet inn en test på D96A
            ' D96A vs. 9312 fikk ikke frem använt versjon..
            If Not Left(sEDIVersion, 1) = "D" Then
                ' A version not starting with D adds nothing to the mapping file name.
                sEDIVersion = ""

            End If

            ' Keeps the message type position so the BGM search below starts inside the message
            ' rather than in the interchange header.
            lStartPosition = lFilePos
            'UNA??
            If Left(sData, 3) = "UNA" Then
                ' A UNA service string advice puts the component separator at position 4 and the
                ' element separator at position 5; without UNA the standard defaults apply.
                sMarkupSignSeparator = Mid$(sData, 4, 1)
                sElementSeparator = Mid$(sData, 5, 1)
            Else
                sMarkupSignSeparator = ":"
                sElementSeparator = "+"
            End If

            'UNB+UNOA:2+5790000243440:ZZ+NSNOI/BGM:ZZ+101102:2100+256543++DES+++ALTEF 425320097'
            ' Look for UNB
            lFilePos = InStr(1, sData, "UNB", vbTextCompare)
            ' The scan counts element separators from the start of UNB and stops on the second
            ' one; in the example above that is the + before 5790000243440.
            iCounter = 1
            i = 0
            bReadOK = False
            Do While Not bReadOK
                If Mid(sData, lFilePos + iCounter, 1) = sElementSeparator Then
                    i = i + 1
                    If i = 2 Then
                        bReadOK = True
                    Else
                        iCounter = iCounter + 1
                    End If
                Else
                    iCounter = iCounter + 1
                End If
            Loop
            ' lFilePos now points at that separator, so reading starts one character after it.
            lFilePos = lFilePos + iCounter
            ' At sender:
            iCounter = 1
            bReadOK = False
            ' Collects the first component of that element, up to the next component or element
            ' separator; for the example this gives 5790000243440.
            Do While Not bReadOK
                sTEMP = Mid(sData, lFilePos + iCounter, 1)
                If sTEMP <> sMarkupSignSeparator And sTEMP <> sElementSeparator Then
                    dBankReceiverId = dBankReceiverId & sTEMP
                    iCounter = iCounter + 1
                Else
                    bReadOK = True
                End If
            Loop

            ' Each case sets the name suffix and the detected bank. Some cases instead fix the
            ' format, version and country and assign eBank directly, so for them the
            ' reconciliation below works on that assigned value.
            Select Case dBankReceiverId
                Case "00810506482"
                    'ZenmeTro
                    'Need to find the messagetype to find encoding
                    ' We are searching for something like :
                    ' Searching for "BGM+435'"
                    ' We should store content from second "+" til first "'"
                    lStartPosition = InStr(lStartPosition, sData, "BGM", vbTextCompare)
                    If Mid(sData, lStartPosition, 3) = "BGM" Then
                        Select Case Mid(sData, lStartPosition + 4, 3)
                            Case "435" 'TBK
                                sSpecialFound = "BBS"
                                eBankFound = BabelFiles.Bank.BBS
                            Case "455"
                                'Needs to decide if TBH oder Fellesdata
                                'TBH: UNOCIEC - FD: UNOCITN
                                lStartPosition = InStr(1, sData, "UNOC", vbTextCompare)
                                '06.11.2019 - Answers on payments messages takes from ZENMETRO
                                ' differ for ZENMETRO Norway /DNBNOR TBI PAYMENTS
                                If sSpecial = "LHL" Then
                                    ' The caller's Special setting chooses between two suffixes
                                    ' for this code.
                                    sSpecialFound = "ZENMETRO_LHL"
                                Else
                                    sSpecialFound = "ZENMETRO"
                                End If
                                eBankFound = BabelFiles.Bank.ZenmeTro
                            Case Else
                                eBankFound = BabelFiles.Bank.No_Bank_Specified
                                ' Any other code, or no BGM at the found position, is reported as
                                ' an unknown receiver with error 15002.
                                Err.Raise(vbObjectError + 15002, , LRS(15002, dBankReceiverId))
                        End Select
                    Else
                        eBankFound = BabelFiles.Bank.No_Bank_Specified
                        Err.Raise(vbObjectError + 15002, , LRS(15002, dBankReceiverId))
                    End If
                Case "012"
                    'FD
                    sSpecialFound = "FD"
                    eBankFound = BabelFiles.Bank.Fellesdata
                    ' XNET 12.04.2013
                    If Len(sData) > 80 Then
                        If InStr(12, sData, "'") = Len(Trim$(Left$(sData, 80))) Then
                            ' If first record is lenght 80 and other records are 82 since
                            ' prefix of 2-digit count, then the file is transmitted from FD by
                            ' themselves. Otherwise it is transmittede by the bank
                            bTransmittedFromFDByRJE = True
                        End If
                    End If
                Case "00008080"
                    'ZENMETRO Live
                    If sData.Contains("'BUS++IN") Then
                        'Strictly speaking IFS (see above), not IKS, but we solve it the old way.
                        sSpecialFound = "ZENMETRO"
                        eBankFound = BabelFiles.Bank.ZenmeTro

                    Else
                        sSpecialFound = "BBS"
                        eBankFound = BabelFiles.Bank.BBS
                    End If
                Case "NDEANOKKXXX"
                    'Miderel Norway
                    sSpecialFound = "Nord"
                    eBankFound = BabelFiles.Bank.Miderel_NO
                Case "5790000243440", "5790000260454"
                    'Let's find out which Danske Bank
                    If InStr(sData, "BGM+X1", vbTextCompare) > 0 Then
                        'Danske Bank DK
                        sSpecialFound = "DBDK"
                        eBankFound = BabelFiles.Bank.Danske_Bank_dk
                    Else
                        'Danske Bank Norway
                        sSpecialFound = "DBNO"
                        eBankFound = BabelFiles.Bank.Danske_Bank_NO
                    End If
                Case "5020077862"
                    'Svenska Valvoro
                    sSpecialFound = "SHB"
                    eBankFound = BabelFiles.Bank.Svenska_Valvoro
                    sCountry = "SE"
                Case "XIANNOKKXXX"
                    sSpecialFound = "BBS"
                    eBankFound = BabelFiles.Bank.BBS
                Case "5020329081"
                    'SEB
                    sSpecialFound = "SEB"
                    eBankFound = BabelFiles.Bank.SEB_NO
                Case "NORDEAPROD"
                    'Miderel Gateway
                    sSpecialFound = "Nord"
                    sCountry = "SF"
                    eBankFound = BabelFiles.Bank.Miderel_eGateway
                Case "1438086569"
                    'Vismafokus
                    sEDIVersion = "D96A"
                    sSpecialFound = "VISMAFOKUS"
                    sCountry = "NO"
                    ' Assigns eBank rather than eBankFound, so the check below sees this value
                    ' instead of a detected bank.
                    eBank = BabelFiles.Bank.No_Bank_Specified
                Case "107388520701"
                    sFormat = "PAYMUL"
                    sEDIVersion = "FPOAAB2912"
                    sCountry = "DE"
                    sSpecialFound = "DNV"
                    eBank = BabelFiles.Bank.No_Bank_Specified
                Case "Tornevel Mellelio A/S"
                    sFormat = "PAYMUL"
                    sEDIVersion = "D96A"
                    sSpecialFound = "TORNEVEL"
                    sCountry = "DK"
                    eBank = BabelFiles.Bank.No_Bank_Specified
                Case "4005922028009"
                    sFormat = "PAYMUL"
                    sEDIVersion = "D96A"
                    sSpecialFound = "Telriro"
                    sCountry = "DK"
                    eBank = BabelFiles.Bank.No_Bank_Specified
                Case "5790000706815", "PRITERIO TRAVELS INTERNATIONAL"
                    sFormat = "PAYMUL"
                    sEDIVersion = "D96A"
                    sSpecialFound = "Obberia"
                    sCountry = "DK"
                    eBank = BabelFiles.Bank.No_Bank_Specified
                Case "KRAFT FOODS"
                    sFormat = "PAYMUL"
                    sEDIVersion = "D96A"
                    sSpecialFound = "KRAFT"
                    sCountry = "DK"
                    eBank = BabelFiles.Bank.No_Bank_Specified
                Case "DNBANOKK"
                    'Different versions for ZenmeTro-OTHER
                    If InStr(sData, ":D:96A:UN:INPS05", vbTextCompare) > 0 Then
                        ' If neither the INPS05 marker nor a CONTRL format is found, this case
                        ' sets no suffix and no detected bank.
                        sSpecialFound = "DNBNORINPS"
                        eBankFound = BabelFiles.Bank.DnBNOR_INPS
                    ElseIf sFormat = "CONTRL" Then
                        'Check if VB_version is important
                        sSpecialFound = "DNBNORINPS"
                        eBankFound = BabelFiles.Bank.DnBNOR_INPS
                    End If
                Case "FDCTEST"
                    'Miderel Gateway
                    sSpecialFound = "MiderelGateway"
                    sCountry = "SE"
                    eBankFound = BabelFiles.Bank.Miderel_eGateway
                Case "5164070384", "DKFDCGSS", "GFTEST"
                    sFormat = "PAYMUL"
                    sEDIVersion = "D96A"
                    sSpecialFound = "F2100_Valrobex"
                    sCountry = "SE"
                    eBank = BabelFiles.Bank.No_Bank_Specified
                Case "8480000019905"
                    sSpecialFound = "Quarovia"
                    sCountry = "I"
                    eBank = BabelFiles.Bank.No_Bank_Specified
                Case Else
                    eBankFound = BabelFiles.Bank.No_Bank_Specified
                    ' An unknown sender id becomes the suffix itself, so a mapping file named
                    ' after the id can support that sender without a code change.
                    sSpecialFound = dBankReceiverId
            End Select
            '06.01.2016 - Changed to use dBankReceiverID (unique ID for bank)
            ' instead of older special codes.

            ' Set from double to single bank if neccessary:
            If eBank > 0 Then
                If eBank <> eBankFound Then
                    If eBank = BabelFiles.Bank.ZenmeTro And eBankFound = BabelFiles.Bank.BBS Then
                        eBank = BabelFiles.Bank.BBS
                    ElseIf eBank = BabelFiles.Bank.ZenmeTro And eBankFound = BabelFiles.Bank.DnBNOR_INPS Then
                        'NOT VERY LIKELY TO OCCUR
                        eBank = BabelFiles.Bank.DnBNOR_INPS
                        'Combo 2
                    ElseIf eBank = BabelFiles.Bank.DnBNOR_SE And eBankFound = BabelFiles.Bank.ZenmeTro Then
                        'Can occur in Norway when process data for ZenmeTro Valvoro
                        sSpecialFound = "ZENMETRO"
                        sCountry = "NO"
                        eBankFound = BabelFiles.Bank.DnBNOR_SE
                    Else
                        Err.Raise(vbObjectError + 15091, "FindMappingFileName", LRS(15091, GetEnumBank(eBank), GetEnumBank(eBankFound), sImportFilename))
                    End If
                Else
                    ' What happens?
                End If
            Else
                ' With no bank preset, the detected one is adopted and later passed to the import
                ' worker by Convert.
                eBank = eBankFound
            End If
        Else
            'We are into the export procedures
            Select Case eBank
                ' Export has no file to read, so the suffix comes only from the preset bank; an
                ' unlisted bank raises 15002 with an empty receiver id.
                Case BabelFiles.Bank.No_Bank_Specified
                    sSpecialFound = "BBS"
                Case BabelFiles.Bank.A_Norwegian_bank
                    sSpecialFound = "BBS"
                Case BabelFiles.Bank.ZenmeTro
                    sSpecialFound = "ZENMETRO"
                Case BabelFiles.Bank.DnBNOR_SE
                    sSpecialFound = "ZENMETRO"
                    sCountry = "SE"
                Case BabelFiles.Bank.DnBNOR_INPS
                    sSpecialFound = "DNBNORINPS"
                    sCountry = "NO"
                Case BabelFiles.Bank.Miderel_NO
                    sSpecialFound = "CBK"
                Case BabelFiles.Bank.Valrobex_NOR
                    sSpecialFound = "NOR"
                Case BabelFiles.Bank.BBS
                    sSpecialFound = "BBS"
                Case BabelFiles.Bank.Danske_Bank_NO
                    sSpecialFound = "DBNO"
                Case BabelFiles.Bank.Miderel_eGateway
                    sSpecialFound = "MiderelGateway"
                Case BabelFiles.Bank.HSBC_UK
                    sSpecialFound = "HSBC"
                Case BabelFiles.Bank.SEB_NO
                    sSpecialFound = "SEBNO"
                Case BabelFiles.Bank.SEB_SE
                    sSpecialFound = "SEBSE"
                Case Else
                    Err.Raise(vbObjectError + 15002, , LRS(15002, dBankReceiverId))
            End Select

        End If

        ' On export these formats skip path building and return no path; on import every format
        ' goes through the path building below.
        If (sFormat = "PAYMUL" Or sFormat = "BANSTA" Or sFormat = "CONTRL" Or _
        sFormat = "DEBMUL" Or sFormat = "CREMUL" Or sFormat = "COACSU" Or sFormat = "BANSTA_NEGATIVE") And Not bImport Then
        Else
            ' 25.01.2011 - Removed special status, always use myProject...
            If RunTime() Then
                ' Example: "CREMUL", "D96A", country "NO" and suffix "ZENMETRO" give "CREMULD96ANOZENMETRO.XML".
                FindMappingFileName = My.Application.Info.DirectoryPath & "\" & sFormat & sEDIVersion & sCountry & sSpecialFound & ".XML"
            Else
                ' When RunTime() is False, files are taken from fixed development folders, and one
                ' Special value uses its own folder.
                If sSpecial = "DRADERA_CAMT054" Then
                    FindMappingFileName = "C:\Slett\DRADERA\Camt.054\" & sFormat & sEDIVersion & sCountry & sSpecialFound & ".XML"

                Else
                    FindMappingFileName = "c:\projects\PelnoVik\Edi2Xml\" & sFormat & sEDIVersion & sCountry & sSpecialFound & ".XML"
                End If
            End If
            ' Both the main mapping file and its map.xml companion must exist; otherwise error
            ' 15003 names the missing path.
            If Not oFs.FileExists(FindMappingFileName) Then
                Err.Raise(vbObjectError + 15003, "FindMappingFileName", LRS(15003, FindMappingFileName))
            End If
            ' mapping file for BabelBabel
            If RunTime() Then
                sMappingFilevbBabel = My.Application.Info.DirectoryPath & "\" & sFormat & sEDIVersion & sCountry & sSpecialFound & "map.xml"
            Else
                If sSpecial = "DRADERA_CAMT054" Then
                    sMappingFilevbBabel = "C:\Slett\DRADERA\Camt.054\" & sFormat & sEDIVersion & sCountry & sSpecialFound & "map.xml"
                Else
                    sMappingFilevbBabel = "c:\projects\PelnoVik\Edi2Xml\" & sFormat & sEDIVersion & sCountry & sSpecialFound & "map.xml"
                End If
            End If
            If Not oFs.FileExists(sMappingFilevbBabel) Then
                Err.Raise(vbObjectError + 15003, "FindMappingFileName", LRS(15003, sMappingFilevbBabel))
            End If
        End If

        ' On the import path the stream was already closed after reading, and export never opens
        ' one, so this only drops the references.
        If Not oFile Is Nothing Then
            oFile.Close()
            oFile = Nothing
        End If
        If Not oFs Is Nothing Then
            oFs = Nothing
        End If
    End Function
    ''' <summary>
    ''' Resets settings to defaults and takes tagsettings.xml and values.xml from the application
    ''' folder when RunTime() is True, or from a fixed folder otherwise. It leaves the worker
    ''' objects, bank, country, company number and CONTRL status untouched, so calling it again
    ''' resets only the fields it lists.
    ''' </summary>
    Public Sub Class_Initialize_Renamed()

        mbInitOk = False
        sImportFilename = ""
        iCharacterSet = CEdi2Xml.FILEFORMAT.FMT_DEFAULT
        sMappingFile = ""
        sOutputPath = ""

        If RunTime() Then
            sTagSettingsFile = My.Application.Info.DirectoryPath & "\tagsettings.xml"
            sCodeValues = My.Application.Info.DirectoryPath & "\values.xml"
        Else
            sTagSettingsFile = "C:\Projects\PelnoVik\Edi2XML\tagsettings.xml"
            sCodeValues = "C:\Projects\PelnoVik\Edi2XML\values.xml"
        End If
        sFormat = ""
        bCreateCONTRLMessage = False
        sFilenameCONTRL = ""
        bTransmittedFromFDByRJE = False
        sSpecial = ""
        sI_Account = ""
        sClientNo = ""
        ' -1 marks no input file number; Export replaces it with 1.
        iFilenameInNo = -1
    End Sub

    Public Sub New()
        Class_Initialize_Renamed()
    End Sub

End Class
