' Builds EDIFACT service segments as strings: the UNA service string, the UNB interchange header,
' the UNH message header, and the UNT and UNZ trailers. Separators and party identifiers are read
' from an MSXML DOM document. Most builders run their body in a For loop that passes once, so Exit
' For can stop at the first missing value and leave an "ERROR, ..." text as the result. GetValue
' makes sure a node exists before CreateUNB reads it. CreateUNB passes back the interchange
' reference it generates, and CreateUNZ is given that reference so the header and trailer carry
' the same value.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Module CreateServiceSeg
    
	Public Function CreateUNA(ByRef XMLDoc As MSXML2.DOMDocument40) As String
		
		'Creates a service identification string in a EDIFACT interchange
		
		Dim sElement As String
		Dim sGroup As String
		Dim sDecimal As String
		Dim sEscapeCharacter As String
		Dim sSegmentSeperator As String
		Dim ixmlElement As MSXML2.IXMLDOMElement
		Dim lCounter As Short
		
		For lCounter = 0 To 0
			ixmlElement = XMLDoc.selectSingleNode("//UNA")
			If ixmlElement Is Nothing Then
				CreateUNA = "ERROR, Not able to find the component data element seperator under UNA."
				Exit For
			End If
			
			sElement = ixmlElement.getAttribute("elementsep")
			If Len(sElement) = 0 Then
				CreateUNA = "ERROR, Not able to find the component data element seperator under UNA."
				Exit For
			End If
			
			sGroup = ixmlElement.getAttribute("groupsep")
			If Len(sGroup) = 0 Then
				CreateUNA = "ERROR, Not able to find the data element seperator under UNA."
				Exit For
			End If
			
			sDecimal = ixmlElement.getAttribute("decimalsep")
			If Len(sDecimal) = 0 Then
				CreateUNA = "ERROR, Not able to find the decimal notation under UNA."
				Exit For
			End If
			
			sEscapeCharacter = ixmlElement.getAttribute("escape")
			If Len(sEscapeCharacter) = 0 Then
				CreateUNA = "ERROR, Not able to find the release character under UNA."
				Exit For
			End If
			
			sSegmentSeperator = ixmlElement.getAttribute("segmentsep")
			If Len(sSegmentSeperator) = 0 Then
				CreateUNA = "ERROR, Not able to find the segment seperator"
				Exit For
			End If
			
			' The characters go in this order: component separator, data element separator,
			' decimal mark, release character, a fixed space, then the segment terminator. For
			' example, ":", "+", ".", "?" and "'" give "UNA:+.? '".
			CreateUNA = "UNA" & Trim(sElement) & Trim(sGroup) & Trim(sDecimal) & Trim(sEscapeCharacter) & " " & Trim(sSegmentSeperator)
		Next lCounter
		
	End Function
	
	Public Function CreateUNB(ByRef XMLDoc As MSXML2.DOMDocument40, ByRef sApplicationReference As String, ByRef lBabelFile_ID As Integer, ByRef sInterchangeReference As String, Optional ByRef sAddToXPath As String = "", Optional ByRef sCompanyNo As String = "") As String
		
		'Creates a interchange header line in a EDIFACT interchange
		
		Dim sSyntaxIdent As String
		Dim sVersionNo As String
		Dim sSenderIdentification As String
		Dim sRecipentIdentification As String
		Dim lCounter As Short
		Dim ixmlElement As MSXML2.IXMLDOMElement
		
		For lCounter = 0 To 0
			
			' UNB.S001.0001 Syntax identifier
			sSyntaxIdent = GetValue(XMLDoc, "//UNB/TG010/T0001" & sAddToXPath)
			If Len(sSyntaxIdent) = 0 Then
				CreateUNB = "ERROR, Not able to create a Syntax identifier"
				Exit For
			End If
			
			'UNB.S001.0002 Syntax version
			sVersionNo = GetValue(XMLDoc, "//UNB/TG010/T0002" & sAddToXPath)
			If Len(sVersionNo) = 0 Then
				CreateUNB = "ERROR, Not able to create a Syntax Version number"
				Exit For
			End If
			
			
			'UNB.S002.0010 Sender identification
			If Len(sCompanyNo) > 0 Then
				' A non-empty company number takes the place of the sender identification held in
				' the document.
				sSenderIdentification = sCompanyNo
			Else
				sSenderIdentification = GetValue(XMLDoc, "//UNB/TG030/T0010" & sAddToXPath)
			End If
			If Len(sSenderIdentification) = 0 Then
				CreateUNB = "ERROR, Not able to create a sender identification"
				Exit For
			End If
			
			'UNB.S003.0004 recipent identification
			sRecipentIdentification = GetValue(XMLDoc, "//UNB/TG020/T0004" & sAddToXPath)
			If Len(sRecipentIdentification) = 0 Then
				CreateUNB = "ERROR, Not able to create a recipent identification"
				Exit For
			End If
			
			' UNB.0020 interchange reference
			sInterchangeReference = Right(VB6.Format(Now, "YYYYMMDDHHMMSS") & "_" & Trim(Str(lBabelFile_ID)), 14)
			
			
			' The result has the form
			' "UNB+syntax:version+sender+recipient+YYMMDD:HHMM+reference++application reference'".
			CreateUNB = "UNB+" & sSyntaxIdent & ":" & sVersionNo & "+" & sSenderIdentification
			CreateUNB = CreateUNB & "+" & sRecipentIdentification & "+" & VB6.Format(Now, "YYMMDD") & ":" & VB6.Format(Now, "HHMM")
			CreateUNB = CreateUNB & "+" & sInterchangeReference & "++" & sApplicationReference & "'"
		Next lCounter
		
		
	End Function
	
	
	Public Function CreateUNG(ByRef XMLDoc As MSXML2.DOMDocument40, Optional ByRef sAddToXPath As String = "", Optional ByRef sCompanyNo As String = "") As String
		
		' Shows a message box and builds no segment, so the function returns no value.
		MsgBox("Not able to create UNG-segment", MsgBoxStyle.Critical)
		
	End Function
	
	Public Function CreateUNH(ByRef XMLDoc As MSXML2.DOMDocument40, ByRef sMessageTypeIdentifier As String, ByRef lNoofMessages As Integer) As String
		
		'Creates a Message header segment in a EDIFACT interchange
		
		Dim sAgencyCode As String
		Dim sVersionNo As String
		Dim sReleaseNo As String
		Dim sClassCode As String
		
		Dim ixmlElement As MSXML2.IXMLDOMElement
		Dim lCounter As Short
		
		For lCounter = 0 To 0
			
			'UNH.S009
			
			' UNH.S009.0065
			' UNH.S009.0052
			sVersionNo = "3"
			' UNH.S009.0054
			sReleaseNo = "1"
			
			' UNH.S009.0051
			sAgencyCode = "UN"
			
			' The message reference is the message count. With count 1 and type "PAYMUL", the
			' result is "UNH+1+PAYMUL:3:1:UN'".
			CreateUNH = "UNH+" & Trim(Str(lNoofMessages)) & "+" & sMessageTypeIdentifier & ":" & sVersionNo
			CreateUNH = CreateUNH & ":" & sReleaseNo & ":" & sAgencyCode & "'"
		Next lCounter
		
	End Function
	
	
	Public Function CreateUNT(ByRef XMLDoc As MSXML2.DOMDocument40, ByRef lNoofMessages As Integer, ByRef lNoofSegments As Integer) As String
		
		'Creates a Message trailer segment in a EDIFACT interchange
		
		Dim ixmlElement As MSXML2.IXMLDOMElement
		Dim lCounter As Short
		
		For lCounter = 0 To 0
			
			' The segment count comes first, then the message reference. For example, 12 segments
			' in message 1 give "UNT+12+1'".
			CreateUNT = "UNT+" & Trim(Str(lNoofSegments)) & "+" & Trim(Str(lNoofMessages)) & "'"
		Next lCounter
		
	End Function
	
	
	Public Function CreateUNZ(ByRef XMLDoc As MSXML2.DOMDocument40, ByRef lNoofMessages As Integer, ByRef sInterchangeReference As String) As String
		
		'Creates an interchange trailer segment in a EDIFACT interchange
		
		Dim ixmlElement As MSXML2.IXMLDOMElement
		Dim lCounter As Short
		
		For lCounter = 0 To 0
			
			' The reference should be the one CreateUNB returned, so that the trailer matches the
			' header.
			CreateUNZ = "UNZ+" & Trim(Str(lNoofMessages)) & "+" & sInterchangeReference & "'"
		Next lCounter
		
	End Function
	Public Function GetValue(ByRef XMLDoc As MSXML2.DOMDocument40, ByRef sXPath As String) As String
		Dim sTmp As String
		Dim ixmlElement As MSXML2.IXMLDOMElement
		Dim sNodeName As String
		Dim bDoesNodeExists As Boolean
		Dim i As Short
		
		bDoesNodeExists = False
		
		'Check if the value exists
		ixmlElement = XMLDoc.selectSingleNode(Left(sXPath, InStrRev(sXPath, "/") - 1))
		sNodeName = Mid(sXPath, InStrRev(sXPath, "/") + 1)
		
		
		If Not ixmlElement Is Nothing Then
		' Only the direct children of the first node matching the parent path are searched.
		For i = 0 To ixmlElement.childNodes.length - 1
			' Under Option Compare Text this name comparison ignores case.
			If ixmlElement.childNodes.item(i).nodeName = sNodeName Then
				bDoesNodeExists = True
				Exit For
			End If
		Next i
		End If
		
		If bDoesNodeExists Then
			ixmlElement = XMLDoc.selectSingleNode(sXPath)
			' The node's typed value is trimmed. When the node is not found, the result is an
			' empty string, which callers treat as missing.
			sTmp = Trim(ixmlElement.nodeTypedValue)
			
		Else
			sTmp = ""
		End If
		
		
		ixmlElement = Nothing
		GetValue = sTmp
		
	End Function
End Module
