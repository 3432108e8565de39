' Presents an XML document as a forward-only data reader. LoadFromFile or LoadFromXMLString parses
' the XML and selects the record nodes with an XPath. Read then steps through those nodes, and
' GetString returns a child element or attribute of the current node. LoadXMLDefintions fills a
' field table from a mapping file, and GetOrdinal, GetName, GetFormat, GetERPName, GetDataTypeName
' and GetString all index that table, so it must be loaded before any of them. GetString uses each
' field's mapped format to rewrite dates and numbers. Option Compare Text makes every "=" string
' comparison here case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Public Class ReaderWCF
	''' <summary>
	''' Field table with one column per mapped field. Rows 0 to 4 hold FieldName, FieldType,
	''' DisplaySequence, BB_FieldName and BB_Format; optional rows stay Nothing when the mapping
	''' omits them.
	''' </summary>
	Private aFields(,) As String
	Private XMLDoc As System.Xml.XmlDocument
	Private nodCurrent As System.Xml.XmlNode
	Private NodeList As System.Xml.XmlNodeList
	''' <summary>
	''' Taken from the mapping's NoOfElements attribute, not counted from its Field nodes. It stays
	''' -1 until a mapping is loaded.
	''' </summary>
	Dim iFieldCount As Integer = -1
	''' <summary>
	''' Index of the current node. It starts at -1 so the first Read moves to item 0.
	''' </summary>
	Private iElementNo As Long = -1
	''' <summary>
	''' Number of nodes the XPath selected. It stays -1 until a load, so HasRows is False and Read
	''' returns False.
	''' </summary>
	Private iNoOfElements As Long = -1
	Private sCompanyName As String = ""
	Private sCompanyCode As String = ""

	''' <summary>
	''' Unlike LoadFromXMLString, parse or XPath errors leave this method unwrapped and reach the
	''' caller as thrown.
	''' </summary>
	Public Function LoadFromFile(ByVal sFileName As String, ByVal xPath As String) As Boolean
		XMLDoc = New System.Xml.XmlDocument
		XMLDoc.Load(sFileName)
		Dim NamespaceManager As New System.Xml.XmlNamespaceManager(XMLDoc.NameTable)
		' XPath has no default namespace, so the root's namespace is bound to the prefix ISO.
		' Callers must then write element steps as ISO:Name.
		NamespaceManager.AddNamespace("ISO", XMLDoc.DocumentElement.NamespaceURI)
		NodeList = XMLDoc.SelectNodes(xPath, NamespaceManager)
		iNoOfElements = NodeList.Count
	End Function
	Public Function LoadFromXMLString(ByVal sXML As String, ByVal xPath As String) As Boolean
		Try
			XMLDoc = New System.Xml.XmlDocument
			XMLDoc.LoadXml(sXML)
			Dim NamespaceManager As New System.Xml.XmlNamespaceManager(XMLDoc.NameTable)
			NamespaceManager.AddNamespace("ISO", XMLDoc.DocumentElement.NamespaceURI)
			NodeList = XMLDoc.SelectNodes(xPath, NamespaceManager)
			iNoOfElements = NodeList.Count
		Catch ex As Exception
			' A failed load clears the document, and the new exception carries the XML and xPath
			' for diagnosis.
			XMLDoc = Nothing
			Throw New Exception("DAL.ReaderWCF.LoadFromXMLString" & vbCrLf & "Error occured during load: " & ex.Message & vbCrLf & "XML: " & sXML & vbCrLf & "xPath: " & xPath)

		End Try
	End Function
	''' <summary>
	''' Reads Mapping_&lt;sNameOfWCF&gt;.xml into aFields. At run time the file is taken from the
	''' WCF folder beside the application; otherwise a fixed folder is chosen by the company name.
	''' Any failure, including the not-found exception below, is replaced by error 11003.
	''' </summary>
	Friend Function LoadXMLDefintions(ByVal sNameOfWCF As String) As Boolean
		Dim sFile As String = ""
		Dim xDoc As Object = New System.Xml.XmlDocument
		Dim NamespaceManager As System.Xml.XmlNamespaceManager
		Dim eDefinition As System.Xml.XmlElement
		Dim xDefinitionNodes As System.Xml.XmlNodeList
		Dim xNode As System.Xml.XmlNode
		Dim sPath As String = ""

		Try

			If Not VB_Utils.RunTime Then
				' Some names must match exactly and others only need to contain a given word. The
				' first branch that matches wins, and a name matching none leaves sFile as
				' initialised.
				If sCompanyName = "EvriTor AS" Or sCompanyName = "EvriTor US" Or sCompanyName = "ECom USA" Or sCompanyName = "EvriTor_BCNY" Then
					' 27.06.2024 - Lagt til ECom USA 
					sFile = "C:\Slett\EvriTor\WEBServices\WCF\Mapping_" & sNameOfWCF & ".xml"

				ElseIf sCompanyName = "ZalriTec" Then
					sFile = "C:\Slett\ZalriTec_XLedger\WCF\Mapping_" & sNameOfWCF & ".xml"

				ElseIf InStr(sCompanyName, "Cyverio", CompareMethod.Text) > 0 Then
					sFile = "C:\Slett\Cyverio\WCF\Mapping_" & sNameOfWCF & ".xml"

				ElseIf sCompanyName.ToUpper.IndexOf("ZENRITEC") > -1 Then
					sFile = "C:\Slett\ZENRITEC\WCF\Mapping_" & sNameOfWCF & ".xml"

                ElseIf sCompanyName.ToUpper.IndexOf("GARRALIX") > -1 Then
                    sFile = "C:\Slett\GARRALIX\WCF\Mapping_" & sNameOfWCF & ".xml"

                ElseIf sCompanyName.ToUpper.IndexOf("EVDEMEX") > -1 Then
                    sFile = "C:\Slett\EvdeMex\WCF\Mapping_" & sNameOfWCF & ".xml"

                ElseIf sCompanyName = "Pelbevia" Then
                    sFile = "C:\Slett\Pelbevia\WS\WCF\Mapping_" & sNameOfWCF & ".xml"

                ElseIf sCompanyName.ToUpper.IndexOf("SOLVETRO") > -1 Then
                    sFile = "C:\Slett\SOLVETRO\Naviga\WCF\Mapping_" & sNameOfWCF & ".xml"

                    ' 21.03.2024
                ElseIf sCompanyName = "SYVOZA" Or sCompanyName = "SYVOZA_NO" Or sCompanyName = "SYVOZA_SE" Or sCompanyName = "SYVOZA_SF" Then
                    sFile = "C:\Slett\Syvoza\WCF\Mapping_" & sNameOfWCF & ".xml"
                End If

            Else
                sFile = My.Application.Info.DirectoryPath & "\WCF\Mapping_" & sNameOfWCF & ".xml"
            End If

            ' Dir returns an empty string for a missing file. The Catch below still turns this
            ' exception into error 11003, so this message is lost.
            If Dir(sFile) = "" Then
                Throw New Exception("Mappingfile not found!" & vbCrLf & "Filename: " & sFile & vbCrLf & "sNameOfWCF: " & sNameOfWCF)
            End If

            ' xDoc is typed Object, so Load, NameTable and DocumentElement are late-bound calls
            ' under Option Strict Off.
            xDoc.Load(sFile)
            NamespaceManager = New System.Xml.XmlNamespaceManager(xDoc.NameTable)
            NamespaceManager.AddNamespace("ISO", xDoc.DocumentElement.NamespaceURI)
            eDefinition = CType(xDoc.SelectSingleNode("/ISO:Definition", NamespaceManager), System.Xml.XmlElement)
            ' Val yields 0 when the attribute is missing or not numeric.
            iFieldCount = Val(eDefinition.GetAttribute("NoOfElements"))

            xDefinitionNodes = eDefinition.SelectNodes("ISO:Fields/ISO:Field", NamespaceManager)

            ' Starts with one empty column. A column is added only once column 0 is filled, so the
            ' first Field reuses it: three Fields give upper bound 2, and no Fields leave one
            ' empty column.
            ReDim aFields(4, 0)

            If xDefinitionNodes.Count > 0 Then
                For Each xNode In xDefinitionNodes
                    If Not aFields(0, 0) Is Nothing Then
                        ReDim Preserve aFields(4, aFields.GetUpperBound(1) + 1)
                    End If
                    ' FieldName and FieldType are required; a Field lacking either fails here with
                    ' error 11003.
                    aFields(0, aFields.GetUpperBound(1)) = xNode.SelectSingleNode("ISO:FieldName", NamespaceManager).InnerText
                    aFields(1, aFields.GetUpperBound(1)) = xNode.SelectSingleNode("ISO:FieldType", NamespaceManager).InnerText
                    If Not xNode.SelectSingleNode("ISO:DisplaySequence", NamespaceManager) Is Nothing Then
                        aFields(2, aFields.GetUpperBound(1)) = xNode.SelectSingleNode("ISO:DisplaySequence", NamespaceManager).InnerText
                    End If
                    If Not xNode.SelectSingleNode("ISO:BB_FieldName", NamespaceManager) Is Nothing Then
                        aFields(3, aFields.GetUpperBound(1)) = xNode.SelectSingleNode("ISO:BB_FieldName", NamespaceManager).InnerText
                    End If
                    If Not xNode.SelectSingleNode("ISO:BB_Format", NamespaceManager) Is Nothing Then
                        aFields(4, aFields.GetUpperBound(1)) = xNode.SelectSingleNode("ISO:BB_Format", NamespaceManager).InnerText
                    End If
                Next
            End If

        Catch
            Err.Raise(11003, "DAL.ReaderWCF.LoadXMLDefinitions", "Error loading mappingfile!" & vbCrLf & "Filename: " & sFile & vbCrLf & "sNameOfWCF: " & sNameOfWCF)

        End Try

    End Function
    Public Function FieldCount() As Integer
        FieldCount = iFieldCount
    End Function
    Public Function RecordCount() As Long
        RecordCount = iNoOfElements
    End Function
    Public Function HasRows() As Boolean
        HasRows = iNoOfElements > 0
    End Function
    ''' <summary>
    ''' Each column is tested against both FieldName and BB_FieldName, and the first column matching
    ''' either wins. The result is -1 when nothing matches.
    ''' </summary>
    Public Function GetOrdinal(ByVal sFieldName As String) As Integer
        Dim iFieldNo As Integer = -1
        Dim i As Integer

        For i = 0 To aFields.GetUpperBound(1)
            If sFieldName = aFields(0, i) Then
                iFieldNo = i
                Exit For
            End If
            If sFieldName = aFields(3, i) Then
                iFieldNo = i
                Exit For
            End If
        Next i
        GetOrdinal = iFieldNo
    End Function

    ''' <summary>
    ''' The name of field iFieldNo: its BB_FieldName where the mapping gives one, else its
    ''' FieldName. GetOrdinal and GetERPName take either form back.
    ''' </summary>
    Public Function GetName(ByVal iFieldNo As Integer) As String
        If VB_Utils.EmptyString(aFields(3, iFieldNo)) Then
            GetName = aFields(0, iFieldNo)
        Else
            GetName = aFields(3, iFieldNo)
        End If
    End Function

    'R: 29.2.2012
    'O: sett tilbake MB format
    'Returnerer format
    Public Function GetFormat(ByVal iFieldNo As Integer) As String
        Dim sFormat As String = ""

        ' Nothing when the Field has no BB_Format; GetString treats that as no formatting.
        sFormat = aFields(4, iFieldNo)

        GetFormat = sFormat
    End Function

    'R: 29.2.2012
    'O: sett tilbake normalisert navn
    'Returnerer fieldname
    'Normerer mellom full navn og MB navn
    Public Function GetERPName(ByVal sFieldName As String) As String
        'R: 30.01.2022
        'O: Hvis vi får inn ERP, skal vi også returnere dette navnet
        Dim sERPName As String = ""
        Dim i As Integer

        ' Maps either name form back to FieldName. Within a column BB_FieldName is tested first,
        ' and the result is an empty string when no column matches.
        For i = 0 To aFields.GetUpperBound(1)
            If aFields(3, i) = sFieldName Then
                sERPName = aFields(0, i)
                Exit For
            End If
            If aFields(0, i) = sFieldName Then
                sERPName = aFields(0, i)
                Exit For
            End If
        Next i

        GetERPName = sERPName
    End Function
    Public Function GetDataTypeName(ByVal iFieldNo As Integer) As String

        ' Returns the FieldType text exactly as written in the mapping.
        GetDataTypeName = aFields(1, iFieldNo)

    End Function
    Public Function Read() As Boolean
        Dim bReturnValue As Boolean

        Try
            ' Stops at index iNoOfElements - 1. With three nodes, Read returns True three times
            ' and then False.
            If iElementNo < iNoOfElements - 1 Then
                iElementNo = iElementNo + 1
                nodCurrent = NodeList.Item(iElementNo)
                bReturnValue = True
            Else
                bReturnValue = False
            End If
        Catch
            Err.Raise(11004, "DAL.ReaderWCF.Read", "Error finding node!" & vbCrLf & "iElementNo: " & iElementNo.ToString)
        End Try

        Read = bReturnValue

    End Function
    Public Function GetString(ByVal sFieldName As String) As String
        Dim sReturnvalue As String
        Dim sFormat As String = ""
        Dim sOldDecimalSeparator As String = ","
        Dim sNewDecimalSeparator As String = ","
        Dim sFieldMultiplier As String = "1"
        Dim iDecs As Object = 2

        Try
            sReturnvalue = ""
            If sFieldName <> "" Then

                ' 06.01.2023 - endret fra SelectSingleNode til indexerer
                If Not nodCurrent.SelectSingleNode(sFieldName) Is Nothing Then
                    sReturnvalue = nodCurrent(sFieldName).InnerText
                Else
                    sReturnvalue = nodCurrent.Attributes(sFieldName).Value
                End If

            End If

            ' A name absent from the mapping gives ordinal -1. The array access then fails and
            ' raises error 11005, even though the value itself was found.
            sFormat = GetFormat(GetOrdinal(sFieldName))

            If Not VB_Utils.EmptyString(sFormat) Then
                ' A format containing both D and M is treated as a date. Only the four listed
                ' patterns are rewritten to eight digits, year then month then day; any other date
                ' format leaves the text unchanged.
                If InStr(sFormat.ToUpper, "D", CompareMethod.Text) > 0 And InStr(sFormat.ToUpper, "M", CompareMethod.Text) > 0 Then
                    Select Case sFormat.ToUpper
                        Case "YYYY-MM-DD", "YYYY/MM/DD"
                            ' Takes characters 1-4, 6-7 and 9-10, skipping the two separators.
                            sReturnvalue = Left(sReturnvalue, 4) & Mid(sReturnvalue, 6, 2) & Mid(sReturnvalue, 9, 2)
                        Case "DD-MM-YYYY", "DD/MM/YYYY"
                            ' Takes the last four characters, then characters 4-5, then the first
                            ' two.
                            sReturnvalue = Right(sReturnvalue, 4) & Mid(sReturnvalue, 4, 2) & Left(sReturnvalue, 2)
                    End Select

                Else
                    'Desimaltegn
                    If sReturnvalue.IndexOf(",") > -1 Then
                        sOldDecimalSeparator = ","
                    ElseIf sReturnvalue.IndexOf(".") > -1 Then
                        sOldDecimalSeparator = "."
                    Else
                        sOldDecimalSeparator = ""
                    End If

                    If sOldDecimalSeparator <> "" AndAlso sOldDecimalSeparator <> sNewDecimalSeparator Then
                        sReturnvalue = sReturnvalue.Replace(sOldDecimalSeparator, sNewDecimalSeparator)
                    End If
                    iDecs = Len(sFormat) - Len(Replace(sFormat, "#", ""))
                    sFieldMultiplier = VB_Utils.KeepNumericsOnly(sFormat)
                    ' The multiplier is whatever VB_Utils.KeepNumericsOnly returns for the format.
                    ' If that gives "100", a value of 2 becomes "200"; an empty result or Val of
                    ' zero leaves the text as it is.
                    If Not VB_Utils.EmptyString(sFieldMultiplier) AndAlso Val(sFieldMultiplier) <> 0 Then
                        sReturnvalue = (CDbl(sReturnvalue) * Val(sFieldMultiplier)).ToString
                    End If

                End If
            End If

        Catch
            Err.Raise(11005, "DAL.ReaderWCF.GetString", "Error getting string!" & vbCrLf & "sFieldName: " & sFieldName)

        End Try

        GetString = sReturnvalue

    End Function

    ''' <summary>
    ''' Must be set before LoadXMLDefintions, because outside run time the company name picks the
    ''' mapping folder.
    ''' </summary>
    Public WriteOnly Property NameOfCompany() As String
        Set(ByVal Value As String)
            sCompanyName = Value
        End Set
    End Property

End Class
