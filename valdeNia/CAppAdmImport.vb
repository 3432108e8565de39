' Parses an EDIFACT interchange text file segment by segment and builds an XML tree under an
' EDIFACT root, checking each segment against a mapping held by a CEdiSettingsImport object. Init
' must run first: it loads the settings, opens the file as a text stream and resets the document.
' ParseFile attaches the first UNB element to childNodes.item(1), so one node, such as the
' processing instruction from CreateProcessingInstruction, has to come before the root when
' ParseFile is called. ParseFile drives nested loops over interchanges (UNB to UNZ), functional
' groups (UNG to UNE) and messages (UNH to UNT), taking raw segments from GetSegment. GetSegment
' keeps a buffer between calls and switches separators when it meets a UNA segment. Reference
' numbers from each header are kept in the settings object and compared with the matching trailer,
' and callers follow the work through the HeadingsRead and ProgressUpdated events.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports MSXML2
Imports Scripting
''' <summary>
''' Registers the class for COM clients under this ProgId, so it can be created by name.
''' </summary>
<System.Runtime.InteropServices.ProgId("CAppAdmImport_NET.CAppAdmImport")>
Public Class CAppAdmImport

    ''' <summary>
    ''' Full path of the input file. OpenEDIFile uses it for both the size lookup and the open, and
    ''' it is put into the error texts raised by ParseFile.
    ''' </summary>
    Private msEDIFilePath As String
    ''' <summary>
    ''' Created in Init and set to Nothing in ParseFile's Finally block, so a parsed instance needs
    ''' Init again before it can open a file.
    ''' </summary>
    Private oFs As FileSystemObject
    ''' <summary>
    ''' Text stream over the input file. GetUNASegment and GetSegment read from it, and ParseFile
    ''' closes it whether or not parsing succeeds.
    ''' </summary>
    Private mrStreamEDI As Scripting.TextStream
    ''' <summary>
    ''' Passed as the format argument of OpenTextFile, so it selects how the file's characters are
    ''' decoded.
    ''' </summary>
    Private miCharacterSet As Short
    ''' <summary>
    ''' Set by GetSegment only when it meets a blank segment after the stream is exhausted. The
    ''' message-body loop in ParseFile stops on it.
    ''' </summary>
    Private bAtEndOfStream As Boolean
    'lSizeImportfile holds the original size of the file
    Private lSizeImportfile As Integer
    'lCharactersReadSoFar keeps track of how far we have come in the file
    Private lCharactersReadSoFar As Integer
    'this variable is used to update the progressbar only after reading 10.000 characters - every time
    Private lCharctersReadUpTo10000 As Integer
    ''' <summary>
    ''' Message type name. CONTRL and COACSU skip the LIN count check and the CNT element, and
    ''' COACSU looks up UNT one GROUP deeper in the mapping.
    ''' </summary>
    Private sFormatIn As String
    ''' <summary>
    ''' CURCODES node from the settings document, passed to every CheckSegment call.
    ''' </summary>
    Private nodValidCurrencyCodes As IXMLDOMElement
    ''' <summary>
    ''' Output document. Init replaces its content with an empty EDIFACT root before each parse.
    ''' </summary>
    Private mrXmlDoc As DOMDocument40 = New DOMDocument40
    Private msXmlOutputPath As String
    ''' <summary>
    ''' Holds the expected-segment pointer (CurrentElement), the counters and the stored reference
    ''' numbers that ParseFile reads and writes between segments.
    ''' </summary>
    Private mrEDISettingsImport As CEdiSettingsImport = New CEdiSettingsImport
    ''' <summary>
    ''' Separators used by GetSegment. The constructor sets the segment separator to a quote,
    ''' GetUNASegment sets all five from a UNA header, ParseFile then overwrites them with the
    ''' mapping file's values, and any later UNA segment sets them again.
    ''' </summary>
    Dim sSegmentSep As String
    Dim sEscapeChar As String
    Dim sDecimalSep As String
    Dim sGroupSep As String
    Dim sElementSep As String
    Dim lSegmentLength As Integer
    ''' <summary>
    ''' When set, GetSegment reads line by line and joins the lines back together, instead of
    ''' reading fixed blocks of characters.
    ''' </summary>
    Dim bTransmittedFromFDByRJE As Boolean
    ''' <summary>
    ''' Special-treatment key from Init. The two GARNOTO_K90 values allow other text before the UNA
    ''' header.
    ''' </summary>
    Dim sSpecial As String
    ''' <summary>
    ''' Last raw segment returned by the reader, exposed through LastSegment so callers can see
    ''' where parsing stopped.
    ''' </summary>
    Dim sLastSegment As String

    ''' <summary>
    ''' Raised once per message header, with the whole document built so far.
    ''' </summary>
    Public Event HeadingsRead(ByVal domHeaderDoc As DOMDocument40)
    ''' <summary>
    ''' Carries a percentage from 0 to 50. Reading covers the first half of the import, and
    ''' ParseFile raises exactly 50 when it succeeds.
    ''' </summary>
    Public Event ProgressUpdated(ByVal dblProgressPercentage As Double)

    Private miCurGroup As Short

    ''' <summary>
    ''' Bank passed to the settings object before the separators are set up.
    ''' </summary>
    Private eBank As BabelFiles.Bank

    Public ReadOnly Property XMLDoc() As DOMDocument40
    Get
        XMLDoc = mrXmlDoc
    End Get
    End Property
    Public ReadOnly Property LastSegment() As String
        Get
            LastSegment = sLastSegment
        End Get
    End Property

    Public ReadOnly Property EDIFilePath() As String
        Get
            EDIFilePath = msEDIFilePath
        End Get
    End Property

    Public WriteOnly Property TransmittedFromFDByRJE() As Boolean
        Set(ByVal Value As Boolean)
            bTransmittedFromFDByRJE = Value
        End Set
    End Property
    Public WriteOnly Property FormatIn() As String
        Set(ByVal Value As String)
            sFormatIn = Value
        End Set
    End Property

    Public WriteOnly Property BankByCode() As BabelFiles.Bank
        Set(ByVal Value As BabelFiles.Bank)
            ' Val gives the numeric value of the enum, which is cast straight back, so the stored
            ' member is the one assigned.
            eBank = CType(Val(Value), BabelFiles.Bank)
        End Set
    End Property
    ''' <summary>
    ''' Creates an element named sName under rParent and returns it. When a segment array is passed,
    ''' it is a 3-by-n array whose rows 0 to 2 hold a subgroup tag, an element tag and a value.
    ''' Consecutive columns with the same subgroup tag share one subgroup element. Example: columns
    ''' (TG010,T0062,A), (TG010,T0065,B) and (TG020,T0068,C) give TG010 holding T0062=A and T0065=B,
    ''' followed by TG020 holding T0068=C. Without an array, a group number above -1 is written as
    ''' group and index attributes.
    ''' </summary>
    Friend Function AddXMLElement(ByRef rParent As IXMLDOMElement, ByRef sName As String, ByRef lGroupNo As Integer, ByRef iGroupIndex As Double, ByVal ParamArray aSegmentInfo() As Object) As IXMLDOMElement
        Dim nodeNewElement As IXMLDOMElement
        Dim nodTemp As IXMLDOMElement
        Dim nodSubElement As IXMLDOMElement = Nothing
        Dim sLast As String
        Dim textNode As IXMLDOMText
        Dim iArrayIndex As Short

        ' -1 only has to differ from the first subgroup tag, so the first column opens a subgroup.
        ' Only the previous tag is remembered, so a tag that returns after a different one opens a
        ' second subgroup.
        sLast = "-1"
        nodeNewElement = mrXmlDoc.createElement(sName)
        rParent.appendChild(nodeNewElement)
        ' UBound of an empty ParamArray is -1, so this branch runs only when an array was passed.
        ' Only aSegmentInfo(0) is read.
        If UBound(aSegmentInfo) > -1 Then
            'create subnodes if array is specifed/non-empty
            For iArrayIndex = 0 To UBound(aSegmentInfo(0), 2)
                'only create one subelement item if this is specified more than once
                If aSegmentInfo(0)(0, iArrayIndex) <> sLast Then
                    nodSubElement = mrXmlDoc.createElement(aSegmentInfo(0)(0, iArrayIndex))
                    nodeNewElement.appendChild(nodSubElement)
                    sLast = aSegmentInfo(0)(0, iArrayIndex)
                End If

                'add elements below the subelements
                nodTemp = mrXmlDoc.createElement(aSegmentInfo(0)(1, iArrayIndex))
                nodSubElement.appendChild(nodTemp)
                ' The value goes into its own text node, so an element whose value is empty still
                ' gets a text child.
                textNode = mrXmlDoc.createNode(tagDOMNodeType.NODE_TEXT, "", "")
                nodTemp.appendChild(textNode)
                textNode.nodeTypedValue = aSegmentInfo(0)(2, iArrayIndex)

            Next iArrayIndex

        Else
            If lGroupNo > -1 Then
                ' Str puts a leading space before non-negative numbers, so group 0 is stored as "
                ' 0". The group-0 search in ParseFile trims the attribute for this reason.
                nodeNewElement.setAttribute("group", Str(lGroupNo))
                nodeNewElement.setAttribute("index", Str(iGroupIndex))
            End If
        End If
        AddXMLElement = nodeNewElement
        Return AddXMLElement

    End Function
    Private Function IsEndOfMessage() As Boolean

    End Function

    ''' <summary>
    ''' Builds the XML tree from the open stream and returns True. Structural and reference
    ''' mismatches are raised as errors with LRS texts rather than returned as False, and the stream
    ''' is closed in the Finally block either way. The message body is placed into nested GROUP
    ''' elements according to the level changes reported by the mapping for each segment.
    ''' </summary>
    Public Function ParseFile() As Boolean
        Dim oCEDIMessage As New CEDIMessage
        ' Looked up once and reused for every segment check.
        nodValidCurrencyCodes = mrEDISettingsImport.XMLDoc.selectSingleNode("//VALUES/CURCODES")
        Dim nodMessageBody As IXMLDOMElement
        Dim sTemp As String
        Dim nodTemp As IXMLDOMElement
        Dim nodTemp2 As IXMLDOMElement
        Dim nodsegment As IXMLDOMElement = Nothing
        Dim bOK As Boolean
        Dim bFunctionalAcknowledgement As Boolean
        Dim iGroupNo As Short
        Dim sLastEdiSegment_GN0 As String
        Dim sSegmentName As String
        Dim sElementStack(,) As String
        Dim lStack_Counter As Integer
        Dim bLoadAndCheckSegment As Boolean
        Dim bGroupChange As Boolean
        Dim bFirstIteration As Boolean
        Dim lLevelChange As Short
        Dim dGroupNo As Double
        Dim dOldGroupNo As Double
        Dim sCNT As String
        ' Counts SEQ segments over the whole file, across all interchanges. The total is written
        ' into the SEQNO element at the end.
        Dim lSEQCount As Integer = 0
        Dim iLevel As Double
        Dim bGroupLoopOK As Boolean

        bFirstIteration = True
        Try
        ' The message helper must initialise before anything is read.
        If Not oCEDIMessage.Init(Me, mrXmlDoc, mrEDISettingsImport) Then
            Err.Raise(vbObjectError + 15006, , LRS(15006))
        End If

        ' Reads the first segment. For a UNA header this also sets the separators from its nine
        ' characters.
        sTemp = GetUNASegment()
        sLastSegment = sTemp

        ' For these two special inputs, everything before the first "UNA:+" is cut off, and the
        ' file is rejected if that text is absent.
        If (sSpecial = "GARNOTO_K90" Or sSpecial = "GARNOTO_K90NY") Then
            If InStr(1, sTemp, "UNA:+", CompareMethod.Text) > 0 Then
                sTemp = Mid(sTemp, InStr(1, sTemp, "UNA:+", CompareMethod.Text))
            Else
                Err.Raise(vbObjectError + 15007, , LRS(15007, msEDIFilePath))
            End If
        End If


        ' The file has to start with UNA or UNB. "ERROR" means the reader failed.
        If sTemp = "ERROR" Then
            Err.Raise(vbObjectError + 15008, , LRS(15008, msEDIFilePath))
        ElseIf Left(sTemp, 3) <> "UNA" And Left(sTemp, 3) <> "UNB" Then
            'error in UNA-segment
            Err.Raise(vbObjectError + 15007, , LRS(15007, msEDIFilePath))
        End If

        If oCEDIMessage Is Nothing Then
            'Error in loading of segment-description
            Err.Raise(vbObjectError + 15009, , LRS(15009))
        Else
            ' The UNA text is passed into the header. A file that starts directly with UNB passes
            ' an empty header text.
            If Left(sTemp, 3) = "UNB" Then
                oCEDIMessage.AddXMLHeader("")
            Else
                oCEDIMessage.AddXMLHeader(sTemp)
            End If
        End If

        ' InitStdElements is given the message type, and the bank is passed on before the
        ' separators are set up.
        bOK = mrEDISettingsImport.InitStdElements(sFormatIn)
        mrEDISettingsImport.BankByCode = eBank

        ' The separators come from the mapping settings here. A failure only shows a message box,
        ' and parsing goes on.
        bOK = InitiateSeperators(mrEDISettingsImport.ElementSep, mrEDISettingsImport.SegmentSep, mrEDISettingsImport.GroupSep, mrEDISettingsImport.DecimalSep, mrEDISettingsImport.EscapeChar, mrEDISettingsImport.SegmentLength)

        If Not bOK Then
            MsgBox("Error in setting of seperators. Check the mappingfile", MsgBoxStyle.Critical)
        End If

        ' From here GetSegment uses the mapping file's separators instead of those read from UNA,
        ' until another UNA segment sets them again.
        sSegmentSep = mrEDISettingsImport.SegmentSep
        sEscapeChar = mrEDISettingsImport.EscapeChar
        sDecimalSep = mrEDISettingsImport.DecimalSep
        sGroupSep = mrEDISettingsImport.GroupSep
        sElementSep = mrEDISettingsImport.ElementSep

        bOK = InitTagSettingsArray(mrEDISettingsImport.XMLTagSettings)

        If Not bOK Then
            MsgBox("Error in the initiation of the element-description. Check Tagsettings.XML", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "PARSE ERROR")
        End If

        'Set the max rep. for groups from the mapping file
        If Not mrEDISettingsImport.setGroupMaxRep Then
            'Error in loading of segment-description
            Err.Raise(vbObjectError + 15010, , LRS(15010))
        End If

        ' If the file began with UNA, the UNB segment still has to be read. If it began with UNB,
        ' sTemp already holds it.
        If Left(sTemp, 3) <> "UNB" Then
            sTemp = GetSegment()
            sLastSegment = sTemp

            If sTemp = "ERROR" Then
                Err.Raise(vbObjectError + 15011, , LRS(15011, "UNB", msEDIFilePath))
            End If
        End If

        Dim outerloop As Boolean = True
        ' One pass per interchange. The loop repeats only when the segment after UNZ is UNA or
        ' UNB.
        While outerloop

            mrEDISettingsImport.SetCurrentElement("//GROUPS/UNB")
            ' The mapping pointers are reset so that each interchange is matched from the top.
            bOK = mrEDISettingsImport.ResetPointers
            bGroupLoopOK = True

            ' Every envelope segment follows the same rule. If the mapping node's inuse is 1 and
            ' the segment is missing, mandatory decides between an error and an empty element. A
            ' node that is not in use always produces an empty element.
            If mrEDISettingsImport.CurrentElement.getAttribute("inuse") = 1 Then
                'there is a "UNB"-node in the mapfile
                If Left(sTemp, 3) <> "UNB" Then
                    If mrEDISettingsImport.CurrentElement.getAttribute("mandatory") = 1 Then
                        'Missing mandatory segment
                        Err.Raise(vbObjectError + 15012, , LRS(15012, "UNB", msEDIFilePath))
                    Else
                        ' childNodes.item(1) is taken as the EDIFACT root, which holds only when
                        ' exactly one node comes before it in the document.
                        nodsegment = AddXMLElement(mrXmlDoc.childNodes.item(1), "UNB", -1, -1)
                    End If
                Else
                    nodMessageBody = mrEDISettingsImport.CurrentElement

                    'check whether the segment the same that was expected
                    bOK = CheckSegment(sTemp, nodMessageBody, mrEDISettingsImport.LINCounter, mrEDISettingsImport.SEQCounter, msEDIFilePath, nodValidCurrencyCodes, True)

                    ' The column array for the segment just checked is copied so that an extra
                    ' column can be appended.
                    sElementStack = VB6.CopyArray(GetSegmentInfo)

                    'add the UNB-trailer
                    ReDim Preserve sElementStack(2, UBound(sElementStack, 2) + 1)

                    ' The extra column TGUNBTOTAL/TUNBTOTAL keeps the complete raw UNB text in the
                    ' XML next to its parsed elements.
                    sElementStack(0, UBound(sElementStack, 2)) = "TGUNBTOTAL"
                    sElementStack(1, UBound(sElementStack, 2)) = "TUNBTOTAL"
                    sElementStack(2, UBound(sElementStack, 2)) = sTemp
                    nodsegment = AddXMLElement(mrXmlDoc.childNodes.item(1), "UNB", -1, -1, sElementStack)

                    'get tag valued of UNA-entered fields
                    nodTemp = nodsegment.selectSingleNode("TG050/T0020")
                    ' The interchange reference is kept for comparison with the UNZ trailer.
                    mrEDISettingsImport.InterchangeRefNo = nodTemp.nodeTypedValue

                    sTemp = GetSegment()
                    sLastSegment = sTemp

                    If sTemp = "ERROR" Then
                        Err.Raise(vbObjectError + 15013, , LRS(15013, "UNB", msEDIFilePath))
                    End If
                End If
            Else

                nodsegment = AddXMLElement(mrXmlDoc.childNodes.item(1), "UNB", -1, -1)
            End If

            Dim iggroup0 As Boolean = True
            ' One pass per functional group. The loop repeats while the segment after UNE is UNG.
            While iggroup0 'Ends when no more UNG groups

                mrEDISettingsImport.SetCurrentElement("//GROUPS/UNB/UNG")
                If mrEDISettingsImport.CurrentElement.getAttribute("inuse") = 1 Then
                    'there is a "UNG"-node in the mapfile
                    If Left(sTemp, 3) <> "UNG" Then
                        If mrEDISettingsImport.CurrentElement.getAttribute("mandatory") = 1 Then
                            'Missing mandatory segment
                            Err.Raise(vbObjectError + 15012, , LRS(15012, "UNG", msEDIFilePath))
                        Else
                            'UNG can be reused when not used UNB.UNE...UNG
                            nodsegment = AddXMLElement(nodsegment, "UNG", -1, -1)
                        End If
                    Else
                        nodMessageBody = mrEDISettingsImport.CurrentElement

                        'check whether the segment the same that was expected
                        bOK = CheckSegment(sTemp, nodMessageBody, (mrEDISettingsImport.LINCounter), mrEDISettingsImport.SEQCounter, msEDIFilePath, nodValidCurrencyCodes, True)

                        sElementStack = VB6.CopyArray(GetSegmentInfo)
                        nodsegment = AddXMLElement(nodsegment, "UNG", -1, -1, sElementStack)

                        'get tag valued of UNA-entered fields
                        nodTemp = nodsegment.selectSingleNode("TG030/T0048")
                        ' The group reference is kept for comparison with the UNE trailer.
                        mrEDISettingsImport.FunctionalGroupRefNo = nodTemp.nodeTypedValue

                        sTemp = GetSegment()
                        sLastSegment = sTemp
                        If sTemp = "ERROR" Then
                            Err.Raise(vbObjectError + 15013, , LRS(15013, "UNG", msEDIFilePath))
                        End If
                        bFirstIteration = False
                    End If
                Else
                    nodsegment = AddXMLElement(nodsegment, "UNG", -1, -1)
                End If

                Dim iloop1 As Boolean = True
                ' One pass per message. The loop repeats while the segment after the message
                ' trailers is UNH.
                While iloop1
                    mrEDISettingsImport.SetCurrentElement("//GROUPS/UNB/UNG/GROUP/UNH")
                    If mrEDISettingsImport.CurrentElement.getAttribute("inuse") = 1 Then
                        'there is a "UNH"-node in the mapfile
                        If Left(sTemp, 3) <> "UNH" Then
                            If mrEDISettingsImport.CurrentElement.getAttribute("mandatory") = 1 Then
                                'Missing mandatory segment
                                Err.Raise(vbObjectError + 15012, , LRS(15012, "UNH", msEDIFilePath))
                            Else
                                nodsegment = AddXMLElement(nodsegment, "UNH", -1, -1)
                            End If
                        Else
                            'Not Acknowlegement
                            If InStr(1, sTemp, "AUTACK", CompareMethod.Text) > 0 Then
                                ' A UNH containing AUTACK anywhere in its text marks an
                                ' acknowledgement message. Its content is skipped, and nothing is
                                ' added to the XML for it.
                                bFunctionalAcknowledgement = True
                            Else
                                bFunctionalAcknowledgement = False
                            End If
                            If Not bFunctionalAcknowledgement Then

                                nodMessageBody = mrEDISettingsImport.CurrentElement

                                'check whether the segment the same that was expected
                                bOK = CheckSegment(sTemp, nodMessageBody, (mrEDISettingsImport.LINCounter), mrEDISettingsImport.SEQCounter, msEDIFilePath, nodValidCurrencyCodes, True)

                                sElementStack = VB6.CopyArray(GetSegmentInfo)

                                ' The first message of an interchange opens a GROUP with group 0
                                ' and index 1, which holds the header, body and trailers. Later
                                ' messages step to the parent of the current node instead, and
                                ' bGroupLoopOK becomes True again only at the next interchange.
                                If bGroupLoopOK Then
                                    nodsegment = AddXMLElement(nodsegment, "GROUP", 0, 1)
                                Else
                                    nodsegment = nodsegment.parentNode
                                End If

                                'add the UNH-trailer after the loop but before the "unt"-trailer
                                ReDim Preserve sElementStack(2, UBound(sElementStack, 2) + 1)

                                ' As with UNB, the complete raw UNH text is stored as an extra
                                ' column.
                                sElementStack(0, UBound(sElementStack, 2)) = "TGUNHTOTAL"
                                sElementStack(1, UBound(sElementStack, 2)) = "TUNHTOTAL"
                                sElementStack(2, UBound(sElementStack, 2)) = sTemp
                                nodsegment = AddXMLElement(nodsegment, "UNH", -1, -1, sElementStack)



                                nodTemp2 = mrEDISettingsImport.CurrentElement.parentNode
                                ' The group number is one more than the number attribute of the
                                ' mapping group that holds UNH. Example: number 0 gives iGroupNo
                                ' 1, which is passed to SetGroupRep.
                                iGroupNo = Val(nodTemp2.getAttribute("number")) + 1

                                bOK = mrEDISettingsImport.SetGroupRep(iGroupNo, True)
                                nodTemp2 = Nothing

                                'store some tag-elements in properties for reuse in the UNE and UNZ -controls
                                'get tag valued of UNA-entered fields
                                nodTemp = nodsegment.selectSingleNode("TG010/T0062")
                                ' MessageRefNo is compared with UNT's TG020/T0062 later.
                                ' SegmentCount restarts at 1 so that the UNH itself is counted.
                                mrEDISettingsImport.MessageRefNo = nodTemp.nodeTypedValue

                                'reset the counters
                                mrEDISettingsImport.SegmentCount = 1
                                bGroupLoopOK = False
                            End If
                        End If
                    Else
                        nodsegment = AddXMLElement(nodsegment, "UNH", -1, -1)
                    End If

                    'Ask user for input
                    RaiseEvent HeadingsRead(mrXmlDoc)

                    ' LIN numbering restarts for every message, because each LIN's first value is
                    ' compared with LINCounter.
                    mrEDISettingsImport.LINCounter = 0
                    ' The body loop reads segments until it meets CNT or UNT, or until GetSegment
                    ' flags the end of the stream.
                    bGroupChange = False

                    'read message body until end of message(unz) or end of file
                    While Not IsEndOfMessage() And Not bAtEndOfStream
                        dOldGroupNo = 0
                        sTemp = GetSegment()
                        sLastSegment = sTemp
                        ' ESC characters (code 27) are stripped from every body segment before it
                        ' is checked.
                        sTemp = Replace(sTemp, Chr(27), "") 'Escape-characters

                        'read the whole message if it's a acknowledgement functional group
                        If bFunctionalAcknowledgement Then
                            ' For an acknowledgement, segments are read until CNT, UNT or
                            ' ENDOFFILE, and then the body loop is left.
                            Do While Not bAtEndOfStream Or lStack_Counter > 100
                                'Loop till the next group
                                If Left(sTemp, 3) = "CNT" Or Left(sTemp, 3) = "UNT" Or sTemp = "ENDOFFILE" Then Exit Do
                                sTemp = GetSegment()
                                sLastSegment = sTemp

                            Loop

                            'exit
                            Exit While
                        ElseIf sTemp = "ERROR" Then
                            ' An unreadable segment aborts the parse, reporting the file name and
                            ' the current LIN and SEQ counters.
                            Err.Raise(vbObjectError + 15014, , Replace(LRS(15014, msEDIFilePath, Str(mrEDISettingsImport.LINCounter)), "%3", Str(mrEDISettingsImport.SEQCounter)))
                        ElseIf sTemp = "ENDOFFILE" Then
                            ' Running out of input before CNT or UNT aborts the parse, because the
                            ' message has no trailer.
                            Err.Raise(vbObjectError + 15045, , LRS(15045) & vbCrLf & LRS(15030, msEDIFilePath) & vbCrLf & LRS(15031, Str(mrEDISettingsImport.LINCounter)) & vbCrLf & LRS(15032, Str(mrEDISettingsImport.SEQCounter)))
                        End If
                        If Left(sTemp, 3) = "SEQ" Then
                            lSEQCount = lSEQCount + 1
                        End If
                        ' Each body segment is counted, including the CNT or UNT that ends the
                        ' loop. This count feeds the UNT check.
                        mrEDISettingsImport.SegmentCount = mrEDISettingsImport.SegmentCount + 1
                        'End tag found - Message Trailer (UNT)
                        If Left(sTemp, 3) = "CNT" Or Left(sTemp, 3) = "UNT" Then Exit While

                        'Use the mapping file to get what the group and level the new segment should have
                        nodMessageBody = mrEDISettingsImport.FindNextSegment(Left(sTemp, 3))
                        ' The mapping node found for the tag sits inside a mapping group whose
                        ' number attribute is the group number. For group 0, dGroupNo keeps its
                        ' previous value.
                        nodTemp = nodMessageBody.parentNode
                        dOldGroupNo = FindGroupNo(nodTemp)

                        If dOldGroupNo > 0 Then dGroupNo = mrEDISettingsImport.GetGroupRep(dOldGroupNo)

                        'check whether the segment the same that was expected
                        bOK = CheckSegment(sTemp, mrEDISettingsImport.CurrentElement, (mrEDISettingsImport.LINCounter), mrEDISettingsImport.SEQCounter, msEDIFilePath, nodValidCurrencyCodes, True)

                        sElementStack = VB6.CopyArray(GetSegmentInfo)

                        lLevelChange = mrEDISettingsImport.LevelChange

                        If Left(sTemp, 3) = "LIN" Then
                            ' A LIN's first value must equal LINCounter, so line items must be
                            ' numbered in order.
                            If Val(sElementStack(2, 0)) <> mrEDISettingsImport.LINCounter Then
                                Err.Raise(vbObjectError + 15015, , LRS(15015, "line item number (LIN)", sElementStack(2, 0)))
                            End If
                            bGroupChange = False
                        ElseIf Left(sTemp, 3) = "SEQ" Then
                            ' A SEQ's first value must equal SEQCounter. When that value is YF3,
                            ' the second value is compared instead.
                            If Val(sElementStack(2, 0)) <> mrEDISettingsImport.SEQCounter Then
                                If sElementStack(2, 0) = "YF3" Then
                                    If Val(sElementStack(2, 1)) <> mrEDISettingsImport.SEQCounter Then
                                        Err.Raise(vbObjectError + 15015, , LRS(15015, "sequence number (SEQ)", sElementStack(2, 0)))
                                    End If
                                Else
                                    Err.Raise(vbObjectError + 15015, , LRS(15015, "sequence number (SEQ)", sElementStack(2, 0)))
                                End If
                            End If
                            bGroupChange = False
                        ElseIf Left(sTemp, 3) = "DOC" Then
                            ' A DOC at the same level forces a new sibling GROUP in case 0 below.
                            If lLevelChange = 0 Then mrEDISettingsImport.GroupChange = True
                            bGroupChange = True
                        ElseIf Left(sTemp, 3) = "UCI" Then
                            'add the UCITOTAL after the DOC but bfore the "UNT"-trailer
                            ReDim Preserve sElementStack(2, UBound(sElementStack, 2) + 1)

                            ' UCI segments get an extra column holding their complete raw text.
                            sElementStack(0, UBound(sElementStack, 2)) = "TGUCITOTAL"
                            sElementStack(1, UBound(sElementStack, 2)) = "TUCITOTAL"
                            sElementStack(2, UBound(sElementStack, 2)) = sTemp
                        End If

                        ' nodsegment is always the last segment element added, so its parent is
                        ' its GROUP. A level change of -1 nests a new GROUP inside the current
                        ' one. A level change of 0 stays in the current GROUP, or opens a sibling
                        ' GROUP when GroupChange is set. A positive n climbs n groups before
                        ' opening a new GROUP.
                        Select Case lLevelChange

                            Case -1
                                'decrease level and new group
                                nodsegment = nodsegment.parentNode
                                ' The new GROUP goes inside the current one, one level deeper.
                                nodsegment = AddXMLElement(nodsegment, "GROUP", dOldGroupNo, dGroupNo)
                                nodsegment = AddXMLElement(nodsegment, Left(sTemp, 3), -1, -1, sElementStack)

                            Case 0
                                'no change in level but possibly a new group
                                If mrEDISettingsImport.GroupChange Then
                                    'you have to go up one level to create a new group with this id
                                    nodsegment = nodsegment.parentNode
                                    ' The first step reaches the segment's GROUP and the second
                                    ' reaches that GROUP's parent, so the new GROUP is a sibling
                                    ' of the current one.
                                    nodsegment = nodsegment.parentNode
                                    nodsegment = AddXMLElement(nodsegment, "GROUP", dOldGroupNo, dGroupNo)
                                Else
                                    'same group / same level
                                    nodsegment = nodsegment.parentNode
                                End If
                                'add the current elemnt
                                nodsegment = AddXMLElement(nodsegment, Left(sTemp, 3), -1, -1, sElementStack)

                            Case Else
                                'increase one or more levels and a new group
                                nodsegment = nodsegment.parentNode
                                ' Example: with lLevelChange 1, the walk goes from the segment to
                                ' its GROUP and then up two more parents, so the new GROUP lands
                                ' one level above the current GROUP.
                                For iLevel = 1 To lLevelChange + 1
                                    nodsegment = nodsegment.parentNode
                                Next iLevel
                                nodsegment = AddXMLElement(nodsegment, "GROUP", dOldGroupNo, dGroupNo)
                                nodsegment = AddXMLElement(nodsegment, Left(sTemp, 3), -1, -1, sElementStack)

                        End Select

                    End While

                    ' A message without CNT gets a made-up "CNT+LIN:<LINCounter>'" text. The UNT
                    ' that ended the loop is uncounted here because it is counted again when UNT
                    ' is handled.
                    If Left(sTemp, 3) = "CNT" Then
                        'store this variable if referred in an UNZ-segment for comparison
                        sCNT = sTemp
                    Else
                        'an initital value that will get 1 added later
                        sCNT = "CNT+LIN:" & Trim(Str(mrEDISettingsImport.LINCounter)) & "'"
                        'don't count the unz-record
                        mrEDISettingsImport.SegmentCount = mrEDISettingsImport.SegmentCount - 1

                    End If
                    'check counted segment-records
                    If sFormatIn <> ("CONTRL") And sFormatIn <> ("COACSU") And Not bFunctionalAcknowledgement Then
                        ' The CNT value, whether real or made up, is checked against the settings,
                        ' except for CONTRL, COACSU and acknowledgements.
                        bOK = mrEDISettingsImport.CheckNoOfLIN(sCNT)
                    End If
                    'find the first group with group number 0. If AUTACK nested not needed
                    bLoadAndCheckSegment = False

                    If Not bFunctionalAcknowledgement Then

                        ' Climbs from the last body element to the GROUP whose trimmed group
                        ' attribute is 0, which is the GROUP opened for the message header. CNT
                        ' and UNT are attached there.
                        Do Until bLoadAndCheckSegment

                            If nodsegment.nodeName = "GROUP" Then
                                If Trim(nodsegment.getAttribute("group")) = "0" Then
                                    bLoadAndCheckSegment = True
                                Else
                                    nodsegment = nodsegment.parentNode
                                End If
                            Else
                                nodsegment = nodsegment.parentNode
                            End If

                        Loop

                        ' LOAD CNT AND CHECK
                        If sFormatIn <> ("CONTRL") And sFormatIn <> ("COACSU") Then

                            ' CNT is checked and added even when its text was made up above.
                            mrEDISettingsImport.SetCurrentElement("//GROUPS/UNB/UNG/GROUP/CNT")

                            nodMessageBody = mrEDISettingsImport.CurrentElement
                            'check whether the segment the same that was expected
                            bOK = CheckSegment(sCNT, nodMessageBody, (mrEDISettingsImport.LINCounter), mrEDISettingsImport.SEQCounter, msEDIFilePath, nodValidCurrencyCodes, True)

                            sElementStack = VB6.CopyArray(GetSegmentInfo)
                            nodsegment = AddXMLElement(nodsegment, "CNT", -1, -1, sElementStack)

                            ' If a real CNT ended the body loop, the next segment is read. A
                            ' second CNT is consumed too and added to the segment count.
                            If Left(sTemp, 3) = "CNT" Then
                                sTemp = GetSegment()
                                sLastSegment = sTemp
                                If Left(sTemp, 3) = "CNT" Then
                                    sTemp = GetSegment()
                                    sLastSegment = sTemp
                                    mrEDISettingsImport.SegmentCount = mrEDISettingsImport.SegmentCount + 1
                                End If
                            End If
                            If sTemp = "ERROR" Then
                                Err.Raise(vbObjectError + 15013, , LRS(15013, "CNT", msEDIFilePath))
                            End If

                        End If

                        ' For COACSU the mapping holds UNT one GROUP deeper.
                        sLastEdiSegment_GN0 = ""
                        If sFormatIn <> ("COACSU") Then
                            sLastEdiSegment_GN0 = "//GROUPS/UNB/UNG/GROUP/UNT"
                        Else
                            sLastEdiSegment_GN0 = "//GROUPS/UNB/UNG/GROUP/GROUP/UNT"
                        End If

                        mrEDISettingsImport.SetCurrentElement(sLastEdiSegment_GN0)
                        If mrEDISettingsImport.CurrentElement.getAttribute("inuse") = 1 Then
                            'there is a "UNT"-node in the mapfile
                            If Left(sTemp, 3) <> "UNT" Then
                                'there is something unexpected
                                iloop1 = False
                                ' Anything other than UNT at this point ends the message loop. It
                                ' is an error only when UNT is mandatory.
                                If mrEDISettingsImport.CurrentElement.getAttribute("mandatory") = 1 Then
                                    'Missing mandatory segment
                                    Err.Raise(vbObjectError + 15012, , LRS(15012, "UNT", msEDIFilePath))
                                Else
                                    nodsegment = AddXMLElement(nodsegment.parentNode, "UNT", -1, -1)
                                End If
                            Else
                                nodMessageBody = mrEDISettingsImport.CurrentElement

                                'As UNT is a mandatory group control fields has to be read for UNH validation

                                'check whether the segment the same that was expected
                                bOK = CheckSegment(sTemp, nodMessageBody, (mrEDISettingsImport.LINCounter), mrEDISettingsImport.SEQCounter, msEDIFilePath, nodValidCurrencyCodes, True)

                                sElementStack = VB6.CopyArray(GetSegmentInfo)

                                ' UNT goes beside CNT under the group-0 GROUP. For CONTRL and
                                ' COACSU, where no CNT was added, it goes under the UNG element
                                ' instead, and this is why the UNZ placement below differs for
                                ' those two formats.
                                nodsegment = AddXMLElement(nodsegment.parentNode, "UNT", -1, -1, sElementStack)
                                'add to the count / check later - the last prepared
                                mrEDISettingsImport.SegmentCount = mrEDISettingsImport.SegmentCount + 1

                                ' Example: UNH, BGM, LIN, CNT, UNT gives a SegmentCount of 1 at
                                ' UNH, 4 after CNT in the body loop and 5 here, and
                                ' CheckNoofSegments compares that with the UNT.
                                bOK = mrEDISettingsImport.CheckNoofSegments(sTemp)

                                'get tag valued of UNA-entered fields
                                nodTemp = nodsegment.selectSingleNode("TG020/T0062")

                                ' UNT's message reference must equal the one stored from UNH.
                                If nodTemp.nodeTypedValue <> mrEDISettingsImport.MessageRefNo Then
                                    Err.Raise(vbObjectError + 15017, , Replace(LRS(15017, nodTemp.nodeTypedValue, mrEDISettingsImport.MessageRefNo), "%3", msEDIFilePath))
                                End If

                                sTemp = GetSegment()
                                sLastSegment = sTemp

                                If sTemp = "ERROR" Then
                                    Err.Raise(vbObjectError + 15013, , LRS(15013, "UNT", msEDIFilePath))
                                End If
                            End If

                        Else
                            nodsegment = AddXMLElement(nodsegment, "UNT", -1, -1)
                        End If
                    Else

                        ' For acknowledgements, only the segment after the skipped content is
                        ' read, and no trailer is checked.
                        sTemp = GetSegment()
                        sLastSegment = sTemp
                    End If

                    ' Another message follows only when the next segment is UNH.
                    If Left(sTemp, 3) <> "UNH" Then
                        iloop1 = False
                    End If

                End While

                ' LOAD UNE AND CHECK
                mrEDISettingsImport.SetCurrentElement("//GROUPS/UNB/UNE")
                If mrEDISettingsImport.CurrentElement.getAttribute("inuse") = 1 Then
                    'there is a "UNE"-node in the mapfile
                    If Left(sTemp, 3) <> "UNE" Then
                        'there is something unexpected
                        iggroup0 = False
                        ' Anything other than UNE ends the group loop. It is an error only when
                        ' UNE is mandatory.
                        If mrEDISettingsImport.CurrentElement.getAttribute("mandatory") = 1 Then
                            'Missing mandatory segment
                            Err.Raise(vbObjectError + 15012, , LRS(15012, "UNE", msEDIFilePath))
                        Else
                            nodsegment = AddXMLElement(nodsegment.parentNode.parentNode.parentNode, "UNE", -1, -1)
                        End If
                    Else
                        nodMessageBody = mrEDISettingsImport.CurrentElement

                        'check whether the segment the same that was expected
                        bOK = CheckSegment(sTemp, nodMessageBody, (mrEDISettingsImport.LINCounter), mrEDISettingsImport.SEQCounter, msEDIFilePath, nodValidCurrencyCodes, True)

                        sElementStack = VB6.CopyArray(GetSegmentInfo)
                        ' Three parent steps go from UNT to its GROUP, then to UNG, then to UNB,
                        ' so UNE becomes a child of UNB in the usual layout.
                        nodsegment = AddXMLElement(nodsegment.parentNode.parentNode.parentNode, "UNE", -1, -1, sElementStack)

                        nodTemp = nodsegment.selectSingleNode("TG010/T0048")
                        ' UNE's group reference must equal the one stored from UNG.
                        If nodTemp.nodeTypedValue <> mrEDISettingsImport.FunctionalGroupRefNo Then
                            Err.Raise(vbObjectError + 15018, , Replace(LRS(15018, nodTemp.nodeTypedValue, mrEDISettingsImport.FunctionalGroupRefNo), "%3", msEDIFilePath))
                        End If

                        sTemp = GetSegment()
                        sLastSegment = sTemp
                        If sTemp = "ERROR" Then
                            Err.Raise(vbObjectError + 15013, , LRS(15013, "UNE", msEDIFilePath))
                        End If
                    End If
                Else

                    nodsegment = AddXMLElement(nodsegment.parentNode.parentNode.parentNode, "UNE", -1, -1)
                End If
                ' Another functional group follows only when the next segment is UNG.
                If Left(sTemp, 3) <> "UNG" Then iggroup0 = False
            End While

            ' LOAD UNZ AND CHECK
            mrEDISettingsImport.SetCurrentElement("//GROUPS/UNZ")
            If mrEDISettingsImport.CurrentElement.getAttribute("inuse") = 1 Then
                'there is a "UNZ"-node in the mapfile
                If Left(sTemp, 3) <> "UNZ" Then
                    'there is something unexpected
                    outerloop = False
                    ' Anything other than UNZ ends the interchange loop. It is an error only when
                    ' UNZ is mandatory.
                    If mrEDISettingsImport.CurrentElement.getAttribute("mandatory") = 1 Then
                        'Missing mandatory segment
                        Err.Raise(vbObjectError + 15012, , LRS(15012, "UNZ", msEDIFilePath))
                    Else
                        nodsegment = AddXMLElement(nodsegment.parentNode.parentNode, "UNZ", -1, -1)
                    End If
                Else
                    nodMessageBody = mrEDISettingsImport.CurrentElement

                    'check whether the segment the same that was expected
                    bOK = CheckSegment(sTemp, nodMessageBody, (mrEDISettingsImport.LINCounter), mrEDISettingsImport.SEQCounter, msEDIFilePath, nodValidCurrencyCodes, True)

                    sElementStack = VB6.CopyArray(GetSegmentInfo)
                    ' For CONTRL and COACSU, UNE already sits directly under the root, so one
                    ' parent step reaches the root. Otherwise UNE sits under UNB, and two steps
                    ' are needed.
                    If sFormatIn = "CONTRL" Or sFormatIn = "COACSU" Then
                        nodsegment = AddXMLElement(nodsegment.parentNode, "UNZ", -1, -1, sElementStack)
                    Else
                        nodsegment = AddXMLElement(nodsegment.parentNode.parentNode, "UNZ", -1, -1, sElementStack)
                    End If


                    nodTemp = nodsegment.selectSingleNode("TG020/T0020")
                    ' UNZ's interchange reference must equal the one stored from UNB.
                    If nodTemp.nodeTypedValue <> mrEDISettingsImport.InterchangeRefNo Then
                        Err.Raise(vbObjectError + 15019, , Replace(LRS(15019, nodTemp.nodeTypedValue, mrEDISettingsImport.InterchangeRefNo), "%3", msEDIFilePath))
                    End If

                    ' With False, exhausted input returns an empty string instead of ENDOFFILE, so
                    ' a file that ends right after UNZ ends the outer loop normally.
                    sTemp = GetSegment(False)
                    sLastSegment = sTemp
                End If

            Else
                nodsegment = AddXMLElement(nodsegment.parentNode.parentNode, "UNZ", -1, -1)
            End If
            sTemp = Trim(sTemp)
            ' A UNA here starts a new interchange with its own separators and must be followed by
            ' UNB. Anything other than UNA or UNB ends the loop.
            If Left(sTemp, 3) = "UNA" Then
                sTemp = GetSegment() 'set new separators
                sLastSegment = sTemp

                If Left(sTemp, 3) <> "UNB" Then
                    'after UNA comes UNB in a message
                    Err.Raise(vbObjectError + 15007, , LRS(15007, msEDIFilePath))
                    outerloop = False
                End If
            ElseIf Left(sTemp, 3) <> "UNB" Then
                outerloop = False
            End If
        End While
        ' add a node containing the number of 1st level segments which are identifieable
        sSegmentName = "SEQNO"
        nodMessageBody = mrXmlDoc.selectSingleNode("//EDIFACT")
        nodsegment = mrXmlDoc.createElement(sSegmentName)
        nodMessageBody.appendChild(nodsegment)
        ' The total is written with Str, so the attribute carries a leading space.
        nodsegment.setAttribute("Number", Str(lSEQCount))

        nodMessageBody = Nothing

        nodsegment = Nothing
        bOK = mrEDISettingsImport.KillStdElements
        oCEDIMessage = Nothing
        Finally
            ' Runs on success and on error, so a parse does not leave the file open.
            If mrStreamEDI IsNot Nothing Then mrStreamEDI.Close()
            mrStreamEDI = Nothing
            oFs = Nothing
        End Try
        ' Reached only when no error was raised. 50 marks the end of the reading half.
        RaiseEvent ProgressUpdated(50)

        ParseFile = True

    End Function
    ''' <summary>
    ''' Returns the number attribute of a mapping GROUP node, converted to an integer.
    ''' </summary>
    Private Function FindGroupNo(ByRef nodTemp As IXMLDOMElement) As Integer

        FindGroupNo = nodTemp.getAttribute("number")

    End Function

    ''' <summary>
    ''' Inserts a processing instruction before the first node of the document, and returns False if
    ''' MSXML rejects the target or data. After Init this puts it in front of the EDIFACT root,
    ''' which ParseFile relies on when it uses childNodes.item(1).
    ''' </summary>
    Public Function CreateProcessingInstruction(ByRef sTarget As String, ByRef sData As String) As Boolean
        On Error GoTo ErrProcessingInstruction
        Dim xmlproc As IXMLDOMProcessingInstruction
        xmlproc = mrXmlDoc.createProcessingInstruction(sTarget, sData)
        mrXmlDoc.insertBefore(xmlproc, mrXmlDoc.childNodes.item(0))
        CreateProcessingInstruction = True
        Exit Function
ErrProcessingInstruction:
        CreateProcessingInstruction = False

    End Function
    ''' <summary>
    ''' Returns the next segment, terminator included, from a Static buffer that keeps leftover text
    ''' between calls. When the buffer holds no usable separator, it refills from the stream. At the
    ''' end of input it returns ENDOFFILE, or an empty string when bRaiseEndOfFileError is False. A
    ''' blank segment gives an empty string, with bAtEndOfStream set, once the stream is exhausted,
    ''' and ERROR otherwise. A runtime error also gives ERROR. A UNA segment is consumed: it sets
    ''' the separators, and the following segment is returned instead.
    ''' </summary>
    Public Function GetSegment(Optional ByVal bRaiseEndOfFileError As Boolean = True) As String
        ' Static locals in an instance method persist per instance, so text after the returned
        ' segment stays here for the next call. At end of stream the buffer is cleared and any
        ' unterminated text is dropped.
        Static sBuffer As String
        Dim sTemp As String
        Dim sTemp2 As String
        Dim sTrimmedLine As String
        Dim bIsValidEscapeSequence As Boolean
        ' Becomes False only after the buffer has been shortened in place, so the same position is
        ' checked again without a new search.
        Dim bLookForSep As Boolean = True
        Dim i As Integer

        GetSegment = ""
        On Error GoTo EndOfFileErr
        ' Starting at 1 makes the first search begin at position 2. After a refill i is 0, and the
        ' search begins at position 1.
        i = 1
        bIsValidEscapeSequence = False
        sTemp = ""

        Do
            If bLookForSep Then i = InStr(i + 1, sBuffer, sSegmentSep, CompareMethod.Binary)
            If i = 0 Then

                If Not mrStreamEDI.AtEndOfStream Then

                    If bTransmittedFromFDByRJE Then

                        ' Those files (and only those files) will be sent on a leased
                        ' line using the FD Network Service RJE protocol. This adds a
                        ' <CR><LF> every 65 characters. Only lines ending with a
                        ' segment separator that is not escaped are trimmed.

                        Dim cbChar As Integer

                        ' Up to 20 lines are appended per refill.
                        cbChar = 1

                        Do
                            If mrStreamEDI.AtEndOfStream Then Exit Do

                            sTemp2 = mrStreamEDI.ReadLine

                            sTrimmedLine = RTrim(sTemp2)

                            ' Trailing blanks are trimmed only from a line that ends in an
                            ' unescaped quote. Example: "ABC?'  " keeps its blanks because the
                            ' quote is escaped, while "ABC??'  " is trimmed. This path tests a
                            ' literal quote and question mark, not the current separators.
                            If Right(sTrimmedLine, 1) = "'" Then
                                ' This is a segmentsign.

                                If Right(sTrimmedLine, 2) = "?'" Then
                                    If Right(sTrimmedLine, 3) = "??'" Then
                                        If Right(sTrimmedLine, 4) = "???'" Then
                                            ' escaped escape character followed by an escaped quote
                                        Else
                                            ' ??' is not an escape sequence
                                            sTemp2 = sTrimmedLine
                                        End If
                                    Else
                                        ' ?' is an escaped quote, need more input
                                    End If
                                Else
                                    ' ' here indicates a segmentsign
                                    sTemp2 = sTrimmedLine
                                End If
                            Else
                                ' if not segment delimited (endofline), don't trim
                            End If
                            sBuffer = sBuffer & sTemp2

                            cbChar = cbChar + 1

                        Loop While cbChar <= 20

                        ' Line breaks are removed from the whole buffer, so returned segments
                        ' contain no CR or LF.
                        sBuffer = Replace(Replace(sBuffer, vbLf, ""), vbCr, "")

                        sBuffer = ReplaceUTF8Characters(sBuffer)

                        lCharactersReadSoFar = lCharactersReadSoFar + Len(sTemp2)
                        lCharctersReadUpTo10000 = lCharctersReadUpTo10000 + Len(sTemp2)

                    Else
                        ' NOT TRANSMITTED FROM FD BY RJE

                        sBuffer = sBuffer & mrStreamEDI.Read(1000)

                        ' Blocks of 1000 characters are read, and the counters add 1000 even for a
                        ' shorter last block. The clamp below caps the total at the file size.
                        sBuffer = Replace(Replace(sBuffer, vbLf, ""), vbCr, "")

                        sBuffer = ReplaceUTF8Characters(sBuffer)

                        lCharactersReadSoFar = lCharactersReadSoFar + 1000
                        lCharctersReadUpTo10000 = lCharctersReadUpTo10000 + 1000
                    End If

                    'bump up the number of chars read so far
                    If lCharctersReadUpTo10000 >= 10000 Then
                        ' Progress is reported only after at least 10000 counted characters, and
                        ' the clamp keeps the value at 50 or below. Example: 20000 of 40000
                        ' characters gives 20000/40000*100/2 = 25.
                        If lCharactersReadSoFar > lSizeImportfile Then
                            lCharactersReadSoFar = lSizeImportfile
                        End If
                        'The import runs in two phases, and this routine is about the first half,
                        'therefore divide the result here by 2 in order to display correct numbers in the status-form
                        RaiseEvent ProgressUpdated(Math.Round(lCharactersReadSoFar / lSizeImportfile * 100 / 2, 0))
                        lCharctersReadUpTo10000 = 0
                    End If


                Else

                    ' No separator is left and the stream is empty, so any leftover partial text
                    ' is discarded.
                    sBuffer = ""
                    GetSegment = "ENDOFFILE"
                    If bRaiseEndOfFileError Then
                        Return GetSegment
                    Else
                        Return ""
                    End If
                End If

            End If

            ' The escape characters directly before the separator decide the result, for runs of
            ' up to seven. An even count, including none, leaves the separator active and ends the
            ' segment. An odd count means the separator is escaped, and the search continues after
            ' it. Example with ?: ABC' and ABC??' end here, but ABC?' does not.
            If i > 0 Then
                If Mid(sBuffer, i - 1, 1) = sEscapeChar Then
                    If Mid(sBuffer, i - 2, 1) = sEscapeChar Then
                        If Mid(sBuffer, i - 3, 1) = sEscapeChar Then
                            If Mid(sBuffer, i - 4, 1) = sEscapeChar Then
                                If Mid(sBuffer, i - 5, 1) = sEscapeChar Then
                                    If Mid(sBuffer, i - 6, 1) = sEscapeChar Then
                                        If Mid(sBuffer, i - 7, 1) = sEscapeChar Then

                                            If Mid(sBuffer, i - 8, 1) = sEscapeChar Then

                                                If Mid(sBuffer, i - 8, 1) = sEscapeChar Then
                                                    sBuffer = Left(sBuffer, i - 9) & Mid(sBuffer, i - 6)
                                                    i = i - 2
                                                    bLookForSep = False
                                                    bIsValidEscapeSequence = False
                                                Else
                                                    bIsValidEscapeSequence = True
                                                    GoTo skipCheck
                                                End If
                                            Else
                                                bIsValidEscapeSequence = False
                                                GoTo skipCheck
                                            End If
                                        Else
                                            bIsValidEscapeSequence = True
                                            GoTo skipCheck
                                        End If
                                    Else
                                        bIsValidEscapeSequence = False
                                        GoTo skipCheck
                                    End If
                                Else
                                    bIsValidEscapeSequence = True
                                    GoTo skipCheck
                                End If
                            Else
                                bIsValidEscapeSequence = False
                                GoTo skipCheck
                            End If
                        Else
                            bIsValidEscapeSequence = True
                            GoTo skipCheck
                        End If
                    Else
                        bIsValidEscapeSequence = False
                        GoTo skipCheck
                    End If
                Else
                    bIsValidEscapeSequence = True
                    GoTo skipCheck
                End If
                bIsValidEscapeSequence = False
            Else
                bIsValidEscapeSequence = False
            End If
skipCheck:
            If bIsValidEscapeSequence Then Exit Do

        Loop While True

        ' The segment is cut from the front of the buffer, and the separator stays on the segment.
        If bIsValidEscapeSequence Then
            sTemp = Left(sBuffer, i)
            sBuffer = Mid(sBuffer, i + 1)
        End If

        ' UNA positions 4 to 9 hold the service characters, and position 8 is not read. Example:
        ' UNA:+.? ' sets sElementSep ":", sGroupSep "+", sDecimalSep ".", sEscapeChar "?" and
        ' sSegmentSep to the quote. The next segment is then fetched with these separators.
        If Left(sTemp, 3) = "UNA" Then

            sSegmentSep = Mid(sTemp, 9, 1)
            sEscapeChar = Mid(sTemp, 7, 1)
            sDecimalSep = Mid(sTemp, 6, 1)
            sGroupSep = Mid(sTemp, 5, 1)
            sElementSep = Mid(sTemp, 4, 1)
            sTemp = GetSegment()
        End If

        ' An empty or blank segment is an error unless the stream has ended.
        If Len(Trim(sTemp)) = 0 Then
            If mrStreamEDI.AtEndOfStream Then
                bAtEndOfStream = True
                Return ""
            Else
                Return "ERROR"
            End If

        End If
        ' Chr(26) characters are removed from the returned text.
        If sTemp.IndexOf(Chr(26)) >= 0 Then
            sTemp = sTemp.Replace("" & Chr(26), "")
        End If

        Return sTemp
' A runtime error while reading or slicing lands here. GetSegment was set to an empty string at
' the start, so the result is ERROR.
EndOfFileErr:
        GetSegment = GetSegment & "ERROR"
        Return GetSegment

    End Function

    ''' <summary>
    ''' Reads the first segment of the file. If the first three characters are UNA, exactly six more
    ''' are read and the separators are taken from positions 4 to 9, so the result is the
    ''' nine-character UNA header. Otherwise the three characters are joined with the rest of the
    ''' segment from GetSegment, and a closing quote is added when it is missing. A blank result or
    ''' any runtime error gives ERROR.
    ''' </summary>
    Public Function GetUNASegment() As String

        Dim sTemp As String
        On Error GoTo EndOfFileErr

        sTemp = mrStreamEDI.Read(3) 'UNA

        If Left(sTemp, 3) = "UNA" Then
            sTemp = sTemp & mrStreamEDI.Read(6)

            sSegmentSep = Mid(sTemp, 9, 1)
            sEscapeChar = Mid(sTemp, 7, 1)
            sDecimalSep = Mid(sTemp, 6, 1)
            sGroupSep = Mid(sTemp, 5, 1)
            sElementSep = Mid(sTemp, 4, 1)
        Else

            sTemp = sTemp & GetSegment()
            If Len(Trim(sTemp)) = 0 Then
                GetUNASegment = "ERROR"
                Return GetUNASegment
            End If
            If Right(sTemp, 1) <> "'" Then
                GetUNASegment = sTemp & "'"
                Return GetUNASegment
            End If
            GetUNASegment = sTemp
            Return GetUNASegment
        End If

        GetUNASegment = sTemp
        Return GetUNASegment
EndOfFileErr:
        GetUNASegment = "ERROR"
        Return GetUNASegment
    End Function


    ''' <summary>
    ''' Prepares a parse. It stores the path and character set, loads the settings from the mapping,
    ''' tag-settings and values files, opens the input file, and resets the output document to an
    ''' empty EDIFACT root. It returns False when the settings fail to load, before any file is
    ''' opened, and also when the file cannot be opened.
    ''' </summary>
    Friend Function Init(ByRef sEDIFile As String, ByRef iCharacterSet As CEdi2Xml.FILEFORMAT, ByRef sMappingFile As String, ByRef sTagSettingsFile As String, ByRef sFormat As String, Optional ByRef sOutputPath As String = "", Optional ByRef sValues As String = "", Optional ByRef sTreatSpecial As String = "") As Boolean
        oFs = New FileSystemObject

        msEDIFilePath = sEDIFile
        ' The file-format value is stored as a Short and later passed to OpenTextFile.
        miCharacterSet = CShort(iCharacterSet)
        'get the settings class
        If mrEDISettingsImport.Init(Me, sMappingFile, sTagSettingsFile, sFormat, sValues) = False Then
            Return False
        End If


        msXmlOutputPath = sOutputPath
        sSpecial = sTreatSpecial

        ' The document is reset only after the file has opened, so a failed Init leaves earlier
        ' content in place.
        If Not OpenEDIFile(sEDIFile) Then Return False

        'We have to set the document property, otherwise it cannot be saved correctly
        mrXmlDoc.loadXML("<EDIFACT></EDIFACT>")
        mrXmlDoc.preserveWhiteSpace = True
        Init = True
    End Function
    ''' <summary>
    ''' Records the file size for progress reporting and opens the file for reading without creating
    ''' it. Any error, such as a missing file, gives False.
    ''' </summary>
    Private Function OpenEDIFile(ByRef sFile As String) As Boolean
        On Error GoTo OpenEDIFileErr

        lSizeImportfile = oFs.GetFile(msEDIFilePath).Size
        mrStreamEDI = oFs.OpenTextFile(msEDIFilePath, Scripting.IOMode.ForReading, False, miCharacterSet)
        OpenEDIFile = True
        Exit Function

OpenEDIFileErr:
        OpenEDIFile = False

    End Function
    ''' <summary>
    ''' Sets defaults for use before any UNA or mapping separators are known: a quote as segment
    ''' separator, a segment length of 3 and no bank.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()

        miCurGroup = 0

        sSegmentSep = "'"
        lSegmentLength = 3
        bAtEndOfStream = False
        eBank = BabelFiles.Bank.No_Bank_Specified
    End Sub
    ''' <summary>
    ''' Runs the defaults. By this point the field initialisers have already created the output
    ''' document and the settings object.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

End Class
