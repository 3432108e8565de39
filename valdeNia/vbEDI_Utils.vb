' Parses and validates EDI segments against XML mapping definitions, and reads mapped values back
' out of an XML tree of parsed EDI data. InitiateSeperators and InitTagSettingsArray must run
' first, because they fill the module-level separators and per-tag rules that BuildArray and
' CheckSettings read. CheckSegment splits a raw segment through BuildArray and AppendItem, checks
' each value with CheckSettings, and leaves the named values in shared state that GetSegmentInfo
' copies out, so GetSegmentInfo reflects the latest CheckSegment call. GetPropValue turns mapping
' attributes (level, group, segment, tag groups, qualifiers) into XPath queries over the data
' tree, and FindDateFormat shortens DTM values by their format code. Option Compare Text makes the
' module's string comparisons, including separator matching and Select Case, case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Module vbEDI_utils
    Dim sSegmentSep As String
    Dim sElementSep As String
    Dim sGroupSep As String
    Dim sEscapeChar As String
    Dim sDecimalSep As String
    ''' <summary>
    ''' Count of leading characters (the segment tag) that BuildArray skips; it is kept as a string
    ''' and turned into a number by late-bound arithmetic, e.g. "3" + 1 gives 4.
    ''' </summary>
    Dim sSegmentLen As String
    ''' <summary>
    ''' Filled by CheckSegment as 3 x n: tag group name, tag name and value per column; read only
    ''' through GetSegmentInfo.
    ''' </summary>
    Dim aSegmentInfo(,) As String
    ''' <summary>
    ''' Indexed by tag number 0 to 9999: row 1 holds the numeric flag and row 2 the maximum length;
    ''' row 0 is not used. A maximum length of 0 is read as "not initialized".
    ''' </summary>
    Dim aTagsettings(2, 9999) As Short

    ''' <summary>
    ''' Only stores the six values for BuildArray; nothing is checked and the result is always True.
    ''' Must be called before any segment is parsed.
    ''' </summary>
    Function InitiateSeperators(ByRef sElement As String, ByRef sSegment As String, ByRef sGroup As String, ByRef sDecimal As String, ByRef sEscape As String, ByRef sSegmentLength As String) As Boolean
        sElementSep = sElement
        sSegmentSep = sSegment
        sGroupSep = sGroup
        sDecimalSep = sDecimal
        sEscapeChar = sEscape
        sSegmentLen = sSegmentLength

        InitiateSeperators = True
    End Function

    ''' <summary>
    ''' Resolves a "section/element" variable to a value in the data tree: it finds the mapping
    ''' node, climbs "level" parents from oSegment, then queries with XPath built from the mapping
    ''' attributes. lNoOfAppearence allows fallback names; when a pass yields an empty string, the
    ''' next pass tries the name with a digit appended, and the first non-empty result wins. Returns
    ''' an empty string when the mapping node is missing.
    ''' </summary>
    Public Function GetPropValue(ByRef sVariable As String, ByVal oSegment As MSXML2.IXMLDOMElement, ByRef oEDIMapping As MSXML2.IXMLDOMElement, Optional ByRef lNoOfAppearence As Integer = 0) As String

        ' Find element with mapping information about the variable that we need to find
        Dim nodVariableMapping As MSXML2.IXMLDOMElement
        Dim xmlEDIElements As MSXML2.IXMLDOMNodeList
        Dim iLevel As Integer
        Dim iAppearance As Integer
        Dim i As Integer
        Dim y As Integer
        Dim x As Integer
        Dim nodTagGroup As MSXML2.IXMLDOMElement
        Dim sSearchString As String
        Dim sBatchVariable As String
        Dim sBatchElement As String
        Dim sFind As String
        Dim sReturn As String
        Dim sGroup As String
        Dim sSegment As String
        Dim sTagGroup As String
        Dim sTag As String
        Dim sElement As String
        Dim sqTagGroup As String
        Dim sqTag As String
        Dim sGroupIndex As String = "1"
        Dim iGroupNum As Short
        Dim nodeDate As MSXML2.IXMLDOMElement
        Dim sFindAppearance As String
        Dim oStartSegment As MSXML2.IXMLDOMElement

        ' Working copies: the name is changed between passes, and every pass climbs again from the
        ' same starting node.
        sFindAppearance = sVariable
        oStartSegment = oSegment

        ' The searchstring is a combination of node.element
        ' Find the variable information in the mapping file
        For iAppearance = 0 To lNoOfAppearence
            ' Splits at the first slash, e.g. "batch/ref_bank" gives "batch" and "ref_bank"; a
            ' name without a slash makes Left get a length of -1 and raise.
            sBatchVariable = VB.Left(sFindAppearance, InStr(1, sFindAppearance, "/") - 1)
            sBatchElement = VB.Right(sFindAppearance, Len(sFindAppearance) - InStr(1, sFindAppearance, "/"))
            nodVariableMapping = oEDIMapping.selectSingleNode(sBatchVariable)
            If Not (nodVariableMapping Is Nothing) Then
                nodVariableMapping = nodVariableMapping.selectSingleNode(sBatchElement)
            End If
            If (nodVariableMapping Is Nothing) Then
                sReturn = ""
                Exit For
            Else
                ' A positive level climbs that many parents; 0 and negative levels leave oSegment
                ' where it started, so the loop below does not run.
                iLevel = CInt(nodVariableMapping.getAttribute("level"))
                oSegment = oStartSegment
                For i = 1 To iLevel

                    ' Each GROUP passed on the way up overwrites these, so the last GROUP reached
                    ' decides the index and group number.
                    If oSegment.nodeName = "GROUP" Then
                        sGroupIndex = CStr(oSegment.getAttribute("index"))
                        iGroupNum = CShort(oSegment.getAttribute("group"))
                    End If
                    oSegment = oSegment.parentNode
                Next i
                ' Extract TAGGROUP and TAG for current Variable From Mapping-XML
                sGroup = CStr(nodVariableMapping.getAttribute("group"))
                sSegment = CStr(nodVariableMapping.getAttribute("segment"))
                sTagGroup = CStr(nodVariableMapping.getAttribute("taggroup"))
                sTag = CStr(nodVariableMapping.getAttribute("tag"))
                ' The "line" attribute is the 1-based position of the wanted match among all
                ' matching T elements.
                sElement = CStr(nodVariableMapping.getAttribute("line"))

                ' NEW 07.05.98
                sqTagGroup = CStr(nodVariableMapping.getAttribute("qtaggroup"))
                ' Qualifier tag group and tag: the wanted tag group is the one whose qualifier tag
                ' equals one of the values listed under the mapping node's first child.
                sqTag = CStr(nodVariableMapping.getAttribute("qtag"))
                'END NEW

                ' For the given Variable, loop through all tagvalue until appropriate value is found.
                i = -1

                ' The first child of the mapping node must exist. Forcing y from 0 to 1 makes the
                ' loop run once per listed qualifier (i = 0, 1, 2 for three), and once with i = 0
                ' when none are listed.
                For y = 0 To nodVariableMapping.childNodes.Item(0).childNodes.length  ' 27.01.2010 Added y
                    If y = 0 Then
                        y = 1
                    End If
                    i = i + 1
                    sFind = ""
                    ' NEW 07.05.98

                    If iLevel > 0 Then ' Level 1=Claim, find specific groupnumber
                        ' When the ancestor GROUP has the mapped group number, its index pins the
                        ' exact occurrence, e.g. group "11", index "2" gives "GROUP[@group = ' 11'
                        ' and @index = '2']/"; the text after the opening quote is compared as
                        ' built, space included.
                        If Val(sGroup) = iGroupNum Then
                            sFind = "GROUP[@group = ' "
                            sFind = sFind & sGroup & "' and @index = '" & sGroupIndex & "']/"
                        Else
                            sFind = "GROUP[@group = ' "
                            sFind = sFind & sGroup & "']/"
                        End If
                    ElseIf iLevel = -2 Then ' Looking for a GROUP inside a GROUP, use parentgroup ( FI)
                        ' Level -2 nests the wanted group under the group named by the mapping's
                        ' parentgroup attribute.
                        sFind = "GROUP[@group = ' "
                        sFind = sFind & nodVariableMapping.getAttribute("parentgroup") & "']/"
                        sFind = sFind & "GROUP[@group = ' "
                        sFind = sFind & sGroup & "']/"
                    ElseIf iLevel = 0 Then ' find Batch
                        ' Level 0=Batch, no need for specific groupnumber
                    Else 'We're not looking in level 0 = Batch or level 1= Payment (avp204)
                        ' Any negative level other than -2 gets the group prefix without an index.
                        sFind = "GROUP[@group = ' "
                        sFind = sFind & sGroup & "']/"
                    End If

                    ' Forms e.g. "RFF/TG010[T1153= 'ACD']" from segment RFF, qtaggroup 010, qtag
                    ' 1153 and qualifier ACD; with group 11 this is exactly the string tested
                    ' below.
                    sFind = sFind & sSegment & "/TG"
                    If nodVariableMapping.childNodes.Item(0).hasChildNodes Then
                        sFind = sFind & sqTagGroup & "[T" & sqTag & "= '" & nodVariableMapping.childNodes.Item(0).childNodes.Item(i).nodeTypedValue & "']"
                    Else
                        sFind = sFind & sTagGroup
                    End If ' has childnodes


                    ' Searched relative to the node reached after climbing, not the caller's
                    ' original node.
                    nodTagGroup = oSegment.selectSingleNode(sFind)
                    If Not (nodTagGroup Is Nothing) Then
                        ' 09.02.2009 - New test, batch and ref_bank
                        If sBatchVariable = "batch" And sBatchElement = "ref_bank" Then 'Batch ref
                            ' In these two cases a match with a single child does not stop the
                            ' search, so the next qualifier is tried; if none qualifies,
                            ' nodTagGroup keeps the result of the last pass.
                            If nodTagGroup.childNodes.length > 1 Then
                                ' Take the one with T1153=ACD
                                Exit For
                            End If
                        ElseIf sFind = "GROUP[@group = ' 11']/RFF/TG010[T1153= 'ACD']" Then
                            ' 28.09.2011 - Added test for Claim_type (Incoming)
                            If nodTagGroup.childNodes.length > 1 Then
                                ' Take the one with T1153=ACD
                                Exit For
                            End If
                        Else
                            ' Tagvalues found, exit for-loop
                            Exit For
                        End If
                    End If
                Next y

                ' NEW 07.05.98
                If Not (nodTagGroup Is Nothing) Then
                    ' FTX climbs two levels (tag group, segment, its container) and searches all
                    ' descendants, so every FTX under that container contributes text.
                    If sSegment = "FTX" Then
                        nodTagGroup = CType(CType(nodTagGroup.parentNode, MSXML2.IXMLDOMElement).parentNode, MSXML2.IXMLDOMElement)
                        sFind = ".//"
                    Else
                        nodTagGroup = CType(nodTagGroup.parentNode, MSXML2.IXMLDOMElement)
                        sFind = ""
                    End If


                    ' E.g. taggroup "010" and tag "4440" give "TG010/T4440".
                    sFind = sFind & "TG" & sTagGroup & "/T" & sTag
                    xmlEDIElements = nodTagGroup.selectNodes(sFind)

                    ' Cleared only while further appearances remain; on the last pass sReturn
                    ' keeps what it held.
                    If xmlEDIElements.length = 0 Then 'Could not find element
                        If iAppearance < lNoOfAppearence Then
                            sReturn = ""
                        End If
                    Else
                        ' The 1-based position must exist, e.g. line "2" with one match gives an
                        ' empty string.
                        If xmlEDIElements.length < CInt(sElement) Then
                            sReturn = ""
                        Else

                            ' Each match is cut or space-padded to exactly 70 characters and
                            ' joined, e.g. "AB" and an 80-character text give 140 characters.
                            If sSegment = "FTX" Then
                                sReturn = ""
                                For x = 0 To xmlEDIElements.length - 1
                                    If Len(xmlEDIElements.Item(x).nodeTypedValue) > 69 Then
                                        sReturn = sReturn & VB.Left(xmlEDIElements.Item(x).nodeTypedValue, 70)
                                    Else
                                        sReturn = sReturn & xmlEDIElements.Item(x).nodeTypedValue & Space(70 - Len(xmlEDIElements.Item(x).nodeTypedValue))
                                    End If
                                Next x
                            Else  ' 28.03.2007 Note that we can add qualifiers here in the future, and support several fields for same level!

                                ' Take the sElement, not the first given Appearance
                                sReturn = xmlEDIElements.Item(Val(sElement) - 1).nodeTypedValue
                                ' If DTM, get the "raw" date and check formatcode
                                If sSegment = "DTM" Then
                                    ' Get the T2379-element related to this TG010
                                    sSearchString = ""
                                    ' The format code is first sought from oSegment, with the
                                    ' group prefix for positive levels; if that fails, it is
                                    ' sought under the node the value was read from.
                                    If iLevel > 0 Then
                                        sSearchString = "GROUP[@group = ' "
                                        sSearchString = sSearchString & sGroup & "']/"
                                    End If
                                    sSearchString = sSearchString & sSegment & "/TG010/T2379"

                                    nodeDate = oSegment.selectSingleNode(sSearchString)
                                    If (nodeDate Is Nothing) Then
                                        sSearchString = "TG010/T2379"
                                        nodeDate = nodTagGroup.selectSingleNode(sSearchString)
                                    End If
                                    ' Get the date and check what formatcode comes from data ( and force 8 character-date)
                                    ' NOTE!! Parameter is SENT BY REFERENCE!
                                    If Not (nodeDate Is Nothing) Then
                                        ' A result is only converted when a format code was found;
                                        ' otherwise the raw value is returned.
                                        sReturn = FindDateFormat(sReturn, nodeDate.nodeTypedValue)
                                    End If
                                End If

                            End If
                        End If
                    End If


                Else
                    ' NOTHING in node found!
                    sReturn = ""
                End If


                ' Leave loop between avtalegiro and remittance if value is found for avtalegiro.
                ' Remittance must have a value if avtalegiro value is empty, this is an OR-construction

                If Len(sReturn) Then
                    ' A non-empty value ends the passes; an empty one moves on to the next
                    ' fallback name.
                    Exit For 'Values found exit for loop
                Else
                    If iAppearance = 0 Then
                        ' Str puts a leading space before positive numbers, hence Trim;
                        ' "batch/ref_bank" becomes "batch/ref_bank1", and later passes replace
                        ' that last character, giving "batch/ref_bank2".
                        sFindAppearance = sFindAppearance & Trim(Str(iAppearance + 1))
                    Else
                        sFindAppearance = VB.Left(sFindAppearance, Len(sFindAppearance) - 1) & Trim(Str(iAppearance + 1))
                    End If
                End If

            End If
        Next iAppearance

        GetPropValue = sReturn


    End Function
    ''' <summary>
    ''' Normalizes a DTM value by its format code: 102 passes it through, while 203 and 204 keep the
    ''' first 8 characters, e.g. "123456789012" gives "12345678". Any other code only shows a
    ''' critical message box.
    ''' </summary>
    Private Function FindDateFormat(ByRef sDate As String, ByRef sFormat As String) As String
        Select Case sFormat
            Case "102"
                FindDateFormat = sDate
            Case "203"
                FindDateFormat = VB.Left(sDate, 8)
            Case "204"
                FindDateFormat = VB.Left(sDate, 8)
            Case Else
                ' Unknow type of *date
                MsgBox("Unknown date/time-format: " & sFormat & vbCrLf & "Date/time = " & sDate, MsgBoxStyle.Critical, "DATE ERROR")
        End Select
    End Function
    ''' <summary>
    ''' Fills aTagsettings from the TAGS children, one entry per child, and returns True after the
    ''' last sibling is read.
    ''' </summary>
    Function InitTagSettingsArray(ByRef mrXMLTagSettings As MSXML2.DOMDocument40) As Boolean
        Dim oTagElement As MSXML2.IXMLDOMElement
        Dim iPosition As Integer
        Dim bReturnValue As Boolean = False

        ' The document needs a TAGS element with at least one child; a missing first child makes
        ' the first nodeName call fail.
        oTagElement = mrXMLTagSettings.documentElement.selectSingleNode("//TAGS").firstChild
        Do
            ' The last four characters of the element name are the tag number, e.g. "T1153" gives
            ' 1153; characters that are not digits give 0 through Val.
            iPosition = CInt(Val(VB.Right(oTagElement.nodeName, 4)))
            aTagsettings(1, iPosition) = CShort(Val(oTagElement.getAttribute("numeric")))
            aTagsettings(2, iPosition) = CShort(Val(oTagElement.getAttribute("maxlength")))
            oTagElement = oTagElement.nextSibling
            If oTagElement Is Nothing Then
                bReturnValue = True
                Exit Do
            End If
        Loop

        InitTagSettingsArray = bReturnValue

    End Function
    ''' <summary>
    ''' Checks one value against its tag's rules and raises a numbered error carrying group, file,
    ''' LIN and SEQ counters, segment, tag and value for any failure; it returns True when the value
    ''' passes.
    ''' </summary>
    Private Function CheckSettings(ByRef iTagNumber As Short, ByRef sValue As String, ByRef sSegmentName As String, ByRef lLINCounter As Integer, ByRef lSEQCounter As Integer, ByRef sFilename As String, ByRef eleTagElement As MSXML2.IXMLDOMElement, ByRef iEscapeCharAdded As Short, ByRef sGroupNumber As String) As Boolean
        Dim i As Integer
        Dim bReturnValue As Boolean
        Dim bIncreaseDataElementLen As Boolean
        Dim sAllowedLength As String
        Dim bIncreaseAllowed As Boolean

        ' A zero maximum length also covers tags absent from the tag settings, so any such tag
        ' raises here.
        If aTagsettings(2, iTagNumber) = 0 Then
            ' Tagsettings is not initialized!
            Err.Raise(vbObjectError + 15041, , LRS(15041, "T" & Str(iTagNumber), Nothing, Nothing) & vbCrLf & LRS(15038, sGroupNumber, Nothing, Nothing) & vbCrLf & LRS(15030, sFilename, Nothing, Nothing) & vbCrLf & LRS(15031, Str(lLINCounter), Nothing, Nothing) & vbCrLf & LRS(15032, Str(lSEQCounter), Nothing, Nothing) & vbCrLf & LRS(15036, sSegmentName, Nothing, Nothing) & vbCrLf & LRS(15035, sValue, Nothing, Nothing))
        End If

        bReturnValue = True

        ' Flag 1 makes vbIsNumeric test the value against the listed characters, and a rejection
        ' raises error 15042.
        If aTagsettings(1, iTagNumber) = 1 Then
            '1 is numeric, check if value si numeric
            If Not vbIsNumeric(sValue, "01234567890,.-") Then
                Err.Raise(vbObjectError + 15042, , LRS(15042, Nothing, Nothing, Nothing) & vbCrLf & LRS(15038, sGroupNumber, Nothing, Nothing) & vbCrLf & LRS(15030, sFilename, Nothing, Nothing) & vbCrLf & LRS(15031, Str(lLINCounter), Nothing, Nothing) & vbCrLf & LRS(15032, Str(lSEQCounter), Nothing, Nothing) & vbCrLf & LRS(15036, sSegmentName, Nothing, Nothing) & vbCrLf & LRS(15034, "T" & Str(iTagNumber), Nothing, Nothing) & vbCrLf & LRS(15035, sValue, Nothing, Nothing))
                bReturnValue = False
            End If
        End If

        If bReturnValue Then
            ' Escape characters kept in the value do not count against the limit, e.g. maximum 35,
            ' two escapes and 37 characters passes.
            If Len(sValue) > (aTagsettings(2, iTagNumber) + iEscapeCharAdded) Then
                ' Check if we can allow lengths for this datatype
                bIncreaseDataElementLen = False
                sAllowedLength = ""
                bIncreaseAllowed = False
                ' The attribute list is scanned first, so allowedlength is read only when present.
                For i = 0 To eleTagElement.attributes.length - 1
                    If eleTagElement.attributes.Item(i).nodeName = "allowedlength" Then
                        bIncreaseAllowed = True
                        Exit For
                    End If
                Next i
                ' With maximum 35 and allowedlength 70, a 50-character value is accepted and an
                ' 80-character value raises.
                If bIncreaseAllowed Then
                    sAllowedLength = CStr(eleTagElement.getAttribute("allowedlength"))
                    ' Er avviket godtakbart?
                    If Len(sValue) > Val(sAllowedLength) + iEscapeCharAdded Then
                        ' NO, Too long!
                        ' legger inn verdien fra allowedlength i arrayet
                        aTagsettings(2, iTagNumber) = CShort(Val(sAllowedLength))
                        ' The stored maximum is replaced by allowedlength before raising; the
                        ' error text reports it, and the new value stays in module state for later
                        ' calls with this tag.
                        bIncreaseDataElementLen = True
                    End If
                Else
                    bIncreaseDataElementLen = True
                End If

                If bIncreaseDataElementLen Then
                    ' Too long element
                    Err.Raise(vbObjectError + 15043, , LRS(15043, Str(aTagsettings(2, iTagNumber)), Nothing, Nothing) & vbCrLf & LRS(15038, sGroupNumber, Nothing, Nothing) & vbCrLf & LRS(15030, sFilename, Nothing, Nothing) & vbCrLf & LRS(15031, Str(lLINCounter), Nothing, Nothing) & vbCrLf & LRS(15032, Str(lSEQCounter), Nothing, Nothing) & vbCrLf & LRS(15036, sSegmentName, Nothing, Nothing) & vbCrLf & LRS(15034, "T" & Str(iTagNumber), Nothing, Nothing) & vbCrLf & LRS(15035, sValue, Nothing, Nothing))
                    bReturnValue = False
                Else
                    bReturnValue = True
                End If


            Else
                bReturnValue = True
            End If
        End If

        CheckSettings = bReturnValue

    End Function
    ''' <summary>
    ''' Splits a raw segment into a 4 x n array: row 0 the data element counter, row 1 the position
    ''' inside it, row 2 the text, row 3 its escape count, followed by a closing column of "-1".
    ''' sSegString is ByRef and may be shortened.
    ''' </summary>
    Private Function BuildArray(ByRef sSegString As String, ByRef bRemoveEscapeChar As Boolean) As String(,)
        Dim iArrayCounter As Short = 0
        Dim iTagCounter As Short = 1
        Dim iTagGroupCounter As Short = 0
        Dim x As Short
        Dim aSegmentArray(,) As String
        Dim sChar As String
        Dim iStart As Short = 0
        Dim iPosCounter As Short
        Dim bStartCharFound As Boolean
        Dim bMOA As Boolean
        Dim iDecimalPoint As Short
        Dim iNoOfEscapeChar As Short = 0

        bStartCharFound = False
        sChar = ""
        iPosCounter = 0
        bMOA = False

        If VB.Left(sSegString, 3) = "MOA" Then
            bMOA = True
        End If

        ' Scanning starts right after the segment tag; the upper bound is evaluated once, before
        ' any escape removal.
        For x = CShort(sSegmentLen + 1) To CShort(Len(sSegString))
            sChar = Mid(sSegString, x, 1)
            iPosCounter = iPosCounter + 1
            Select Case sChar
                ' Escape is tested first, so a character after it is never read as a separator.
                Case sEscapeChar
                    If bRemoveEscapeChar Then
                        ' Removing the escape shortens the caller's string and slides the next
                        ' character into position x, which Next then steps over, so an escaped
                        ' separator stays data.
                        sSegString = VB.Left(sSegString, x - 1) & VB.Right(sSegString, Len(sSegString) - x)
                    Else
                        ' Keeps the escape, steps over the next character and counts it so
                        ' CheckSettings can allow for it.
                        x = x + 1  ' this is ok, if EscapeChar is last char in string we´ll get error
                        iPosCounter = iPosCounter + 1
                        iNoOfEscapeChar = iNoOfEscapeChar + 1
                    End If
                Case sElementSep
                    ' The first separator after the tag only marks where data starts. iPosCounter
                    ' 1 means an empty element, which is not stored, but the counters still
                    ' advance, so later positions stay correct.
                    If bStartCharFound Then
                        If Not iPosCounter = 1 Then
                            'error when elementsep after groupsep
                            aSegmentArray = AppendItem(iArrayCounter, iTagGroupCounter, iTagCounter, Mid(sSegString, iStart, iPosCounter - 1), aSegmentArray, iNoOfEscapeChar)
                            iArrayCounter = iArrayCounter + 1
                            iNoOfEscapeChar = 0
                        End If
                    End If
                    bStartCharFound = True
                    iStart = x + 1
                    iPosCounter = 0
                    iTagCounter = iTagCounter + 1
                ' Starts a new data element: position resets to 1. E.g. "+9:1500,50'" with "+"
                ' here and ":" as element separator gives (1,1,"9") and (1,2,"1500,50").
                Case sGroupSep
                    If bStartCharFound Then
                        If Not iPosCounter = 1 Then
                            aSegmentArray = AppendItem(iArrayCounter, iTagGroupCounter, iTagCounter, Mid(sSegString, iStart, iPosCounter - 1), aSegmentArray, iNoOfEscapeChar)
                            iArrayCounter = iArrayCounter + 1
                            iNoOfEscapeChar = 0
                        End If
                    End If
                    bStartCharFound = True
                    iStart = x + 1
                    iPosCounter = 0
                    iTagCounter = 1
                    iTagGroupCounter = iTagGroupCounter + 1
                ' The terminator stores the pending value and ends the scan; text after the last
                ' separator with no terminator is not stored.
                Case sSegmentSep
                    If bStartCharFound Then
                        If Not iPosCounter = 1 Then
                            aSegmentArray = AppendItem(iArrayCounter, iTagGroupCounter, iTagCounter, Mid(sSegString, iStart, iPosCounter - 1), aSegmentArray, iNoOfEscapeChar)
                            iArrayCounter = iArrayCounter + 1
                            iNoOfEscapeChar = 0
                        End If
                    End If
                    Exit For

            End Select
        Next x
        ' Add 1 elements to array, expand array
        ReDim Preserve aSegmentArray(3, UBound(aSegmentArray, 2) + 1)
        ' Closing column marks the end for CheckSegment, which skips it; row 3 of this column is
        ' left unset.
        aSegmentArray(0, UBound(aSegmentArray, 2)) = "-1"
        aSegmentArray(1, UBound(aSegmentArray, 2)) = "-1"
        aSegmentArray(2, UBound(aSegmentArray, 2)) = "-1"

        ' In MOA, position 2 of any data element is rewritten with two implied decimals: "1500"
        ' gives "150000", "1500,5" gives "150050" and "1500,50" gives "150050".
        If bMOA Then
            For x = 0 To UBound(aSegmentArray, 2)
                If aSegmentArray(1, x) = "2" Then
                    iDecimalPoint = InStr(1, aSegmentArray(2, x), sDecimalSep)
                    If iDecimalPoint = 0 Then
                        aSegmentArray(2, x) = aSegmentArray(2, x) & "00"
                    ElseIf Len(aSegmentArray(2, x)) - iDecimalPoint = 2 Then
                        aSegmentArray(2, x) = Replace(aSegmentArray(2, x), sDecimalSep, "")
                    ElseIf Len(aSegmentArray(2, x)) - iDecimalPoint = 1 Then
                        aSegmentArray(2, x) = Replace(aSegmentArray(2, x), sDecimalSep, "") & "0"
                    ElseIf Len(aSegmentArray(2, x)) - iDecimalPoint = 3 Then
                        ' For some managers have ,000 for zero amounts
                        If Right(aSegmentArray(2, x), 1) = "0" Then
                            ' Three decimals are accepted only when the last is 0, e.g. "0,000"
                            ' gives "000"; otherwise a parse error message is shown.
                            aSegmentArray(2, x) = Left(aSegmentArray(2, x), Len(aSegmentArray(2, x)) - 1)
                            aSegmentArray(2, x) = Replace(aSegmentArray(2, x), sDecimalSep, "")
                        Else
                            MsgBox("ERROR in amount", MsgBoxStyle.Critical, "PARSE ERROR")
                        End If
                    Else
                        MsgBox("ERROR in amount", MsgBoxStyle.Critical, "PARSE ERROR")
                    End If
                End If
            Next x

        End If
        BuildArray = VB6.CopyArray(aSegmentArray)

    End Function

    ''' <summary>
    ''' Splits sSegment into its values and names each after its mapping node nodSegment: value t
    ''' of data element g is the t-th T element under TG(g*10), e.g. TG010/T1153. Every value is
    ''' checked against the tag settings, and a currency code (T6345) against nodValidCurrencyCodes
    ''' when that list is given. The values are kept for GetSegmentInfo as 3 x n: TG name, T name
    ''' and value; values the mapping has no element for are left out. Faults are raised.
    ''' </summary>
    Public Function CheckSegment(ByRef sSegment As String, ByRef nodSegment As MSXML2.IXMLDOMElement, ByRef lLINCounter As Integer, ByRef lSEQCounter As Integer, ByRef sFilename As String, ByRef nodValidCurrencyCodes As MSXML2.IXMLDOMElement, ByRef bRemoveEscapeChar As Boolean) As Boolean
        Dim aValues(,) As String
        Dim nodTagGroup As MSXML2.IXMLDOMElement
        Dim nodTag As MSXML2.IXMLDOMElement
        Dim sTagGroupName As String
        Dim iTagNumber As Short
        Dim iEscapeChars As Short
        Dim iCount As Integer = -1
        Dim x As Integer
        Dim i As Integer
        Dim bFound As Boolean

        aValues = BuildArray(sSegment, bRemoveEscapeChar)
        ' Reset to an empty 3 x 0 array, so a segment with no mapped values yields no columns; if
        ' an error is raised midway, columns added so far stay.
        aSegmentInfo = New String(2, -1) {}
        For x = 0 To UBound(aValues, 2)
            If aValues(0, x) <> "-1" Then
                ' Data element 1 maps to "TG010" and 2 to "TG020".
                sTagGroupName = "TG" & VB6.Format(Val(aValues(0, x)) * 10, "000")
                nodTagGroup = nodSegment.selectSingleNode(sTagGroupName)
                If Not nodTagGroup Is Nothing Then
                    ' Positions beyond the tag group's children are skipped; position is 1-based
                    ' into childNodes.
                    If nodTagGroup.childNodes.length >= Val(aValues(1, x)) Then
                        nodTag = nodTagGroup.childNodes.item(CInt(Val(aValues(1, x))) - 1)
                        iTagNumber = CShort(Val(VB.Right(nodTag.nodeName, 4)))
                        iEscapeChars = CShort(Val(aValues(3, x)))
                        ' The returned flag is ignored; failures arrive as raised errors. The tag
                        ' group name fills the group number in error texts.
                        CheckSettings(iTagNumber, aValues(2, x), nodSegment.nodeName, lLINCounter, lSEQCounter, sFilename, nodTag, iEscapeChars, sTagGroupName)
                        If iTagNumber = 6345 And Not nodValidCurrencyCodes Is Nothing Then
                            If nodValidCurrencyCodes.hasChildNodes Then
                                bFound = False
                                For i = 0 To nodValidCurrencyCodes.childNodes.length - 1
                                    ' A currency code matches either a child's element name or its
                                    ' text.
                                    If nodValidCurrencyCodes.childNodes.item(i).nodeName = aValues(2, x) Or nodValidCurrencyCodes.childNodes.item(i).text = aValues(2, x) Then
                                        bFound = True
                                        Exit For
                                    End If
                                Next i
                                If Not bFound Then
                                    Err.Raise(vbObjectError + 15044, , LRS(15044, aValues(2, x), Nothing, Nothing) & vbCrLf & LRS(15030, sFilename, Nothing, Nothing) & vbCrLf & LRS(15031, Str(lLINCounter), Nothing, Nothing) & vbCrLf & LRS(15032, Str(lSEQCounter), Nothing, Nothing) & vbCrLf & LRS(15036, nodSegment.nodeName, Nothing, Nothing))
                                End If
                            End If
                        End If
                        iCount = iCount + 1
                        ' Grows by one column per accepted value, keeping earlier columns.
                        ReDim Preserve aSegmentInfo(2, iCount)
                        aSegmentInfo(0, iCount) = sTagGroupName
                        aSegmentInfo(1, iCount) = nodTag.nodeName
                        aSegmentInfo(2, iCount) = aValues(2, x)
                    End If
                End If
            End If
        Next x

        CheckSegment = True

    End Function
    ''' <summary>
    ''' Returns a copy, so changes by the caller do not alter module state.
    ''' </summary>
    Public Function GetSegmentInfo() As String(,)
        GetSegmentInfo = VB6.CopyArray(aSegmentInfo)
    End Function
    ''' <summary>
    ''' iArrayCounter is the new last column index, so ReDim Preserve grows the array by one column.
    ''' Str adds a leading space to non-negative numbers, hence Trim; the copy returned is assigned
    ''' back by BuildArray.
    ''' </summary>
    Private Function AppendItem(ByRef iArrayCounter As Short, ByRef iTagGroupCounter As Short, ByRef iTagCounter As Short, ByRef sElement As String, ByRef aSegmentArray(,) As String, ByRef iNoOfEscapeChar As Short) As String(,)

        ReDim Preserve aSegmentArray(3, iArrayCounter)
        aSegmentArray(0, iArrayCounter) = Trim(Str(iTagGroupCounter))
        aSegmentArray(1, iArrayCounter) = Trim(Str(iTagCounter))
        aSegmentArray(2, iArrayCounter) = sElement
        aSegmentArray(3, iArrayCounter) = Trim(Str(iNoOfEscapeChar))
        AppendItem = VB6.CopyArray(aSegmentArray)

    End Function
    ''' <summary>
    ''' True only when the inuse attribute equals "1".
    ''' </summary>
    Public Function InUse(ByRef nodElement As MSXML2.IXMLDOMElement) As Boolean

        If nodElement.getAttribute("inuse") = "1" Then
            InUse = True
        Else
            InUse = False
        End If

    End Function
    ''' <summary>
    ''' An element counts as mandatory only when both mandatory and inuse equal "1", so elements not
    ''' in use are never mandatory.
    ''' </summary>
    Public Function Mandatory(ByRef nodElement As MSXML2.IXMLDOMElement) As Boolean

        If nodElement.getAttribute("mandatory") = "1" Then
            If nodElement.getAttribute("inuse") = "1" Then
                Mandatory = True
            Else
                Mandatory = False
            End If
        Else
            Mandatory = False
        End If

    End Function

End Module
