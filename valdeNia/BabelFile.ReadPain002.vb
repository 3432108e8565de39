' Reads an ISO 20022 pain.002 customer payment status report and builds the class's Batch,
' Payment, Invoice and Freetext collections from it. ReadPain002 first scans the raw text for a
' base64 content envelope, which may be signed and gzip-compressed, then loads the XML and works
' out the sending bank from the group header when none was configured. It sets file-level fields
' such as sender, receiver, production date and original message id. When the original group has
' no GrpSts, each OrgnlPmtInfAndSts becomes a batch; otherwise the group code fixes the file
' status, and batches are then built per block or transaction for a rejected file, or as one batch
' for an accepted one. Reject marker files may be written afterwards, and any failure is rethrown
' as a PaymentException.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Xml
Imports System.Xml.Xsl
Imports System.Math
Imports valdeNia.BabelFiles
Imports valdeNia.Payment
Imports valdeNia.Invoice
Imports valdeNia.Freetext

Partial Public Class BabelFile

    ''' <summary>
    ''' The only value returned is bReturnValue, which is set to True and never changed, so failure
    ''' is reported only by the PaymentException thrown from the Catch. The method reads
    ''' sFilenameIn, eBank, oProfile, iFileSetup_ID, bProfileInUse, sSpecial and oCargo, which must
    ''' be set beforehand. It fills oBatches and sets sEDI_MessageNo, sIDENT_Sender,
    ''' sIDENT_Receiver, dDATE_Production, sFile_ID, sUNBSegmentet, sStatusCode, bRejected and
    ''' iImportFormat along the way.
    ''' </summary>
    Private Function ReadPain002() As Boolean
        ' The COM FileSystemObject is used only for the raw text scans: the envelope check and the
        ' bank identifier search. The XML itself is parsed through XmlDocument.
        Dim oFs As New Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim lPosition As Long, lEndPosition As Long, sDate As String
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        ' bx and bSeparateEachPayment are reused flags. In the group-status branch, bx decides
        ' whether the group code is evaluated at all. Later, for each transaction, bx and
        ' bSeparateEachPayment together pick one of three payment-building paths.
        Dim bReturnValue As Boolean = True, bx As Boolean = True, bSeparateEachPayment As Boolean = True
        ' Becomes True only when statuses were taken from OrgnlPmtInfAndSts blocks. It then blocks
        ' the later rejected-file and fallback batch building, so those blocks are not turned into
        ' batches twice.
        Dim bPmtInfFound As Boolean = False
        Dim aBinaryContents() As Byte
        Dim sPostBankIdentifier As String
        ' Set only when the raw text holds both an envelope marker and a <Content> tag. It
        ' switches loading from the file on disk to the decoded byte payload.
        Dim bPain002_Encrypted As Boolean = False
        ' Decided from the 1000-character header snapshot kept in sDecompressingBuffer, not from
        ' the payload bytes.
        Dim bGZipContent As Boolean = False
        Dim sDecompressingBuffer As String
        Dim oXmlDoc As Xml.XmlDocument
        Dim oNameSpaceMgr As XmlNamespaceManager
        Dim oRoot As XmlNode
        Dim oNodeList, oTxNodeList As XmlNodeList
        Dim oNode As XmlNode, oNodeBatch As XmlNode, oStatusNode As XmlNode
        Dim oTxNode As XmlNode, oInstdAmt As XmlNode
        Dim oChildNode As XmlNode, oReasonCode As XmlNode
        Dim oNodeDbtr As XmlNode
        Dim oElement As XmlElement
        Dim sTmp As String
        Dim sStatus, sStatusTxLevel As String
        Dim sDoc As String
        Dim sMyString, sText As String
        Dim oFilesetup As FileSetup
        Dim oReport As Report
        Dim bIsEncrypted As Boolean
        Dim sPrivateKey As String, sPWD As String
        Dim impexpcertificate As Security.Cryptography.X509Certificates.X509Certificate2
        Dim impexpcertificatecollection As Security.Cryptography.X509Certificates.X509Certificate2Collection
        Dim nImportExportFlag As Short
        ' Reset for each OrgnlPmtInfAndSts block. It records whether any transaction in the block
        ' had its own instructed amount. If one did, the batch totals are rebuilt from the
        ' payments; if none did, the block's control sum is copied down to the payments and
        ' invoices.
        Dim bMultiplePayment As Boolean = False

        Try

            ' oCargo.Bank starts as the configured eBank. It is replaced by detection from the
            ' file only when it is No_Bank_Specified.
            oCargo.Bank = eBank
            ' The envelope check runs only for the Miderel family or when no bank is configured.
            ' For every other bank the file is always loaded directly as XML.
            If IsMiderel(eBank) Or eBank = Bank.Miderel_eGateway Or eBank = Bank.No_Bank_Specified Then
                ' Read(500000) returns at most 500000 characters. A marker or <Content> tag that
                ' lies beyond that point is not found, and the file is then treated as plain XML.
                oFile = oFs.OpenTextFile(sFilenameIn, Scripting.IOMode.ForReading, False)
                sMyString = ""
                ' read up to 500000 characters
                sMyString = oFile.Read(500000)
                ' The compression flag is searched for only within these first 1000 characters.
                sDecompressingBuffer = Left(sMyString, 1000)
                oFile.Close()
                oFile = Nothing

                ' The two marker strings are alternatives. Either one, together with a <Content>
                ' tag, marks the file as an envelope. CompareMethod.Text makes the search ignore
                ' case.
                lPosition = InStr(sMyString, "NDCAPXMLO", CompareMethod.Text)
                If lPosition = 0 Then
                    lPosition = InStr(sMyString, "NDCAPXMLD54O", CompareMethod.Text)
                End If
                lEndPosition = InStr(sMyString, "<Content>", CompareMethod.Text)
                ' Binary
                If lPosition > 0 And lEndPosition > 0 Then
                    bPain002_Encrypted = True

                    If Not oProfile Is Nothing Then
                        ' The signature is checked only when the file setup has both encryption
                        ' and signing switched on. Without a profile, the payload is decoded with
                        ' no signature check.
                        If oProfile.FileSetups.Item(iFileSetup_ID).secEncrypt And oProfile.FileSetups.Item(iFileSetup_ID).secSign Then
                            ' Verify the signature
                            sPrivateKey = oProfile.FileSetups.Item(iFileSetup_ID).secFileNameBankPublicKey
                            ' The stored password is passed through BBDecrypt with flag 8197
                            ' before use. The certificate file path comes from
                            ' secFileNameBankPublicKey.
                            sPWD = oProfile.FileSetups.Item(iFileSetup_ID).secPassword
                            nImportExportFlag = 8197
                            sPWD = BBDecrypt(sPWD, nImportExportFlag, False)
                            impexpcertificatecollection = New Security.Cryptography.X509Certificates.X509Certificate2Collection()
                            ' Import loads every certificate in the file using the password.
                            ' Item(0) then takes the first one, so the file must contain at least
                            ' one certificate or the import fails.
                            impexpcertificatecollection.Import(sPrivateKey, sPWD, Security.Cryptography.X509Certificates.X509KeyStorageFlags.DefaultKeySet)
                            impexpcertificate = impexpcertificatecollection.Item(0)
                            ' VerifySignedXML checks the whole input file against the certificate.
                            ' A False result stops the import with a PaymentException built from
                            ' text 60226, and the outer Catch wraps that exception again.
                            If Not VerifySignedXML(sFilenameIn, impexpcertificate) Then
                                Throw New valdeNia.Payment.PaymentException(LRS(60226) & " (Pain.002)", Nothing, Nothing, Nothing, sFilenameIn)
                            End If
                        End If
                    End If

                    ' "<Content>" is 9 characters long, so lPosition becomes the first base64
                    ' character. Subtracting 1 from the position of the first "</Content>" gives
                    ' the last one. For example, with the tags at positions 10 and 30, lPosition
                    ' is 19, lEndPosition is 29, and Mid takes 29 - 19 + 1 = 11 characters.
                    lPosition = lEndPosition + 9
                    ' Have to find an end tag, e.g. </ph4:Content>
                    lEndPosition = InStr(sMyString, "</Content>", CompareMethod.Text) - 1

                    ' Have now found startposition and endposition within import string
                    ' NOW DEBASE64
                    sMyString = Mid(sMyString, lPosition, lEndPosition - lPosition + 1)
                    ' FromBase64String ignores whitespace but throws a FormatException on any
                    ' other character outside the base64 alphabet. The Catch turns that into a
                    ' PaymentException.
                    aBinaryContents = Convert.FromBase64String(sMyString)

                End If
            End If

            ' All XPath queries from here on run against this one document, whether it came from
            ' the envelope or from disk.
            oXmlDoc = New Xml.XmlDocument
            If bPain002_Encrypted Then

                ' The compression flag is the text between the words Compressed and Filetype in
                ' the header snapshot. If either word is missing, the decoded bytes are used as
                ' they are.
                lPosition = InStr(sDecompressingBuffer, "Compressed", CompareMethod.Text)
                lEndPosition = InStr(sDecompressingBuffer, "Filetype", CompareMethod.Text)
                If lPosition > 0 And lEndPosition > 0 Then
                    ' InStr positions are 1-based and Substring is 0-based. With Compressed at 50
                    ' and Filetype at 70, the slice starts at index 49 and is 19 characters long.
                    ' It covers characters 50 to 68 and stops one character before Filetype.
                    sDecompressingBuffer = sDecompressingBuffer.Substring(lPosition - 1, (lEndPosition - lPosition - 1))
                    ' ToUpper makes this test case-insensitive. Any occurrence of TRUE in the
                    ' slice turns decompression on.
                    If sDecompressingBuffer.ToUpper.IndexOf("TRUE") > -1 Then
                        bGZipContent = True
                    Else
                        bGZipContent = False
                    End If
                    If bGZipContent Then
                        ' GZIPDeCompress replaces the decoded bytes, so the UTF-8 conversion below
                        ' receives the uncompressed XML.
                        aBinaryContents = GZIPDeCompress(aBinaryContents)
                    End If
                End If

                ' The decoded payload is read as UTF-8 text.
                oXmlDoc.LoadXml(System.Text.Encoding.UTF8.GetString(aBinaryContents))

            Else
                ' A file without an envelope is loaded straight from disk, so XmlDocument reads it
                ' using the file's own encoding declaration.
                oXmlDoc.Load(sFilenameIn)
            End If

            ' The ISO prefix is bound to whatever namespace the root element carries. The XPath
            ' queries below therefore work for any pain.002 version, provided all elements share
            ' the root's namespace.
            oNameSpaceMgr = New XmlNamespaceManager(oXmlDoc.NameTable)
            ' Checking NameSpace
            oNameSpaceMgr.AddNamespace("ISO", oXmlDoc.DocumentElement.NamespaceURI)

            oRoot = oXmlDoc.DocumentElement

            ' The node is converted to XmlElement implicitly, which Option Strict Off allows. If
            ' the root is not Document in that namespace, oElement is Nothing, HasAttribute
            ' throws, and the import ends through the Catch.
            oElement = oXmlDoc.SelectSingleNode("/ISO:Document", oNameSpaceMgr)
            ' The version check runs only when an xmlns attribute is present. IndexOf must return
            ' more than 0, so PAIN.002 has to appear after the first character of the namespace,
            ' as it does in a URN. Otherwise error 11053 is raised, naming the file, the expected
            ' format and the namespace found.
            If oElement.HasAttribute("xmlns") Then
                sTmp = oElement.GetAttribute("xmlns")
                If sTmp.ToUpper.IndexOf("PAIN.002") > 0 Then
                    ' OK, do nothing
                Else
                    ' File %1 is not a %2 format, it is ISO format %3
                    Throw New Exception(LRS(11053, sFilenameIn, "Pain.002", sTmp))
                End If
            End If
            oElement = Nothing

            ' Bank detection runs only when neither the caller nor the envelope step fixed a bank.
            ' It tries three sources in turn, and each later source is used only when the earlier
            ' one found nothing.
            If oCargo.Bank = Bank.No_Bank_Specified Then
                ' We must find the bank
                oFile = oFs.OpenTextFile(sFilenameIn, Scripting.IOMode.ForReading, False)
                sMyString = ""
                ' read up to 10000 characters
                sMyString = oFile.Read(10000)
                oFile.Close()
                oFile = Nothing

                ' This raw-text search matches only when the header tags are written with no
                ' whitespace between them. The second InStr searches only the text before the BANK
                ' marker. When the marker is absent, Left returns an empty string, and the XML
                ' lookups below are used instead.
                lPosition = InStr(sMyString, "</Id><SchmeNm><Cd>BANK", CompareMethod.Text)
                lEndPosition = InStr(Left(sMyString, lPosition), "<InitgPty><Id><OrgId><Othr><Id>", CompareMethod.Text)
                If lPosition > 0 And lEndPosition > 0 Then
                    ' The opening-tag prefix is 31 characters long. With the prefix at 100 and the
                    ' marker at 141, the identifier starts at 131 and is 141 - 100 - 31 = 10
                    ' characters long.
                    sPostBankIdentifier = Mid(sMyString, lEndPosition + Len("<InitgPty><Id><OrgId><Othr><Id>"), lPosition - lEndPosition - Len("<InitgPty><Id><OrgId><Othr><Id>"))
                    ' Only the listed identifiers set a bank. Any other value leaves oCargo.Bank
                    ' as No_Bank_Specified, and the XML lookups are not tried after a successful
                    ' raw match.
                    Select Case sPostBankIdentifier
                        Case "NORDEATEST", "NDEAPROD", "NORDEAPROD"
                            oCargo.Bank = Bank.Miderel_eGateway
                    End Select
                Else
                    'Read the Document Cdtr Institusjon
                    oNode = oXmlDoc.SelectSingleNode("/ISO:Document/ISO:CstmrPmtStsRpt/ISO:GrpHdr/ISO:InitgPty/ISO:Id/ISO:OrgId/ISO:BICOrBEI", oNameSpaceMgr)
                    ' Second source: a BIC held directly in InitgPty/Id/OrgId/BICOrBEI. Each
                    ' recognised code maps to one Bank value, and more than one code can map to
                    ' the same value. Unknown codes fall through Case Else and leave the bank
                    ' unset.
                    If Not oNode Is Nothing Then
                        sPostBankIdentifier = oNode.InnerText
                        Select Case sPostBankIdentifier
                            Case "NORDEATEST"
                                oCargo.Bank = Bank.Miderel_eGateway
                            Case "ESSESESS"
                                oCargo.Bank = Bank.SEB_SE
                            Case "DABADKKK"
                                oCargo.Bank = Bank.Danske_Bank_dk
                            Case "DABANO22"
                                oCargo.Bank = Bank.Danske_Bank_NO
                            Case "DNBANOKK"
                                oCargo.Bank = Bank.ZenmeTro
                            Case "DNBADKKK"
                                oCargo.Bank = Bank.Danske_Bank_dk
                            Case "DNBASESX"
                                oCargo.Bank = Bank.DnBNOR_SE
                            Case Else
                        End Select
                    Else
                        ' Third source: the Othr entry whose scheme code is BANK. Several
                        ' identifiers appear in both their 8- and 11-character forms and map to
                        ' the same bank. GetInnerText reads the Id under that entry.
                        oNode = oXmlDoc.SelectSingleNode("/ISO:Document/ISO:CstmrPmtStsRpt/ISO:GrpHdr/ISO:InitgPty/ISO:Id/ISO:OrgId/ISO:Othr[ISO:SchmeNm/ISO:Cd = ""BANK""]", oNameSpaceMgr)
                        If Not oNode Is Nothing Then
                            Select Case GetInnerText(oNode, "ISO:Id", oNameSpaceMgr)
                                Case "NORDEATEST"
                                    oCargo.Bank = Bank.Miderel_eGateway
                                Case "NDEAPROD", "NDEAPRODBANK" ' from 2015 Miderel use both variants on the same production account
                                    oCargo.Bank = Bank.Miderel_CorporateAccess
                                Case "NDEATEST"
                                    oCargo.Bank = Bank.Miderel_CorporateAccess

                                Case "ESSESESS", "ESSESESSXXX"
                                    oCargo.Bank = Bank.SEB_SE
                                Case "ESSENOKX", "ESSENOKXXXX"
                                    oCargo.Bank = Bank.SEB_NO
                                Case "ESSEDKKK", "ESSEDKKKXXX"
                                    oCargo.Bank = Bank.JyskeBank
                                Case Else
                            End Select
                        End If
                    End If
                End If
            End If

            ' An unresolved bank is fatal only when a profile is in use. Otherwise the import
            ' continues with No_Bank_Specified and takes the generic header branch below.
            If oCargo.Bank = Bank.No_Bank_Specified Then
                If bProfileInUse Then
                    Throw New Exception("Function: ReadPain002" & vbCrLf & LRS(11048, "Pain.002"))
                End If
            End If

            ' MsgId is required. If the element is missing, SelectSingleNode returns Nothing and
            ' reading InnerText throws, which fails the import.
            sEDI_MessageNo = oXmlDoc.SelectSingleNode("/ISO:Document/ISO:CstmrPmtStsRpt/ISO:GrpHdr/ISO:MsgId", oNameSpaceMgr).InnerText


            ' Three header layouts follow. The first two read the CstmrPmtStsRpt header and differ
            ' in where the sender id is found. The third also accepts the older pain.002.001.02
            ' root element. Each one sets sDate and leaves oNode on OrgnlGrpInfAndSts.
            If oCargo.Bank = Bank.Miderel_eGateway Or oCargo.Bank = Bank.Miderel_CorporateAccess Or oCargo.Bank = Bank.Miderel_NO Or IsZenmeTro(oCargo.Bank) Or oCargo.Bank = Bank.Danske_Bank_NO Then
                ' Get the Senders ID (BIC) and Receivers ID from Group Header
                oNodeBatch = oXmlDoc.SelectSingleNode("/ISO:Document/ISO:CstmrPmtStsRpt/ISO:GrpHdr/ISO:InitgPty", oNameSpaceMgr)
                If Not oNodeBatch Is Nothing Then
                    ' Each Othr entry is classified by its scheme code. BANK fills the sender;
                    ' CUST or any other code fills the receiver, so with several non-BANK entries
                    ' the last one wins. An Othr with no SchmeNm/Cd leaves oChildNode as Nothing,
                    ' and reading its InnerText throws.
                    oNodeList = oNodeBatch.SelectNodes("ISO:Id/ISO:OrgId/ISO:Othr", oNameSpaceMgr)
                    For Each oNode In oNodeList
                        oChildNode = oNode.SelectSingleNode("ISO:SchmeNm/ISO:Cd", oNameSpaceMgr)
                        Select Case oChildNode.InnerText
                            Case "BANK"
                                oChildNode = oNode.SelectSingleNode("ISO:Id", oNameSpaceMgr)
                                ' Sender as Bank;
                                sIDENT_Sender = oChildNode.InnerText
                            Case "CUST"
                                oChildNode = oNode.SelectSingleNode("ISO:Id", oNameSpaceMgr)
                                sIDENT_Receiver = oChildNode.InnerText
                            Case Else
                                oChildNode = oNode.SelectSingleNode("ISO:Id", oNameSpaceMgr)
                                sIDENT_Receiver = oChildNode.InnerText
                        End Select
                    Next
                End If

                'Read the Document CreDtTm - Creation date and time
                sDate = ""
                ' CreDtTm is mandatory in this branch, and a missing element throws. Only its
                ' first ten characters are used by the DateSerial call below.
                sDate = oXmlDoc.SelectSingleNode("/ISO:Document/ISO:CstmrPmtStsRpt/ISO:GrpHdr/ISO:CreDtTm", oNameSpaceMgr).InnerText
                oNode = oRoot.SelectSingleNode("/ISO:Document/ISO:CstmrPmtStsRpt/ISO:OrgnlGrpInfAndSts", oNameSpaceMgr)

            ElseIf oCargo.Bank = Bank.SEB_NO Or oCargo.Bank = Bank.SEB_SE Or oCargo.Bank = Bank.JyskeBank Or oCargo.Bank = Bank.SEB_Finland Then
                ' 24.02.2017 - changed next line due to new Pain002-sample from user;
                oNode = oXmlDoc.SelectSingleNode("/ISO:Document/ISO:CstmrPmtStsRpt/ISO:GrpHdr/ISO:InitgPty/ISO:Id/ISO:OrgId/ISO:BICOrBEI", oNameSpaceMgr)
                ' A BIC directly under OrgId becomes the sender. Only when it is absent are the
                ' Othr entries scanned, using the same BANK/CUST rule as the branch above.
                If oNode Is Nothing Then
                    oNode = oXmlDoc.SelectSingleNode("/ISO:Document/ISO:CstmrPmtStsRpt/ISO:GrpHdr/ISO:InitgPty", oNameSpaceMgr)
                    If Not oNode Is Nothing Then
                        oNodeList = oNode.SelectNodes("ISO:Id/ISO:OrgId/ISO:Othr", oNameSpaceMgr)
                        For Each oNode In oNodeList
                            oChildNode = oNode.SelectSingleNode("ISO:SchmeNm/ISO:Cd", oNameSpaceMgr)
                            Select Case oChildNode.InnerText
                                Case "BANK"
                                    oChildNode = oNode.SelectSingleNode("ISO:Id", oNameSpaceMgr)
                                    ' Sender as Bank;
                                    sIDENT_Sender = oChildNode.InnerText
                                Case "CUST"
                                    oChildNode = oNode.SelectSingleNode("ISO:Id", oNameSpaceMgr)
                                    sIDENT_Receiver = oChildNode.InnerText
                                Case Else
                                    oChildNode = oNode.SelectSingleNode("ISO:Id", oNameSpaceMgr)
                                    sIDENT_Receiver = oChildNode.InnerText
                            End Select
                        Next
                    End If
                Else
                    'Sender as Bank;
                    sIDENT_Sender = oNode.InnerText
                End If

                'Read the Document CreDtTm - Creation date and time
                sDate = String.Empty
                sDate = oXmlDoc.SelectSingleNode("/ISO:Document/ISO:CstmrPmtStsRpt/ISO:GrpHdr/ISO:CreDtTm", oNameSpaceMgr).InnerText
                oNode = oRoot.SelectSingleNode("/ISO:Document/ISO:CstmrPmtStsRpt/ISO:OrgnlGrpInfAndSts", oNameSpaceMgr)
            Else
                ' Ellers . . .
                'pain.002.001.02
                'Read the Document CdtrAgt/FinInstIdBIC
                'Sender as Bank;
                oNode = oXmlDoc.SelectSingleNode("/ISO:Document/ISO:pain.002.001.02/ISO:GrpHdr/ISO:DbtrAgt/ISO:FinInstnId/ISO:BIC", oNameSpaceMgr)
                ' Under the older root element, the sender BIC comes from the debtor agent. Its
                ' absence is tolerated, and sIDENT_Sender then keeps its previous value.
                If Not oNode Is Nothing Then
                    sIDENT_Sender = oNode.InnerText
                End If

                'Read the Document CreDtTm - Creation date and time
                ' Reported that in Miderel Pain.002 we won't find this tag
                sDate = ""
                ' When CreDtTm is missing, today's date is used in its place.
                oNode = oXmlDoc.SelectSingleNode("/ISO:Document/ISO:pain.002.001.02/ISO:GrpHdr/ISO:CreDtTm", oNameSpaceMgr)
                If Not oNode Is Nothing Then
                    sDate = oXmlDoc.SelectSingleNode("/ISO:Document/ISO:pain.002.001.02/ISO:GrpHdr/ISO:CreDtTm", oNameSpaceMgr).InnerText
                Else
                    ' DateToString is read here as an eight-digit year-month-day string. The
                    ' separators added next put year, month and day at positions 1-4, 6-7 and
                    ' 9-10, as in an ISO timestamp, so one parser below serves both cases. For
                    ' example, 20200511 becomes 2020.05.11.
                    sDate = vb_Utils.DateToString(System.DateTime.Today)
                    ' Add separators;
                    sDate = Left(sDate, 4) & "." & Mid(sDate, 5, 2) & "." & Mid(sDate, 7, 2)
                End If

                ' The original-group node is looked up under the older root first and then under
                ' CstmrPmtStsRpt, so a file with the newer root still finds it.
                oNode = oRoot.SelectSingleNode("/ISO:Document/ISO:pain.002.001.02/ISO:OrgnlGrpInfAndSts", oNameSpaceMgr)
                If oNode Is Nothing Then
                    oNode = oRoot.SelectSingleNode("/ISO:Document/ISO:CstmrPmtStsRpt/ISO:OrgnlGrpInfAndSts", oNameSpaceMgr)
                End If
            End If

            ' The date parts are read from fixed positions. For 2017-02-24T10:15:00, the year is
            ' 2017, the month 02 and the day 24. A value shorter than ten characters, or with
            ' non-digits in those places, makes CInt throw.
            dDATE_Production = DateSerial(CInt(Left(sDate, 4)), CInt(Mid(sDate, 6, 2)), CInt(Mid(sDate, 9, 2)))

            If Not oNode Is Nothing Then

                ' OrgnlMsgId must exist whenever the group node exists, and it becomes the file
                ' id. Reading it through InnerText throws if it is missing.
                sFile_ID = oNode.SelectSingleNode("ISO:OrgnlMsgId", oNameSpaceMgr).InnerText

                ' oChildNode still refers to the last node the header loop visited, if that loop
                ' ran. The lookup of OrgnlCreDtTm directly under oNode just below replaces this
                ' value whenever that element exists.
                If Not oChildNode Is Nothing Then
                    sUNBSegmentet = GetInnerText(oChildNode, "ISO:OrgnlCreDtTm", oNameSpaceMgr)
                End If

                ' When OrgnlMsgNmId is present, its first eight characters, upper-cased, must be
                ' PAIN.001. For example, pain.001.001.03 passes, while pain.008.001.02 or any
                ' value under eight characters raises 16011. An absent element skips the check.
                oNodeDbtr = oNode.SelectSingleNode("ISO:OrgnlMsgNmId", oNameSpaceMgr)

                If Not oNode.SelectSingleNode("ISO:OrgnlCreDtTm", oNameSpaceMgr) Is Nothing Then
                    sUNBSegmentet = oNode.SelectSingleNode("ISO:OrgnlCreDtTm", oNameSpaceMgr).InnerText
                End If

                If Not oNodeDbtr Is Nothing Then
                    If oNodeDbtr.InnerText.Length >= 8 Then
                        If oNodeDbtr.InnerText.Substring(0, 8).ToUpper = "PAIN.001" Then
                            ' OK, do nothing
                        Else
                            Throw New Exception("Function: ReadPain002" & vbCrLf & LRS(16011, sFilenameIn))
                        End If
                    Else
                        Throw New Exception("Function: ReadPain002" & vbCrLf & LRS(16011, sFilenameIn))
                    End If
                End If

            End If

            ' Try to find level which holds the status, ONLY Value by level 2
            oStatusNode = oNode.SelectSingleNode("ISO:GrpSts", oNameSpaceMgr)
            ' A GrpSts under the original group sends processing to the group-level branch at the
            ' outer Else. Without one, the first PmtInfSts in the document becomes the file
            ' status. For the configured eBank eGateway value, not the detected oCargo.Bank, the
            ' first TxSts is tried next.
            If oStatusNode Is Nothing Then
                ' From July 2015 Miderel changed the structure on their Pain-002
                oStatusNode = oRoot.SelectSingleNode("/ISO:Document/ISO:CstmrPmtStsRpt/ISO:OrgnlPmtInfAndSts/ISO:PmtInfSts", oNameSpaceMgr)
                ' Should we search for status on TxSts-level?
                If eBank = Bank.Miderel_eGateway Then
                    If oStatusNode Is Nothing Then
                        oStatusNode = oRoot.SelectSingleNode("/ISO:Document/ISO:CstmrPmtStsRpt/ISO:OrgnlPmtInfAndSts/ISO:TxInfAndSts/ISO:TxSts", oNameSpaceMgr)
                    End If
                End If
                ' Still no status: for most banks the file is marked rejected on syntax, and no
                ' batches are built here; the rejected-file step further down builds them. For the
                ' four bank values excluded by this test, a missing status is read as RJCT
                ' instead.
                If oStatusNode Is Nothing And eBank <> Bank.SEB_NO And eBank <> Bank.JyskeBank And eBank <> Bank.SEB_Finland And eBank <> Bank.SEB_SE Then
                    ' IF no TxSts-node is found, then RejectedOnSyntax
                    iImportFormat = valdeNia.BabelFiles.FileType.Pain002_Rejected
                    oCargo.RejectsExists = True
                Else
                    If oStatusNode Is Nothing Then
                        ' sDate is reused from here on to hold the file-level status code, because
                        ' the production date has already been parsed from it.
                        sDate = "RJCT"
                    Else
                        sDate = oStatusNode.InnerText
                    End If

                    ' Only these five codes lead to batch building from OrgnlPmtInfAndSts. Any
                    ' other code, for example PDNG, marks the file as Pain002_Rejected without
                    ' creating batches at this stage.
                    If sDate = "ACSP" Or sDate = "ACWC" Or sDate = "PART" Or sDate = "RJCT" Or sDate = "ACCP" Then

                        ' On PmtInfID-level we only have ACSP, ACCP or ACWC - so must analyze each transaction
                        If sDate = "RJCT" Then
                            ' RJCT does not overwrite an sStatusCode that already holds 01;
                            ' otherwise the file status becomes 99. Any of the four accepting
                            ' codes sets 01.
                            If sStatusCode = "01" Then
                                ' keep the current status
                            Else
                                sStatusCode = "99"
                            End If
                        Else
                            sStatusCode = "01"
                        End If
                        bPmtInfFound = True

                        ' One batch is created for each OrgnlPmtInfAndSts. It gets one payment for
                        ' each TxInfAndSts, or a single payment when the block has no
                        ' transactions.
                        oNodeList = oRoot.SelectNodes("/ISO:Document/ISO:CstmrPmtStsRpt/ISO:OrgnlPmtInfAndSts", oNameSpaceMgr)
                        If oNodeList.Count > 0 Then
                            For Each oNode In oNodeList
                                oTxNodeList = oNode.SelectNodes("ISO:TxInfAndSts", oNameSpaceMgr)
                                bMultiplePayment = False
                                oBatch = oBatches.Add
                                oBatch.objFile = oFile
                                If bProfileInUse Then
                                    oBatch.VB_Profile = oProfile
                                End If
                                oBatch.VB_ProfileInUse = bProfileInUse
                                oBatch.Cargo = oCargo
                                ' The literal ImportFormat 90 is written on batches and payments
                                ' built in this branch. The per-transaction reject paths further
                                ' down use 91.
                                oBatch.ImportFormat = 90
                                oBatch.REF_Own = GetInnerText(oNode, "ISO:OrgnlPmtInfId", oNameSpaceMgr)
                                ' If the value has three decimals, drop the last one.
                                sMyString = GetInnerText(oNode, "ISO:OrgnlCtrlSum", oNameSpaceMgr)
                                If Not EmptyString(sMyString) Then
                                    If sMyString.Length > 3 Then
                                        ' A value with three decimals loses its last digit. For
                                        ' 1234.567, the length is 8 and the point is found at
                                        ' index 4 = 8 - 4, giving 1234.56. For 12.50, IndexOf
                                        ' searches from index 1, finds the point at 2 rather than
                                        ' 1, and the value is left unchanged.
                                        If sMyString.IndexOf(".", Len(sMyString) - 4) = Len(sMyString) - 4 Then
                                            sMyString = sMyString.Substring(0, sMyString.Length - 1)
                                        End If
                                    End If
                                End If
                                ' ConvertToAmount is given a point as the decimal separator. The
                                ' result becomes the batch amount, which the payments inherit when
                                ' no transaction carries its own amount.
                                oBatch.MON_InvoiceAmount = ConvertToAmount(sMyString, "", ".", True, False)
                                ' set status on batch;
                                sMyString = "ISO:PmtInfSts"
                                ' A block without its own PmtInfSts uses the file-level code held
                                ' in sDate. ACSP, ACCP, ACWC and PART all give 01. Any other code
                                ' uses the block's reason code, or 99 when there is none.
                                sStatus = GetInnerText(oNode, sMyString, oNameSpaceMgr)
                                If sStatus = String.Empty Then
                                    sStatus = sDate
                                End If
                                If sStatus = "ACSP" Then
                                    oBatch.StatusCode = "01"
                                ElseIf sStatus = "ACCP" Then
                                    oBatch.StatusCode = "01"
                                ElseIf sStatus = "ACWC" Then
                                    oBatch.StatusCode = "01"
                                ElseIf sStatus = "PART" Then
                                    oBatch.StatusCode = "01"
                                Else
                                    sMyString = String.Empty
                                    sTmp = "ISO:StsRsnInf/ISO:Rsn/ISO:Cd"
                                    sMyString = GetInnerText(oNode, sTmp, oNameSpaceMgr)
                                    If EmptyString(sMyString) Then
                                        oBatch.StatusCode = "99"
                                    Else
                                        oBatch.StatusCode = sMyString
                                        sMyString = String.Empty
                                        sTmp = "ISO:StsRsnInf/ISO:AddtlInf"
                                        sMyString = GetInnerText(oNode, sTmp, oNameSpaceMgr)
                                    End If
                                End If
                                ' sStatus now holds the mapped batch code (01, a reason code or
                                ' 99). It is the default for transactions that have no TxSts of
                                ' their own.
                                sStatus = oBatch.StatusCode
                                If oTxNodeList.Count > 0 Then
                                    For Each oTxNode In oTxNodeList
                                        oPayment = oBatch.Payments.Add
                                        oPayment.ImportFormat = 90
                                        oPayment.Cargo = oCargo
                                        If bProfileInUse Then
                                            oPayment.VB_Profile = oProfile
                                            ' The output file id comes from CheckAccountNo called
                                            ' with the fixed account string 99999999999. Every
                                            ' payment in this method that has no debit account
                                            ' read from the report uses the same call.
                                            oPayment.VB_FilenameOut_ID = CheckAccountNo("99999999999", "", oProfile, False)
                                        End If
                                        oPayment.VB_ProfileInUse = bProfileInUse

                                        sMyString = "ISO:TxSts"
                                        ' ACSP and ACCP map to 01, and so do the literal values 7
                                        ' and 01. Because of the 01 match, a transaction that
                                        ' inherited the batch's 01 stays accepted. Any other
                                        ' value, including an inherited reason code or 99, goes to
                                        ' the rejection handling.
                                        sStatusTxLevel = GetInnerText(oTxNode, sMyString, oNameSpaceMgr)
                                        If sStatusTxLevel = String.Empty Then
                                            sStatusTxLevel = sStatus
                                        End If
                                        If sStatusTxLevel = "ACSP" Or sStatusTxLevel = "7" Then
                                            oPayment.StatusCode = "01"
                                        ElseIf sStatusTxLevel = "ACCP" Or sStatusTxLevel = "01" Then
                                            oPayment.StatusCode = "01"
                                        Else
                                            sMyString = String.Empty
                                            sTmp = "ISO:StsRsnInf/ISO:Rsn/ISO:Cd"
                                            sMyString = GetInnerText(oTxNode, sTmp, oNameSpaceMgr)
                                            ' Without a transaction reason code, the payment gets
                                            ' 99 and no status text. With one, the code becomes
                                            ' the payment status, and the text is AddtlInf or,
                                            ' failing that, Unspecified error.
                                            If EmptyString(sMyString) Then
                                                oPayment.StatusCode = "99"
                                            Else
                                                oPayment.StatusCode = sMyString
                                                sMyString = String.Empty
                                                sTmp = "ISO:StsRsnInf/ISO:AddtlInf"
                                                sMyString = GetInnerText(oTxNode, sTmp, oNameSpaceMgr)
                                                If EmptyString(sMyString) Then
                                                    oPayment.StatusText = "Unspecified error"
                                                Else
                                                    oPayment.StatusText = sMyString
                                                End If
                                            End If

                                        End If
                                        oPayment.REF_Own = GetInnerText(oTxNode, "ISO:OrgnlInstrId", oNameSpaceMgr)
                                        oPayment.REF_EndToEnd = GetInnerText(oTxNode, "ISO:OrgnlEndToEndId", oNameSpaceMgr)
                                        oNodeDbtr = oTxNode.SelectSingleNode("ISO:OrgnlTxRef", oNameSpaceMgr)
                                        If Not oNodeDbtr Is Nothing Then
                                            ' the amount is not always posted on below line;
                                            oInstdAmt = oNodeDbtr.SelectSingleNode("ISO:Amt/ISO:InstdAmt", oNameSpaceMgr)
                                            ' The instructed amount sets the invoice and
                                            ' transferred amounts and both currencies. Reading Ccy
                                            ' assumes the attribute is present. Finding an amount
                                            ' switches the batch to totals summed from its
                                            ' payments.
                                            If Not oInstdAmt Is Nothing Then
                                                sMyString = oInstdAmt.InnerText
                                                If Not EmptyString(sMyString) Then
                                                    oPayment.MON_InvoiceAmount = ConvertToAmount(sMyString, "", ".", True, False)
                                                    sMyString = oNodeDbtr.SelectSingleNode("ISO:Amt/ISO:InstdAmt", oNameSpaceMgr).Attributes.GetNamedItem("Ccy").Value
                                                    oPayment.MON_InvoiceCurrency = sMyString
                                                    oPayment.MON_TransferredAmount = oPayment.MON_InvoiceAmount
                                                    oPayment.MON_TransferCurrency = oPayment.MON_InvoiceCurrency
                                                    bMultiplePayment = True
                                                End If
                                            End If

                                            sMyString = ""
                                            sTmp = "ISO:ReqdExctnDt"
                                            sMyString = GetInnerText(oNodeDbtr, sTmp, oNameSpaceMgr)
                                            If Not EmptyString(sMyString) Then
                                                ' ReqdExctnDt, such as 2017-02-24, is stored as
                                                ' 20170224 by taking characters 1-4, 6-7 and 9-10.
                                                oPayment.DATE_Payment = Left(sMyString, 4) & Mid(sMyString, 6, 2) & Mid(sMyString, 9, 2)
                                            End If
                                            sMyString = ""
                                            oPayment.E_Name = GetInnerText(oNodeDbtr, "ISO:Cdtr/ISO:Nm", oNameSpaceMgr)
                                        End If

                                        ' Each transaction payment gets exactly one invoice that
                                        ' copies its status and amounts. A status text, when there
                                        ' is one, is carried as the invoice's free text.
                                        oInvoice = oPayment.Invoices.Add
                                        oInvoice.ImportFormat = oPayment.ImportFormat
                                        oInvoice.Cargo = oCargo
                                        If bProfileInUse Then
                                            oInvoice.VB_Profile = oProfile
                                        End If
                                        oInvoice.StatusCode = oPayment.StatusCode
                                        oInvoice.MON_InvoiceAmount = oPayment.MON_InvoiceAmount
                                        oInvoice.MON_TransferredAmount = oPayment.MON_TransferredAmount
                                        If Not EmptyString(oPayment.StatusText) Then
                                            oFreeText = oInvoice.Freetexts.Add
                                            oFreeText.Text = oPayment.StatusText
                                        End If
                                    Next oTxNode
                                Else ' oTxNodeList.Count 
                                    ' A block with no transactions still yields one payment. It
                                    ' carries the batch amount, the batch status and the
                                    ' production date as its payment date.
                                    oPayment = oBatch.Payments.Add
                                    oPayment.ImportFormat = 90
                                    oPayment.Cargo = oCargo
                                    If bProfileInUse Then
                                        oPayment.VB_Profile = oProfile
                                        oPayment.VB_FilenameOut_ID = CheckAccountNo("99999999999", "", oProfile, False)
                                    End If
                                    oPayment.VB_ProfileInUse = bProfileInUse
                                    oPayment.MON_InvoiceAmount = oBatch.MON_InvoiceAmount
                                    oPayment.StatusCode = oBatch.StatusCode
                                    oPayment.DATE_Payment = DateToString(dDATE_Production)
                                    oInvoice = oPayment.Invoices.Add
                                    oInvoice.ImportFormat = oPayment.ImportFormat
                                    oInvoice.Cargo = oCargo
                                    If bProfileInUse Then
                                        oInvoice.VB_Profile = oProfile
                                    End If
                                    oInvoice.StatusCode = oPayment.StatusCode
                                    oInvoice.MON_InvoiceAmount = oPayment.MON_InvoiceAmount
                                End If ' oTxNodeList.Count 
                                ' When transaction amounts were found, the control sum is
                                ' discarded, and AddInvoiceAmountOnBatch and
                                ' AddTransferredAmountOnBatch total the payments. Otherwise every
                                ' payment and invoice in the batch is given the batch's amounts.
                                If bMultiplePayment = True Then
                                    oBatch.MON_InvoiceAmount = 0
                                    oBatch.MON_TransferredAmount = 0
                                    oBatch.AddInvoiceAmountOnBatch()
                                    oBatch.AddTransferredAmountOnBatch()
                                Else
                                    For Each oPayment In oBatch.Payments
                                        oPayment.MON_InvoiceAmount = oBatch.MON_InvoiceAmount
                                        oPayment.MON_TransferredAmount = oBatch.MON_TransferredAmount
                                        For Each oInvoice In oPayment.Invoices
                                            oInvoice.MON_InvoiceAmount = oPayment.MON_InvoiceAmount
                                            oInvoice.MON_TransferredAmount = oPayment.MON_TransferredAmount
                                        Next
                                    Next
                                End If

                            Next oNode

                        Else ' oNodeList.Count > 0 Then
                            ' A report whose status passed the check but that has no
                            ' OrgnlPmtInfAndSts at all is treated as rejected.
                            iImportFormat = valdeNia.BabelFiles.FileType.Pain002_Rejected
                        End If ' oNodeList.Count > 0

                    Else
                        iImportFormat = valdeNia.BabelFiles.FileType.Pain002_Rejected
                    End If
                End If
            Else
                ' New check 13.09.2018 
                If IsZenmeTro(oCargo.Bank) Or oCargo.Bank = Bank.Danske_Bank_NO Then
                    ' For the ZenmeTro family and one other bank value, a group status that comes
                    ' with payment-information blocks is treated as rejected without reading the
                    ' group code. Setting bx to False skips the group-code evaluation, so the
                    ' rejected-file step analyses each block.
                    oNodeList = oXmlDoc.SelectNodes("/ISO:Document/ISO:CstmrPmtStsRpt/ISO:OrgnlPmtInfAndSts", oNameSpaceMgr)
                    If oNodeList.Count > 0 Then
                        bx = False
                        iImportFormat = valdeNia.BabelFiles.FileType.Pain002_Rejected
                        oCargo.RejectsExists = True
                    Else
                        bx = True
                    End If
                Else
                    bx = True
                End If
                If bx Then
                    ' ACTC and ACCP mean the file was accepted (01). RJCT and PART mark it
                    ' rejected on syntax (99), set RejectsExists and set the Temp flag that the
                    ' reject-file step checks. Any other code raises 11041 with that code, which
                    ' ends the import.
                    If oStatusNode.InnerText = "ACTC" Or oStatusNode.InnerText = "ACCP" Then
                        iImportFormat = valdeNia.BabelFiles.FileType.Pain002
                        sStatusCode = "01"
                    ElseIf oStatusNode.InnerText = "RJCT" Or oStatusNode.InnerText = "PART" Then
                        iImportFormat = valdeNia.BabelFiles.FileType.Pain002_Rejected
                        sStatusCode = "99"
                        oCargo.RejectsExists = True
                        oCargo.Temp = "RejectedOnSyntax"
                    Else
                        Err.Raise(11041, "ReadPain002", LRS(11041, oStatusNode.InnerText))
                    End If

                    ' The leading // makes this search the whole document, not only below the
                    ' status node, for the first status-originator BIC. If found, that BIC
                    ' replaces the sender id.
                    oStatusNode = oStatusNode.SelectSingleNode("//ISO:StsRsnInf/ISO:StsOrgtr/ISO:Id/ISO:OrgId/ISO:BIC", oNameSpaceMgr)
                    If Not oStatusNode Is Nothing Then
                        sIDENT_Sender = oStatusNode.InnerText
                    End If
                End If
            End If

            oStatusNode = Nothing

            ' Final batch building: nothing more happens when payment-information blocks were
            ' already turned into batches. A rejected file is built per block or per transaction.
            ' Any other file gets one batch from the group node.
            If bPmtInfFound Then
                ' OK, the batch-status is set
                ' Gjort vurderinger over
            ElseIf iImportFormat = valdeNia.BabelFiles.FileType.Pain002_Rejected Then
                sStatusCode = "99"
                ' 22.02.2013 - Changed next line due to problems with Pain002 from ZenmeTro.
                ' Pain002 is OK, but makes the testprogram to report RejectedOnSyntax.
                ' Should be able to analyse the file furter, to get transactionleveL
                oNodeList = oXmlDoc.SelectNodes("/ISO:Document/ISO:CstmrPmtStsRpt/ISO:OrgnlPmtInfAndSts", oNameSpaceMgr)

                ' A rejected report without payment-information blocks falls back to the original
                ' group block, so group-level reason codes and texts can still be read by the loop
                ' below.
                If oNodeList.Count = 0 Then
                    ' 11.05.2020 - Pain.002 from Valvoro, without any payments (CstmrPmtStsRpt)
                    oNodeList = oXmlDoc.SelectNodes("/ISO:Document/ISO:CstmrPmtStsRpt/ISO:OrgnlGrpInfAndSts", oNameSpaceMgr)
                End If
                    ' Nothing at either level still produces one batch with one empty payment, so
                    ' this case also yields a batch.
                    If oNodeList.Count = 0 Then
                        'No batchlevel and no paymentlevel in the Pain002-file
                        oBatch = oBatches.Add
                        oBatch.objFile = oFile
                        If bProfileInUse Then
                            oBatch.VB_Profile = oProfile
                        End If
                        oBatch.VB_ProfileInUse = bProfileInUse
                        oBatch.Cargo = oCargo
                        oBatch.ImportFormat = 91
                        oPayment = oBatch.Payments.Add
                        oPayment.ImportFormat = 91
                        oPayment.Cargo = oCargo
                        If bProfileInUse Then
                            oPayment.VB_Profile = oProfile
                            oPayment.VB_FilenameOut_ID = CheckAccountNo("99999999999", "", oProfile, False)
                        End If
                        oPayment.VB_ProfileInUse = bProfileInUse

                    Else
                        For Each oNode In oNodeList
                            ' Lag en batch for hver OrgnlPmtInfAndSts
                            oTxNodeList = oNode.SelectNodes("ISO:TxInfAndSts", oNameSpaceMgr)
                            If oTxNodeList Is Nothing Then
                                oBatch = oBatches.Add
                                oBatch.objFile = oFile
                                If bProfileInUse Then
                                    oBatch.VB_Profile = oProfile
                                End If
                                oBatch.VB_ProfileInUse = bProfileInUse
                                oBatch.Cargo = oCargo
                                oBatch.ImportFormat = 91
                                oPayment = oBatch.Payments.Add
                                oPayment.ImportFormat = 91
                                oPayment.Cargo = oCargo
                                If bProfileInUse Then
                                    oPayment.VB_Profile = oProfile
                                    oPayment.VB_FilenameOut_ID = CheckAccountNo("99999999999", "", oProfile, False)
                                End If
                                oPayment.VB_ProfileInUse = bProfileInUse
                                ' Set statuscode on payments and batch
                                If Not EmptyString(sStatusCode) Then
                                    oBatch.StatusCode = sStatusCode
                                    oPayment.StatusCode = sStatusCode
                                End If

                            ElseIf oTxNodeList.Count = 0 Then
                                ' A block without transactions gets one batch and one payment
                                ' carrying the file-level sStatusCode. A reason block under the
                                ' node can then override that status.
                                oBatch = oBatches.Add
                                oBatch.objFile = oFile
                                If bProfileInUse Then
                                    oBatch.VB_Profile = oProfile
                                End If
                                oBatch.VB_ProfileInUse = bProfileInUse
                                oBatch.Cargo = oCargo
                                oBatch.ImportFormat = 91
                                oPayment = oBatch.Payments.Add
                                oPayment.ImportFormat = 91
                                oPayment.Cargo = oCargo
                                If bProfileInUse Then
                                    oPayment.VB_Profile = oProfile
                                    oPayment.VB_FilenameOut_ID = CheckAccountNo("99999999999", "", oProfile, False)
                                End If
                                oPayment.VB_ProfileInUse = bProfileInUse
                                ' Set statuscode on payments and batch
                                If Not EmptyString(sStatusCode) Then
                                    oBatch.StatusCode = sStatusCode
                                    oPayment.StatusCode = sStatusCode
                                End If

                                oNodeDbtr = oNode.SelectSingleNode("ISO:TxInfAndSts", oNameSpaceMgr)

                                ' A StsRsnInf under the block overrides the status: NARR maps to
                                ' 99, any other reason code is stored as it is, and a missing code
                                ' gives 99. Each AddtlInf line becomes an invoice free text, and
                                ' the lines are joined into StatusText, cut to 255 characters.
                                oNodeDbtr = oNode.SelectSingleNode("ISO:StsRsnInf", oNameSpaceMgr)
                                If Not oNodeDbtr Is Nothing Then
                                    oReasonCode = oNodeDbtr.SelectSingleNode("ISO:Rsn/ISO:Cd", oNameSpaceMgr)
                                    If Not oReasonCode Is Nothing Then
                                        If oReasonCode.InnerText = "NARR" Then
                                            oBatch.StatusCode = "99"
                                            oPayment.StatusCode = "99"
                                        Else
                                            oBatch.StatusCode = oReasonCode.InnerText
                                            oPayment.StatusCode = oReasonCode.InnerText
                                        End If
                                    Else
                                        oBatch.StatusCode = "99"
                                        oPayment.StatusCode = "99"
                                    End If
                                    ' 06.04.2011 added next
                                    oInvoice = oPayment.Invoices.Add
                                    oInvoice.StatusCode = oPayment.StatusCode
                                    oInvoice.REF_Own = oPayment.REF_Own
                                    oInvoice.MON_InvoiceAmount = oPayment.MON_InvoiceAmount
                                    If bProfileInUse Then
                                        oInvoice.VB_Profile = oProfile
                                    End If
                                    oNodeList = oNodeDbtr.SelectNodes("ISO:AddtlInf", oNameSpaceMgr)
                                    sMyString = ""
                                    If Not oNodeList Is Nothing Then
                                        If oNodeList.Count > 0 Then
                                            For Each oChildNode In oNodeList
                                                oFreeText = oInvoice.Freetexts.Add
                                                oFreeText.Text = oChildNode.InnerText
                                                sMyString = sMyString & oChildNode.InnerText
                                            Next oChildNode
                                        End If
                                        If sMyString.Length > 255 Then
                                            oPayment.StatusText = sMyString.Substring(0, 255)
                                        Else
                                            oPayment.StatusText = sMyString
                                        End If
                                    End If

                                Else
                                    ' Without a reason block, a single payment in a file with
                                    ' status 99 still gets an invoice whose free text is message
                                    ' 60225, so the rejection shows some text.
                                    If sStatusCode = "99" And oBatch.Payments.Count = 1 And oPayment.Invoices.Count = 0 Then
                                        oInvoice = oPayment.Invoices.Add
                                        oInvoice.StatusCode = oPayment.StatusCode
                                        oInvoice.REF_Own = oPayment.REF_Own
                                        oInvoice.MON_InvoiceAmount = oPayment.MON_InvoiceAmount
                                        If bProfileInUse Then
                                            oInvoice.VB_Profile = oProfile
                                        End If
                                        oFreeText = oInvoice.Freetexts.Add
                                        oFreeText.Text = LRS(60225)
                                    End If
                                End If

                            Else
                                ' Each transaction gets its own batch. bx builds a reject payment
                                ' from the transaction. bSeparateEachPayment builds a fuller
                                ' payment with amounts and accounts. When neither is set, a
                                ' payment is built from the status alone.
                                For Each oTxNode In oTxNodeList
                                    oNodeDbtr = oTxNode.SelectSingleNode("ISO:TxSts", oNameSpaceMgr)
                                    oBatch = oBatches.Add
                                    oBatch.objFile = oFile
                                    If bProfileInUse Then
                                        oBatch.VB_Profile = oProfile
                                    End If
                                    oBatch.VB_ProfileInUse = bProfileInUse
                                    oBatch.Cargo = oCargo

                                    ' Both flags are reset for every transaction, so a choice made
                                    ' for one transaction never carries over to the next.
                                    bx = False
                                    bSeparateEachPayment = False
                                    ' Without a TxSts, both flags stay False, except for the
                                    ' listed bank values in a syntax-rejected file, which take the
                                    ' fuller payment path.
                                    If oNodeDbtr Is Nothing Then
                                        ' 19.08.2010 - added or pain.002 from SEB
                                        ' Changed 23.07.2015 - to exclude Miderel-pain.002-rejected (no TxSts-node)
                                        If IsZenmeTro(oCargo.Bank) Or oCargo.Bank = Bank.Danske_Bank_NO Or oCargo.Bank = Bank.Valvoro Then
                                            If iImportFormat = BabelFiles.FileType.Pain002_Rejected Then
                                                ' 12.10.2018 Need to append payment to the batch, have syntax-error
                                                bx = False
                                                bSeparateEachPayment = True
                                            Else
                                                bx = False
                                            End If
                                        Else
                                            bx = False
                                        End If

                                    Else
                                        ' A TxSts of RJCT sets bRejected and bx. For the ZenmeTro
                                        ' family and one other bank value in a syntax-rejected
                                        ' file, it switches to the fuller path instead. Any other
                                        ' TxSts leaves bx False, so that status must be one
                                        ' accepted by the last path.
                                        If oNodeDbtr.InnerText = "RJCT" Then
                                            bRejected = True
                                            bx = True  ' Denne må settes ihvertfall fra Miderel (pain.002 mangler <TxSts>)
                                            ' 15.12.2016 - added next oCargo.Bank-test
                                            If IsZenmeTro(oCargo.Bank) Or oCargo.Bank = Bank.Danske_Bank_NO Then
                                                If iImportFormat = BabelFiles.FileType.Pain002_Rejected Then
                                                    ' 12.10.2018 Need to append payment to the batch, have syntax-error
                                                    bx = False
                                                    bSeparateEachPayment = True
                                                End If
                                            End If

                                        Else
                                            bRejected = False
                                        End If

                                        ' Appended 23.07.2015
                                        If oCargo.Bank = Bank.Sparebank1 Then
                                            ' For this bank value, every transaction that has a
                                            ' TxSts takes the reject path. When no reason code is
                                            ' given, its status then follows bRejected.
                                            bx = True
                                        End If

                                    End If

                                    If bx = True Then
                                        ' 11.05.2020 - the pain-file may return several rejects
                                        oBatch.ImportFormat = 91
                                        oPayment = oBatch.Payments.Add
                                        oPayment.ImportFormat = 91
                                        oPayment.Cargo = oCargo
                                        If bProfileInUse Then
                                            oPayment.VB_Profile = oProfile
                                            oPayment.VB_FilenameOut_ID = CheckAccountNo("99999999999", "", oProfile, False)
                                        End If
                                        oPayment.VB_ProfileInUse = bProfileInUse

                                        ' The batch reference comes from the enclosing block; the
                                        ' instruction and end-to-end ids come from the
                                        ' transaction. Each one is optional.
                                        oNodeDbtr = oNode.SelectSingleNode("ISO:OrgnlPmtInfId", oNameSpaceMgr)
                                        If Not oNodeDbtr Is Nothing Then
                                            oBatch.REF_Own = oNodeDbtr.InnerText
                                        End If

                                        oNodeDbtr = oTxNode.SelectSingleNode("ISO:OrgnlInstrId", oNameSpaceMgr)
                                        If Not oNodeDbtr Is Nothing Then
                                            oPayment.REF_Own = oNodeDbtr.InnerText
                                        End If
                                        oNodeDbtr = oTxNode.SelectSingleNode("ISO:OrgnlEndToEndId", oNameSpaceMgr)
                                        If Not oNodeDbtr Is Nothing Then
                                            oPayment.REF_EndToEnd = oNodeDbtr.InnerText
                                        End If

                                        ' NARR maps to 99, and any other reason code becomes the
                                        ' status of both batch and payment. No code gives 99,
                                        ' except for one bank value, where the status follows the
                                        ' TxSts: 99 for RJCT, 01 otherwise.
                                        oNodeDbtr = oTxNode.SelectSingleNode("ISO:StsRsnInf/ISO:Rsn/ISO:Cd", oNameSpaceMgr)
                                        If Not oNodeDbtr Is Nothing Then
                                            If oNodeDbtr.InnerText = "NARR" Then
                                                oBatch.StatusCode = "99"
                                                oPayment.StatusCode = "99"
                                            Else
                                                oBatch.StatusCode = oNodeDbtr.InnerText
                                                oPayment.StatusCode = oNodeDbtr.InnerText
                                            End If

                                            ' 21.06.2016 - added next, due to problems with assigning correct statuscode in Sparebank 1
                                            If oCargo.Bank = Bank.Sparebank1 Then
                                                ' For that bank value, the element after Cd, when
                                                ' one exists, supplies the status text.
                                                If Not oNodeDbtr.NextSibling Is Nothing Then
                                                    If Not oNodeDbtr.NextSibling.InnerText Is Nothing Then
                                                        oPayment.StatusText = oNodeDbtr.NextSibling.InnerText
                                                    End If
                                                End If

                                            End If
                                        Else
                                            ' 21.06.2016 - added next, due to problems with assigning correct statuscode in Sparebank 1
                                            If oCargo.Bank = Bank.Sparebank1 Then
                                                If bRejected Then
                                                    oBatch.StatusCode = "99"
                                                    oPayment.StatusCode = "99"
                                                Else
                                                    oBatch.StatusCode = "01"
                                                    oPayment.StatusCode = "01"
                                                End If

                                            Else
                                                oBatch.StatusCode = "99"
                                                oPayment.StatusCode = "99"
                                            End If


                                        End If

                                        ' An invoice is added only when the transaction has
                                        ' AddtlInf lines, and each line becomes one free text.
                                        ' Otherwise the payment has no invoice.
                                        oNodeList = oTxNode.SelectNodes("ISO:StsRsnInf/ISO:AddtlInf", oNameSpaceMgr)
                                        If oNodeList.Count > 0 Then
                                            oInvoice = oPayment.Invoices.Add
                                            oInvoice.StatusCode = oPayment.StatusCode
                                            oInvoice.REF_Own = oPayment.REF_Own
                                            If bProfileInUse Then
                                                oInvoice.VB_Profile = oProfile
                                            End If
                                            For Each oChildNode In oNodeList
                                                oFreeText = oInvoice.Freetexts.Add
                                                oFreeText.Text = oChildNode.InnerText
                                            Next oChildNode
                                        End If

                                    ElseIf bSeparateEachPayment = True Then
                                        ' RJCT-reason must be added to the Batch/Payment-object before we make a syntaxfile
                                        ' DnBNOR seems to report transactions on RejectedOnSytaxFiles.
                                        ' If Rejected but no payments and no TxSts are specified, then must add one

                                        oBatch.ImportFormat = 91
                                        oPayment = oBatch.Payments.Add
                                        oPayment.ImportFormat = 91
                                        oPayment.Cargo = oCargo

                                        ' This path copies references, amount and currency, debit
                                        ' and credit accounts and the creditor name from
                                        ' OrgnlTxRef. The rejected payment can then be matched and
                                        ' given an output file by account.
                                        oNodeDbtr = oNode.SelectSingleNode("ISO:OrgnlPmtInfId", oNameSpaceMgr)
                                        If Not oNodeDbtr Is Nothing Then
                                            oBatch.REF_Own = oNodeDbtr.InnerText
                                        End If
                                        oNodeDbtr = oTxNode.SelectSingleNode("ISO:OrgnlEndToEndId", oNameSpaceMgr)
                                        If Not oNodeDbtr Is Nothing Then
                                            oPayment.REF_EndToEnd = oNodeDbtr.InnerText
                                        End If
                                        oNodeDbtr = oTxNode.SelectSingleNode("ISO:OrgnlInstrId", oNameSpaceMgr)
                                        If Not oNodeDbtr Is Nothing Then
                                            oPayment.REF_Own = oNodeDbtr.InnerText
                                        End If
                                        oNodeDbtr = oTxNode.SelectSingleNode("ISO:OrgnlTxRef/ISO:Amt/ISO:InstdAmt", oNameSpaceMgr)
                                        If Not oNodeDbtr Is Nothing Then
                                            sMyString = oNodeDbtr.InnerText
                                            oPayment.MON_InvoiceAmount = ConvertToAmount(sMyString, "", ".", True, False)
                                            sMyString = oTxNode.SelectSingleNode("ISO:OrgnlTxRef/ISO:Amt/ISO:InstdAmt", oNameSpaceMgr).Attributes.GetNamedItem("Ccy").Value
                                            If Not sMyString Is Nothing Then
                                                oPayment.MON_InvoiceCurrency = sMyString
                                            End If
                                        End If

                                        ' Unless the GetInnerText test finds CUST, the Othr/Id
                                        ' value goes to I_Account. If the SchmeNm/Cd beside it
                                        ' under Othr is CUST, I_Account is cleared and
                                        ' sIDENT_Receiver receives the value instead.
                                        oNodeDbtr = oTxNode.SelectSingleNode("ISO:OrgnlTxRef/ISO:DbtrAcct/ISO:Id/ISO:Othr/ISO:Id", oNameSpaceMgr)
                                        If Not oNodeDbtr Is Nothing Then
                                            sTmp = "ISO:SchmeNm/ISO:Cd"
                                            If Not GetInnerText(oNodeDbtr, sTmp, oNameSpaceMgr) = "CUST" Then
                                                oPayment.I_Account = oNodeDbtr.InnerText
                                                sMyString = oNodeDbtr.InnerText
                                            End If
                                            oNodeDbtr = oTxNode.SelectSingleNode("ISO:OrgnlTxRef/ISO:DbtrAcct/ISO:Id/ISO:Othr/ISO:SchmeNm", oNameSpaceMgr)
                                            sTmp = "ISO:Cd"
                                            If GetInnerText(oNodeDbtr, sTmp, oNameSpaceMgr) = "CUST" Then
                                                ' Invoices number in SEB Status-reports (CUST/KID)- change sides
                                                oPayment.I_Account = ""
                                                sIDENT_Receiver = sMyString
                                            End If
                                        End If

                                        oNodeDbtr = oTxNode.SelectSingleNode("ISO:OrgnlTxRef/ISO:Cdtr/ISO:Nm", oNameSpaceMgr)
                                        If Not oNodeDbtr Is Nothing Then
                                            oPayment.E_Name = oNodeDbtr.InnerText
                                        End If
                                        ' The creditor account is taken from Othr/Id, falling back
                                        ' to IBAN when Othr/Id is absent.
                                        oNodeDbtr = oTxNode.SelectSingleNode("ISO:OrgnlTxRef/ISO:CdtrAcct/ISO:Id/ISO:Othr/ISO:Id", oNameSpaceMgr)
                                        If Not oNodeDbtr Is Nothing Then
                                            oPayment.E_Account = oNodeDbtr.InnerText
                                        Else
                                            oNodeDbtr = oTxNode.SelectSingleNode("ISO:OrgnlTxRef/ISO:CdtrAcct/ISO:Id/ISO:IBAN", oNameSpaceMgr)
                                            If Not oNodeDbtr Is Nothing Then
                                                oPayment.E_Account = oNodeDbtr.InnerText
                                            End If
                                        End If


                                        ' The output file id uses the debit account when one was
                                        ' kept, and the fixed 99999999999 string otherwise.
                                        If bProfileInUse Then
                                            oPayment.VB_Profile = oProfile
                                            If EmptyString(oPayment.I_Account) Then
                                                oPayment.VB_FilenameOut_ID = CheckAccountNo("99999999999", "", oProfile, False)
                                            Else
                                                oPayment.VB_FilenameOut_ID = CheckAccountNo(oPayment.I_Account, "", oProfile, False)
                                            End If
                                        End If
                                        oPayment.VB_ProfileInUse = bProfileInUse

                                        ' Reason codes and texts at block level take precedence.
                                        ' The transaction's own are used only when the block has
                                        ' none.
                                        oNodeDbtr = oNode.SelectSingleNode("ISO:StsRsnInf/ISO:Rsn/ISO:Cd", oNameSpaceMgr)
                                        If oNodeDbtr Is Nothing Then
                                            oNodeDbtr = oTxNode.SelectSingleNode("ISO:StsRsnInf/ISO:Rsn/ISO:Cd", oNameSpaceMgr)
                                        End If
                                        If Not oNodeDbtr Is Nothing Then
                                            If oNodeDbtr.InnerText = "NARR" Then
                                                oBatch.StatusCode = "99"
                                                oPayment.StatusCode = "99"
                                            Else
                                                oBatch.StatusCode = oNodeDbtr.InnerText
                                                oPayment.StatusCode = oNodeDbtr.InnerText
                                            End If
                                        Else
                                            oBatch.StatusCode = "99"
                                            oPayment.StatusCode = "99"
                                        End If
                                        oInvoice = oPayment.Invoices.Add
                                        oInvoice.StatusCode = oPayment.StatusCode
                                        oInvoice.REF_Own = oPayment.REF_Own
                                        oInvoice.MON_InvoiceAmount = oPayment.MON_InvoiceAmount
                                        If bProfileInUse Then
                                            oInvoice.VB_Profile = oProfile
                                        End If
                                        oNodeList = oNode.SelectNodes("ISO:StsRsnInf/ISO:AddtlInf", oNameSpaceMgr)
                                        If oNodeList.Count = 0 Then
                                            oNodeList = oTxNode.SelectNodes("ISO:StsRsnInf/ISO:AddtlInf", oNameSpaceMgr)
                                        End If
                                        sMyString = ""
                                        If Not oNodeList Is Nothing Then
                                            If oNodeList.Count > 0 Then
                                                For Each oChildNode In oNodeList
                                                    oFreeText = oInvoice.Freetexts.Add
                                                    oFreeText.Text = oChildNode.InnerText
                                                    sMyString = sMyString & oChildNode.InnerText
                                                Next oChildNode
                                            End If
                                            If sMyString.Length > 255 Then
                                                oPayment.StatusText = sMyString.Substring(0, 255)
                                            Else
                                                oPayment.StatusText = sMyString
                                            End If
                                        End If

                                        ' 12.10.2019 added next
                                        oNodeDbtr = oTxNode.SelectSingleNode("ISO:OrgnlTxRef/ISO:RmtInf/ISO:Ustrd", oNameSpaceMgr)
                                        ' Unstructured remittance text is added as the last free
                                        ' text, after the reason lines.
                                        If Not oNodeDbtr Is Nothing Then
                                            oFreeText = oInvoice.Freetexts.Add
                                            oFreeText.Text = oNodeDbtr.InnerText
                                        End If

                                    Else 'bx = False and bSeparateEachPayment = False
                                        ' Without TxSts the batch takes the file's status. Only
                                        ' ACTC, ACCP and PDNG are accepted here; any other TxSts
                                        ' raises 11041 and the whole import fails through the
                                        ' Catch.
                                        If oNodeDbtr Is Nothing Then
                                            ' oNodeDbtr still holds this transaction's TxSts from
                                            ' the start of the loop. When it is missing, the batch
                                            ' simply takes the file-level sStatusCode.
                                            oBatch.StatusCode = sStatusCode
                                        ElseIf oNodeDbtr.InnerText = "ACTC" Or oNodeDbtr.InnerText = "ACCP" Then
                                            oBatch.ImportFormat = 90 ' From test of ING-Pain.002  21.04.2012
                                            oBatch.StatusCode = "01"
                                        ElseIf oNodeDbtr.InnerText = "PDNG" Then
                                            oBatch.ImportFormat = 90
                                            oBatch.StatusCode = "01"
                                        Else
                                            Err.Raise(11041, "ReadPain002", LRS(11041, oNodeDbtr.InnerText))
                                        End If
                                        ' Whichever branch ran, the batch ends with the file-level
                                        ' iImportFormat.
                                        oBatch.ImportFormat = iImportFormat
                                        ' 21.04.2012 - In ING-file, We have 3 OrgnlPmtInfAndsts in this pain-file, 
                                        ' and only the first one in reported on transactionlevel (<TxInfAndSts>).
                                        ' Lack of <TxInfAndSts>, but we must add a payment filled with BatchLevel-infos.
                                        oPayment = oBatch.Payments.Add
                                        ' One payment and one invoice per transaction, carrying
                                        ' only the batch status. No amounts or references are read
                                        ' on this path.
                                        oPayment.Cargo = oCargo
                                        oPayment.StatusCode = oBatch.StatusCode
                                        oInvoice = oPayment.Invoices.Add
                                        If bProfileInUse Then
                                            oPayment.VB_Profile = oProfile
                                            oPayment.VB_FilenameOut_ID = CheckAccountNo("99999999999", "", oProfile, False)
                                            oInvoice.VB_Profile = oProfile
                                        End If

                                    End If

                                Next oTxNode
                            End If
                        Next oNode
                    End If

            Else
                ' Fallback for an accepted group status: a single batch, payment and invoice
                ' carrying sStatusCode. Any reason code under the original group node then
                ' overrides that status, and AddtlInf lines become invoice free texts.
                oBatch = oBatches.Add
                oBatch.objFile = oFile
                oBatch.Cargo = oCargo
                oBatch.StatusCode = sStatusCode
                oBatch.ImportFormat = iImportFormat
                oPayment = oBatch.Payments.Add
                oPayment.Cargo = oCargo
                oPayment.StatusCode = oBatch.StatusCode
                If bProfileInUse Then
                    oPayment.VB_FilenameOut_ID = CheckAccountNo("99999999999", "", oProfile, False)
                End If
                oInvoice = oPayment.Invoices.Add
                oInvoice.StatusCode = oPayment.StatusCode
                If bProfileInUse Then
                    oBatch.VB_Profile = oProfile
                    oBatch.VB_ProfileInUse = True
                    oPayment.VB_Profile = oProfile
                    oPayment.VB_ProfileInUse = True
                    oInvoice.VB_Profile = oProfile
                End If
                ' oNode here is still the OrgnlGrpInfAndSts node from the header step, because
                ' this branch is reached only after a GrpSts was found under it and no block loop
                ' ran.
                oNodeDbtr = oNode.SelectSingleNode("ISO:StsRsnInf/ISO:Rsn/ISO:Cd", oNameSpaceMgr)
                If Not oNodeDbtr Is Nothing Then
                    If oNodeDbtr.InnerText = "NARR" Then
                        oBatch.StatusCode = "99"
                        oPayment.StatusCode = "99"
                    Else
                        oBatch.StatusCode = oNodeDbtr.InnerText
                        oPayment.StatusCode = oNodeDbtr.InnerText
                    End If
                End If
                oNodeList = oNode.SelectNodes("ISO:StsRsnInf/ISO:AddtlInf", oNameSpaceMgr)
                If oNodeList.Count > 0 Then
                    For Each oChildNode In oNodeList
                        oFreeText = oInvoice.Freetexts.Add
                        oFreeText.Text = oChildNode.InnerText
                    Next oChildNode
                End If
            End If

            ' oBatch is the last batch created. Encryption is judged by whether any file setup in
            ' that batch's profile has secEncrypt set.
            If Not oBatch Is Nothing Then

                '07/08/2017 NOTE: only for Pain.002 for the moment
                ' Can a batch have mixed encrypted/non-encrypted payments? Assume NO.
                bIsEncrypted = False
                If oBatch.VB_ProfileInUse Then
                    ' Only test if we use profile
                    If Not oBatch.VB_Profile Is Nothing Then
                        ' if we get here, then we have a profile-object
                        For Each oFilesetup In oBatch.VB_Profile.FileSetups
                            If oFilesetup.secEncrypt Then
                                bIsEncrypted = True
                            End If
                        Next
                    End If
                End If

                If bIsEncrypted Then

                    ' With VALROBEX in sSpecial, every *.Uncrypted file in the input folder is
                    ' deleted. The loaded document is then saved next to the input under the same
                    ' name plus .Uncrypted, and sFilenameIn points to that copy from here on.
                    If InStr(sSpecial, "VALROBEX") > 0 Then
                        sDoc = Path.GetDirectoryName(sFilenameIn)
                        sMyString = ""
                        For Each sMyString In Directory.GetFiles(sDoc, "*.Uncrypted", SearchOption.TopDirectoryOnly)
                            File.Delete(sMyString)
                        Next
                        sFilenameIn = sFilenameIn & ".Uncrypted"
                        oXmlDoc.Save(sFilenameIn)
                    End If

                End If
            End If
            ' Dette er ny rutine 11.11.2015
            If oPayment.Cargo.Special = "DNBNOR_FINANS" Then

                ' Check if we have Rejects-folder; the reject files are
                ' %REJECTDIR%\Rejectpayments.txt and %REJECTDIR%\RejectSyntax.txt

                If Not oProfile Is Nothing Then
                    ' Only the first report with an export filename is used, and its folder holds
                    ' the reject marker files.
                    oFilesetup = oProfile.FileSetups.Item(iFileSetup_ID)
                    For Each oReport In oFilesetup.Reports
                        If Not EmptyString(oReport.ExportFilename) Then
                            sMyString = oReport.ExportFilename
                            Dim fi As New System.IO.FileInfo(sMyString)
                            sText = fi.DirectoryName
                            ' 27.09.2017
                            If oCargo.Temp = "RejectedOnSyntax" Then
                                ' Which marker is written depends on oCargo.Temp, which only the
                                ' group-level RJCT/PART branch sets to RejectedOnSyntax.
                                sText = sText & "\RejectSyntax.txt"
                            Else
                                sText = sText & "\RejectPayments.txt"
                            End If
                            If oCargo.RejectsExists Then
                                ' File.Create makes an empty marker or empties an existing one,
                                ' and Dispose releases the handle at once. When there are no
                                ' rejects, both markers are deleted; File.Delete does nothing if a
                                ' file is absent.
                                System.IO.File.Create(sText).Dispose()
                            Else
                                ' 27.09.2017 delete both rejectfiles
                                System.IO.File.Delete(fi.DirectoryName & "\RejectSyntax.txt")
                                System.IO.File.Delete(fi.DirectoryName & "\RejectPayments.txt")
                            End If

                            Exit For
                        End If
                    Next
                End If
            End If

            Return bReturnValue

        Catch ex As Exception

            ' Both Catch and Finally clear the references. The Catch then wraps any failure,
            ' including the Err.Raise codes above, in a PaymentException carrying the current
            ' payment and the file name.
            If Not oXmlDoc Is Nothing Then
                oXmlDoc = Nothing
            End If
            If Not oNameSpaceMgr Is Nothing Then
                oNameSpaceMgr = Nothing
            End If
            If Not oRoot Is Nothing Then
                oRoot = Nothing
            End If
            If Not oNodeList Is Nothing Then
                oNodeList = Nothing
            End If
            If Not oTxNodeList Is Nothing Then
                oTxNodeList = Nothing
            End If
            If Not oNode Is Nothing Then
                oNode = Nothing
            End If
            If Not oStatusNode Is Nothing Then
                oStatusNode = Nothing
            End If
            If Not oTxNode Is Nothing Then
                oTxNode = Nothing
            End If
            If Not oInstdAmt Is Nothing Then
                oInstdAmt = Nothing
            End If
            If Not oChildNode Is Nothing Then
                oChildNode = Nothing
            End If

            ' oPayment is Nothing when the failure happens before any payment is built.
            ' sFilenameIn may already name the .Uncrypted copy.
            Throw New Payment.PaymentException(ex.Message, ex, oPayment, sImportLineBuffer, sFilenameIn)

        Finally

            ' Finally runs on success as well as after the Catch, clearing the same references in
            ' both cases.
            If Not oXmlDoc Is Nothing Then
                oXmlDoc = Nothing
            End If
            If Not oNameSpaceMgr Is Nothing Then
                oNameSpaceMgr = Nothing
            End If
            If Not oRoot Is Nothing Then
                oRoot = Nothing
            End If
            If Not oNodeList Is Nothing Then
                oNodeList = Nothing
            End If
            If Not oTxNodeList Is Nothing Then
                oTxNodeList = Nothing
            End If
            If Not oNode Is Nothing Then
                oNode = Nothing
            End If
            If Not oStatusNode Is Nothing Then
                oStatusNode = Nothing
            End If
            If Not oTxNode Is Nothing Then
                oTxNode = Nothing
            End If
            If Not oInstdAmt Is Nothing Then
                oInstdAmt = Nothing
            End If
            If Not oChildNode Is Nothing Then
                oChildNode = Nothing
            End If

        End Try
    End Function


End Class
