' Reads a camt.053 bank statement into this BabelFile, creating one Batch per booked entry whose
' credit/debit side the caller asked for. The input is either a plain XML file or an envelope
' whose Content element holds the XML, compressed or base64-encoded, optionally after a signature
' check. For the secure-envelope import format the extracted XML is only written to an output
' file, and parsing stops there. Otherwise each statement's account, country, currency and
' balances are stored in oCargo and copied into the entry batches, and a balance control can
' reject the file. An optional pass then fills invoice references from client patterns held in the
' database. Option Compare Text makes every string =, <> and Select Case test case-insensitive, so
' "dbit" counts as "DBIT".
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.IO

Partial Public Class BabelFile

#Region "Camt053"
    ''' <summary>
    ''' bDebit and bCredit choose which entries (CdtDbtInd DBIT or CRDT) become batches. The result
    ''' is the value returned by the last Batch.ReadCamt053 call. It stays True when no entry was
    ''' accepted. Every failure is rethrown from the Catch block with a function label added in
    ''' front, unless the message starts with the pass-through marker.
    ''' </summary>
    Private Function ReadCamt053(ByVal bDebit As Boolean, ByVal bCredit As Boolean) As Boolean

        Dim oXMLDocument As System.Xml.XmlDocument
        Dim nsmgr As System.Xml.XmlNamespaceManager
        Dim oCamt053Node As System.Xml.XmlNode

        Dim nodelistStatements As System.Xml.XmlNodeList
        Dim oStmtNode As System.Xml.XmlNode
        Dim nodelistStmtBal As System.Xml.XmlNodeList
        Dim oStmtBalNode As System.Xml.XmlNode
        Dim nodelistStmtEntry As System.Xml.XmlNodeList
        Dim oStmtEntryNode As System.Xml.XmlNode
        Dim oAcctNode As System.Xml.XmlNode

        Dim oElement As XmlElement
        Dim sTmp As String
        ' Starts as True so that a statement with no selected entries still reports success.
        Dim bEntryAdded As Boolean = True
        Dim sTmpAccount As String = "" 'Unique identifier of account as in ISO20072 sample file
        Dim sStmtCounter As String = ""
        ' Opening and closing balances are signed: a DBIT indicator turns the parsed amount
        ' negative. They are reset for each statement.
        Dim nOpeningBalance As Double = 0 'OPBD - Opening Available Balance
        Dim nClosingBalance As Double = 0 'CLBD or LastLCAVBalance
        ' Signed net entry total from TxsSummry/TtlNtries. It is later replaced by a derived value
        ' when the summary is missing.
        Dim nStatementCheckCreditSum As Double = 0
        Dim nStatementCheckDebitSum As Double
        Dim bStatementContainsOPBDAmount, bStatementContainsClosingAmount As Boolean
        Dim nStatementCalculatedOpeningBalance As Double = 0
        Dim bReduceBatch As Boolean
        Dim oBatch As valdeNia.Batch

        'New 03.12.2010 (Miderel)
        Dim bXMLMessage As Boolean = False
        Dim bXMLIsCompressed As Boolean = False
        Dim baXMLContent() As Byte
        Dim sXMLContent As String = vbNullString
        Dim nPos1 As Long = 0
        Dim nPos2 As Long = 0
        Dim sCertificateFilename As String
        Dim sPublicKey As String
        Dim oX509Certificate As System.Security.Cryptography.X509Certificates.X509Certificate2
        Dim oX509Certificates As System.Security.Cryptography.X509Certificates.X509Certificate2Collection
        ' Format argument passed to BBDecrypt when the stored certificate password is read.
        Dim iFormat As Short
        Dim bContinue As Boolean = True

        Try

            ' The cargo starts with the configured bank. The bank can change further down when the
            ' file itself identifies it, and that only happens while no bank is specified.
            oCargo.Bank = eBank

            ' The envelope check runs only for the bank group tested by IsMiderel or when no bank
            ' is set. Any other bank goes straight to loading sFilenameIn as XML.
            If IsMiderel(eBank) Or eBank = valdeNia.BabelFiles.Bank.No_Bank_Specified Then
                'aka "XML in a Dirty GZ file" or "Secure Envelope"
                'This part is Miderel-spesific
                'Extract xml content from the Secure Envelope and save the xml code into sXMLContent
                oFile = oFs.OpenTextFile(sFilenameIn, Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateUseDefault)
                sTmp = ""
                ' The whole file is read into memory as text so that the envelope tags can be
                ' located with InStr.
                sTmp = oFile.ReadAll
                oFile.Close()
                oFile = Nothing

                ' A file is treated as an envelope only when both the marker text and a
                ' "<Content>" tag occur. InStr returns 1-based positions, or 0 when the text is
                ' absent.
                nPos1 = InStr(sTmp, "NDARSTXMLO", CompareMethod.Text)
                nPos2 = InStr(sTmp, "<Content>", CompareMethod.Text)

                If nPos1 > 0 And nPos2 > 0 Then
                    bXMLMessage = True
                    'Have a XML encrypted message
                    If Not oProfile Is Nothing Then
                        ' Signature verification is done only when the file setup has both
                        ' encryption and signing enabled. The certificate file is imported with
                        ' the password stored in the setup, and the first certificate in the
                        ' imported collection is used. A failed verification throws before any
                        ' content is extracted.
                        If oProfile.FileSetups.Item(iFileSetup_ID).secEncrypt And oProfile.FileSetups.Item(iFileSetup_ID).secSign Then
                            'Have to check certificate
                            sCertificateFilename = oProfile.FileSetups.Item(iFileSetup_ID).secFileNameBankPublicKey
                            sPublicKey = oProfile.FileSetups.Item(iFileSetup_ID).secPassword
                            iFormat = 8197
                            sPublicKey = BBDecrypt(sPublicKey, iFormat, False)

                            oX509Certificates = New System.Security.Cryptography.X509Certificates.X509Certificate2Collection
                            oX509Certificates.Import(sCertificateFilename, sPublicKey, System.Security.Cryptography.X509Certificates.X509KeyStorageFlags.DefaultKeySet)
                            oX509Certificate = oX509Certificates.Item(0)

                            If Not VerifySignedXML(sFilenameIn, oX509Certificate) Then
                                Throw New valdeNia.Payment.PaymentException(LRS(60226, Nothing, Nothing, Nothing) & " (Camt.054)", Nothing, Nothing, vbNullString, sFilenameIn)
                            End If
                        End If
                    End If

                    ' "<Content>" is 9 characters long, so the content starts right after it and
                    ' ends one character before "</Content>". Example: with "<Content>" at
                    ' position 100 and "</Content>" at 500, the content starts at 109, ends at 499
                    ' and is 391 characters long.
                    nPos1 = nPos2 + 9
                    nPos2 = InStr(sTmp, "</Content>", CompareMethod.Text) - 1
                    sXMLContent = Mid(sTmp, nPos1, nPos2 - nPos1 + 1)

                    'Check of compressed or not
                    nPos1 = InStr(sTmp, "NDARSTXMLO", CompareMethod.Text)
                    ' The "<Compressed>" tag decides how the content is decoded. When the tag is
                    ' absent, neither decoding step runs and baXMLContent stays unassigned.
                    nPos2 = InStr(sTmp, "<Compressed>", CompareMethod.Text)

                    If nPos1 > 0 And nPos2 > 0 Then
                        'Found, Compressed = true|false
                        'Find the position of the starttag
                        nPos1 = nPos2 + 12
                        nPos2 = InStr(sTmp, "</Compressed>", CompareMethod.Text) - 1

                        ' "<Compressed>" is 12 characters, so the flag text lies between it and
                        ' "</Compressed>". Only the value "TRUE" in any case counts as compressed.
                        ' Any other value makes the content be decoded from base64 into
                        ' baXMLContent.
                        If Mid(sTmp, nPos1, nPos2 - nPos1 + 1).ToUpper = "TRUE" Then
                            'It is a compressed XML file
                            bXMLIsCompressed = True
                            ' The unzipped XML text replaces the envelope text in sTmp, which is
                            ' the string that is loaded or written out later.
                            sTmp = GZ_UnZip(sXMLContent)
                        Else
                            'It is an uncompressed XML file
                            'The sXMLContent is in base64-format and must be decoded
                            baXMLContent = Convert.FromBase64String(sXMLContent)
                        End If
                    End If
                End If
            End If

            'Special fix if we find out that the XML part within the file is unencrypted and/or signed
            If iImportFormat = valdeNia.BabelFiles.FileType.MiderelSecureEnvelope Then
                ' For the secure-envelope import format the XML is not parsed. It is written as
                ' text to FileNameOut1 of the outgoing file setup linked to the current setup, and
                ' bContinue is set to False so that the whole statement section is skipped. The
                ' special-cargo pass after it still runs.
                GC.Collect()
                If bXMLIsCompressed = False Then
                    ' Encoding.ASCII turns every byte above 127 into '?', so the content is
                    ' expected to be plain ASCII. The document loaded below is read as UTF-8.
                    sTmp = System.Text.Encoding.ASCII.GetString(baXMLContent)
                End If
                'Special extraction of signed XML
                Dim sFilename As String = ""
                Dim iOutFileSetup_ID As Integer = 0

                ' The outgoing setup is found by following FileSetupOut from the current setup,
                ' which requires oProfile to be set on this path.
                iOutFileSetup_ID = oProfile.FileSetups.Item(iFileSetup_ID).FileSetupOut
                sFilename = oProfile.FileSetups.Item(iOutFileSetup_ID).FileNameOut1
                oFs = Nothing
                oFs = New Scripting.FileSystemObject

                Dim oTmpTextStream As Scripting.TextStream
                ' The file is opened for writing and created if it does not exist (third argument
                ' True). TristateFalse writes it as ASCII text.
                oTmpTextStream = oFs.OpenTextFile(sFilename, Scripting.IOMode.ForWriting, True, Scripting.Tristate.TristateFalse)
                oTmpTextStream.Write(sTmp)
                oTmpTextStream.Close()
                oTmpTextStream = Nothing
                bContinue = False ' We have no more work to do here, because the full file is to be included

            Else
                bContinue = True
            End If

            If bContinue Then

                ' Setting XmlResolver to Nothing stops the document from fetching external DTDs or
                ' entities while loading.
                oXMLDocument = New System.Xml.XmlDocument
                oXMLDocument.XmlResolver = Nothing
                ' Changed 03.12.2010
                If bXMLMessage Then
                    ' The source of the XML depends on how it was found: unzipped envelope text,
                    ' base64-decoded bytes read as UTF-8, or the original file read directly from
                    ' disk.
                    If bXMLIsCompressed Then
                        oXMLDocument.LoadXml(sTmp)
                    Else
                        oXMLDocument.LoadXml(System.Text.Encoding.UTF8.GetString(baXMLContent))
                    End If
                Else
                    oXMLDocument.Load(sFilenameIn)
                End If

                sTmp = Nothing
                ' Changed 01 20 2011
                System.GC.Collect() 'force garbage collection

                ' The prefix "ISO" is bound to whatever namespace the root element uses. Because
                ' of this, every XPath below works for any camt.053 schema version without
                ' changing the paths.
                nsmgr = New System.Xml.XmlNamespaceManager(oXMLDocument.NameTable)
                nsmgr.AddNamespace("ISO", oXMLDocument.DocumentElement.NamespaceURI)

                oCamt053Node = oXMLDocument.DocumentElement

                'Find the namespace (xmlsn= ....) to check if we have a camt.053.001.02, camt.053.001.04 or other
                oElement = oXMLDocument.SelectSingleNode("/ISO:Document", nsmgr)
                ' When the root carries an xmlns attribute, it must contain "CAMT.053" after its
                ' first character; otherwise the file is rejected. A root without xmlns skips this
                ' check.
                If oElement.HasAttribute("xmlns") Then
                    sTmp = oElement.GetAttribute("xmlns")
                    If sTmp.ToUpper.IndexOf("CAMT.053") > 0 Then
                        'ok
                    Else
                        Throw New System.Exception(LRS(11053, sFilenameIn, "Camt.053", sTmp))
                    End If
                End If
                oElement = Nothing

                'Used ahead
                sStatusCode = "02"

                ' GrpHdr/MsgId is required. A missing node makes InnerText fail, and that error is
                ' rewrapped by the Catch block.
                sEDI_MessageNo = oXMLDocument.SelectSingleNode("/ISO:Document/ISO:BkToCstmrStmt/ISO:GrpHdr/ISO:MsgId", nsmgr).InnerText

                'IDENT Receiver
                If Me.oCargo.Bank = valdeNia.BabelFiles.Bank.Miderel_eGateway Then
                    ' For the eGateway bank the receiver id is mandatory. For other banks it is
                    ' optional, and a fallback path is tried when it is missing.
                    sIDENT_Receiver = oXMLDocument.SelectSingleNode("/ISO:Document/ISO:BkToCstmrStmt/ISO:GrpHdr/ISO:MsgRcpt/ISO:Id/ISO:OrgId/ISO:Othr/ISO:Id", nsmgr).InnerText
                Else
                    oAcctNode = oXMLDocument.SelectSingleNode("/ISO:Document/ISO:BkToCstmrStmt/ISO:GrpHdr/ISO:MsgRcpt/ISO:Id/ISO:OrgId/ISO:Othr/ISO:Id", nsmgr)
                    If Not oAcctNode Is Nothing Then
                        sIDENT_Receiver = oAcctNode.InnerText

                        ' When no bank was configured, an issuer value of "SCB" on the receiver id
                        ' switches both eBank and the cargo bank to the matching enum value.
                        If oCargo.Bank = BabelFiles.Bank.No_Bank_Specified Then
                            ' Check if Standard Chartered file
                            oAcctNode = oXMLDocument.SelectSingleNode("/ISO:Document/ISO:BkToCstmrStmt/ISO:GrpHdr/ISO:MsgRcpt/ISO:Id/ISO:OrgId/ISO:Othr/ISO:Issr", nsmgr)
                            If Not oAcctNode Is Nothing Then
                                If oAcctNode.InnerText = "SCB" Then
                                    eBank = BabelFiles.Bank.Standard_Chartered
                                    oCargo.Bank = BabelFiles.Bank.Standard_Chartered
                                End If
                            End If
                        End If
                    Else
                        'Special sort code check
                        oAcctNode = oXMLDocument.SelectSingleNode("/ISO:Document/ISO:pain.002.001.02/ISO:GrpHdr/ISO:MsgRcpt/ISO:Id/ISO:OrgId/ISO:Othr/ISO:Id", nsmgr)
                        If Not oAcctNode Is Nothing Then
                            sIDENT_Receiver = oAcctNode.InnerText
                        End If
                    End If
                End If

                'DATE_Production
                sTmp = ""
                ' CreDtTm is required. Characters 1–4 are taken as the year, 6–7 as the month and
                ' 9–10 as the day, so the separators and any time part are ignored.
                sTmp = oXMLDocument.SelectSingleNode("/ISO:Document/ISO:BkToCstmrStmt/ISO:GrpHdr/ISO:CreDtTm", nsmgr).InnerText
                dDATE_Production = DateSerial(CInt(Left(sTmp, 4)), CInt(Mid(sTmp, 6, 2)), CInt(Mid(sTmp, 9, 2)))

                'Find all entries for a specific account (within the same statement)
                nodelistStatements = oXMLDocument.SelectNodes("/ISO:Document/ISO:BkToCstmrStmt/ISO:Stmt", nsmgr)

                ' Each Stmt element is processed on its own. Balances, control sums and the flags
                ' are reset so that values from one statement never carry into the next.
                For Each oStmtNode In nodelistStatements
                    bStatementContainsOPBDAmount = False
                    bStatementContainsClosingAmount = False
                    nOpeningBalance = 0
                    nClosingBalance = 0
                    nStatementCheckCreditSum = 0
                    nStatementCalculatedOpeningBalance = 0

                    'Changed 23.11.2010 XXXX
                    'Changed 30.12.2010 XXXXX
                    sStmtCounter = GetInnerText(oStmtNode, "ISO:ElctrncSeqNb", nsmgr)
                    ' A statement without Acct/Id is rejected.
                    oAcctNode = oStmtNode.SelectSingleNode("ISO:Acct/ISO:Id", nsmgr)
                    If oAcctNode Is Nothing Then
                        Throw New System.Exception(LRS(11042, sFilenameIn, " ", "CAMT.053"))
                    End If
                    ' sTmpAccount is only used in the error text thrown below.
                    sTmpAccount = GetInnerText(oStmtNode, "ISO:IBAN", nsmgr)

                    ' The account number comes from Acct/Id/IBAN. If that is empty, Othr/Id is
                    ' used instead. A statement with neither is rejected.
                    Me.oCargo.I_Account = GetInnerText(oAcctNode, "ISO:IBAN", nsmgr)
                    If EmptyString(Me.oCargo.I_Account) Then
                        'Test on account as 'Unique identifier of account as in ISO20072 sample file'
                        Me.oCargo.I_Account = GetInnerText(oAcctNode, "ISO:Othr/ISO:Id", nsmgr)
                        If EmptyString(Me.oCargo.I_Account) Then
                            Throw New System.Exception(LRS(11042, sFilenameIn, sTmpAccount, "CAMT.053"))
                        End If
                    End If

                    'Justerte 16.03.2011

                    sTmp = GetInnerText(oStmtNode, "ISO:Acct/ISO:Svcr/ISO:FinInstnId/ISO:PstlAdr/ISO:Ctry", nsmgr)
                    ' The country defaults to Unknown. A two-letter servicer country is padded
                    ' into the eight-character BIC layout, where a BIC carries its country in
                    ' characters 5 and 6. Only when no country is given is the servicer's own BIC
                    ' used.
                    Dim eCountryName As BabelFiles.CountryName = BabelFiles.CountryName.Unknown
                    If Not EmptyString(sTmp) Then

                        eCountryName = FindCountryNameFromSWIFT("XXXX" & sTmp & "XX")

                    Else
                        'No address line available
                        sTmp = GetInnerText(oStmtNode, "ISO:Acct/ISO:Svcr/ISO:FinInstnId/ISO:BIC", nsmgr)
                        If Not EmptyString(sTmp) Then
                            eCountryName = FindCountryNameFromSWIFT(sTmp)
                        End If
                    End If

                    Me.oCargo.CountryName = eCountryName

                    ' The BIC-based bank detection only runs while no bank is set. Once one
                    ' statement sets eBank, later statements skip it.
                    If Me.eBank = BabelFiles.Bank.No_Bank_Specified Then
                        'Support for special files 
                        oAcctNode = oStmtNode.SelectSingleNode("ISO:Acct/ISO:Svcr/ISO:FinInstnId/ISO:BIC", nsmgr)
                        If Not oAcctNode Is Nothing Then
                            sTmp = oAcctNode.InnerText
                            ' Only the BIC "DABANO22" selects a bank. Any other BIC leaves the
                            ' bank unspecified.
                            Select Case sTmp
                                Case "DABANO22"
                                    'Danske bank Norway spesific
                                    eBank = BabelFiles.Bank.Danske_Bank_NO

                                Case Else
                                    eBank = BabelFiles.Bank.No_Bank_Specified

                            End Select
                            oCargo.Bank = eBank
                        End If
                    End If

                    Me.oCargo.MONCurrency = GetInnerText(oStmtNode, "ISO:Acct/ISO:Ccy", nsmgr)

                    'Find Opening and Closing balance

                    nodelistStmtBal = oStmtNode.SelectNodes("ISO:Bal", nsmgr)
                    bStatementContainsOPBDAmount = False
                    ' OPBD always wins over OPAV and PRCD, whatever their order: an earlier OPAV
                    ' or PRCD is overwritten, and a later one is skipped. Without OPBD, the last
                    ' OPAV or PRCD in document order is used. CLBD wins over CLAV in the same way.
                    ' Example: Amt 150.00 with CdtDbtInd DBIT gives -150.
                    For Each oStmtBalNode In nodelistStmtBal

                        sTmp = GetInnerText(oStmtBalNode, "ISO:Tp/ISO:CdOrPrtry/ISO:Cd", nsmgr)
                        Select Case sTmp
                            Case "OPBD" 'Opening Booked Balance
                                sTmp = GetInnerText(oStmtBalNode, "ISO:Amt", nsmgr)
                                ' Every amount in this method is parsed by ConvertToAmount with
                                ' the same separator arguments.
                                nOpeningBalance = ConvertToAmount(sTmp, "", ".", True, False)
                                sTmp = GetInnerText(oStmtBalNode, "ISO:CdtDbtInd", nsmgr)
                                bStatementContainsOPBDAmount = True
                                If sTmp = "DBIT" Then
                                    nOpeningBalance = nOpeningBalance * -1
                                End If
                            Case "OPAV" 'Opening Available Balance
                                If bStatementContainsOPBDAmount = False Then
                                    sTmp = GetInnerText(oStmtBalNode, "ISO:Amt", nsmgr)
                                    nOpeningBalance = ConvertToAmount(sTmp, "", ".", True, False)
                                    sTmp = GetInnerText(oStmtBalNode, "ISO:CdtDbtInd", nsmgr)
                                    If sTmp = "DBIT" Then
                                        'Set the nOpeningBalance negative
                                        nOpeningBalance = nOpeningBalance * -1
                                    End If
                                End If
                            Case "PRCD" 'Previously Closing Booked Available Balance
                                If bStatementContainsOPBDAmount = False Then
                                    sTmp = GetInnerText(oStmtBalNode, "ISO:Amt", nsmgr)
                                    nOpeningBalance = ConvertToAmount(sTmp, "", ".", True, False)
                                    sTmp = GetInnerText(oStmtBalNode, "ISO:CdtDbtInd", nsmgr)
                                    If sTmp = "DBIT" Then
                                        'Set the nOpeningBalance negative
                                        nOpeningBalance = nOpeningBalance * -1
                                    End If
                                End If
                            Case "CLBD" 'Closing Booked Balance
                                sTmp = GetInnerText(oStmtBalNode, "ISO:Amt", nsmgr)
                                nClosingBalance = ConvertToAmount(sTmp, "", ".", True, False)
                                sTmp = GetInnerText(oStmtBalNode, "ISO:CdtDbtInd", nsmgr)
                                bStatementContainsClosingAmount = True
                                If sTmp = "DBIT" Then
                                    'Set the nClosingBalance negative
                                    nClosingBalance = nClosingBalance * -1
                                End If
                            Case "CLAV" 'Closing Available Balance
                                If bStatementContainsClosingAmount = False Then
                                    sTmp = GetInnerText(oStmtBalNode, "ISO:Amt", nsmgr)
                                    nClosingBalance = ConvertToAmount(sTmp, "", ".", True, False)
                                    sTmp = GetInnerText(oStmtBalNode, "ISO:CdtDbtInd", nsmgr)
                                    If sTmp = "DBIT" Then
                                        'Set the nClosingBalance negative
                                        nClosingBalance = nClosingBalance * -1
                                    End If
                                End If

                        End Select

                    Next oStmtBalNode

                    'Find the amounts in the TxsSummry to check that all Entries are imported
                    sTmp = GetInnerText(oStmtNode, "ISO:TxsSummry/ISO:TtlNtries/ISO:TtlNetNtryAmt", nsmgr)
                    ' When TtlNetNtryAmt is absent, the control sum stays 0, and the balance check
                    ' below then derives it from the balances.
                    If Not EmptyString(sTmp) Then
                        nStatementCheckCreditSum = ConvertToAmount(sTmp, "", ".", True, False)
                        sTmp = GetInnerText(oStmtNode, "ISO:TxsSummry/ISO:TtlNtries/ISO:CdtDbtInd", nsmgr)
                        If sTmp = "DBIT" Then
                            'Set the sum negative
                            nStatementCheckCreditSum = nStatementCheckCreditSum * -1
                        End If
                    End If

                    'Find all entries for a specific account (within the same statement)
                    nodelistStmtEntry = oStmtNode.SelectNodes("ISO:Ntry", nsmgr)
                    ' An entry becomes a batch only when its CdtDbtInd is DBIT with bDebit set, or
                    ' CRDT with bCredit set. An entry with any other indicator is ignored.
                    For Each oStmtEntryNode In nodelistStmtEntry

                        bReduceBatch = False
                        sTmp = GetInnerText(oStmtEntryNode, "ISO:CdtDbtInd", nsmgr)
                        If sTmp = "DBIT" Then
                            If bDebit = True Then
                                bReduceBatch = True
                            Else
                                bReduceBatch = False
                            End If
                        ElseIf sTmp = "CRDT" Then
                            If bCredit = True Then
                                bReduceBatch = True
                            Else
                                bReduceBatch = False
                            End If
                        End If
                        If bReduceBatch = True Then
                            ' Each accepted entry gets its own Batch. The batch shares this file's
                            ' profile, text stream and cargo, and copies the statement's opening
                            ' and closing balances.
                            oBatch = oBatches.Add("")
                            If bProfileInUse Then
                                oBatch.VB_Profile = oProfile
                            End If
                            oBatch.VB_ProfileInUse = bProfileInUse
                            oBatch.objFile = oFile
                            oBatch.Cargo = oCargo
                            oBatch.ImportFormat = iImportFormat
                            oBatch.StatusCode = sStatusCode
                            oBatch.MON_BalanceIN = nOpeningBalance
                            oBatch.MON_BalanceOUT = nClosingBalance

                            ' The batch parses the entry node itself, using the same namespace
                            ' manager, so the ISO prefix must stay registered.
                            bEntryAdded = oBatch.ReadCamt053(oStmtEntryNode, nsmgr, sFilenameIn)

                        End If
                    Next oStmtEntryNode

                    'CHECK AMOUNTS from FileTotals vs batch

                    'Test amounts and print errormessages
                    'Testing depends on level of reporting!!
                    'No control is specified for level: NONE
                    'At the level Transactions
                    '  - Control OK if Sum of stmt entries = TxsSummry/TtlNtries/TtlNetNtryAmt
                    '  - Error if we got transactions with open or close amounts different
                    'At level Account
                    '  - Control OK if Opening + sum of stmt entries = closing amount
                    '  - Error if opening or closing amount < > 0, and the sum of entries is different (or no transactions got)
                    'At level File
                    '  - no control
                    If nOpeningBalance = 0 And nClosingBalance = 0 Then
                        'Either TotalLevel = None or it is a Closing rec without money
                        If nStatementCheckCreditSum <> 0 Then
                            'We are missing Credit or Debet
                            '6. feb 2019 endret
                            nStatementCheckCreditSum = nStatementCheckCreditSum
                        Else
                            ' When both balances are 0 there is nothing to compare against, so the
                            ' summary total is kept as it is and no check runs.
                            nStatementCheckCreditSum = 0
                        End If
                    Else
                        ' With balances present but no summary total, all entries are assumed to
                        ' be in the file, and the total is derived as closing minus opening.
                        ' Example: opening 1000 and closing 1250 give 250.
                        If IsEqualAmount(nStatementCheckCreditSum, 0) Then
                            'Missing totalentries - assume all entries are added
                            nStatementCheckCreditSum = (nOpeningBalance - nClosingBalance) * -1
                        Else
                            ' The check first requires closing = opening + total (opening 1000,
                            ' total 250, closing 1250 passes). If that fails, opening + closing =
                            ' -total is also accepted (opening 100, closing -350, total 250). If
                            ' both fail, the file is rejected with both amounts in the message.
                            If Not IsEqualAmount(nOpeningBalance - nClosingBalance, nStatementCheckCreditSum * -1) Then
                                If Not IsEqualAmount(nOpeningBalance + nClosingBalance, nStatementCheckCreditSum * -1) Then
                                    'Error in TotalLevel - neither crossinfooter or simple infooter add
                                    Throw New System.Exception("ReadCamt053" & vbCrLf & LRS(11051, ConvertFromAmountToString(nStatementCheckCreditSum, ".", ","), ConvertFromAmountToString(nOpeningBalance - nClosingBalance, ".", ","), Nothing) & LRS(15030, Nothing, Nothing, Nothing) & sFilenameIn)
                                End If
                            End If
                        End If
                    End If

                    'Collect the total amount by checking all batch-objects
                    If Not IsEqualAmount(nStatementCheckCreditSum, 0) Then
                        ' Adds MON_InvoiceAmount over every batch in Me.Batches, including batches
                        ' from earlier statements. For the bank and import format tested inside
                        ' the loop, the running total's sign is flipped after each addition.
                        For Each oBatch In Me.Batches
                            nStatementCalculatedOpeningBalance = nStatementCalculatedOpeningBalance + oBatch.MON_InvoiceAmount
                            If Me.eBank = BabelFiles.Bank.HSBC_SG Then
                                If Me.iImportFormat = BabelFiles.FileType.Camt053_Outgoing Then
                                    'Special for underlying HSBC
                                    nStatementCalculatedOpeningBalance = nStatementCalculatedOpeningBalance * -1
                                End If
                            End If
                        Next
                    End If
                Next

            End If

            ' The reference-structuring pass runs only for the special cargo marker, and only when
            ' the bank and country combination below also matches. It works on all batches built
            ' above.
            If oCargo.Special = "DRANONEX_INCOMING" Then
                Dim bAddStructuredInformation As Boolean = False
                Dim iClient_ID As Integer = -1
                Dim sLastAccount As String = ""
                Dim sLastClientNo As String = ""
                Dim sKeysAndValues(,) As String
                Dim iNoOfStructureAccounts As Integer = -1
                Dim iStructuresAccountCounter As Integer = -1
                Dim oDAL As valdeNia.DAL = Nothing
                Dim sMySQL As String
                Dim oPayment As valdeNia.Payment
                Dim oInvoice As valdeNia.Invoice
                Dim oFreetext As valdeNia.Freetext
                Dim oClient As valdeNia.Client = Nothing
                Dim oAccount As valdeNia.Account
                Dim sMatchList As String = ""
                Dim bFoundClient As Boolean = False
                Dim bFreetextPayment As Boolean = False
                Dim bAllOneToOne As Boolean = False
                Dim sInvoiceString As String

                ' We transfer
                '1. The contents of Unique_ID to invoiceno
                '2. Account-Dranonex clientno
                '3. Structured information in the debet-account out to Invoice.Unique_ID (references in RS [St]ructured [P]ayer [R]eference)
                '4. Free text to Invoice.Unique_ID (references to RS Structured Free Text)
                ' All structured information in Freetext and Invoice.Unique_ID and Freetext is (ref1,ref2,ref3)
                If oCargo.Bank = BabelFiles.Bank.SEB_SE And (oCargo.CountryName = valdeNia.BabelFiles.CountryName.Estonia Or oCargo.CountryName = valdeNia.BabelFiles.CountryName.Finland) Then

                    ' Payments are visited in batch order. The client lookup and the pattern load
                    ' are cached by the last account and the last client number, so consecutive
                    ' payments for the same account reuse the previous result.
                    For Each oBatch In Me.Batches
                        For Each oPayment In oBatch.Payments

                            ' Find clientno based on our accountno
                            ' Only take each new client onces
                            If sLastAccount <> oPayment.I_Account Then
                                ' A payment's account matches a client account when it equals
                                ' either the stored account or the trimmed converted account. The
                                ' first match across the setup's clients is used.
                                sLastAccount = oPayment.I_Account
                                bFoundClient = False
                                If Not oProfile Is Nothing Then
                                    For Each oClient In oProfile.FileSetups.Item(iFileSetup_ID).Clients
                                        For Each oAccount In oClient.Accounts
                                            If oAccount.Account = oPayment.I_Account Or Trim(oAccount.ConvertedAccount) = oPayment.I_Account Then
                                                bFoundClient = True
                                                iClient_ID = oClient.Client_ID
                                                Exit For
                                            End If
                                        Next oAccount
                                        If bFoundClient Then
                                            Exit For
                                        End If
                                    Next oClient
                                    ' Without a match, oClient is cleared, so the payment gets no
                                    ' structuring. When oProfile is Nothing, oClient keeps
                                    ' whatever it held before.
                                    If Not bFoundClient Then
                                        oClient = Nothing
                                    End If
                                End If
                            End If

                            ' Patterns are reloaded from the database only when the client number
                            ' changes. Otherwise the array from the previous client is reused.
                            If Not oClient Is Nothing Then
                                ' Find structured information
                                If sLastClientNo <> oClient.ClientNo Then
                                    sLastClientNo = oClient.ClientNo
                                    ' A single database connection is opened the first time it is
                                    ' needed and then reused for every later client in this pass.
                                    ' A failed connection throws its error message.
                                    If oDAL Is Nothing Then
                                        oDAL = New valdeNia.DAL
                                        oDAL.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
                                        If Not oDAL.ConnectToDB Then
                                            Throw New System.Exception(oDAL.ErrorMessage)
                                        End If
                                    End If

                                    ' Selects the Description and KID of every pattern in the
                                    ' group named STRUKTURERING for this client, with Company_ID
                                    ' fixed at 1.
                                    sMySQL = "Select P.Description, P.KID FROM PatternGroup PG, Pattern P WHERE PG.Company_ID = 1 AND PG.Company_ID = P.Company_ID "
                                    sMySQL = sMySQL & "AND PG.DBProfile_ID = P.DBProfile_ID AND PG.PatternGroup_ID = P.PatternGroup_ID "
                                    ' iClient_ID is an Integer, so only its digits go into the SQL
                                    ' text. It is the ID of the client found for this account.
                                    sMySQL = sMySQL & " AND P.Client_ID = " & iClient_ID.ToString & " AND PG.Name = 'STRUKTURERING'"
                                    ' Rows are stored as sKeysAndValues(0, n) = Description and
                                    ' sKeysAndValues(1, n) = KID. ReDim Preserve can only grow the
                                    ' last dimension, so rows are indexed on the second dimension.
                                    ' With no rows the array stays erased and the count stays -1.
                                    iNoOfStructureAccounts = -1
                                    Erase sKeysAndValues
                                    oDAL.SQL = sMySQL
                                    If oDAL.Reader_Execute(-1) Then
                                        Do While oDAL.Reader_ReadRecord
                                            iNoOfStructureAccounts = iNoOfStructureAccounts + 1
                                            ReDim Preserve sKeysAndValues(1, iNoOfStructureAccounts)
                                            sKeysAndValues(0, iNoOfStructureAccounts) = oDAL.Reader_GetString("Description", True)
                                            sKeysAndValues(1, iNoOfStructureAccounts) = oDAL.Reader_GetString("KID", True)
                                        Loop
                                    End If
                                Else
                                    ' For a repeated client, the count is only used as a flag: 0
                                    ' means patterns exist and -1 means none do.
                                    If Not Array_IsEmpty(sKeysAndValues) Then
                                        iNoOfStructureAccounts = 0
                                    Else
                                        iNoOfStructureAccounts = -1
                                    End If
                                End If

                                ' Invoices are only restructured when the client has at least one
                                ' pattern.
                                If iNoOfStructureAccounts > -1 Then

                                    ' Set the name
                                    oPayment.E_Name = oPayment.E_Name

                                    ' Move the matched payment to our invoice record
                                    ' Changed 18.02.2016 Check that oPayment.Invoices is empty, if not
                                    ' this is an Fakturabetalning FIK
                                    For Each oInvoice In oPayment.Invoices

                                        With oInvoice

                                            ' A reference in Unique_Id is moved to InvoiceNo when
                                            ' InvoiceNo is empty. Because of this, such invoices
                                            ' are then handled by the branch that matches on
                                            ' InvoiceNo. An invoice that has both fields filled is
                                            ' left untouched.
                                            If Not EmptyString(.Unique_Id) Then
                                                If EmptyString(.InvoiceNo) Then
                                                    ' move reference from unique_id to invoice-field
                                                    oInvoice.InvoiceNo = oInvoice.Unique_Id
                                                    oInvoice.Unique_Id = ""
                                                End If
                                            End If

                                            ' Invoices with no reference are matched against their
                                            ' freetext. Invoices with only an InvoiceNo are
                                            ' matched against that number.
                                            If EmptyString(.Unique_Id) Then
                                                If EmptyString(.InvoiceNo) Then

                                                    ' Only add structured information
                                                    ' Begin by checking which freetext is in the stucture
                                                    sMatchList = ""
                                                    bAllOneToOne = False
                                                    ' Each pattern with a non-empty description is tried
                                                    ' in turn. The first pattern that yields exactly one
                                                    ' invoice number is kept. A second pattern that also
                                                    ' yields exactly one cancels the result and stops
                                                    ' the loop, so ambiguous invoices stay unchanged.
                                                    For iStructuresAccountCounter = 0 To sKeysAndValues.GetUpperBound(1)
                                                        sInvoiceString = ""
                                                        ' The search text joins all freetext lines of the
                                                        ' invoice, each preceded by a space.
                                                        For Each oFreetext In oInvoice.Freetexts
                                                            sInvoiceString = sInvoiceString & " " & oFreetext.Text
                                                        Next
                                                        If Len(sKeysAndValues(0, iStructuresAccountCounter)) > 0 Then

                                                            ' Changed 16.10.2015 for new structure seach_invoice
                                                            ' We just pick the first structure we find,but seach for additional structures.
                                                            ' Must be only one structure pr. account
                                                            oPayment.MATCH_NoOfLeadingZeros = 0
                                                            ' The pattern description and zero leading zeros are
                                                            ' set on the payment before
                                                            ' MATCH_ExtractInvoiceNoNEW runs. The outcome is
                                                            ' read from MATCH_PossibleNumberOfInvoices and
                                                            ' MATCH_InvoiceNumber.
                                                            oPayment.MATCH_InvoiceDescription = sKeysAndValues(0, iStructuresAccountCounter)
                                                            oPayment.MATCH_ExtractInvoiceNoNEW(sInvoiceString, -1)
                                                            If oPayment.MATCH_PossibleNumberOfInvoices = 1 Then
                                                                ' PayCode is set to "629" whenever a pattern yields
                                                                ' exactly one invoice, even when a later pattern
                                                                ' cancels the match.
                                                                oPayment.PayCode = "629"
                                                                If bAllOneToOne Then
                                                                    'Found a match earlier
                                                                    bAllOneToOne = False
                                                                    sMatchList = ""
                                                                    Exit For
                                                                Else
                                                                    ' A KID value of "TRUE" (any case) marks the pattern
                                                                    ' as freetext. Its match then goes into Unique_Id
                                                                    ' instead of InvoiceNo.
                                                                    bAllOneToOne = True 'found a match
                                                                    ' 11.02.2016
                                                                    ' Just add invoice number
                                                                    If sKeysAndValues(1, iStructuresAccountCounter).ToUpper = "TRUE" Then
                                                                        bFreetextPayment = True
                                                                    Else
                                                                        bFreetextPayment = False
                                                                    End If
                                                                    sMatchList = oPayment.MATCH_InvoiceNumber
                                                                    oPayment.MATCH_Reset()
                                                                End If
                                                            End If
                                                        End If
                                                    Next iStructuresAccountCounter
                                                    ' After the pattern loop, the match state is always
                                                    ' reset, whether or not a match was stored, so the
                                                    ' next invoice starts clean.
                                                    If bAllOneToOne = True Then
                                                        If bFreetextPayment Then
                                                            'Freetextpayment
                                                            oInvoice.Unique_Id = sMatchList
                                                        Else
                                                            oInvoice.InvoiceNo = sMatchList
                                                        End If
                                                        oPayment.MATCH_Reset()
                                                    Else
                                                        ' Reset oPayment so next invoice will be included from start
                                                        oPayment.MATCH_Reset()
                                                    End If
                                                Else
                                                    ' If allready have something in InvoiceNo we still try to find a match
                                                    sMatchList = ""
                                                    bAllOneToOne = False
                                                    ' Same ambiguity rule as in the freetext branch, but
                                                    ' the search text is the invoice's existing
                                                    ' InvoiceNo.
                                                    For iStructuresAccountCounter = 0 To sKeysAndValues.GetUpperBound(1)
                                                        sInvoiceString = ""
                                                        sInvoiceString = oInvoice.InvoiceNo
                                                        If Len(sKeysAndValues(0, iStructuresAccountCounter)) > 0 Then
                                                            oPayment.MATCH_NoOfLeadingZeros = 0
                                                            oPayment.MATCH_InvoiceDescription = sKeysAndValues(0, iStructuresAccountCounter)
                                                            oPayment.MATCH_ExtractInvoiceNoNEW(sInvoiceString, -1)
                                                            If oPayment.MATCH_PossibleNumberOfInvoices = 1 Then
                                                                If bAllOneToOne Then
                                                                    'Found a match earlier
                                                                    bAllOneToOne = False
                                                                    sMatchList = ""
                                                                    Exit For
                                                                Else
                                                                    bAllOneToOne = True 'found a match
                                                                    If sKeysAndValues(1, iStructuresAccountCounter).ToUpper = "TRUE" Then
                                                                        bFreetextPayment = True
                                                                    Else
                                                                        bFreetextPayment = False
                                                                    End If
                                                                    sMatchList = oPayment.MATCH_InvoiceNumber
                                                                    oPayment.MATCH_Reset()
                                                                End If
                                                            End If
                                                        End If
                                                    Next iStructuresAccountCounter
                                                    ' For a freetext pattern the match replaces the
                                                    ' reference: it goes to Unique_Id and InvoiceNo is
                                                    ' cleared. Otherwise InvoiceNo is overwritten only
                                                    ' when it differs from the match.
                                                    If bAllOneToOne = True Then
                                                        If bFreetextPayment Then
                                                            'Freetextpayment
                                                            oInvoice.Unique_Id = sMatchList
                                                            oInvoice.InvoiceNo = ""
                                                        Else
                                                            If oInvoice.InvoiceNo = sMatchList Then
                                                                ' Nothing needed, we  have allready moved the reference
                                                            Else
                                                                oInvoice.InvoiceNo = sMatchList
                                                            End If
                                                        End If
                                                        oPayment.MATCH_Reset()
                                                    Else
                                                        ' Reset oPayment so next invoice will be included from start
                                                        oPayment.MATCH_Reset()
                                                    End If

                                                End If
                                            End If
                                        End With
                                    Next oInvoice

                                    iNoOfStructureAccounts = iNoOfStructureAccounts

                                End If
                            End If

                            bAddStructuredInformation = False
                        Next
                    Next
                End If

            End If

            ' Only the result of the last batch read is returned, not a combined result over all
            ' batches.
            ReadCamt053 = bEntryAdded

        Catch ex As Exception
            ' Messages starting with the five-character "BBBBB" marker are rethrown without the
            ' marker. All other messages get a function label and a line break added in front.
            If Left(ex.Message, 5) = "BBBBB" Then
                'Pass this error
                Throw New Exception(Mid(ex.Message, 6))
            Else
                Throw New Exception("Function: ReadCamt054_BabelFile" & vbCrLf & ex.Message)
            End If

        Finally

            ' The XML objects are released in every case, whether the method returned or threw.
            If Not oXMLDocument Is Nothing Then
                oXMLDocument = Nothing
            End If
            If Not nsmgr Is Nothing Then
                nsmgr = Nothing
            End If
            If Not oCamt053Node Is Nothing Then
                oCamt053Node = Nothing
            End If
            If Not nodelistStatements Is Nothing Then
                nodelistStatements = Nothing
            End If
            If Not oStmtNode Is Nothing Then
                oStmtNode = Nothing
            End If
            If Not nodelistStmtBal Is Nothing Then
                nodelistStmtBal = Nothing
            End If
            If Not oStmtBalNode Is Nothing Then
                oStmtBalNode = Nothing
            End If
            If Not oAcctNode Is Nothing Then
                oAcctNode = Nothing
            End If
        End Try

    End Function

#End Region 'ReadCamt053

End Class
