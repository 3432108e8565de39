' Parses an ISO 20022 camt.054 debit/credit notification into this BabelFile's batches.
' ReadCamt054 first strips an optional signed, Base64 or gzip envelope from the raw text. It then
' loads the XML, takes sender, receiver, bank and message number from the group header, and
' resolves account, booking date, country and currency for each Ntfctn before each selected Ntry
' gets its own Batch, which parses the entry through Batch.ReadCamt054. For three Special values
' the resulting payments are revisited to derive invoice numbers or KIDs from per-client patterns
' read through the DAL. With the MiderelSecureEnvelope format the unwrapped payload is only
' written to the outgoing file and no XML is parsed. Option Compare Text makes the plain string
' comparisons below, such as the CRDT/DBIT and code tests, case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml.Serialization
Imports System.Xml
Imports valdeNia.DAL
Imports valdeNia.BabelFiles

Partial Public Class BabelFile

    ''' <summary>
    ''' Parses the whole input and returns bContinue, which each selected entry overwrites with its
    ''' batch's own ReadCamt054 result, so the caller sees the outcome of the last entry parsed;
    ''' when no entry is selected, or the MiderelSecureEnvelope path only writes a file, True is
    ''' returned. bDebit and bCredit choose which entries become batches: with both set every entry
    ''' is taken, with one set only entries of that direction, with neither none.
    ''' </summary>
    Private Function ReadCamt054(ByVal bDebit As Boolean, ByVal bCredit As Boolean) As Boolean

        ' Holds each newly created batch and is reused as the loop variable of the post-processing
        ' pass, so at the end it refers to the last batch assigned either way, or Nothing when no
        ' batch was created or visited.
        Dim oCamt054Batch As Batch
        Dim oXml As System.Xml.XmlDocument
        Dim nsMgr As System.Xml.XmlNamespaceManager
        Dim oNode As System.Xml.XmlNode
        Dim oNodeList As System.Xml.XmlNodeList
        Dim oMsgRcptNode As System.Xml.XmlNode
        Dim oClsTrnNodes As System.Xml.XmlNodeList
        Dim oTmpNode As System.Xml.XmlNode
        Dim oDocumentNode As System.Xml.XmlNode
        Dim oNtryNode As System.Xml.XmlNode
        Dim sLine As String = ""
        Dim dAmount As Double = 0
        Dim sDate As String = ""
        Dim sMessage As String = ""
        Dim bContinue As Boolean = True
        Dim bTarget As Boolean
        Dim oCountryName As CountryName
        Dim oProfileFilesetup As FileSetup
        Dim oProfileClient As Client
        Dim oProfileAccount As Account
        Dim bSwedishAccount As Boolean = False
        Dim bValrobexInclude As Boolean = False
        ' Receives the Base64-decoded payload of an uncompressed envelope; it is decoded as UTF-8
        ' text both for the pass-through file and for XML loading.
        Dim nArray() As Byte
        Dim lExpPos As Long = 0
        Dim lEndPos As Long = 0
        ' Text between the first <Content> and the first </Content> of an envelope, either
        ' gzip-packed or Base64 depending on the <Compressed> flag.
        Dim sZipContent As String = Nothing
        ' Set only when the envelope's <Compressed> value is TRUE; sLine then holds the unpacked
        ' XML text instead of the raw file.
        Dim bContentZipped As Boolean = False
        Dim iClientID As Integer = -1
        Dim bOK As Boolean = True
        Dim bSpecifiedFilename As Boolean = False
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim o_Freetext As valdeNia.Freetext
        Dim sTextToTest As String = ""
        Dim bAns As Boolean
        ' Account of the previous payment in the post-processing pass; the client lookup runs only
        ' when this changes.
        Dim sOldSortMe As String = ""
        ' Pattern table for the current client: row 0 holds pattern descriptions, row 1 the KID
        ' flag text, and the second index runs over the records. The record index sits in the last
        ' dimension because ReDim Preserve can only grow that one.
        Dim aArray(,) As String
        Dim oDal As valdeNia.DAL = Nothing
        Dim sMySQL As String
        Dim lCounter As Integer = -1
        Dim lOrigCounter As Integer = -1
        ' ClientNo whose patterns are loaded in aArray; the database is queried again only when a
        ' payment belongs to a different client.
        Dim sOldUniqueID As String = ""
        ' Taken from the KID column of the single matching pattern: True sends the extracted
        ' number to Unique_Id, False to InvoiceNo.
        Dim bFlagValue As Boolean = False
        Dim sNewInvoiceNo As String = ""
        ' True after exactly one pattern has produced a single candidate number for the current
        ' invoice; a second such pattern clears it again.
        Dim bIsUniqueID As Boolean = False
        ' Per notification, True once the account's servicing BIC, or a matching profile account,
        ' has decided whether the account is Swedish.
        Dim bCamtValid As Boolean
        ' The cargo starts with the bank this BabelFile was opened with; the header checks below
        ' may replace it, and every batch created later is handed this cargo.
        oCargo.Bank = Me.eBank

        ' Envelope detection runs only for the bank family tested by IsMiderel or when no bank is
        ' set. The whole file is read as plain text because the envelope markers are found by
        ' string position, not by XML parsing; a file without the markers falls through and is
        ' loaded from disk as XML.
        If IsMiderel(Me.eBank) Or Me.eBank = BabelFiles.Bank.No_Bank_Specified Then

            'First check whether the file is signed or not
            'In order to handle this additional function to check signature, need to read text file rather than xml file

            'Miderel eGw
            '<NDCAPXML>
            '<Content>
            '<Timestamp>20150406114531</Timestamp>
            '<CustomerId>XXX</CustomerId>
            '<FileReference>yyy</FileReference>
            '<Compressed>false</Compressed>
            '<Content>
            'XML

            oFile = oFs.OpenTextFile(sFilenameIn, Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateUseDefault)
            sLine = ""
            sLine = oFile.ReadAll
            oFile.Close()
            oFile = Nothing
            ' Each InStr returns a 1-based position, or 0 when the marker is missing, so later
            ' markers are only tried while nothing has been found; the first marker found is the
            ' one used.
            lExpPos = InStr(sLine, "NDCAPXML", CompareMethod.Text)
            If lExpPos < 1 Then
                lExpPos = InStr(sLine, "NDCAPXMLD54O", CompareMethod.Text)
            End If
            If lExpPos < 1 Then
                lExpPos = InStr(sLine, "NDARCRAXMLO", CompareMethod.Text)
            End If
            If lExpPos < 1 Then
                lExpPos = InStr(sLine, "NDAREXXMLO", CompareMethod.Text)
            End If
            lEndPos = InStr(sLine, "<Content>", CompareMethod.Text)
            ' Both a known marker and a <Content> tag are needed before the text is treated as an
            ' envelope; bValrobexInclude then switches XML loading to the extracted payload.
            If lExpPos > 0 And lEndPos > 0 Then
                bValrobexInclude = True 'Actually a Miderel eGateway file
                'Check signature file in case the encrypted is to be read
                If Not oProfile Is Nothing Then
                    ' The signature is checked against the certificate file configured as the
                    ' bank's public key, imported with the filesetup's stored password after
                    ' BBDecrypt has been applied to it. VerifySignedXML reads the input file
                    ' itself, and a failed check aborts the import with a PaymentException naming
                    ' the file.
                    If oProfile.FileSetups(iFileSetup_ID).secEncrypt And oProfile.FileSetups(iFileSetup_ID).secSign Then
                        'only needs to check the Signature if there is both encrypt and sign flag
                        Dim sSignatureFile, sPassword2 As String
                        Dim intCounter2 As Short
                        Dim oCert2 As System.Security.Cryptography.X509Certificates.X509Certificate2
                        Dim oCertificateCollection2 As System.Security.Cryptography.X509Certificates.X509Certificate2Collection

                        'Miderel signature = Public key of Bank
                        sSignatureFile = oProfile.FileSetups(iFileSetup_ID).secFileNameBankPublicKey

                        sPassword2 = oProfile.FileSetups(iFileSetup_ID).secPassword
                        intCounter2 = 8197
                        sPassword2 = BBDecrypt(sPassword2, intCounter2, False)

                        oCertificateCollection2 = New System.Security.Cryptography.X509Certificates.X509Certificate2Collection
                        oCertificateCollection2.Import(sSignatureFile, sPassword2, System.Security.Cryptography.X509Certificates.X509KeyStorageFlags.DefaultKeySet)
                        ' Only the first certificate of the imported file is used for
                        ' verification.
                        oCert2 = oCertificateCollection2.Item(0)

                        'Verifies the digital signature of the signed XML
                        If Not VerifySignedXML(sFilenameIn, oCert2) Then
                            Throw New valdeNia.Payment.PaymentException(LRS(60226, Nothing, Nothing, Nothing) & " (Camt.054)", Nothing, Nothing, Nothing, sFilenameIn)
                        End If
                    End If
                End If
                'Remove all before <Content> and after </Content>
                'expecting only one Content, first position of <Content> and last of </Content>
                lExpPos = lEndPos + 9
                ' The slice starts right after the first <Content> (9 characters) and ends before
                ' the first </Content> found. Example: <Content> at position 100 and </Content> at
                ' 500 give a start of 109, an end of 499 and a length of 499 - 109 + 1 = 391
                ' characters.
                lEndPos = InStr(sLine, "</Content>", CompareMethod.Text) - 1
                sZipContent = Mid(sLine, lExpPos, lEndPos - lExpPos + 1)

                'Find the value between <Compressed> and </Compressed>
                lExpPos = InStr(sLine, "NDCAPXML", CompareMethod.Text)
                If lExpPos < 1 Then
                    lExpPos = InStr(sLine, "NDCAPXMLD54O", CompareMethod.Text)
                End If
                If lExpPos < 1 Then
                    lExpPos = InStr(sLine, "NDARCRAXMLO", CompareMethod.Text)
                End If
                If lExpPos < 1 Then
                    lExpPos = InStr(sLine, "NDAREXXMLO", CompareMethod.Text)
                End If
                ' The <Compressed> value is read only when a marker and a <Compressed> tag are
                ' both present; without the tag neither sLine nor nArray is replaced.
                lEndPos = InStr(sLine, "<Compressed>", CompareMethod.Text)
                If lExpPos > 0 And lEndPos > 0 Then
                    ' <Compressed> is 12 characters long, so the value starts 12 positions after
                    ' the tag; a tag at 60 and </Compressed> at 76 give positions 72 to 75, the 4
                    ' characters of true.
                    lExpPos = lEndPos + 12
                    lEndPos = InStr(sLine, "</Compressed>", CompareMethod.Text) - 1
                    ' The upper-cased value is compared, so true, True and TRUE all count as
                    ' compressed. A compressed payload is unpacked by GZ_UnZip straight into
                    ' sLine, replacing the raw file text; otherwise the payload is treated as
                    ' Base64 and its bytes are kept in nArray.
                    If Mid(sLine, lExpPos, lEndPos - lExpPos + 1).ToUpper = "TRUE" Then
                        bContentZipped = True
                        sLine = GZ_UnZip(sZipContent)
                    Else
                        nArray = System.Convert.FromBase64String(sZipContent)
                    End If
                End If
            End If
        End If


        ' For MiderelSecureEnvelope the unwrapped payload is only passed on: it is written to the
        ' output file of the filesetup linked through FileSetupOut, optionally backed up, and bOK
        ' is set False so no XML is parsed and no batches are created. This path uses nArray or
        ' sLine as left by the envelope step above.
        If Me.iImportFormat = BabelFiles.FileType.MiderelSecureEnvelope Then
            System.GC.Collect()
            Dim objFile As Scripting.TextStream
            If Not bContentZipped Then
                ' An uncompressed payload is decoded as UTF-8 here, as it is when it is parsed
                ' below.
                sLine = System.Text.Encoding.UTF8.GetString(nArray)
            End If

            Dim sOutfilename As String = ""
            Dim iOutFilesetupID As Integer = 0
            Dim i As Double

            'Find FilesetupOut
            iOutFilesetupID = oProfile.FileSetups(iFileSetup_ID).FileSetupOut

            ' Get the filename
            sOutfilename = oProfile.FileSetups(iOutFilesetupID).FileNameOut1
            ' A % in the configured name marks a name with placeholders; only such names lead to a
            ' backup copy below, after ReplaceDateTimeStamp has built the actual name.
            If InStr(sOutfilename, "%", CompareMethod.Text) > 0 Then
                bSpecifiedFilename = True
            End If

            ' Replace dates
            sOutfilename = ReplaceDateTimeStamp(sOutfilename, False)

            ' Pause 1 second, to keep unique filenames
            i = 1
            Pause(i) 'Pausing 1 second
            ' A fresh FileSystemObject is used for writing; ForWriting with create set to True
            ' makes the file if needed and overwrites an existing one, and TristateFalse writes it
            ' as ASCII text.
            oFs = Nothing
            oFs = New Scripting.FileSystemObject
            objFile = oFs.OpenTextFile(sOutfilename, Scripting.IOMode.ForWriting, True, Scripting.Tristate.TristateFalse)
            objFile.Write(sLine)
            objFile.Close()
            objFile = Nothing

            ' 13.03.2009 - New code due to new backupfunctions
            If bSpecifiedFilename Then
                ' The backup object is late bound (declared As Object), which Option Strict Off
                ' allows; its indices all start at 1 and the copy is taken from the written output
                ' file, which is kept.
                If oProfile.FileSetups(iFileSetup_ID).BackupOut Then
                    Dim oBabelFileHandling As Object
                    oBabelFileHandling = New BabelFileHandling
                    oBabelFileHandling.SourceFile = sOutfilename
                    oBabelFileHandling.DeleteOriginalFile = False
                    oBabelFileHandling.FilesetupID = 1            ' Start with the first...
                    oBabelFileHandling.InOut = "O" ' Out system
                    oBabelFileHandling.FilenameNo = 1             ' Start with 1
                    oBabelFileHandling.Client = 1                 ' Start with 1
                    oBabelFileHandling.BankAccounting = "B"
                    oBabelFileHandling.BackupPath = oProfile.BackupPath
                    oBabelFileHandling.CreateBackup()
                End If
            End If
            ' False here skips the XML parsing below; every other format reaches parsing with bOK
            ' True.
            bOK = False
        Else
            bOK = True
        End If

        If bOK Then
            oXml = New System.Xml.XmlDocument

            ' The XML comes from one of three sources: the unpacked text of a compressed envelope,
            ' the UTF-8 decoded bytes of an uncompressed one, or the input file itself when no
            ' envelope was found.
            If bValrobexInclude Then
                If bContentZipped Then
                    oXml.LoadXml(sLine)
                Else
                    oXml.LoadXml(System.Text.Encoding.UTF8.GetString(nArray))
                End If
            Else
                oXml.Load(Me.sFilenameIn)
            End If

            ' The raw text is not needed once the document is loaded, so it is released before
            ' collecting; sLine is reused afterwards as a scratch field.
            sLine = Nothing 'To release some memory
            System.GC.Collect()

            ' Every XPath below uses the ISO prefix, bound here to whatever namespace the root
            ' element declares. Without this binding, elements in a default namespace would not
            ' match the XPath steps, and binding to the root's own URI lets any camt.054 version
            ' through.
            nsMgr = New System.Xml.XmlNamespaceManager(oXml.NameTable)
            nsMgr.AddNamespace("ISO", oXml.DocumentElement.NamespaceURI)

            oDocumentNode = oXml.DocumentElement

            Dim oevent As XmlElement
            ' The root must be a Document element in the root namespace. The namespace test only
            ' runs when that element carries an explicit xmlns attribute, which must contain
            ' CAMT.054 (case-insensitive through ToUpper) after its first character, or the import
            ' stops with a localized error.
            oevent = oXml.SelectSingleNode("/ISO:Document", nsMgr)

            If oevent.HasAttribute("xmlns") Then
                Dim xmlns As String = oevent.GetAttribute("xmlns")
                If xmlns.ToUpper.IndexOf("CAMT.054") > 0 Then
                    'OK, start handling
                Else
                    Throw New System.Exception(LRS(11053, Me.sFilenameIn, "Camt.054", xmlns))
                End If
            End If
            oevent = Nothing

            'Find StatusCode
            sStatusCode = "02"

            ' MsgId must be present, because InnerText is read directly from the selected node; it
            ' becomes the EDI message number and may be extended below.
            sEDI_MessageNo = oXml.SelectSingleNode("/ISO:Document/ISO:BkToCstmrDbtCdtNtfctn/ISO:GrpHdr/ISO:MsgId", nsMgr).InnerText
            ' The Othr identifiers of the message recipient either serve to detect the bank or
            ' only fill sender and receiver IDs, depending on whether a bank is already known.
            oNodeList = oXml.SelectNodes("/ISO:Document/ISO:BkToCstmrDbtCdtNtfctn/ISO:GrpHdr/ISO:MsgRcpt/ISO:Id/ISO:OrgId/ISO:Othr", nsMgr)

            ' With no bank known, the bank is deduced in up to three steps: the BANK-coded
            ' recipient identifier, then the recipient's BICOrBEI, and last the BIC of the first
            ' notification's account servicer. Each later step runs only while the bank is still
            ' unspecified, and the CUST-coded identifier always fills the receiver ID.
            If oCargo.Bank = valdeNia.BabelFiles.Bank.No_Bank_Specified Then
                If oNodeList.Count > 0 Then
                    For Each oNode In oNodeList
                        sLine = GetInnerText(oNode, "ISO:SchmeNm/ISO:Cd", nsMgr)
                        Select Case sLine
                            Case "CUST"
                                sIDENT_Receiver = GetInnerText(oNode, "ISO:Id", nsMgr)
                            Case "BANK"
                                sIDENT_Sender = GetInnerText(oNode, "ISO:Id", nsMgr)
                                ' Only a few sender identifiers map to a bank; any other value
                                ' resets the bank to unspecified, so the BIC checks below get
                                ' their turn.
                                Select Case sIDENT_Sender
                                    Case "NORDEATEST"
                                        eBank = BabelFiles.Bank.Miderel_eGateway
                                        oCargo.Bank = eBank
                                    Case "NDEATEST", "NDEAPROD"
                                        eBank = BabelFiles.Bank.Miderel_CorporateAccess
                                        oCargo.Bank = eBank
                                    Case Else
                                        eBank = BabelFiles.Bank.No_Bank_Specified
                                        oCargo.Bank = eBank
                                End Select
                            Case Else
                                'Do nothing

                        End Select
                    Next oNode
                Else
                    'Do nothing. Try reading the SWIFT code in the next code block to decide sender
                End If

                '11.04.2018
                'Read SWIFT within ISO:BICOrBEI, to decide sender bank
                If oCargo.Bank = valdeNia.BabelFiles.Bank.No_Bank_Specified Then
                    ' Exactly one BICOrBEI value is recognized here; when a BICOrBEI is present
                    ' the servicer BIC fallback is not tried, even if the value was not
                    ' recognized.
                    oTmpNode = oXml.SelectSingleNode("/ISO:Document/ISO:BkToCstmrDbtCdtNtfctn/ISO:GrpHdr/ISO:MsgRcpt/ISO:Id/ISO:OrgId/ISO:BICOrBEI", nsMgr)
                    If Not oTmpNode Is Nothing Then
                        sLine = oTmpNode.InnerText
                        Select Case sLine
                            Case "00810506482"
                                oCargo.Bank = BabelFiles.Bank.DnBNOR_INPS
                            Case Else
                                oCargo.Bank = BabelFiles.Bank.No_Bank_Specified
                        End Select
                    Else
                        '29.06.2018 - Read SWIFT within ISO:BIC
                        oTmpNode = oXml.SelectSingleNode("/ISO:Document/ISO:BkToCstmrDbtCdtNtfctn/ISO:Ntfctn/ISO:Acct/ISO:Svcr/ISO:FinInstnId/ISO:BIC", nsMgr)
                        ' Only the servicer BIC of the first Ntfctn is consulted, because
                        ' SelectSingleNode stops at the first match.
                        If Not oTmpNode Is Nothing Then
                            sLine = oTmpNode.InnerText
                            ' An 11-character BIC with branch code XXX is cut to its 8-character
                            ' form so one case covers both spellings; ABCDEFGHXXX becomes
                            ' ABCDEFGH, while an 11-character code with any other branch code
                            ' stays as it is and falls to Case Else.
                            If Len(sLine) = 11 And Right(sLine, 3) = "XXX" Then
                                sLine = Left(sLine, 8)
                            End If

                            ' Known 8-character BICs are mapped to Bank values; an unknown BIC
                            ' leaves the bank unspecified.
                            Select Case sLine
                                Case "ESSENOKX" 'ESSENOKX SEB NO
                                    oCargo.Bank = BabelFiles.Bank.SEB_NO
                                Case "ESSEDKKK" 'ESSEDKKK SEB DK
                                    oCargo.Bank = BabelFiles.Bank.JyskeBank
                                Case "ESSEFIHX" 'ESSEFIHX SEB Fi
                                    oCargo.Bank = BabelFiles.Bank.SEB_Finland
                                Case "ESSEPLPW" 'ESSEPLPW SEB PL
                                    oCargo.Bank = BabelFiles.Bank.SEB_PL
                                Case "ESSESESS" 'ESSESESS is SEB Sverige
                                    oCargo.Bank = BabelFiles.Bank.SEB_SE
                                Case "DABANO22", "DABANOKK" 'DABANOKK - DanskeBank
                                    oCargo.Bank = BabelFiles.Bank.Danske_Bank_NO
                                Case "DNBANOKK" 'DNBANOKK
                                    oCargo.Bank = BabelFiles.Bank.ZenmeTro
                                Case "DNBASESX" 'DNBASESX
                                    oCargo.Bank = BabelFiles.Bank.DnBNOR_SE
                                Case "DNBADKKK" 'DNBADKKK
                                    oCargo.Bank = BabelFiles.Bank.Danske_Bank_dk
                                Case "DNBAGB2L"
                                    oCargo.Bank = BabelFiles.Bank.HSBC_UK
                                Case "DNBAUS33"
                                    oCargo.Bank = BabelFiles.Bank.ZENMETRO_US
                                Case "HANDNOKK", "HANDDKKK" 'Valvoro
                                    oCargo.Bank = BabelFiles.Bank.Valvoro
                                Case "DABANO22"
                                    oCargo.Bank = BabelFiles.Bank.Danske_Bank_NO
                                Case "SOGEFRPP"
                                    oCargo.Bank = BabelFiles.Bank.SocieteGenerale_France
                                Case "SHEDNO22"
                                    oCargo.Bank = BabelFiles.Bank.Sparebank1
                                Case Else
                                    oCargo.Bank = BabelFiles.Bank.No_Bank_Specified
                            End Select
                        End If
                    End If
                End If
            Else
                ' With a bank already known, the header only fills the IDs. For the banks in this
                ' condition every recipient Othr entry is read in document order: BANK gives the
                ' sender ID, CUST and any other code give the receiver ID, and a later entry
                ' overwrites an earlier one of the same kind.
                If oCargo.Bank = BabelFiles.Bank.Miderel_eGateway Or oCargo.Bank = BabelFiles.Bank.Miderel_NO Or oCargo.Bank = BabelFiles.Bank.DnBNOR_INPS Or IsZenmeTro(oCargo.Bank) Then
                    oMsgRcptNode = oXml.SelectSingleNode("/ISO:Document/ISO:BkToCstmrDbtCdtNtfctn/ISO:GrpHdr/ISO:MsgRcpt", nsMgr)
                    If Not oMsgRcptNode Is Nothing Then
                        oNodeList = oMsgRcptNode.SelectNodes("ISO:Id/ISO:OrgId/ISO:Othr", nsMgr)
                        For Each oTmpNode In oNodeList
                            oNode = oTmpNode.SelectSingleNode("ISO:SchmeNm/ISO:Cd", nsMgr)
                            Select Case oNode.InnerText
                                Case "BANK"
                                    oNode = oTmpNode.SelectSingleNode("ISO:Id", nsMgr)
                                    sIDENT_Sender = oNode.InnerText
                                Case "CUST"
                                    oNode = oTmpNode.SelectSingleNode("ISO:Id", nsMgr)
                                    sIDENT_Receiver = oNode.InnerText
                                Case Else
                                    '05.08.2010
                                    'Just a quick fix for acceptance
                                    oNode = oTmpNode.SelectSingleNode("ISO:Id", nsMgr)
                                    sIDENT_Receiver = oNode.InnerText
                            End Select
                        Next oTmpNode
                    End If
                Else
                    ' For all other banks only the first recipient Othr identifier is read and
                    ' taken as the receiver ID; the sender ID stays as it was.
                    oTmpNode = oXml.SelectSingleNode("/ISO:Document/ISO:BkToCstmrDbtCdtNtfctn/ISO:GrpHdr/ISO:MsgRcpt/ISO:Id/ISO:OrgId/ISO:Othr/ISO:Id", nsMgr)
                    If Not oTmpNode Is Nothing Then
                        sIDENT_Receiver = oTmpNode.InnerText
                    End If
                End If
            End If


            ' For banks matched by IsZenmeTro the message number gets receiver and sender IDs
            ' appended, unless it starts with MsgId_ and is longer than 6 characters. Example:
            ' MsgId ABC123, receiver R1 and sender S9 give ABC123_R1S9; a result over 35
            ' characters keeps its first 35.
            If IsZenmeTro(oCargo.Bank) Then
                bOK = True
                If sEDI_MessageNo.Length > 6 Then
                    If sEDI_MessageNo.Substring(0, 6) = "MsgId_" Then
                        bOK = False
                    End If
                End If
                If bOK Then
                    sEDI_MessageNo = sEDI_MessageNo & "_" & sIDENT_Receiver & sIDENT_Sender
                    If Not EmptyString(sEDI_MessageNo) Then
                        If sEDI_MessageNo.Length > 35 Then
                            sEDI_MessageNo = sEDI_MessageNo.Substring(0, 35)
                        End If
                    End If
                End If
            End If

            sLine = "" 'clean, to use for Amounts

            ' CreDtTm has the form YYYY-MM-DDThh:mm:ss, so year, month and day are cut from
            ' positions 1 to 4, 6 to 7 and 9 to 10 to build the production date. The raw text
            ' stays in sMessage and is passed on when an acknowledgement is created.
            sMessage = oXml.SelectSingleNode("/ISO:Document/ISO:BkToCstmrDbtCdtNtfctn/ISO:GrpHdr/ISO:CreDtTm", nsMgr).InnerText
            dDATE_Production = DateSerial(CInt(Left(sMessage, 4)), CInt(Mid(sMessage, 6, 2)), CInt(Mid(sMessage, 9, 2)))

            oTmpNode = oDocumentNode.SelectSingleNode("/ISO:Document/ISO:BkToCstmrDbtCdtNtfctn/ISO:GrpHdr/ISO:AddtlInf", nsMgr)
            If Not oTmpNode Is Nothing Then
            End If

            ' When a CONTRL reply is wanted, a pain.002 status message is produced from the
            ' creation time text in sMessage and the message type name in sDate.
            If bEDI_CreateCONTRLMessage Then
                If eBank = BabelFiles.Bank.Miderel_eGateway Then
                    sDate = "camt.054.001.02"
                Else
                    sDate = "camt.054.001.02"
                End If
                CreatePain_002_001_03(sMessage, sDate, True)
            End If


            'Read the report elements
            oNodeList = oXml.SelectNodes("/ISO:Document/ISO:BkToCstmrDbtCdtNtfctn/ISO:Ntfctn", nsMgr)
            ' Each Ntfctn is one account report: its account, booking date, country and currency
            ' are stored on the shared cargo right before the entries of that report are turned
            ' into batches.
            For Each oNode In oNodeList
                oTmpNode = oNode.SelectSingleNode("ISO:Acct/ISO:Id", nsMgr)
                ' bCamtValid starts False for each report, but bSwedishAccount keeps its previous
                ' value until a BIC, a profile match or the explicit reset below changes it.
                bCamtValid = False

                ' A report without Acct/Id takes its account from the debtor account of the first
                ' transaction's related parties, and the Swedish test uses that account's servicer
                ' BIC.
                If oTmpNode Is Nothing Then
                    'If camt.054 "Debitoppdrag" we must set pointer to this account,
                    ' and not the account of the Receiver
                    oTmpNode = oNode.SelectSingleNode("ISO:Ntry/ISO:NtryDtls/ISO:TxDtls/ISO:RltdPties/ISO:DbtrAcct", nsMgr)
                    'Get bank:
                    sLine = GetInnerText(oNode, "ISO:Ntry/ISO:NtryDtls/ISO:TxDtls/ISO:RltdPties/ISO:DbtrAcct/ISO:Svcr/ISO:FinInstnId/ISO:BIC", nsMgr)
                    If Not EmptyString(sLine) Then
                        If sLine.Length = 8 Or sLine.Length = 11 Then
                            bCamtValid = True
                            ' Characters 5 and 6 of a BIC are its country code, so the zero-based
                            ' Substring(4, 2) of ABCDSEXX gives SE and marks the account as
                            ' Swedish. A BIC of any length other than 8 or 11 is ignored and
                            ' leaves bCamtValid False.
                            If sLine.Substring(4, 2) = "SE" Then
                                bSwedishAccount = True
                            Else
                                bSwedishAccount = False
                            End If
                        End If
                    End If

                    ' The report Id is kept only to name the report in the error raised when no
                    ' account can be found.
                    sMessage = GetInnerText(oNode, "ISO:Id", nsMgr)

                    ' An IBAN is preferred; only when it is empty is the Othr identifier used, and
                    ' only such a non-IBAN account can receive a PG or BG prefix below.
                    oCargo.I_Account = GetInnerText(oTmpNode, "ISO:Id/ISO:IBAN", nsMgr)

                    If EmptyString(oCargo.I_Account) Then
                        oCargo.I_Account = GetInnerText(oTmpNode, "ISO:Id/ISO:Othr/ISO:Id", nsMgr)
                        'If empty - throw errormessage
                        If EmptyString(oCargo.I_Account) Then
                            Throw New System.Exception(LRS(11042, Me.sFilenameIn, sMessage, "CAMT.054"))
                        End If

                        'Define if Account is BBAN or Bankaccount
                        sLine = ""
                        ' The scheme code is kept in sLine because the prefix choice further down
                        ' compares it to BBAN after the profile search, which leaves sLine
                        ' untouched.
                        sLine = GetInnerText(oTmpNode, "ISO:Id/ISO:Othr/ISO:SchmeNm/ISO:Cd", nsMgr)

                        ' When the BIC did not decide, all filesetups, clients and accounts of the
                        ' profile are searched for an Account or ConvertedAccount equal to the
                        ' report's account. The first match decides: its trimmed SWIFTAddress, if
                        ' 8 or 11 characters long, is Swedish when characters 5 and 6 are SE; an
                        ' empty address means not Swedish, and any other length leaves the reset
                        ' value False. The three Exit For checks stop all loops at that first
                        ' match.
                        If Not bCamtValid Then
                            bSwedishAccount = False

                            If Me.VB_ProfileInUse Then
                                For Each oProfileFilesetup In oProfile.FileSetups
                                    For Each oProfileClient In oProfileFilesetup.Clients
                                        For Each oProfileAccount In oProfileClient.Accounts
                                            If oProfileAccount.Account = Me.oCargo.I_Account Then
                                                bCamtValid = True
                                            Else ' 22.01.2013
                                                If oProfileAccount.ConvertedAccount = Me.oCargo.I_Account Then
                                                    bCamtValid = True
                                                End If
                                            End If

                                            If bCamtValid Then
                                                If Not EmptyString(oProfileAccount.SWIFTAddress) Then
                                                    If oProfileAccount.SWIFTAddress.Trim.Length = 8 Or oProfileAccount.SWIFTAddress.Trim.Length = 11 Then
                                                        If oProfileAccount.SWIFTAddress.Trim.Substring(4, 2) = "SE" Then
                                                            bSwedishAccount = True
                                                        Else
                                                            bSwedishAccount = False
                                                        End If
                                                    End If
                                                Else
                                                    bSwedishAccount = False
                                                End If
                                                Exit For
                                            End If
                                        Next oProfileAccount
                                        If bCamtValid Then
                                            Exit For
                                        End If
                                    Next oProfileClient
                                    If bCamtValid Then
                                        Exit For
                                    End If
                                Next oProfileFilesetup
                            End If

                        End If

                        ' Swedish non-IBAN accounts get a prefix from the scheme code: BBAN gives
                        ' PG, any other code or none gives BG. Example: Othr/Id 1234567 with code
                        ' BBAN becomes PG1234567.
                        If bSwedishAccount Then 'Swedish account
                            If sLine = "BBAN" Then
                                oCargo.I_Account = "PG" & oCargo.I_Account
                            Else
                                oCargo.I_Account = "BG" & oCargo.I_Account
                            End If
                        End If
                    End If

                Else 'Other banks
                    'Get bank:
                    sLine = GetInnerText(oNode, "ISO:Acct/ISO:Svcr/ISO:FinInstnId/ISO:BIC", nsMgr)

                    If Not EmptyString(sLine) Then
                        If sLine.Length = 8 Or sLine.Length = 11 Then
                            bCamtValid = True
                            If sLine.Substring(4, 2) = "SE" Then
                                bSwedishAccount = True
                            Else
                                bSwedishAccount = False
                            End If
                        End If
                    End If

                    sMessage = GetInnerText(oNode, "ISO:Id", nsMgr)
                    ' IBAN first, Othr/Id as fallback; with neither, the import stops and names
                    ' the report Id.
                    oCargo.I_Account = GetInnerText(oTmpNode, "ISO:IBAN", nsMgr)

                    If EmptyString(oCargo.I_Account) Then
                        oCargo.I_Account = GetInnerText(oTmpNode, "ISO:Othr/ISO:Id", nsMgr)

                        'If empty - throw errormessage
                        If EmptyString(oCargo.I_Account) Then
                            Throw New System.Exception(LRS(11042, Me.sFilenameIn, sMessage, "CAMT.054"))
                        End If

                        'Define if Account is BBAN or Bankaccount
                        sLine = ""
                        sLine = GetInnerText(oTmpNode, "ISO:Othr/ISO:SchmeNm/ISO:Cd", nsMgr)
                        ' When the BIC gave no answer, the first profile account matching by
                        ' Account or ConvertedAccount decides the Swedish flag from its
                        ' SWIFTAddress, exactly as in the branch above.
                        If Not bCamtValid Then
                            bSwedishAccount = False

                            If Me.VB_ProfileInUse Then
                                For Each oProfileFilesetup In oProfile.FileSetups
                                    For Each oProfileClient In oProfileFilesetup.Clients
                                        For Each oProfileAccount In oProfileClient.Accounts
                                            If oProfileAccount.Account = Me.oCargo.I_Account Then
                                                bCamtValid = True
                                            Else ' 22.01.2013
                                                If oProfileAccount.ConvertedAccount = Me.oCargo.I_Account Then
                                                    bCamtValid = True
                                                End If
                                            End If

                                            If bCamtValid Then
                                                If Not EmptyString(oProfileAccount.SWIFTAddress) Then
                                                    If oProfileAccount.SWIFTAddress.Trim.Length = 8 Or oProfileAccount.SWIFTAddress.Trim.Length = 11 Then
                                                        If oProfileAccount.SWIFTAddress.Trim.Substring(4, 2) = "SE" Then
                                                            bSwedishAccount = True
                                                        Else
                                                            bSwedishAccount = False
                                                        End If
                                                    End If
                                                Else
                                                    bSwedishAccount = False
                                                End If
                                                Exit For
                                            End If
                                        Next oProfileAccount
                                        If bCamtValid Then
                                            Exit For
                                        End If
                                    Next oProfileClient
                                    If bCamtValid Then
                                        Exit For
                                    End If
                                Next oProfileFilesetup
                            End If

                        End If

                        ' PG for BBAN-coded accounts, BG otherwise, and only for accounts judged
                        ' Swedish.
                        If bSwedishAccount Then 'Swedish account
                            If sLine = "BBAN" Then
                                oCargo.I_Account = "PG" & oCargo.I_Account
                            Else
                                oCargo.I_Account = "BG" & oCargo.I_Account
                            End If
                        End If
                    End If
                End If

                'Get Booking date
                sLine = GetInnerText(oNode, "ISO:CreDtTm", nsMgr)
                ' The report's CreDtTm is reduced to YYYYMMDD text for the payment date; a report
                ' without it leaves the date from the previous report on the cargo.
                If Not EmptyString(sLine) Then
                    oCargo.DATE_Payment = Left(sLine, 4) & Mid(sLine, 6, 2) & Mid(sLine, 9, 2)
                End If

                ' The servicer's postal country is wrapped as XXXX + code + XX so it has the shape
                ' of a BIC with the country at positions 5 and 6; for example NO becomes XXXXNOXX.
                ' Without a postal country the servicer BIC is used, and without either the
                ' country from the previous report is kept.
                sLine = GetInnerText(oNode, "ISO:Acct/ISO:Svcr/ISO:FinInstnId/ISO:PstlAdr/ISO:Ctry", nsMgr)
                If Not EmptyString(sLine) Then
                    oCountryName = FindCountryNameFromSWIFT("XXXX" & sLine & "XX")
                Else

                    'Get bank:
                    sLine = GetInnerText(oNode, "ISO:Acct/ISO:Svcr/ISO:FinInstnId/ISO:BIC", nsMgr)
                    If Not EmptyString(sLine) Then
                        oCountryName = FindCountryNameFromSWIFT(sLine)
                    Else
                        'Do nothing
                    End If
                End If
                oCargo.CountryName = oCountryName

                ' Currency of the report's account, set on the cargo before any of its entries
                ' become batches.
                oCargo.MONCurrency = GetInnerText(oNode, "ISO:Acct/ISO:Ccy", nsMgr)

                oClsTrnNodes = oNode.SelectNodes("ISO:Ntry", nsMgr)

                For Each oNtryNode In oClsTrnNodes
                    bTarget = False

                    sLine = GetInnerText(oNtryNode, "ISO:Amt", nsMgr)
                    ' The amount text is converted once per entry and then used either as the
                    ' batch's amounts or as the cargo's invoice amount, depending on direction.
                    dAmount = ConvertToAmount(sLine, "", ".", True, True)

                    '07.01.2014
                    'In camt.xml the amount is always positive, so get the Credit or debit flag
                    'Debit flag = DBIT
                    'Credit flag = CRDT
                    sLine = GetInnerText(oNtryNode, "ISO:CdtDbtInd", nsMgr)
                    ' Only CRDT and DBIT are accepted; any other indicator, including a missing
                    ' one, stops the import with a localized error naming the report. The
                    ' indicator sets Credit on the shared cargo, which the amount handling below
                    ' reads.
                    If sLine = "CRDT" Then
                        ' Credit amount (positive)
                        Me.oCargo.Credit = True
                    ElseIf sLine = "DBIT" Then
                        ' Debit amount (negative)
                        Me.oCargo.Credit = False
                    Else
                        Throw New System.Exception(LRS(11045, Me.sFilenameIn, sMessage, Nothing))
                    End If

                    ' Filter table: both flags take every entry, bCredit alone takes CRDT entries,
                    ' bDebit alone takes DBIT entries, and with neither flag bTarget stays False.
                    ' For example bCredit True and bDebit False skips a DBIT entry.
                    If bCredit And bDebit Then
                        bTarget = True
                    Else
                        If bCredit Then
                            If sLine = "CRDT" Then
                                bTarget = True
                            End If
                        ElseIf bDebit Then
                            If sLine = "DBIT" Then
                                bTarget = True
                            End If
                        Else
                        End If

                    End If

                    ' *******  Create the Payment ****
                    If bTarget Then
                        ' One batch per selected entry, added with an empty key. Before parsing it
                        ' receives the profile when one is in use, the text stream field, the
                        ' shared cargo, the import format and the status code set above.
                        oCamt054Batch = oBatches.Add("")
                        If bProfileInUse Then
                            oCamt054Batch.VB_Profile = oProfile
                        End If
                        oCamt054Batch.VB_ProfileInUse = bProfileInUse
                        oCamt054Batch.objFile = oFile
                        oCamt054Batch.Cargo = oCargo
                        oCamt054Batch.ImportFormat = CShort(iImportFormat)
                        oCamt054Batch.StatusCode = sStatusCode

                        ' Credit entries put the amount on the batch as both invoice and
                        ' transferred amount; debit entries put it on the cargo's invoice amount
                        ' and leave the batch amounts untouched.
                        If oCargo.Credit = True Then
                            oCamt054Batch.MON_InvoiceAmount = dAmount
                            oCamt054Batch.MON_TransferredAmount = dAmount

                        Else
                            oCargo.MON_InvoiceAmount = dAmount
                        End If

                        ' The batch reads the payment details from this Ntry node; its result
                        ' overwrites bContinue on every entry, so only the last call's result is
                        ' returned.
                        bContinue = oCamt054Batch.ReadCamt054(oNtryNode, nsMgr, sFilenameIn)
                    End If
                Next 'Entry

            Next 'Ntfctn

            Dim bExpMatch As Boolean = False

            ' Post-processing runs only for these three Special values and only for the listed
            ' bank and country combinations. The CountryName tested is the one left by the last
            ' report read.
            If oCargo.Special = "WELRARIO_EQ" Or oCargo.Special = "DRANONEX_INCOMING" Or oCargo.Special = "SYVOZA_SE" Then
                If (oCargo.Bank = valdeNia.BabelFiles.Bank.Miderel_CorporateAccess Or oCargo.Bank = valdeNia.BabelFiles.Bank.SEB_SE Or oCargo.Bank = valdeNia.BabelFiles.Bank.DanskeBank_SE) And (oCargo.CountryName = valdeNia.BabelFiles.CountryName.Sweden Or oCargo.CountryName = valdeNia.BabelFiles.CountryName.Finland Or oCargo.CountryName = valdeNia.BabelFiles.CountryName.Norway) Then
                    ' Every payment of every batch is visited in order; the client lookup searches
                    ' only the clients of the current filesetup, matching an Account or a trimmed
                    ' ConvertedAccount, and sets iClientID to the matched client's Client_ID.
                    For Each oCamt054Batch In Me.Batches
                        For Each oPayment In oCamt054Batch.Payments
                            If bExpMatch Then
                                MsgBox("Kommet til rett betaling." & oPayment.E_Name)
                            End If
                            ' The client lookup runs only when the account differs from the
                            ' previous payment, so payments for one account should follow each
                            ' other. When the lookup finds no client, bAns is False and
                            ' iClientID is -1.
                            If sOldSortMe <> oPayment.I_Account Then
                                If bExpMatch Then
                                    MsgBox("Nytt kontonummer: " & oPayment.I_Account)
                                End If
                                sOldSortMe = oPayment.I_Account
                                bAns = False
                                iClientID = -1
                                'Try identifying the client
                                If Not oProfile Is Nothing Then
                                    For Each oProfileClient In oProfile.FileSetups(iFileSetup_ID).Clients
                                        For Each oProfileAccount In oProfileClient.Accounts
                                            If oProfileAccount.Account = oPayment.I_Account Or Trim(oProfileAccount.ConvertedAccount) = oPayment.I_Account Then
                                                bAns = True
                                                iClientID = oProfileClient.Client_ID
                                                Exit For
                                            End If
                                        Next
                                        If bAns Then
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If

                            ' References are rebuilt for PayCode 629 payments, or for every
                            ' payment under DRANONEX_INCOMING, and only after a client has been
                            ' matched.
                            If (oPayment.PayCode = "629" Or oCargo.Special = "DRANONEX_INCOMING") And bAns Then
                                If bExpMatch Then
                                    MsgBox("Klient er noe og betalingstypr er 629.")
                                End If
                                If oPayment.Invoices.Count > 1 Or oCargo.Special = "DRANONEX_INCOMING" Then
                                    ' oProfileClient still refers to the matched client, since the
                                    ' lookup left its loop with Exit For; for a payment on the
                                    ' same account as the previous one it is the client found
                                    ' then.
                                    If Not oProfileClient Is Nothing Then
                                        If bExpMatch Then
                                            MsgBox("Da begynner vi.")
                                        End If
                                        ' Patterns are read from the database only when the client
                                        ' number changes. The DAL connection is opened once, on
                                        ' first use, and kept for later clients; a failed
                                        ' connection stops the import with the DAL's error
                                        ' message.
                                        If sOldUniqueID <> oProfileClient.ClientNo Then
                                            sOldUniqueID = oProfileClient.ClientNo
                                            'New client
                                            If bExpMatch Then
                                                MsgBox("Ny klient.")
                                            End If
                                            'Read(new) setups to check
                                            If oDal Is Nothing Then
                                                oDal = New valdeNia.DAL
                                                oDal.TypeOfDB = DAL.DatabaseType.BBDB
                                                If Not oDal.ConnectToDB() Then
                                                    Throw New System.Exception(oDal.ErrorMessage)
                                                End If
                                            End If
                                            ' The query returns Description and KID of every
                                            ' pattern in the client's group named STRUKTURERING
                                            ' for company 1, joining groups and patterns on
                                            ' company, profile and group IDs.
                                            sMySQL = "Select P.Description, P.KID FROM PatternGroup PG, Pattern P WHERE PG.Company_ID = 1 AND PG.Company_ID = P.Company_ID "
                                            sMySQL = sMySQL & "AND PG.DBProfile_ID = P.DBProfile_ID AND PG.PatternGroup_ID = P.PatternGroup_ID "
                                            sMySQL = sMySQL & " AND P.Client_ID = " & iClientID.ToString & " AND PG.Name = 'STRUKTURERING'"
                                            lCounter = -1
                                            ' Erase leaves aArray as Nothing, so a client with no
                                            ' patterns ends with an empty table and lCounter at
                                            ' -1.
                                            Erase aArray

                                            oDal.SQL = sMySQL
                                            If oDal.Reader_Execute(-1) Then
                                                Do While oDal.Reader_ReadRecord
                                                    lCounter = lCounter + 1
                                                    ' Each record grows the second dimension by one:
                                                    ' after three records aArray is (1, 2) and lCounter
                                                    ' equals the last record index, 2.
                                                    ReDim Preserve aArray(1, lCounter)
                                                    aArray(0, lCounter) = oDal.Reader_GetString("Description", True)
                                                    aArray(1, lCounter) = oDal.Reader_GetString("KID", True)
                                                    If bExpMatch Then
                                                        MsgBox("Funnet fakturabeskrivelse: " & aArray(0, lCounter))
                                                    End If
                                                Loop
                                            End If
                                        Else
                                            ' For a payment of the same client the stored table is
                                            ' reused; lCounter is now only a flag, 0 when patterns
                                            ' exist and -1 when not, since the loops below use
                                            ' GetUpperBound.
                                            If Array_IsEmpty(aArray) Then
                                                lCounter = -1
                                                If bExpMatch Then
                                                    MsgBox("Array er empty, I_Account = " & oPayment.I_Account)
                                                End If
                                            Else
                                                lCounter = 0
                                                If bExpMatch Then
                                                    MsgBox("Array er IKKE empty, I_Account = " & oPayment.I_Account)
                                                End If
                                            End If
                                        End If
                                        If bExpMatch Then
                                            MsgBox("Da begynner vi. iCounter = " & lCounter.ToString)
                                        End If
                                        ' Payments whose client has no patterns are left
                                        ' unchanged.
                                        If lCounter > -1 Then
                                            If bExpMatch Then
                                                MsgBox("iCounter er større enn -1")
                                            End If
                                            If oPayment.Invoices.Count > 1 Or oCargo.Special = "DRANONEX_INCOMING" Then 'Split them
                                                oPayment.E_Name = oPayment.E_Name
                                                If bExpMatch Then
                                                    MsgBox("Da skal vi sette igang.")
                                                End If

                                                ' Each invoice is handled on its own; only invoices
                                                ' without a Unique_Id are changed, and the branch
                                                ' taken depends on whether InvoiceNo is blank.
                                                For Each oInvoice In oPayment.Invoices 'Split them
                                                    If oInvoice.Index < 3 Then
                                                        bExpMatch = False
                                                    Else
                                                        bExpMatch = False
                                                    End If

                                                    ' 06.03.2014
                                                    ' Invoice number given in the KID field and no KID
                                                    If sSpecial = "DRANONEX_INCOMING" Then
                                                        If Not EmptyString(oInvoice.Unique_Id) Then
                                                            If EmptyString(oInvoice.InvoiceNo) Then
                                                                oInvoice.InvoiceNo = oInvoice.Unique_Id
                                                                oInvoice.Unique_Id = ""
                                                            End If
                                                        End If
                                                    End If

                                                    If EmptyString(oInvoice.Unique_Id) Then
                                                        If bExpMatch Then
                                                            MsgBox("KID er tom.")
                                                        End If
                                                        If EmptyString(oInvoice.InvoiceNo) Then
                                                            If bExpMatch Then
                                                                MsgBox("Fakturanummer er blamk")
                                                            End If
                                                            'Find invoicenumber
                                                            sNewInvoiceNo = ""
                                                            bIsUniqueID = False
                                                            ' With no invoice number the freetexts are searched:
                                                            ' each pattern with a description is tried through
                                                            ' MATCH_ExtractInvoiceNoNEW, and counts only when it
                                                            ' yields exactly one possible invoice. The first
                                                            ' such pattern stores its number and KID flag; a
                                                            ' second one makes the result ambiguous, clears it
                                                            ' and stops the search. Example: patterns A and B
                                                            ' each finding one number give no result, while only
                                                            ' A finding one keeps A's number.
                                                            For lOrigCounter = 0 To aArray.GetUpperBound(1)
                                                                sTextToTest = ""
                                                                ' The freetexts are joined with a space before each,
                                                                ' so texts Inv and 123 give ' Inv 123'; the text is
                                                                ' rebuilt for every pattern.
                                                                For Each o_Freetext In oInvoice.Freetexts
                                                                    sTextToTest = sTextToTest & " " & o_Freetext.Text
                                                                Next 'Freetext
                                                                If Len(aArray(0, lOrigCounter)) > 0 Then
                                                                    ' Leading zeros and the pattern description are set
                                                                    ' on the payment before each extraction, so every
                                                                    ' pattern is tried with the same settings.
                                                                    oPayment.MATCH_NoOfLeadingZeros = 0
                                                                    oPayment.MATCH_InvoiceDescription = aArray(0, lOrigCounter)
                                                                    oPayment.MATCH_ExtractInvoiceNoNEW(sTextToTest, -1)
                                                                    If oPayment.MATCH_PossibleNumberOfInvoices = 1 Then
                                                                        If bIsUniqueID Then
                                                                            'We have found two, do nothing with it
                                                                            bIsUniqueID = False
                                                                            sNewInvoiceNo = ""
                                                                            Exit For
                                                                        Else
                                                                            bIsUniqueID = True
                                                                            If (aArray(1, lOrigCounter)).ToUpper = "TRUE" Then
                                                                                bFlagValue = True
                                                                            Else
                                                                                bFlagValue = False
                                                                            End If
                                                                            sNewInvoiceNo = oPayment.MATCH_InvoiceNumber
                                                                            oPayment.MATCH_Reset()
                                                                        End If
                                                                    End If
                                                                End If
                                                            Next lOrigCounter
                                                            ' A single match goes to Unique_Id when the
                                                            ' pattern's KID flag is TRUE and to InvoiceNo
                                                            ' otherwise; with no match or an ambiguous one the
                                                            ' invoice is left as it was. MATCH_Reset is called
                                                            ' in both cases before the next invoice.
                                                            If bIsUniqueID Then
                                                                If bFlagValue Then
                                                                    oInvoice.Unique_Id = sNewInvoiceNo
                                                                Else
                                                                    oInvoice.InvoiceNo = sNewInvoiceNo
                                                                End If
                                                                oPayment.MATCH_Reset()
                                                            Else
                                                                oPayment.MATCH_Reset()
                                                            End If
                                                        Else
                                                            If bExpMatch Then
                                                                MsgBox("Fakturanummer er noe.")
                                                            End If
                                                            sNewInvoiceNo = ""
                                                            bIsUniqueID = False
                                                            ' With an invoice number present, that number itself
                                                            ' is the text tested against each pattern, under the
                                                            ' same single-match rule as for freetexts.
                                                            For lOrigCounter = 0 To aArray.GetUpperBound(1)
                                                                sTextToTest = ""
                                                                sTextToTest = oInvoice.InvoiceNo
                                                                If Len(aArray(0, lOrigCounter)) > 0 Then
                                                                    oPayment.MATCH_NoOfLeadingZeros = 0
                                                                    oPayment.MATCH_InvoiceDescription = aArray(0, lOrigCounter)
                                                                    oPayment.MATCH_ExtractInvoiceNoNEW(sTextToTest, -1)
                                                                    If oPayment.MATCH_PossibleNumberOfInvoices = 1 Then
                                                                        If bIsUniqueID Then
                                                                            'We have found two, do nothing with it
                                                                            bIsUniqueID = False
                                                                            sNewInvoiceNo = ""
                                                                            Exit For
                                                                        Else
                                                                            bIsUniqueID = True
                                                                            If (aArray(1, lOrigCounter)).ToUpper = "TRUE" Then
                                                                                bFlagValue = True
                                                                            Else
                                                                                bFlagValue = False
                                                                            End If
                                                                            sNewInvoiceNo = oPayment.MATCH_InvoiceNumber
                                                                            oPayment.MATCH_Reset()
                                                                        End If
                                                                    End If
                                                                End If
                                                            Next lOrigCounter
                                                            ' With the KID flag the extracted number moves to
                                                            ' Unique_Id and InvoiceNo is cleared; without it
                                                            ' InvoiceNo is replaced by the extracted number only
                                                            ' when they differ.
                                                            If bIsUniqueID Then
                                                                If bFlagValue Then
                                                                    oInvoice.Unique_Id = sNewInvoiceNo
                                                                    oInvoice.InvoiceNo = ""
                                                                Else
                                                                    If oInvoice.InvoiceNo = sNewInvoiceNo Then
                                                                        'Do nothing
                                                                    Else
                                                                        oInvoice.InvoiceNo = sNewInvoiceNo
                                                                    End If
                                                                End If
                                                                oPayment.MATCH_Reset()
                                                            Else
                                                                oPayment.MATCH_Reset()
                                                            End If
                                                        End If
                                                    End If
                                                Next 'Invoice
                                                lCounter = lCounter ' Debugging line
                                            End If
                                        End If
                                    End If
                                Else 'Invoices.count > 1
                                    ' A 629 payment with at most one invoice, for Specials other
                                    ' than DRANONEX_INCOMING, is recoded to 601 and all of its
                                    ' invoice numbers are blanked.
                                    oPayment.PayCode = "601"
                                    For Each oInvoice In oPayment.Invoices
                                        oInvoice.InvoiceNo = ""
                                    Next
                                End If

                            End If
                            bExpMatch = False
                        Next 'oPayment
                    Next 'Batch
                End If
            End If

            'Encrypted files: store the decrypted XML as .Uncrypted
            If Not oCamt054Batch Is Nothing Then
                If Not oCamt054Batch.VB_Profile Is Nothing Then
                    If oCamt054Batch.VB_Profile.FileSetups(Me.iFileSetup_ID).secEncrypt = True Then
                        If InStr(sSpecial, "VALROBEX") > 0 Then
                            Dim sPath As String = System.IO.Path.GetDirectoryName(sFilenameIn)
                            Dim sCurrentFileName As String = ""

                            'Delete all files with .Uncrypted
                            Dim fileList As String() = Directory.GetFiles(sPath, "*.Uncrypted", SearchOption.TopDirectoryOnly)
                            For Each sCurrentFileName In fileList
                                File.Delete(sCurrentFileName)
                            Next
                            ' sFilenameIn itself is changed to the .Uncrypted name before saving,
                            ' so later uses of sFilenameIn on this object refer to the saved copy.
                            sFilenameIn = sFilenameIn & ".Uncrypted"
                            oXml.Save(Me.sFilenameIn)
                        End If
                    End If
                End If
            End If

            ' Totals are added onto the BabelFile only after every batch and every post-processing
            ' change is in place.
            Me.AddInvoiceAmountOnBabelFile()
            Me.AddTransferredAmountOnBabelFile()
        End If

        Return bContinue

    End Function

End Class
