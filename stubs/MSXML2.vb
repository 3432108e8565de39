' Stand-in for MSXML 4.0 (msxml4.dll, COM, used through its interop assembly "MSXML2"):
' DOMDocument40 and its nodes, node lists, attribute maps, parse errors and the XMLSchemaCache40,
' written over System.Xml (XmlDocument, XPath, XmlSchemaSet).
'
' The COM interfaces (IXMLDOMNode, IXMLDOMElement, ...) are classes here, one tree as in MSXML
' (IXMLDOMElement, IXMLDOMDocument, IXMLDOMText ... inherit IXMLDOMNode), so that casts, TypeOf and
' "Is" behave as with the COM objects: each System.Xml node has one wrapper.
' Rules kept from MSXML:
' - load / loadXML return False on a bad or missing file and fill parseError (errorCode, reason,
'   line, linepos, url), leaving the document empty; with a schema cache in "schemas" load also
'   validates, and a schema violation shows the same way. async is accepted, loading is always
'   synchronous.
' - selectNodes / selectSingleNode take XPath 1.0 (SelectionNamespaces set with setProperty give
'   the prefixes); getAttribute gives Null (DBNull) for a missing attribute; nodeValue is Null for
'   elements; text and nodeTypedValue are the text of the subtree, trimmed unless
'   preserveWhiteSpace is set.
' - save writes the nodes as MSXML does: no indentation, "<a/>" for an empty element, a CRLF
'   after each top-level node, namespace declarations where a node's namespace is not in scope
'   (so xmlns="" under a default namespace), and the encoding named in the xml declaration
'   (UTF-8 without byte order mark when none is named; characters that encoding can't hold as
'   character references).
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Xml
Imports System.Xml.Schema

Namespace MSXML2

    Public Enum tagDOMNodeType
        NODE_INVALID = 0
        NODE_ELEMENT = 1
        NODE_ATTRIBUTE = 2
        NODE_TEXT = 3
        NODE_CDATA_SECTION = 4
        NODE_ENTITY_REFERENCE = 5
        NODE_ENTITY = 6
        NODE_PROCESSING_INSTRUCTION = 7
        NODE_COMMENT = 8
        NODE_DOCUMENT = 9
        NODE_DOCUMENT_TYPE = 10
        NODE_DOCUMENT_FRAGMENT = 11
        NODE_NOTATION = 12
    End Enum

    ' One wrapper for each System.Xml node, and the document wrapper of each XmlDocument.
    Friend Module DomWrappers

        Private ReadOnly moNodes As New ConditionalWeakTable(Of XmlNode, IXMLDOMNode)
        Private ReadOnly moLock As New Object

        Friend Sub Register(ByVal oNode As XmlNode, ByVal oWrapper As IXMLDOMNode)
            SyncLock moLock
                moNodes.Remove(oNode)
                moNodes.Add(oNode, oWrapper)
            End SyncLock
        End Sub

        Friend Function Wrap(ByVal oNode As XmlNode) As IXMLDOMNode
            If oNode Is Nothing Then Return Nothing
            SyncLock moLock
                Dim oWrapper As IXMLDOMNode = Nothing
                If moNodes.TryGetValue(oNode, oWrapper) Then Return oWrapper
                Select Case oNode.NodeType
                    Case XmlNodeType.Element
                        oWrapper = New IXMLDOMElement(oNode)
                    Case XmlNodeType.Attribute
                        oWrapper = New IXMLDOMAttribute(oNode)
                    Case XmlNodeType.Text, XmlNodeType.Whitespace, XmlNodeType.SignificantWhitespace, XmlNodeType.CDATA
                        oWrapper = New IXMLDOMText(oNode)
                    Case XmlNodeType.ProcessingInstruction, XmlNodeType.XmlDeclaration
                        oWrapper = New IXMLDOMProcessingInstruction(oNode)
                    Case XmlNodeType.DocumentFragment
                        oWrapper = New IXMLDOMDocumentFragment(oNode)
                    Case XmlNodeType.Document
                        oWrapper = New DOMDocument40(DirectCast(oNode, XmlDocument))
                    Case Else
                        ' Comments, entity references, document types and every other kind fall
                        ' back to a plain IXMLDOMNode here, and CDATA above gets IXMLDOMText.
                        ' MSXML hands out IXMLDOMComment, IXMLDOMEntityReference,
                        ' IXMLDOMDocumentType or IXMLDOMCDATASection for these, so this stub has
                        ' no class for a TypeOf test to name.
                        oWrapper = New IXMLDOMNode(oNode)
                End Select
                ' The wrapper's constructor has registered it.
                Return oWrapper
            End SyncLock
        End Function

        ' The System.Xml node behind a wrapper given by the caller.
        Friend Function Unwrap(ByVal o As Object) As XmlNode
            If o Is Nothing Then Return Nothing
            Dim oWrapper As IXMLDOMNode = TryCast(o, IXMLDOMNode)
            If oWrapper Is Nothing Then Throw New ArgumentException("Not an XML DOM node")
            Return oWrapper.Node
        End Function

        Friend Function ToLocalPath(ByVal sPath As String) As String
            If sPath Is Nothing Then Return ""
            If sPath.StartsWith("file:///", StringComparison.OrdinalIgnoreCase) Then sPath = Uri.UnescapeDataString(sPath.Substring(8))
            If Path.DirectorySeparatorChar = "/"c Then Return sPath.Replace("\"c, "/"c)
            Return sPath
        End Function

        ' Stands for "no namespace" on an element created with a prefix that nothing declares;
        ' never written out.
        Friend Const UnboundPrefixNamespace As String = "urn:x-msxml-stand-in:unbound-prefix:"

        Friend Function MsxmlText(ByVal oNode As XmlNode) As String
            Dim s As String = oNode.InnerText
            Dim oDoc As XmlDocument = If(TypeOf oNode Is XmlDocument, DirectCast(oNode, XmlDocument), oNode.OwnerDocument)
            Dim oDocWrapper As IXMLDOMDocument = TryCast(Wrap(oDoc), IXMLDOMDocument)
            If oDocWrapper IsNot Nothing AndAlso oDocWrapper.preserveWhiteSpace Then Return s
            Return s.Trim(" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf)
        End Function

    End Module

    ' Writes a document as MSXML's save does.
    Friend Class DomSerializer

        Private ReadOnly moOut As New StringBuilder()

        Friend Shared Function ToXml(ByVal oDocument As XmlDocument) As String
            Dim w As New DomSerializer()
            Dim oScope As New List(Of KeyValuePair(Of String, String))
            For Each oChild As XmlNode In oDocument.ChildNodes
                w.WriteNode(oChild, oScope)
                w.moOut.Append(ControlChars.CrLf)
            Next
            Return w.moOut.ToString()
        End Function

        Private Shared Function Lookup(ByVal oScope As List(Of KeyValuePair(Of String, String)), ByVal sPrefix As String) As String
            For i As Integer = oScope.Count - 1 To 0 Step -1
                If oScope(i).Key = sPrefix Then Return oScope(i).Value
            Next
            If sPrefix = "xml" Then Return "http://www.w3.org/XML/1998/namespace"
            If sPrefix = "" Then Return ""
            Return Nothing
        End Function

        ' What an element declares for itself and needs declared (without writing).
        Private Function NeededDeclarations(ByVal oElement As XmlNode, ByVal oScope As List(Of KeyValuePair(Of String, String))) As List(Of KeyValuePair(Of String, String))
            Dim oNew As New List(Of KeyValuePair(Of String, String))
            Dim oDeclared As New Dictionary(Of String, String)
            For Each a As XmlAttribute In oElement.Attributes
                If a.NamespaceURI = "http://www.w3.org/2000/xmlns/" Then
                    Dim sPrefix As String = If(a.Prefix = "xmlns", a.LocalName, "")
                    oDeclared(sPrefix) = a.Value
                End If
            Next
            For Each kv As KeyValuePair(Of String, String) In oDeclared
                oNew.Add(kv)
            Next
            Dim fnNeed = Sub(sPrefix As String, sNamespace As String)
                             If sPrefix = "xml" OrElse sPrefix = "xmlns" Then Return
                             If oDeclared.ContainsKey(sPrefix) Then Return
                             Dim sInScope As String = Lookup(oScope, sPrefix)
                             If sInScope = sNamespace Then Return
                             If sPrefix.Length > 0 AndAlso sNamespace.Length = 0 Then Return
                             If sNamespace.StartsWith(UnboundPrefixNamespace, StringComparison.Ordinal) Then Return
                             oDeclared(sPrefix) = sNamespace
                             oNew.Add(New KeyValuePair(Of String, String)(sPrefix, sNamespace))
                         End Sub
            fnNeed(oElement.Prefix, oElement.NamespaceURI)
            For Each a As XmlAttribute In oElement.Attributes
                If a.NamespaceURI <> "http://www.w3.org/2000/xmlns/" AndAlso a.Prefix.Length > 0 Then fnNeed(a.Prefix, a.NamespaceURI)
            Next
            Return oNew
        End Function

        Private Sub WriteNode(ByVal oNode As XmlNode, ByVal oScope As List(Of KeyValuePair(Of String, String)))
            Select Case oNode.NodeType
                Case XmlNodeType.Element
                    WriteElement(oNode, oScope)
                Case XmlNodeType.Text, XmlNodeType.Whitespace, XmlNodeType.SignificantWhitespace
                    moOut.Append(EscapeText(oNode.Value))
                Case XmlNodeType.CDATA
                    moOut.Append("<![CDATA[").Append(oNode.Value).Append("]]>")
                Case XmlNodeType.Comment
                    moOut.Append("<!--").Append(oNode.Value).Append("-->")
                Case XmlNodeType.ProcessingInstruction
                    moOut.Append("<?").Append(oNode.Name)
                    If Not String.IsNullOrEmpty(oNode.Value) Then moOut.Append(" ").Append(oNode.Value)
                    moOut.Append("?>")
                Case XmlNodeType.XmlDeclaration
                    Dim d As XmlDeclaration = DirectCast(oNode, XmlDeclaration)
                    moOut.Append("<?xml version=""").Append(If(String.IsNullOrEmpty(d.Version), "1.0", d.Version)).Append("""")
                    If Not String.IsNullOrEmpty(d.Encoding) Then moOut.Append(" encoding=""").Append(d.Encoding).Append("""")
                    If Not String.IsNullOrEmpty(d.Standalone) Then moOut.Append(" standalone=""").Append(d.Standalone).Append("""")
                    moOut.Append("?>")
                Case XmlNodeType.EntityReference
                    moOut.Append("&").Append(oNode.Name).Append(";")
                Case XmlNodeType.DocumentType
                    moOut.Append(oNode.OuterXml)
                Case Else
                    moOut.Append(oNode.OuterXml)
            End Select
        End Sub

        Private Sub WriteElement(ByVal oElement As XmlNode, ByVal oScope As List(Of KeyValuePair(Of String, String)))
            Dim nScopeCount As Integer = oScope.Count
            Dim oNew As List(Of KeyValuePair(Of String, String)) = NeededDeclarations(oElement, oScope)
            moOut.Append("<").Append(oElement.Name)
            Dim oWritten As New HashSet(Of String)
            For Each a As XmlAttribute In oElement.Attributes
                moOut.Append(" ").Append(a.Name).Append("=""").Append(EscapeAttribute(a.Value)).Append("""")
                If a.NamespaceURI = "http://www.w3.org/2000/xmlns/" Then oWritten.Add(If(a.Prefix = "xmlns", a.LocalName, ""))
            Next
            For Each kv As KeyValuePair(Of String, String) In oNew
                If Not oWritten.Contains(kv.Key) Then
                    moOut.Append(" ").Append(If(kv.Key.Length = 0, "xmlns", "xmlns:" & kv.Key)).Append("=""").Append(EscapeAttribute(kv.Value)).Append("""")
                End If
            Next
            oScope.AddRange(oNew)
            If oElement.HasChildNodes Then
                moOut.Append(">")
                For Each oChild As XmlNode In oElement.ChildNodes
                    WriteNode(oChild, oScope)
                Next
                moOut.Append("</").Append(oElement.Name).Append(">")
            Else
                moOut.Append("/>")
            End If
            oScope.RemoveRange(nScopeCount, oScope.Count - nScopeCount)
        End Sub

        Private Shared Function EscapeText(ByVal s As String) As String
            If s Is Nothing Then Return ""
            Return s.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;")
        End Function

        Private Shared Function EscapeAttribute(ByVal s As String) As String
            If s Is Nothing Then Return ""
            Return s.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;")
        End Function

    End Class

    Public Class IXMLDOMNode

        ''' <summary>
        ''' Only part of MSXML's IXMLDOMNode is here: nodeType, xml, ownerDocument, previousSibling,
        ''' namespaceURI, prefix, cloneNode and replaceChild all belong to the real interface and
        ''' have no counterpart in this stub.
        ''' </summary>
        Friend Node As XmlNode

        Friend Sub New(ByVal oNode As XmlNode)
            Node = oNode
            If oNode IsNot Nothing Then Register(oNode, Me)
        End Sub

        Friend ReadOnly Property XmlDoc() As XmlDocument
            Get
                If TypeOf Node Is XmlDocument Then Return DirectCast(Node, XmlDocument)
                Return Node.OwnerDocument
            End Get
        End Property

        Friend ReadOnly Property DocumentWrapper() As IXMLDOMDocument
            Get
                Return DirectCast(Wrap(XmlDoc), IXMLDOMDocument)
            End Get
        End Property

        Public ReadOnly Property nodeName() As String
            Get
                Return Node.Name
            End Get
        End Property

        Public Overridable Property nodeValue() As Object
            Get
                Select Case Node.NodeType
                    Case XmlNodeType.Element, XmlNodeType.Document, XmlNodeType.DocumentFragment, XmlNodeType.DocumentType, XmlNodeType.EntityReference
                        Return DBNull.Value
                    Case XmlNodeType.XmlDeclaration
                        Return DirectCast(Node, XmlDeclaration).Value
                    Case Else
                        Return Node.Value
                End Select
            End Get
            Set(ByVal value As Object)
                Select Case Node.NodeType
                    Case XmlNodeType.Element, XmlNodeType.Document, XmlNodeType.DocumentFragment, XmlNodeType.DocumentType, XmlNodeType.EntityReference
                        Throw New InvalidOperationException("This operation can not be performed with a Node of type " & Node.NodeType.ToString().ToLowerInvariant() & ".")
                    Case Else
                        Node.Value = If(value Is Nothing OrElse TypeOf value Is DBNull, "", CStr(value))
                End Select
            End Set
        End Property

        Public ReadOnly Property parentNode() As IXMLDOMNode
            Get
                If Node.NodeType = XmlNodeType.Attribute Then Return Nothing
                Return Wrap(Node.ParentNode)
            End Get
        End Property

        Public ReadOnly Property childNodes() As IXMLDOMNodeList
            Get
                Return New IXMLDOMNodeList(Node.ChildNodes)
            End Get
        End Property

        Public ReadOnly Property firstChild() As IXMLDOMNode
            Get
                Return Wrap(Node.FirstChild)
            End Get
        End Property

        Public ReadOnly Property lastChild() As IXMLDOMNode
            Get
                Return Wrap(Node.LastChild)
            End Get
        End Property

        Public ReadOnly Property nextSibling() As IXMLDOMNode
            Get
                If Node.NodeType = XmlNodeType.Attribute Then Return Nothing
                Return Wrap(Node.NextSibling)
            End Get
        End Property

        Public ReadOnly Property attributes() As IXMLDOMNamedNodeMap
            Get
                If Node.Attributes Is Nothing OrElse Node.NodeType <> XmlNodeType.Element Then Return Nothing
                Return New IXMLDOMNamedNodeMap(Node.Attributes)
            End Get
        End Property

        Public ReadOnly Property baseName() As String
            Get
                Return Node.LocalName
            End Get
        End Property

        Public Overridable Property text() As String
            Get
                Return MsxmlText(Node)
            End Get
            Set(ByVal value As String)
                Select Case Node.NodeType
                    Case XmlNodeType.Element, XmlNodeType.DocumentFragment
                        Node.InnerText = If(value, "")
                    Case XmlNodeType.Document
                        Throw New InvalidOperationException("This operation can not be performed with a Node of type document.")
                    Case Else
                        Node.Value = If(value, "")
                End Select
            End Set
        End Property

        ' No data types (dt:) are read here: the typed value is the text, as for untyped nodes.
        Public Property nodeTypedValue() As Object
            Get
                Select Case Node.NodeType
                    Case XmlNodeType.Element, XmlNodeType.Document, XmlNodeType.DocumentFragment
                        Return MsxmlText(Node)
                    Case Else
                        Return nodeValue
                End Select
            End Get
            Set(ByVal value As Object)
                text = If(value Is Nothing OrElse TypeOf value Is DBNull, "", CStr(value))
            End Set
        End Property

        Public Function insertBefore(ByVal newChild As IXMLDOMNode, Optional ByVal refChild As Object = Nothing) As IXMLDOMNode
            Dim oNew As XmlNode = PrepareChild(newChild)
            Dim oRef As XmlNode = Nothing
            If refChild IsNot Nothing AndAlso Not TypeOf refChild Is DBNull Then oRef = Unwrap(refChild)
            Node.InsertBefore(oNew, oRef)
            Return newChild
        End Function

        Public Function removeChild(ByVal childNode As IXMLDOMNode) As IXMLDOMNode
            Node.RemoveChild(childNode.Node)
            Return childNode
        End Function

        Public Function appendChild(ByVal newChild As IXMLDOMNode) As IXMLDOMNode
            Node.AppendChild(PrepareChild(newChild))
            Return newChild
        End Function

        ' A node from another document is moved over (MSXML allows that; System.Xml wants an import).
        Private Function PrepareChild(ByVal newChild As IXMLDOMNode) As XmlNode
            If newChild Is Nothing Then Throw New ArgumentNullException("newChild")
            Dim oNew As XmlNode = newChild.Node
            If oNew.NodeType = XmlNodeType.XmlDeclaration AndAlso Node.NodeType <> XmlNodeType.Document Then
                Throw New InvalidOperationException("The xml declaration can only be placed at the start of a document.")
            End If
            If oNew.OwnerDocument IsNot XmlDoc AndAlso oNew IsNot XmlDoc Then
                If oNew.ParentNode IsNot Nothing Then oNew.ParentNode.RemoveChild(oNew)
                Dim oImported As XmlNode = XmlDoc.ImportNode(oNew, True)
                Register(oImported, newChild)
                ' The wrapper now stands for the imported node.
                newChild.Rebind(oImported)
                Return oImported
            End If
            Return oNew
        End Function

        ' Used only when a node moves to another document.
        Friend Sub Rebind(ByVal oNode As XmlNode)
            Node = oNode
        End Sub

        Public Function hasChildNodes() As Boolean
            Return Node.HasChildNodes
        End Function

        Private Function NamespaceManager() As XmlNamespaceManager
            Dim oDoc As IXMLDOMDocument = DocumentWrapper
            If oDoc Is Nothing Then Return Nothing
            Return oDoc.SelectionNamespaceManager
        End Function

        Public Function selectNodes(ByVal queryString As String) As IXMLDOMNodeList
            Dim oManager As XmlNamespaceManager = NamespaceManager()
            Dim oFound As XmlNodeList = If(oManager Is Nothing, Node.SelectNodes(queryString), Node.SelectNodes(queryString, oManager))
            Dim oList As New List(Of XmlNode)
            For Each n As XmlNode In oFound
                oList.Add(n)
            Next
            Return New IXMLDOMNodeList(oList)
        End Function

        Public Function selectSingleNode(ByVal queryString As String) As IXMLDOMNode
            Dim oManager As XmlNamespaceManager = NamespaceManager()
            Return Wrap(If(oManager Is Nothing, Node.SelectSingleNode(queryString), Node.SelectSingleNode(queryString, oManager)))
        End Function

    End Class

    Public Class IXMLDOMElement
        Inherits IXMLDOMNode

        Friend Sub New(ByVal oNode As XmlNode)
            MyBase.New(oNode)
        End Sub

        ''' <summary>
        ''' MSXML's IXMLDOMElement also has tagName, getElementsByTagName, getAttributeNode,
        ''' setAttributeNode, removeAttributeNode and normalize, none of which exist on this stub
        ''' class.
        ''' </summary>
        Private ReadOnly Property Element() As XmlElement
            Get
                Return DirectCast(Node, XmlElement)
            End Get
        End Property

        ' The attribute's value, or Null (DBNull) when the element has no such attribute.
        Public Function getAttribute(ByVal name As String) As Object
            Dim a As XmlAttribute = Element.GetAttributeNode(name)
            If a Is Nothing Then Return DBNull.Value
            Return a.Value
        End Function

        Public Sub setAttribute(ByVal name As String, ByVal value As Object)
            Dim s As String = If(value Is Nothing OrElse TypeOf value Is DBNull, "", CStr(value))
            Dim a As XmlAttribute = Element.GetAttributeNode(name)
            If a IsNot Nothing Then
                a.Value = s
                Return
            End If
            If name = "xmlns" OrElse name.StartsWith("xmlns:", StringComparison.Ordinal) Then
                a = XmlDoc.CreateAttribute(name, "http://www.w3.org/2000/xmlns/")
            Else
                Dim nColon As Integer = name.IndexOf(":"c)
                If nColon > 0 Then
                    ' A prefixed name takes the namespace that the prefix has here, if any.
                    Dim sNamespace As String = Element.GetNamespaceOfPrefix(name.Substring(0, nColon))
                    a = XmlDoc.CreateAttribute(name, If(sNamespace, ""))
                Else
                    a = XmlDoc.CreateAttribute(name)
                End If
            End If
            a.Value = s
            Element.Attributes.Append(a)
        End Sub

        Public Sub removeAttribute(ByVal name As String)
            Element.RemoveAttribute(name)
        End Sub

    End Class

    Public Class IXMLDOMAttribute
        Inherits IXMLDOMNode

        Friend Sub New(ByVal oNode As XmlNode)
            MyBase.New(oNode)
        End Sub

    End Class

    Public Class IXMLDOMText
        Inherits IXMLDOMNode

        Friend Sub New(ByVal oNode As XmlNode)
            MyBase.New(oNode)
        End Sub

    End Class

    Public Class IXMLDOMProcessingInstruction
        Inherits IXMLDOMNode

        Friend Sub New(ByVal oNode As XmlNode)
            MyBase.New(oNode)
        End Sub

    End Class

    Public Class IXMLDOMDocumentFragment
        Inherits IXMLDOMNode

        Friend Sub New(ByVal oNode As XmlNode)
            MyBase.New(oNode)
        End Sub

    End Class

    ' A list of nodes: childNodes (live) or the result of selectNodes.
    Public Class IXMLDOMNodeList

        ''' <summary>
        ''' Unlike MSXML's node list, which can be walked with For Each and with nextNode and reset,
        ''' this class implements no enumerator and has neither nextNode nor reset, so only length
        ''' and item access by index work.
        ''' </summary>
        Private ReadOnly moLive As XmlNodeList
        Private ReadOnly moFixed As List(Of XmlNode)

        Friend Sub New(ByVal oLive As XmlNodeList)
            moLive = oLive
        End Sub

        Friend Sub New(ByVal oFixed As List(Of XmlNode))
            moFixed = oFixed
        End Sub

        Public ReadOnly Property length() As Integer
            Get
                Return If(moFixed IsNot Nothing, moFixed.Count, moLive.Count)
            End Get
        End Property

        ' The node at index (from 0), or Nothing past the end. item is a function here, not a
        ' property, so that get_item (the accessor name that upgraded code calls) can exist too;
        ' list(i) goes through the default property itemAt.
        Public Function item(ByVal index As Integer) As IXMLDOMNode
            If index < 0 OrElse index >= length Then Return Nothing
            Return Wrap(If(moFixed IsNot Nothing, moFixed(index), moLive(index)))
        End Function

        Public Function get_item(ByVal index As Integer) As IXMLDOMNode
            Return item(index)
        End Function

        Default Public ReadOnly Property itemAt(ByVal index As Integer) As IXMLDOMNode
            Get
                Return item(index)
            End Get
        End Property

    End Class

    ' The attributes of an element.
    Public Class IXMLDOMNamedNodeMap

        ''' <summary>
        ''' MSXML's IXMLDOMNamedNodeMap also offers setNamedItem, removeNamedItem, getQualifiedItem,
        ''' nextNode and reset, and it can be walked with For Each. This stub has only length, item
        ''' and getNamedItem.
        ''' </summary>
        Private ReadOnly moAttributes As XmlAttributeCollection

        Friend Sub New(ByVal oAttributes As XmlAttributeCollection)
            moAttributes = oAttributes
        End Sub

        Public ReadOnly Property length() As Integer
            Get
                Return moAttributes.Count
            End Get
        End Property

        Public Function item(ByVal index As Integer) As IXMLDOMNode
            If index < 0 OrElse index >= moAttributes.Count Then Return Nothing
            Return Wrap(moAttributes(index))
        End Function

        Public Function getNamedItem(ByVal name As String) As IXMLDOMNode
            Return Wrap(moAttributes.GetNamedItem(name))
        End Function

    End Class

    ' The error of the last load or loadXML (errorCode 0: none).
    Public Class IXMLDOMParseError

        ' Codes in MSXML's range: a file that can't be opened, XML that is not well-formed, a
        ' document that breaks its schema.
        Friend Const E_FILE_NOT_FOUND As Integer = -2146697210   ' 0x800C0006
        Friend Const E_NOT_WELL_FORMED As Integer = -1072896760  ' 0xC00CE508
        Friend Const E_INVALID As Integer = -1072897535          ' 0xC00CE201

        ''' <summary>
        ''' MSXML's parse error also reports srcText (the offending source line) and filepos (the
        ''' absolute character position). This stub keeps neither, so code that reads them has
        ''' nothing to call.
        ''' </summary>
        Private ReadOnly mnErrorCode As Integer
        Private ReadOnly msReason As String
        Private ReadOnly msUrl As String
        Private ReadOnly mnLine As Integer
        Private ReadOnly mnLinePos As Integer

        Friend Sub New()
            msReason = ""
            msUrl = ""
        End Sub

        Friend Sub New(ByVal nErrorCode As Integer, ByVal sReason As String, ByVal sUrl As String, ByVal nLine As Integer, ByVal nLinePos As Integer)
            mnErrorCode = nErrorCode
            msReason = If(sReason, "") & ControlChars.CrLf
            msUrl = If(sUrl, "")
            mnLine = nLine
            mnLinePos = nLinePos
        End Sub

        Public ReadOnly Property errorCode() As Integer
            Get
                Return mnErrorCode
            End Get
        End Property

        Public ReadOnly Property url() As String
            Get
                Return msUrl
            End Get
        End Property

        Public ReadOnly Property reason() As String
            Get
                Return If(mnErrorCode = 0, "", msReason)
            End Get
        End Property

        Public ReadOnly Property line() As Integer
            Get
                Return mnLine
            End Get
        End Property

        Public ReadOnly Property linepos() As Integer
            Get
                Return mnLinePos
            End Get
        End Property

    End Class

    Public Class IXMLDOMDocument
        Inherits IXMLDOMNode

        ''' <summary>
        ''' MSXML's document interface also has createTextNode, createAttribute, createComment,
        ''' createCDATASection, createEntityReference, getElementsByTagName, validate, getProperty
        ''' and xml. Here new nodes of those kinds come only from createNode, and none of the other
        ''' members exist.
        ''' </summary>
        Private moParseError As New IXMLDOMParseError()
        Private mbPreserveWhiteSpace As Boolean
        Private mbResolveExternals As Boolean = True
        Private mbAsync As Boolean = True
        Private moSchemas As Object
        Private moNamespaceManager As XmlNamespaceManager

        Friend Sub New(ByVal oDocument As XmlDocument)
            MyBase.New(oDocument)
        End Sub

        Private ReadOnly Property Document() As XmlDocument
            Get
                Return DirectCast(Node, XmlDocument)
            End Get
        End Property

        Public Property async() As Boolean
            Get
                Return mbAsync
            End Get
            Set(ByVal value As Boolean)
                mbAsync = value
            End Set
        End Property

        Public Property resolveExternals() As Boolean
            Get
                Return mbResolveExternals
            End Get
            Set(ByVal value As Boolean)
                mbResolveExternals = value
            End Set
        End Property

        Public Property preserveWhiteSpace() As Boolean
            Get
                Return mbPreserveWhiteSpace
            End Get
            Set(ByVal value As Boolean)
                mbPreserveWhiteSpace = value
                Document.PreserveWhitespace = value
            End Set
        End Property

        ' A schema cache (XMLSchemaCache40) that load checks the document against.
        Public Property schemas() As Object
            Get
                Return moSchemas
            End Get
            Set(ByVal value As Object)
                moSchemas = value
            End Set
        End Property

        Public ReadOnly Property parseError() As IXMLDOMParseError
            Get
                Return moParseError
            End Get
        End Property

        Public Property documentElement() As IXMLDOMElement
            Get
                Return DirectCast(Wrap(Document.DocumentElement), IXMLDOMElement)
            End Get
            Set(ByVal value As IXMLDOMElement)
                Dim oOld As XmlElement = Document.DocumentElement
                If oOld IsNot Nothing Then
                    Document.ReplaceChild(PrepareForDocument(value), oOld)
                Else
                    Document.AppendChild(PrepareForDocument(value))
                End If
            End Set
        End Property

        Private Function PrepareForDocument(ByVal oNode As IXMLDOMNode) As XmlNode
            If oNode.Node.OwnerDocument Is Document Then Return oNode.Node
            Return Document.ImportNode(oNode.Node, True)
        End Function

        Friend ReadOnly Property SelectionNamespaceManager() As XmlNamespaceManager
            Get
                Return moNamespaceManager
            End Get
        End Property

        ' Only SelectionNamespaces changes anything; XPath is the one selection language here.
        Public Sub setProperty(ByVal name As String, ByVal value As Object)
            If name.ToLowerInvariant() = "selectionnamespaces" Then moNamespaceManager = ParseNamespaces(CStr(value))
        End Sub

        ' "xmlns:a='uri1' xmlns:b='uri2'" -> prefixes for XPath.
        Private Function ParseNamespaces(ByVal sDeclarations As String) As XmlNamespaceManager
            Dim oManager As New XmlNamespaceManager(Document.NameTable)
            If String.IsNullOrEmpty(sDeclarations) Then Return oManager
            Dim oMatches As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(sDeclarations, "xmlns(?::([\w.\-]+))?\s*=\s*(['""])(.*?)\2")
            For Each m As System.Text.RegularExpressions.Match In oMatches
                oManager.AddNamespace(If(m.Groups(1).Success, m.Groups(1).Value, ""), m.Groups(3).Value)
            Next
            Return oManager
        End Function

        Private Function SchemaSet() As XmlSchemaSet
            Dim oCache As XMLSchemaCache40 = TryCast(moSchemas, XMLSchemaCache40)
            If oCache Is Nothing OrElse Not oCache.HasSchemas Then Return Nothing
            Return oCache.SchemaSet
        End Function

        Private Function ReaderSettings() As XmlReaderSettings
            ' With no schema cache, nothing here validates against a DOCTYPE's DTD: the DTD is
            ' parsed but not checked. MSXML's validateOnParse is true by default, so there a
            ' document that breaks its DTD fails to load, while here it loads.
            Dim oSettings As New XmlReaderSettings()
            oSettings.DtdProcessing = DtdProcessing.Parse
            oSettings.XmlResolver = If(mbResolveExternals, New XmlUrlResolver(), Nothing)
            oSettings.IgnoreWhitespace = False
            oSettings.CloseInput = True
            Dim oSet As XmlSchemaSet = SchemaSet()
            If oSet IsNot Nothing Then
                oSettings.Schemas = oSet
                oSettings.ValidationType = ValidationType.Schema
                oSettings.ValidationFlags = XmlSchemaValidationFlags.None
            End If
            Return oSettings
        End Function

        ' Loads from a reader; on failure the document is left empty and parseError is filled.
        Private Function LoadFrom(ByVal fnOpen As Func(Of XmlReaderSettings, XmlReader), ByVal sUrl As String) As Boolean
            moParseError = New IXMLDOMParseError()
            Dim oSettings As XmlReaderSettings = ReaderSettings()
            Dim oFirstError As XmlSchemaException = Nothing
            If oSettings.ValidationType = ValidationType.Schema Then
                AddHandler oSettings.ValidationEventHandler, Sub(sender As Object, e As ValidationEventArgs)
                                                                 If e.Severity = XmlSeverityType.Error AndAlso oFirstError Is Nothing Then oFirstError = e.Exception
                                                             End Sub
            End If
            Document.PreserveWhitespace = mbPreserveWhiteSpace
            Try
                Using oReader As XmlReader = fnOpen(oSettings)
                    Document.Load(oReader)
                End Using
            Catch ex As FileNotFoundException
                Document.RemoveAll()
                moParseError = New IXMLDOMParseError(IXMLDOMParseError.E_FILE_NOT_FOUND, "The system cannot locate the object specified.", sUrl, 0, 0)
                Return False
            Catch ex As DirectoryNotFoundException
                Document.RemoveAll()
                moParseError = New IXMLDOMParseError(IXMLDOMParseError.E_FILE_NOT_FOUND, "The system cannot locate the object specified.", sUrl, 0, 0)
                Return False
            Catch ex As ArgumentException
                ' No path at all (an empty or unset name): nothing to load, as for a missing file.
                Document.RemoveAll()
                moParseError = New IXMLDOMParseError(IXMLDOMParseError.E_FILE_NOT_FOUND, "The system cannot locate the object specified.", sUrl, 0, 0)
                Return False
            Catch ex As XmlSchemaException
                Document.RemoveAll()
                moParseError = New IXMLDOMParseError(IXMLDOMParseError.E_INVALID, ex.Message, sUrl, ex.LineNumber, ex.LinePosition)
                Return False
            Catch ex As XmlException
                Document.RemoveAll()
                moParseError = New IXMLDOMParseError(IXMLDOMParseError.E_NOT_WELL_FORMED, ex.Message, sUrl, ex.LineNumber, ex.LinePosition)
                Return False
            End Try
            If oFirstError IsNot Nothing Then
                Document.RemoveAll()
                moParseError = New IXMLDOMParseError(IXMLDOMParseError.E_INVALID, oFirstError.Message, sUrl, oFirstError.LineNumber, oFirstError.LinePosition)
                Return False
            End If
            Return True
        End Function

        ' Loads a file (path or file: URL).
        Public Function load(ByVal xmlSource As Object) As Boolean
            Dim sPath As String = CStr(xmlSource)
            Dim sLocal As String = ToLocalPath(sPath)
            Return LoadFrom(Function(s) XmlReader.Create(New FileStream(sLocal, FileMode.Open, FileAccess.Read, FileShare.ReadWrite), s, sLocal), sPath)
        End Function

        Public Function loadXML(ByVal bstrXML As String) As Boolean
            Dim sXml As String = If(bstrXML, "")
            Return LoadFrom(Function(s) XmlReader.Create(New StringReader(sXml), s), "")
        End Function

        ' Saves to a file path.
        Public Sub save(ByVal destination As Object)
            ' The destination is taken only as a file path. MSXML's save also accepts another DOM
            ' document, which receives a copy, or an IStream; here such an object goes through
            ' CStr, which can't turn it into a path.
            Dim sLocal As String = ToLocalPath(CStr(destination))
            Dim sText As String = DomSerializer.ToXml(Document)
            Dim oEncoding As Encoding = SaveEncoding()
            Dim aBytes() As Byte = EncodeWithCharacterReferences(sText, oEncoding)
            Using fs As New FileStream(sLocal, FileMode.Create, FileAccess.Write, FileShare.Read)
                Dim aPreamble() As Byte = oEncoding.GetPreamble()
                If aPreamble.Length > 0 Then fs.Write(aPreamble, 0, aPreamble.Length)
                fs.Write(aBytes, 0, aBytes.Length)
            End Using
        End Sub

        ' The encoding the xml declaration names; UTF-8 (no byte order mark) without one.
        Private Function SaveEncoding() As Encoding
            Dim d As XmlDeclaration = TryCast(Document.FirstChild, XmlDeclaration)
            Dim sName As String = If(d Is Nothing, "", d.Encoding)
            If String.IsNullOrEmpty(sName) OrElse sName.Equals("utf-8", StringComparison.OrdinalIgnoreCase) Then Return New UTF8Encoding(False)
            If sName.Equals("utf-16", StringComparison.OrdinalIgnoreCase) Then Return New UnicodeEncoding(False, True)
            Try
                Return Encoding.GetEncoding(sName, EncoderFallback.ExceptionFallback, DecoderFallback.ReplacementFallback)
            Catch ex As ArgumentException
                Return New UTF8Encoding(False)
            End Try
        End Function

        ' Characters the encoding can't hold become character references.
        Private Shared Function EncodeWithCharacterReferences(ByVal s As String, ByVal oEncoding As Encoding) As Byte()
            Try
                Return oEncoding.GetBytes(s)
            Catch ex As EncoderFallbackException
            End Try
            Dim sb As New StringBuilder(s.Length + 16)
            Dim i As Integer = 0
            Do While i < s.Length
                Dim nLength As Integer = If(Char.IsHighSurrogate(s(i)) AndAlso i + 1 < s.Length, 2, 1)
                Dim sChar As String = s.Substring(i, nLength)
                Try
                    oEncoding.GetBytes(sChar)
                    sb.Append(sChar)
                Catch ex As EncoderFallbackException
                    sb.Append("&#").Append(Char.ConvertToUtf32(sChar, 0)).Append(";")
                End Try
                i += nLength
            Loop
            Return oEncoding.GetBytes(sb.ToString())
        End Function

        Public Function createElement(ByVal tagName As String) As IXMLDOMElement
            Return DirectCast(Wrap(CreateElementNode(tagName, "")), IXMLDOMElement)
        End Function

        ' MSXML lets a prefixed name be created without a namespace; System.Xml wants the prefix
        ' bound, so the prefix's namespace is looked up on the document element when given none.
        Private Function CreateElementNode(ByVal sName As String, ByVal sNamespace As String) As XmlElement
            Dim nColon As Integer = sName.IndexOf(":"c)
            If nColon > 0 AndAlso String.IsNullOrEmpty(sNamespace) Then
                Dim sPrefix As String = sName.Substring(0, nColon)
                Dim sFound As String = Nothing
                If Document.DocumentElement IsNot Nothing Then sFound = Document.DocumentElement.GetNamespaceOfPrefix(sPrefix)
                Return Document.CreateElement(sPrefix, sName.Substring(nColon + 1), If(String.IsNullOrEmpty(sFound), UnboundPrefixNamespace & sPrefix, sFound))
            End If
            Return Document.CreateElement(sName, If(sNamespace, ""))
        End Function

        Public Function createDocumentFragment() As IXMLDOMDocumentFragment
            Return DirectCast(Wrap(Document.CreateDocumentFragment()), IXMLDOMDocumentFragment)
        End Function

        ' createProcessingInstruction("xml", "version='1.0' encoding='utf-8'") makes the xml
        ' declaration, as in MSXML.
        Public Function createProcessingInstruction(ByVal target As String, ByVal data As String) As IXMLDOMProcessingInstruction
            If String.Equals(target, "xml", StringComparison.OrdinalIgnoreCase) Then
                Dim sVersion As String = PseudoAttribute(data, "version")
                Dim sEncoding As String = PseudoAttribute(data, "encoding")
                Dim sStandalone As String = PseudoAttribute(data, "standalone")
                Return DirectCast(Wrap(Document.CreateXmlDeclaration(If(String.IsNullOrEmpty(sVersion), "1.0", sVersion), sEncoding, If(String.IsNullOrEmpty(sStandalone), Nothing, sStandalone))), IXMLDOMProcessingInstruction)
            End If
            Return DirectCast(Wrap(Document.CreateProcessingInstruction(target, If(data, ""))), IXMLDOMProcessingInstruction)
        End Function

        Private Shared Function PseudoAttribute(ByVal sData As String, ByVal sName As String) As String
            Dim m As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(If(sData, ""), "\b" & sName & "\s*=\s*(['""])(.*?)\1")
            If m.Success Then Return m.Groups(2).Value
            Return Nothing
        End Function

        ' type: a tagDOMNodeType (or its number, or its name such as "element").
        Public Function createNode(ByVal type As Object, ByVal name As String, ByVal namespaceURI As String) As IXMLDOMNode
            Dim eType As tagDOMNodeType
            If TypeOf type Is String AndAlso Not IsNumeric(type) Then
                Select Case CStr(type).ToLowerInvariant()
                    Case "element" : eType = tagDOMNodeType.NODE_ELEMENT
                    Case "attribute" : eType = tagDOMNodeType.NODE_ATTRIBUTE
                    Case "text" : eType = tagDOMNodeType.NODE_TEXT
                    Case "cdatasection" : eType = tagDOMNodeType.NODE_CDATA_SECTION
                    Case "entityreference" : eType = tagDOMNodeType.NODE_ENTITY_REFERENCE
                    Case "processinginstruction" : eType = tagDOMNodeType.NODE_PROCESSING_INSTRUCTION
                    Case "comment" : eType = tagDOMNodeType.NODE_COMMENT
                    Case "documentfragment" : eType = tagDOMNodeType.NODE_DOCUMENT_FRAGMENT
                    Case Else : Throw New ArgumentException("Unknown node type " & CStr(type))
                End Select
            Else
                eType = CType(CInt(type), tagDOMNodeType)
            End If
            Dim sNamespace As String = If(namespaceURI, "")
            Select Case eType
                Case tagDOMNodeType.NODE_ELEMENT
                    Return Wrap(CreateElementNode(name, sNamespace))
                Case tagDOMNodeType.NODE_ATTRIBUTE
                    If name = "xmlns" OrElse name.StartsWith("xmlns:", StringComparison.Ordinal) Then sNamespace = "http://www.w3.org/2000/xmlns/"
                    Return Wrap(Document.CreateAttribute(name, sNamespace))
                Case tagDOMNodeType.NODE_TEXT
                    Return Wrap(Document.CreateTextNode(""))
                Case tagDOMNodeType.NODE_CDATA_SECTION
                    Return Wrap(Document.CreateCDataSection(""))
                Case tagDOMNodeType.NODE_ENTITY_REFERENCE
                    Return Wrap(Document.CreateEntityReference(name))
                Case tagDOMNodeType.NODE_PROCESSING_INSTRUCTION
                    Return createProcessingInstruction(name, "")
                Case tagDOMNodeType.NODE_COMMENT
                    Return Wrap(Document.CreateComment(""))
                Case tagDOMNodeType.NODE_DOCUMENT_FRAGMENT
                    Return Wrap(Document.CreateDocumentFragment())
                Case Else
                    Throw New ArgumentException("This node type can't be created: " & eType.ToString())
            End Select
        End Function

    End Class

    Public Class IXMLDOMDocument2
        Inherits IXMLDOMDocument

        Friend Sub New(ByVal oDocument As XmlDocument)
            MyBase.New(oDocument)
        End Sub

    End Class

    ' MSXML 4.0's document (the interface and its coclass DOMDocument40Class).
    Public Class DOMDocument40
        Inherits IXMLDOMDocument2

        Public Sub New()
            MyBase.New(New XmlDocument())
        End Sub

        Friend Sub New(ByVal oDocument As XmlDocument)
            MyBase.New(oDocument)
        End Sub

    End Class

    Public Class DOMDocument40Class
        Inherits DOMDocument40
    End Class

    ' A set of XSD schemas by target namespace, for DOMDocument40.schemas.
    Public Class XMLSchemaCache40

        Friend ReadOnly SchemaSet As New XmlSchemaSet()
        ' Set once a schema has been added; a cache without one does not validate.
        Friend HasSchemas As Boolean

        Public Sub New()
            SchemaSet.XmlResolver = New XmlUrlResolver()
        End Sub

        ' namespaceURI: the schema's target namespace; var: a file path. A schema whose
        ' targetNamespace differs is refused, as MSXML does.
        Public Sub add(ByVal namespaceURI As String, ByVal var As Object)
            Dim sNamespace As String = If(namespaceURI, "")
            ' Only a path or file: URL string is read here. MSXML's add also accepts a DOMDocument
            ' that holds the schema, and CStr can't convert that. The real cache's get, remove,
            ' length and namespaceURI members are absent from this stub.
            Dim sLocal As String = Path.GetFullPath(ToLocalPath(CStr(var)))
            Using r As XmlReader = XmlReader.Create(sLocal)
                SchemaSet.Add(sNamespace, r)
            End Using
            SchemaSet.Compile()
            HasSchemas = True
        End Sub

    End Class

    Public Class XMLSchemaCache40Class
        Inherits XMLSchemaCache40
    End Class

End Namespace
