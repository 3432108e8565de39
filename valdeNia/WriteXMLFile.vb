Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System
Imports System.IO
Imports System.Math
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Xml.Schema

''' <summary>
''' All members of a module are shared, so the fields below exist once for the whole process; every
''' writer in it reads and overwrites the same loop variables, and each call starts from whatever a
''' previous call left in them.
''' </summary>
Module WriteXMLFile
    ''' <summary>
    ''' The For Each loops of the writers assign these fields instead of locals. After an Exit For
    ''' they point at the matching item; after a loop that runs to its end they keep the last item
    ''' enumerated; after a loop over an empty collection they keep their earlier value. For
    ''' example, once the opening scan of the auth.002 writer stops, oBatch and oPayment stay on the
    ''' batch and payment it stopped at, and the search account, voucher number and period written
    ''' later are all read from them.
    ''' </summary>
    Dim oBabel As BabelFile
    Dim oBatch As Batch
    Dim oPayment As Payment
    Dim oInvoice As Invoice
    Dim oFreetext As Freetext
    Dim oFilesetup As FileSetup
    ''' <summary>
    ''' Set by the client lookups of the auth.002 writer and of both UBL writers. When a lookup loop
    ''' finds no matching number, oClient is left on the last client enumerated, or on its previous
    ''' value if the client list is empty, and the UBL writers still read CompNo and Name from it.
    ''' </summary>
    Dim oClient As Client
    ''' <summary>
    ''' Only used as the loop variable over a client's Accounts; the UBL writers keep the Account
    ''' string of the last account visited.
    ''' </summary>
    Dim oAccount As Account
    Dim oSchemaValidation As valdeNia.SchemaValidation = Nothing

    ''' <summary>
    ''' Builds one auth.002 information-request response for oBabelFileAuth and saves it to
    ''' sFILE_Name: a Message root holding an AppHdr and a Document. The Document's investigation
    ''' result is either a status taken from the first statement file or a bank statement produced
    ''' by the WriteISO20022 writer and copied in element by element. Nothing is written unless the
    ''' file was imported as Auth001 or a payment passes the format, Exported and client filter, and
    ''' no payment is flagged Exported here. Returns True whenever it does not throw; exceptions
    ''' come from a missing client in the setup, a non-numeric MsgID_Variable, or the XML and file
    ''' calls.
    ''' </summary>
    Public Function WriteAuth002_Melvario(ByRef oBabelFileAuth As BabelFile, ByRef oBabelFilesStatement As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef iVB_Format_ID As Integer, ByRef sFILE_Name As String, ByRef sVB_I_Account As String, ByRef sVB_ClientNo As String, ByRef iExportFormat As valdeNia.BabelFiles.FileType) As Boolean

        Dim oXmlDocument As System.Xml.XmlDocument
        Dim oXmlDeclaration As System.Xml.XmlDeclaration
        Dim oXMLElement As XmlElement
        Dim oXmlAttribute As XmlAttribute
        Dim oMovedXMLElement As XmlElement
        Dim oXmlnsAttr As XmlAttribute
        Dim oXmlTxt As XmlText
        Dim utf8WithoutBom As New System.Text.UTF8Encoding(False)
        ' Each URI here is paired with a prefix declared on the root further down (n1 to n4, xsi,
        ' ds). Elements are written by URI, so changing a value here moves every element written
        ' with that variable into the new namespace.
        Dim sAppHdrNameSpace As String = "http://authority.example/finansiellafragor/envelope/1"
        Dim sHeadNameSpace As String = "urn:iso:std:iso:20022:tech:xsd:head.001.001.02"
        Dim sAuthNameSpace As String = "urn:iso:std:iso:20022:tech:xsd:auth.002.001.01"
        Dim sCamtNameSpace As String = "urn:iso:std:iso:20022:tech:xsd:camt.053.001.08"
        Dim sXSINameSpace As String = "http://www.w3.org/2001/XMLSchema-instance"
        Dim sDSNameSpace As String = "http://www.w3.org/2000/09/xmldsig#"
        Dim oNsmgr As System.Xml.XmlNamespaceManager
        Dim sMsgId As String
        Dim bWriteBatch As Boolean
        Dim bWriteHead As Boolean = False
        Dim bFound As Boolean
        Dim sDate As String = ""
        Dim bAddDeclarationNode As Boolean
        Dim lStreamNo As Integer
        Dim bClientFound As Boolean = False
        Dim nRoot As XmlElement
        Dim nFirst As XmlElement
        Dim nSecond As XmlElement
        Dim nThird As XmlElement
        Dim nFourth As XmlElement
        Dim n5 As XmlElement
        Dim n6 As XmlElement
        Dim n7 As XmlElement
        Dim n8 As XmlElement
        Dim n9 As XmlElement
        Dim n10 As XmlElement
        Dim n11 As XmlElement
        Dim n12 As XmlElement
        ' Records whether the payment's VoucherNo equals LIMITED in any letter case; it is handed
        ' to the statement writer as an argument.
        Dim bVoucherNoOverLoadedToLimited As Boolean = False

        ' bWriteBatch is the "there is something to write" flag. An Auth001 import sets it before
        ' the scan, which also makes the scan stop at the first batch, and at that batch's first
        ' payment if it has any, leaving oBatch and oPayment there.
        bWriteBatch = False
        If oBabelFileAuth.ImportFormat = valdeNia.BabelFiles.FileType.Auth001 Then
            bWriteBatch = True
        End If
        For Each oBatch In oBabelFileAuth.Batches
            For Each oPayment In oBatch.Payments
                ' A payment qualifies when it is routed to this format id and not yet Exported;
                ' under bVB_MultiFiles it must also carry the requested client number. The nested
                ' tests reduce to one equality that ignores case: a requested '' matches a payment
                ' with an empty VB_ClientNo, and a requested 'abc' matches 'ABC'. And evaluates
                ' both operands, which only matters if a property getter has side effects.
                If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                    If Not bVB_MultiFiles Then
                        bWriteBatch = True
                    Else
                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                            If Len(oPayment.VB_ClientNo) > 0 Then
                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                    bWriteBatch = True
                                End If
                            Else
                                bWriteBatch = True
                            End If
                        End If
                    End If
                End If
                ' Both Exit For statements stop at the first qualifying payment, so the module
                ' fields oBatch and oPayment identify it for the rest of the method.
                If bWriteBatch Then
                    Exit For
                End If
            Next oPayment
            If bWriteBatch Then
                Exit For
            End If
        Next oBatch

        ' Everything below runs only when there is work; otherwise oXmlDocument is never assigned,
        ' stays Nothing, and the save step at the end is skipped, so no file is created or
        ' overwritten.
        If bWriteBatch Then
            ' Find a Client
            If oBabelFileAuth.VB_Profile.FileSetups(1).Clients.Count > 0 Then
                ' The response is issued in the name of item 1 of the Clients under FileSetups(1),
                ' whatever client numbers the payments carry; bClientFound only records that such
                ' a client exists.
                oClient = oBabelFileAuth.VB_Profile.FileSetups(1).Clients.Item(1)
                bClientFound = True
            End If
            If Not bClientFound Then
                ' Stops the export with an exception when that setup has no clients, before any
                ' document or file is created.
                Throw New Exception("En klient måste anges i PelnoViks setup!")
            End If

            ' instantiate new XML document
            oXmlDocument = New System.Xml.XmlDocument()
            ' With PreserveWhitespace on, the document keeps any whitespace nodes it is given;
            ' OuterXml, used for saving, writes the tree without adding indentation.
            oXmlDocument.PreserveWhitespace = True

            ' The declaration states UTF-8 and standalone yes; the StreamWriter used for saving
            ' writes UTF-8 by default, so label and bytes agree.
            oXmlDeclaration = oXmlDocument.CreateXmlDeclaration("1.0", "UTF-8", "yes")
            ' Hvorfor har vi med denne overskriften for Invoice og ikke Paymentfile ???
            oXMLElement = oXmlDocument.CreateElement("n1:Message", sAppHdrNameSpace)

            'Append Elements
            oXmlDocument.InsertBefore(oXmlDeclaration, oXmlDocument.DocumentElement)
            ' When the declaration was inserted the document had no element yet, so InsertBefore
            ' received Nothing as reference node and simply appended it; the root appended here
            ' therefore follows the declaration, which XML requires to come first.
            oXmlDocument.AppendChild(oXMLElement)
            ' Declaring all six prefixes on the root puts every namespace in scope for the whole
            ' tree, so elements written below in the header, auth and statement namespaces find a
            ' declaration already in place on their ancestor.
            oXmlDocument.DocumentElement.SetAttribute("xmlns:n1", sAppHdrNameSpace)
            oXmlDocument.DocumentElement.SetAttribute("xmlns:n2", sHeadNameSpace) ' IsoMessageNS
            oXmlDocument.DocumentElement.SetAttribute("xmlns:n3", sAuthNameSpace)
            oXmlDocument.DocumentElement.SetAttribute("xmlns:n4", sCamtNameSpace)
            oXmlDocument.DocumentElement.SetAttribute("xmlns:xsi", sXSINameSpace)
            oXmlDocument.DocumentElement.SetAttribute("xmlns:ds", sDSNameSpace)

            ' Use Xmlwriter
            Using oWriter As System.Xml.XmlWriter = oXMLElement.CreateNavigator.AppendChild

                ' The writer appends children to the Message element through an XPathNavigator;
                ' the nodes become part of oXmlDocument only when the writer is closed, which is
                ' why the Close at the end of this block has to run before the document is
                ' serialised.
                oWriter.WriteStartElement("AppHdr", sHeadNameSpace)
                ' Fr names the sender of this response by the trimmed client name; the Rltd block
                ' further down writes the same two parties with Fr and To swapped.
                oWriter.WriteStartElement("Fr", sHeadNameSpace)
                oWriter.WriteStartElement("FIId", sHeadNameSpace)
                oWriter.WriteStartElement("FinInstnId", sHeadNameSpace)
                oWriter.WriteStartElement("Nm", sHeadNameSpace)
                ' Only the client name is trimmed; Version, IDENT_Sender and ERPSystem are written
                ' exactly as stored.
                oWriter.WriteString(oClient.Name.Trim)
                oWriter.WriteEndElement() 'Nm
                oWriter.WriteEndElement() 'FinInstnId
                oWriter.WriteEndElement() 'FIId
                oWriter.WriteEndElement() 'Fr
                ' 28.11.2018 - Added <To> element
                oWriter.WriteStartElement("To", sHeadNameSpace)
                ' The To party is an organisation whose name is read from oBabelFileAuth.Version
                ' and whose contact name is read from IDENT_Sender; these file fields carry the
                ' values for this format.
                oWriter.WriteStartElement("OrgId", sHeadNameSpace)
                oWriter.WriteStartElement("Nm", sHeadNameSpace)
                oWriter.WriteString(oBabelFileAuth.Version)
                oWriter.WriteEndElement() 'Nm
                oWriter.WriteStartElement("CtctDtls", sHeadNameSpace)
                oWriter.WriteStartElement("Nm", sHeadNameSpace)
                oWriter.WriteString(oBabelFileAuth.IDENT_Sender)
                oWriter.WriteEndElement() 'Nm
                ' Add Job Title
                If Not vb_Utils.EmptyString(oBabelFileAuth.ERPSystem) Then
                    ' In the outer header JobTitl is omitted when ERPSystem is empty, whereas the
                    ' Rltd block below writes it unconditionally, possibly as an empty element.
                    oWriter.WriteStartElement("JobTitl", sHeadNameSpace)
                    oWriter.WriteString(oBabelFileAuth.ERPSystem)
                    oWriter.WriteEndElement() '<JobTitl>
                End If
                oWriter.WriteEndElement() 'CtctDtls
                oWriter.WriteEndElement() 'OrgId
                oWriter.WriteEndElement() '<To>

                ' If MsgIDVariable is blank, then set to 0
                If vb_Utils.EmptyString(oClient.MsgID_Variable) Then
                    ' A blank MsgID_Variable is stored back on the client as '0' before the
                    ' conversion, so CDbl never sees an empty string. Any other non-numeric value
                    ' makes CDbl throw InvalidCastException and aborts the export; the '0' stays
                    ' in oClient.MsgID_Variable after the call.
                    oClient.MsgID_Variable = "0"
                End If
                ' The generated reference becomes both BizMsgIdr here and RspnId in the Document,
                ' so header and body of the response carry the same identifier.
                sMsgId = valdeNia.bb_utils.CreateMessageReference(oBabelFileAuth, CDbl(oClient.MsgID_Variable))
                oWriter.WriteStartElement("BizMsgIdr", sHeadNameSpace)
                oWriter.WriteString(sMsgId)
                oWriter.WriteEndElement() ' BizMsgIdr

                ' Message type
                oWriter.WriteStartElement("MsgDefIdr", sHeadNameSpace)


                ' MsgDefIdr names the body type; it has to stay in step with sAuthNameSpace, the
                ' namespace used for Document and its children.
                oWriter.WriteString("auth.002.001.01")
                oWriter.WriteEndElement()

                ' Date and time
                oWriter.WriteStartElement("CreDt", sHeadNameSpace)
                sDate = ""
                ' The creation time is the local clock formatted as 'yyyy-MM-dd', a literal 'T'
                ' and 'HH:mm:ss', with a 24-hour hour and no offset or fractions. The string stays
                ' in sDate and is reused for the CreDt of Rltd, so both timestamps are identical.
                sDate = Format(Now, "yyyy-MM-dd")
                sDate = sDate & "T"
                sDate = sDate & Format(Now, "HH:mm:ss")
                oWriter.WriteString(sDate)
                oWriter.WriteEndElement() '<CreDt>

                ' 18.02.2020 - New block for Related
                ' The block contains information identifying the message initiator. 
                ' This message initiator can be a customer of the bank, but could also be a third party such as a billing organisation. 
                ' The bank is not obliged to report information that was not specified by the sender. 
                ' However if the bank has no record of the information then the bank should use values supplied by the sender.

                oWriter.WriteStartElement("Rltd", sHeadNameSpace)

                ' Add section for yourself !
                oWriter.WriteStartElement("Fr", sHeadNameSpace)
                ' Fr inside Rltd carries the organisation values (Version, IDENT_Sender,
                ' ERPSystem) that the outer header placed under To.
                oWriter.WriteStartElement("OrgId", sHeadNameSpace)


                oWriter.WriteStartElement("Nm", sHeadNameSpace)
                oWriter.WriteString(oBabelFileAuth.Version)
                oWriter.WriteEndElement() 'Nm
                oWriter.WriteStartElement("CtctDtls", sHeadNameSpace)
                oWriter.WriteStartElement("Nm", sHeadNameSpace)
                oWriter.WriteString(oBabelFileAuth.IDENT_Sender)
                oWriter.WriteEndElement() 'Nm
                oWriter.WriteStartElement("JobTitl", sHeadNameSpace)
                oWriter.WriteString(oBabelFileAuth.ERPSystem)
                oWriter.WriteEndElement() '<JobTitl>
                oWriter.WriteEndElement() 'CtctDtls
                oWriter.WriteEndElement() 'OrgId
                oWriter.WriteEndElement() 'Fr

                ' To inside Rltd carries the trimmed client name that the outer header placed
                ' under Fr.
                oWriter.WriteStartElement("To", sHeadNameSpace)
                oWriter.WriteStartElement("FIId", sHeadNameSpace)
                oWriter.WriteStartElement("FinInstnId", sHeadNameSpace)
                oWriter.WriteStartElement("Nm", sHeadNameSpace)
                oWriter.WriteString(oClient.Name.Trim)
                oWriter.WriteEndElement() 'Nm
                oWriter.WriteEndElement() 'FinInstnId
                oWriter.WriteEndElement() 'FIId
                oWriter.WriteEndElement() 'To


                oWriter.WriteStartElement("BizMsgIdr", sHeadNameSpace)
                oWriter.WriteString(oBabelFileAuth.IDENT_Receiver) ' IDENT_Receiver replicates the received ISO MessageID when 
                ' Authority File is made from Import from ISO 20022 file
                oWriter.WriteEndElement() ' BizMsgIdr

                ' Message type
                oWriter.WriteStartElement("MsgDefIdr", sHeadNameSpace)
                ' Rltd is typed as auth.001.001.01 while the outer header is typed as
                ' auth.002.001.01, so the related block describes the request message and the
                ' header this response.
                oWriter.WriteString("auth.001.001.01")
                oWriter.WriteEndElement()

                ' Date and time
                oWriter.WriteStartElement("CreDt", sHeadNameSpace)
                ' sDate still holds the header timestamp here; it is overwritten only later when
                ' the period dates are formatted.
                oWriter.WriteString(sDate)
                oWriter.WriteEndElement() '<CreDt>

                oWriter.WriteEndElement() 'Rltd
                oWriter.WriteEndElement() '<AppHdr>

                ' Main Element
                oWriter.WriteStartElement("Document", sAuthNameSpace)
                oWriter.WriteStartElement("InfReqRspn", sAuthNameSpace)
                ' RspnId
                oWriter.WriteStartElement("RspnId", sAuthNameSpace)
                ' RspnId repeats the sMsgId already written as BizMsgIdr in the header.
                oWriter.WriteString(sMsgId)
                oWriter.WriteEndElement() '</RspnId>
                'InvstgtnId
                ' 18.02.2020 Changed from message_id to File-id
                oWriter.WriteStartElement("InvstgtnId", sAuthNameSpace)
                oWriter.WriteString(oBabelFileAuth.File_id)
                oWriter.WriteEndElement() '</InvstgtnId>

                ' RspnSts
                oWriter.WriteStartElement("RspnSts", sAuthNameSpace)
                ' The response status is the fixed code COMP for every response this method
                ' writes, including those whose result below is an NFOU or NOAP status.
                oWriter.WriteString("COMP")
                oWriter.WriteEndElement() '<RspnSts>
                ' 09.10.2019
                oWriter.WriteStartElement("SchCrit", sAuthNameSpace)

                ' Acct is the search criterion. Its account comes from oPayment, the module-level
                ' payment the opening scan stopped at, so it reflects that single payment, not
                ' every payment in the file.
                oWriter.WriteStartElement("Acct", sAuthNameSpace)
                oWriter.WriteStartElement("Id", sAuthNameSpace)
                oWriter.WriteStartElement("Id", sAuthNameSpace)
                ' IsIBANNumber decides the shape of the account: when it returns True the value
                ' goes into IBAN, otherwise it is wrapped in Othr/Id with the scheme code BBAN.
                ' The same E_Account string is written in both branches without reformatting.
                If IsIBANNumber(oPayment.E_Account, False, True, "") Then
                    oWriter.WriteStartElement("IBAN", sAuthNameSpace)
                    oWriter.WriteString(oPayment.E_Account)
                    oWriter.WriteEndElement() '<IBAN>
                Else
                    oWriter.WriteStartElement("Othr", sAuthNameSpace)
                    oWriter.WriteStartElement("Id", sAuthNameSpace)
                    oWriter.WriteString(oPayment.E_Account)
                    oWriter.WriteEndElement() '<Id>
                    oWriter.WriteStartElement("SchmeNm", sAuthNameSpace)
                    oWriter.WriteStartElement("Cd", sAuthNameSpace)
                    oWriter.WriteString("BBAN")
                    oWriter.WriteEndElement() '<Cd>
                    oWriter.WriteEndElement() '<SchmeNm>
                    oWriter.WriteEndElement() '<Othr>

                End If

                ' These two calls close the inner and outer Id; each branch above must leave
                ' exactly its own IBAN or Othr element closed for this nesting to hold.
                oWriter.WriteEndElement() '</Id>
                oWriter.WriteEndElement() '</Id>

                ' InvestgtdPties
                oWriter.WriteStartElement("InvstgtdPties", sAuthNameSpace)
                ' InvstgtdPties and the AuthrtyReqTp that follows are still written inside Acct,
                ' which is closed only after AuthrtyReqTp; the party code ALLP is fixed.
                oWriter.WriteStartElement("Cd", sAuthNameSpace)
                oWriter.WriteString("ALLP")
                oWriter.WriteEndElement() '<Cd>
                oWriter.WriteEndElement() '<InvstgtdPties>

                ' AuthrtyReqTp
                oWriter.WriteStartElement("AuthrtyReqTp", sAuthNameSpace)
                oWriter.WriteStartElement("MsgNmId", sAuthNameSpace)
                ' MsgNmId names camt.053.001.08, the same statement version whose namespace
                ' sCamtNameSpace is used for the copied statement content below.
                oWriter.WriteString("camt.053.001.08")
                oWriter.WriteEndElement() '<MsgNmId>
                ' 15.11.2019 Added MsgNm
                ' We use MsgNm to force replacing:
                ' <MsgNmId>camt.053.001.08</MsgNmId>
                ' with the correct version.
                bVoucherNoOverLoadedToLimited = False
                ' MsgNm is added only when the payment has a VoucherNo. The flag set here records
                ' whether that value equals LIMITED, compared without regard to case, and is later
                ' passed to the statement writer.
                If Not vb_Utils.EmptyString(oPayment.VoucherNo) Then
                    ' Else use what is in BBDB
                    oWriter.WriteStartElement("MsgNm", sAuthNameSpace)
                    oWriter.WriteString(oPayment.VoucherNo)
                    If oPayment.VoucherNo = "LIMITED" Then
                        bVoucherNoOverLoadedToLimited = True
                    End If
                    oWriter.WriteEndElement() '<MsgNm>
                End If

                oWriter.WriteEndElement() ' /AuthrtyReqTp
                oWriter.WriteEndElement() '</Acct>
                oWriter.WriteEndElement() '</SchCrit>

                ' Returns
                oWriter.WriteStartElement("RtrInd", sAuthNameSpace)
                ' Periode
                oWriter.WriteStartElement("RspnPrd", sAuthNameSpace)

                ' From and ToDate
                Dim bFromDate As Boolean = False
                Dim bToDate As Boolean = False

                Dim bAddDtTm As Boolean = False ' just adds the node <DtTm>, once ! Before From and/or To

                ' DATE_BalanceIN supplies the start of the period. Only an eight-character value
                ' is used: '12345678' becomes '1234-56-78T12:00:00', always with a fixed midday
                ' time. Any other length, or an empty value, leaves bFromDate False and no FrDtTm
                ' is written; the characters are sliced without checking that they are digits.
                If Not EmptyString(oBatch.DATE_BalanceIN) Then
                    sDate = oBatch.DATE_BalanceIN
                    If sDate.Length = 8 Then
                        sDate = sDate.Substring(0, 4) & "-" & sDate.Substring(4, 2) & "-" & sDate.Substring(6, 2) & "T12:00:00"
                        bFromDate = True
                    End If
                End If

                ' DtTm is opened by whichever of the two dates is written first and closed once
                ' after both, so a period with only a start, only an end, both or neither gives
                ' valid nesting; with neither date RspnPrd stays empty.
                If bFromDate Then
                    If Not bAddDtTm Then
                        oWriter.WriteStartElement("DtTm", sAuthNameSpace)
                        bAddDtTm = True
                    End If
                    oWriter.WriteStartElement("FrDtTm", sAuthNameSpace)
                    oWriter.WriteString(sDate)
                    oWriter.WriteEndElement() '<FrDtTm>
                End If

                bToDate = False

                ' The end of the period is read from the batch's I_Branch field, with the same
                ' eight-character rule as the start date; this overwrites sDate, which the header
                ' no longer needs.
                If Not EmptyString(oBatch.I_Branch) Then
                    sDate = oBatch.I_Branch
                    If sDate.Length = 8 Then
                        sDate = sDate.Substring(0, 4) & "-" & sDate.Substring(4, 2) & "-" & sDate.Substring(6, 2) & "T12:00:00"
                        bToDate = True
                    End If
                End If

                If bToDate Then
                    If Not bAddDtTm Then
                        oWriter.WriteStartElement("DtTm", sAuthNameSpace)
                        bAddDtTm = True
                    End If
                    oWriter.WriteStartElement("ToDtTm", sAuthNameSpace)
                    oWriter.WriteString(sDate)
                    oWriter.WriteEndElement() '<ToDtTm>
                End If

                ' Closes DtTm only if one of the two dates opened it; an unconditional close here
                ' would instead end RspnPrd and shift every later element.
                If bAddDtTm Then
                    oWriter.WriteEndElement() '<DtTm>
                End If
                oWriter.WriteEndElement() '</RspnPrd>

                ' AuthrtyReqTp
                oWriter.WriteStartElement("AuthrtyReqTp", sAuthNameSpace)
                ' A second AuthrtyReqTp, directly under RtrInd after RspnPrd, repeats the message
                ' name id and the optional MsgNm already written under Acct.
                oWriter.WriteStartElement("MsgNmId", sAuthNameSpace)
                oWriter.WriteString("camt.053.001.08")
                oWriter.WriteEndElement() '<MsgNmId>
                ' 22.09.2019
                If Not vb_Utils.EmptyString(oPayment.VoucherNo) Then
                    ' Else use what is in BBDB
                    oWriter.WriteStartElement("MsgNm", sAuthNameSpace)
                    oWriter.WriteString(oPayment.VoucherNo)
                    oWriter.WriteEndElement() '<MsgNm>
                End If
                ' End 22.09.2019

                oWriter.WriteEndElement() ' /AuthrtyReqTp

                ' Writes the returned file from them ?
                ' New 23.08.19 as a compensation for missing gateway
                ' For NFOU or NOAP, we don't have any file with returns.
                ' We have a known statuscode and status
                If oBabelFilesStatement.Count > 0 Then
                    ' With no statement files RtrInd ends after AuthrtyReqTp and carries no
                    ' result. Otherwise only item 1 is inspected: a trimmed StatusCode of NFOU or
                    ' NOAP, in any letter case, is reported as a status without statement content,
                    ' and any other code leads to the statement copy below.
                    If oBabelFilesStatement(1).StatusCode.Trim = "NFOU" Or oBabelFilesStatement.Item(1).StatusCode.Trim = "NOAP" Then
                        ' Add information about the values. We might as well give the statuscode and statusinfo

                        ' InvestigationResult
                        oWriter.WriteStartElement("InvstgtnRslt", sAuthNameSpace)

                        ' Status
                        oWriter.WriteStartElement("InvstgtnSts", sAuthNameSpace)
                        ' The status text is the trimmed StatusCode itself. The optional AddtlInf
                        ' with ERR_Message is written after InvstgtnRslt has been closed, so it is
                        ' a sibling of InvstgtnRslt rather than its child.
                        oWriter.WriteString(oBabelFilesStatement(1).StatusCode.Trim)
                        oWriter.WriteEndElement() '<InvstgtnSts>
                        oWriter.WriteEndElement() '</InvstgtnRslt>

                        ' Additional information about the status
                        If Not EmptyString(oBabelFilesStatement.Item(1).ERR_Message) Then
                            oWriter.WriteStartElement("AddtlInf", sAuthNameSpace)
                            oWriter.WriteString(oBabelFilesStatement.Item(1).ERR_Message)
                            oWriter.WriteEndElement() '<AddtlInf>
                        End If

                    Else
                        ' Returns
                        ' Wrapper
                        oWriter.WriteStartElement("InvstgtnRslt", sAuthNameSpace)

                        '23.09.2019
                        oWriter.WriteStartElement("Rslt", sAuthNameSpace)

                        ' oLocalDocument is a separate, empty document handed to the statement
                        ' writer; when that call returns True its content is read back and rebuilt
                        ' inside this response, so no node is shared between the two documents.
                        Dim oLocalDocument As System.Xml.XmlDocument
                        Dim iFilenameOut_ID As Integer
                        oLocalDocument = New System.Xml.XmlDocument

                        ' The format id for the statement writer comes from the first payment of
                        ' the first batch of statement file 1; when that file has no batches, or
                        ' its first batch has no payments, 1 is used.
                        If oBabelFilesStatement.Item(1).Batches.Count > 0 Then
                            If oBabelFilesStatement.Item(1).Batches.Item(1).Payments.Count > 0 Then
                                iFilenameOut_ID = oBabelFilesStatement.Item(1).Batches.Item(1).Payments.Item(1).VB_FilenameOut_ID
                            Else
                                iFilenameOut_ID = 1
                            End If
                        Else
                            iFilenameOut_ID = 1
                        End If

                        ' The statement writer receives the statement files, the client's CompNo,
                        ' the authority file's IDENT_Receiver, the balance-in and balance-out
                        ' dates of the current oBatch and the LIMITED flag. Its Boolean result,
                        ' kept in bFound, decides whether anything is copied; when it is False,
                        ' Rslt and InvstgtnRslt are closed empty.
                        bFound = WriteISO20022.WriteISO_CAMT_053_001_02_MELVARIO(oBabelFilesStatement, False, "sFILE_Name", iFilenameOut_ID, "", "", oClient.CompNo, "", "", "ZENMETRO_MELVARIO", valdeNia.BabelFiles.Bank.Miderel_eGateway, oBabelFileAuth.IDENT_Receiver, oBatch.DATE_BalanceIN, oBatch.DATE_BalanceOUT, bVoucherNoOverLoadedToLimited, True, oLocalDocument)
                        If bFound Then
                            ' Now insert into our DOM
                            nRoot = oLocalDocument.ChildNodes.Item(1)
                            ' The statement root is re-created under the camt.053.001.08 namespace
                            ' with the same Name; its own attributes and any namespace
                            ' declarations of the local document are not carried over.
                            oWriter.WriteStartElement(nRoot.Name, sCamtNameSpace)
                            ' The copy descends one loop per depth, down to n12. At each level
                            ' text children are passed over and every other child is written as an
                            ' element with the same Name in the statement namespace. If its first
                            ' child is text, its attributes and that text are written; if its
                            ' first child is an element, the next loop copies its children.
                            ' Attributes of elements whose first child is an element are not
                            ' copied, and nothing below n12 is written.
                            For Each nFirst In nRoot.ChildNodes
                                If nFirst.NodeType = XmlNodeType.Attribute Then
                                Else
                                    If nFirst.NodeType = XmlNodeType.Text Then
                                    Else
                                        oWriter.WriteStartElement(nFirst.Name, sCamtNameSpace)
                                        If nFirst.HasChildNodes Then
                                            If nFirst.ChildNodes.Item(0).NodeType = XmlNodeType.Text Then
                                                ' WRITE ATTRIBUTES BEFORE WRITESTRING;
                                                If nFirst.HasAttributes Then
                                                    ' Attributes have to come before WriteString: once
                                                    ' text has been written the start tag is complete,
                                                    ' and the writer would reject a further
                                                    ' WriteStartAttribute.
                                                    For Each oXmlAttribute In nFirst.Attributes
                                                        ' Each attribute is written by its full Name without
                                                        ' a namespace argument, and WriteValue writes its
                                                        ' InnerText as a string.
                                                        oWriter.WriteStartAttribute(oXmlAttribute.Name)
                                                        oWriter.WriteValue(oXmlAttribute.InnerText)
                                                        oWriter.WriteEndAttribute()
                                                    Next
                                                End If

                                                ' Only the first child's text is copied; further
                                                ' text or mixed content after an initial text node
                                                ' is dropped, and such an element gets no deeper
                                                ' copy.
                                                oWriter.WriteString(nFirst.ChildNodes.Item(0).InnerText)
                                            End If
                                        End If
                                        ' The second test covers the element branch; an element
                                        ' with no children at all is written empty and closed by
                                        ' the WriteEndElement after this block.
                                        If nFirst.HasChildNodes Then
                                            If nFirst.ChildNodes.Item(0).NodeType = XmlNodeType.Element Then
                                                For Each nSecond In nFirst.ChildNodes
                                                    If nSecond.NodeType = XmlNodeType.Attribute Then
                                                    Else
                                                        If nSecond.NodeType = XmlNodeType.Text Then
                                                        Else
                                                            oWriter.WriteStartElement(nSecond.Name, sCamtNameSpace)
                                                            If nSecond.HasChildNodes Then
                                                                If nSecond.ChildNodes.Item(0).NodeType = XmlNodeType.Text Then
                                                                    If nSecond.HasAttributes Then
                                                                        For Each oXmlAttribute In nSecond.Attributes
                                                                            oWriter.WriteStartAttribute(oXmlAttribute.Name)
                                                                            oWriter.WriteValue(oXmlAttribute.InnerText)
                                                                            oWriter.WriteEndAttribute()
                                                                        Next
                                                                    End If
                                                                    oWriter.WriteString(nSecond.ChildNodes.Item(0).InnerText)
                                                                End If
                                                            End If
                                                            ' From this depth on the two tests are joined with
                                                            ' AndAlso, so ChildNodes.Item(0) is read only when
                                                            ' the node has children; otherwise each level
                                                            ' repeats the structure of the one above with the
                                                            ' next loop variable.
                                                            If nSecond.HasChildNodes AndAlso nSecond.ChildNodes.Item(0).NodeType = XmlNodeType.Element Then
                                                                For Each nThird In nSecond.ChildNodes
                                                                    If nThird.NodeType = XmlNodeType.Attribute Then
                                                                    Else
                                                                        If nThird.NodeType = XmlNodeType.Text Then
                                                                        Else
                                                                            oWriter.WriteStartElement(nThird.Name, sCamtNameSpace)
                                                                            If nThird.HasChildNodes Then
                                                                                If nThird.ChildNodes.Item(0).NodeType = XmlNodeType.Text Then
                                                                                    If nThird.HasAttributes Then
                                                                                        For Each oXmlAttribute In nThird.Attributes
                                                                                            oWriter.WriteStartAttribute(oXmlAttribute.Name)
                                                                                            oWriter.WriteValue(oXmlAttribute.InnerText)
                                                                                            oWriter.WriteEndAttribute()
                                                                                        Next
                                                                                    End If
                                                                                    oWriter.WriteString(nThird.ChildNodes.Item(0).InnerText)
                                                                                End If
                                                                            End If
                                                                            If nThird.HasChildNodes AndAlso nThird.ChildNodes.Item(0).NodeType = XmlNodeType.Element Then
                                                                                For Each nFourth In nThird.ChildNodes
                                                                                    If nFourth.NodeType = XmlNodeType.Attribute Then
                                                                                    Else
                                                                                        If nFourth.NodeType = XmlNodeType.Text Then
                                                                                        Else
                                                                                            oWriter.WriteStartElement(nFourth.Name, sCamtNameSpace)
                                                                                            If nFourth.HasChildNodes Then
                                                                                                If nFourth.ChildNodes.Item(0).NodeType = XmlNodeType.Text Then
                                                                                                    If nFourth.HasAttributes Then
                                                                                                        For Each oXmlAttribute In nFourth.Attributes
                                                                                                            oWriter.WriteStartAttribute(oXmlAttribute.Name)
                                                                                                            oWriter.WriteValue(oXmlAttribute.InnerText)
                                                                                                            oWriter.WriteEndAttribute()
                                                                                                        Next
                                                                                                    End If
                                                                                                    oWriter.WriteString(nFourth.ChildNodes.Item(0).InnerText)
                                                                                                End If
                                                                                            End If
                                                                                            If nFourth.HasChildNodes AndAlso nFourth.ChildNodes.Item(0).NodeType = XmlNodeType.Element Then
                                                                                                ' Same rule again one level deeper; every level
                                                                                                ' writes into sCamtNameSpace regardless of the
                                                                                                ' namespace the local node had.
                                                                                                For Each n5 In nFourth.ChildNodes
                                                                                                    If n5.NodeType = XmlNodeType.Attribute Then
                                                                                                    Else
                                                                                                        If n5.NodeType = XmlNodeType.Text Then
                                                                                                        Else
                                                                                                            oWriter.WriteStartElement(n5.Name, sCamtNameSpace)
                                                                                                            If n5.HasChildNodes Then
                                                                                                                If n5.ChildNodes.Item(0).NodeType = XmlNodeType.Text Then
                                                                                                                    If n5.HasAttributes Then
                                                                                                                        For Each oXmlAttribute In n5.Attributes
                                                                                                                            oWriter.WriteStartAttribute(oXmlAttribute.Name)
                                                                                                                            oWriter.WriteValue(oXmlAttribute.InnerText)
                                                                                                                            oWriter.WriteEndAttribute()
                                                                                                                        Next
                                                                                                                    End If
                                                                                                                    oWriter.WriteString(n5.ChildNodes.Item(0).InnerText)
                                                                                                                End If
                                                                                                            End If
                                                                                                            If n5.HasChildNodes AndAlso n5.ChildNodes.Item(0).NodeType = XmlNodeType.Element Then
                                                                                                                For Each n6 In n5.ChildNodes
                                                                                                                    If n6.NodeType = XmlNodeType.Attribute Then
                                                                                                                    Else
                                                                                                                        If n6.NodeType = XmlNodeType.Text Then
                                                                                                                        Else
                                                                                                                            oWriter.WriteStartElement(n6.Name, sCamtNameSpace)
                                                                                                                            If n6.HasChildNodes Then
                                                                                                                                If n6.ChildNodes.Item(0).NodeType = XmlNodeType.Text Then
                                                                                                                                    If n6.HasAttributes Then
                                                                                                                                        For Each oXmlAttribute In n6.Attributes
                                                                                                                                            oWriter.WriteStartAttribute(oXmlAttribute.Name)
                                                                                                                                            oWriter.WriteValue(oXmlAttribute.InnerText)
                                                                                                                                            oWriter.WriteEndAttribute()
                                                                                                                                        Next
                                                                                                                                    End If
                                                                                                                                    oWriter.WriteString(n6.ChildNodes.Item(0).InnerText)
                                                                                                                                End If
                                                                                                                            End If
                                                                                                                            If n6.HasChildNodes AndAlso n6.ChildNodes.Item(0).NodeType = XmlNodeType.Element Then
                                                                                                                                For Each n7 In n6.ChildNodes
                                                                                                                                    If n7.NodeType = XmlNodeType.Attribute Then
                                                                                                                                    Else
                                                                                                                                        If n7.NodeType = XmlNodeType.Text Then
                                                                                                                                        Else
                                                                                                                                            oWriter.WriteStartElement(n7.Name, sCamtNameSpace)
                                                                                                                                            If n7.HasChildNodes Then
                                                                                                                                                If n7.ChildNodes.Item(0).NodeType = XmlNodeType.Text Then
                                                                                                                                                    If n7.HasAttributes Then
                                                                                                                                                        For Each oXmlAttribute In n7.Attributes
                                                                                                                                                            oWriter.WriteStartAttribute(oXmlAttribute.Name)
                                                                                                                                                            oWriter.WriteValue(oXmlAttribute.InnerText)
                                                                                                                                                            oWriter.WriteEndAttribute()
                                                                                                                                                        Next
                                                                                                                                                    End If
                                                                                                                                                    oWriter.WriteString(n7.ChildNodes.Item(0).InnerText)
                                                                                                                                                End If
                                                                                                                                            End If
                                                                                                                                            If n7.HasChildNodes AndAlso n7.ChildNodes.Item(0).NodeType = XmlNodeType.Element Then
                                                                                                                                                For Each n8 In n7.ChildNodes
                                                                                                                                                    If n8.NodeType = XmlNodeType.Attribute Then
                                                                                                                                                    Else
                                                                                                                                                        If n8.NodeType = XmlNodeType.Text Then
                                                                                                                                                        Else
                                                                                                                                                            oWriter.WriteStartElement(n8.Name, sCamtNameSpace)
                                                                                                                                                            If n8.HasChildNodes Then
                                                                                                                                                                If n8.ChildNodes.Item(0).NodeType = XmlNodeType.Text Then
                                                                                                                                                                    If n8.HasAttributes Then
                                                                                                                                                                        For Each oXmlAttribute In n8.Attributes
                                                                                                                                                                            oWriter.WriteStartAttribute(oXmlAttribute.Name)
                                                                                                                                                                            oWriter.WriteValue(oXmlAttribute.InnerText)
                                                                                                                                                                            oWriter.WriteEndAttribute()
                                                                                                                                                                        Next
                                                                                                                                                                    End If
                                                                                                                                                                    oWriter.WriteString(n8.ChildNodes.Item(0).InnerText)
                                                                                                                                                                End If
                                                                                                                                                            End If
                                                                                                                                                            If n8.HasChildNodes AndAlso n8.ChildNodes.Item(0).NodeType = XmlNodeType.Element Then
                                                                                                                                                                For Each n9 In n8.ChildNodes
                                                                                                                                                                    If n9.NodeType = XmlNodeType.Attribute Then
                                                                                                                                                                    Else
                                                                                                                                                                        If n9.NodeType = XmlNodeType.Text Then
                                                                                                                                                                        Else
                                                                                                                                                                            oWriter.WriteStartElement(n9.Name, sCamtNameSpace)
                                                                                                                                                                            If n9.HasChildNodes Then
                                                                                                                                                                                If n9.ChildNodes.Item(0).NodeType = XmlNodeType.Text Then
                                                                                                                                                                                    If n9.HasAttributes Then
                                                                                                                                                                                        For Each oXmlAttribute In n9.Attributes
                                                                                                                                                                                            oWriter.WriteStartAttribute(oXmlAttribute.Name)
                                                                                                                                                                                            oWriter.WriteValue(oXmlAttribute.InnerText)
                                                                                                                                                                                            oWriter.WriteEndAttribute()
                                                                                                                                                                                        Next
                                                                                                                                                                                    End If
                                                                                                                                                                                    oWriter.WriteString(n9.ChildNodes.Item(0).InnerText)
                                                                                                                                                                                End If
                                                                                                                                                                            End If
                                                                                                                                                                            If n9.HasChildNodes AndAlso n9.ChildNodes.Item(0).NodeType = XmlNodeType.Element Then
                                                                                                                                                                                For Each n10 In n9.ChildNodes
                                                                                                                                                                                    If n10.NodeType = XmlNodeType.Attribute Then
                                                                                                                                                                                    Else
                                                                                                                                                                                        If n10.NodeType = XmlNodeType.Text Then
                                                                                                                                                                                        Else
                                                                                                                                                                                            oWriter.WriteStartElement(n10.Name, sCamtNameSpace)
                                                                                                                                                                                            If n10.HasChildNodes Then
                                                                                                                                                                                                If n10.ChildNodes.Item(0).NodeType = XmlNodeType.Text Then
                                                                                                                                                                                                    If n10.HasAttributes Then
                                                                                                                                                                                                        For Each oXmlAttribute In n10.Attributes
                                                                                                                                                                                                            oWriter.WriteStartAttribute(oXmlAttribute.Name)
                                                                                                                                                                                                            oWriter.WriteValue(oXmlAttribute.InnerText)
                                                                                                                                                                                                            oWriter.WriteEndAttribute()
                                                                                                                                                                                                        Next
                                                                                                                                                                                                    End If

                                                                                                                                                                                                    oWriter.WriteString(n10.ChildNodes.Item(0).InnerText)
                                                                                                                                                                                                End If
                                                                                                                                                                                            End If
                                                                                                                                                                                            If n10.HasChildNodes AndAlso n10.ChildNodes.Item(0).NodeType = XmlNodeType.Element Then
                                                                                                                                                                                                For Each n11 In n10.ChildNodes
                                                                                                                                                                                                    If n11.NodeType = XmlNodeType.Attribute Then
                                                                                                                                                                                                    Else
                                                                                                                                                                                                        If n11.NodeType = XmlNodeType.Text Then
                                                                                                                                                                                                        Else

                                                                                                                                                                                                            oWriter.WriteStartElement(n11.Name, sCamtNameSpace)
                                                                                                                                                                                                            If n11.HasChildNodes Then
                                                                                                                                                                                                                If n11.ChildNodes.Item(0).NodeType = XmlNodeType.Text Then
                                                                                                                                                                                                                    If n11.HasAttributes Then
                                                                                                                                                                                                                        For Each oXmlAttribute In n11.Attributes
                                                                                                                                                                                                                            oWriter.WriteStartAttribute(oXmlAttribute.Name)
                                                                                                                                                                                                                            oWriter.WriteValue(oXmlAttribute.InnerText)
                                                                                                                                                                                                                            oWriter.WriteEndAttribute()
                                                                                                                                                                                                                        Next
                                                                                                                                                                                                                    End If
                                                                                                                                                                                                                    oWriter.WriteString(n11.ChildNodes.Item(0).InnerText)
                                                                                                                                                                                                                End If
                                                                                                                                                                                                            End If
                                                                                                                                                                                                            If n11.HasChildNodes AndAlso n11.ChildNodes.Item(0).NodeType = XmlNodeType.Element Then
                                                                                                                                                                                                                For Each n12 In n11.ChildNodes
                                                                                                                                                                                                                    If n12.NodeType = XmlNodeType.Attribute Then
                                                                                                                                                                                                                    Else
                                                                                                                                                                                                                        If n12.NodeType = XmlNodeType.Text Then
                                                                                                                                                                                                                        Else
                                                                                                                                                                                                                            ' n12 is the deepest level copied: these elements
                                                                                                                                                                                                                            ' get their attributes and first text when that
                                                                                                                                                                                                                            ' child is text, but any element children they have
                                                                                                                                                                                                                            ' are not written.
                                                                                                                                                                                                                            oWriter.WriteStartElement(n12.Name, sCamtNameSpace)
                                                                                                                                                                                                                            If n12.HasChildNodes Then
                                                                                                                                                                                                                                If n12.ChildNodes.Item(0).NodeType = XmlNodeType.Text Then
                                                                                                                                                                                                                                    If n12.HasAttributes Then
                                                                                                                                                                                                                                        For Each oXmlAttribute In n12.Attributes
                                                                                                                                                                                                                                            oWriter.WriteStartAttribute(oXmlAttribute.Name)
                                                                                                                                                                                                                                            oWriter.WriteValue(oXmlAttribute.InnerText)
                                                                                                                                                                                                                                            oWriter.WriteEndAttribute()
                                                                                                                                                                                                                                        Next
                                                                                                                                                                                                                                    End If
                                                                                                                                                                                                                                    oWriter.WriteString(n12.ChildNodes.Item(0).InnerText)
                                                                                                                                                                                                                                End If
                                                                                                                                                                                                                            End If
                                                                                                                                                                                                                            ' Every WriteEndElement in this ladder closes the
                                                                                                                                                                                                                            ' element opened at the same depth; they unwind from
                                                                                                                                                                                                                            ' n12 back to nFirst in reverse order of opening.
                                                                                                                                                                                                                            oWriter.WriteEndElement()
                                                                                                                                                                                                                        End If
                                                                                                                                                                                                                    End If
                                                                                                                                                                                                                Next n12
                                                                                                                                                                                                            End If
                                                                                                                                                                                                            oWriter.WriteEndElement()
                                                                                                                                                                                                        End If
                                                                                                                                                                                                    End If
                                                                                                                                                                                                Next n11
                                                                                                                                                                                            End If
                                                                                                                                                                                            oWriter.WriteEndElement()
                                                                                                                                                                                        End If
                                                                                                                                                                                    End If
                                                                                                                                                                                Next n10
                                                                                                                                                                            End If
                                                                                                                                                                            oWriter.WriteEndElement()
                                                                                                                                                                        End If
                                                                                                                                                                    End If
                                                                                                                                                                Next n9
                                                                                                                                                            End If
                                                                                                                                                            oWriter.WriteEndElement()
                                                                                                                                                        End If
                                                                                                                                                    End If
                                                                                                                                                Next n8
                                                                                                                                            End If
                                                                                                                                            oWriter.WriteEndElement()
                                                                                                                                        End If
                                                                                                                                    End If
                                                                                                                                Next n7
                                                                                                                            End If
                                                                                                                            oWriter.WriteEndElement()
                                                                                                                        End If
                                                                                                                    End If
                                                                                                                Next n6
                                                                                                            End If
                                                                                                            oWriter.WriteEndElement()
                                                                                                        End If
                                                                                                    End If
                                                                                                Next n5
                                                                                            End If
                                                                                            oWriter.WriteEndElement()
                                                                                        End If
                                                                                    End If
                                                                                Next nFourth
                                                                            End If
                                                                            oWriter.WriteEndElement()
                                                                        End If
                                                                    End If
                                                                Next nThird
                                                            End If
                                                            oWriter.WriteEndElement()
                                                        End If
                                                    End If
                                                Next nSecond
                                            End If
                                        End If
                                        ' Closes the nFirst element; each top-level child of the
                                        ' statement root is fully written before the next one
                                        ' starts.
                                        oWriter.WriteEndElement()
                                    End If
                                End If
                            Next nFirst
                            ' Closes the copied statement root before Rslt and InvstgtnRslt are
                            ' closed.
                            oWriter.WriteEndElement()

                        End If
                        oWriter.WriteEndElement() '</Rslt>
                        oWriter.WriteEndElement() '</InvstgtnRslt>
                    End If
                End If

                ' The remaining closes must mirror the opens in reverse: RtrInd, then InfReqRspn,
                ' then Document; AppHdr was closed earlier, and Message itself belongs to the
                ' document, not to this writer.
                oWriter.WriteEndElement() '</RtrInd>
                oWriter.WriteEndElement() '</InfReqRspn>
                oWriter.WriteEndElement() '</Document>


                ' Closing the writer commits the written nodes into oXMLElement; End Using then
                ' disposes it.
                oWriter.Close()
            End Using

        End If

        'Save the document
        If Not oXmlDocument Is Nothing Then
        ' StreamWriter with only a path creates or overwrites sFILE_Name and writes UTF-8 without
        ' a byte order mark; OuterXml contains the declaration, the root with its namespace
        ' declarations and everything appended by the writer.
        Using oStreamWriter = New System.IO.StreamWriter(sFILE_Name)
            oStreamWriter.Write(oXmlDocument.OuterXml)
            oStreamWriter.Close()
            Pause(1)


        End Using
        End If
        oXmlDocument = Nothing

        ' True is returned on every path that returns normally, including the one where nothing
        ' was written, so a caller cannot tell from the result whether a file was produced.
        Return True

    End Function
    ''' <summary>
    ''' Entry point for SI invoice output. It first checks all files for a payment that passes the
    ''' format, Exported and client filter; if none does, it returns True without touching any file.
    ''' Otherwise it looks the client up by number and either hands the job to WriteOldSIFormat for
    ''' K90, WriteSIFormat_EXCEL for DIV and XXX or WriteSI_InvoiceNewVersion for MOC, ignoring
    ''' their results, or builds the older UBL layout itself: a fixed header, one imported XML node
    ''' per qualifying payment from all files, then totals rewritten with the sum of those payments.
    ''' </summary>
    Public Function WriteSI_Invoice(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef iVB_Format_ID As Integer, ByRef sFILE_Name As String, ByRef sVB_I_Account As String, ByRef sVB_ClientNo As String) As Boolean

        Dim oXmlInvoice As System.Xml.XmlDocument
        Dim oXmlDeclaration As System.Xml.XmlDeclaration
        Dim oXMLSingleElement As XmlElement
        Dim oXmlAttribute As XmlAttribute
        Dim oMovedXMLElement As XmlElement
        Dim oRootElement As XmlElement
        Dim oXMLCDTList As XmlElement
        Dim oXmlnsAttr As XmlAttribute
        Dim oXmlGHNode As XmlElement
        Dim oXmlTxt As XmlText
        Dim utf8WithoutBom As New System.Text.UTF8Encoding(False)
        Dim sInvoiceNameSpace As String = "urn:oasis:names:specification:ubl:schema:xsd:Invoice-2"
        Dim sCommonBasicNameSpace As String = "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"
        Dim sCommonAggregateNameSpace As String = "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2"
        Dim sCommonExtensionNameSpace As String = "urn:oasis:names:specification:ubl:schema:xsd:CommonExtensionComponents-2"
        Dim xmlNsmanager As System.Xml.XmlNamespaceManager
        Dim oElement As XmlElement
        Dim bFound As Boolean = False
        Dim tempString As String = ""
        Dim lCount As Long = 0
        Dim lStart As Long = 0
        Dim lLastStart As Long = 0
        Dim lStreamNo As Long = 0
        Dim bDiv As Boolean = False
        Dim bK90 As Boolean = False ' header
        Dim bStreamNoOK As Boolean = False
        Dim bAddedHead As Boolean = False
        Dim bClientFound As Boolean
        Dim bWriteBatch As Boolean
        Dim sAccountToAdd As String = ""
        Dim sError_Text As String = ""
        ' Running sum of MON_InvoiceAmount over the payments whose XML nodes are appended; it
        ' replaces the provisional totals once all payments are in.
        Dim lSum_Invoice As Double = 0
        Dim bAddDeclarationNode As Boolean

        Dim oFs As Scripting.FileSystemObject


        ' The first pass only answers whether any payment in any file qualifies; it stops at the
        ' first hit, leaving oBabel on the file that contains it, and that file later supplies
        ' every header value of the invoice.
        bClientFound = False
        For Each oBabel In oBabelFiles
            For Each oBatch In oBabel.Batches
                For Each oPayment In oBatch.Payments
                    If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                        If Not bVB_MultiFiles Then
                            bClientFound = True
                        Else
                            If oPayment.VB_ClientNo = sVB_ClientNo Then
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sVB_ClientNo Then
                                        bClientFound = True
                                    End If
                                Else
                                    bClientFound = True
                                End If
                            End If
                        End If
                    End If
                    If bClientFound Then
                        Exit For
                    End If
                Next oPayment
                If bClientFound Then
                    Exit For
                End If
            Next oBatch
            If bClientFound Then
                Exit For
            End If
        Next oBabel

        If bClientFound Then

            ' Must find the correct client;
            For Each oClient In oBabelFiles(1).VB_Profile.FileSetups(1).Clients
                ' The setup number is trimmed and the requested one is not, and the comparison
                ' ignores case; only FileSetups(1) of file 1 is searched.
                If oClient.ClientNo.Trim = sVB_ClientNo Then
                    bFound = True
                    Exit For
                End If
            Next oClient
            ' A missing client is fatal except for an empty number and for DIV and XXX, all
            ' compared without regard to case; in those cases oClient is left on the last client
            ' enumerated, or its previous value, and is passed on unchanged.
            If Not bFound And sVB_ClientNo <> "" And sVB_ClientNo <> "DIV" And sVB_ClientNo <> "XXX" Then
                Throw New Exception("Klient " & sVB_ClientNo & " finnes ikke i oppsettet!")
            End If

            ' Routing by client number, ignoring case: K90 goes to the fixed-record text writer,
            ' DIV and XXX to the CSV writer, MOC to the newer UBL layout. Each of them runs its
            ' own payment scan and marks what it exports; their Boolean results are not used, and
            ' this method returns True afterwards.
            If sVB_ClientNo = "K90" Then
                ' May be removed !
                If WriteOldSIFormat(oBabelFiles, bVB_MultiFiles, iVB_Format_ID, sFILE_Name, sVB_I_Account, sVB_ClientNo, oClient) Then

                End If
            ElseIf sVB_ClientNo = "DIV" Then
                ' For DIV the CSV writer receives DIV as the client number; it lists every payment
                ' routed to this format id and flags as Exported only those whose VB_ClientNo
                ' equals DIV.
                If WriteSIFormat_EXCEL(oBabelFiles, bVB_MultiFiles, iVB_Format_ID, sFILE_Name, sVB_I_Account, sVB_ClientNo, oClient) Then

                End If
            ElseIf sVB_ClientNo = "XXX" Then
                ' WriteSIFormat_EXCEL not correct anylonger ? 01.06.2020
                If WriteSIFormat_EXCEL(oBabelFiles, bVB_MultiFiles, iVB_Format_ID, sFILE_Name, sVB_I_Account, sVB_ClientNo, oClient) Then

                End If
            ElseIf sVB_ClientNo = "MOC" Then
                ' oClient is passed as oLocalClient, while WriteSI_InvoiceNewVersion performs its
                ' own client lookup into the shared oClient field and reads that.
                If WriteSI_InvoiceNewVersion(oBabelFiles, bVB_MultiFiles, iVB_Format_ID, sFILE_Name, sVB_I_Account, sVB_ClientNo, oClient) Then

                End If
            Else

                ' Only the last account of the client survives this loop; with no accounts
                ' sAccountToAdd stays empty. The value needs at least four characters because the
                ' first PaymentMeans writes it with Substring(4), which throws
                ' ArgumentOutOfRangeException on anything shorter: 'XX0012345678901' is written
                ' there as '12345678901' and in full as the IBAN of the second PaymentMeans.
                sAccountToAdd = ""
                For Each oAccount In oClient.Accounts
                    sAccountToAdd = oAccount.Account
                Next oAccount

                ' instantiate new XML document
                oXmlInvoice = New System.Xml.XmlDocument()
                ' Keeps whitespace nodes as given; saving through OuterXml adds no indentation of
                ' its own.
                oXmlInvoice.PreserveWhitespace = True

                oXmlDeclaration = oXmlInvoice.CreateXmlDeclaration("1.0", "UTF-8", "yes")
                ' The root is created with prefix ns4 in the UBL Invoice namespace, so its name is
                ' ns4:Invoice in the output.
                oXMLSingleElement = oXmlInvoice.CreateElement("ns4:Invoice", "urn:oasis:names:specification:ubl:schema:xsd:Invoice-2")
                'Create Root
                oXmlInvoice.InsertBefore(oXmlDeclaration, oXmlInvoice.DocumentElement)
                'Append Elements
                oXmlInvoice.AppendChild(oXMLSingleElement)
                ' The declaration was appended while the document had no element, so the root
                ' added just before follows it. The four xmlns attributes set here declare ns4,
                ' cbc, cac and cec once on the root, covering every UBL element written beneath
                ' it.
                oXmlInvoice.DocumentElement.SetAttribute("xmlns:ns4", sInvoiceNameSpace)
                oXmlInvoice.DocumentElement.SetAttribute("xmlns:cbc", sCommonBasicNameSpace)
                oXmlInvoice.DocumentElement.SetAttribute("xmlns:cac", sCommonAggregateNameSpace)
                oXmlInvoice.DocumentElement.SetAttribute("xmlns:cec", sCommonExtensionNameSpace)

                ' Is there any batch objects to export
                For Each oBatch In oBabel.Batches
                    ' oBabel is still the file found by the first pass, so this check looks at
                    ' that file only and normally succeeds there; it only gates whether the header
                    ' and the payment pass run.
                    bAddDeclarationNode = False
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                            If Not bVB_MultiFiles Then
                                bAddDeclarationNode = True
                            Else
                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                                            bAddDeclarationNode = True
                                        End If
                                    Else
                                        bAddDeclarationNode = True
                                    End If
                                End If
                            End If
                        End If
                        If bAddDeclarationNode Then
                            Exit For
                        End If
                    Next
                    If bAddDeclarationNode Then
                        Exit For
                    End If
                Next oBatch

                If bAddDeclarationNode Then
                    ' The writer appends to the Invoice root through a navigator and only
                    ' materialises its nodes when End Using disposes it, which must happen before
                    ' payment nodes are appended and before the totals are looked up by XPath.
                    Using oWriter As System.Xml.XmlWriter = oXMLSingleElement.CreateNavigator.AppendChild
                        tempString = Right("fewiohfdajfnkjdasnfdjaskfjsahfjkdahfjasf", 35)


                        ' UBL schemas fix the order of the children of Invoice, so the elements
                        ' below are written in that order; a new element has to be inserted at its
                        ' matching position rather than added at the end.
                        oWriter.WriteStartElement("UBLVersionID", sCommonBasicNameSpace)
                        oWriter.WriteString("2.1")


                        oWriter.WriteEndElement() 'UBLVersionID

                        oWriter.WriteStartElement("CustomizationID", sCommonBasicNameSpace)
                        ' CustomizationID and ProfileID are fixed identifiers of the specification
                        ' the document claims to follow; changing them implies changing the
                        ' structure written below to match.
                        oWriter.WriteString("urn:www.cenbii.eu:transaction:biitrns010:ver2.0:extended:urn:www.peppol.eu:bis:peppol4a:ver2.0:extended:urn:www.difi.no:ehf:faktura:ver2.0")
                        oWriter.WriteEndElement() 'CustomizationID

                        oWriter.WriteStartElement("ProfileID", sCommonBasicNameSpace)
                        oWriter.WriteString("urn:www.cenbii.eu:profile:bii04:ver2.0")
                        oWriter.WriteEndElement() 'ProfileID

                        ' Invoice number using this number because it is unique. Must be changed if the receiver gives us a more appropriate ID
                        oWriter.WriteStartElement("ID", sCommonBasicNameSpace)
                        ' The invoice ID is the File_id of the file found by the first pass.
                        oWriter.WriteString(oBabel.File_id)
                        oWriter.WriteEndElement() '<ID>

                        ' Issuedate
                        oWriter.WriteStartElement("IssueDate", sCommonBasicNameSpace)
                        tempString = oBabel.DATE_Production
                        ' DATE_Production is reformatted with Left, Mid and Right: '12345678'
                        ' becomes '1234-56-78'. Right takes the last two characters, so
                        ' '123456789' becomes '1234-56-89'; these functions do not throw on short
                        ' input, unlike the Substring slicing used for the due date.
                        tempString = Left(tempString, 4) & "-" & Mid(tempString, 5, 2) & "-" & Right(tempString, 2)
                        oWriter.WriteString(tempString)
                        oWriter.WriteEndElement() '<IssueDate>

                        ' Invoicetypecode
                        oWriter.WriteStartElement("InvoiceTypeCode", sCommonBasicNameSpace)
                        oWriter.WriteStartAttribute("listID")
                        oWriter.WriteValue("UNCL1001")
                        oWriter.WriteEndAttribute()
                        ' The type code comes from the list named in listID. Attributes are always
                        ' written between WriteStartElement and WriteString in this writer, since
                        ' an XmlWriter rejects attributes once content has been written.
                        oWriter.WriteString("380")
                        oWriter.WriteEndElement() '<InvoiceTypeCode>

                        ' Added 02.02.2020
                        oWriter.WriteStartElement("DocumentCurrencyCode", sCommonBasicNameSpace)
                        oWriter.WriteStartAttribute("listID")
                        oWriter.WriteValue("ISO4217")
                        oWriter.WriteEndAttribute()
                        ' The document currency is fixed to NOK, and every amount element below
                        ' carries the same currencyID.
                        oWriter.WriteString("NOK")
                        oWriter.WriteEndElement() '<DocumentCurrencyCode>

                        ' Here come the identifier of the ERP-System
                        oWriter.WriteStartElement("AdditionalDocumentReference", sCommonAggregateNameSpace)
                        oWriter.WriteStartElement("ID", sCommonBasicNameSpace)
                        ' EDI_MessageNo of the header file becomes the ID of an additional
                        ' document reference with a fixed document type text.
                        oWriter.WriteString(oBabel.EDI_MessageNo)
                        oWriter.WriteEndElement() '<ID>
                        oWriter.WriteStartElement("DocumentType", sCommonBasicNameSpace)
                        oWriter.WriteString("Commercial invoice")
                        oWriter.WriteEndElement() '<DocumentType>
                        oWriter.WriteEndElement() '</AdditionalDocumentReference>

                        ' Information about the imaginary supplier
                        ' Here we enter the receiver - which is not our client !
                        oWriter.WriteStartElement("AccountingSupplierParty", sCommonAggregateNameSpace)
                        ' The supplier party takes only its EndpointID from the file,
                        ' IDENT_Sender; identification, name, address, legal entity and contact
                        ' are fixed literals, while the customer party below is built from the
                        ' client's CompNo and Name.
                        oWriter.WriteStartElement("Party", sCommonAggregateNameSpace)
                        oWriter.WriteStartElement("EndpointID", sCommonBasicNameSpace)
                        oWriter.WriteStartAttribute("schemeID")
                        oWriter.WriteValue("NO:ORGNR")
                        oWriter.WriteEndAttribute()
                        oWriter.WriteString(oBabel.IDENT_Sender)
                        oWriter.WriteEndElement() '</EndpointID>

                        oWriter.WriteStartElement("PartyIdentification", sCommonAggregateNameSpace)
                        oWriter.WriteStartElement("ID", sCommonBasicNameSpace)
                        oWriter.WriteStartAttribute("schemeID")
                        oWriter.WriteValue("NO:ORGNR")
                        oWriter.WriteEndAttribute()
                        oWriter.WriteString("971648198")
                        oWriter.WriteEndElement() 'ID
                        oWriter.WriteEndElement() '</PartyIdentification>

                        oWriter.WriteStartElement("PartyName", sCommonAggregateNameSpace)
                        oWriter.WriteStartElement("Name", sCommonBasicNameSpace)
                        oWriter.WriteString("Example Collection Agency")
                        oWriter.WriteEndElement() '</Name>
                        oWriter.WriteEndElement() '</PartyName>

                        oWriter.WriteStartElement("PostalAddress", sCommonAggregateNameSpace)
                        oWriter.WriteStartElement("StreetName", sCommonBasicNameSpace)
                        oWriter.WriteString("Postboks 100")
                        oWriter.WriteEndElement()

                        oWriter.WriteStartElement("CityName", sCommonBasicNameSpace)
                        oWriter.WriteString("EKSEMPELBY")
                        oWriter.WriteEndElement()

                        oWriter.WriteStartElement("PostalZone", sCommonBasicNameSpace)
                        oWriter.WriteString("9999")
                        oWriter.WriteEndElement()

                        oWriter.WriteStartElement("Country", sCommonAggregateNameSpace)
                        oWriter.WriteStartElement("IdentificationCode", sCommonBasicNameSpace)
                        oWriter.WriteStartAttribute("listID")
                        oWriter.WriteValue("ISO3166-1:Alpha2")
                        oWriter.WriteEndAttribute()
                        oWriter.WriteString("NO")
                        oWriter.WriteEndElement() 'IdentificationCode 
                        oWriter.WriteEndElement() 'Country 

                        oWriter.WriteEndElement() 'PostalAddress

                        oWriter.WriteStartElement("PartyLegalEntity", sCommonAggregateNameSpace)
                        oWriter.WriteStartElement("RegistrationName", sCommonBasicNameSpace)
                        oWriter.WriteString("Example Collection Agency")
                        oWriter.WriteEndElement() '</RegistrationName>

                        oWriter.WriteStartElement("CompanyID", sCommonBasicNameSpace)
                        oWriter.WriteStartAttribute("schemeID")
                        oWriter.WriteValue("NO:ORGNR")
                        oWriter.WriteEndAttribute()
                        oWriter.WriteString("971648198")
                        oWriter.WriteEndElement() '<CompanyID>

                        oWriter.WriteEndElement() '</PartyLegalEntity>

                        oWriter.WriteStartElement("Contact", sCommonAggregateNameSpace)
                        oWriter.WriteStartElement("ID", sCommonBasicNameSpace)
                        oWriter.WriteString("Example Contact")
                        oWriter.WriteEndElement() '<ID>
                        oWriter.WriteStartElement("Telephone", sCommonBasicNameSpace)
                        oWriter.WriteString("00 00 00 00")
                        oWriter.WriteEndElement() 'Telephone
                        oWriter.WriteStartElement("Telefax", sCommonBasicNameSpace)
                        oWriter.WriteString("00 00 00 01")
                        oWriter.WriteEndElement() '<Telefax>
                        oWriter.WriteStartElement("ElectronicMail", sCommonBasicNameSpace)
                        oWriter.WriteString("post@collector.example")
                        oWriter.WriteEndElement() 'ElectronicMail
                        oWriter.WriteEndElement() '</Contact>

                        oWriter.WriteEndElement() '</Party>
                        oWriter.WriteEndElement() '</AccountingSupplierParty>

                        ' Information about us, who send the invoice to the receiver
                        oWriter.WriteStartElement("AccountingCustomerParty", sCommonAggregateNameSpace)
                        oWriter.WriteStartElement("Party", sCommonAggregateNameSpace)

                        oWriter.WriteStartElement("EndpointID", sCommonBasicNameSpace)
                        oWriter.WriteStartAttribute("schemeID")
                        oWriter.WriteValue("NO:ORGNR")
                        oWriter.WriteEndAttribute()
                        ' CompNo fills EndpointID, the PartyIdentification ID and the legal
                        ' CompanyID alike, each with the same scheme label as the supplier.
                        oWriter.WriteString(oClient.CompNo)
                        oWriter.WriteEndElement() '</EndpointID>


                        oWriter.WriteStartElement("PartyIdentification", sCommonAggregateNameSpace)
                        oWriter.WriteStartElement("ID", sCommonBasicNameSpace)
                        oWriter.WriteStartAttribute("schemeID")
                        oWriter.WriteValue("NO:ORGNR")
                        oWriter.WriteEndAttribute()
                        oWriter.WriteString(oClient.CompNo)
                        oWriter.WriteEndElement() 'ID
                        oWriter.WriteEndElement() '</PartyIdentification>

                        'Name of client
                        oWriter.WriteStartElement("PartyName", sCommonAggregateNameSpace)
                        oWriter.WriteStartElement("Name", sCommonBasicNameSpace)
                        oWriter.WriteString(oClient.Name.Trim)
                        oWriter.WriteEndElement() '</Name>
                        oWriter.WriteEndElement() '</PartyName>

                        ' No address data from Globalfinancials
                        oWriter.WriteStartElement("PostalAddress", sCommonAggregateNameSpace)
                        oWriter.WriteStartElement("StreetName", sCommonBasicNameSpace)
                        oWriter.WriteString("Postboks 200")
                        oWriter.WriteEndElement() '</StreetName>
                        oWriter.WriteStartElement("CityName", sCommonBasicNameSpace)
                        oWriter.WriteString("EKSEMPELSTAD")
                        oWriter.WriteEndElement() '</CityName>
                        oWriter.WriteStartElement("PostalZone", sCommonBasicNameSpace)
                        oWriter.WriteString("0000")
                        oWriter.WriteEndElement() '</PostalZone>
                        oWriter.WriteStartElement("Country", sCommonAggregateNameSpace)
                        oWriter.WriteStartElement("IdentificationCode", sCommonBasicNameSpace)
                        oWriter.WriteStartAttribute("listID")
                        oWriter.WriteValue("ISO3166-1:Alpha2")
                        oWriter.WriteEndAttribute()
                        oWriter.WriteString("NO")
                        oWriter.WriteEndElement() '</IdentificationCode> 
                        oWriter.WriteEndElement() '</Country> 

                        oWriter.WriteEndElement() '</PostalAddress>

                        oWriter.WriteStartElement("PartyLegalEntity", sCommonAggregateNameSpace)
                        oWriter.WriteStartElement("RegistrationName", sCommonBasicNameSpace)
                        oWriter.WriteString(oClient.Name.Trim)
                        oWriter.WriteEndElement() '</RegistrationName>
                        oWriter.WriteStartElement("CompanyID", sCommonBasicNameSpace)
                        oWriter.WriteStartAttribute("schemeID")
                        oWriter.WriteValue("NO:ORGNR")
                        oWriter.WriteEndAttribute()
                        oWriter.WriteString(oClient.CompNo)
                        oWriter.WriteEndElement() '</CompanyID>
                        oWriter.WriteEndElement() '</PartyLegalEntity>

                        oWriter.WriteStartElement("Contact", sCommonAggregateNameSpace)
                        oWriter.WriteStartElement("ID", sCommonBasicNameSpace)
                        ' The customer contact has only an ID, the fixed value '0'.
                        oWriter.WriteString("0")
                        oWriter.WriteEndElement() '</ID>
                        oWriter.WriteEndElement() '</Contact>

                        oWriter.WriteEndElement() '</Party>
                        oWriter.WriteEndElement() '</AccountingCustomerParty>

                        ' Information regarding payments

                        oWriter.WriteStartElement("PaymentMeans", sCommonAggregateNameSpace)
                        ' Payment means code
                        oWriter.WriteStartElement("PaymentMeansCode", sCommonBasicNameSpace)
                        oWriter.WriteStartAttribute("listID")
                        oWriter.WriteValue("UNCL4461")
                        oWriter.WriteEndAttribute()
                        ' The payment means code is the fixed value 31 from the list named in
                        ' listID; the second PaymentMeans repeats it.
                        oWriter.WriteString("31")

                        oWriter.WriteEndElement() 'PaymentMeansCode


                        ' Payment due date
                        ' Use Date_payment from Cargo level
                        oWriter.WriteStartElement("PaymentDueDate", sCommonBasicNameSpace)
                        ' The due date is sliced with Substring, so Cargo.DATE_Payment needs at
                        ' least eight characters or Substring throws ArgumentOutOfRangeException;
                        ' '12345678' is written as '1234-56-78'. The second PaymentMeans repeats
                        ' the same expression.
                        oWriter.WriteString(oBabel.Cargo.DATE_Payment.Substring(0, 4) & "-" & oBabel.Cargo.DATE_Payment.Substring(4, 2) & "-" & oBabel.Cargo.DATE_Payment.Substring(6, 2))
                        oWriter.WriteEndElement() 'PaymentDueDate

                        ' Payment ID 
                        ' Use REF from File;
                        oWriter.WriteStartElement("PaymentID", sCommonBasicNameSpace)
                        ' PaymentID is the REF of the header file's Cargo, written unchanged in
                        ' both PaymentMeans blocks.
                        oWriter.WriteString(oBabel.Cargo.REF)
                        oWriter.WriteEndElement() 'PaymentID

                        ' Payer 
                        ' ? The information on payer is left blank

                        oWriter.WriteStartElement("PayeeFinancialAccount", sCommonAggregateNameSpace)
                        oWriter.WriteStartElement("ID", sCommonBasicNameSpace)
                        oWriter.WriteStartAttribute("schemeID")
                        oWriter.WriteValue("BBAN")
                        oWriter.WriteEndAttribute()
                        ' The first PaymentMeans gives the payee account with scheme BBAN and the
                        ' first four characters of sAccountToAdd removed; the second gives the
                        ' full value with scheme IBAN plus the branch and institution data.
                        oWriter.WriteString(sAccountToAdd.Substring(4))
                        oWriter.WriteEndElement() ' /ID
                        oWriter.WriteEndElement() ' /FinancialAccount

                        oWriter.WriteEndElement() '/PaymentMeans"

                        ' 19.09.2019 added to BetalingstransaksjonerKredit
                        oWriter.WriteStartElement("PaymentMeans", sCommonAggregateNameSpace)
                        ' Payment means code
                        oWriter.WriteStartElement("PaymentMeansCode", sCommonBasicNameSpace)
                        oWriter.WriteStartAttribute("listID")
                        oWriter.WriteValue("UNCL4461")
                        oWriter.WriteEndAttribute()
                        oWriter.WriteString("31")

                        oWriter.WriteEndElement() 'PaymentMeansCode


                        ' Payment due date
                        ' Use Date_payment from Cargo level
                        oWriter.WriteStartElement("PaymentDueDate", sCommonBasicNameSpace)
                        oWriter.WriteString(oBabel.Cargo.DATE_Payment.Substring(0, 4) & "-" & oBabel.Cargo.DATE_Payment.Substring(4, 2) & "-" & oBabel.Cargo.DATE_Payment.Substring(6, 2))
                        oWriter.WriteEndElement() 'PaymentDueDate

                        ' Payment ID 
                        ' Use REF from File;
                        oWriter.WriteStartElement("PaymentID", sCommonBasicNameSpace)
                        oWriter.WriteString(oBabel.Cargo.REF)
                        oWriter.WriteEndElement() 'PaymentID

                        ' Payer 
                        ' ? The information on payer is left blank

                        oWriter.WriteStartElement("PayeeFinancialAccount", sCommonAggregateNameSpace)
                        oWriter.WriteStartElement("ID", sCommonBasicNameSpace)
                        oWriter.WriteStartAttribute("schemeID")
                        oWriter.WriteValue("IBAN")
                        oWriter.WriteEndAttribute()
                        oWriter.WriteString(sAccountToAdd)
                        oWriter.WriteEndElement() ' /ID

                        ' FinancialInstitutionBranch holds fixed literals: a branch ID and, inside
                        ' FinancialInstitution, an ID with scheme BIC and a name; nothing here
                        ' comes from the client or the file.
                        oWriter.WriteStartElement("FinancialInstitutionBranch", sCommonAggregateNameSpace)
                        oWriter.WriteStartElement("ID", sCommonBasicNameSpace)
                        oWriter.WriteString("BIC")
                        oWriter.WriteEndElement() '</ID>

                        oWriter.WriteStartElement("FinancialInstitution", sCommonAggregateNameSpace)
                        oWriter.WriteStartElement("ID", sCommonBasicNameSpace)
                        oWriter.WriteStartAttribute("schemeID")
                        oWriter.WriteValue("BIC")
                        oWriter.WriteEndAttribute()
                        oWriter.WriteString("DNBANOKK")
                        oWriter.WriteEndElement() '</ID>

                        oWriter.WriteStartElement("Name", sCommonBasicNameSpace)
                        oWriter.WriteString("ZENMETRO")
                        oWriter.WriteEndElement()

                        oWriter.WriteEndElement() '</FinancialInstitution>

                        oWriter.WriteEndElement() 'FinancialInstitutionBranch
                        oWriter.WriteEndElement() 'PayeeFinancialAccount
                        oWriter.WriteEndElement() '/PaymentMeans

                        ' Tax is written as zero with category Z. Only TaxableAmount is replaced
                        ' with the payment sum after the loop; both TaxAmount values stay 0.00.
                        oWriter.WriteStartElement("TaxTotal", sCommonAggregateNameSpace)

                        oWriter.WriteStartElement("TaxAmount", sCommonBasicNameSpace)
                        oWriter.WriteStartAttribute("currencyID")
                        oWriter.WriteValue("NOK")
                        oWriter.WriteEndAttribute()
                        oWriter.WriteString("0.00")
                        oWriter.WriteEndElement() '</TaxAmount>

                        oWriter.WriteStartElement("TaxSubtotal", sCommonAggregateNameSpace)

                        oWriter.WriteStartElement("TaxableAmount", sCommonBasicNameSpace)
                        oWriter.WriteStartAttribute("currencyID")
                        oWriter.WriteValue("NOK")
                        oWriter.WriteEndAttribute()
                        oWriter.WriteString("0.00")
                        oWriter.WriteEndElement() '</TaxableAmount>

                        oWriter.WriteStartElement("TaxAmount", sCommonBasicNameSpace)
                        oWriter.WriteStartAttribute("currencyID")
                        oWriter.WriteValue("NOK")
                        oWriter.WriteEndAttribute()
                        oWriter.WriteString("0.00")
                        oWriter.WriteEndElement() '</TaxAmount>

                        oWriter.WriteStartElement("TaxCategory", sCommonAggregateNameSpace)

                        oWriter.WriteStartElement("ID", sCommonBasicNameSpace)
                        oWriter.WriteStartAttribute("schemeID")
                        oWriter.WriteValue("UNCL5305")
                        oWriter.WriteEndAttribute()
                        oWriter.WriteString("Z")
                        oWriter.WriteEndElement() '</ID>

                        oWriter.WriteStartElement("Percent", sCommonBasicNameSpace)
                        oWriter.WriteString("0.00")
                        oWriter.WriteEndElement() '</Percent>

                        oWriter.WriteStartElement("TaxScheme", sCommonAggregateNameSpace)
                        oWriter.WriteStartElement("ID", sCommonBasicNameSpace)
                        oWriter.WriteString("VAT")
                        oWriter.WriteEndElement() '</ID>
                        oWriter.WriteEndElement() '</TaxScheme>

                        oWriter.WriteEndElement() '</TaxCategory>

                        oWriter.WriteEndElement() '</TaxSubtotal>

                        oWriter.WriteEndElement() '</TaxTotal>

                        ' Amounts aka LegalMonetaryTotal
                        oWriter.WriteStartElement("LegalMonetaryTotal", sCommonAggregateNameSpace)

                        ' The four monetary totals start as Cargo.MON_InvoiceAmount of the header
                        ' file; the XPath updates after the payment loop overwrite all of them
                        ' with the formatted lSum_Invoice before saving, so the Cargo amount does
                        ' not reach the saved file.
                        oWriter.WriteStartElement("LineExtensionAmount", sCommonBasicNameSpace)
                        oWriter.WriteStartAttribute("currencyID")
                        oWriter.WriteValue("NOK")
                        oWriter.WriteEndAttribute()
                        ' 31.08.2020 - lSum_Invoice may differ from BabelFile.cargo.MON_InvoiceAmount - holds SUM of invoices from a batch
                        oWriter.WriteString(ConvertFromAmountToString(oBabel.Cargo.MON_InvoiceAmount, "", "."))
                        oWriter.WriteEndElement() '</LineExtensionAmount>

                        oWriter.WriteStartElement("TaxExclusiveAmount", sCommonBasicNameSpace)
                        oWriter.WriteStartAttribute("currencyID")
                        oWriter.WriteValue("NOK")
                        oWriter.WriteEndAttribute()
                        oWriter.WriteString(ConvertFromAmountToString(oBabel.Cargo.MON_InvoiceAmount, "", "."))
                        oWriter.WriteEndElement() '</TaxExclusiveAmount>

                        oWriter.WriteStartElement("TaxInclusiveAmount", sCommonBasicNameSpace)
                        oWriter.WriteStartAttribute("currencyID")
                        oWriter.WriteValue("NOK")
                        oWriter.WriteEndAttribute()
                        oWriter.WriteString(ConvertFromAmountToString(oBabel.Cargo.MON_InvoiceAmount, "", "."))
                        oWriter.WriteEndElement() '</TaxInclusiveAmount>

                        oWriter.WriteStartElement("PayableAmount", sCommonBasicNameSpace)
                        oWriter.WriteStartAttribute("currencyID")
                        oWriter.WriteValue("NOK")
                        oWriter.WriteEndAttribute()
                        oWriter.WriteString(ConvertFromAmountToString(oBabel.Cargo.MON_InvoiceAmount, "", "."))
                        oWriter.WriteEndElement() '</PayableAmount>

                        oWriter.WriteEndElement() '</LegalMonetaryTotal>


                    End Using

                    'Loop through all payments on all Batches
                    For Each oBabel In oBabelFiles
                    ' The payment pass covers every file in oBabelFiles, not just the header file,
                    ' so qualifying payments from all files end up in this one invoice; each is
                    ' appended once because it is flagged Exported straight after and fails the
                    ' filter on any later call.
                    For Each oBatch In oBabel.Batches
                    For Each oPayment In oBatch.Payments
                        bFound = False
                        ' Same test as the first pass, applied to every payment instead of
                        ' stopping at the first.
                        If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                            If Not bVB_MultiFiles Then
                                bFound = True
                            Else
                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                                            bFound = True
                                        End If
                                    Else
                                        bFound = True
                                    End If
                                End If
                            End If
                        End If

                        If bFound Then

                            sError_Text = bb_utils.CreateStandardErrorText(oPayment, Nothing)

                            ' Add element to complete XML-file from the XMLNodeInfo;
                            oMovedXMLElement = oXmlInvoice.DocumentElement.OwnerDocument.ImportNode(oPayment.XMLnodInfo, True)
                            oXmlInvoice.DocumentElement.AppendChild(oMovedXMLElement)

                            ' Also add to Total sum
                            lSum_Invoice = lSum_Invoice + oPayment.MON_InvoiceAmount
                            bWriteBatch = True

                            ' Flagging the payment here keeps the other writers and later calls
                            ' from exporting it again; it happens before the file is saved, so a
                            ' failure while saving still leaves the payment marked.
                            oPayment.Exported = True
                        End If
                    Next
                    Next oBatch
                    Next oBabel
                End If

                ' XPath needs its own prefix bindings: SelectSingleNode does not consult the xmlns
                ' attributes on the root, so the four prefixes are registered here with the same
                ' URIs, ns4 taken from the root's NamespaceURI.
                xmlNsmanager = New XmlNamespaceManager(oXmlInvoice.NameTable)
                xmlNsmanager.AddNamespace("ns4", oXmlInvoice.DocumentElement.NamespaceURI)
                xmlNsmanager.AddNamespace("cbc", sCommonBasicNameSpace)
                xmlNsmanager.AddNamespace("cac", sCommonAggregateNameSpace)
                xmlNsmanager.AddNamespace("cec", sCommonExtensionNameSpace)


                ' add total to the following fields:
                oElement = oXmlInvoice.DocumentElement.SelectSingleNode("cac:TaxTotal/cac:TaxSubtotal/cbc:TaxableAmount", xmlNsmanager)
                ' Each total is located relative to the root and its text replaced by the
                ' formatted lSum_Invoice. With two qualifying payments of 100 and 250,
                ' TaxableAmount and the four LegalMonetaryTotal amounts all become the formatted
                ' 350, while the two TaxAmount elements keep 0.00.
                oElement.InnerText = ConvertFromAmountToString(lSum_Invoice, "", ".")

                oElement = oXmlInvoice.DocumentElement.SelectSingleNode("cac:LegalMonetaryTotal/cbc:LineExtensionAmount", xmlNsmanager)
                oElement.InnerText = ConvertFromAmountToString(lSum_Invoice, "", ".")

                oElement = oXmlInvoice.DocumentElement.SelectSingleNode("cac:LegalMonetaryTotal/cbc:TaxExclusiveAmount", xmlNsmanager)
                oElement.InnerText = ConvertFromAmountToString(lSum_Invoice, "", ".")

                oElement = oXmlInvoice.DocumentElement.SelectSingleNode("cac:LegalMonetaryTotal/cbc:TaxInclusiveAmount", xmlNsmanager)
                oElement.InnerText = ConvertFromAmountToString(lSum_Invoice, "", ".")

                oElement = oXmlInvoice.DocumentElement.SelectSingleNode("cac:LegalMonetaryTotal/cbc:PayableAmount", xmlNsmanager)
                oElement.InnerText = ConvertFromAmountToString(lSum_Invoice, "", ".")

                oXmlDeclaration = Nothing

                'Save the document
                Using oStreamWriter = New System.IO.StreamWriter(sFILE_Name, False, utf8WithoutBom)
                    ' The file is created or overwritten as UTF-8 without a byte order mark,
                    ' matching the declaration; OuterXml writes the declaration, the root with its
                    ' namespace declarations and the imported payment nodes as one string.
                    oStreamWriter.Write(oXmlInvoice.OuterXml)
                    oStreamWriter.Close()
                End Using
            End If ' sVB_ClientNo = "K90" Then
        End If
        If Not oElement Is Nothing Then
            oElement = Nothing
        End If
        If Not oMovedXMLElement Is Nothing Then
            oMovedXMLElement = Nothing
        End If
        If Not oRootElement Is Nothing Then
            oRootElement = Nothing
        End If
        If Not oXMLSingleElement Is Nothing Then
            oXMLSingleElement = Nothing
        End If
        If Not xmlNsmanager Is Nothing Then
            xmlNsmanager = Nothing
        End If

        If Not oXmlDeclaration Is Nothing Then
            oXmlDeclaration = Nothing
        End If
        If Not oXmlInvoice Is Nothing Then
            oXmlInvoice = Nothing
        End If
        If Not oFs Is Nothing Then
            oFs = Nothing
        End If

        ' True is returned on every path that does not throw, including when no payment qualified
        ' or when a dedicated writer handled the work; clearing the locals before it has no effect
        ' on the file.
        Return True

    End Function
    ''' <summary>
    ''' Writes the newer UBL invoice layout, used by WriteSI_Invoice for client MOC, to sFILE_Name
    ''' in the same sequence as the older layout: scan for a qualifying payment, look up the client
    ''' into the shared oClient, write a fixed header, append the XML node of every qualifying
    ''' payment from all files, replace the totals with their sum, save. The header differs in
    ''' content rather than in mechanics. Returns True unless an exception is thrown.
    ''' </summary>
    Public Function WriteSI_InvoiceNewVersion(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef iVB_Format_ID As Integer, ByRef sFILE_Name As String, ByRef sVB_I_Account As String, ByRef sVB_ClientNo As String, ByVal oLocalClient As Client) As Boolean

        Dim oXmlInvoice As System.Xml.XmlDocument
        Dim oXmlDeclaration As System.Xml.XmlDeclaration
        Dim oXMLSingleElement As XmlElement
        Dim oXmlAttribute As XmlAttribute
        Dim oMovedXMLElement As XmlElement
        Dim oRootElement As XmlElement
        Dim oXMLCDTList As XmlElement
        Dim oXmlnsAttr As XmlAttribute
        Dim oXmlGHNode As XmlElement
        Dim oXmlTxt As XmlText
        Dim utf8WithoutBom As New System.Text.UTF8Encoding(False)
        Dim sInvoiceNameSpace As String = "urn:oasis:names:specification:ubl:schema:xsd:Invoice-2"
        Dim sCommonBasicNameSpace As String = "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2"
        Dim sCommonAggregateNameSpace As String = "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2"
        Dim sCommonExtensionNameSpace As String = "urn:oasis:names:specification:ubl:schema:xsd:CommonExtensionComponents-2"
        Dim xmlNsmanager As System.Xml.XmlNamespaceManager
        Dim oElement As XmlElement
        Dim bFound As Boolean = False
        Dim tempString As String = ""
        Dim lCount As Long = 0
        Dim lStart As Long = 0
        Dim lLastStart As Long = 0
        Dim lStreamNo As Long = 0
        Dim bDiv As Boolean = False
        Dim bK90 As Boolean = False ' header
        Dim bStreamNoOK As Boolean = False
        Dim bAddedHead As Boolean = False
        Dim bClientFound As Boolean
        Dim bWriteBatch As Boolean
        Dim sAccountToAdd As String = ""
        Dim sError_Text As String = ""
        Dim lSum_Invoice As Double = 0
        Dim bAddDeclarationNode As Boolean

        Dim oFs As Scripting.FileSystemObject


        ' The scan leaves oBabel on the first file with a qualifying payment; File_id,
        ' DATE_Production, EDI_MessageNo, IDENT_Sender and the Cargo values of the header all come
        ' from that file.
        bClientFound = False
        For Each oBabel In oBabelFiles
            For Each oBatch In oBabel.Batches
                For Each oPayment In oBatch.Payments
                    If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                        If Not bVB_MultiFiles Then
                            bClientFound = True
                        Else
                            If oPayment.VB_ClientNo = sVB_ClientNo Then
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sVB_ClientNo Then
                                        bClientFound = True
                                    End If
                                Else
                                    bClientFound = True
                                End If
                            End If
                        End If
                    End If
                    If bClientFound Then
                        Exit For
                    End If
                Next oPayment
                If bClientFound Then
                    Exit For
                End If
            Next oBatch
            If bClientFound Then
                Exit For
            End If
        Next oBabel

        If bClientFound Then

            ' Must find the correct client;
            For Each oClient In oBabelFiles.Item(1).VB_Profile.FileSetups(1).Clients
                If oClient.ClientNo.Trim = sVB_ClientNo Then
                    bFound = True
                    Exit For
                End If
            Next oClient
            ' Only an empty client number is excused here; any other number missing from
            ' FileSetups(1) of file 1 throws, so DIV or XXX passed to this method would stop the
            ' export.
            If Not bFound And sVB_ClientNo <> "" Then
                Throw New Exception("Klient " & sVB_ClientNo & " finnes ikke i oppsettet!")
            End If

            sAccountToAdd = ""
            ' As in the older layout, the last account of the client is used, and it needs at
            ' least four characters for the Substring(4) in the first PaymentMeans.
            For Each oAccount In oClient.Accounts
                sAccountToAdd = oAccount.Account
            Next oAccount

            ' instantiate new XML document
            oXmlInvoice = New System.Xml.XmlDocument()
            oXmlInvoice.PreserveWhitespace = True

            oXmlDeclaration = oXmlInvoice.CreateXmlDeclaration("1.0", "UTF-8", "yes")
            oXMLSingleElement = oXmlInvoice.CreateElement("ns4:Invoice", "urn:oasis:names:specification:ubl:schema:xsd:Invoice-2")
            'Create Root
            oXmlInvoice.InsertBefore(oXmlDeclaration, oXmlInvoice.DocumentElement)
            'Append Elements
            oXmlInvoice.AppendChild(oXMLSingleElement)
            oXmlInvoice.DocumentElement.SetAttribute("xmlns:ns4", sInvoiceNameSpace)
            oXmlInvoice.DocumentElement.SetAttribute("xmlns:cbc", sCommonBasicNameSpace)
            oXmlInvoice.DocumentElement.SetAttribute("xmlns:cac", sCommonAggregateNameSpace)
            oXmlInvoice.DocumentElement.SetAttribute("xmlns:cec", sCommonExtensionNameSpace)

            ' Is there any batch objects to export
            For Each oBatch In oBabel.Batches
                bAddDeclarationNode = False
                For Each oPayment In oBatch.Payments
                    If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                        If Not bVB_MultiFiles Then
                            bAddDeclarationNode = True
                        Else
                            If oPayment.VB_ClientNo = sVB_ClientNo Then
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sVB_ClientNo Then
                                        bAddDeclarationNode = True
                                    End If
                                Else
                                    bAddDeclarationNode = True
                                End If
                            End If
                        End If
                    End If
                    If bAddDeclarationNode Then
                        Exit For
                    End If
                Next
                If bAddDeclarationNode Then
                    Exit For
                End If
            Next oBatch

            If bAddDeclarationNode Then

                Using oWriter As System.Xml.XmlWriter = oXMLSingleElement.CreateNavigator.AppendChild
                    tempString = Right("fewiohfdajfnkjdasnfdjaskfjsahfjkdahfjasf", 35)


                    ' Just write each line !
                    oWriter.WriteStartElement("CustomizationID", sCommonBasicNameSpace)
                    oWriter.WriteString("urn:cen.eu:en16931:2017#compliant#urn:fdc:peppol.eu:2017:poacc:billing:3.0")
                    oWriter.WriteEndElement() 'CustomizationID

                    oWriter.WriteStartElement("ProfileID", sCommonBasicNameSpace)
                    oWriter.WriteString("urn:fdc:peppol.eu:2017:poacc:billing:01:1.0")
                    oWriter.WriteEndElement() 'ProfileID

                    ' Invoice number using this number because it is unique. Must be changed if the receiver gives us a more appropriate ID
                    oWriter.WriteStartElement("ID", sCommonBasicNameSpace)
                    oWriter.WriteString(oBabel.File_id)
                    oWriter.WriteEndElement() '<ID>

                    ' Issuedate
                    oWriter.WriteStartElement("IssueDate", sCommonBasicNameSpace)
                    tempString = oBabel.DATE_Production
                    tempString = Left(tempString, 4) & "-" & Mid(tempString, 5, 2) & "-" & Right(tempString, 2)
                    oWriter.WriteString(tempString)
                    oWriter.WriteEndElement() '<IssueDate>

                    ' Added 02.02.2020
                    oWriter.WriteStartElement("DueDate", sCommonBasicNameSpace)
                    ' DueDate sits at document level in this layout, right after IssueDate, and
                    ' uses the same Substring slicing of Cargo.DATE_Payment, which needs eight
                    ' characters; the PaymentMeans blocks below carry no due date.
                    oWriter.WriteString(oBabel.Cargo.DATE_Payment.Substring(0, 4) & "-" & oBabel.Cargo.DATE_Payment.Substring(4, 2) & "-" & oBabel.Cargo.DATE_Payment.Substring(6, 2))
                    oWriter.WriteEndElement() '<DueDate>

                    ' Invoicetypecode
                    oWriter.WriteStartElement("InvoiceTypeCode", sCommonBasicNameSpace)
                    oWriter.WriteString("380")
                    oWriter.WriteEndElement() '<InvoiceTypeCode>

                    ' Added 02.02.2020
                    oWriter.WriteStartElement("DocumentCurrencyCode", sCommonBasicNameSpace)
                    oWriter.WriteString("NOK")
                    oWriter.WriteEndElement() '<DocumentCurrencyCode>

                    oWriter.WriteStartElement("BuyerReference", sCommonBasicNameSpace)
                    oWriter.WriteString("0")
                    oWriter.WriteEndElement() ' BuyerReference


                    ' Here come the identifier of the ERP-System
                    oWriter.WriteStartElement("AdditionalDocumentReference", sCommonAggregateNameSpace)
                    oWriter.WriteStartElement("ID", sCommonBasicNameSpace)
                    oWriter.WriteString(oBabel.EDI_MessageNo)
                    oWriter.WriteEndElement() '<ID>
                    oWriter.WriteStartElement("DocumentDescription", sCommonBasicNameSpace)
                    oWriter.WriteString("Commercial invoice")
                    oWriter.WriteEndElement() '<DocumentDescription>
                    oWriter.WriteEndElement() '</AdditionalDocumentReference>

                    ' Information about the imaginary supplier
                    ' Here we enter the receiver - which is not our client !
                    oWriter.WriteStartElement("AccountingSupplierParty", sCommonAggregateNameSpace)
                    oWriter.WriteStartElement("Party", sCommonAggregateNameSpace)
                    oWriter.WriteStartElement("EndpointID", sCommonBasicNameSpace)
                    oWriter.WriteStartAttribute("schemeID")
                    oWriter.WriteValue("0192")
                    oWriter.WriteEndAttribute()
                    oWriter.WriteString(oBabel.IDENT_Sender)
                    oWriter.WriteEndElement() '</EndpointID>

                    oWriter.WriteStartElement("PartyIdentification", sCommonAggregateNameSpace)
                    oWriter.WriteStartElement("ID", sCommonBasicNameSpace)
                    oWriter.WriteStartAttribute("schemeID")
                    oWriter.WriteValue("0192")
                    oWriter.WriteEndAttribute()
                    oWriter.WriteString("971648198")
                    oWriter.WriteEndElement() 'ID
                    oWriter.WriteEndElement() '</PartyIdentification>

                    oWriter.WriteStartElement("PartyName", sCommonAggregateNameSpace)
                    oWriter.WriteStartElement("Name", sCommonBasicNameSpace)
                    oWriter.WriteString("Example Collection Agency")
                    oWriter.WriteEndElement() '</Name>
                    oWriter.WriteEndElement() '</PartyName>

                    oWriter.WriteStartElement("PostalAddress", sCommonAggregateNameSpace)
                    oWriter.WriteStartElement("StreetName", sCommonBasicNameSpace)
                    oWriter.WriteString("Postboks 100")
                    oWriter.WriteEndElement()

                    oWriter.WriteStartElement("CityName", sCommonBasicNameSpace)
                    oWriter.WriteString("EKSEMPELBY")
                    oWriter.WriteEndElement()

                    oWriter.WriteStartElement("PostalZone", sCommonBasicNameSpace)
                    oWriter.WriteString("9999")
                    oWriter.WriteEndElement()

                    oWriter.WriteStartElement("Country", sCommonAggregateNameSpace)
                    oWriter.WriteStartElement("IdentificationCode", sCommonBasicNameSpace)
                    oWriter.WriteString("NO")
                    oWriter.WriteEndElement() 'IdentificationCode 
                    oWriter.WriteEndElement() 'Country 

                    oWriter.WriteEndElement() 'PostalAddress

                    ' Added 02.02.2020
                    oWriter.WriteStartElement("PartyTaxScheme", sCommonAggregateNameSpace)
                    ' The supplier gets two PartyTaxScheme blocks with fixed company identifiers,
                    ' one under tax scheme VAT and one under TAX; neither value is read from the
                    ' file or the client.
                    oWriter.WriteStartElement("CompanyID", sCommonBasicNameSpace)
                    oWriter.WriteString("NO971648198MVA")
                    oWriter.WriteEndElement() '<CompanyID>
                    oWriter.WriteStartElement("TaxScheme", sCommonAggregateNameSpace)
                    oWriter.WriteStartElement("ID", sCommonBasicNameSpace)
                    oWriter.WriteString("VAT")
                    oWriter.WriteEndElement() '<ID>
                    oWriter.WriteEndElement() '</TaxScheme>
                    oWriter.WriteEndElement() '</PartyTaxScheme>

                    ' Added 02.02.2020
                    oWriter.WriteStartElement("PartyTaxScheme", sCommonAggregateNameSpace)
                    oWriter.WriteStartElement("CompanyID", sCommonBasicNameSpace)
                    oWriter.WriteString("Foretaksregisteret")
                    oWriter.WriteEndElement() '<CompanyID>
                    oWriter.WriteStartElement("TaxScheme", sCommonAggregateNameSpace)
                    oWriter.WriteStartElement("ID", sCommonBasicNameSpace)
                    oWriter.WriteString("TAX")
                    oWriter.WriteEndElement() '<ID>
                    oWriter.WriteEndElement() '</TaxScheme>
                    oWriter.WriteEndElement() '</PartyTaxScheme>

                    oWriter.WriteStartElement("PartyLegalEntity", sCommonAggregateNameSpace)
                    oWriter.WriteStartElement("RegistrationName", sCommonBasicNameSpace)
                    oWriter.WriteString("Example Collection Agency")
                    oWriter.WriteEndElement() '</RegistrationName>

                    oWriter.WriteStartElement("CompanyID", sCommonBasicNameSpace)
                    oWriter.WriteStartAttribute("schemeID")
                    oWriter.WriteValue("0192")
                    oWriter.WriteEndAttribute()
                    oWriter.WriteString("971648198")
                    oWriter.WriteEndElement() '</CompanyID>

                    oWriter.WriteEndElement() '</PartyLegalEntity>

                    oWriter.WriteStartElement("Contact", sCommonAggregateNameSpace)
                    ' ID is not allowed !
                    oWriter.WriteStartElement("Telephone", sCommonBasicNameSpace)
                    oWriter.WriteString("00 00 00 00")
                    oWriter.WriteEndElement() 'Telephone
                    ' Telefax is not allowed !
                    oWriter.WriteStartElement("ElectronicMail", sCommonBasicNameSpace)
                    oWriter.WriteString("post@collector.example")
                    oWriter.WriteEndElement() 'ElectronicMail
                    oWriter.WriteEndElement() '</Contact>

                    oWriter.WriteEndElement() '</Party>
                    oWriter.WriteEndElement() '</AccountingSupplierParty>

                    ' Information about us, who send the invoice to the receiver
                    oWriter.WriteStartElement("AccountingCustomerParty", sCommonAggregateNameSpace)
                    oWriter.WriteStartElement("Party", sCommonAggregateNameSpace)

                    oWriter.WriteStartElement("EndpointID", sCommonBasicNameSpace)
                    oWriter.WriteStartAttribute("schemeID")
                    oWriter.WriteValue("0192")
                    oWriter.WriteEndAttribute()
                    ' The customer party is built from oClient as in the older layout, but without
                    ' a Contact element.
                    oWriter.WriteString(oClient.CompNo)
                    oWriter.WriteEndElement() '</EndpointID>

                    oWriter.WriteStartElement("PartyIdentification", sCommonAggregateNameSpace)
                    oWriter.WriteStartElement("ID", sCommonBasicNameSpace)
                    oWriter.WriteStartAttribute("schemeID")
                    oWriter.WriteValue("0192")
                    oWriter.WriteEndAttribute()
                    oWriter.WriteString(oClient.CompNo)
                    oWriter.WriteEndElement() 'ID
                    oWriter.WriteEndElement() '</PartyIdentification>

                    'New version of Name of client
                    oWriter.WriteStartElement("PartyName", sCommonAggregateNameSpace)
                    oWriter.WriteStartElement("Name", sCommonBasicNameSpace)
                    oWriter.WriteString(oClient.Name.Trim)
                    oWriter.WriteEndElement() '</Name>
                    oWriter.WriteEndElement() '</PartyName>

                    ' No address data from Globalfinancials
                    oWriter.WriteStartElement("PostalAddress", sCommonAggregateNameSpace)
                    oWriter.WriteStartElement("StreetName", sCommonBasicNameSpace)
                    oWriter.WriteString("Postboks 210")
                    oWriter.WriteEndElement() '</StreetName>
                    oWriter.WriteStartElement("CityName", sCommonBasicNameSpace)
                    oWriter.WriteString("EKSEMPELSTAD")
                    oWriter.WriteEndElement() '</CityName>
                    oWriter.WriteStartElement("PostalZone", sCommonBasicNameSpace)
                    oWriter.WriteString("0000")
                    oWriter.WriteEndElement() '</PostalZone>
                    oWriter.WriteStartElement("Country", sCommonAggregateNameSpace)
                    oWriter.WriteStartElement("IdentificationCode", sCommonBasicNameSpace)
                    oWriter.WriteString("NO")
                    oWriter.WriteEndElement() 'IdentificationCode 
                    oWriter.WriteEndElement() '</Country>
                    oWriter.WriteEndElement() '</PostalAddress>

                    oWriter.WriteStartElement("PartyLegalEntity", sCommonAggregateNameSpace)
                    oWriter.WriteStartElement("RegistrationName", sCommonBasicNameSpace)
                    oWriter.WriteString(oClient.Name.Trim)
                    oWriter.WriteEndElement() '</RegistrationName>
                    oWriter.WriteStartElement("CompanyID", sCommonBasicNameSpace)
                    oWriter.WriteStartAttribute("schemeID")
                    oWriter.WriteValue("0192")
                    oWriter.WriteEndAttribute()
                    oWriter.WriteString(oClient.CompNo)
                    oWriter.WriteEndElement() '</CompanyID>
                    oWriter.WriteEndElement() 'PartyLegalEntity

                    oWriter.WriteEndElement() '</Party>
                    oWriter.WriteEndElement() '</AccountingCustomerParty>

                    ' Added 02.02.2020
                    oWriter.WriteStartElement("Delivery", sCommonAggregateNameSpace)
                    ' ActualDeliveryDate reuses DATE_Production with the same Left/Mid/Right
                    ' formatting as IssueDate, so the two dates are always equal; the delivery
                    ' address literals repeat the customer postal address.
                    oWriter.WriteStartElement("ActualDeliveryDate", sCommonBasicNameSpace)
                    tempString = oBabel.DATE_Production
                    tempString = Left(tempString, 4) & "-" & Mid(tempString, 5, 2) & "-" & Right(tempString, 2)
                    oWriter.WriteString(tempString)
                    oWriter.WriteEndElement() ' </ActualDeliveryDate>
                    oWriter.WriteStartElement("DeliveryLocation", sCommonAggregateNameSpace)
                    oWriter.WriteStartElement("Address", sCommonAggregateNameSpace)
                    oWriter.WriteStartElement("StreetName", sCommonBasicNameSpace)
                    oWriter.WriteString("Postboks 210")
                    oWriter.WriteEndElement() ' <StreetName>
                    oWriter.WriteStartElement("CityName", sCommonBasicNameSpace)
                    oWriter.WriteString("EKSEMPELSTAD")
                    oWriter.WriteEndElement() ' </CityName>
                    oWriter.WriteStartElement("PostalZone", sCommonBasicNameSpace)
                    oWriter.WriteString("0000")
                    oWriter.WriteEndElement() ' </PostalZone>
                    oWriter.WriteStartElement("Country", sCommonAggregateNameSpace)
                    oWriter.WriteStartElement("IdentificationCode", sCommonBasicNameSpace)
                    oWriter.WriteString("NO")
                    oWriter.WriteEndElement() ' </IdentificationCode>
                    oWriter.WriteEndElement() ' </Country>
                    oWriter.WriteEndElement() ' </Address>
                    oWriter.WriteEndElement() ' </DeliveryLocation>
                    oWriter.WriteEndElement() ' </Delivery>

                    ' Information regarding payments

                    oWriter.WriteStartElement("PaymentMeans", sCommonAggregateNameSpace)
                    ' Payment means code
                    oWriter.WriteStartElement("PaymentMeansCode", sCommonBasicNameSpace)

                    ' The first PaymentMeans holds only the code, PaymentID and the account
                    ' without its first four characters; the second adds the full account together
                    ' with a branch ID and institution name.
                    oWriter.WriteString("31")

                    oWriter.WriteEndElement() 'PaymentMeansCode

                    ' Payment ID 
                    ' Use REF from File;
                    oWriter.WriteStartElement("PaymentID", sCommonBasicNameSpace)
                    oWriter.WriteString(oBabel.Cargo.REF)
                    oWriter.WriteEndElement() 'PaymentID

                    ' Payer 
                    ' ? The information on payer is left blank

                    oWriter.WriteStartElement("PayeeFinancialAccount", sCommonAggregateNameSpace)
                    oWriter.WriteStartElement("ID", sCommonBasicNameSpace)
                    oWriter.WriteString(sAccountToAdd.Substring(4))
                    oWriter.WriteEndElement() ' /ID
                    oWriter.WriteEndElement() ' /FinancialAccount

                    oWriter.WriteEndElement() '/PaymentMeans"

                    ' Payment means code
                    oWriter.WriteStartElement("PaymentMeans", sCommonAggregateNameSpace)
                    oWriter.WriteStartElement("PaymentMeansCode", sCommonBasicNameSpace)
                    oWriter.WriteString("31")
                    oWriter.WriteEndElement() 'PaymentMeansCode

                    oWriter.WriteStartElement("PaymentID", sCommonBasicNameSpace)
                    oWriter.WriteString(oBabel.Cargo.REF)
                    oWriter.WriteEndElement() 'PaymentID

                    oWriter.WriteStartElement("PayeeFinancialAccount", sCommonAggregateNameSpace)
                    oWriter.WriteStartElement("ID", sCommonBasicNameSpace)
                    oWriter.WriteString(sAccountToAdd)
                    oWriter.WriteEndElement() ' /ID

                    oWriter.WriteStartElement("FinancialInstitutionBranch", sCommonAggregateNameSpace)
                    oWriter.WriteStartElement("ID", sCommonBasicNameSpace)
                    oWriter.WriteString("DNBANOKK")
                    oWriter.WriteEndElement() '</ID>

                    oWriter.WriteStartElement("FinancialInstitution", sCommonAggregateNameSpace)
                    oWriter.WriteStartElement("Name", sCommonBasicNameSpace)
                    oWriter.WriteString("ZENMETRO")
                    oWriter.WriteEndElement()

                    oWriter.WriteEndElement() '</FinancialInstitution>

                    oWriter.WriteEndElement() 'FinancialInstitutionBranch

                    oWriter.WriteEndElement() 'PayeeFinancialAccount
                    oWriter.WriteEndElement() '/PaymentMeans

                    ' Tax and totals follow the older layout: zero tax in category Z, and
                    ' provisional totals from Cargo.MON_InvoiceAmount that the XPath updates
                    ' further down replace with lSum_Invoice.
                    oWriter.WriteStartElement("TaxTotal", sCommonAggregateNameSpace)

                    oWriter.WriteStartElement("TaxAmount", sCommonBasicNameSpace)
                    oWriter.WriteStartAttribute("currencyID")
                    oWriter.WriteValue("NOK")
                    oWriter.WriteEndAttribute()
                    oWriter.WriteString("0.00")
                    oWriter.WriteEndElement() '</TaxAmount>

                    oWriter.WriteStartElement("TaxSubtotal", sCommonAggregateNameSpace)

                    oWriter.WriteStartElement("TaxableAmount", sCommonBasicNameSpace)
                    oWriter.WriteStartAttribute("currencyID")
                    oWriter.WriteValue("NOK")
                    oWriter.WriteEndAttribute()
                    oWriter.WriteString("0.00")
                    oWriter.WriteEndElement() '</TaxableAmount>

                    oWriter.WriteStartElement("TaxAmount", sCommonBasicNameSpace)
                    oWriter.WriteStartAttribute("currencyID")
                    oWriter.WriteValue("NOK")
                    oWriter.WriteEndAttribute()
                    oWriter.WriteString("0.00")
                    oWriter.WriteEndElement() '</TaxAmount>

                    oWriter.WriteStartElement("TaxCategory", sCommonAggregateNameSpace)

                    oWriter.WriteStartElement("ID", sCommonBasicNameSpace)
                    oWriter.WriteString("Z")
                    oWriter.WriteEndElement() '</ID>

                    oWriter.WriteStartElement("Percent", sCommonBasicNameSpace)
                    oWriter.WriteString("0.00")
                    oWriter.WriteEndElement() '</Percent>

                    oWriter.WriteStartElement("TaxScheme", sCommonAggregateNameSpace)
                    oWriter.WriteStartElement("ID", sCommonBasicNameSpace)
                    oWriter.WriteString("VAT")
                    oWriter.WriteEndElement() '</ID>
                    oWriter.WriteEndElement() '</TaxScheme>

                    oWriter.WriteEndElement() '</TaxCategory>

                    oWriter.WriteEndElement() '</TaxSubtotal>

                    oWriter.WriteEndElement() '</TaxTotal>

                    ' Amounts aka LegalMonetaryTotal
                    oWriter.WriteStartElement("LegalMonetaryTotal", sCommonAggregateNameSpace)

                    oWriter.WriteStartElement("LineExtensionAmount", sCommonBasicNameSpace)
                    oWriter.WriteStartAttribute("currencyID")
                    oWriter.WriteValue("NOK")
                    oWriter.WriteEndAttribute()
                    ' 31.08.2020 - lSum_Invoice may differ from BabelFile.cargo.MON_InvoiceAmount - holds SUM of invoices from a batch
                    oWriter.WriteString(ConvertFromAmountToString(oBabel.Cargo.MON_InvoiceAmount, "", "."))
                    oWriter.WriteEndElement() '</LineExtensionAmount>

                    oWriter.WriteStartElement("TaxExclusiveAmount", sCommonBasicNameSpace)
                    oWriter.WriteStartAttribute("currencyID")
                    oWriter.WriteValue("NOK")
                    oWriter.WriteEndAttribute()
                    oWriter.WriteString(ConvertFromAmountToString(oBabel.Cargo.MON_InvoiceAmount, "", "."))
                    oWriter.WriteEndElement() '</TaxExclusiveAmount>

                    oWriter.WriteStartElement("TaxInclusiveAmount", sCommonBasicNameSpace)
                    oWriter.WriteStartAttribute("currencyID")
                    oWriter.WriteValue("NOK")
                    oWriter.WriteEndAttribute()
                    oWriter.WriteString(ConvertFromAmountToString(oBabel.Cargo.MON_InvoiceAmount, "", "."))
                    oWriter.WriteEndElement() '</TaxInclusiveAmount>

                    oWriter.WriteStartElement("PayableAmount", sCommonBasicNameSpace)
                    oWriter.WriteStartAttribute("currencyID")
                    oWriter.WriteValue("NOK")
                    oWriter.WriteEndAttribute()
                    oWriter.WriteString(ConvertFromAmountToString(oBabel.Cargo.MON_InvoiceAmount, "", "."))
                    oWriter.WriteEndElement() '</PayableAmount>

                    oWriter.WriteEndElement() '</LegalMonetaryTotal>


                End Using

                'Loop through all payments on all Batches
                For Each oBabel In oBabelFiles
                ' Payments of every file are appended and flagged Exported exactly as in the older
                ' layout, so a payment handled here is skipped by any later writer that checks
                ' Exported.
                For Each oBatch In oBabel.Batches
                For Each oPayment In oBatch.Payments
                    bFound = False
                    If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                        If Not bVB_MultiFiles Then
                            bFound = True
                        Else
                            If oPayment.VB_ClientNo = sVB_ClientNo Then
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sVB_ClientNo Then
                                        bFound = True
                                    End If
                                Else
                                    bFound = True
                                End If
                            End If
                        End If
                    End If

                    If bFound Then

                        sError_Text = bb_utils.CreateStandardErrorText(oPayment, Nothing)

                        ' Add element to complete XML-file from the XMLNodeInfo;
                        oMovedXMLElement = oXmlInvoice.DocumentElement.OwnerDocument.ImportNode(oPayment.XMLnodInfo, True)
                        ' Each imported node is appended after the header elements, so payment
                        ' content follows LegalMonetaryTotal in the order of files, batches and
                        ' payments.
                        oXmlInvoice.DocumentElement.AppendChild(oMovedXMLElement)

                        ' Also add to Total sum
                        lSum_Invoice = lSum_Invoice + oPayment.MON_InvoiceAmount
                        bWriteBatch = True

                        oPayment.Exported = True
                    End If
                Next
                Next oBatch
                Next oBabel
            End If

            ' The prefixes registered here must match those used in the paths below; ns4 is read
            ' back from the root, so it always equals the Invoice namespace.
            xmlNsmanager = New XmlNamespaceManager(oXmlInvoice.NameTable)
            xmlNsmanager.AddNamespace("ns4", oXmlInvoice.DocumentElement.NamespaceURI)
            xmlNsmanager.AddNamespace("cbc", sCommonBasicNameSpace)
            xmlNsmanager.AddNamespace("cac", sCommonAggregateNameSpace)
            xmlNsmanager.AddNamespace("cec", sCommonExtensionNameSpace)


            ' add total to the following fields:
            oElement = oXmlInvoice.DocumentElement.SelectSingleNode("cac:TaxTotal/cac:TaxSubtotal/cbc:TaxableAmount", xmlNsmanager)
            ' Same replacement as the older layout: TaxableAmount and the four LegalMonetaryTotal
            ' amounts all receive the formatted lSum_Invoice.
            oElement.InnerText = ConvertFromAmountToString(lSum_Invoice, "", ".")

            oElement = oXmlInvoice.DocumentElement.SelectSingleNode("cac:LegalMonetaryTotal/cbc:LineExtensionAmount", xmlNsmanager)
            oElement.InnerText = ConvertFromAmountToString(lSum_Invoice, "", ".")

            oElement = oXmlInvoice.DocumentElement.SelectSingleNode("cac:LegalMonetaryTotal/cbc:TaxExclusiveAmount", xmlNsmanager)
            oElement.InnerText = ConvertFromAmountToString(lSum_Invoice, "", ".")

            oElement = oXmlInvoice.DocumentElement.SelectSingleNode("cac:LegalMonetaryTotal/cbc:TaxInclusiveAmount", xmlNsmanager)
            oElement.InnerText = ConvertFromAmountToString(lSum_Invoice, "", ".")

            oElement = oXmlInvoice.DocumentElement.SelectSingleNode("cac:LegalMonetaryTotal/cbc:PayableAmount", xmlNsmanager)
            oElement.InnerText = ConvertFromAmountToString(lSum_Invoice, "", ".")

            oXmlDeclaration = Nothing

            'Save the document
            Using oStreamWriter = New System.IO.StreamWriter(sFILE_Name, False, utf8WithoutBom)
                ' Saved as UTF-8 without byte order mark, overwriting any existing file of that
                ' name.
                oStreamWriter.Write(oXmlInvoice.OuterXml)
                oStreamWriter.Close()
            End Using
        End If
        If Not oElement Is Nothing Then
            oElement = Nothing
        End If
        If Not oMovedXMLElement Is Nothing Then
            oMovedXMLElement = Nothing
        End If
        If Not oRootElement Is Nothing Then
            oRootElement = Nothing
        End If
        If Not oXMLSingleElement Is Nothing Then
            oXMLSingleElement = Nothing
        End If
        If Not xmlNsmanager Is Nothing Then
            xmlNsmanager = Nothing
        End If

        If Not oXmlDeclaration Is Nothing Then
            oXmlDeclaration = Nothing
        End If
        If Not oXmlInvoice Is Nothing Then
            oXmlInvoice = Nothing
        End If
        If Not oFs Is Nothing Then
            oFs = Nothing
        End If
        ' True is returned whenever no exception occurred.
        Return True

    End Function
    ''' <summary>
    ''' Strips the xmlns declarations for the prefixes ns4, cbc, cac and cec from the descendants of
    ''' nodNode down to four levels, editing the nodes in place and returning the same node. The
    ''' attributes of nodNode itself are left as they are, and elements deeper than four levels keep
    ''' their declarations. RemoveAttribute does nothing when an element lacks the named attribute,
    ''' so nodes without these declarations pass through unchanged.
    ''' </summary>
    Private Function RemoveNamespaces(ByVal nodNode As System.Xml.XmlElement) As System.Xml.XmlElement

        Dim oChild As System.Xml.XmlElement
        Dim oChild2 As System.Xml.XmlElement
        Dim oChild3 As System.Xml.XmlElement
        Dim oChild4 As System.Xml.XmlElement
        Dim lCounter1 As Long
        Dim lCounter2 As Long
        Dim lCounter3 As Long
        Dim lCounter4 As Long

        ' Children are addressed by zero-based index, the counter minus one; removing attributes
        ' does not change ChildNodes, so the indices stay valid during the walk.
        For lCounter1 = 1 To nodNode.ChildNodes.Count
            ' Only text children are skipped; every other child is treated as an element and has
            ' the four declarations removed.
            If nodNode.ChildNodes.Item(lCounter1 - 1).NodeType <> System.Xml.XmlNodeType.Text Then
                oChild = nodNode.ChildNodes.Item(lCounter1 - 1)

                oChild.RemoveAttribute("xmlns:ns4")
                oChild.RemoveAttribute("xmlns:cbc")
                oChild.RemoveAttribute("xmlns:cac")
                oChild.RemoveAttribute("xmlns:cec")

                For lCounter2 = 1 To oChild.ChildNodes.Count
                    If oChild.ChildNodes.Item(lCounter2 - 1).NodeType <> System.Xml.XmlNodeType.Text Then
                        oChild2 = oChild.ChildNodes.Item(lCounter2 - 1)
                        oChild2.RemoveAttribute("xmlns:ns4")
                        oChild2.RemoveAttribute("xmlns:cbc")
                        oChild2.RemoveAttribute("xmlns:cac")
                        oChild2.RemoveAttribute("xmlns:cec")

                        For lCounter3 = 1 To oChild2.ChildNodes.Count
                            If oChild2.ChildNodes.Item(lCounter3 - 1).NodeType <> System.Xml.XmlNodeType.Text Then
                                oChild3 = oChild2.ChildNodes.Item(lCounter3 - 1)
                                oChild3.RemoveAttribute("xmlns:ns4")
                                oChild3.RemoveAttribute("xmlns:cbc")
                                oChild3.RemoveAttribute("xmlns:cac")
                                oChild3.RemoveAttribute("xmlns:cec")

                                For lCounter4 = 1 To oChild3.ChildNodes.Count
                                    If oChild3.ChildNodes.Item(lCounter4 - 1).NodeType <> System.Xml.XmlNodeType.Text Then
                                        oChild4 = oChild3.ChildNodes.Item(lCounter4 - 1)
                                        oChild4.RemoveAttribute("xmlns:ns4")
                                        oChild4.RemoveAttribute("xmlns:cbc")
                                        oChild4.RemoveAttribute("xmlns:cac")
                                        oChild4.RemoveAttribute("xmlns:cec")

                                    End If
                                Next lCounter4
                            End If
                        Next lCounter3
                    End If
                Next lCounter2
            End If
        Next lCounter1

        ' Assigning to the function name sets the return value; the caller gets back the node it
        ' passed in, now modified.
        RemoveNamespaces = nodNode

    End Function
    ''' <summary>
    ''' Writes SI records as fixed-position text lines: one 01 header per call, for matched and
    ''' final invoices of qualifying payments a group of 11, 21 and 19 records, and a 09 footer with
    ''' the accumulated amount. Output is appended to the target, with a trailing XML in the name
    ''' replaced by txt. Payments are flagged Exported once their invoices have been visited, and
    ''' invoices once written. No value is assigned to the function result, so it returns False.
    ''' </summary>
    Private Function WriteOldSIFormat_AccordingToFormat(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef iVB_Format_ID As Integer, ByRef sFILE_Name As String, ByRef sVB_I_Account As String, ByRef sVB_ClientNo As String) As Boolean

        Dim oFs As New Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim bFound, bFoundPayment As Boolean
        Dim sError_Text As String
        Dim bWriteClientBatch As Boolean
        Dim bFirstTime As Boolean
        Dim sMessage As String
        Dim sPayCode As String
        Dim iReturnValue As Integer
        Dim lTotalAmount As Double
        Dim bWriteSIFormat As Boolean = False

        ' bFound is not reset between files, so once one file has a qualifying payment every later
        ' file also enters the write block below.
        bFound = False
        For Each oBabel In oBabelFiles
            For Each oBatch In oBabel.Batches
                For Each oPayment In oBatch.Payments
                    If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                        If Not bVB_MultiFiles Then
                            bFound = True
                        Else
                            If oPayment.VB_ClientNo = sVB_ClientNo Then
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sVB_ClientNo Then
                                        bFound = True
                                    End If
                                Else
                                    bFound = True
                                End If
                            End If
                        End If
                    End If
                    If bFound Then
                        Exit For
                    End If
                Next oPayment
                If bFound Then
                    Exit For
                End If
            Next oBatch

            If bFound Then
                If Not bWriteSIFormat Then
                    lTotalAmount = 0

                    ' Under Option Compare Text this test matches XML in any letter case:
                    ' 'out.xml' becomes 'out.txt'. The name is passed ByRef, so the caller's
                    ' variable changes too, and a name shorter than three characters makes
                    ' Substring throw.
                    If sFILE_Name.Substring(sFILE_Name.Length - 3) = "XML" Then
                        sFILE_Name = sFILE_Name.Substring(0, sFILE_Name.Length - 3) & "txt"
                    End If

                    ' OpenTextFile with ForAppending and create set to True adds to an existing
                    ' file instead of replacing it, so two exports to the same name leave two
                    ' header and footer sets in one file.
                    oFile = oFs.OpenTextFile(sFILE_Name, Scripting.IOMode.ForAppending, True)
                    ' Start with headerrecord "01"
                    sLine = "01" ' Recordtype
                    ' Header 01: record type, service SI followed by two spaces, IDENT_Receiver
                    ' through vb_Utils.PadLeft to width 11 with spaces, one filler space, File_id
                    ' to width 15 with zeros, then DATE_Production as stored.
                    sLine = sLine & "SI  " 'Service
                    sLine = sLine & vb_Utils.PadLeft(oBabel.IDENT_Receiver, 11, " ") ' Client identnumber
                    sLine = sLine & " " ' Filler
                    sLine = sLine & vb_Utils.PadLeft(oBabel.File_id, 15, "0") ' ID-Nummer
                    sLine = sLine & oBabel.DATE_Production ' - O.K
                    oFile.WriteLine(sLine)
                    bWriteSIFormat = True
                End If

                For Each oBatch In oBabel.Batches
                    bWriteClientBatch = False
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                            If Not bVB_MultiFiles Then
                                bWriteClientBatch = True
                            Else
                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                                            bWriteClientBatch = True
                                        End If
                                    Else
                                        bWriteClientBatch = True
                                    End If
                                End If
                            End If
                        End If
                        If bWriteClientBatch Then
                            Exit For
                        End If
                    Next oPayment
                Next oBatch

                If bWriteClientBatch Then

                    'Loop through all payments on the Batch
                    For Each oPayment In oBatch.Payments
                        bFoundPayment = False
                        If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                            If Not bVB_MultiFiles Then
                                bFoundPayment = True
                            Else
                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                                            bFoundPayment = True
                                        End If
                                    Else
                                        bFoundPayment = True
                                    End If
                                End If
                            End If
                        End If

                        If bFoundPayment Then
                            ' Only invoices that are both MATCH_Matched and MATCH_Final produce
                            ' records; a qualifying payment with none of them is still flagged
                            ' Exported below without any line.
                            For Each oInvoice In oPayment.Invoices
                                If oInvoice.MATCH_Matched Then
                                    If oInvoice.MATCH_Final Then
                                        sError_Text = bb_utils.CreateStandardErrorText(oPayment, Nothing)
                                        ' New Blob;
                                        '01 The client gets a new Blob
                                        sLine = "11" ' Recordtype
                                        ' Record 11 opens a group: IDENT_Receiver to width 11 with
                                        ' zeros, a space, REF_Bank1 to width 23 with zeros and
                                        ' DATE_Initiated.
                                        sLine = sLine & vb_Utils.PadLeft(oBabel.IDENT_Receiver, 11, "0") ' Client identnr
                                        sLine = sLine & " " 'Filler
                                        ' 23 positions for REF_Bank
                                        sLine = sLine & vb_Utils.PadLeft(oPayment.REF_Bank1, 23, "0") ' Archive id
                                        sLine = sLine & oPayment.DATE_Initiated  ' Date
                                        oFile.WriteLine(sLine)

                                        ' Then move all invoices belonging to that client
                                        sLine = "21" 'Recordtype
                                        ' Write only numbers after last space
                                        Dim sTempInvoiceNumber As String
                                        ' The invoice number is cut to the part after the last
                                        ' separator, testing space first, then comma, then slash,
                                        ' and applying only the first one found: 'A B/77' keeps
                                        ' 'B/77' because a space exists, 'A,B/77' also keeps
                                        ' 'B/77', and 'Faktura 123456789012' keeps '123456789012',
                                        ' which the length rule reduces to its last ten
                                        ' characters, '3456789012'.
                                        sTempInvoiceNumber = oInvoice.InvoiceNo
                                        If Not EmptyString(sTempInvoiceNumber) Then
                                            sTempInvoiceNumber = sTempInvoiceNumber.Trim
                                            Dim pos As Integer
                                            If sTempInvoiceNumber.Contains(" ") Then
                                                pos = sTempInvoiceNumber.LastIndexOf(" ")
                                                sTempInvoiceNumber = sTempInvoiceNumber.Substring(pos + 1)
                                            ElseIf sTempInvoiceNumber.Contains(",") Then
                                                pos = sTempInvoiceNumber.LastIndexOf(",")
                                                sTempInvoiceNumber = sTempInvoiceNumber.Substring(pos + 1)
                                            ElseIf sTempInvoiceNumber.Contains("/") Then
                                                pos = sTempInvoiceNumber.LastIndexOf("/")
                                                sTempInvoiceNumber = sTempInvoiceNumber.Substring(pos + 1)
                                            Else
                                                ' keep as is !
                                                sTempInvoiceNumber = sTempInvoiceNumber
                                            End If
                                            ' only save the 10 last positions !
                                            If sTempInvoiceNumber.Length > 10 Then
                                                sTempInvoiceNumber = sTempInvoiceNumber.Substring(sTempInvoiceNumber.Length - 10)
                                            End If

                                        End If


                                        ' Record 21 carries the shortened invoice number, the
                                        ' invoice CustomerNo, the payer's org number, name and
                                        ' account, the beneficiary name and first address line, a
                                        ' two-character code, DATE_Value and the amount; widths
                                        ' 10, 12, 11, 50, 11, 50 and 50 are passed to the padding
                                        ' helpers.
                                        sLine = sLine & vb_Utils.PadLeft(sTempInvoiceNumber, 10, " ") ' Invoice no
                                        sLine = sLine & vb_Utils.PadLeft(oInvoice.CustomerNo, 12, " ") ' Customer no / Fakturareferanse
                                        sLine = sLine & vb_Utils.PadLeft(oPayment.e_OrgNo, 11, "0") ' Orgnr/fnr
                                        sLine = sLine & vb_Utils.PadRight(oPayment.E_Name, 50, " ") ' Navn avsender
                                        sLine = sLine & vb_Utils.PadLeft(oPayment.E_Account, 11, "0") ' Avsenderkonto
                                        sLine = sLine & vb_Utils.PadRight(oPayment.I_Name, 50, " ") 'Tittel
                                        sLine = sLine & vb_Utils.PadLeft(oPayment.I_Adr1, 50, " ") ' Postadresse
                                        sMessage = ""
                                        Select Case oPayment.PayCode
                                            Case "301"
                                                sMessage = "02"  ' Transfer
                                            Case "071"
                                                sMessage = "02" 'Debet kort
                                            Case Else
                                                sMessage = "02" 'Transfer
                                        End Select
                                        sLine = sLine & sMessage
                                        sLine = sLine & oPayment.DATE_Value
                                        ' The amount is MON_InvoiceAmount of the payment,
                                        ' converted with ToString and padded to 12 with zeros; it
                                        ' is the payment's full amount, so a payment with several
                                        ' matched final invoices repeats that amount in each
                                        ' group.
                                        sLine = sLine & vb_Utils.PadLeft(oPayment.MON_InvoiceAmount.ToString, 12, "0") ' Amount
                                        oFile.WriteLine(sLine)

                                        ' Then comes Transaksjonsrad 19
                                        sLine = "19" 'Recordtype
                                        ' Record 19 closes the group with REF_Bank1 to width 15,
                                        ' shorter than the 23 used in record 11, and the amount
                                        ' once more.
                                        sLine = sLine & vb_Utils.PadLeft(oPayment.REF_Bank1, 15, "0") ' Orginal Archive-no
                                        sLine = sLine & vb_Utils.PadLeft(oPayment.MON_InvoiceAmount.ToString, 12, "0") ' Amount
                                        oFile.WriteLine(sLine)
                                        ' set amount to be written on totalrecord
                                        lTotalAmount = lTotalAmount + oPayment.MON_InvoiceAmount

                                        ' lTotalAmount grows by the payment amount once per
                                        ' written group, so a payment of 100 with two final
                                        ' invoices adds 200 to the footer total.
                                        oInvoice.Exported = True
                                    End If
                                End If
                            Next oInvoice
                            ' The payment is flagged Exported after its invoices have been
                            ' visited, whether or not any of them produced records.
                            oPayment.Exported = True
                        End If
                    Next oPayment
                End If

            End If ' If bFound then

            ' bWriteSIFormat stays True after the first header and lTotalAmount is never reset, so
            ' from then on a footer carrying the running total is written after every file
            ' processed, while the header exists only once at the top.
            If bWriteSIFormat Then
                ' write footer record - sum of all amounts
                sLine = "09" ' Recordtype
                sLine = sLine & "SI  " 'Service
                sLine = sLine & vb_Utils.PadLeft(oBabel.IDENT_Receiver, 12, "0") ' Client identnumber
                sLine = sLine & vb_Utils.PadLeft(oBabel.File_id, 15, "0") ' ID-number
                sLine = sLine & vb_Utils.PadLeft(lTotalAmount.ToString, 12, "0")
                sLine = sLine & oBabel.DATE_Production ' - O.K
                oFile.WriteLine(sLine)
            End If
        Next oBabel
        ' - - - - - -

        If Not oFile Is Nothing Then
            ' The stream is closed once after all files; if no file qualified it was never opened
            ' and nothing is written.
            oFile.Close()

            oFile = Nothing
        End If

        If Not oFs Is Nothing Then
            oFs = Nothing
        End If

    End Function
    ''' <summary>
    ''' Appends a semicolon-separated report of matched, final invoices to the target, renamed from
    ''' xml to csv, with one header row per call and one row per invoice. Its filter ignores
    ''' Exported and bVB_MultiFiles: only when the requested client number is 999 must the payment's
    ''' VB_ClientNo be 999 too, so for DIV or XXX it lists rows of every client routed to the format
    ''' id. Each row starts with a code mapped from the payment's VB_ClientNo; an unknown value
    ''' closes the file and throws. The function result is never assigned, so it returns False.
    ''' </summary>
    Private Function WriteSIFormat_EXCEL(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef iVB_Format_ID As Integer, ByRef sFILE_Name As String, ByRef sVB_I_Account As String, ByRef sVB_ClientNo As String, ByVal oLocalClient As Client) As Boolean

        Dim oFs As New Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim bFound, bFoundPayment As Boolean
        Dim sError_Text As String
        Dim bWriteClientBatch As Boolean
        Dim bFirstTime As Boolean
        Dim sMessage As String
        Dim sComma As String
        Dim bWriteSIFormat As Boolean = False
        Dim sNewExcelLine As String
        Dim sClientExcel As String
        Dim sSourceOfRecord As String


        ' bFound is set across files and never cleared, so after the first hit every following
        ' file is processed as well.
        bFound = False
        For Each oBabel In oBabelFiles
            For Each oBatch In oBabel.Batches
                For Each oPayment In oBatch.Payments
                    If oPayment.VB_FilenameOut_ID = iVB_Format_ID Then
                        ' 999 is compared as text; any other requested number, including DIV and
                        ' XXX, accepts every payment routed to this format id whatever its client
                        ' or Exported state.
                        If sVB_ClientNo = "999" Then
                            ' Post to all export formats. Allowing only for PaymentSTatus_Ok and StatusCode Paid
                            If oPayment.VB_ClientNo = sVB_ClientNo Then
                                bFound = True
                            End If
                        Else
                            bFound = True
                        End If
                    End If
                    If bFound Then
                        Exit For
                    End If
                Next oPayment
                If bFound Then
                    Exit For
                End If
            Next oBatch

            If bFound Then
                If Not bWriteSIFormat Then
                    ' The extension check ignores case and the new extension is csv: 'report.XML'
                    ' becomes 'report.csv'. A name shorter than three characters makes Substring
                    ' throw.
                    If sFILE_Name.Substring(sFILE_Name.Length - 3).ToUpper = "XML" Then
                        sFILE_Name = sFILE_Name.Substring(0, sFILE_Name.Length - 3) & "csv"
                    End If

                    ' Appending means a second call to the same file adds a second header row
                    ' after the earlier data.
                    oFile = oFs.OpenTextFile(sFILE_Name, Scripting.IOMode.ForAppending, True)
                    ' Start with headerrecord
                    sNewExcelLine = """Sendt til"""
                    sNewExcelLine = sNewExcelLine & ";""T-Nummer"""
                    sNewExcelLine = sNewExcelLine & ";""Saksnummer"""
                    sNewExcelLine = sNewExcelLine & ";""SkyldnersOffNr"""
                    sNewExcelLine = sNewExcelLine & ";""SkyldnersNavn"""
                    sNewExcelLine = sNewExcelLine & ";""SaksøkersOffNr"""
                    sNewExcelLine = sNewExcelLine & ";""SaksøkersNavn"""
                    sNewExcelLine = sNewExcelLine & ";""Behandler"""
                    sNewExcelLine = sNewExcelLine & ";""Behandlet"""
                    sNewExcelLine = sNewExcelLine & ";""Behandlet dato"""
                    sNewExcelLine = sNewExcelLine & ";""Beløp"""
                    sNewExcelLine = sNewExcelLine & ";""Avgjørelse av"""

                    oFile.WriteLine(sNewExcelLine)
                    bWriteSIFormat = True
                End If

                ' Each batch of the file is checked in turn and, when one of its payments passes
                ' the filter, all passing payments of that batch are written.
                For Each oBatch In oBabel.Batches
                    bWriteClientBatch = False
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iVB_Format_ID Then
                            If sVB_ClientNo = "999" Then
                                ' Post to all export formats. Allowing only for PaymentSTatus_Ok and StatusCode Paid
                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                    bWriteClientBatch = True
                                End If
                            Else
                                bWriteClientBatch = True
                            End If
                        End If
                        If bWriteClientBatch Then
                            Exit For
                        End If
                    Next oPayment

                'Loop through all payments on the Batch
                If bWriteClientBatch Then
                    For Each oPayment In oBatch.Payments
                        bFoundPayment = False
                        If oPayment.VB_FilenameOut_ID = iVB_Format_ID Then
                            If sVB_ClientNo = "999" Then
                                ' Post to all export formats. Allowing only for PaymentSTatus_Ok and StatusCode Paid
                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                    bFoundPayment = True
                                End If
                            Else
                                bFoundPayment = True
                            End If
                        End If
                        If bFoundPayment Then
                            For Each oInvoice In oPayment.Invoices
                                If oInvoice.MATCH_Matched Then
                                    If oInvoice.MATCH_Final Then
                                        sError_Text = bb_utils.CreateStandardErrorText(oPayment, Nothing)
                                        ' New Blob;

                                        sNewExcelLine = ""
                                        ' The first column is mapped from the payment's
                                        ' VB_ClientNo without regard to case: DIV, K90, MOC, MON
                                        ' and XXX each have a code, so a payment with VB_ClientNo
                                        ' 'moc' starts its row with MC. Any other value closes the
                                        ' file and throws, leaving the header and the rows already
                                        ' written on disk.
                                        Select Case oPayment.VB_ClientNo
                                            Case "DIV"
                                                sNewExcelLine = "FEIL"
                                            Case "K90"
                                                sNewExcelLine = "K90"
                                            Case "MOC"
                                                sNewExcelLine = "MC"
                                            Case "MON"
                                                sNewExcelLine = "MN"
                                            Case "XXX"
                                                sNewExcelLine = "DUBLETT"
                                            Case Else
                                                oFile.Close()
                                                ' The exception text names the unmapped client
                                                ' number and appends the standard error text built
                                                ' for the payment just before.
                                                Throw New System.Exception("Det er ikke angitt et ukjent system betalingen skal sendes til. " & "System: " & oPayment.VB_ClientNo & vbCrLf & vbCrLf & sError_Text)
                                        End Select

                                        ' Values are concatenated unquoted, so a semicolon inside
                                        ' a name or address shifts the columns of that row; the
                                        ' amount is formatted with a comma as decimal separator
                                        ' argument.
                                        sNewExcelLine = sNewExcelLine & ";" & oInvoice.CustomerNo & ";"
                                        sNewExcelLine = sNewExcelLine & oInvoice.MyField2 & ";"
                                        sNewExcelLine = sNewExcelLine & oPayment.e_OrgNo & ";"
                                        sNewExcelLine = sNewExcelLine & oPayment.E_Name & ";"
                                        sNewExcelLine = sNewExcelLine & oPayment.E_Account & ";"
                                        sNewExcelLine = sNewExcelLine & oPayment.I_Name & ";"
                                        sNewExcelLine = sNewExcelLine & oPayment.I_Adr1 & ";"
                                        sNewExcelLine = sNewExcelLine & oPayment.PayCode & ";"
                                        sNewExcelLine = sNewExcelLine & oPayment.DATE_Payment & ";"
                                        sNewExcelLine = sNewExcelLine & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", ",") & ";"
                                        sNewExcelLine = sNewExcelLine & oPayment.DATE_Initiated & ";"

                                        oFile.WriteLine(sNewExcelLine)

                                        ' BIG CHANGE 01.02.05
                                        ' Remove the Invoice - when exported - if part payment.
                                        ' We MUST then remove only those posted to this client !
                                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                                            ' With requested client DIV, an invoice of a payment
                                            ' routed to MOC is listed in the report but stays
                                            ' unexported, so the MOC writer can still pick it up;
                                            ' only invoices of the requested client are flagged.
                                            oInvoice.Exported = True
                                        End If
                                    End If
                                End If
                            Next oInvoice
                            If oPayment.VB_ClientNo = sVB_ClientNo Then
                                ' The payment flag follows the same rule: only payments of the
                                ' requested client are marked Exported, all others stay available
                                ' to their own writer.
                                oPayment.Exported = True
                            End If
                        End If
                    Next oPayment
                End If
                Next oBatch
            End If ' If bFound Then

            ' What about footerinformation On Excel file ???
        Next oBabel

        ' Closes the stream opened for the header; when no file qualified nothing was opened or
        ' written.
        If Not oFile Is Nothing Then
            oFile.Close()
            oFile = Nothing
        End If

        If Not oFs Is Nothing Then
            oFs = Nothing
        End If

    End Function
    ''' <summary>
    ''' Writes the K90 variant of the fixed-record SI text file, appended to the target with XML in
    ''' the name replaced by txt. The client identifier is oLocalClient.CompNo, header and footer
    ''' carry today's date, record 11 carries File_id and an eight-zero field, invoice numbers are
    ''' padded without being shortened, names are 20 wide, PayCode 301 maps to 01, and negative
    ''' amounts keep a leading minus. Each batch of each qualifying file is checked and written in
    ''' turn. The function result is never assigned, so it returns False.
    ''' </summary>
    Private Function WriteOldSIFormat(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef iVB_Format_ID As Integer, ByRef sFILE_Name As String, ByRef sVB_I_Account As String, ByRef sVB_ClientNo As String, ByVal oLocalClient As Client) As Boolean

        Dim oFs As New Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim bFound, bFoundPayment As Boolean
        Dim sError_Text As String
        Dim bWriteClientBatch As Boolean
        Dim bFirstTime As Boolean
        Dim sMessage As String
        Dim sPayCode As String
        Dim iReturnValue As Integer
        Dim lTotalAmount As Double
        Dim bWriteSIFormat As Boolean = False

        ' bFound stays True once any file qualifies, so later files enter the write block too.
        bFound = False
        For Each oBabel In oBabelFiles
            For Each oBatch In oBabel.Batches
                For Each oPayment In oBatch.Payments
                    If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                        If Not bVB_MultiFiles Then
                            bFound = True
                        Else
                            If oPayment.VB_ClientNo = sVB_ClientNo Then
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sVB_ClientNo Then
                                        bFound = True
                                    End If
                                Else
                                    bFound = True
                                End If
                            End If
                        End If
                    End If
                    If bFound Then
                        Exit For
                    End If
                Next oPayment
                If bFound Then
                    Exit For
                End If
            Next oBatch

            If bFound Then
                If Not bWriteSIFormat Then
                    lTotalAmount = 0
                    ' ToUpper is combined with Option Compare Text here; either one alone would
                    ' already make xml, XML and Xml match.
                    If sFILE_Name.Substring(sFILE_Name.Length - 3).ToUpper = "XML" Then
                        sFILE_Name = sFILE_Name.Substring(0, sFILE_Name.Length - 3) & "txt"
                    End If

                    oFile = oFs.OpenTextFile(sFILE_Name, Scripting.IOMode.ForAppending, True)
                    ' Start with headerrecord "01"
                    sLine = "01" ' Recordtype
                    sLine = sLine & "SI  " 'Service
                    ' Header 01 uses the client's CompNo to width 11 with zeros, a filler space,
                    ' File_id to width 15 with zeros and today's local date as yyyyMMdd;
                    ' DateTime.Today has no time part.
                    sLine = sLine & vb_Utils.PadLeft(oLocalClient.CompNo, 11, "0") ' Client identnumber
                    sLine = sLine & " " ' Filler
                    sLine = sLine & vb_Utils.PadLeft(oBabel.File_id, 15, "0") ' ID-Nummer
                    sLine = sLine & Format(System.DateTime.Today, "yyyyMMdd")
                    oFile.WriteLine(sLine)
                    bWriteSIFormat = True
                End If

                For Each oBatch In oBabel.Batches
                    bWriteClientBatch = False
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                            If Not bVB_MultiFiles Then
                                bWriteClientBatch = True
                            Else
                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                                            bWriteClientBatch = True
                                        End If
                                    Else
                                        bWriteClientBatch = True
                                    End If
                                End If
                            End If
                        End If
                        If bWriteClientBatch Then
                            Exit For
                        End If
                    Next oPayment

                ' Each batch is written right after its own check, so all batches of the file with
                ' a passing payment get their records.
                If bWriteClientBatch Then

                    'Loop through all payments on the Batch
                    For Each oPayment In oBatch.Payments
                        bFoundPayment = False
                        If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                            If Not bVB_MultiFiles Then
                                bFoundPayment = True
                            Else
                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                                            bFoundPayment = True
                                        End If
                                    Else
                                        bFoundPayment = True
                                    End If
                                End If
                            End If
                        End If

                        If bFoundPayment Then
                            For Each oInvoice In oPayment.Invoices
                                If oInvoice.MATCH_Matched Then
                                    If oInvoice.MATCH_Final Then
                                        sError_Text = bb_utils.CreateStandardErrorText(oPayment, Nothing)
                                        ' New Blob;
                                        '01 The client gets a new Blob
                                        sLine = "11" ' Recordtype
                                        ' Record 11: CompNo to width 11, File_id to width 16, a
                                        ' literal block of eight zeros and DATE_Initiated.
                                        sLine = sLine & vb_Utils.PadLeft(oLocalClient.CompNo, 11, "0") ' Client identnr
                                        sLine = sLine & vb_Utils.PadLeft(oBabel.File_id, 16, "0") ' Archive id
                                        sLine = sLine & "00000000"  ' Date
                                        sLine = sLine & oPayment.DATE_Initiated  ' Date
                                        oFile.WriteLine(sLine)

                                        ' Then move all invoices belonging to that client
                                        sLine = "21" 'Recordtype
                                        ' Record 21 writes InvoiceNo padded to 10 with zeros as it
                                        ' is, without separator stripping, then CustomerNo, org
                                        ' number, payer name (20), payer account, beneficiary name
                                        ' (20), address (20), a code and DATE_Value.
                                        sLine = sLine & vb_Utils.PadLeft(oInvoice.InvoiceNo, 10, "0") ' Invoice no
                                        sLine = sLine & vb_Utils.PadLeft(oInvoice.CustomerNo, 12, " ") ' Customer no / Fakturareferanse
                                        sLine = sLine & vb_Utils.PadLeft(oPayment.e_OrgNo, 11, "0") ' Orgnr/fnr
                                        sLine = sLine & vb_Utils.PadRight(oPayment.E_Name, 20, " ") ' Navn avsender
                                        sLine = sLine & vb_Utils.PadLeft(oPayment.E_Account, 11, "0") ' Avsenderkonto
                                        sLine = sLine & vb_Utils.PadRight(oPayment.I_Name, 20, " ") 'Tittel
                                        sLine = sLine & vb_Utils.PadRight(oPayment.I_Adr1, 20, " ") ' Postadresse
                                        sMessage = ""
                                        ' PayCode 301 gives 01; 071, 072 and any other code give
                                        ' 02.
                                        Select Case oPayment.PayCode
                                            Case "071"
                                                sMessage = "02" 'Debet kort
                                            Case "072"
                                                sMessage = "02" 'Internett
                                            Case "301"
                                                sMessage = "01" ' Kassekredit
                                            Case Else
                                                sMessage = "02" 'Transfer
                                        End Select
                                        sLine = sLine & sMessage
                                        sLine = sLine & oPayment.DATE_Value
                                        ' A negative amount is written as a minus sign followed by
                                        ' its absolute value padded to 11, one less than the 12
                                        ' used for positive amounts, leaving room for the sign:
                                        ' -150 becomes '-' plus '150' padded to 11 with zeros.
                                        If oPayment.MON_InvoiceAmount < 0 Then
                                            sLine = sLine & "-" & vb_Utils.PadLeft(Math.Abs(oPayment.MON_InvoiceAmount).ToString, 11, "0") ' Amount
                                        Else
                                            sLine = sLine & vb_Utils.PadLeft(oPayment.MON_InvoiceAmount.ToString, 12, "0") ' Amount
                                        End If
                                        oFile.WriteLine(sLine)

                                        ' Then comes Transaksjonsrad 19
                                        sLine = "19" 'Recordtype
                                        ' Record 19 uses REF_Bank1 to width 23 here and applies
                                        ' the same sign rule to the amount.
                                        sLine = sLine & vb_Utils.PadLeft(oPayment.REF_Bank1, 23, "0") ' Orginal Archive-no
                                        If oPayment.MON_InvoiceAmount < 0 Then
                                            sLine = sLine & "-" & vb_Utils.PadLeft(Math.Abs(oPayment.MON_InvoiceAmount).ToString, 11, "0") ' Amount
                                        Else
                                            sLine = sLine & vb_Utils.PadLeft(oPayment.MON_InvoiceAmount.ToString, 12, "0") ' Amount
                                        End If
                                        oFile.WriteLine(sLine)
                                        ' set amount to be written on totalrecord
                                        lTotalAmount = lTotalAmount + oPayment.MON_InvoiceAmount

                                        ' lTotalAmount adds the signed payment amount once per
                                        ' written group, so a refund of -50 with one final invoice
                                        ' reduces the footer total by 50.
                                        oInvoice.Exported = True
                                    End If
                                End If
                            Next oInvoice
                            ' The payment is flagged Exported after all its invoices were visited,
                            ' even if none was matched and final.
                            oPayment.Exported = True
                        End If
                    Next oPayment
                End If
                Next oBatch

            End If ' If bFound then

            ' The footer repeats CompNo and File_id with a filler space between them, the running
            ' lTotalAmount, never reset between files, and today's date; once the header exists it
            ' is written for every file processed.
            If bWriteSIFormat Then
                ' write footer record - sum of all amounts
                sLine = "09" ' Recordtype
                sLine = sLine & "SI  " 'Service
                sLine = sLine & vb_Utils.PadLeft(oLocalClient.CompNo, 11, "0") ' Client identnumber
                sLine = sLine & " " ' Filler
                sLine = sLine & vb_Utils.PadLeft(oBabel.File_id, 15, "0") ' ID-number
                sLine = sLine & vb_Utils.PadLeft(lTotalAmount.ToString, 12, "0")
                sLine = sLine & Format(System.DateTime.Today, "yyyyMMdd")
                oFile.WriteLine(sLine)
            End If
        Next oBabel
        ' - - - - - -

        If Not oFile Is Nothing Then
            ' Closing the stream flushes the appended records; if no file qualified nothing was
            ' opened.
            oFile.Close()

            oFile = Nothing
        End If

        If Not oFs Is Nothing Then
            oFs = Nothing
        End If

    End Function

End Module
