Option Compare Text
Option Strict Off
Option Explicit On
Imports MSXML2
''' <summary>
''' Holds the layout map of an outgoing message and a cursor, CurrentElement, that is walked over it
''' to find the next segment in use.
''' </summary>
<System.Runtime.InteropServices.ProgId("CEdiSettingsExport_NET.CEdiSettingsExport")> Public Class CEdiSettingsExport
	Dim mrCurrentElement As MSXML2.IXMLDOMElement
	Dim mrLINElement As MSXML2.IXMLDOMElement
	Dim mrSEQElement As MSXML2.IXMLDOMElement
	Dim mrDOCElement As MSXML2.IXMLDOMElement
	Dim mrPRCElement As MSXML2.IXMLDOMElement
	Dim lLINCounter As Integer
	Dim lSEQCounter As Integer
	Dim lDOCCounter As Integer
	''' <summary>
	''' Rows are indexed by a group's number attribute. Column 0 holds its reps value and column 1
	''' the name of its first child.
	''' </summary>
	Dim aGroupMaxRep(,) As String
	''' <summary>
	''' Counts how often the current element has been produced. It is reset to 0 whenever the cursor
	''' moves and starts at 1 in the constructor.
	''' </summary>
	Dim iRepetitionCounter As Short
	Dim iRepetitionsAllowed As Short
	
	Dim mrXMLTagSettings As New MSXML2.DOMDocument40
	Dim xmlMapDoc As MSXML2.DOMDocument40
	Dim lSegmentCount As Integer


    Public Property SegmentCount As Integer
		Get
			SegmentCount = lSegmentCount
		End Get
		Set(Value As Integer)
			lSegmentCount = Value
		End Set
	End Property

	Public WriteOnly Property MapDoc() As MSXML2.DOMDocument40
		Set(ByVal Value As MSXML2.DOMDocument40)
			xmlMapDoc = Value
		End Set
	End Property

	Public Property CurrentElement() As MSXML2.IXMLDOMElement
		Get
			Return mrCurrentElement
		End Get
		Set(value As MSXML2.IXMLDOMElement)
			mrCurrentElement = value
		End Set
	End Property

	Public ReadOnly Property XMLTagSettings() As MSXML2.DOMDocument40
		Get
			XMLTagSettings = mrXMLTagSettings
		End Get
	End Property

	Friend Function setLINElement() As Boolean

		mrCurrentElement = mrLINElement
		setLINElement = True

	End Function
    ''' <summary>
    ''' The cursor goes to the parent of SEQ, not to SEQ itself.
    ''' </summary>
    Friend Function setSEQElement() As Boolean
        mrCurrentElement = mrSEQElement.parentNode
        setSEQElement = True

    End Function
	Friend Function setDOCElement() As Boolean

		mrCurrentElement = mrDOCElement
		setDOCElement = True

	End Function
	Friend Function setPRCElement() As Boolean

		mrCurrentElement = mrPRCElement
		setPRCElement = True

	End Function

    ''' <summary>
    ''' Loops until the cursor settles. Returns True when it stops on a non-group element that is in
    ''' use, counting one repetition. Any other stop returns False.
    ''' </summary>
    Friend Function MoveNextElement() As Boolean
        Dim bDirDown As Boolean
        Dim bContinue As Boolean '09.10.2008

        'If no more, return false; that is, no next possible element exist
        bContinue = True '09.10.2008
        bDirDown = False '09.10.2008

        While bContinue
            bContinue = False '09.10.2008

            'If no more repetitions or a group element
            If iRepetitionCounter >= Val(mrCurrentElement.getAttribute("reps")) Or mrCurrentElement.nodeName = "GROUP" Then
                ' On the last sibling, a group in use is entered at its first child unless the
                ' cursor came up from it. Otherwise the cursor climbs to the parent with bDirDown
                ' True, so the parent is passed rather than entered again.
                If mrCurrentElement.nextSibling Is Nothing Then
                    If InUse(mrCurrentElement) And mrCurrentElement.nodeName = "GROUP" And Not bDirDown Then
                        If mrCurrentElement.hasChildNodes Then
                            mrCurrentElement = mrCurrentElement.firstChild
                            bDirDown = False
                            'Always try to process this element
                            bContinue = True '09.10.2008
                            iRepetitionCounter = 0
                        Else
                            mrCurrentElement = mrCurrentElement.parentNode
                            bDirDown = True
                            'Always try to process this element
                            bContinue = True '09.10.2008
                            iRepetitionCounter = 0
                        End If
                    Else
                        If Not TypeOf mrCurrentElement.parentNode Is MSXML2.IXMLDOMElement Then Exit Function
                        mrCurrentElement = mrCurrentElement.parentNode
                        bDirDown = True
                        'Always try to process this element
                        bContinue = True '09.10.2008
                        iRepetitionCounter = 0
                    End If

                ElseIf mrCurrentElement.nodeName = "GROUP" Then
                    If InUse(mrCurrentElement) Then
                        ' bDirDown True means the cursor came up from this group's children. The
                        ' group is left by its sibling or parent instead of being entered again.
                        If bDirDown Then
                            If mrCurrentElement.nextSibling Is Nothing Then
                                mrCurrentElement = mrCurrentElement.parentNode
                                bDirDown = True
                                'Always try to process this element
                                bContinue = True '09.10.2008
                                iRepetitionCounter = 0
                            Else
                                mrCurrentElement = mrCurrentElement.nextSibling
                                bDirDown = False
                                'Always try to process this element
                                bContinue = True '09.10.2008
                                iRepetitionCounter = 0
                            End If
                        Else
                            mrCurrentElement = mrCurrentElement.firstChild
                            bDirDown = False
                            'Always try to process this element
                            bContinue = True '09.10.2008
                            iRepetitionCounter = 0
                        End If

                    Else
                        If mrCurrentElement.nextSibling Is Nothing Then
                            mrCurrentElement = mrCurrentElement.parentNode
                            bDirDown = True
                            'Always try to process this element
                            bContinue = True '09.10.2008
                            iRepetitionCounter = 0
                        Else
                            mrCurrentElement = mrCurrentElement.nextSibling
                            bDirDown = False
                            'Always try to process this element
                            bContinue = True '09.10.2008
                            iRepetitionCounter = 0
                        End If
                    End If
                Else
                    ' The sibling exists here, because the Nothing case is handled above.
                    mrCurrentElement = mrCurrentElement.nextSibling
                    iRepetitionCounter = 0

                    If mrCurrentElement.nodeName = "GROUP" Then
                        If InUse(mrCurrentElement) Then
                            mrCurrentElement = mrCurrentElement.firstChild
                            bDirDown = False
                            'Always try to process this element
                            bContinue = True '09.10.2008
                        Else
                            ' An unused group keeps the cursor. The next pass takes the GROUP
                            ' branch above and moves past it.
                            bDirDown = False
                            'Always try to process this element
                            bContinue = True '09.10.2008
                        End If
                    Else
                        If InUse(mrCurrentElement) Then
                            MoveNextElement = True
                            iRepetitionCounter = iRepetitionCounter + 1
                        Else
                            'Always try to process this element
                            bContinue = True '09.10.2008
                            bDirDown = False
                        End If
                    End If
                End If
            Else
                If mrCurrentElement.attributes.length > 3 + iRepetitionCounter Then
                    If iRepetitionCounter = 0 Then
                        If InUse(mrCurrentElement) Then
                            MoveNextElement = True
                            iRepetitionCounter = iRepetitionCounter + 1
                        Else
                            If mrCurrentElement.nextSibling Is Nothing Then
                                mrCurrentElement = mrCurrentElement.parentNode
                                bDirDown = True
                                iRepetitionCounter = 0
                                bContinue = True
                            Else
                                mrCurrentElement = mrCurrentElement.nextSibling
                                bDirDown = False
                                iRepetitionCounter = 0
                                bContinue = True
                            End If
                        End If
                    End If
                Else
                    ' Setting the counter to reps sends the next pass into the branch that leaves
                    ' this element.
                    iRepetitionCounter = CShort(Val(mrCurrentElement.getAttribute("reps")))
                    bContinue = True
                    bDirDown = False
                End If
            End If
        End While '09.10.2008

    End Function

	Friend Function MoveFirstChild() As Boolean

		mrCurrentElement = mrCurrentElement.firstChild
		MoveFirstChild = True

	End Function
	''' <summary>
	''' The XPath is evaluated from the map root. No match leaves CurrentElement as Nothing.
	''' </summary>
	Friend Sub SetCurrentElement(ByRef sXpathString As String)

		mrCurrentElement = xmlMapDoc.documentElement.selectSingleNode(sXpathString)

	End Sub

	''' <summary>
	''' Caches the first LIN and SEQ found inside a GROUP, and the first DOC and PRC anywhere. Each
	''' is Nothing when absent. MapDoc must be set first.
	''' </summary>
	Friend Function InitiateSpecialSegments() As Boolean

		lLINCounter = 0
		lSEQCounter = 0
		lDOCCounter = 0

		mrLINElement = xmlMapDoc.documentElement.selectSingleNode("//GROUP/LIN")
		mrSEQElement = xmlMapDoc.documentElement.selectSingleNode("//GROUP/SEQ")
		mrDOCElement = xmlMapDoc.documentElement.selectSingleNode("//DOC")
		mrPRCElement = xmlMapDoc.documentElement.selectSingleNode("//PRC")
		InitiateSpecialSegments = True

	End Function

	''' <summary>
	''' External references are not resolved while loading. Returns the result of the load.
	''' </summary>
	Friend Function Init(ByRef sXMLTagSettingsFile As String) As Boolean

        'The file holding the settings for the Message Tags.
        mrXMLTagSettings.resolveExternals = False
        Init = mrXMLTagSettings.load(sXMLTagSettingsFile)
	End Function
	
    ''' <summary>
    ''' The loop ends only when the cursor stops on a non-group element. The function always returns
    ''' True.
    ''' </summary>
    Public Function FindNextPossibleSegment() As Boolean
        Dim bNextSegmentFound As Boolean
        Dim bCameUp As Boolean

        bNextSegmentFound = False

        While Not bNextSegmentFound
            'If CurrentElement is not a TG or any of it's brothers and no repetitions left and hasn't children
            'in use return false
            If Not bCameUp AndAlso CurrentElementHasChildrenInUse() Then 'not more repetitions of current element
                If Not isGroupCurrentElement() Then 'Is not a group
                    bNextSegmentFound = True
                Else 'Is a group element. I.e., go down one level
                End If
            Else
                bCameUp = False
                If CurrentElementHasMoreSiblingsInUse() Then
                    If Not isGroupCurrentElement() Then 'Is not a group
                        bNextSegmentFound = True
                    Else 'Is a group element. I.e., go down one level
                    End If
                Else : CurrentElement = CurrentElement.parentNode
                    bCameUp = True
                End If
            End If
        End While

        FindNextPossibleSegment = True

    End Function

	''' <summary>
	''' The scan starts at index 1, so the first child is skipped. Children whose names begin with
	''' TG are skipped. A child in use becomes the cursor. Errors, such as an index past the end,
	''' return False.
	''' </summary>
	Private Function CurrentElementHasChildrenInUse() As Boolean
		Dim lCounter As Integer

        On Error GoTo CurrentElementHasChildrenInUseRet

        If Not mrCurrentElement.hasChildNodes Then
            Exit Function
        End If

        'Indicates if there are further siblings in use (The first child has been tested)
        For lCounter = 1 To 100
            If Left(mrCurrentElement.childNodes.Item(lCounter).nodeName, 2) <> "TG" Then
                If InUse(mrCurrentElement.childNodes.Item(lCounter)) Then

                    mrCurrentElement = mrCurrentElement.childNodes.Item(lCounter)
                    CurrentElementHasChildrenInUse = True
                    Exit Function

                End If
            End If 'qualifier not TGroup

            'If the next brother is the last child then no children in use
            'Previous solution did not consider the situation with a TG.
            If lCounter >= mrCurrentElement.childNodes.length - 1 Then
                CurrentElementHasChildrenInUse = False
                Exit Function
            End If

        Next lCounter

CurrentElementHasChildrenInUseRet:

    End Function

	''' <summary>
	''' The cursor advances even when nothing is found and is left on the last sibling, returning
	''' False.
	''' </summary>
	Private Function CurrentElementHasMoreSiblingsInUse() As Boolean

        While Not mrCurrentElement.nextSibling Is Nothing
            mrCurrentElement = mrCurrentElement.nextSibling
            If InUse(mrCurrentElement) Then
                CurrentElementHasMoreSiblingsInUse = True 'Element in use
                Exit Function
            End If
        End While

    End Function

    Private Function isGroupCurrentElement() As Boolean

        ' Names longer than three characters count as groups. For example "GROUP" is a group and
        ' "LIN" is a segment.
        If Len(mrCurrentElement.nodeName) > 3 Then
            isGroupCurrentElement = True
        Else
            isGroupCurrentElement = False
        End If

    End Function

    ''' <summary>
    ''' The array has one row per GROUP node. Each group's number attribute is used as its row, so
    ''' numbers must lie between 0 and count-1. Any other value raises an error and returns False.
    ''' </summary>
    Public Function setGroupMaxRep() As Boolean
        'Save the value for max repetition of the outermost group
        Dim oXmlNodeList As MSXML2.IXMLDOMNodeList
        oXmlNodeList = xmlMapDoc.documentElement.selectNodes("//GROUP")
        Dim oXMLElement As MSXML2.IXMLDOMElement
        Dim lCounter As Short
        ReDim aGroupMaxRep(oXmlNodeList.length - 1, 1)
        On Error GoTo PG_Error

        For lCounter = 0 To oXmlNodeList.length - 1


            oXMLElement = oXmlNodeList.item(lCounter)
            ' For example, a group with number="2" and reps="5" whose first child is SEQ fills row
            ' 2 with ("5", "SEQ").
            aGroupMaxRep(Val(CStr(oXMLElement.getAttribute("number"))), 0) = CStr(oXMLElement.getAttribute("reps"))
            If oXMLElement.hasChildNodes Then
                aGroupMaxRep(Val(CStr(oXMLElement.getAttribute("number"))), 1) = oXMLElement.firstChild.nodeName
            Else
                aGroupMaxRep(Val(CStr(oXMLElement.getAttribute("number"))), 1) = ""
            End If
        Next lCounter

        setGroupMaxRep = True

        Exit Function

PG_Error:
    End Function


    Private Sub Class_Initialize_Renamed()

        iRepetitionCounter = 1 '05.08.2008

    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
End Class
