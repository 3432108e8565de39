' Builds an ISO 20022 pain.002.001.03 customer payment status report and saves it as a file.
' Content is written through an XmlWriter appended under the CstmrPmtStsRpt element: first a group
' header, then a block that points back to the original message. The namespace attributes are
' added to the root only after that writer is closed. The file is then written to
' sEDI_FilenameCONTRLMessage.
Partial Public Class BabelFile

    Private Function CreatePain_002_001_03(ByVal sCreationDateTime As String, ByVal sOriginalMessageName As String, ByVal bOK As Boolean) As Boolean
        Dim xDoc As System.Xml.XmlDocument
        Dim xDec As System.Xml.XmlDeclaration
        Dim xDocEl As System.Xml.XmlElement
        Dim oXMLElementDeclaration As System.Xml.XmlElement
        Dim sMsgStartYear As String
        Dim sMsgEndYear As String
        Dim sMsgStart As String
        Dim sMsgEnd As String
        Dim xDocRoot As System.Xml.XmlElement
        Dim xTmpAttr As System.Xml.XmlAttribute
        Dim xTmpEl As System.Xml.XmlElement
        Dim xTmpEl2 As System.Xml.XmlElement
        Dim xTmpEl3 As System.Xml.XmlElement
        Dim f As Scripting.FileSystemObject
        Dim sTxtCDV As String = ""
        Dim sIB As String = ""

        Try
            xDoc = New System.Xml.XmlDocument
            xDoc.PreserveWhitespace = True

            xDec = xDoc.CreateXmlDeclaration("1.0", "UTF-8", "yes")
            xDocEl = xDoc.CreateElement("Document")

            xDoc.InsertBefore(xDec, xDoc.DocumentElement)
            xDoc.AppendChild(xDocEl)
            xTmpEl = xDoc.CreateElement("CstmrPmtStsRpt")
            xDocEl.AppendChild(xTmpEl)

            ' The navigator's writer only commits its content into xTmpEl when it is closed at End
            ' Using, so everything that touches the finished tree must come after this block.
            Using writer As Xml.XmlWriter = xTmpEl.CreateNavigator().AppendChild()
                writer.WriteStartElement("GrpHdr")

                'MessageID: Filname
                sIB = "BB" & Now.ToString("yyyyMMddHHmmssff") & "-" & nIndex.ToString
                ' The id is "BB", a 16-digit timestamp ending in hundredths of a second, "-", then
                ' nIndex; with nIndex 12 it is 21 characters and stays whole, and Right only cuts
                ' the leading characters once nIndex has more than 16 digits.
                sTxtCDV = Right(sIB, 35)
                writer.WriteStartElement("MsgId")
                writer.WriteString(sTxtCDV)
                writer.WriteEndElement()

                sTxtCDV = ""
                ' Gives local time as yyyy-MM-ddTHH:mm:ss with no fraction or offset.
                sTxtCDV = Format(Now, "yyyy-MM-dd")
                sTxtCDV = sTxtCDV & "T"
                sTxtCDV = sTxtCDV & Format(Now, "HH:mm:ss")

                writer.WriteStartElement("CreDtTm")
                writer.WriteString(sTxtCDV)
                writer.WriteEndElement()

                writer.WriteStartElement("InitgPty")
                writer.WriteStartElement("Id")
                writer.WriteStartElement("OrgId")
                writer.WriteStartElement("Othr")
                writer.WriteStartElement("Id")
                ' sIDENT_Receiver is reported as the initiating party, with the scheme code CUST.
                writer.WriteString(sIDENT_Receiver)
                writer.WriteEndElement()
                writer.WriteStartElement("SchmeNm")
                writer.WriteStartElement("Cd")
                writer.WriteString("CUST")
                writer.WriteEndElement()
                writer.WriteEndElement()
                writer.WriteEndElement()
                writer.WriteEndElement()
                writer.WriteEndElement()
                writer.WriteEndElement()
                ' Seven closes unwind Id, Cd, SchmeNm, Othr, OrgId, Id and InitgPty, and this
                ' eighth one closes GrpHdr so that OrgnlGrpInfAndSts becomes its sibling.
                writer.WriteEndElement()

                writer.WriteStartElement("OrgnlGrpInfAndSts")
                writer.WriteStartElement("OrgnlMsgId")
                writer.WriteString(sEDI_MessageNo)
                writer.WriteEndElement()
                writer.WriteStartElement("OrgnlMsgNmId")
                writer.WriteString(sOriginalMessageName)
                writer.WriteEndElement()
                writer.WriteStartElement("OrgnlCreDtTm")
                writer.WriteString(sCreationDateTime)
                writer.WriteEndElement()
                writer.WriteStartElement("GrpSts")
                ' The group status is the fixed value ACTC whatever the caller passes in.
                writer.WriteString("ACTC")
                writer.WriteEndElement()
                writer.WriteEndElement()
            End Using
            'Create Document Element with attributes
            sMsgStart = "urn:iso:std:iso:20022:tech:xsd:pain.002.001.03"
            sMsgEnd = "http://www.w3.org/2001/XMLSchema-instance"
            xDocEl.SetAttribute("xmlns", sMsgStart)
            xDocEl.SetAttribute("xmlns:xsi", sMsgEnd)
            ' This overload puts schemaLocation in the XMLSchema-instance namespace, which the
            ' xmlns:xsi attribute above declares.
            xDocEl.SetAttribute("schemaLocation", sMsgEnd, _
                "urn:iso:std:iso:20022:tech:xsd:pain.002.001.03 pain.002.001.03")

            ' The StreamWriter replaces any existing file at this path and uses .NET's default
            ' UTF-8 encoding, which matches the declaration.
            Using swrt As New System.IO.StreamWriter(sEDI_FilenameCONTRLMessage)
                swrt.Write(xDoc.OuterXml)
                swrt.Close()
            End Using

            xDoc = Nothing

        Catch ex As Exception

            ' The exception is rethrown with a fixed function label in front of the original
            ' message, so callers never get False back.
            Throw New Exception("Function: WriteISO_20022NordeaeGateway" & vbCrLf & ex.Message)

        Finally
            If Not xDoc Is Nothing Then
                xDoc = Nothing
            End If
            If Not xDec Is Nothing Then
                xDec = Nothing
            End If
            If Not xDocEl Is Nothing Then
                xDocEl = Nothing
            End If
            If Not xTmpEl3 Is Nothing Then
                xTmpEl3 = Nothing
            End If
            If Not xTmpEl2 Is Nothing Then
                xTmpEl2 = Nothing
            End If
            If Not xTmpEl Is Nothing Then
                xTmpEl = Nothing
            End If
            If Not f Is Nothing Then
                f = Nothing
            End If
        End Try

        ' This line is only reached when the file was written without an exception.
        Return True

    End Function

End Class
