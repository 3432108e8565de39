' Walks an XML mapping tree in step with the segments of an EDI message, keeping the cursor,
' repetition counts and LIN/SEQ counters between calls so each FindNextSegment call resumes where
' the last stopped. Init loads mapping and values, InitStdElements caches key nodes, and
' setGroupMaxRep must fill group limits before any group is counted. A search raises an error when
' a mandatory segment is skipped, a segment or group repeats too often, or the segment cannot be
' placed. CheckNoOfLIN and CheckNoofSegments compare digits in a segment with those counters.
' Option Compare Text makes all string comparisons here case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.BabelFiles

''' <summary>
''' All walk state, counters and cached nodes are instance fields, so one instance follows one
''' message at a time; searching two messages through the same instance would mix their counters and
''' resume pointers.
''' </summary>
Friend Class CEdiSettingsImport

    ''' <summary>
    ''' Import context passed to Init; this class reads only its EDIFilePath, which goes into the
    ''' error messages.
    ''' </summary>
    Private mrAppAdmImport As CAppAdmImport
    ''' <summary>
    ''' Mapping document loaded by Init, with the values document later appended under its root;
    ''' every lookup and search here reads it, and KillStdElements releases it.
    ''' </summary>
    Private mrXmlDoc As New MSXML2.DOMDocument40
    ''' <summary>
    ''' The cursor: the mapping element matched for the previous segment. A search first looks for a
    ''' child with this element's name, and the group number of its parent is compared before and
    ''' after the search.
    ''' </summary>
    Private mrCurrentElement As MSXML2.IXMLDOMElement
    ''' <summary>
    ''' Loaded by Init from its own file and only handed out through XMLTagSettings; no method here
    ''' queries it.
    ''' </summary>
    Private mrXMLTagSettings As New MSXML2.DOMDocument40
    ''' <summary>
    ''' Kept only so IsGroupInUse can name the mapping file in its error.
    ''' </summary>
    Private sMappingFile As String
    ''' <summary>
    ''' Format name given to Init; the searches compare it with CREMUL, PAYMUL, DEBMUL, BANSTA and
    ''' COACSU to pick fixed resume pointers after LIN, SEQ, DOC and UNS.
    ''' </summary>
    Private sEDIFormat As String
    ''' <summary>
    ''' Header values cached by the matching properties; an empty string means the header has not
    ''' been read yet.
    ''' </summary>
    Private msSegmentStart As String
    Private msSegmentSep As String
    ''' <summary>
    ''' Starts at 3 from the constructor, so SegmentLength reads the header only while this is 0.
    ''' </summary>
    Private miSegmentLen As Short
    Private msEscapeChar As String
    Private msElementSep As String
    Private msGroupSep As String
    Private msDecimalSep As String
    ''' <summary>
    ''' Occurrence count per group, indexed by the group's number attribute. Sized on the first
    ''' SetGroupRep call from the bounds of aGroupMaxRep.
    ''' </summary>
    Private aGroupRep() As Double
    ''' <summary>
    ''' Limit table filled by setGroupMaxRep: the row is the group number, column 0 holds the reps
    ''' attribute as text, column 1 the name of the group's first child.
    ''' </summary>
    Private aGroupMaxRep(,) As String
    ''' <summary>
    ''' Set to 1 when a search asks for a name different from the cursor's, then raised by
    ''' SegmentRepeatOK for each repeat of that name.
    ''' </summary>
    Private iSegmentRepetition As Short '"Global" counter
    ''' <summary>
    ''' Depth at which the cursor was located during a search minus the depth where the match was
    ''' recorded; rewritten by every search.
    ''' </summary>
    Private iLevelChange As Short
    ''' <summary>
    ''' True after a search whose match sits in a group with a different number than the previous
    ''' cursor's group.
    ''' </summary>
    Private bGroupChange As Boolean
    ''' <summary>
    ''' Kept by callers through SegmentCount; nothing in this class increments it, and
    ''' CheckNoofSegments compares it with the number read from a segment.
    ''' </summary>
    Private lSegmentCount As Integer
    ''' <summary>
    ''' These reference numbers are only stored and returned through their properties.
    ''' </summary>
    Private sFunctionalGroupRefNo As String
    Private sMessageRefNo As String
    Private sInterchangeRefNo As String
    ''' <summary>
    ''' Number of the group SetGroupRep counted most recently; error texts show it and
    ''' GetFirstMandatorySegInGroup uses it as a row index.
    ''' </summary>
    Private iLastUsedGroup As Short
    ''' <summary>
    ''' Raised by one on every LIN search; CheckNoOfLIN compares it with the number in the LIN text
    ''' and the search errors report it.
    ''' </summary>
    Private lLINCounter As Integer
    ''' <summary>
    ''' Raised by each SEQ search and set back to 0 by each LIN search; a LIN whose group was
    ''' already counted while this is 0 is an error.
    ''' </summary>
    Private lSEQCounter As Integer
    ''' <summary>
    ''' Set through BankByCode; for BANSTA it selects between two sets of fixed resume pointers
    ''' after LIN and SEQ.
    ''' </summary>
    Private eSendingBank As Bank

    ''' <summary>
    ''' Resume index into the child list at each of the six levels a search walks, level 1 being the
    ''' root group's children. Each search starts its loops at these values and sets them again when
    ''' it ends.
    ''' </summary>
    Private i2Pointer As Short
    Private i1Pointer As Short
    Private i3Pointer As Short
    Private i5Pointer As Short
    Private i4Pointer As Short
    Private i6Pointer As Short

    ''' <summary>
    ''' Cached by InitStdElements so LIN, SEQ and DOC searches can count their groups and place the
    ''' cursor without scanning for them.
    ''' </summary>
    Private eleLINElementParent As MSXML2.IXMLDOMElement
    Private eleSEQElementParent As MSXML2.IXMLDOMElement
    Private eleDOCElementParent As MSXML2.IXMLDOMElement
    Private eleLINElement As MSXML2.IXMLDOMElement
    Private eleSEQElement As MSXML2.IXMLDOMElement
    Private eleDOCElement As MSXML2.IXMLDOMElement
    ''' <summary>
    ''' First GROUP under GROUPS/UNB/UNG; its children are level 1 of every search, so it must be
    ''' set before the first one.
    ''' </summary>
    Private eleBasicMappingElement As MSXML2.IXMLDOMElement

    ''' <summary>
    ''' Callers maintain this count; the class itself only reads it when checking the message
    ''' trailer digits.
    ''' </summary>
    Public Property SegmentCount() As Integer
        Get
            SegmentCount = lSegmentCount
        End Get
        Set(ByVal Value As Integer)
            lSegmentCount = Value
        End Set
    End Property
    Public Property MessageRefNo() As String
        Get
            MessageRefNo = sMessageRefNo
        End Get
        Set(ByVal Value As String)
            sMessageRefNo = Value
        End Set
    End Property
    Public Property FunctionalGroupRefNo() As String
        Get
            FunctionalGroupRefNo = sFunctionalGroupRefNo
        End Get
        Set(ByVal Value As String)
            sFunctionalGroupRefNo = Value
        End Set
    End Property
    ''' <summary>
    ''' Val turns the enum into its number and Option Strict Off converts it back on assignment; the
    ''' stored bank only matters for BANSTA searches.
    ''' </summary>
    Public WriteOnly Property BankByCode() As Bank
        Set(ByVal Value As Bank)
            eSendingBank = Val(Value)
        End Set
    End Property
    Public Property InterchangeRefNo() As String
        Get
            InterchangeRefNo = sInterchangeRefNo
        End Get
        Set(ByVal Value As String)
            sInterchangeRefNo = Value
        End Set
    End Property
    ''' <summary>
    ''' Read-only view of the cursor; after a search it is the same element the search returned.
    ''' </summary>
    Public ReadOnly Property CurrentElement() As MSXML2.IXMLDOMElement
        Get
            CurrentElement = mrCurrentElement
        End Get
    End Property
    ''' <summary>
    ''' Read from the header on first use and cached. Because an empty cache means not loaded, an
    ''' absent or empty attribute is looked up again on every read; assigning any value, even empty,
    ''' replaces the cache.
    ''' </summary>
    Public Property DecimalSep() As String
        Get
            If msDecimalSep = "" Then
                msDecimalSep = GetAttrib("//*/HEADER/ATTRIBUTES", "decimalsep")
            End If
            DecimalSep = msDecimalSep
        End Get
        Set(ByVal Value As String)
            msDecimalSep = Value
        End Set
    End Property
    ''' <summary>
    ''' Cached the same way as DecimalSep, so it needs the mapping loaded by Init before the first
    ''' read.
    ''' </summary>
    Public Property ElementSep() As String
        Get
            If msElementSep = "" Then
                msElementSep = GetAttrib("//*/HEADER/ATTRIBUTES", "elementsep")
            End If
            ElementSep = msElementSep
        End Get
        Set(ByVal Value As String)
            msElementSep = Value
        End Set
    End Property
    ''' <summary>
    ''' Same lazy caching; an empty escape attribute makes each read query the mapping again.
    ''' </summary>
    Public Property EscapeChar() As String
        Get
            If msEscapeChar = "" Then
                msEscapeChar = GetAttrib("//*/HEADER/ATTRIBUTES", "escape")
            End If
            EscapeChar = msEscapeChar
        End Get
        Set(ByVal Value As String)
            msEscapeChar = Value
        End Set
    End Property
    ''' <summary>
    ''' Only meaningful right after a search, which recomputes it from the cursor depth and the
    ''' match depth.
    ''' </summary>
    Public ReadOnly Property LevelChange() As Short
        Get
            LevelChange = iLevelChange
        End Get
    End Property
    ''' <summary>
    ''' Every search clears this and sets it again from the group numbers; the setter lets callers
    ''' clear it between searches.
    ''' </summary>
    Public Property GroupChange() As Boolean
        Get
            GroupChange = bGroupChange
        End Get
        Set(ByVal Value As Boolean)
            bGroupChange = Value
        End Set
    End Property
    ''' <summary>
    ''' Callers may set this; each LIN search adds one to it.
    ''' </summary>
    Public Property LINCounter() As Integer
        Get
            LINCounter = lLINCounter
        End Get
        Set(ByVal Value As Integer)
            lLINCounter = Value
        End Set
    End Property
    ''' <summary>
    ''' Read-only; only a LIN search sets it back to 0.
    ''' </summary>
    Public ReadOnly Property SEQCounter() As Integer
        Get
            Return lSEQCounter
        End Get
    End Property
    ''' <summary>
    ''' Returns the tag-settings document object; Init's return value tells whether its load
    ''' succeeded.
    ''' </summary>
    Public ReadOnly Property XMLTagSettings() As MSXML2.DOMDocument40
        Get
            XMLTagSettings = mrXMLTagSettings
        End Get
    End Property
    ''' <summary>
    ''' Lazy header lookup cached like DecimalSep.
    ''' </summary>
    Public Property SegmentSep() As String
        Get
            If msSegmentSep = "" Then
                msSegmentSep = GetAttrib("//*/HEADER/ATTRIBUTES", "segmentsep")
            End If
            SegmentSep = msSegmentSep
        End Get
        Set(ByVal Value As String)
            msSegmentSep = Value
        End Set
    End Property
    ''' <summary>
    ''' Exposes the mapping document together with the appended values; it is Nothing after
    ''' KillStdElements.
    ''' </summary>
    Public ReadOnly Property XMLDoc() As MSXML2.DOMDocument40
        Get
            XMLDoc = mrXmlDoc
        End Get
    End Property
    ''' <summary>
    ''' Cached header value; an empty result means it is read again on the next access.
    ''' </summary>
    Public Property GroupSep() As String
        Get
            If msGroupSep = "" Then
                msGroupSep = GetAttrib("//*/HEADER/ATTRIBUTES", "groupsep")
            End If
            GroupSep = msGroupSep
        End Get
        Set(ByVal Value As String)
            msGroupSep = Value
        End Set
    End Property
    ''' <summary>
    ''' Read-only. Since the constructor stores 3, the header is consulted only while the cache is
    ''' 0; Val turns a non-numeric attribute into 0, which would keep it uncached.
    ''' </summary>
    Public ReadOnly Property SegmentLength() As Short
        Get
            If miSegmentLen = 0 Then
                miSegmentLen = Val(GetAttrib("//*/HEADER/ATTRIBUTES", "segmentlen"))
            End If
            SegmentLength = miSegmentLen
        End Get
    End Property
    ''' <summary>
    ''' Taken from the start attribute of HEADER itself, not from HEADER/ATTRIBUTES like the other
    ''' header values.
    ''' </summary>
    Public ReadOnly Property Start() As String
        Get
            If msSegmentStart = "" Then
                msSegmentStart = GetAttrib("//*/HEADER", "start")
            End If
            Start = msSegmentStart
        End Get
    End Property

    ''' <summary>
    ''' Caches the nodes the LIN, SEQ and DOC paths of the searches need, plus the root group every
    ''' search starts from; run it after Init and before the first search. COACSU caches only DOC,
    ''' CONTRL none of them, and any other type needs LIN and SEQ in the mapping because their
    ''' parents are read without a Nothing check. Returns True in every case that does not raise.
    ''' </summary>
    Friend Function InitStdElements(ByRef sMessageType As String) As Boolean
        If sMessageType = "COACSU" Then
            ' //DOC takes the first DOC anywhere in the mapping, in document order; the same holds
            ' for //LIN and //SEQ below.
            eleDOCElement = mrXmlDoc.documentElement.selectSingleNode("//DOC")
            If Not eleDOCElement Is Nothing Then
                eleDOCElementParent = mrXmlDoc.documentElement.selectSingleNode("//DOC").parentNode
            End If
        ElseIf sMessageType = "CONTRL" Then
            ' Do not set
        Else
            eleLINElement = mrXmlDoc.documentElement.selectSingleNode("//LIN")
            eleSEQElement = mrXmlDoc.documentElement.selectSingleNode("//SEQ")
            eleDOCElement = mrXmlDoc.documentElement.selectSingleNode("//DOC")

            eleLINElementParent = mrXmlDoc.documentElement.selectSingleNode("//LIN").parentNode
            eleSEQElementParent = mrXmlDoc.documentElement.selectSingleNode("//SEQ").parentNode
            ' DOC is optional for these types: without it eleDOCElement becomes Nothing and its
            ' parent field keeps its previous value.
            If Not eleDOCElement Is Nothing Then
                eleDOCElementParent = mrXmlDoc.documentElement.selectSingleNode("//DOC").parentNode
            End If
        End If
        ' Set for every message type, including CONTRL.
        eleBasicMappingElement = mrXmlDoc.documentElement.selectSingleNode("//GROUPS/UNB/UNG/GROUP")

        InitStdElements = True

    End Function

    ''' <summary>
    ''' Drops the cached nodes, the import context and the mapping document. Init cannot be used on
    ''' this instance afterwards, because it loads into the existing mrXmlDoc object. Always returns
    ''' True.
    ''' </summary>
    Friend Function KillStdElements() As Boolean
        eleLINElementParent = Nothing
        eleSEQElementParent = Nothing
        eleDOCElementParent = Nothing
        eleLINElement = Nothing
        eleSEQElement = Nothing
        eleDOCElement = Nothing
        eleBasicMappingElement = Nothing

        mrAppAdmImport = Nothing
        mrXmlDoc = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Zeroes all resume pointers so the next search starts each level at its first child, leaving
    ''' the cursor where it is; SetCurrentElement does the same and also moves the cursor.
    ''' </summary>
    Friend Function ResetPointers() As Boolean

        i1Pointer = 0
        i2Pointer = 0
        i3Pointer = 0
        i4Pointer = 0
        i5Pointer = 0
        i6Pointer = 0
        Return True

    End Function

    ''' <summary>
    ''' Upper-cases the path before querying, and XPath in MSXML is case-sensitive, so mapping tags
    ''' must be upper case to match even though Option Compare Text is on. When no node matches,
    ''' reading its attributes raises; when the attribute is missing an empty string comes back,
    ''' which the lazy header properties treat as not yet cached.
    ''' </summary>
    Public Function GetAttrib(ByRef sSelect As String, ByRef sName As String) As String
        Dim nodAttributeNode As MSXML2.IXMLDOMElement
        Dim Attribute As MSXML2.IXMLDOMNode

        nodAttributeNode = mrXmlDoc.selectSingleNode(UCase(sSelect))

        Attribute = nodAttributeNode.attributes.getNamedItem(sName)

        If Attribute Is Nothing Then
            GetAttrib = ""
        Else
            GetAttrib = CStr(Attribute.nodeValue)
        End If

    End Function

    ''' <summary>
    ''' Unlike GetAttrib the path keeps its case and is evaluated against the root element; the
    ''' result is Nothing when nothing matches, and the cursor is left alone.
    ''' </summary>
    Public Function GetElementNode(ByRef sSelect As String) As MSXML2.IXMLDOMElement
        Dim Root As MSXML2.IXMLDOMElement
        Dim NewElement As MSXML2.IXMLDOMElement

        Root = mrXmlDoc.documentElement

        NewElement = Root.selectSingleNode(sSelect)

        GetElementNode = NewElement

    End Function

    ''' <summary>
    ''' Loads a separate XML file and moves its first VALUES element under the mapping root, so
    ''' later queries on mrXmlDoc see mapping and values together. It appends to
    ''' mrXmlDoc.documentElement, so the mapping must already be loaded. Returns True on success;
    ''' every failure reaches the caller as a raised error.
    ''' </summary>
    Private Function LoadXMLValues(ByRef sValues As String) As Boolean

        Dim xmlDocTest As New MSXML2.DOMDocument40
        Dim nodRoot As MSXML2.IXMLDOMElement
        Dim nodNewNode As MSXML2.IXMLDOMElement
        Dim xmlDOMFragment As MSXML2.IXMLDOMDocumentFragment
        Dim sErrorText As String = ""

        ' Raised before the handler below is installed, so this error goes straight to the caller.
        If sValues = "" Then
            Err.Raise(15087, "LoadXMLValues", LRS(15087))
        End If

        ' From here on every error, including the 15088 raised below, jumps to ErrLoadValues and
        ' is raised again with its number, its description and source LoadXMLValues.
        On Error GoTo ErrLoadValues

        ' DOMDocument40.load accepts a path or URL and returns False on failure, leaving the
        ' details in parseError.
        If Not xmlDocTest.load(sValues) Then
            sErrorText = ""
            ' Line, position and URL are only added when a reason is present, each on its own line
            ' after it.
            If Not EmptyString(xmlDocTest.parseError.reason) Then
                sErrorText = xmlDocTest.parseError.reason
                If Not EmptyString(xmlDocTest.parseError.line) Then
                    sErrorText = sErrorText & vbCrLf & "Line: " & xmlDocTest.parseError.line
                End If
                If Not EmptyString(xmlDocTest.parseError.linepos) Then
                    sErrorText = sErrorText & vbCrLf & "Pos: " & xmlDocTest.parseError.linepos
                End If
                If Not EmptyString(xmlDocTest.parseError.url) Then
                    sErrorText = sErrorText & vbCrLf & "URL: " & xmlDocTest.parseError.url
                End If
            End If

            Err.Raise(15088, "LoadXMLValues", LRS(15088) & vbCrLf & sErrorText)

        End If

        nodRoot = xmlDocTest.documentElement
        ' //VALUES takes the first VALUES element anywhere in the values file; only that element
        ' and its subtree are carried across.
        nodNewNode = nodRoot.selectSingleNode("//VALUES")

        ' The node goes into a fragment owned by mrXmlDoc, and appending the fragment to the root
        ' moves the fragment's children there, leaving the fragment empty.
        xmlDOMFragment = mrXmlDoc.createDocumentFragment()
        xmlDOMFragment.appendChild(nodNewNode)

        mrXmlDoc.documentElement.appendChild(xmlDOMFragment)

        LoadXMLValues = True
        Exit Function

' The error is raised again, so the caller sees an exception rather than this False.
ErrLoadValues:
        LoadXMLValues = False
        Err.Raise(Err.Number, "LoadXMLValues", Err.Description)

    End Function
    ''' <summary>
    ''' Moves the cursor to the node the XPath selects under the root and zeroes every resume
    ''' pointer, so the next search scans each level from its first child until it meets the
    ''' cursor's name. The path must match something, because a search reads the cursor's parent
    ''' before anything else.
    ''' </summary>
    Friend Sub SetCurrentElement(ByRef sXpathString As String)

        mrCurrentElement = mrXmlDoc.documentElement.selectSingleNode(sXpathString)

        i1Pointer = 0
        i2Pointer = 0
        i3Pointer = 0
        i4Pointer = 0
        i5Pointer = 0
        i6Pointer = 0

    End Sub

    ''' <summary>
    ''' Loads the mapping, then the values file, then the tag settings; the values are appended into
    ''' the mapping already loaded. Although sValues is optional it has to name a file, because
    ''' LoadXMLValues raises 15087 for an empty string. Returns False when the tag settings file
    ''' cannot be loaded, otherwise True; errors from LoadXMLValues come back as exceptions.
    ''' </summary>
    Friend Function Init(ByRef rAppAdmImport As CAppAdmImport, ByRef sXmlFile As String, ByRef sXMLTagSettingsFile As String, ByRef sFormat As String, Optional ByRef sValues As String = "") As Boolean


        sMappingFile = sXmlFile
        mrAppAdmImport = rAppAdmImport
        ' The load result is not checked; if the mapping does not load, LoadXMLValues fails when
        ' it appends to the missing root and raises.
        mrXmlDoc.load(sXmlFile)

        sEDIFormat = sFormat

        Dim bResult As Boolean = LoadXMLValues(sValues)

        Return mrXMLTagSettings.load(sXMLTagSettingsFile)

    End Function

    ''' <summary>
    ''' A new instance starts with segment length 3 and no sending bank, so BANSTA searches use the
    ''' general pointer values until BankByCode is set.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        miSegmentLen = 3
        eSendingBank = Bank.No_Bank_Specified
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' The number is an XPath position, so 1 picks the first GROUP child of a GROUPS element, not
    ''' necessarily the group whose number attribute is 1. A position with no group raises an error
    ''' naming the position and mapping file; otherwise the result is True only for inuse 1.
    ''' </summary>
    Public Function IsGroupInUse(ByRef lGroup As Integer) As Boolean
        Dim nodGroup As MSXML2.IXMLDOMElement

        nodGroup = mrXmlDoc.documentElement.selectSingleNode("//GROUPS/GROUP[" & lGroup & "]")
        If nodGroup Is Nothing Then
            Err.Raise(-2147206484, , LRS(15020, Str(lGroup), sMappingFile))
        End If

        If nodGroup.getAttribute("inuse") = "1" Then
            IsGroupInUse = True
        Else
            IsGroupInUse = False
        End If

    End Function
    ''' <summary>
    ''' Counts parent steps up to the nearest UNG: an element directly under UNG gives 1, and a
    ''' segment inside the root group under UNG gives 2. A node with no UNG above it climbs past the
    ''' document root and fails. The node is received ByVal, so clearing it at the end leaves the
    ''' caller's reference unchanged.
    ''' </summary>
    Private Function FindLevel(ByVal nodTemp As MSXML2.IXMLDOMElement) As Short

        Dim iLevel As Short
        iLevel = 0
        Do While nodTemp.nodeName <> "UNG"
            nodTemp = nodTemp.parentNode
            iLevel = iLevel + 1
        Loop

        FindLevel = iLevel
        nodTemp = Nothing

    End Function
    ''' <summary>
    ''' Names beginning with GR or TG, in any case under Option Compare Text, are containers;
    ''' everything else is a segment. A segment tag starting with those letters would therefore be
    ''' handled as a container.
    ''' </summary>
    Private Function IsSegment(ByRef nodElement As MSXML2.IXMLDOMElement) As Boolean
        Select Case Left(nodElement.nodeName, 2)
            Case "GR"
                IsSegment = False
            Case "TG"
                IsSegment = False
            Case Else
                IsSegment = True
        End Select

    End Function
    ''' <summary>
    ''' Counts one more occurrence of a GROUP node through SetGroupRep and returns whether it stays
    ''' within its reps. Any other node raises a structure error carrying the file path and the LIN
    ''' and SEQ counters.
    ''' </summary>
    Private Function GroupRepetitionOK(ByRef nodTemp As MSXML2.IXMLDOMElement) As Boolean

        If nodTemp.nodeName <> "GROUP" Then
            Err.Raise(-2147206478, , LRS(15026, nodTemp.nodeName) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter)))
            GroupRepetitionOK = False
            Exit Function
        End If

        GroupRepetitionOK = SetGroupRep(CDbl(nodTemp.getAttribute("number")))

    End Function
    ''' <summary>
    ''' Two modes over the per-group counters. Reset mode zeroes every counter from iGroupNo up to
    ''' the highest group number and returns True. Count mode adds one to the group's counter,
    ''' records the group in iLastUsedGroup and returns whether the counter is within column 0 of
    ''' aGroupMaxRep; with reps 2 the first two counts return True and the third False.
    ''' </summary>
    Friend Function SetGroupRep(ByRef iGroupNo As Double, Optional ByRef bResetValues As Boolean = False) As Boolean

        Dim i As Short

        ' The first call sizes the counters to the same upper bound as the limit table, so
        ' setGroupMaxRep has to have run first.
        If Array_IsEmpty(aGroupRep) Then
            ReDim Preserve aGroupRep(UBound(aGroupMaxRep, 1))
        End If

        If bResetValues Then
            ' Zeroing from iGroupNo upward means a LIN, SEQ or DOC search that resets its group
            ' number plus one clears every higher-numbered group as well. If iGroupNo exceeds the
            ' last index the loop does nothing.
            For i = iGroupNo To UBound(aGroupRep)
                aGroupRep(i) = 0
            Next i
            SetGroupRep = True
        Else
            aGroupRep(iGroupNo) = aGroupRep(iGroupNo) + 1
            'The groupnumber for the last groupchange
            iLastUsedGroup = iGroupNo 'Used for reading group changes afterwards.
            ' Val turns a non-numeric reps value into 0, so such a group fails on its first count.
            ' Example: reps 5 lets counts 1 to 5 pass and the sixth fail.
            If aGroupRep(iGroupNo) <= Val(aGroupMaxRep(iGroupNo, 0)) Then
                SetGroupRep = True
            Else
                'Ut over tillate repetisjoner (max repetisjon)
                SetGroupRep = False
            End If
        End If

    End Function
    ''' <summary>
    ''' Reads a counter directly; only valid after the first SetGroupRep call, which sizes the
    ''' array.
    ''' </summary>
    Public Function GetGroupRep(ByRef lGroupNo As Double) As Double
        GetGroupRep = aGroupRep(lGroupNo)
    End Function
    ''' <summary>
    ''' Builds the limit table from every GROUP element in the mapping, using each group's number
    ''' attribute as the row, so numbers must lie between 0 and the group count minus 1. Returns
    ''' False when filling fails, for example on a number outside that range, and True otherwise. It
    ''' must run before any group is counted.
    ''' </summary>
    Public Function setGroupMaxRep() As Boolean
        Dim gNodeList As MSXML2.IXMLDOMNodeList
        Dim gNode As MSXML2.IXMLDOMElement
        Dim i As Short

        gNodeList = mrXmlDoc.documentElement.selectNodes("//GROUP")

        ' Rows equal the number of GROUP elements, not the highest number attribute; two columns
        ' per row.
        ReDim Preserve aGroupMaxRep(gNodeList.length - 1, 1)

        ' Installed after the ReDim, so only errors inside the fill loop turn into a False result.
        On Error GoTo ErrorReSettingMaxRepetitions

        For i = 0 To gNodeList.length - 1
            gNode = gNodeList.item(i)
            aGroupMaxRep(Val(gNode.getAttribute("number")), 0) = gNode.getAttribute("reps")

            If gNode.hasChildNodes Then
                ' Column 1 takes the first child's name; the searches compare it, through
                ' GetFirstMandatorySegInGroup, with the requested segment to decide whether to
                ' re-enter a repeating group.
                aGroupMaxRep(Val(gNode.getAttribute("number")), 1) = gNode.firstChild.nodeName
            Else
                aGroupMaxRep(Val(gNode.getAttribute("number")), 1) = ""
            End If

        Next i

        Return True

ErrorReSettingMaxRepetitions:

        Return False
    End Function
    ''' <summary>
    ''' Adds one to the shared repetition counter and allows it up to the element's reps. A search
    ''' sets the counter to 1 on a new name and calls this only for repeats, so with reps 3 the
    ''' second and third arrivals pass and the fourth fails at count 4.
    ''' </summary>
    Private Function SegmentRepeatOK(ByRef nodTemp As MSXML2.IXMLDOMElement) As Boolean

        iSegmentRepetition = iSegmentRepetition + 1

        If iSegmentRepetition > Val(nodTemp.getAttribute("reps")) Then
            'Ut over tillate repetisjoner (max repetisjon)
            SegmentRepeatOK = False
        Else
            SegmentRepeatOK = True
        End If

    End Function
    ''' <summary>
    ''' Returns the first-child name stored for the group SetGroupRep counted last, or empty when
    ''' that group has no children.
    ''' </summary>
    Private Function GetFirstMandatorySegInGroup() As String

        GetFirstMandatorySegInGroup = aGroupMaxRep(iLastUsedGroup, 1)

    End Function
    ''' <summary>
    ''' Returns the index of the last child, childNodes.length - 1, or -1 for no children; the
    ''' incoming i is overwritten at once and, being ByVal, the caller's index is not touched.
    ''' Example: four children give 3, so a caller testing index = NumberOfSegments(node, index) is
    ''' asking whether it stands on the last child.
    ''' </summary>
    Private Function NumberOfSegments(ByRef nodTemp As MSXML2.IXMLDOMElement, ByVal i As Short) As Short
        Dim l As Short

        l = nodTemp.childNodes.length - 1
        i = 0

        Do While i <= l
            i = i + 1
        Loop

        NumberOfSegments = i - 1
    End Function
    ''' <summary>
    ''' Reads a run of digits from the LIN text and raises a mismatch error with both values when it
    ''' differs from lLINCounter. Reading starts at position 7 when the fifth character is 2, at 8
    ''' when the eighth is a digit, else at 9, and stops before the last character. Example: for
    ''' LIN+2+37 followed by a terminator, reading starts at 7 and yields 37, which passes when
    ''' lLINCounter is 37. No digits give 0.
    ''' </summary>
    Public Function CheckNoOfLIN(ByRef sSegment As String) As Boolean
        Dim i As Short
        Dim sTemp As String = ""
        Dim nodTempLIN As MSXML2.IXMLDOMElement

        nodTempLIN = mrXmlDoc.documentElement.selectSingleNode("//LIN").parentNode

        If Mid(sSegment, 5, 1) = "2" Then
            For i = 7 To Len(sSegment) - 1
                If IsNumeric(Mid(sSegment, i, 1)) Then
                    sTemp = sTemp & Mid(sSegment, i, 1)
                Else
                    Exit For
                End If
            Next i
        ElseIf IsNumeric(Mid(sSegment, 8, 1)) Then
            For i = 8 To Len(sSegment) - 1
                If IsNumeric(Mid(sSegment, i, 1)) Then
                    sTemp = sTemp & Mid(sSegment, i, 1)
                Else
                    Exit For
                End If
            Next i

        Else
            For i = 9 To Len(sSegment) - 1
                If IsNumeric(Mid(sSegment, i, 1)) Then
                    sTemp = sTemp & Mid(sSegment, i, 1)
                Else
                    Exit For
                End If
            Next i
        End If

        If lLINCounter <> Val(sTemp) Then
            Err.Raise(-2147206488, , LRS(15016, mrAppAdmImport.EDIFilePath, sTemp.Trim, lLINCounter.ToString))
            CheckNoOfLIN = False

        Else
            CheckNoOfLIN = True
        End If

        nodTempLIN = Nothing

    End Function

    ''' <summary>
    ''' Reads the digits that start at position 5, stopping at the first non-digit or at the last
    ''' character, which is never read, and compares their value with lSegmentCount. Example:
    ''' UNT+42+ followed by a reference yields 42. On mismatch it raises with the read and the
    ''' computed values and the file path.
    ''' </summary>
    Public Function CheckNoofSegments(ByRef sSegment As String) As Boolean
        Dim i As Short
        Dim sTemp As String

        i = 5
        sTemp = ""
        Do While i <> Len(sSegment)
            If IsNumeric(Mid(sSegment, i, 1)) Then
                sTemp = sTemp & Mid(sSegment, i, 1)
                i = i + 1
            Else
                Exit Do
            End If
        Loop

        If Val(sTemp) <> lSegmentCount Then

            'UNH - 02 - Antall segmenter i meldingen stemmer ikke med verdien i UNT segmentet (verdi i UNT: %1, beregnet verdi: %2)
            Err.Raise(-2147206460, , LRS(15044, sTemp, Str(lSegmentCount)) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath))
            CheckNoofSegments = False
        Else
            CheckNoofSegments = True
        End If

    End Function


    ''' <summary>
    ''' True only for an element marked mandatory 0 and inuse 1. The searches set their conditional
    ''' flag from it when they enter a group, which lets a later mandatory segment be passed without
    ''' the missing-mandatory error.
    ''' </summary>
    Public Function Conditional(ByRef nodElement As MSXML2.IXMLDOMElement) As Boolean

        If nodElement.getAttribute("mandatory") = "0" Then 'Conditional
            If nodElement.getAttribute("inuse") = "1" Then
                Conditional = True
            Else
                Conditional = False
            End If
        Else
            Conditional = False
        End If

    End Function
    ''' <summary>
    ''' Finds where sSegmentName falls in the mapping by scanning forward from the cursor through up
    ''' to six nested levels under the root group, enforcing mandatory segments and segment and
    ''' group repetition limits on the way. It moves the cursor to the match, updates the resume
    ''' pointers, LevelChange and GroupChange, and returns the cursor. Messages are made by
    ''' replacing %1 and %2 in LRS texts. After DOC only CREMUL and PAYMUL get fixed pointers.
    ''' </summary>
    Public Function FindNextSegment_REMOVE(ByRef sSegmentName As String) As MSXML2.IXMLDOMElement

        ' Short indices; for a level whose loop ran to its end the index holds the child count,
        ' and the else branch at the end stores these as resume pointers.
        Dim i1 As Short
        Dim i2 As Short
        Dim i3 As Short
        Dim i4 As Short
        Dim i5 As Short
        Dim i6 As Short
        Dim j As Short
        Dim bFound As Boolean
        Dim bFound1 As Boolean
        Dim bFound2 As Boolean
        Dim bFound3 As Boolean
        Dim bFound4 As Boolean
        Dim bFound5 As Boolean
        Dim bFound6 As Boolean
        ' Set once the target is matched; every enclosing loop then exits through its own found
        ' check.
        Dim bSegmentFound As Boolean
        Dim bSameSegment As Boolean
        Dim bConditional As Boolean
        Dim bMandatoryChecked As Boolean
        ' A set bIncPointerN means the current child at that level is to be descended into; seen
        ' again at the top of the next sibling, it zeroes the deeper resume pointer.
        Dim bIncPointer2 As Boolean
        Dim bIncPointer3 As Boolean
        Dim bIncPointer4 As Boolean
        Dim bIncPointer5 As Boolean
        Dim bIncPointer6 As Boolean
        Dim bIncPointer7 As Boolean
        Dim bSpecialLINHandling As Boolean
        Dim bResult As Boolean
        Dim iLevelFound As Short
        Dim iCurrentLevel As Short
        Dim iCurrentGroup As Short
        Dim iSegmentGroup As Short
        Dim sSaveSegmentName As String
        Dim nodGroup2 As MSXML2.IXMLDOMElement
        Dim nodGroup3 As MSXML2.IXMLDOMElement
        Dim nodGroup4 As MSXML2.IXMLDOMElement
        Dim nodGroup5 As MSXML2.IXMLDOMElement
        Dim nodGroup6 As MSXML2.IXMLDOMElement
        Dim nodSegment As MSXML2.IXMLDOMElement
        Dim nodSubSegment As MSXML2.IXMLDOMElement
        Dim nodSegmentLast As MSXML2.IXMLDOMElement
        Dim sFoundSegmentName As String

        iCurrentLevel = 0
        iLevelFound = 0
        ' Cleared at the start so the flag reflects only this search.
        bGroupChange = False

        iCurrentGroup = 0
        iSegmentGroup = 0

        sSaveSegmentName = sSegmentName
        bSpecialLINHandling = False

        ' LIN: a second LIN in the same group without any SEQ since the previous LIN is an error.
        ' Then higher-numbered groups are reset, the LIN group is counted against its reps, and
        ' the LIN counter moves on while SEQ numbering restarts.
        If sSegmentName = "LIN" Then
            nodGroup2 = eleLINElementParent

            If GetGroupRep(Val(nodGroup2.getAttribute("number"))) > 0 Then
                If lSEQCounter = 0 Then
                    Err.Raise(-2147206412, "FindNextSegment", LRS(15092) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath))
                End If
            End If

            ' Resetting from the group number plus one clears every nested counter for the new
            ' LIN; the count that follows raises when the LIN group exceeds its reps.
            bResult = SetGroupRep(Val(nodGroup2.getAttribute("number")) + 1, True)
            If Not SetGroupRep(Val(nodGroup2.getAttribute("number")), False) Then
                Err.Raise(-2147206483, , Replace(Replace(LRS(15021), "%1", nodGroup2.getAttribute("number")), "%2", mrAppAdmImport.EDIFilePath))
            End If

            ' Preset so the level fallbacks inside the loops leave it alone.
            iLevelFound = FindLevel(nodGroup2)

            nodGroup2 = Nothing
            bSpecialLINHandling = True
            lLINCounter = lLINCounter + 1
            lSEQCounter = 0
        ElseIf sSegmentName = "SEQ" Then
            ' SEQ resets the groups after its own, counts its group and adds one to the SEQ
            ' counter; the count result is kept in bResult.
            nodGroup2 = eleSEQElementParent
            If Not SetGroupRep(Val(nodGroup2.getAttribute("number")) + 1, True) Then
                Err.Raise(-2147206483, , Replace(LRS(15021), "%1", nodGroup2.getAttribute("number")) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)))
            End If
            bResult = SetGroupRep(Val(nodGroup2.getAttribute("number")), False)

            iLevelFound = FindLevel(nodGroup2)

            nodGroup2 = Nothing
            bSpecialLINHandling = True
            lSEQCounter = lSEQCounter + 1
        ElseIf sSegmentName = "DOC" Then
            ' DOC does the same reset and count for its group and leaves both counters alone.
            nodGroup2 = eleDOCElementParent
            If Not SetGroupRep(Val(nodGroup2.getAttribute("number")) + 1, True) Then
                Err.Raise(-2147206483, , Replace(LRS(15021), "%1", nodGroup2.getAttribute("number")) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)) & vbCrLf & Replace(LRS(15032), "%1", Str(lSEQCounter)))
            End If
            bResult = SetGroupRep(Val(nodGroup2.getAttribute("number")), False)
            iLevelFound = FindLevel(nodGroup2)
            nodGroup2 = Nothing
            bSpecialLINHandling = True
        ElseIf sSegmentName = "CNT" Then
            ' CNT moves the cursor straight to the CNT node and records its depth; the scan then
            ' treats the request as a repeat of the cursor's name.
            mrCurrentElement = mrXmlDoc.documentElement.selectSingleNode("//CNT")
            iLevelFound = FindLevel(mrCurrentElement)
        End If

        ' The cursor's group number before the search, compared at the end to decide GroupChange.
        nodGroup2 = mrCurrentElement.parentNode
        iCurrentGroup = nodGroup2.getAttribute("number")
        ' nodGroup2 now names the root group, whose children form level 1.
        nodGroup2 = eleBasicMappingElement


        ' Same name as the cursor means a repeat, subject to SegmentRepeatOK; otherwise the shared
        ' repeat counter restarts at 1.
        If sSegmentName = mrCurrentElement.nodeName Then
            bSameSegment = True 'The segment is found, but is the first in the group, so special rules apply. LIN special rules..
        Else
            iSegmentRepetition = 1
        End If

        ' Level 1 starts at its saved pointer; levels 2 to 6 below follow the same two-phase
        ' pattern with their own pointers.
        For i1 = i1Pointer To nodGroup2.childNodes.length - 1
            nodGroup3 = nodGroup2.childNodes.item(i1)

            ' The previous sibling was descended into, so any further descent from this level
            ' starts at the first child instead of the saved pointer.
            If bIncPointer2 Then
                bIncPointer2 = False
                i2Pointer = 0
            End If

            ' Phase two: the cursor has been passed, so each in-use child is either the target, a
            ' skipped segment, or a group to count and enter; children not in use are ignored.
            If bFound Then
                If nodGroup3.getAttribute("inuse") = "1" Then
                    If IsSegment(nodGroup3) Then
                        bIncPointer2 = False

                        If nodGroup3.nodeName = sSegmentName Then
                            'Test if segment belongs to this group???? Should not be necessary since FindCurrent found this code..

                            mrCurrentElement = nodGroup3

                            If bSameSegment Then
                                ' Over the segment's reps: a mandatory sibling after the first
                                ' child makes it a segment repeat error; without one the repeat is
                                ' treated as a fresh occurrence of the parent group and counted
                                ' against that group's reps.
                                If Not SegmentRepeatOK(nodGroup3) Then
                                    ' j starts at 1, so the group's first child is never taken as
                                    ' the mandatory sibling.
                                    For j = 1 To nodGroup3.parentNode.childNodes.length - 1
                                        nodSegmentLast = nodGroup2.childNodes.item(j)

                                        If Mandatory(nodSegmentLast) Then
                                            Err.Raise(-2147206482, , Replace(LRS(15022), "%1", sSegmentName) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)) & vbCrLf & Replace(LRS(15032), "%1", Str(lSEQCounter)))
                                            bMandatoryChecked = True 'To indicate that HE has checked for mandatory, so that is should be raised as a segmenterror, not a grouperror
                                            Exit For
                                        End If
                                    Next
                                    If Not bMandatoryChecked Then
                                        If Not GroupRepetitionOK(nodGroup3.parentNode) Then
                                            'Throw an error
                                            Err.Raise(-2147206483, , Replace(LRS(15021), "%1", Str(iLastUsedGroup)) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)) & vbCrLf & Replace(LRS(15032), "%1", Str(lSEQCounter)))
                                            bMandatoryChecked = True 'To indicate that HE has checked for mandatory, so that is should be raised as a segmenterror, not a grouperror
                                        End If
                                    End If
                                End If
                            End If

                            ' Stops every loop; the cursor already points at the match.
                            bSegmentFound = True
                            bIncPointer2 = False
                        Else 'Id not nodnextsegment => it is conditional or mandatory
                            'The segment is found, but should be mandatory ! So break off..
                            If Mandatory(nodGroup3) And Not bConditional Then
                                ' A mandatory in-use segment before the target, outside any
                                ' conditional group, is reported as missing with both names.
                                Err.Raise(-2147206481, , Replace(Replace(LRS(15023), "%1", nodGroup3.nodeName), "%2", sSegmentName) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)) & vbCrLf & Replace(LRS(15032), "%1", Str(lSEQCounter)))
                                bIncPointer2 = False
                            Else
                                bSameSegment = False 'Do not start search for LIN again if no Mandatory
                                bIncPointer2 = False 'Added 19.04.2012 - otherwise it will not check for UNS
                            End If
                        End If
                    Else ' DO NOT INC WHEN DEALING WITH "TAGGROUPS"

                        ' Entering a conditional group lets later mandatory segments in this
                        ' search be passed.
                        If Conditional(nodGroup3) Then
                            bConditional = True
                        End If

                        ' Groups are counted as the scan passes into them, whether or not the
                        ' target lies inside, so one scan can raise a group repeat error.
                        If Not GroupRepetitionOK(nodGroup3) Then
                            Err.Raise(-2147206483, , Replace(LRS(15021), "%1", Str(iLastUsedGroup)) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)) & vbCrLf & Replace(LRS(15032), "%1", Str(lSEQCounter))) 'Throw an error
                            bIncPointer2 = False
                        Else
                            bIncPointer2 = True
                        End If
                    End If
                End If
            Else
                ' Phase one: find the cursor by name among the children; the first child with that
                ' name is taken.
                If nodGroup3.nodeName = mrCurrentElement.nodeName Then 'New 18.04.2012 to avoid group error on LIN => UNS - (G+ => S-)
                    bFound = True

                    bIncPointer2 = False

                    iCurrentLevel = 1
                    ' For LIN, SEQ and DOC the scan only needs to locate the cursor; target and
                    ' pointers are fixed after the loops.
                    If bSpecialLINHandling Then
                        bSegmentFound = True
                        Exit For
                    End If
                    ' Stepping the index back lets Next return to this child, now in phase two, so
                    ' a repeat of the cursor's segment can match itself.
                    If bSameSegment Then
                        'The segment is found, but is the first in the group, so special rules apply.
                        i1 = i1 - 1
                    End If
                Else
                    ' Not the cursor: look inside this child.
                    bIncPointer2 = True
                End If
            End If

            If bIncPointer2 Then

                ' Level 2: children of the level-1 child, starting at i2Pointer only on the first
                ' descent.
                For i2 = i2Pointer To nodGroup3.childNodes.length - 1
                    nodGroup4 = nodGroup3.childNodes.item(i2) 'Gruppe

                    If bIncPointer3 Then
                        bIncPointer3 = False
                        i3Pointer = 0
                    End If

                    If bFound Then
                        If nodGroup4.getAttribute("inuse") = "1" Then
                            If IsSegment(nodGroup4) Then
                                bIncPointer3 = False
                                If nodGroup4.nodeName = sSegmentName Then
                                    mrCurrentElement = nodGroup4
                                    If bSameSegment Then

                                        If Not SegmentRepeatOK(nodGroup4) Then
                                            For j = 1 To nodGroup4.parentNode.childNodes.length - 1
                                                nodSegmentLast = nodGroup3.childNodes.item(j)

                                                If Mandatory(nodSegmentLast) Then
                                                    Err.Raise(-2147206482, , Replace(LRS(15022), "%1", sSegmentName) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)) & vbCrLf & Replace(LRS(15032), "%1", Str(lSEQCounter)))
                                                    bMandatoryChecked = True 'To indicate that HE has checked for mandatory, so that is should be raised as a segmenterror, not a grouperror
                                                    Exit For
                                                End If
                                            Next
                                            If Not bMandatoryChecked Then
                                                If Not GroupRepetitionOK(nodGroup4.parentNode) Then
                                                    'Throw an error
                                                    Err.Raise(-2147206483, , Replace(LRS(15021), "%1", Str(iLastUsedGroup)) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)) & vbCrLf & Replace(LRS(15032), "%1", Str(lSEQCounter)))
                                                    bMandatoryChecked = True 'To indicate that HE has checked for mandatory, so that is should be raised as a segmenterror, not a grouperror
                                                End If
                                            End If
                                        End If
                                    End If
                                    bSegmentFound = True
                                    bIncPointer3 = False
                                Else 'Id not nodnextsegment => it is conditional or mandatory
                                    'The segment is found, but should be mandatory ! So break off..
                                    If Mandatory(nodGroup4) And Not bConditional Then
                                        Err.Raise(-2147206481, , Replace(Replace(LRS(15023), "%1", nodGroup4.nodeName), "%2", sSegmentName) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)) & vbCrLf & Replace(LRS(15032), "%1", Str(lSEQCounter)))
                                        bIncPointer3 = False
                                    Else
                                        bConditional = False
                                        ' When the skipped optional segment is this group's last
                                        ' child, the level ends here, with the index left on that
                                        ' child and the per-child checks further down skipped.
                                        If i2 = NumberOfSegments(nodGroup3, i2) Then Exit For
                                    End If
                                End If
                            Else ' DO NOT INC WHEN DEALING WITH "TAGGROUPS"
                                If Conditional(nodGroup4) Then
                                    bConditional = True
                                End If
                                If Not GroupRepetitionOK(nodGroup4) Then
                                    Err.Raise(-2147206483, , Replace(LRS(15021), "%1", Str(iLastUsedGroup)) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)) & vbCrLf & Replace(LRS(15032), "%1", Str(lSEQCounter)))
                                    bIncPointer3 = False
                                Else
                                    bIncPointer3 = True
                                End If
                            End If
                        End If
                    Else
                        ' Phase one at level 2; the depth where the cursor turns up is recorded
                        ' for LevelChange.
                        If nodGroup4.nodeName = mrCurrentElement.nodeName Then
                            bFound = True
                            bIncPointer3 = False
                            iCurrentLevel = 2
                            If bSpecialLINHandling Then
                                bSegmentFound = True
                                Exit For
                            End If

                            If bSameSegment Then
                                'The segment is found, but is the first in the group, so special rules apply. LIN special rules..
                                i2 = i2 - 1
                            End If
                        Else
                            bIncPointer3 = True
                        End If
                    End If

                    If bIncPointer3 Then

                        ' Level 3 resumes at i3Pointer only on its first descent in this search.
                        For i3 = i3Pointer To nodGroup4.childNodes.length - 1
                            nodGroup5 = nodGroup4.childNodes.item(i3) 'Gruppe

                            If bIncPointer4 Then
                                bIncPointer4 = False
                                i4Pointer = 0
                            End If

                            If bFound Then
                                If nodGroup5.getAttribute("inuse") = "1" Then
                                    If IsSegment(nodGroup5) Then
                                        bIncPointer4 = False
                                        If nodGroup5.nodeName = sSegmentName Then
                                            mrCurrentElement = nodGroup5
                                            If bSameSegment Then
                                                If Not SegmentRepeatOK(nodGroup5) Then
                                                    For j = 1 To nodGroup5.parentNode.childNodes.length - 1
                                                        nodSegmentLast = nodGroup4.childNodes.item(j)

                                                        If Mandatory(nodSegmentLast) Then
                                                            Err.Raise(-2147206482, , Replace(LRS(15022), "%1", sSegmentName) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)) & vbCrLf & Replace(LRS(15032), "%1", Str(lSEQCounter)))
                                                            bMandatoryChecked = True 'To indicate that HE has checked for mandatory, so that is should be raised as a segmenterror, not a grouperror
                                                            Exit For
                                                        End If
                                                    Next
                                                    If Not bMandatoryChecked Then
                                                        If Not GroupRepetitionOK(nodGroup5.parentNode) Then
                                                            'Throw an error
                                                            Err.Raise(-2147206483, , Replace(LRS(15021), "%1", Str(iLastUsedGroup)) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)) & vbCrLf & Replace(LRS(15032), "%1", Str(lSEQCounter)))
                                                            bMandatoryChecked = True 'To indicate that HE has checked for mandatory, so that is should be raised as a segmenterror, not a grouperror
                                                        End If
                                                    End If
                                                End If
                                            End If
                                            bSegmentFound = True
                                            bIncPointer4 = False
                                        Else 'Id not nodnextsegment => it is conditional or mandatory
                                            'The segment is found, but should be mandatory ! So break off..
                                            If Mandatory(nodGroup5) And Not bConditional Then
                                                Err.Raise(-2147206481, , Replace(Replace(LRS(15023), "%1", nodGroup5.nodeName), "%2", sSegmentName) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)) & vbCrLf & Replace(LRS(15032), "%1", Str(lSEQCounter)))
                                                bIncPointer4 = False
                                            Else
                                                bConditional = False

                                                If i3 = NumberOfSegments(nodGroup4, i3) Then Exit For
                                            End If
                                        End If
                                    Else ' DO NOT INC WHEN DEALING WITH "TAGGROUPS"
                                        If Conditional(nodGroup5) Then
                                            bConditional = True
                                        End If
                                        If Not GroupRepetitionOK(nodGroup5) Then
                                            Err.Raise(-2147206483, , Replace(LRS(15021), "%1", Str(iLastUsedGroup)) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)) & vbCrLf & Replace(LRS(15032), "%1", Str(lSEQCounter)))
                                            bIncPointer4 = False
                                        Else
                                            bIncPointer4 = True
                                        End If
                                    End If
                                End If
                            Else
                                If nodGroup5.nodeName = mrCurrentElement.nodeName Then
                                    bFound = True
                                    bIncPointer4 = False
                                    iCurrentLevel = 3
                                    If bSpecialLINHandling Then
                                        bSegmentFound = True
                                        Exit For
                                    End If

                                    If bSameSegment Then
                                        'The segment is found, but is the first in the group, so special rules apply. LIN special rules..
                                        i3 = i3 - 1
                                    End If
                                Else
                                    bIncPointer4 = True
                                End If
                            End If

                            If bIncPointer4 Then

                                ' Level 4 walks the children of a level-3 group with the same two
                                ' phases.
                                For i4 = i4Pointer To nodGroup5.childNodes.length - 1
                                    nodGroup6 = nodGroup5.childNodes.item(i4) 'Gruppe

                                    If bIncPointer5 Then
                                        bIncPointer5 = False
                                        i5Pointer = 0
                                    End If

                                    If bFound Then
                                        If nodGroup6.getAttribute("inuse") = "1" Then
                                            If IsSegment(nodGroup6) Then
                                                bIncPointer5 = False
                                                If nodGroup6.nodeName = sSegmentName Then
                                                    mrCurrentElement = nodGroup6
                                                    If bSameSegment Then
                                                        If Not SegmentRepeatOK(nodGroup6) Then
                                                            For j = 1 To nodGroup6.parentNode.childNodes.length - 1
                                                                nodSegmentLast = nodGroup5.childNodes.item(j)

                                                                If Mandatory(nodSegmentLast) Then
                                                                    Err.Raise(-2147206482, , Replace(LRS(15022), "%1", sSegmentName) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)) & vbCrLf & Replace(LRS(15032), "%1", Str(lSEQCounter)))
                                                                    bMandatoryChecked = True 'To indicate that HE has checked for mandatory, so that is should be raised as a segmenterror, not a grouperror
                                                                    Exit For
                                                                End If
                                                            Next
                                                            If Not bMandatoryChecked Then
                                                                If Not GroupRepetitionOK(nodGroup6.parentNode) Then
                                                                    'Throw an error
                                                                    Err.Raise(-2147206483, , Replace(LRS(15021), "%1", Str(iLastUsedGroup)) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)) & vbCrLf & Replace(LRS(15032), "%1", Str(lSEQCounter)))
                                                                    bMandatoryChecked = True 'To indicate that HE has checked for mandatory, so that is should be raised as a segmenterror, not a grouperror
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                    bSegmentFound = True
                                                    bIncPointer5 = False
                                                Else 'Id not nodnextsegment => it is conditional or mandatory
                                                    'The segment is found, but should be mandatory ! So break off..
                                                    If Mandatory(nodGroup6) And Not bConditional Then
                                                        Err.Raise(-2147206481, , Replace(Replace(LRS(15023), "%1", nodGroup6.nodeName), "%2", sSegmentName) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)) & vbCrLf & Replace(LRS(15032), "%1", Str(lSEQCounter)))
                                                        bIncPointer5 = False
                                                    Else
                                                        bConditional = False
                                                        If i4 = NumberOfSegments(nodGroup5, i4) Then Exit For
                                                    End If
                                                End If
                                            Else ' DO NOT INC WHEN DEALING WITH "TAGGROUPS"
                                                If Conditional(nodGroup6) Then
                                                    bConditional = True
                                                End If
                                                If Not GroupRepetitionOK(nodGroup6) Then
                                                    Err.Raise(-2147206483, , Replace(LRS(15021), "%1", Str(iLastUsedGroup)) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)) & vbCrLf & Replace(LRS(15032), "%1", Str(lSEQCounter)))
                                                    bIncPointer5 = False
                                                Else
                                                    bIncPointer5 = True
                                                End If
                                            End If
                                        End If
                                    Else
                                        If nodGroup6.nodeName = mrCurrentElement.nodeName Then
                                            bFound = True
                                            bIncPointer5 = False
                                            iCurrentLevel = 4
                                            If bSpecialLINHandling Then
                                                bSegmentFound = True
                                                Exit For
                                            End If

                                            If bSameSegment Then
                                                'The segment is found, but is the first in the group, so special rules apply. LIN special rules..
                                                i4 = i4 - 1
                                            End If
                                        Else
                                            bIncPointer5 = True
                                        End If
                                    End If

                                    If bIncPointer5 Then
                                        ' Level 5: children of a level-4 group, the last level
                                        ' that may still descend.
                                        For i5 = i5Pointer To nodGroup6.childNodes.length - 1
                                            nodSegment = nodGroup6.childNodes.item(i5) 'Segmenter

                                            If bIncPointer6 Then
                                                bIncPointer6 = False
                                                i6Pointer = 0
                                            End If

                                            If bFound Then
                                                If nodSegment.getAttribute("inuse") = "1" Then
                                                    If IsSegment(nodSegment) Then
                                                        bIncPointer6 = False
                                                        If nodSegment.nodeName = sSegmentName Then
                                                            mrCurrentElement = nodSegment
                                                            If bSameSegment Then
                                                                If Not SegmentRepeatOK(nodSegment) Then
                                                                    For j = 1 To nodSegment.parentNode.childNodes.length - 1
                                                                        nodSegmentLast = nodGroup6.childNodes.item(j)

                                                                        If Mandatory(nodSegmentLast) Then
                                                                            Err.Raise(-2147206482, , Replace(LRS(15022), "%1", sSegmentName) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)) & vbCrLf & Replace(LRS(15032), "%1", Str(lSEQCounter)))
                                                                            bMandatoryChecked = True 'To indicate that HE has checked for mandatory, so that is should be raised as a segmenterror, not a grouperror
                                                                            Exit For
                                                                        End If
                                                                    Next
                                                                    If Not bMandatoryChecked Then
                                                                        If Not GroupRepetitionOK(nodSegment.parentNode) Then
                                                                            'Throw an error
                                                                            Err.Raise(-2147206483, , Replace(LRS(15021), "%1", Str(iLastUsedGroup)) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)) & vbCrLf & Replace(LRS(15032), "%1", Str(lSEQCounter)))
                                                                            bMandatoryChecked = True 'To indicate that HE has checked for mandatory, so that is should be raised as a segmenterror, not a grouperror
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                            bSegmentFound = True
                                                            bIncPointer6 = False
                                                        Else 'Id not nodnextsegment => it is conditional or mandatory
                                                            'The segment is found, but should be mandatory ! So break off..
                                                            If Mandatory(nodSegment) And Not bConditional Then
                                                                Err.Raise(-2147206481, , Replace(Replace(LRS(15023), "%1", nodSegment.nodeName), "%2", sSegmentName) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)) & vbCrLf & Replace(LRS(15032), "%1", Str(lSEQCounter)))
                                                                bIncPointer6 = False
                                                            Else
                                                                bConditional = False

                                                                If i5 = NumberOfSegments(nodGroup6, i5) Then Exit For
                                                            End If
                                                        End If
                                                    Else ' DO NOT INC WHEN DEALING WITH "TAGGROUPS"
                                                        If Conditional(nodSegment) Then
                                                            bConditional = True
                                                        End If
                                                        If Not GroupRepetitionOK(nodSegment) Then
                                                            Err.Raise(-2147206483, , Replace(LRS(15021), "%1", Str(iLastUsedGroup)) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)) & vbCrLf & Replace(LRS(15032), "%1", Str(lSEQCounter)))
                                                            bIncPointer6 = False
                                                        Else
                                                            bIncPointer6 = True
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                If nodSegment.nodeName = mrCurrentElement.nodeName Then
                                                    bFound = True
                                                    bIncPointer6 = False
                                                    iCurrentLevel = 5
                                                    If bSpecialLINHandling Then
                                                        bSegmentFound = True
                                                        Exit For
                                                    End If

                                                    If bSameSegment Then
                                                        'The segment is found, but is the first in the group, so special rules apply. LIN special rules..
                                                        i5 = i5 - 1
                                                    End If
                                                Else
                                                    bIncPointer6 = True
                                                End If
                                            End If

                                            If bIncPointer6 Then
                                                ' Level 6, the deepest: nothing below it is scanned,
                                                ' so it has no pointer reset.
                                                For i6 = i6Pointer To nodSegment.childNodes.length - 1
                                                    nodSubSegment = nodSegment.childNodes.item(i6)

                                                    If bIncPointer7 Then
                                                        bIncPointer7 = False
                                                    End If

                                                    If bFound Then
                                                        If nodSubSegment.getAttribute("inuse") = "1" Then
                                                            If IsSegment(nodSubSegment) Then
                                                                bIncPointer7 = False
                                                                If nodSubSegment.nodeName = sSegmentName Then
                                                                    mrCurrentElement = nodSubSegment
                                                                    If bSameSegment Then
                                                                        If Not SegmentRepeatOK(nodSubSegment) Then
                                                                            For j = 1 To nodSubSegment.parentNode.childNodes.length - 1
                                                                                nodSegmentLast = nodSegment.childNodes.item(j)

                                                                                If Mandatory(nodSegmentLast) Then
                                                                                    Err.Raise(-2147206482, , Replace(LRS(15022), "%1", sSegmentName) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)) & vbCrLf & Replace(LRS(15032), "%1", Str(lSEQCounter)))
                                                                                    bMandatoryChecked = True 'To indicate that HE has checked for mandatory, so that is should be raised as a segmenterror, not a grouperror
                                                                                    Exit For
                                                                                End If
                                                                            Next
                                                                            If Not bMandatoryChecked Then
                                                                                If Not GroupRepetitionOK(nodSubSegment.parentNode) Then
                                                                                    'Throw an error
                                                                                    Err.Raise(-2147206483, , Replace(LRS(15021), "%1", Str(iLastUsedGroup)) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)) & vbCrLf & Replace(LRS(15032), "%1", Str(lSEQCounter)))
                                                                                    bMandatoryChecked = True 'To indicate that HE has checked for mandatory, so that is should be raised as a segmenterror, not a grouperror
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                    bSegmentFound = True
                                                                    bIncPointer7 = False
                                                                Else 'Id not nodnextsegment => it is conditional or mandatory
                                                                    'The segment is found, but should be mandatory ! So break off..
                                                                    If Mandatory(nodSubSegment) And Not bConditional Then
                                                                        Err.Raise(-2147206481, , Replace(Replace(LRS(15023), "%1", nodSubSegment.nodeName), "%2", sSegmentName) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)) & vbCrLf & Replace(LRS(15032), "%1", Str(lSEQCounter)))
                                                                        bIncPointer7 = False
                                                                    Else
                                                                        bConditional = False

                                                                        If i6 = NumberOfSegments(nodSegment, i6) Then Exit For
                                                                    End If
                                                                End If
                                                            Else ' DO NOT INC WHEN DEALING WITH "TAGGROUPS"
                                                                If Conditional(nodSubSegment) Then
                                                                    bConditional = True
                                                                End If
                                                                If Not GroupRepetitionOK(nodSubSegment) Then
                                                                    Err.Raise(-2147206483, , Replace(LRS(15021), "%1", Str(iLastUsedGroup)) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)) & vbCrLf & Replace(LRS(15032), "%1", Str(lSEQCounter)))
                                                                    bIncPointer7 = False
                                                                Else
                                                                    bIncPointer7 = True
                                                                End If
                                                            End If
                                                        End If
                                                    Else
                                                        If nodSubSegment.nodeName = mrCurrentElement.nodeName Then
                                                            bFound = True
                                                            bIncPointer7 = False
                                                            iCurrentLevel = 6
                                                            If bSpecialLINHandling Then
                                                                bSegmentFound = True
                                                                Exit For
                                                            End If

                                                            If bSameSegment Then
                                                                i6 = i6 - 1
                                                            End If
                                                        Else
                                                            bIncPointer7 = True
                                                        End If
                                                    End If

                                                    ' Anything at level 6 that would need descending, or
                                                    ' any miss while still seeking the cursor, raises
                                                    ' the nesting error.
                                                    If bIncPointer7 Then
                                                        Err.Raise(-2147206480, , Replace(LRS(15024), "%1", Str(iLastUsedGroup)) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)) & vbCrLf & Replace(LRS(15032), "%1", Str(lSEQCounter)))
                                                    End If

                                                    ' Match at level 6: record the depth unless a LIN,
                                                    ' SEQ, DOC or CNT path already did, and leave the
                                                    ' loop.
                                                    If bSegmentFound Then
                                                        If iLevelFound = 0 Then iLevelFound = 6 'Hvis ikke gruppen allerede er funnet og sjekket reps på
                                                        Exit For
                                                    Else
                                                        bFound5 = True
                                                        ' Having passed this element's last child while the
                                                        ' target opens the group counted last, step i5 back
                                                        ' so the element is entered again for another
                                                        ' repetition.
                                                        If i6 = nodSegment.childNodes.length - 1 And sSegmentName = GetFirstMandatorySegInGroup() Then
                                                            i5 = i5 - 1
                                                        End If
                                                    End If
                                                Next
                                            End If

                                            ' Each level reports its own depth only when nothing
                                            ' deeper or earlier set iLevelFound.
                                            If bSegmentFound Then
                                                If iLevelFound = 0 Then iLevelFound = 5 'Hvis ikke gruppen allerede er funnet og sjekket reps på
                                                Exit For
                                            Else
                                                bFound5 = True
                                                'Start searching on next level
                                                If i5 = -1 Then
                                                    If bFound6 And nodGroup6.childNodes.item(0).nodeName <> "GROUP" Then
                                                        bFound6 = False
                                                    End If
                                                Else
                                                    If bFound6 And nodSegment.nodeName <> "GROUP" Then 'Hit correct group
                                                        'Hopping down back up to parent or parent is start of group
                                                        i5 = i5 - 1
                                                        bFound6 = False
                                                    End If
                                                    ' Reaching the last child of the level-4 element
                                                    ' while the target opens the last counted group
                                                    ' steps i4 back, so Next re-enters that element.
                                                    If i5 = nodGroup6.childNodes.length - 1 And sSegmentName = GetFirstMandatorySegInGroup() Then
                                                        i4 = i4 - 1
                                                    End If
                                                End If
                                            End If
                                        Next
                                    Else
                                        ' This child was not entered, so the next descent at level
                                        ' 5 begins with the first child.
                                        i5Pointer = 0
                                    End If


                                    If bSegmentFound Then
                                        If iLevelFound = 0 Then iLevelFound = 4 'Hvis ikke gruppen allerede er funnet og sjekket reps på
                                        Exit For
                                    Else
                                        bFound4 = True
                                        'Start searching on next level
                                        If i4 = -1 Then
                                            If bFound5 And nodGroup5.childNodes.item(0).nodeName <> "GROUP" Then
                                                bFound5 = False
                                            End If
                                        Else
                                            If bFound5 And nodGroup6.nodeName <> "GROUP" Then 'Hit correct group
                                                'Hopping down back up to parent or parent is start of group
                                                i4 = i4 - 1
                                                bFound5 = False
                                            End If
                                            If i4 = nodGroup5.childNodes.length - 1 And sSegmentName = GetFirstMandatorySegInGroup() Then
                                                i3 = i3 - 1
                                            End If
                                        End If
                                    End If
                                Next
                            Else
                                i4Pointer = 0
                            End If

                            If bSegmentFound Then
                                If iLevelFound = 0 Then iLevelFound = 3 'Hvis ikke gruppen allerede er funnet og sjekket reps på
                                Exit For
                            Else
                                bFound3 = True
                                'Start searching on next level
                                If i3 = -1 Then
                                    If bFound4 And nodGroup4.childNodes.item(0).nodeName <> "GROUP" Then
                                        bFound4 = False
                                    End If
                                Else
                                    If bFound4 Then
                                        If nodGroup5.nodeName <> "GROUP" Then 'Hit correct group
                                            'Hopping down back up to parent or parent is start of group
                                            i3 = i3 - 1
                                            bFound4 = False
                                        Else ' Vi har funnet en ny gruppe - korriger opp!
                                            ' A GROUP whose first child is the target is stepped
                                            ' back to, so the next iteration counts it and enters
                                            ' it as a new occurrence.
                                            If nodGroup5.hasChildNodes Then
                                                If nodGroup5.firstChild.nodeName = sSegmentName Then
                                                    i3 = i3 - 1
                                                    bFound4 = False
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' Same step-back test one level higher, re-entering the
                                    ' level-2 child.
                                    If i3 = nodGroup4.childNodes.length - 1 And sSegmentName = GetFirstMandatorySegInGroup() Then
                                        i2 = i2 - 1
                                    End If
                                End If
                            End If
                        Next
                    Else
                        i3Pointer = 0
                    End If

                    If bSegmentFound Then
                        If iLevelFound = 0 Then iLevelFound = 2 'Hvis ikke gruppen allerede er funnet og sjekket reps på
                        Exit For
                    Else
                        bFound2 = True
                        'Start searching on next level
                        If i2 = -1 Then
                            If bFound3 And nodGroup3.childNodes.item(0).nodeName <> "GROUP" Then
                                bFound3 = False
                            End If
                        Else
                            If bFound3 And nodGroup4.nodeName <> "GROUP" Then 'Hit correct group
                                'Hopping down back up to parent or parent is start of group
                                i2 = i2 - 1
                                bFound3 = False
                            End If
                            ' Here the step back moves i1, re-entering the level-1 child.
                            If i2 = nodGroup3.childNodes.length - 1 And sSegmentName = GetFirstMandatorySegInGroup() Then
                                i1 = i1 - 1
                            End If
                        End If
                    End If
                Next
            End If

            ' Level 1 found: the outermost loop ends here.
            If bSegmentFound Then
                If iLevelFound = 0 Then iLevelFound = 1 'Hvis ikke gruppen allerede er funnet og sjekket reps på
                Exit For
            Else
                bFound1 = True
                'Start searching on next level
                If i1 = -1 Then
                    If bFound2 And nodGroup2.childNodes.item(0).nodeName <> "GROUP" Then
                        bFound2 = False
                    End If
                Else
                    ' After a deeper level ran without a match, a level-1 child that is not a
                    ' GROUP is revisited once.
                    If bFound2 And nodGroup3.nodeName <> "GROUP" Then 'Hit correct group
                        'Hopping down back up to parent or parent is start of group
                        i1 = i1 - 1
                        bFound2 = False
                    End If
                End If
            End If

        Next i1


        ' LIN, SEQ and DOC: the cursor moves to the cached node and resume pointers are set to
        ' fixed positions chosen by format and, for BANSTA, by sending bank; the scanned indices
        ' are discarded.
        If bSpecialLINHandling Then
            sFoundSegmentName = sSegmentName 'Need to save name - in case one want to use the function recursively
            If sFoundSegmentName = "LIN" Then

                If sEDIFormat = "BANSTA" Then
                    'Remember that LINLoop is set from initLIN (SWIFT2XML)
                    If eSendingBank = Bank.DnBNOR_INPS Then
                        ' Two specific Bank values use 7 at level 1 here; other banks and other
                        ' formats use 6.
                        i1Pointer = 7
                        i2Pointer = 0
                        i3Pointer = 0
                        i4Pointer = 0
                        i5Pointer = 0
                        i6Pointer = 0
                    ElseIf eSendingBank = Bank.Danske_Bank_NO Then
                        i1Pointer = 7
                        i2Pointer = 0
                        i3Pointer = 0
                        i4Pointer = 0
                        i5Pointer = 0
                        i6Pointer = 0
                    Else
                        i1Pointer = 6
                        i2Pointer = 0
                        i3Pointer = 0
                        i4Pointer = 0
                        i5Pointer = 0
                        i6Pointer = 0
                    End If
                Else
                    i1Pointer = 6
                    i2Pointer = 0
                    i3Pointer = 0
                    i4Pointer = 0
                    i5Pointer = 0
                    i6Pointer = 0
                End If
                mrCurrentElement = eleLINElement

            ElseIf sFoundSegmentName = "SEQ" Then
                ' A format not listed keeps the pointers that were in place before the search.
                If sEDIFormat = "CREMUL" Then
                    i1Pointer = 6 ' initSEQ()
                    i2Pointer = 7 ' if HE.CheckNumberOfSegments in initSEQ()
                    i3Pointer = 0
                    i4Pointer = 0
                    i5Pointer = 0
                    i6Pointer = 0
                ElseIf sEDIFormat = "PAYMUL" Then
                    i1Pointer = 6
                    i2Pointer = 11
                    i3Pointer = 0
                    i4Pointer = 0
                    i5Pointer = 0
                    i6Pointer = 0
                ElseIf sEDIFormat = "DEBMUL" Then
                    i1Pointer = 6 ' initSEQ()
                    i2Pointer = 7 ' if HE.CheckNumberOfSegments in initSEQ()
                    i3Pointer = 0
                    i4Pointer = 0
                    i5Pointer = 0
                    i6Pointer = 0
                ElseIf sEDIFormat = "BANSTA" Then
                    If eSendingBank = Bank.DnBNOR_INPS Then
                        i1Pointer = 7
                        i2Pointer = 5
                        i3Pointer = 0
                        i4Pointer = 0
                        i5Pointer = 0
                        i6Pointer = 0
                    ElseIf eSendingBank = Bank.Danske_Bank_NO Then
                        i1Pointer = 7
                        i2Pointer = 5
                        i3Pointer = 0
                        i4Pointer = 0
                        i5Pointer = 0
                        i6Pointer = 0
                    Else
                        i1Pointer = 6
                        i2Pointer = 5
                        i3Pointer = 0
                        i4Pointer = 0
                        i5Pointer = 0
                        i6Pointer = 0
                    End If
                End If
                mrCurrentElement = eleSEQElement
            ElseIf sFoundSegmentName = "DOC" Then
                ' DOC has fixed pointers only for CREMUL and PAYMUL; any other format keeps the
                ' pointers from before the search.
                If sEDIFormat = "CREMUL" Then
                    i1Pointer = 6 ' initSEQ()
                    i2Pointer = 7 ' if HE.CheckNumberOfSegments in initSEQ()
                    i3Pointer = 11
                    i4Pointer = 2
                    i5Pointer = 0
                    i6Pointer = 0
                ElseIf sEDIFormat = "PAYMUL" Then
                    i1Pointer = 6
                    i2Pointer = 11
                    i3Pointer = 10
                    i4Pointer = 2
                    i5Pointer = 0
                    i6Pointer = 0
                End If

                mrCurrentElement = eleDOCElement
            End If
        Else
            ' Any other segment stores the loop indices, so the next search descends straight
            ' along the path to this match and meets the cursor there; levels not entered keep
            ' whatever their index held.
            i1Pointer = i1
            i2Pointer = i2
            i3Pointer = i3
            i4Pointer = i4
            i5Pointer = i5
            i6Pointer = i6

        End If

        ' If neither the scan nor a fast path left the cursor on the requested name, the segment
        ' cannot be placed and an error names it.
        If mrCurrentElement.nodeName <> sSegmentName Then
            Err.Raise(-2147206479, , Replace(LRS(15025), "%1", sSegmentName) & vbCrLf & Replace(LRS(15030), "%1", mrAppAdmImport.EDIFilePath) & vbCrLf & Replace(LRS(15031), "%1", Str(lLINCounter)) & vbCrLf & Replace(LRS(15032), "%1", Str(lSEQCounter)))
        End If

        ' Example: cursor located at level 2 and target matched at level 3 gives -1. For LIN, SEQ,
        ' DOC and CNT the found depth comes from FindLevel rather than the loop level.
        iLevelChange = iCurrentLevel - iLevelFound

        ' Group numbers, not nodes, are compared, so two groups sharing a number count as no
        ' change.
        nodGroup2 = mrCurrentElement.parentNode
        iSegmentGroup = nodGroup2.getAttribute("number")

        'Moved out of if, 3.12.2002 (and earlier
        If iCurrentGroup = iSegmentGroup Then
            'again, should check if next segments not meant to be in the same group is not mandatory...
            bGroupChange = False
        Else
            bGroupChange = True
        End If


        ' Local node references are released; only the cursor field keeps the match.
        nodGroup2 = Nothing

        nodGroup3 = Nothing

        nodGroup4 = Nothing

        nodGroup5 = Nothing

        nodGroup6 = Nothing

        nodSegment = Nothing

        nodSubSegment = Nothing


        FindNextSegment_REMOVE = mrCurrentElement

    End Function

    ''' <summary>
    ''' Moves the cursor to where sSegmentName belongs by scanning forward through up to six nested
    ''' levels under the root group, checking mandatory segments and segment and group repetition
    ''' limits as it goes, and returns the new cursor. Updates the resume pointers, LevelChange and
    ''' GroupChange. Needs InitStdElements, setGroupMaxRep and a cursor set beforehand. Error texts
    ''' pass their values to LRS as arguments. After DOC, CREMUL, PAYMUL and COACSU get fixed
    ''' pointers, and UNS in COACSU does too.
    ''' </summary>
    Public Function FindNextSegment(ByVal sSegmentName As String) As MSXML2.IXMLDOMElement

        ' Integer indices. When a loop runs to its end its index holds the child count; after Exit
        ' For it holds the matched position. The else branch near the end saves these as resume
        ' pointers.
        Dim i1 As Integer
        Dim i2 As Integer
        Dim i3 As Integer
        Dim i4 As Integer
        Dim i5 As Integer
        Dim i6 As Integer
        Dim j As Integer
        ' False while the scan still looks for the cursor, True once it has been passed; shared by
        ' all six levels, so finding the cursor at any depth switches every later child to the
        ' target checks.
        Dim bFound As Boolean
        Dim bFound1 As Boolean
        Dim bFound2 As Boolean
        Dim bFound3 As Boolean
        Dim bFound4 As Boolean
        Dim bFound5 As Boolean
        Dim bFound6 As Boolean
        Dim bSegmentFound As Boolean
        ' True when the request repeats the cursor's own name.
        Dim bSameSegment As Boolean
        ' Set on entering a conditional group and cleared again when an optional segment is passed
        ' at levels 2 to 6; while set, a mandatory segment may be passed without error.
        Dim bConditional As Boolean
        Dim bMandatoryChecked As Boolean
        Dim bIncPointer2 As Boolean
        Dim bIncPointer3 As Boolean
        Dim bIncPointer4 As Boolean
        Dim bIncPointer5 As Boolean
        Dim bIncPointer6 As Boolean
        Dim bIncPointer7 As Boolean
        ' True for LIN, SEQ and DOC, whose groups are counted before the scan; the scan then only
        ' locates the cursor, and the target node and pointers come from the cache and fixed
        ' values.
        Dim bSpecialLINHandling As Boolean
        Dim bResult As Boolean
        Dim iLevelFound As Integer
        Dim iCurrentLevel As Integer
        Dim iCurrentGroup As Integer
        Dim iSegmentGroup As Integer
        Dim sSaveSegmentName As String
        Dim nodGroup2 As MSXML2.IXMLDOMElement
        Dim nodGroup3 As MSXML2.IXMLDOMElement
        Dim nodGroup4 As MSXML2.IXMLDOMElement
        Dim nodGroup5 As MSXML2.IXMLDOMElement
        Dim nodGroup6 As MSXML2.IXMLDOMElement
        Dim nodSegment As MSXML2.IXMLDOMElement
        Dim nodSubSegment As MSXML2.IXMLDOMElement
        Dim nodSegmentLast As MSXML2.IXMLDOMElement
        Dim sFoundSegmentName As String

        iCurrentLevel = 0
        iLevelFound = 0
        ' Cleared first, so a search that raises leaves it False.
        bGroupChange = False

        iCurrentGroup = 0
        iSegmentGroup = 0

        sSaveSegmentName = sSegmentName
        bSpecialLINHandling = False

        ' LIN begins a new occurrence of its group. GetGroupRep reads the counter array directly,
        ' so some group must already have been counted through SetGroupRep before the first LIN.
        If sSegmentName = "LIN" Then
            nodGroup2 = eleLINElementParent

            ' A LIN group already counted while no SEQ has followed the previous LIN is rejected
            ' before any counter changes.
            If GetGroupRep(Val(nodGroup2.getAttribute("number"))) > 0 Then
                If lSEQCounter = 0 Then
                    Err.Raise(-2147206412, "FindNextSegment", LRS(15092) & vbCrLf &
                    LRS(15031, Str(lLINCounter)) & vbCrLf &
                    LRS(15030, mrAppAdmImport.EDIFilePath))
                End If
            End If

            ' Reset from the next group number upward, then count the LIN group. Example: LIN
            ' group number 4 with counter 2 clears groups 5 onward, moves its counter to 3, and
            ' raises only if reps is below 3.
            bResult = SetGroupRep(Val(nodGroup2.getAttribute("number")) + 1, True)
            If Not SetGroupRep(Val(nodGroup2.getAttribute("number")), False) Then
                Err.Raise(-2147206483, , LRS(15021, nodGroup2.getAttribute("number"), mrAppAdmImport.EDIFilePath))
            End If

            ' Preset depth; the per-level fallbacks inside the loops only fill iLevelFound while
            ' it is still 0.
            iLevelFound = FindLevel(nodGroup2)

            nodGroup2 = Nothing
            bSpecialLINHandling = True
            ' The first LIN becomes number 1, and SEQ numbering restarts under each LIN.
            lLINCounter = lLINCounter + 1
            lSEQCounter = 0

        ElseIf sSegmentName = "SEQ" Then
            ' SEQ: reset the groups numbered above its group and count the group; only the reset
            ' result is tested, the count result lands in bResult.
            nodGroup2 = eleSEQElementParent
            If Not SetGroupRep(Val(nodGroup2.getAttribute("number")) + 1, True) Then
                Err.Raise(-2147206483, , LRS(15021, nodGroup2.getAttribute("number")) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)))
            End If
            bResult = SetGroupRep(Val(nodGroup2.getAttribute("number")), False)

            iLevelFound = FindLevel(nodGroup2)

            nodGroup2 = Nothing
            bSpecialLINHandling = True
            lSEQCounter = lSEQCounter + 1
        ElseIf sSegmentName = "DOC" Then
            ' DOC: the same reset and count for its group; the LIN and SEQ counters stay as they
            ' are.
            nodGroup2 = eleDOCElementParent
            If Not SetGroupRep(Val(nodGroup2.getAttribute("number")) + 1, True) Then
                Err.Raise(-2147206483, , LRS(15021, nodGroup2.getAttribute("number")) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter)))
            End If
            bResult = SetGroupRep(Val(nodGroup2.getAttribute("number")), False)
            iLevelFound = FindLevel(nodGroup2)
            nodGroup2 = Nothing
            bSpecialLINHandling = True
        ElseIf sSegmentName = "CNT" Then
            mrCurrentElement = mrXmlDoc.documentElement.selectSingleNode("//CNT")
            iLevelFound = FindLevel(mrCurrentElement)
        End If

        ' Cursor's group number before moving, compared with the match's group at the end.
        nodGroup2 = mrCurrentElement.parentNode
        iCurrentGroup = nodGroup2.getAttribute("number")
        ' From here nodGroup2 is the root group, whose children make up level 1.
        nodGroup2 = eleBasicMappingElement


        If sSegmentName = mrCurrentElement.nodeName Then
            bSameSegment = True 'The segment is found, but is the first in the group, so special rules apply. LIN special rules..
        Else
            ' A new name restarts the shared repeat counter, so SegmentRepeatOK counts the next
            ' repeats from 1.
            iSegmentRepetition = 1
        End If

        ' Level 1 starts at its saved pointer. Each of the six levels runs the same two phases:
        ' first find the cursor by name, then check each later in-use child against the target.
        For i1 = i1Pointer To nodGroup2.childNodes.length - 1
            nodGroup3 = nodGroup2.childNodes.item(i1)

            ' The previous sibling was entered, so the next descent into level 2 starts at the
            ' first child instead of the saved position.
            If bIncPointer2 Then
                bIncPointer2 = False
                i2Pointer = 0
            End If

            ' Second phase: children after the cursor. A child whose inuse is not 1 is neither
            ' checked nor entered.
            If bFound Then
                If nodGroup3.getAttribute("inuse") = "1" Then
                    If IsSegment(nodGroup3) Then
                        bIncPointer2 = False

                        ' The target: the cursor moves here and, after the repeat checks, the
                        ' search ends.
                        If nodGroup3.nodeName = sSegmentName Then
                            'Test if segment belongs to this group???? Should not be necessary since FindCurrent found this code..

                            mrCurrentElement = nodGroup3

                            If bSameSegment Then
                                ' Too many repeats of the same segment. If a sibling after the
                                ' group's first child is one that Mandatory reports, the error is
                                ' a segment repeat error; if none is, the repeat is read as a new
                                ' occurrence of the enclosing group and counted against that
                                ' group's reps.
                                If Not SegmentRepeatOK(nodGroup3) Then
                                    ' Index 0, the child that opens the group, is left out of this
                                    ' search for a mandatory sibling.
                                    For j = 1 To nodGroup3.parentNode.childNodes.length - 1
                                        nodSegmentLast = nodGroup2.childNodes.item(j)

                                        If Mandatory(nodSegmentLast) Then
                                            Err.Raise(-2147206482, , LRS(15022, sSegmentName) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter)))
                                            bMandatoryChecked = True 'To indicate that HE has checked for mandatory, so that is should be raised as a segmenterror, not a grouperror
                                            Exit For
                                        End If
                                    Next
                                    If Not bMandatoryChecked Then
                                        If Not GroupRepetitionOK(nodGroup3.parentNode) Then
                                            'Throw an error
                                            Err.Raise(-2147206483, , LRS(15021, Str(iLastUsedGroup)) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter)))
                                            bMandatoryChecked = True 'To indicate that HE has checked for mandatory, so that is should be raised as a segmenterror, not a grouperror
                                        End If
                                    End If
                                End If
                            End If

                            ' bSegmentFound makes every enclosing loop exit through its own found
                            ' check.
                            bSegmentFound = True
                            bIncPointer2 = False
                        Else 'Id not nodnextsegment => it is conditional or mandatory
                            'The segment is found, but should be mandatory ! So break off..
                            If Mandatory(nodGroup3) And Not bConditional Then
                                ' A mandatory in-use segment standing before the target, with no
                                ' conditional group entered, was skipped; the error gives both
                                ' that segment and the requested one.
                                Err.Raise(-2147206481, , LRS(15023, nodGroup3.nodeName, sSegmentName) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter)))
                                bIncPointer2 = False
                            Else
                                bSameSegment = False 'Do not start search for LIN again if no Mandatory
                                bIncPointer2 = False 'Added 19.04.2012 - otherwise it will not check for UNS
                            End If
                        End If
                    Else ' DO NOT INC WHEN DEALING WITH "TAGGROUPS"

                        ' A conditional group loosens the mandatory check for segments met after
                        ' it in this search.
                        If Conditional(nodGroup3) Then
                            bConditional = True
                        End If

                        ' Every group the scan walks into is counted, even when the target is not
                        ' inside it.
                        If Not GroupRepetitionOK(nodGroup3) Then
                            Err.Raise(-2147206483, , LRS(15021, Str(iLastUsedGroup)) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter))) 'Throw an error
                            bIncPointer2 = False
                        Else
                            bIncPointer2 = True
                        End If
                    End If
                End If
            Else
                ' First phase: look for the cursor's name; the first child with that name counts
                ' as the cursor's position.
                If nodGroup3.nodeName = mrCurrentElement.nodeName Then 'New 18.04.2012 to avoid group error on LIN => UNS - (G+ => S-)
                    bFound = True

                    bIncPointer2 = False

                    ' Depth at which the cursor was located, later reduced by the match depth to
                    ' give LevelChange.
                    iCurrentLevel = 1
                    ' For LIN, SEQ and DOC the scan stops once the cursor is located; the cached
                    ' node and fixed pointers take over after the loops.
                    If bSpecialLINHandling Then
                        bSegmentFound = True
                        Exit For
                    End If
                    ' Stepping the index back makes Next return to this same child, now in the
                    ' second phase, so a repeat of the cursor's segment can match the cursor's own
                    ' node.
                    If bSameSegment Then
                        'The segment is found, but is the first in the group, so special rules apply.
                        i1 = i1 - 1
                    End If
                Else
                    ' Not the cursor: enter this child and keep looking below.
                    bIncPointer2 = True
                End If
            End If

            ' Entered only for a level-1 group to walk in the second phase, or for any
            ' non-matching child while the cursor is still being sought.
            If bIncPointer2 Then

                ' Level 2 walks the children of the level-1 child, starting at i2Pointer on the
                ' first descent.
                For i2 = i2Pointer To nodGroup3.childNodes.length - 1
                    nodGroup4 = nodGroup3.childNodes.item(i2) 'Gruppe

                    If bIncPointer3 Then
                        bIncPointer3 = False
                        i3Pointer = 0
                    End If

                    If bFound Then
                        If nodGroup4.getAttribute("inuse") = "1" Then
                            If IsSegment(nodGroup4) Then
                                bIncPointer3 = False
                                If nodGroup4.nodeName = sSegmentName Then
                                    mrCurrentElement = nodGroup4
                                    If bSameSegment Then

                                        If Not SegmentRepeatOK(nodGroup4) Then
                                            For j = 1 To nodGroup4.parentNode.childNodes.length - 1
                                                nodSegmentLast = nodGroup3.childNodes.item(j)

                                                If Mandatory(nodSegmentLast) Then
                                                    Err.Raise(-2147206482, , LRS(15022, sSegmentName) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter)))
                                                    bMandatoryChecked = True 'To indicate that HE has checked for mandatory, so that is should be raised as a segmenterror, not a grouperror
                                                    Exit For
                                                End If
                                            Next
                                            If Not bMandatoryChecked Then
                                                If Not GroupRepetitionOK(nodGroup4.parentNode) Then
                                                    'Throw an error
                                                    Err.Raise(-2147206483, , LRS(15021, Str(iLastUsedGroup)) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter)))
                                                    bMandatoryChecked = True 'To indicate that HE has checked for mandatory, so that is should be raised as a segmenterror, not a grouperror
                                                End If
                                            End If
                                        End If
                                    End If
                                    bSegmentFound = True
                                    bIncPointer3 = False
                                Else 'Id not nodnextsegment => it is conditional or mandatory
                                    'The segment is found, but should be mandatory ! So break off..
                                    If Mandatory(nodGroup4) And Not bConditional Then
                                        Err.Raise(-2147206481, , LRS(15023, nodGroup4.nodeName, sSegmentName) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter)))
                                        bIncPointer3 = False
                                    Else
                                        bConditional = False
                                        ' A passed optional segment that is the last child ends
                                        ' this level at once, leaving the index on that child and
                                        ' skipping the per-child checks further down the loop
                                        ' body.
                                        If i2 = NumberOfSegments(nodGroup3, i2) Then Exit For
                                    End If
                                End If
                            Else ' DO NOT INC WHEN DEALING WITH "TAGGROUPS"
                                If Conditional(nodGroup4) Then
                                    bConditional = True
                                End If
                                If Not GroupRepetitionOK(nodGroup4) Then
                                    Err.Raise(-2147206483, , LRS(15021, Str(iLastUsedGroup)) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter)))
                                    bIncPointer3 = False
                                Else
                                    bIncPointer3 = True
                                End If
                            End If
                        End If
                    Else
                        ' First phase at level 2; the same step back applies below when the cursor
                        ' is repeated.
                        If nodGroup4.nodeName = mrCurrentElement.nodeName Then
                            bFound = True
                            bIncPointer3 = False
                            iCurrentLevel = 2
                            If bSpecialLINHandling Then
                                bSegmentFound = True
                                Exit For
                            End If

                            If bSameSegment Then
                                'The segment is found, but is the first in the group, so special rules apply. LIN special rules..
                                i2 = i2 - 1
                            End If
                        Else
                            bIncPointer3 = True
                        End If
                    End If

                    If bIncPointer3 Then

                        ' Level 3 under a level-2 group, resuming at i3Pointer only on its first
                        ' descent.
                        For i3 = i3Pointer To nodGroup4.childNodes.length - 1
                            nodGroup5 = nodGroup4.childNodes.item(i3) 'Gruppe

                            If bIncPointer4 Then
                                bIncPointer4 = False
                                i4Pointer = 0
                            End If

                            If bFound Then
                                If nodGroup5.getAttribute("inuse") = "1" Then
                                    If IsSegment(nodGroup5) Then
                                        bIncPointer4 = False
                                        If nodGroup5.nodeName = sSegmentName Then
                                            mrCurrentElement = nodGroup5
                                            If bSameSegment Then
                                                If Not SegmentRepeatOK(nodGroup5) Then
                                                    For j = 1 To nodGroup5.parentNode.childNodes.length - 1
                                                        nodSegmentLast = nodGroup4.childNodes.item(j)

                                                        If Mandatory(nodSegmentLast) Then
                                                            Err.Raise(-2147206482, , LRS(15022, sSegmentName) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter)))
                                                            bMandatoryChecked = True 'To indicate that HE has checked for mandatory, so that is should be raised as a segmenterror, not a grouperror
                                                            Exit For
                                                        End If
                                                    Next
                                                    If Not bMandatoryChecked Then
                                                        If Not GroupRepetitionOK(nodGroup5.parentNode) Then
                                                            'Throw an error
                                                            Err.Raise(-2147206483, , LRS(15021, Str(iLastUsedGroup)) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter)))
                                                            bMandatoryChecked = True 'To indicate that HE has checked for mandatory, so that is should be raised as a segmenterror, not a grouperror
                                                        End If
                                                    End If
                                                End If
                                            End If
                                            bSegmentFound = True
                                            bIncPointer4 = False
                                        Else 'Id not nodnextsegment => it is conditional or mandatory
                                            'The segment is found, but should be mandatory ! So break off..
                                            If Mandatory(nodGroup5) And Not bConditional Then
                                                Err.Raise(-2147206481, , Replace(LRS(15023, nodGroup5.nodeName), "%2", sSegmentName) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter)))
                                                bIncPointer4 = False
                                            Else
                                                bConditional = False

                                                ' Same last-child exit as at level 2.
                                                If i3 = NumberOfSegments(nodGroup4, i3) Then Exit For
                                            End If
                                        End If
                                    Else ' DO NOT INC WHEN DEALING WITH "TAGGROUPS"
                                        If Conditional(nodGroup5) Then
                                            bConditional = True
                                        End If
                                        If Not GroupRepetitionOK(nodGroup5) Then
                                            Err.Raise(-2147206483, , LRS(15021, Str(iLastUsedGroup)) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter)))
                                            bIncPointer4 = False
                                        Else
                                            bIncPointer4 = True
                                        End If
                                    End If
                                End If
                            Else
                                If nodGroup5.nodeName = mrCurrentElement.nodeName Then
                                    bFound = True
                                    bIncPointer4 = False
                                    iCurrentLevel = 3
                                    If bSpecialLINHandling Then
                                        bSegmentFound = True
                                        Exit For
                                    End If

                                    If bSameSegment Then
                                        'The segment is found, but is the first in the group, so special rules apply. LIN special rules..
                                        i3 = i3 - 1
                                    End If
                                Else
                                    bIncPointer4 = True
                                End If
                            End If

                            If bIncPointer4 Then

                                ' Level 4 under a level-3 group.
                                For i4 = i4Pointer To nodGroup5.childNodes.length - 1
                                    nodGroup6 = nodGroup5.childNodes.item(i4) 'Gruppe

                                    If bIncPointer5 Then
                                        bIncPointer5 = False
                                        i5Pointer = 0
                                    End If

                                    If bFound Then
                                        If nodGroup6.getAttribute("inuse") = "1" Then
                                            If IsSegment(nodGroup6) Then
                                                bIncPointer5 = False
                                                If nodGroup6.nodeName = sSegmentName Then
                                                    mrCurrentElement = nodGroup6
                                                    If bSameSegment Then
                                                        If Not SegmentRepeatOK(nodGroup6) Then
                                                            For j = 1 To nodGroup6.parentNode.childNodes.length - 1
                                                                nodSegmentLast = nodGroup5.childNodes.item(j)

                                                                If Mandatory(nodSegmentLast) Then
                                                                    Err.Raise(-2147206482, , LRS(15022, sSegmentName) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter)))
                                                                    bMandatoryChecked = True 'To indicate that HE has checked for mandatory, so that is should be raised as a segmenterror, not a grouperror
                                                                    Exit For
                                                                End If
                                                            Next
                                                            If Not bMandatoryChecked Then
                                                                If Not GroupRepetitionOK(nodGroup6.parentNode) Then
                                                                    'Throw an error
                                                                    Err.Raise(-2147206483, , LRS(15021, Str(iLastUsedGroup)) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter)))
                                                                    bMandatoryChecked = True 'To indicate that HE has checked for mandatory, so that is should be raised as a segmenterror, not a grouperror
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                    bSegmentFound = True
                                                    bIncPointer5 = False
                                                Else 'Id not nodnextsegment => it is conditional or mandatory
                                                    'The segment is found, but should be mandatory ! So break off..
                                                    If Mandatory(nodGroup6) And Not bConditional Then
                                                        Err.Raise(-2147206481, , Replace(LRS(15023, nodGroup6.nodeName), "%2", sSegmentName) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter)))
                                                        bIncPointer5 = False
                                                    Else
                                                        bConditional = False
                                                        If i4 = NumberOfSegments(nodGroup5, i4) Then Exit For
                                                    End If
                                                End If
                                            Else ' DO NOT INC WHEN DEALING WITH "TAGGROUPS"
                                                If Conditional(nodGroup6) Then
                                                    bConditional = True
                                                End If
                                                If Not GroupRepetitionOK(nodGroup6) Then
                                                    Err.Raise(-2147206483, , LRS(15021, Str(iLastUsedGroup)) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter)))
                                                    bIncPointer5 = False
                                                Else
                                                    bIncPointer5 = True
                                                End If
                                            End If
                                        End If
                                    Else
                                        If nodGroup6.nodeName = mrCurrentElement.nodeName Then
                                            bFound = True
                                            bIncPointer5 = False
                                            iCurrentLevel = 4
                                            If bSpecialLINHandling Then
                                                bSegmentFound = True
                                                Exit For
                                            End If

                                            If bSameSegment Then
                                                'The segment is found, but is the first in the group, so special rules apply. LIN special rules..
                                                i4 = i4 - 1
                                            End If
                                        Else
                                            bIncPointer5 = True
                                        End If
                                    End If

                                    If bIncPointer5 Then
                                        ' Level 5: the last level that can still enter a child.
                                        For i5 = i5Pointer To nodGroup6.childNodes.length - 1
                                            nodSegment = nodGroup6.childNodes.item(i5) 'Segmenter

                                            If bIncPointer6 Then
                                                bIncPointer6 = False
                                                i6Pointer = 0
                                            End If

                                            If bFound Then
                                                If nodSegment.getAttribute("inuse") = "1" Then
                                                    If IsSegment(nodSegment) Then
                                                        bIncPointer6 = False
                                                        If nodSegment.nodeName = sSegmentName Then
                                                            mrCurrentElement = nodSegment
                                                            If bSameSegment Then
                                                                If Not SegmentRepeatOK(nodSegment) Then
                                                                    For j = 1 To nodSegment.parentNode.childNodes.length - 1
                                                                        nodSegmentLast = nodGroup6.childNodes.item(j)

                                                                        If Mandatory(nodSegmentLast) Then
                                                                            Err.Raise(-2147206482, , LRS(15022, sSegmentName) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter)))
                                                                            bMandatoryChecked = True 'To indicate that HE has checked for mandatory, so that is should be raised as a segmenterror, not a grouperror
                                                                            Exit For
                                                                        End If
                                                                    Next
                                                                    If Not bMandatoryChecked Then
                                                                        If Not GroupRepetitionOK(nodSegment.parentNode) Then
                                                                            'Throw an error
                                                                            Err.Raise(-2147206483, , LRS(15021, Str(iLastUsedGroup)) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter)))
                                                                            bMandatoryChecked = True 'To indicate that HE has checked for mandatory, so that is should be raised as a segmenterror, not a grouperror
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                            bSegmentFound = True
                                                            bIncPointer6 = False
                                                        Else 'Id not nodnextsegment => it is conditional or mandatory
                                                            'The segment is found, but should be mandatory ! So break off..
                                                            If Mandatory(nodSegment) And Not bConditional Then
                                                                Err.Raise(-2147206481, , Replace(LRS(15023, nodSegment.nodeName), "%2", sSegmentName) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter)))
                                                                bIncPointer6 = False
                                                            Else
                                                                bConditional = False

                                                                If i5 = NumberOfSegments(nodGroup6, i5) Then Exit For
                                                            End If
                                                        End If
                                                    Else ' DO NOT INC WHEN DEALING WITH "TAGGROUPS"
                                                        If Conditional(nodSegment) Then
                                                            bConditional = True
                                                        End If
                                                        If Not GroupRepetitionOK(nodSegment) Then
                                                            Err.Raise(-2147206483, , LRS(15021, Str(iLastUsedGroup)) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter)))
                                                            bIncPointer6 = False
                                                        Else
                                                            bIncPointer6 = True
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                If nodSegment.nodeName = mrCurrentElement.nodeName Then
                                                    bFound = True
                                                    bIncPointer6 = False
                                                    iCurrentLevel = 5
                                                    If bSpecialLINHandling Then
                                                        bSegmentFound = True
                                                        Exit For
                                                    End If

                                                    If bSameSegment Then
                                                        'The segment is found, but is the first in the group, so special rules apply. LIN special rules..
                                                        i5 = i5 - 1
                                                    End If
                                                Else
                                                    bIncPointer6 = True
                                                End If
                                            End If

                                            If bIncPointer6 Then
                                                ' Level 6 is the deepest scanned; its children are
                                                ' never entered.
                                                For i6 = i6Pointer To nodSegment.childNodes.length - 1
                                                    nodSubSegment = nodSegment.childNodes.item(i6)

                                                    ' No deeper pointer exists, so only the flag is
                                                    ' cleared.
                                                    If bIncPointer7 Then
                                                        bIncPointer7 = False
                                                    End If

                                                    If bFound Then
                                                        If nodSubSegment.getAttribute("inuse") = "1" Then
                                                            If IsSegment(nodSubSegment) Then
                                                                bIncPointer7 = False
                                                                If nodSubSegment.nodeName = sSegmentName Then
                                                                    mrCurrentElement = nodSubSegment
                                                                    If bSameSegment Then
                                                                        If Not SegmentRepeatOK(nodSubSegment) Then
                                                                            For j = 1 To nodSubSegment.parentNode.childNodes.length - 1
                                                                                nodSegmentLast = nodSegment.childNodes.item(j)

                                                                                If Mandatory(nodSegmentLast) Then
                                                                                    Err.Raise(-2147206482, , LRS(15022, sSegmentName) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter)))
                                                                                    bMandatoryChecked = True 'To indicate that HE has checked for mandatory, so that is should be raised as a segmenterror, not a grouperror
                                                                                    Exit For
                                                                                End If
                                                                            Next
                                                                            If Not bMandatoryChecked Then
                                                                                If Not GroupRepetitionOK(nodSubSegment.parentNode) Then
                                                                                    'Throw an error
                                                                                    Err.Raise(-2147206483, , LRS(15021, Str(iLastUsedGroup)) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter)))
                                                                                    bMandatoryChecked = True 'To indicate that HE has checked for mandatory, so that is should be raised as a segmenterror, not a grouperror
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                    bSegmentFound = True
                                                                    bIncPointer7 = False
                                                                Else 'Id not nodnextsegment => it is conditional or mandatory
                                                                    'The segment is found, but should be mandatory ! So break off..
                                                                    If Mandatory(nodSubSegment) And Not bConditional Then
                                                                        Err.Raise(-2147206481, , Replace(LRS(15023, nodSubSegment.nodeName), "%2", sSegmentName) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter)))
                                                                        bIncPointer7 = False
                                                                    Else
                                                                        bConditional = False

                                                                        If i6 = NumberOfSegments(nodSegment, i6) Then Exit For
                                                                    End If
                                                                End If
                                                            Else ' DO NOT INC WHEN DEALING WITH "TAGGROUPS"
                                                                If Conditional(nodSubSegment) Then
                                                                    bConditional = True
                                                                End If
                                                                If Not GroupRepetitionOK(nodSubSegment) Then
                                                                    Err.Raise(-2147206483, , LRS(15021, Str(iLastUsedGroup)) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter)))
                                                                    bIncPointer7 = False
                                                                Else
                                                                    bIncPointer7 = True
                                                                End If
                                                            End If
                                                        End If
                                                    Else
                                                        If nodSubSegment.nodeName = mrCurrentElement.nodeName Then
                                                            bFound = True
                                                            bIncPointer7 = False
                                                            iCurrentLevel = 6
                                                            If bSpecialLINHandling Then
                                                                bSegmentFound = True
                                                                Exit For
                                                            End If

                                                            If bSameSegment Then
                                                                i6 = i6 - 1
                                                            End If
                                                        Else
                                                            bIncPointer7 = True
                                                        End If
                                                    End If

                                                    ' At level 6 nothing can be entered, so a child that
                                                    ' needs entering, or any miss while the cursor is
                                                    ' still being sought, raises the nesting error.
                                                    If bIncPointer7 Then
                                                        Err.Raise(-2147206480, , LRS(15024, Str(iLastUsedGroup)) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter)))
                                                    End If

                                                    ' Match at level 6: iLevelFound becomes 6 unless a
                                                    ' fast path set it, and the loop exits.
                                                    If bSegmentFound Then
                                                        If iLevelFound = 0 Then iLevelFound = 6 'Hvis ikke gruppen allerede er funnet og sjekket reps på
                                                        Exit For
                                                    Else
                                                        bFound5 = True
                                                        ' When this element's last child has been passed and
                                                        ' the target is the first child of the group counted
                                                        ' last, i5 steps back so Next enters the same
                                                        ' element again, starting another repetition.
                                                        If i6 = nodSegment.childNodes.length - 1 And sSegmentName = GetFirstMandatorySegInGroup() Then
                                                            i5 = i5 - 1
                                                        End If
                                                    End If
                                                Next
                                            End If

                                            ' Each level writes its depth into iLevelFound only if
                                            ' nothing has set it yet, then exits so the enclosing
                                            ' levels exit too.
                                            If bSegmentFound Then
                                                If iLevelFound = 0 Then iLevelFound = 5 'Hvis ikke gruppen allerede er funnet og sjekket reps på
                                                Exit For
                                            Else
                                                ' The deeper level ran without a match; the flag is
                                                ' read by the checks one level up.
                                                bFound5 = True
                                                'Start searching on next level
                                                If i5 = -1 Then
                                                    If bFound6 And nodGroup6.childNodes.item(0).nodeName <> "GROUP" Then
                                                        bFound6 = False
                                                    End If
                                                Else
                                                    If bFound6 And nodSegment.nodeName <> "GROUP" Then 'Hit correct group
                                                        'Hopping down back up to parent or parent is start of group
                                                        i5 = i5 - 1
                                                        bFound6 = False
                                                    End If
                                                    ' Passing the last child of this level-4 element
                                                    ' while the target opens the last counted group
                                                    ' steps i4 back, so Next enters that element again.
                                                    If i5 = nodGroup6.childNodes.length - 1 And sSegmentName = GetFirstMandatorySegInGroup() Then
                                                        i4 = i4 - 1
                                                    End If
                                                End If
                                            End If
                                        Next
                                    Else
                                        ' This child was not entered, so the next descent at level
                                        ' 5 starts at its first child.
                                        i5Pointer = 0
                                    End If


                                    If bSegmentFound Then
                                        If iLevelFound = 0 Then iLevelFound = 4 'Hvis ikke gruppen allerede er funnet og sjekket reps på
                                        Exit For
                                    Else
                                        bFound4 = True
                                        'Start searching on next level
                                        If i4 = -1 Then
                                            If bFound5 And nodGroup5.childNodes.item(0).nodeName <> "GROUP" Then
                                                bFound5 = False
                                            End If
                                        Else
                                            ' After a deeper search without a match, a level-4
                                            ' child not named GROUP is revisited once; clearing
                                            ' the flag keeps it from repeating.
                                            If bFound5 And nodGroup6.nodeName <> "GROUP" Then 'Hit correct group
                                                'Hopping down back up to parent or parent is start of group
                                                i4 = i4 - 1
                                                bFound5 = False
                                            End If
                                            If i4 = nodGroup5.childNodes.length - 1 And sSegmentName = GetFirstMandatorySegInGroup() Then
                                                i3 = i3 - 1
                                            End If
                                        End If
                                    End If
                                Next
                            Else
                                i4Pointer = 0
                            End If

                            If bSegmentFound Then
                                If iLevelFound = 0 Then iLevelFound = 3 'Hvis ikke gruppen allerede er funnet og sjekket reps på
                                Exit For
                            Else
                                bFound3 = True
                                'Start searching on next level
                                If i3 = -1 Then
                                    If bFound4 And nodGroup4.childNodes.item(0).nodeName <> "GROUP" Then
                                        bFound4 = False
                                    End If
                                Else
                                    If bFound4 Then
                                        If nodGroup5.nodeName <> "GROUP" Then 'Hit correct group
                                            'Hopping down back up to parent or parent is start of group
                                            i3 = i3 - 1
                                            bFound4 = False
                                        Else ' Vi har funnet en ny gruppe - korriger opp!
                                            ' A GROUP child opening with the target is revisited,
                                            ' so the next iteration counts it as a new occurrence
                                            ' and enters it.
                                            If nodGroup5.hasChildNodes Then
                                                If nodGroup5.firstChild.nodeName = sSegmentName Then
                                                    i3 = i3 - 1
                                                    bFound4 = False
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' The same step-back test, this time re-entering the level-2
                                    ' child.
                                    If i3 = nodGroup4.childNodes.length - 1 And sSegmentName = GetFirstMandatorySegInGroup() Then
                                        i2 = i2 - 1
                                    End If
                                End If
                            End If
                        Next
                    Else
                        ' Not entered, so level 3 restarts at its first child on the next descent.
                        i3Pointer = 0
                    End If

                    If bSegmentFound Then
                        If iLevelFound = 0 Then iLevelFound = 2 'Hvis ikke gruppen allerede er funnet og sjekket reps på
                        Exit For
                    Else
                        bFound2 = True
                        'Start searching on next level
                        If i2 = -1 Then
                            If bFound3 And nodGroup3.childNodes.item(0).nodeName <> "GROUP" Then
                                bFound3 = False
                            End If
                        Else
                            If bFound3 And nodGroup4.nodeName <> "GROUP" Then 'Hit correct group
                                'Hopping down back up to parent or parent is start of group
                                i2 = i2 - 1
                                bFound3 = False
                            End If
                            ' Stepping i1 back here re-enters the level-1 child when the target
                            ' opens the last counted group.
                            If i2 = nodGroup3.childNodes.length - 1 And sSegmentName = GetFirstMandatorySegInGroup() Then
                                i1 = i1 - 1
                            End If
                        End If
                    End If
                Next
            End If

            ' Found under the outermost level; the loop ends here.
            If bSegmentFound Then
                If iLevelFound = 0 Then iLevelFound = 1 'Hvis ikke gruppen allerede er funnet og sjekket reps på
                Exit For
            Else
                bFound1 = True
                'Start searching on next level
                If i1 = -1 Then
                    If bFound2 And nodGroup2.childNodes.item(0).nodeName <> "GROUP" Then
                        bFound2 = False
                    End If
                Else
                    ' At level 1 there is no outer index, so only the revisit of a non-GROUP child
                    ' after a fruitless deeper search applies.
                    If bFound2 And nodGroup3.nodeName <> "GROUP" Then 'Hit correct group
                        'Hopping down back up to parent or parent is start of group
                        i1 = i1 - 1
                        bFound2 = False
                    End If
                End If
            End If

        Next i1


        ' LIN, SEQ and DOC: scanned indices are discarded; the cursor moves to the cached node and
        ' pointers are set to fixed positions that depend on the format and, for BANSTA, on the
        ' sending bank.
        If bSpecialLINHandling Then
            sFoundSegmentName = sSegmentName 'Need to save name - in case one want to use the function recursively
            If sFoundSegmentName = "LIN" Then

                If sEDIFormat = "BANSTA" Then
                    'Remember that LINLoop is set from initLIN (SWIFT2XML)
                    If eSendingBank = Bank.DnBNOR_INPS Then
                        ' Two specific Bank values use 7 at level 1; other banks, and formats
                        ' other than BANSTA, use 6.
                        i1Pointer = 7
                        i2Pointer = 0
                        i3Pointer = 0
                        i4Pointer = 0
                        i5Pointer = 0
                        i6Pointer = 0
                    ElseIf eSendingBank = Bank.Danske_Bank_NO Then
                        i1Pointer = 7
                        i2Pointer = 0
                        i3Pointer = 0
                        i4Pointer = 0
                        i5Pointer = 0
                        i6Pointer = 0
                    Else
                        i1Pointer = 6
                        i2Pointer = 0
                        i3Pointer = 0
                        i4Pointer = 0
                        i5Pointer = 0
                        i6Pointer = 0
                    End If
                Else
                    i1Pointer = 6
                    i2Pointer = 0
                    i3Pointer = 0
                    i4Pointer = 0
                    i5Pointer = 0
                    i6Pointer = 0
                End If
                mrCurrentElement = eleLINElement

            ElseIf sFoundSegmentName = "SEQ" Then
                ' For a format that none of these branches names, the pointers stay as they were
                ' before the search.
                If sEDIFormat = "CREMUL" Then
                    i1Pointer = 6 ' initSEQ()
                    i2Pointer = 7 ' if HE.CheckNumberOfSegments in initSEQ()
                    i3Pointer = 0
                    i4Pointer = 0
                    i5Pointer = 0
                    i6Pointer = 0
                ElseIf sEDIFormat = "PAYMUL" Then
                    i1Pointer = 6
                    i2Pointer = 11
                    i3Pointer = 0
                    i4Pointer = 0
                    i5Pointer = 0
                    i6Pointer = 0
                ElseIf sEDIFormat = "DEBMUL" Then
                    i1Pointer = 6 ' initSEQ()
                    i2Pointer = 7 ' if HE.CheckNumberOfSegments in initSEQ()
                    i3Pointer = 0
                    i4Pointer = 0
                    i5Pointer = 0
                    i6Pointer = 0
                ElseIf sEDIFormat = "BANSTA" Then
                    If eSendingBank = Bank.DnBNOR_INPS Then
                        i1Pointer = 7
                        i2Pointer = 5
                        i3Pointer = 0
                        i4Pointer = 0
                        i5Pointer = 0
                        i6Pointer = 0
                    ElseIf eSendingBank = Bank.Danske_Bank_NO Then
                        i1Pointer = 7
                        i2Pointer = 5
                        i3Pointer = 0
                        i4Pointer = 0
                        i5Pointer = 0
                        i6Pointer = 0
                    Else
                        i1Pointer = 6
                        i2Pointer = 5
                        i3Pointer = 0
                        i4Pointer = 0
                        i5Pointer = 0
                        i6Pointer = 0
                    End If
                End If
                mrCurrentElement = eleSEQElement
            ElseIf sFoundSegmentName = "DOC" Then
                If sEDIFormat = "CREMUL" Then
                    i1Pointer = 6 ' initSEQ()
                    i2Pointer = 7 ' if HE.CheckNumberOfSegments in initSEQ()
                    i3Pointer = 11
                    i4Pointer = 2
                    i5Pointer = 0
                    i6Pointer = 0
                ElseIf sEDIFormat = "PAYMUL" Then
                    i1Pointer = 6
                    i2Pointer = 11
                    i3Pointer = 10
                    i4Pointer = 2
                    i5Pointer = 0
                    i6Pointer = 0
                ElseIf sEDIFormat = "COACSU" Then
                    i1Pointer = 9
                    i2Pointer = 0
                    i3Pointer = 0
                    i4Pointer = 0
                    i5Pointer = 0
                    i6Pointer = 0
                End If

                mrCurrentElement = eleDOCElement
            End If
        Else
            ' Other segments keep the scanned indices, so the next search descends straight along
            ' the path to this match and meets the cursor there; levels not entered keep whatever
            ' their index held.
            i1Pointer = i1
            i2Pointer = i2
            i3Pointer = i3
            i4Pointer = i4
            i5Pointer = i5
            i6Pointer = i6

        End If

        ' After UNS in COACSU the saved indices are replaced with fixed pointers.
        If sSegmentName = "UNS" Then
            If sEDIFormat = "COACSU" Then
                i1Pointer = 10
                i2Pointer = 0
                i3Pointer = 0
                i4Pointer = 0
                i5Pointer = 0
                i6Pointer = 0
            End If
        End If

        ' The cursor must now carry the requested name; otherwise the segment cannot be placed
        ' from here and the error names it.
        If mrCurrentElement.nodeName <> sSegmentName Then
            Err.Raise(-2147206479, , LRS(15025, sSegmentName) & vbCrLf & LRS(15030, mrAppAdmImport.EDIFilePath) & vbCrLf & LRS(15031, Str(lLINCounter)) & vbCrLf & LRS(15032, Str(lSEQCounter)))
        End If

        ' Example: cursor found at level 2 and target matched at level 3 gives -1; for LIN, SEQ,
        ' DOC and CNT the second term comes from FindLevel instead.
        iLevelChange = iCurrentLevel - iLevelFound

        ' Group numbers, not nodes, are compared; two groups with the same number count as the
        ' same.
        nodGroup2 = mrCurrentElement.parentNode
        iSegmentGroup = nodGroup2.getAttribute("number")

        'Moved out of if, 3.12.2002 (and earlier
        If iCurrentGroup = iSegmentGroup Then
            'again, should check if next segments not meant to be in the same group is not mandatory...
            bGroupChange = False
        Else
            bGroupChange = True
        End If


        ' Only the local references are released; mrCurrentElement keeps the match for the next
        ' search.
        nodGroup2 = Nothing

        nodGroup3 = Nothing

        nodGroup4 = Nothing

        nodGroup5 = Nothing

        nodGroup6 = Nothing

        nodSegment = Nothing

        nodSubSegment = Nothing


        FindNextSegment = mrCurrentElement

    End Function

End Class
