Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.Xml.Schema
Imports System.ServiceModel.Channels


''' <summary>
''' Validates an XML file against one XSD schema. Validate uses the SchemaFile, TargetNameSpace and
''' XMLFileToValidate properties, and XMLValidate takes the same values as arguments. Both write
''' into the same message list and flags.
''' </summary>
Public Class BBXML_Validate
    '******************************************************************************************
    'XmlValidatingReader extends the XmlReader class and is used to perform validation
    'against the W3C XML Schema Definition Language (XSD) and XML-Data Reduced (XDR) schemas,
    'as well as Document Type Definitions (DTDs) defined within a document. If the document
    'references both an XSD schema and XML-Data Reduced schema, the conflict is resolved
    'by taking the first reference and ignoring the other. Performing data validation is
    'based on node type:

    'On Attribute nodes, the ValueType property is set automatically after reading the Attribute
    'value and an exception will be thrown if the value is not valid for the attribute data type.

    'However, it is not possible to set the ValueType property directly on the validating reader,
    'as exceptions may be thrown if the type is not supported by the schema definition. For
    'instance, assigning Int32 to an attribute defined as a string in the schema will cause a
    'parsing error (e.g., no override allowed). If the typed value is null, then the default
    'type for the attribute as defined within the schema is taken.

    'In the case that the attribute belongs to the XmlSchema or Xmlnamespace, then the String
    'type is used.

    'DTDs and XDR schemas support the notion of an ID, IDREF, and IDREFS type. Unfortunately,
    'the CLR type system is unable to represent them because these types introduce a l validation rule
    'outside the normal parseable range.

    'As a result, ID type will return a of String, and the IDREF/IDREFS types will return a
    'NameTable.Add string.

    'XML Schema supports several complex string types based on other string types (i.e., xs:ENTITY,

    'xs:NOTATION, etc...). As these are string based types, the ValueType will be a String.
    '******************************************************************************************

    Private aValidationError As New ArrayList
    ''' <summary>
    ''' The flags are set by the handlers and never cleared by Validate or XMLValidate, so once True
    ''' they stay True for this instance.
    ''' </summary>
    Private bValidationWarningExists As Boolean = False
    Private bValidationErrorExists As Boolean = False

    Private sSchemaFile As String
    Private sTargetNameSpace As String
    Private sXMLFileToValidate As String

    Public Property XMLFileToValidate() As String
        Get
            XMLFileToValidate = sXMLFileToValidate
        End Get
        Set(ByVal Value As String)
            sXMLFileToValidate = Value
        End Set
    End Property

    Public Property SchemaFile() As String
        Get
            Return sSchemaFile
        End Get
        Set(ByVal Value As String)
            sSchemaFile = Value
        End Set
    End Property

    Public Property TargetNameSpace() As String
        Get
            Return sTargetNameSpace
        End Get
        Set(ByVal Value As String)
            sTargetNameSpace = Value
        End Set
    End Property
    Public ReadOnly Property ValidationWarningExists() As Boolean

        Get
            Return bValidationWarningExists
        End Get
    End Property
    Public ReadOnly Property ValidationErrorExists() As Boolean
        Get
            Return bValidationErrorExists
        End Get
    End Property
    ''' <summary>
    ''' Returns the live list, not a copy. The next call to Validate or XMLValidate clears it.
    ''' </summary>
    Public ReadOnly Property ValidationErrorArray() As ArrayList
        Get
            Return aValidationError
        End Get
    End Property

    Public Sub Validate()

        Dim xmlSettings As New System.Xml.XmlReaderSettings
        Dim reader As System.Xml.XmlReader

        'Load the namespace and the schema
        xmlSettings.Schemas.Add(sTargetNameSpace, sSchemaFile)
        ' Without ValidationType.Schema, the schema added above is not applied.
        xmlSettings.ValidationType = ValidationType.Schema

        'Create the reader with the settings:
        'Add the following line to link to the  handler:
        AddHandler xmlSettings.ValidationEventHandler, AddressOf BB_XMLReaderSettingsValidationEventHandler

        reader = System.Xml.XmlReader.Create(sXMLFileToValidate, xmlSettings)

        aValidationError.Clear()
        ' Add the following line at the point in the code that initiates the process:
        Try
            While reader.Read()
            End While
        Finally
            reader.Close()
            reader = Nothing
        End Try

    End Sub
    Private Sub BB_XMLReaderSettingsValidationEventHandler(ByVal sender As Object, _
    ByVal e As System.Xml.Schema.ValidationEventArgs)
        If e.Severity = XmlSeverityType.Warning Then

            ' Each entry spans three lines, for example "Warning:", then "LineNo: 12      LinePos:
            ' 5", then the message, ending with CR LF.
            aValidationError.Add("Warning: " & Chr(13) & Chr(10) & "LineNo: " & e.Exception.LineNumber.ToString & "      LinePos: " & e.Exception.LinePosition & Chr(13) & Chr(10) & e.Message & Chr(13) & Chr(10))
            bValidationWarningExists = True
        ElseIf e.Severity = XmlSeverityType.Error Then
            aValidationError.Add("Error: " & Chr(13) & Chr(10) & "LineNo: " & e.Exception.LineNumber.ToString & "      LinePos: " & e.Exception.LinePosition & Chr(13) & Chr(10) & e.Message & Chr(13) & Chr(10))
            bValidationErrorExists = True
        End If
    End Sub
    ''' <summary>
    ''' Schema and XMLDoc are file paths or URLs. Returns the same list object as
    ''' ValidationErrorArray.
    ''' </summary>
    Public Function XMLValidate(ByVal Schema As String, ByVal sNameSpace As String, ByVal XMLDoc As String) As ArrayList

        Dim Doc As New XmlDocument
        Dim oReader As XmlValidatingReader
        Dim xsc As XmlSchemaCollection = New XmlSchemaCollection

        ' The list is cleared before the schema is added, and a schema that fails to load throws
        ' from xsc.Add outside the Try.
        aValidationError.Clear()

        'Add the schema to the schema collection
        xsc.Add(sNameSpace, Schema)

        'Create the XmlValidatingReader over an XmlTextReader
        oReader = New XmlValidatingReader(New XmlTextReader(XMLDoc))
        'Do not resolve external entities
        oReader.XmlResolver = Nothing

        'Assign the schema collection to the document
        oReader.Schemas.Add(xsc)

        'Setup the handler to call the validation routine
        AddHandler oReader.ValidationEventHandler, AddressOf ValidationCallBack

        ' Loading the document reads it through the validating reader, which sends each validation
        ' event to ValidationCallBack. The loaded document itself is discarded.
        Try
            'Use the XmlDocument.Load method to parse the XML against the XSD
            Doc.Load(oReader)
        Catch ex As Exception
            ' A caught exception adds only its message, with no "Error:" prefix and without
            ' setting either flag. ValidationErrorExists can therefore be False while the list is
            ' not empty.
            aValidationError.Add(ex.Message)
            If Not oReader Is Nothing Then
                oReader.Close()
                oReader = Nothing
            End If
            If Not Doc Is Nothing Then
                Doc = Nothing
            End If
            If Not xsc Is Nothing Then
                xsc = Nothing
            End If
        Finally
            ' The reader is closed whether or not Load failed.
            If Not oReader Is Nothing Then
                oReader.Close()
            End If
            oReader = Nothing
            Doc = Nothing
            xsc = Nothing
        End Try
        Return aValidationError

    End Function

    ''' <summary>
    ''' Uses the same message format as BB_XMLReaderSettingsValidationEventHandler, so both methods
    ''' give results that read alike.
    ''' </summary>
    Private Sub ValidationCallBack(ByVal sender As Object, ByVal e As ValidationEventArgs)

        'Display the validation error to the user 
        'Note! The properties of e may differ according to severity level
        Select Case e.Severity
            Case XmlSeverityType.Error
                bValidationErrorExists = True
                aValidationError.Add("Error: " & Chr(13) & Chr(10) & "LineNo: " & e.Exception.LineNumber.ToString & "      LinePos: " & e.Exception.LinePosition & Chr(13) & Chr(10) & e.Message & Chr(13) & Chr(10))
            Case XmlSeverityType.Warning
                bValidationWarningExists = True
                aValidationError.Add("Warning: " & Chr(13) & Chr(10) & "LineNo: " & e.Exception.LineNumber.ToString & "      LinePos: " & e.Exception.LinePosition & Chr(13) & Chr(10) & e.Message & Chr(13) & Chr(10))
        End Select

    End Sub

End Class
