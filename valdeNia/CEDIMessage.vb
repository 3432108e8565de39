' Turns the header segment of an EDI import into an XML element and records its separator
' characters. Init must run first to store the shared import helper, the target DOM document and
' the settings object. With an empty segment, AddXMLHeader writes the separators already held in
' the settings onto a new UNA element under the document root. With a segment that starts with the
' header tag, it reads the separators from the segment and writes them both to the element and
' back into the settings, so later parsing uses them.
Option Compare Text
Option Strict Off
Option Explicit On

Imports MSXML2
Friend Class CEDIMessage
	
	Private mrAppAdmImport As CAppAdmImport
	
	Private mrXmlDoc As MSXML2.DOMDocument40
	Private mrEDISettingsImport As CEdiSettingsImport
	
	Friend Function AddXMLHeader(ByRef sSegment As String) As MSXML2.IXMLDOMElement
		Dim sXpathString As String
		Dim oXmlNode As MSXML2.IXMLDOMElement
		Dim oHeaderNode As MSXML2.IXMLDOMElement
		Dim oRootXmlNode As MSXML2.IXMLDOMElement
		Dim sHeaderStart As String
        On Error GoTo AddXMLHeader_Err

        If Not EmptyString(sSegment) AndAlso Left(sSegment, mrEDISettingsImport.SegmentLength) <> mrEDISettingsImport.Start Then
        End If


        sXpathString = "//HEADER"
        ' The start attribute of the HEADER node is the tag a header segment must begin with;
        ' Option Compare Text makes that comparison case-insensitive.
        oHeaderNode = mrEDISettingsImport.GetElementNode(sXpathString)
        sHeaderStart = CStr(oHeaderNode.getAttribute("start"))

        oRootXmlNode = mrXmlDoc.documentElement
        If EmptyString(sSegment) Then
            oXmlNode = mrAppAdmImport.AddXMLElement(oRootXmlNode, "UNA", -1, -1)

            oXmlNode.setAttribute("elementsep", mrEDISettingsImport.ElementSep)
            oXmlNode.setAttribute("groupsep", mrEDISettingsImport.GroupSep)
            oXmlNode.setAttribute("decimalsep", mrEDISettingsImport.DecimalSep)
            oXmlNode.setAttribute("escape", mrEDISettingsImport.EscapeChar)
            oXmlNode.setAttribute("segmentsep", mrEDISettingsImport.SegmentSep)
        Else
            If sHeaderStart = Left(sSegment, mrEDISettingsImport.SegmentLength) Then
                oXmlNode = mrAppAdmImport.AddXMLElement(oRootXmlNode, Left(sSegment, mrEDISettingsImport.SegmentLength), -1, -1)

                ' Separators are read by position after the tag. For example, with SegmentLength 3
                ' and segment "UNA:+.? '", the values are ':' element, '+' group, '.' decimal, '?'
                ' escape and ''' segment; position 8 is skipped.
                oXmlNode.setAttribute("elementsep", Mid(sSegment, mrEDISettingsImport.SegmentLength + 1, 1))
                mrEDISettingsImport.ElementSep = Mid(sSegment, mrEDISettingsImport.SegmentLength + 1, 1)
                oXmlNode.setAttribute("groupsep", Mid(sSegment, mrEDISettingsImport.SegmentLength + 2, 1))
                mrEDISettingsImport.GroupSep = Mid(sSegment, mrEDISettingsImport.SegmentLength + 2, 1)
                oXmlNode.setAttribute("decimalsep", Mid(sSegment, mrEDISettingsImport.SegmentLength + 3, 1))
                mrEDISettingsImport.DecimalSep = Mid(sSegment, mrEDISettingsImport.SegmentLength + 3, 1)
                oXmlNode.setAttribute("escape", Mid(sSegment, mrEDISettingsImport.SegmentLength + 4, 1))
                mrEDISettingsImport.EscapeChar = Mid(sSegment, mrEDISettingsImport.SegmentLength + 4, 1)
                oXmlNode.setAttribute("segmentsep", Mid(sSegment, mrEDISettingsImport.SegmentLength + 6, 1))
                mrEDISettingsImport.SegmentSep = Mid(sSegment, mrEDISettingsImport.SegmentLength + 6, 1)

            End If
        End If
        ' Nothing is returned when a non-empty segment lacks the header tag, or when an error
        ' reaches the handler before this line.
        AddXMLHeader = oXmlNode

        Exit Function

AddXMLHeader_Err:

    End Function

    ''' <summary>
    ''' Returns False if the document or settings object is Nothing; fields assigned before the
    ''' failing check keep their new values.
    ''' </summary>
    Public Function Init(ByRef rAppAdmImport As CAppAdmImport, ByRef rXmlDoc As MSXML2.DOMDocument40, ByRef rEDISettingsImport As CEdiSettingsImport) As Boolean


        On Error GoTo Init_Error

        mrAppAdmImport = rAppAdmImport

        If rXmlDoc Is Nothing Then GoTo Init_Error
        mrXmlDoc = rXmlDoc

        If rEDISettingsImport Is Nothing Then GoTo Init_Error
        mrEDISettingsImport = rEDISettingsImport

        Init = True


		Exit Function

Init_Error:

		Init = False

	End Function
	
	
	
	Private Sub Class_Initialize_Renamed()
		
		
	End Sub
	
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
End Class
