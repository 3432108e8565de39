' Reads a pain.001 credit-transfer initiation XML file into this BabelFile. It loads the document,
' checks the root namespace and settles which bank the file belongs to. The bank comes from a
' special setting, from InitgPty scheme codes, or from a BIC lookup, and from it the code derives
' the sender and receiver ids and the production date. It then creates one Batch per PmtInf and
' passes each node to Batch.ReadPain001. oCargo.Bank must be final before the batch loop, because
' every batch receives the same oCargo object, and Option Compare Text makes every string "=" and
' Select Case below case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Xml
Partial Public Class BabelFile

    '    ********************************************************
    '    *    The Object Model for the PelnoVik Objects        *
    '    *   See separate classmodules for the real job with    *
    '    *   the individual classes                             *
    '   ********************************************************


    'local variable(s) to hold property value(s)

    ' This object contains the cargo (holds important information about the connection)

    Private Function ReadPain001() As Boolean
        Dim oBabel As BabelFile, oBatch As Batch, oPayment As Payment
        Dim nIBBS As Long, nUltraPay As Long
        Dim xmlFileFromZenmeTro As XmlDocument
        Dim nsMgr As XmlNamespaceManager
        Dim xmlNodeList As XmlNodeList
        Dim xmlNode As XmlNode
        Dim XmlElementIn As Xml.XmlElement
        Dim xmlNodeSub As XmlNode, xmlNodeSubSub As XmlNode, BxmlNode As Xml.XmlNode
        Dim xmlNodeSubSubSub As XmlNode
        Dim oClient As Client, oAccount As Account, oFilesetup As valdeNia.FileSetup
        Dim oFreetext As Freetext
        Dim oInvoice As valdeNia.Invoice
        Dim sCurrency As String, sText As String = ""
        Dim sAccount As String, dAmount As Double, dDate As String
        Dim bReadFile As Boolean = True, bEndOfFile As Boolean, bOK As Boolean
        Dim sFreeText As String, sTextE As String
        Dim sNationalBatch As String, sTempCurrency As String
        Dim bDq As Boolean
        Dim lValueDate As Long
        Dim nCount As Double
        Dim sTmp As String = ""
        Dim sMsgRcptName As String
        Dim bSkipThisBatch As Boolean
        Dim bExtendTo32Pos As Boolean
        Dim sImportCharset As String
        Dim sSEBBatch As String
        Dim byaBLOB() As Byte
        Dim bPaymentAdded As Boolean
        Dim lTempBookingTextNumber As Double
        Dim bTempBankByCodeFromAccountCountry As Boolean
        Dim bExtendMinutesWithCount As Boolean
        Dim sXMLChargeBearer As String
        Dim lCount As Integer
        Dim sNamespace As String

        Try

            ' The special setting forces the eGateway bank; otherwise eBank keeps whatever value
            ' it already held, and it is copied into oCargo.Bank in both cases.
            If sSpecial = "VALROBEX_eGateway" Then
                ' Find bank
                eBank = BabelFiles.Bank.Miderel_eGateway
            End If
            oCargo.Bank = eBank

            ' Open the XML-file into a XML document object.
            xmlFileFromZenmeTro = New Xml.XmlDocument()
            ' Load parses the whole file at once, so malformed XML throws here and reaches the
            ' Catch block below.
            xmlFileFromZenmeTro.Load(sFilenameIn)

            ' Add our namespaces
            nsMgr = New XmlNamespaceManager(xmlFileFromZenmeTro.NameTable)
            ' Binding the "ISO" prefix to the root element's own namespace URI lets the XPath
            ' queries below match whichever pain.001 schema version the file declares.
            nsMgr.AddNamespace("ISO", xmlFileFromZenmeTro.DocumentElement.NamespaceURI)

            xmlNode = xmlFileFromZenmeTro.DocumentElement

            ' Check Namespace
            XmlElementIn = xmlFileFromZenmeTro.SelectSingleNode("/ISO:Document", nsMgr)
            If XmlElementIn.HasAttribute("xmlns") Then
                sNamespace = XmlElementIn.GetAttribute("xmlns")
                ' IndexOf is not affected by Option Compare Text, hence ToUpper. For
                ' "urn:iso:std:iso:20022:tech:xsd:pain.001.001.03" the match is at index 31, so
                ' the file passes. When the root has no xmlns attribute, this check is skipped
                ' entirely.
                If sNamespace.ToUpper.IndexOf("PAIN.001") > 0 Then
                    ' OK
                Else
                    ' This is thrown inside the Try, so the Catch below prefixes it with the
                    ' function name unless the message starts with the BBBBB marker.
                    Throw New System.Exception(LRS(11053, sFilenameIn, "Pain.001", sNamespace))
                End If
            End If
            XmlElementIn = Nothing

            ' This is set before the batch loop because each new batch copies it into its own
            ' StatusCode.
            sStatusCode = "00"

            ' Set BabelFiles BatchID.
            sEDI_MessageNo = xmlFileFromZenmeTro.SelectSingleNode("/ISO:Document/ISO:CstmrCdtTrfInitn/ISO:GrpHdr/ISO:MsgId", nsMgr).InnerText


            'Find the sender and receiver routing numbers
            xmlNodeList = xmlFileFromZenmeTro.SelectNodes("/ISO:Document/ISO:CstmrCdtTrfInitn/ISO:GrpHdr/ISO:InitgPty", nsMgr)
            ' Bank detection from the file content runs only when neither the special setting nor
            ' an earlier value chose a bank.
            If oCargo.Bank = BabelFiles.Bank.No_Bank_Specified Then
                If xmlNodeList.Count > 0 Then
                    ' Find if used by E-Gateway
                    For Each xmlNodeSub In xmlNodeList
                        ' The scheme code is read relative to each InitgPty node, so with several
                        ' InitgPty nodes the last CUST or BANK entry wins.
                        sText = GetInnerText(xmlNodeSub, "ISO:SchmeNm/ISO:Cd", nsMgr)

                        ' Last matching InitgPty node wins. Here CUST gives the receiver and BANK
                        ' the sender, as the eGateway answers (CAppAdmExport) read them; the Else
                        ' branch below maps them the other way.
                        Select Case sText
                            Case "CUST"
                                sIDENT_Receiver = GetInnerText(xmlNodeSub, "ISO:Id", nsMgr)
                            Case "BANK"
                                sIDENT_Sender = GetInnerText(xmlNodeSub, "ISO:Id", nsMgr)
                                ' Only the sender id NORDEATEST selects the eGateway bank. Any
                                ' other BANK id resets the bank to none, so a later BANK node can
                                ' undo an earlier match.
                                Select Case sIDENT_Sender
                                    Case "NORDEATEST"
                                        eBank = BabelFiles.Bank.Miderel_eGateway
                                        oCargo.Bank = eBank
                                    Case Else
                                        eBank = BabelFiles.Bank.No_Bank_Specified
                                        oCargo.Bank = eBank
                                End Select
                            Case Else
                                'Do nothing
                        End Select
                    Next xmlNodeSub
                Else
                    ' Holte fra <GRPHDR> 
                End If

                ' This second pass runs only if the InitgPty scan above left the bank unset.
                If oCargo.Bank = BabelFiles.Bank.No_Bank_Specified Then
                    ' New BabelFiles.Bank
                    xmlNodeSub = xmlFileFromZenmeTro.SelectSingleNode("/ISO:Document/ISO:BkToCstmrDbtCdtNtfctn/ISO:GrpHdr/ISO:MsgRcpt/ISO:Id/ISO:OrgId/ISO:BICOrBEI", nsMgr)
                    ' When this node exists, its value alone decides: one value maps to
                    ' DnBNOR_INPS, any other leaves no bank, and the BIC lookup below is not
                    ' tried.
                    If Not xmlNodeSub Is Nothing Then
                        'NorRec has always the same value!
                        sText = xmlNodeSub.InnerText
                        Select Case sText
                            Case "00810506482"
                                oCargo.Bank = BabelFiles.Bank.DnBNOR_INPS
                            Case Else
                                oCargo.Bank = BabelFiles.Bank.No_Bank_Specified
                        End Select
                    Else
                        ' Test first on account Svcr;'SEB/Sweden
                        xmlNodeSub = xmlFileFromZenmeTro.SelectSingleNode("/ISO:Document/ISO:BkToCstmrDbtCdtNtfctn/ISO:Ntfctn/ISO:Acct/ISO:Svcr/ISO:FinInstnId/ISO:BIC", nsMgr)
                        ' This falls back to the debtor agent BIC, and SelectSingleNode returns
                        ' only the first match, so just the first PmtInf decides the bank.
                        If xmlNodeSub Is Nothing Then
                            xmlNodeSub = xmlFileFromZenmeTro.SelectSingleNode("/ISO:Document/ISO:CstmrCdtTrfInitn/ISO:PmtInf/ISO:DbtrAgt/ISO:FinInstnId/ISO:BIC", nsMgr)
                        End If
                        If Not xmlNodeSub Is Nothing Then
                            'NorRec always has the same value!
                            sText = xmlNodeSub.InnerText
                            ' May have 8 or 11 characters in bic
                            If Len(sText) = 11 And Right$(sText, 3) = "XXX" Then
                                ' An 11-character BIC ending in XXX is cut to its 8-character
                                ' form, e.g. "ESSESESSXXX" becomes "ESSESESS" and selects SEB_SE.
                                ' An 11-character BIC with any other branch code stays as it is
                                ' and falls to Case Else.
                                sText = Left$(sText, 8)
                            End If
                            ' Several BICs share a bank, for example all three HAND codes map to
                            ' Valvoro, and any BIC not listed leaves the bank unset.
                            Select Case sText
                                ' Used in LØNN
                                Case "ESSENOKX"
                                    oCargo.Bank = BabelFiles.Bank.SEB_NO

                                Case "ESSEDKKK"
                                    ' Not 100% sure about this number
                                    oCargo.Bank = BabelFiles.Bank.JyskeBank

                                Case "ESSEFIHX"
                                    oCargo.Bank = BabelFiles.Bank.SEB_Finland

                                Case "ESSEPLPW"
                                    oCargo.Bank = BabelFiles.Bank.SEB_PL

                                Case "ESSESESS"
                                    oCargo.Bank = BabelFiles.Bank.SEB_SE

                                Case "DABANOKK"
                                    oCargo.Bank = BabelFiles.Bank.Danske_Bank_NO

                                Case "DNBANOKK"
                                    oCargo.Bank = BabelFiles.Bank.ZenmeTro

                                Case "DNBASESX"
                                    oCargo.Bank = BabelFiles.Bank.DnBNOR_SE

                                Case "DNBADKKK"
                                    oCargo.Bank = BabelFiles.Bank.Danske_Bank_dk

                                Case "DNBAGB2L"
                                    oCargo.Bank = BabelFiles.Bank.HSBC_UK

                                Case "DNBAUS33"
                                    oCargo.Bank = BabelFiles.Bank.ZENMETRO_US

                                Case "HANDNOKK", "HANDDKKK", "HANDSESS"
                                    oCargo.Bank = BabelFiles.Bank.Valvoro

                                Case "DABANO22"
                                    oCargo.Bank = BabelFiles.Bank.Danske_Bank_NO

                                    ' Added 03.09.2018 - Ikke sikker dette er riktig SWIFT
                                Case "NDEADKKK"
                                    oCargo.Bank = BabelFiles.Bank.Miderel_DK
                                Case "SOGEFRPP"
                                    oCargo.Bank = BabelFiles.Bank.SocieteGenerale_France

                                Case Else
                                    oCargo.Bank = BabelFiles.Bank.No_Bank_Specified
                            End Select
                        End If
                    End If
                End If
            Else
                ' 12.02.2019
                ' new way of finding senderid/receiverid for miderel_egateway, danske_bank and zenmetro
                If oCargo.Bank = BabelFiles.Bank.Miderel_eGateway _
                Or oCargo.Bank = BabelFiles.Bank.Miderel_NO _
                Or oCargo.Bank = BabelFiles.Bank.DnBNOR_INPS _
                Or IsDanskeBank(oCargo.Bank) _
                Or IsZenmeTro(oCargo.Bank) Then

                    ' Locate sender and receiver, first locate <InitgPty>
                    xmlNodeSubSubSub = xmlFileFromZenmeTro.SelectSingleNode("/ISO:Document/ISO:CstmrCdtTrfInitn/ISO:GrpHdr/ISO:InitgPty", nsMgr)
                    ' This id mapping runs only when the bank was already known on entry, e.g. set
                    ' by the special setting, and only for the banks listed above. Banks found by
                    ' the BIC lookup get no sender or receiver ids here.
                    If Not xmlNodeSubSubSub Is Nothing Then
                        ' Then locate all nodes <Othr>
                        xmlNodeList = xmlNodeSubSubSub.SelectNodes("ISO:Id/ISO:OrgId/ISO:Othr", nsMgr)
                        For Each BxmlNode In xmlNodeList
                            xmlNodeSub = BxmlNode.SelectSingleNode("ISO:SchmeNm/ISO:Cd", nsMgr)
                            If Not xmlNodeSub Is Nothing Then
                                ' The roles are the reverse of the first branch: BANK gives the
                                ' receiver, CUST the sender, and any other code also overwrites
                                ' the receiver. An Othr entry without SchmeNm/Cd is skipped.
                                Select Case xmlNodeSub.InnerText
                                    Case "BANK"
                                        xmlNodeSub = BxmlNode.SelectSingleNode("ISO:Id", nsMgr)
                                        sIDENT_Receiver = xmlNodeSub.InnerText

                                    Case "CUST"
                                        xmlNodeSub = BxmlNode.SelectSingleNode("ISO:Id", nsMgr)
                                        sIDENT_Sender = xmlNodeSub.InnerText

                                    Case Else
                                        xmlNodeSub = BxmlNode.SelectSingleNode("ISO:Id", nsMgr)
                                        sIDENT_Receiver = xmlNodeSub.InnerText
                                End Select
                            End If
                        Next BxmlNode
                    End If

                End If
            End If

            sText = ""
            ' CreDtTm is an ISO date-time, e.g. "2019-02-12T10:15:00". Characters 1-4, 6-7 and
            ' 9-10 give DateSerial(2019, 2, 12), and the time part is dropped. A missing CreDtTm
            ' throws and is wrapped by the Catch.
            sTmp = xmlFileFromZenmeTro.SelectSingleNode("/ISO:Document/ISO:CstmrCdtTrfInitn/ISO:GrpHdr/ISO:CreDtTm", nsMgr).InnerText
            dDATE_Production = DateSerial(CInt(Left$(sTmp, 4)), CInt(Mid$(sTmp, 6, 2)), CInt(Mid$(sTmp, 9, 2)))


            ' Loop through Payments,
            xmlNodeList = xmlFileFromZenmeTro.SelectNodes("/ISO:Document/ISO:CstmrCdtTrfInitn/ISO:PmtInf", nsMgr)
            ' Batches are added in document order, one per PmtInf.
            For Each xmlNodeSub In xmlNodeList
                If Not xmlNodeSub Is Nothing Then
                    ' New Batch
                    sText = GetInnerText(xmlNodeSub, "ISO:CtrlSum", nsMgr)
                    ' The flag is set True just before it is tested, so every PmtInf node produces
                    ' a batch.
                    bSkipThisBatch = True
                    If bSkipThisBatch Then
                        oBatch = oBatches.Add()
                        If bProfileInUse Then
                            oBatch.VB_Profile = oProfile
                        End If
                        oBatch.VB_ProfileInUse = bProfileInUse
                        oBatch.objFile = oFile
                        oBatch.Cargo = oCargo
                        oBatch.ImportFormat = iImportFormat
                        ' 27.01.2016 - Set StatusCode already in the batch
                        oBatch.StatusCode = sStatusCode
                        ' Val reads the leading number with "." as the decimal separator
                        ' regardless of culture, so "1250.50" gives 1250.5 * 100 = 125050 in minor
                        ' units. Empty text gives 0.
                        oBatch.MON_InvoiceAmount = Val(sText) * 100

                        ' The transferred amount starts equal to the control sum.
                        oBatch.MON_TransferredAmount = oBatch.MON_InvoiceAmount

                        ' bReadFile is overwritten on each pass, so the result reflects only the
                        ' last batch read. With no PmtInf nodes it keeps its initial True.
                        bReadFile = oBatch.ReadPain001(xmlNodeSub, nsMgr, sFilenameIn)

                    End If
                End If
            Next xmlNodeSub
            ReadPain001 = bReadFile

        Catch ex As Exception

            ' Messages carrying the BBBBB marker are rethrown with the marker stripped (from the
            ' sixth character on) and without the function name. Others get a "Function:
            ' ReadPain001_BabelFile" header line. In both cases the new exception carries only the
            ' text, not the original exception.
            If Left$(ex.Message, 5) = "BBBBB" Then
                Throw New System.Exception(Mid$(ex.Message, 6))
            Else
                Throw New System.Exception("Function: ReadPain001_BabelFile" & vbCrLf & ex.Message)
            End If

        Finally
            ' These only drop the local references to the document, namespace manager and nodes;
            ' nothing is disposed or closed here.
            If Not xmlFileFromZenmeTro Is Nothing Then
                xmlFileFromZenmeTro = Nothing
            End If
            If Not nsMgr Is Nothing Then
                nsMgr = Nothing
            End If
            If Not xmlNode Is Nothing Then
                xmlNode = Nothing
            End If
            If Not xmlNodeList Is Nothing Then
                xmlNodeList = Nothing
            End If
            If Not xmlNodeSub Is Nothing Then
                xmlNodeSub = Nothing
            End If
            If Not xmlNodeSubSub Is Nothing Then
                xmlNodeSubSub = Nothing
            End If
            If Not xmlNodeSubSubSub Is Nothing Then
                xmlNodeSubSubSub = Nothing
            End If

        End Try

    End Function
End Class
