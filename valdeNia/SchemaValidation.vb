' Validates an XML file against an XSD schema and records the outcome in shared fields. Callers
' set the XML file, schema file and target namespace through the write-only properties before
' calling Validate. Validate streams the file through a schema-validating reader, and each
' validation event goes to a handler that sets the error or warning flag and appends a prefixed
' message to the shared list. A second, private routine validates a document path with the older
' validating reader. It clears the list first, also adds load exceptions to it, and then returns
' that list.
Option Strict Off
Option Explicit On

Public Class SchemaValidation
    Private sXMLFileName As String = ""
    Private sSchemaFileName As String = ""
    Private sTargetNameSpace As String = ""
    Private bValidationErrorExists As Boolean = False
    Private bValidationWarningExists As Boolean = False
    ''' <summary>
    ''' Holds messages prefixed with "Error: " or "Warning: ". Both handlers append to it, and only
    ''' xValidate clears it.
    ''' </summary>
    Private aValidationError As New ArrayList

    WriteOnly Property XMLFileName() As String
        Set(ByVal Value As String)
            sXMLFileName = Value
        End Set
    End Property
    WriteOnly Property TargetNameSpace() As String
        Set(ByVal Value As String)
            sTargetNameSpace = Value
        End Set
    End Property
    WriteOnly Property SchemaFileName() As String
        Set(ByVal Value As String)
            sSchemaFileName = Value
        End Set
    End Property

    ReadOnly Property ValidationErrorExists() As String
        Get
            Return bValidationErrorExists
        End Get
    End Property

    ReadOnly Property ValidationWarningExists() As Boolean
        Get
            Return bValidationWarningExists
        End Get
    End Property

    Function Validate(ByVal XMLPortalRequest As String) As Boolean
        Dim objXMLReaderSettings As System.Xml.XmlReaderSettings
        Dim objXMLReader As System.Xml.XmlReader
        Dim fs As System.IO.FileStream

        Try
            objXMLReaderSettings = New System.Xml.XmlReaderSettings()
            objXMLReaderSettings.ValidationType = System.Xml.ValidationType.Schema
            ' Schemas.Add loads and compiles the schema file here, so a missing or invalid schema
            ' throws before the XML file is opened.
            objXMLReaderSettings.Schemas.Add(sTargetNameSpace, sSchemaFileName)

            fs = New System.IO.FileStream(sXMLFileName, IO.FileMode.Open)
            ' Add the event-handler   delegate
            AddHandler objXMLReaderSettings.ValidationEventHandler, New System.Xml.Schema.ValidationEventHandler(AddressOf Me.ValidationEventHandler)

            ' Pass the settings object to the reader.
            objXMLReader = System.Xml.XmlReader.Create(fs, objXMLReaderSettings)
            ' Reading to the end is what drives validation. Schema problems come through the
            ' handler instead of throwing, so the error flag is only final after this loop.
            While objXMLReader.Read()
            End While
            ' Returns True when no error event has been raised. Warnings set their own flag but do
            ' not change this result.
            Return Not bValidationErrorExists

        Catch e As Exception
            ' Failures such as a missing file or malformed XML are rethrown unchanged, after the
            ' Finally block has closed the reader and the stream.
            Throw
        Finally
            If Not objXMLReader Is Nothing Then objXMLReader.Close()
            If Not fs Is Nothing Then fs.Close()
        End Try

    End Function

    ''' <summary>
    ''' Any severity other than Error or Warning is ignored.
    ''' </summary>
    Private Sub ValidationEventHandler(ByVal sender As Object, ByVal e As System.Xml.Schema.ValidationEventArgs)
        Select Case e.Severity
            Case System.Xml.Schema.XmlSeverityType.Error
                bValidationErrorExists = True
                aValidationError.Add("Error: " + e.Message)
            Case System.Xml.Schema.XmlSeverityType.Warning
                bValidationWarningExists = True
                aValidationError.Add("Warning: " + e.Message)
        End Select
    End Sub

    Private Function xValidate(ByVal Schema As String, ByVal sNameSpace As String, ByVal XMLDoc As String) As ArrayList

        Dim reader As System.Xml.XmlValidatingReader
        Dim doc As System.Xml.XmlDocument = New System.Xml.XmlDocument
        Dim schemas As System.Xml.Schema.XmlSchemaCollection = New System.Xml.Schema.XmlSchemaCollection

        aValidationError.Clear()

        schemas.Add(sNameSpace, Schema)
        reader = New System.Xml.XmlValidatingReader(New System.Xml.XmlTextReader(XMLDoc) With {.DtdProcessing = System.Xml.DtdProcessing.Prohibit})
        reader.Schemas.Add(schemas)

        AddHandler reader.ValidationEventHandler, AddressOf Me.ValidationCallBack

        Try
            ' Loading through the validating reader raises ValidationCallBack for each schema
            ' problem. An exception, for example from malformed XML, is caught and its message
            ' added to the list instead of propagating.
            doc.Load(reader)
        Catch e As Exception
            aValidationError.Add(e.Message)
            If Not reader Is Nothing Then
                reader.Close()
                reader = Nothing
            End If
            If Not doc Is Nothing Then doc = Nothing
            If Not schemas Is Nothing Then schemas = Nothing
        Finally
            If Not reader Is Nothing Then reader.Close()
            reader = Nothing
            doc = Nothing
            schemas = Nothing
        End Try

        ' The list itself is returned, so later validation events on this instance also change
        ' what the caller holds.
        Return aValidationError
    End Function
    Private Sub ValidationCallBack(ByVal sender As Object, ByVal args As System.Xml.Schema.ValidationEventArgs)
        Select Case args.Severity
            Case System.Xml.Schema.XmlSeverityType.Error
                bValidationErrorExists = True
                aValidationError.Add("Error: " + args.Message)
            Case System.Xml.Schema.XmlSeverityType.Warning
                bValidationWarningExists = True
                aValidationError.Add("Warning: " + args.Message)
        End Select
    End Sub
End Class
