Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Imports System.Xml
Imports vbLog
Partial Module WriteISO20022

    ''' <summary>
    ''' Builds a small test XML document and writes it to sFILE_Name. Only sFILE_Name is read; the
    ''' other parameters are left untouched.
    ''' </summary>
    Public Function TestNyKode(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef sFILE_Name As String, ByRef iVB_Format_ID As Integer, ByRef sVB_I_Account As String, ByRef sVB_AdditionalID As String, ByRef sVB_CompanyNo As String, ByRef sVB_Branch As String, ByRef sVB_ClientNo As String, ByRef sSpecial As String, ByRef eBank As BabelFiles.Bank) As Boolean
        Dim iFileNoAdd, iLastAccountNo, iLastClientNo As Integer
        Dim iPayCode As Integer

        Dim bLastDelivery As Boolean
        Dim sOldI_Account As String
        Dim bExportoBabel As Boolean

        Dim lBabel_ID As Long, lPayment_ID As Long, lInvoice_ID As Long
        Dim bFileStartWritten As Boolean, bFreetextHasBeenWritten As Boolean, bCreditAccountWritten As Boolean
        Dim bBBRecordWritten As Boolean
        Dim bReturnValue As Boolean
        Dim bVoucherNoOK As Boolean, bExportThisInvoice As Boolean, bExportThisPayment As Boolean

        Dim sErrorString As String
        Dim bExportThisBabelFile As Boolean
        Dim bSpecialCheckCreditor As Boolean
        Dim bExportInvoice As Boolean
        Dim sTmp As String

        ' ISO 20022 XML variables;
        Dim oMyXMLDoc As XmlDocument
        Dim oMyXMLDeclaration As XmlDeclaration
        Dim oDocument1 As XmlElement, oChild As XmlElement
        Dim sTxnMsgNameSpace, sSchemaLocation As String
        ' - "Constant" strings for entries on records of type x
        Dim sACCTTY As String
        ' Collection of group payment information, per debitaccount
        Dim oGroupPayments As GroupPayments, oGroupPayment As GroupPayment
        ' End ISO20022

        Debug.Print("newfile")

        oMyXMLDoc = New XmlDocument
        oMyXMLDoc.PreserveWhitespace = True
        oMyXMLDeclaration = oMyXMLDoc.CreateXmlDeclaration("1.0", "UTF-8", "yes")

        ' Create root
        oDocument1 = oMyXMLDoc.CreateElement("Document")

        ' Append root
        oMyXMLDoc.InsertBefore(oMyXMLDeclaration, oMyXMLDoc.DocumentElement)
        ' The declaration was inserted while the document had no root, so it is placed first and
        ' the root follows it.
        oMyXMLDoc.AppendChild(oDocument1)

        ' New child

        oChild = oMyXMLDoc.CreateElement("Spiller")
        oDocument1.AppendChild(oChild)

        ' The navigator's writer adds the nodes into Spiller. Etternavn ends up nested inside
        ' Fornavn, and Klubb is a sibling of Fornavn.
        Using oWriter As Xml.XmlWriter = oChild.CreateNavigator.AppendChild()
            oWriter.WriteStartElement("Fornavn") ' This adds a start tag.
            oWriter.WriteString("Ashley") ' adds the text as a string
            oWriter.WriteStartElement("Etternavn")
            oWriter.WriteString("Barnes")
            oWriter.WriteEndElement() ' this closes the Etternavn element
            oWriter.WriteEndElement() ' this closes the Fornavn element

            oWriter.WriteStartElement("Klubb")
            oWriter.WriteString("Brighton")
            oWriter.WriteEndElement()

            ' Nodes from this writer are committed to the document when it is closed.
            oWriter.Close() ' This step ensures that everything is written.
        End Using

        'Root xmlns
        sTxnMsgNameSpace = "urn:iso:std:iso:20022:tech:xsd:pain.001.001.03"
        sSchemaLocation = "http://www.w3.org/2001/XMLSchema-instance"
        ' xsi:schemaLocation creates an attribute
        oDocument1.SetAttribute("xmlns", sTxnMsgNameSpace)
        oDocument1.SetAttribute("xmlns:xsi", sSchemaLocation)
        ' This puts schemaLocation in the XSI namespace declared on the line above.
        oDocument1.SetAttribute("schemaLocation", sSchemaLocation, sTxnMsgNameSpace & " pain.001.001.03.xsd")

        ' Release pointers by setting the reference to Nothing
        oDocument1 = Nothing

        ' Save the document to a file.
        Using writer As New System.IO.StreamWriter(sFILE_Name)
            ' StreamWriter overwrites any existing file and writes UTF-8, which matches the
            ' declaration.
            writer.Write(oMyXMLDoc.OuterXml)
            writer.Close()
        End Using

        oMyXMLDoc = Nothing

        ' Write errors surface as exceptions, so this function never returns False.
        Return True

    End Function

End Module
