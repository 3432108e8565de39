' Writes a camt.054.001.02 bank-to-customer debit/credit notification as XML to sFILE_Name. Its
' input is the payments in oBabelFiles that belong to output format iVB_Format_ID and are not yet
' exported. For each babel file the entry direction is read from the database, then each batch is
' written in repeated grouping passes: a pass opens a new Ntry, each written payment becomes one
' TxDtls, and an account change or the transaction limit opens a new Ntfctn under a single GrpHdr.
' One XmlWriter fills the in-memory document, and the flags bNtfctnOpen, bISOFirstNtry and
' bTxDtlsCreated decide which open elements must be closed before new ones start. After the writer
' closes, a DOM pass inserts a summed Amt into every Ntry, namespace attributes are added, and the
' file is saved and then either deleted when empty or schema-checked. Option Compare Text makes
' string comparisons with = and <> in this file ignore case.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.IO

Partial Module WriteISO20022
    ''' <summary>
    ''' Returns True when it gets to the end. Any failure inside, including the Err.Raise checks, is
    ''' rethrown as a Payment.PaymentException, so a caller never receives False. iVB_Format_ID both
    ''' selects payments through VB_FilenameOut_ID and indexes the profile's FileSetups.
    ''' bVB_MultiFiles adds the client filter on sVB_ClientNo and the account filter on
    ''' sVB_I_Account. sSpecial switches two special cases, and eBank chooses the header, servicer
    ''' and namespace variants.
    ''' </summary>
    Public Function WriteOLDBAMA_CAMT_054_001_02(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef sFILE_Name As String, ByRef iVB_Format_ID As Integer, ByRef sVB_I_Account As String, ByRef sVB_AdditionalID As String, ByRef sVB_CompanyNo As String, ByRef sVB_Branch As String, ByRef sVB_ClientNo As String, ByRef sSpecial As String, ByRef eBank As BabelFiles.Bank) As Boolean

        Dim oXMLDocument As XmlDocument
        Dim cNode As XmlDeclaration
        Dim oXMLElement As XmlElement
        Dim oXMLNode As XmlElement
        Dim oXMLCdtDbtInd As XmlElement
        Dim xIntago As XmlElement
        Dim oXMLNode2_TotalAmount As XmlElement
        Dim oFs As Scripting.FileSystemObject
        Dim sTemp As String
        ' Set once a payment has passed the account, BIC and currency checks. It decides whether
        ' closing tags, namespace attributes and Ntry totals are written, and whether the saved
        ' file is kept or deleted.
        Dim bWritten As Boolean
        ' Not reset anywhere in the function, so one GrpHdr heads the whole output even when
        ' several babel files contribute. Its MsgId comes from the first babel file that has a
        ' payment to write.
        Dim bGrpHdrWritten As Boolean
        Dim sOutCountryCode As String
        ' Offset taken from the matched client's MsgID_Variable, or zero when that is empty. When
        ' the GrpHdr MsgId is built, it is added to the numeric part of the message number or
        ' passed to CreateMessageReference.
        Dim dPrenumberedMessageNumber As Double
        ' Holds the message number built for the GrpHdr. It is only assigned while that header is
        ' written. Generated Ntfctn Ids and NtryRefs in later babel files therefore reuse the
        ' first file's number, and differ only by the babel file index and the batch counter.
        Dim sTempMessageNo As String
        Dim dTempAmount As Double
        Dim sDummy As String
        ' True from the first Ntfctn onwards. When a new Ntfctn is due, it tells the code to close
        ' the previous one's NtryDtls, Ntry and Ntfctn first.
        Dim bNtfctnOpen As Boolean
        Dim sCurrency As String
        Dim bDrasator As Boolean
        ' Summed from the first payment of each Ntry while writing. The DOM pass after writing
        ' resets it to zero per Ntry and rebuilds the total from the TxAmt elements, so only that
        ' second sum reaches the file.
        Dim TotalAmount As Double
        Dim oDAL As DAL
        Dim oXMLNodeList As XmlNodeList
        Dim oXMLNodes As XmlNodeList
        Dim oXMLNodes2 As XmlNodeList
        Dim oXMLAttribute As XmlAttribute
        Dim sNamespace As String
        Dim xXsi As String
        Dim sVersion As String
        Dim oGroupPayments As GroupPayments
        Dim bFound As Boolean
        Dim bSendThisBatch As Boolean
        Dim bSendThisInvoice As Boolean
        Dim iPmtInfCount As Long = 0
        ' Counts the batches of the current babel file that pass the filter. It is reset per babel
        ' file and used, padded to five digits, in generated Ntfctn Ids and NtryRefs.
        Dim iPmtInfTotalCount As Long = 0
        Dim bOurIdFound As Boolean = False
        Dim bFoundCountry As Boolean = False
        ' Cache key for the company and bank lookup. Because it starts empty, the first payment
        ' runs the lookup unless its own I_Account is also empty. In that case the BIC and
        ' currency checks below see empty values and raise errors.
        Dim sOldI_Account As String = ""
        Dim bCamt054 As Boolean
        Dim bAdjustForSchemaValidation As Boolean
        Dim bSpecial_CREMUL_SEBIntegrator As Boolean = False
        Dim bSpecial_CREMUL_ZenmeTroIntegrator As Boolean = False
        Dim bVismaIntegrator As Boolean = False
        ' This starting value is replaced with NoControl before any payment is read, and later
        ' with the matched client's level, so the checks below see one of those values instead.
        Dim enumValidationControlLevel As BabelFiles.ControlLevel = BabelFiles.ControlLevel.NormalControl
        Dim iBDCount As Long = 0
        Dim iCount As Long = 0
        Dim sReference As String
        Dim iIBANResult As Integer
        Dim bAmountPresent As Boolean
        Dim sErrorString As String = ""
        Dim sOurID As String = ""
        Dim sOurIDDiv As String = ""
        Dim sOurIDName As String = ""
        Dim sZenmeTroName As String = ""
        Dim sZenmeTroCompanyNo As String = ""
        Dim sZenmeTroDivision As String = ""
        Dim eCountry As BabelFiles.CountryName
        Dim sAccountCurrency As String = ""
        Dim sI_SWIFTCode As String = ""
        Dim sFileSetupCompanyNo As String = ""
        Dim sFileSetupDivision As String = ""
        Dim bDISOutput As Boolean
        Dim iMaxNoOfTx As Integer
        Dim iTxCounter As Integer
        ' Starts True so the first written payment opens a Ntfctn. It is also set by an account
        ' change and by passing the transaction limit. It is cleared once the Ntfctn header and
        ' its Acct block are written.
        Dim bNewNtfctn As Boolean = True
        ' When True, the next written payment opens a new Ntry. It is set at the start of every
        ' grouping pass and whenever a new Ntfctn starts, so one Ntry collects the payments of one
        ' pass under one Ntfctn.
        Dim bISOFirstNtry As Boolean = True
        ' True while an Ntry with its NtryDtls is open. The code closes those two elements before
        ' opening another Ntry and at the end of the document. It is cleared when closing a Ntfctn
        ' has already ended them.
        Dim bTxDtlsCreated As Boolean = False
        Dim sNtfctnId As String
        Dim bAddressPresent As Boolean
        Dim nDecimals As Double
        Dim bCurrencyFound As Boolean
        ' Decides CdtDbtInd: only TransactionType_Incoming gives CRDT, and Unknown, Outgoing and
        ' OutgoingAndIncoming all give DBIT. It is recalculated only for babel files whose profile
        ' is in use, so a file without a profile keeps the previous file's value.
        Dim eTypeOfTransaction As BabelFiles.TypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Unknown
        Dim sSQL As String
        Dim bIsIncomingPayment As Boolean
        Dim bIsOutgoingPayment As Boolean
        Dim iPmtInfId As Long = 0
        Dim nCorrelationID As Long = -1
        ' Filled by the client lookup and written as the Nb of every matched invoice whose match
        ' type is OpenInvoice. It keeps its value until another lookup finds a matching account.
        Dim sNoMatchAccount As String = ""

        Try
            'Dette bør være generelt i alle CREMUL
            If bb_utils.IsThisSEBIntegrator() Then
                bSpecial_CREMUL_SEBIntegrator = True
            End If
            ' Either integrator check turns on the extra fallbacks further down, which take the
            ' name, company number and division from the profile and file setups.
            If bb_utils.IsThisZENMETROIntegrator() Or bb_utils.IsThisDNBXMLIntegrator() Then
                bSpecial_CREMUL_ZenmeTroIntegrator = True
            End If

            ' With bVismaIntegrator, the MsgId is kept as given in the file. Generated Ntfctn Ids
            ' and NtryRefs become empty strings, and babel files with nothing to export get their
            ' EDI_MessageNo cleared.
            bVismaIntegrator = bb_utils.IsThisVismaIntegrator()

            'Check if the client has "individual" validation control
            enumValidationControlLevel = BabelFiles.ControlLevel.NoControl

            ' A Ntfctn takes at most this many TxDtls. The counter runs across batches and babel
            ' files: the payment that would be number 10000 starts a new Ntfctn and becomes number
            ' 1 in it.
            iMaxNoOfTx = 9999
            iTxCounter = 0

            oGroupPayments = New GroupPayments
            oGroupPayments.GroupCrossBorderPayments = True
            ' The nine Boolean grouping settings are given once here. Every MarkIdenticalPayments
            ' call on the batches below uses them to decide which payments share a grouping pass.
            oGroupPayments.SetGroupingParameters(True, True, True, True, True, True, True, False, False)

            ' Create DOM
            oXMLDocument = New XmlDocument
            oXMLDocument.PreserveWhitespace = True
            cNode = oXMLDocument.CreateXmlDeclaration("1.0", "UTF-8", "yes")

            sVersion = Replace(FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\valdeNia.dll").ProductVersion, ".0.", ".", 1, -1, CompareMethod.Text)

            ' Create main nodes
            oXMLElement = oXMLDocument.CreateElement("Document")
            ' DocumentElement is still Nothing here, so InsertBefore adds the declaration at the
            ' end of the empty document. That makes it the first child, ahead of the Document
            ' element appended next.
            oXMLDocument.InsertBefore(cNode, oXMLDocument.DocumentElement) ' XML-declaration
            oXMLDocument.AppendChild(oXMLElement)
            '---------- The <Document> node - child of XMLDocument.

            oXMLNode = oXMLDocument.CreateElement("BkToCstmrDbtCdtNtfctn")
            oXMLElement.AppendChild(oXMLNode)

            ' The writer from the navigator writes its elements as children of
            ' BkToCstmrDbtCdtNtfctn. They are committed to the DOM when the writer is closed,
            ' which is why the Using block ends before the DOM pass that totals each Ntry.
            Using oIsoWriter As XmlWriter = oXMLNode.CreateNavigator().AppendChild()

                For Each oBabel In oBabelFiles
                    ' Only babel files whose profile is in use get a fresh DAL connection and a
                    ' transaction direction from the database.
                    If oBabel.VB_ProfileInUse Then
                        If Not oDAL Is Nothing Then
                            oDAL.Close()
                        End If
                        ' A previous file's connection is closed before a new one replaces it, and
                        ' the last one is closed in Finally. A failed connection throws with the
                        ' DAL's error message.
                        oDAL = New DAL
                        oDAL.TypeOfDB = DAL.DatabaseType.BBDB
                        If Not oDAL.ConnectToDB() Then
                            Throw New Exception(oDAL.ErrorMessage)
                        End If

                        eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Unknown

                        ' Joins this babel file's FileSetup row to its Format row to read whether
                        ' the format sends payments out. The id is an integer turned into text, so
                        ' no quoting is involved.
                        sSQL = "SELECT PaymentOut, FromAccountingSystem FROM Format F, FileSetup Fi WHERE FI.Format_ID = F.Format_ID AND FI.Filesetup_ID = " & oBabel.VB_FileSetupID.ToString

                        oDAL.SQL = sSQL
                        ' If the query fails or returns no rows, eTypeOfTransaction stays Unknown,
                        ' and the entries are later written as DBIT.
                        If oDAL.Reader_Execute(-1) Then
                            If oDAL.Reader_HasRows Then
                                'Only reads first record
                                Do While oDAL.Reader_ReadRecord()

                                    ' Reader_GetString returns text, which Option Strict Off
                                    ' converts to Boolean. Text that is neither a Boolean nor a
                                    ' number throws and ends in the Catch. FromAccountingSystem is
                                    ' read, but only PaymentOut decides the direction: True gives
                                    ' Outgoing, anything else Incoming.
                                    bIsIncomingPayment = oDAL.Reader_GetString("FromAccountingSystem", True)
                                    bIsOutgoingPayment = oDAL.Reader_GetString("PaymentOut", True)

                                    If bIsOutgoingPayment Then
                                        eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Outgoing
                                    Else
                                        eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Incoming
                                    End If
                                    ' Only the first row is used, even if the join returns more.
                                    Exit Do
                                Loop

                                ' Camt053 and Camt054 imports override the database answer with
                                ' OutgoingAndIncoming, which is not Incoming, so their entries
                                ' become DBIT. This override runs only when the query returned
                                ' rows.
                                If oBabel.ImportFormat = BabelFiles.FileType.Camt053 Or oBabel.ImportFormat = BabelFiles.FileType.Camt054 Then
                                    eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_OutgoingAndIncoming
                                End If
                            End If
                        End If
                    End If

                    ' Quick pre-scan: bFound tells whether this babel file holds at least one
                    ' unexported payment for this output format, and, for multi-file output, for
                    ' this client. The scan stops at the first such payment.
                    bFound = False
                    For Each oBatch In oBabel.Batches
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iVB_Format_ID Then
                                If oPayment.Exported = False Then
                                    If Not bVB_MultiFiles Then
                                        bFound = True
                                    Else
                                        'Used by Multifiles - Check for client
                                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                    bFound = True
                                                End If
                                            Else
                                                bFound = True
                                            End If

                                            ' A different account here only clears
                                            ' bSendThisInvoice. bFound, already set by the client
                                            ' match, stays True, so the account filter does not
                                            ' stop the babel file from being processed.
                                            If sVB_I_Account <> "" Then
                                                'Old code - Check for account
                                                If oPayment.I_Account = sVB_I_Account Then
                                                    bFound = True
                                                Else
                                                    bSendThisInvoice = False
                                                End If
                                            End If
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
                        iPmtInfTotalCount = 0

                        If oBabel.ImportFormat = BabelFiles.FileType.CREMUL Or oBabel.ImportFormat = BabelFiles.FileType.Camt054 Then
                            bCamt054 = True
                        End If

                        ' First loop through each Batch - for CREMUL specials.
                        For Each oBatch In oBabel.Batches
                            ' Same filter per batch: a batch is sent when any of its payments
                            ' qualifies. As in the pre-scan, a client match alone is enough even
                            ' if the account differs.
                            bSendThisBatch = False
                            For Each oPayment In oBatch.Payments
                                If oPayment.VB_FilenameOut_ID = iVB_Format_ID Then
                                    If oPayment.Exported = False Then
                                        If Not bVB_MultiFiles Then
                                            bSendThisBatch = True
                                        Else
                                            'Used by Multifiles - Check for client
                                            If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                If Len(oPayment.VB_ClientNo) > 0 Then
                                                    If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                        bSendThisBatch = True
                                                    End If
                                                Else
                                                    bSendThisBatch = True
                                                End If
                                            End If

                                            If sVB_I_Account <> "" Then
                                                'Old code - Check for account
                                                If oPayment.I_Account = sVB_I_Account Then
                                                    bSendThisBatch = True
                                                Else
                                                    bSendThisInvoice = False
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                If bSendThisBatch Then
                                    Exit For
                                End If
                            Next oPayment

                            If bSendThisBatch Then
                                ' Counts only batches that pass the filter, so batches without
                                ' anything to send do not move the number used in generated
                                ' references.
                                iPmtInfTotalCount = iPmtInfTotalCount + 1
                                iPmtInfCount = 0
                                sErrorString = ""
                                ' Repeated grouping passes. In each pass, oGroupPayments works on
                                ' the batch, only payments with SpecialMark set are written, and
                                ' the marks are then cleared. The loop leaves early once
                                ' AllPaymentsMarkedAsExported is true. Otherwise the payment count
                                ' bounds the passes: a batch of 5 payments gets at most 5.
                                For iBDCount = 1 To oBatch.Payments.Count
                                    ' Each pass starts a new Ntry, so payments written in the same
                                    ' pass share one Ntry.
                                    bISOFirstNtry = True
                                    iPmtInfCount = 0
                                    sErrorString = ""
                                    oGroupPayments.Batch = oBatch
                                    ' The SpecialMark test further down picks the payments that
                                    ' belong to the current pass.
                                    oGroupPayments.MarkIdenticalPayments(False)

                                    ' Forces a full garbage collection before each pass, only for
                                    ' this sSpecial value.
                                    If sSpecial = "VALROBEX_UTBYTTE" Then 'Do NOT remove!
                                        GC.Collect()
                                    End If
                                    For Each oPayment In oBatch.Payments
                                        ' bSendThisInvoice is recomputed for every payment. Unlike
                                        ' the batch checks, a non-matching sVB_I_Account clears it
                                        ' here even when the client matched, so the account filter
                                        ' does apply per payment.
                                        bSendThisInvoice = False
                                        If oPayment.VB_FilenameOut_ID = iVB_Format_ID Then
                                            If oPayment.Exported = False Then
                                                If Not bVB_MultiFiles Then
                                                    bSendThisInvoice = True
                                                Else
                                                    'Used by Multifiles - Check for client
                                                    If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                                            If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                                bSendThisInvoice = True
                                                            End If
                                                        Else
                                                            bSendThisInvoice = True
                                                        End If
                                                    End If

                                                    If sVB_I_Account <> "" Then
                                                        'Old code - Check for account
                                                        If oPayment.I_Account = sVB_I_Account Then
                                                            bSendThisInvoice = True
                                                        Else
                                                            bSendThisInvoice = False
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If

                                        If bSendThisInvoice Then
                                            ' Only payments marked for this pass are written; the
                                            ' rest wait for a later pass of the same batch.
                                            If oPayment.SpecialMark Then
                                            Else
                                                bSendThisInvoice = False
                                            End If
                                        End If

                                        If bSendThisInvoice Then
                                            ' sErrorString holds this payment's standard error
                                            ' text, which is appended to the messages of the
                                            ' Err.Raise calls that follow for this payment.
                                            sErrorString = bb_utils.CreateStandardErrorText(oPayment, Nothing)

                                            ' The file setup values are cleared for each payment,
                                            ' so the fallback below uses only what the current
                                            ' account lookup found.
                                            iPmtInfCount = iPmtInfCount + 1
                                            sFileSetupCompanyNo = ""
                                            sFileSetupDivision = ""

                                            ' The company and bank lookup runs only when the
                                            ' receiving account differs from the previous
                                            ' exported payment. sOldI_Account is never reset
                                            ' between batches or files, so a later file that
                                            ' starts with the same account reuses sOurID,
                                            ' sI_SWIFTCode, the currency, the validation level
                                            ' and sNoMatchAccount from the earlier lookup. An
                                            ' account change also forces a new Ntfctn, so each
                                            ' Ntfctn covers one receiving account.
                                            If oPayment.I_Account <> sOldI_Account Then

                                                'Finding the correct company/client based on imported account no. in this CREMUL
                                                bOurIdFound = False
                                                ' The country code is rebuilt from the matched
                                                ' account. If no account matches, it stays empty.
                                                sOutCountryCode = ""
                                                ' The lookup runs only when the payment's profile is
                                                ' in use. Otherwise sOurID, the BIC, the currency
                                                ' and the other lookup values keep what the previous
                                                ' lookup found, while a new Ntfctn is still started.
                                                If oPayment.VB_ProfileInUse Then
                                                    For Each oFilesetup In oBatch.VB_Profile.FileSetups
                                                        For Each oClient In oFilesetup.Clients
                                                            ' bFoundCountry becomes True as soon as any client
                                                            ' is visited and is not set back to False in this
                                                            ' function. The no-match branch further down
                                                            ' therefore uses the profile's name and number only
                                                            ' when no client has been visited in this call.
                                                            bFoundCountry = True

                                                            sAccountCurrency = ""
                                                            For Each oAccount In oClient.Accounts
                                                                ' sOldI_Account is updated only here, inside the
                                                                ' account loop. When no client has any account, it
                                                                ' keeps its old value and the next payment runs the
                                                                ' lookup again.
                                                                sOldI_Account = oPayment.I_Account
                                                                ' An account matches by Account or by trimmed
                                                                ' ConvertedAccount. Option Compare Text makes both
                                                                ' comparisons ignore case, so a lower-case IBAN
                                                                ' still matches an upper-case one.
                                                                If oAccount.Account = oPayment.I_Account Then
                                                                    bOurIdFound = True
                                                                Else
                                                                    If Not EmptyString(oAccount.ConvertedAccount) And Trim(oAccount.ConvertedAccount) = oPayment.I_Account Then
                                                                        bOurIdFound = True
                                                                    End If
                                                                End If
                                                                If bOurIdFound Then
                                                                    ' sAccountCurrency receives the account's currency
                                                                    ' code. It is later required to be exactly three
                                                                    ' characters and is written as the Acct Ccy.
                                                                    sAccountCurrency = oAccount.CurrencyCode
                                                                    ' The account's own country code comes first; the
                                                                    ' BIC is used only when it is empty.
                                                                    sOutCountryCode = oAccount.DebitAccountCountryCode
                                                                    sI_SWIFTCode = Trim(oAccount.SWIFTAddress)
                                                                    If EmptyString(sOutCountryCode) Then
                                                                        ' Without a country code on the account, characters
                                                                        ' 5 and 6 of the BIC supply it, following the BIC
                                                                        ' layout: "ABCDNOKKXXX" gives "NO".
                                                                        sOutCountryCode = Mid(sI_SWIFTCode, 5, 2)
                                                                    End If
                                                                    ' Both values are read per client for the matched
                                                                    ' account. sNoMatchAccount becomes the Nb of
                                                                    ' invoices matched as OpenInvoice.
                                                                    nCorrelationID = bb_utils.GetNoMatchAccountType(oPayment.VB_Profile.Company_ID, oClient.Client_ID)
                                                                    sNoMatchAccount = bb_utils.GetNoMatchAccount(oPayment.VB_Profile.Company_ID, oClient.Client_ID, "", "", "", "", "", "", "", "", "", "")
                                                                    If EmptyString(oClient.MsgID_Variable) Then
                                                                        dPrenumberedMessageNumber = 0
                                                                    Else
                                                                        ' CDbl on a non-numeric MsgID_Variable throws, and
                                                                        ' the export ends in the Catch.
                                                                        dPrenumberedMessageNumber = CDbl(oClient.MsgID_Variable)
                                                                    End If

                                                                    ' Level 2 gives NormalControl and 4 gives
                                                                    ' TightControl; 0 and any other value, such as 1 or
                                                                    ' 3, give NoControl.
                                                                    Select Case oClient.ValidationLevel
                                                                        Case 0
                                                                            enumValidationControlLevel = BabelFiles.ControlLevel.NoControl
                                                                        Case 2
                                                                            enumValidationControlLevel = BabelFiles.ControlLevel.NormalControl
                                                                        Case 4
                                                                            enumValidationControlLevel = BabelFiles.ControlLevel.TightControl
                                                                        Case Else
                                                                            enumValidationControlLevel = BabelFiles.ControlLevel.NoControl
                                                                    End Select

                                                                    bAdjustForSchemaValidation = oClient.AdjustForSchemaValidation
                                                                    bDISOutput = oClient.ISORemoveBICInSEPA
                                                                    ' The first matching account wins. The client and
                                                                    ' file setup loops stop on it too, leaving oClient
                                                                    ' and oFilesetup pointing at the match.
                                                                    Exit For
                                                                End If
                                                            Next oAccount

                                                            If bOurIdFound Then
                                                                Exit For
                                                            End If
                                                        Next oClient

                                                        If bOurIdFound Then
                                                            ' Company number and division come from the file
                                                            ' setup at index iVB_Format_ID, the output side, not
                                                            ' from the file setup where the account was found.
                                                            sFileSetupCompanyNo = oBatch.VB_Profile.FileSetups(iVB_Format_ID).CompanyNo
                                                            sFileSetupDivision = oBatch.VB_Profile.FileSetups(iVB_Format_ID).Division
                                                            Exit For
                                                        End If
                                                    Next oFilesetup

                                                    ' In this branch the profile's own company number
                                                    ' and division come first. The client's values are
                                                    ' used only when the profile has neither and an
                                                    ' account matched.
                                                    If bb_utils.IsZenmeTro(eBank) Then 'Old comment: Special for CREMUL_SEB_ZenmeTro_NOR_STANDARD
                                                        sZenmeTroCompanyNo = ""
                                                        sZenmeTroDivision = ""
                                                        sOurID = oBatch.VB_Profile.CompanyNo
                                                        sOurIDDiv = oBatch.VB_Profile.Division

                                                        If EmptyString(oBatch.VB_Profile.CompanyNo) And EmptyString(oBatch.VB_Profile.Division) And bOurIdFound Then
                                                            sOurID = oClient.CompNo
                                                            sOurIDDiv = oClient.Division
                                                        End If
                                                        ' An empty division falls back to the batch's
                                                        ' I_Branch.
                                                        If EmptyString(sOurIDDiv) Then
                                                            sOurIDDiv = oBatch.I_Branch
                                                        End If

                                                        ' The name here is the profile's company name as it
                                                        ' stands, without the ISO 20022 character check used
                                                        ' in the other branch.
                                                        sOurIDName = oBatch.VB_Profile.CompanyName
                                                        If bOurIdFound Then
                                                            If EmptyString(oBatch.VB_Profile.CompanyNo) And EmptyString(oBatch.VB_Profile.Division) Then
                                                                sZenmeTroCompanyNo = ""
                                                                sZenmeTroDivision = ""
                                                                sZenmeTroName = ""
                                                            Else
                                                                sZenmeTroCompanyNo = oClient.CompNo
                                                                sZenmeTroDivision = oClient.Division
                                                                sZenmeTroName = oClient.Name.Trim
                                                            End If
                                                        End If
                                                    Else
                                                        ' Outside this branch, a matched client supplies
                                                        ' name, number and division. Without a match, name
                                                        ' and number stay empty when any client was visited,
                                                        ' and come from the profile otherwise. The division
                                                        ' is not assigned in that case and keeps its earlier
                                                        ' value.
                                                        If bOurIdFound Then
                                                            sOurIDName = ValidateISO20022Characters(oClient.Name, "")
                                                            sOurID = oClient.CompNo
                                                            sOurIDDiv = oClient.Division
                                                        Else
                                                            If bFoundCountry Then
                                                                sOurIDName = ""
                                                                sOurID = ""
                                                            Else
                                                                sOurIDName = ValidateISO20022Characters(oPayment.VB_Profile.CompanyName, "")
                                                                sOurID = oPayment.VB_Profile.CompanyNo
                                                            End If
                                                        End If
                                                    End If
                                                    ' Fallback order for company number and division:
                                                    ' client or profile, then the output file setup, and
                                                    ' then, for the ZenmeTro integrator only, the file setup
                                                    ' the search stopped on.
                                                    If EmptyString(sOurID) Then
                                                        sOurID = sFileSetupCompanyNo
                                                    End If
                                                    If EmptyString(sOurIDDiv) Then
                                                        sOurIDDiv = sFileSetupDivision
                                                    End If

                                                    If bSpecial_CREMUL_ZenmeTroIntegrator Then
                                                        If EmptyString(sOurIDName) Then
                                                            sOurIDName = ValidateISO20022Characters(oPayment.VB_Profile.CompanyName, "")
                                                        End If
                                                        If EmptyString(sOurID) Then
                                                            ' oFilesetup is the file setup the search stopped
                                                            ' on, or the last one searched when nothing matched.
                                                            sOurID = oFilesetup.CompanyNo
                                                        End If
                                                        If EmptyString(sOurIDDiv) Then
                                                            ' That file setup's FileSetupOut is used as the
                                                            ' index into the profile's FileSetups to read the
                                                            ' division.
                                                            sOurIDDiv = oBatch.VB_Profile.FileSetups(oFilesetup.FileSetupOut).Division
                                                        End If
                                                    End If

                                                    ' Err.Raise throws inside the Try, so a missing name
                                                    ' stops the whole export. It surfaces as a
                                                    ' PaymentException whose message carries the
                                                    ' account.
                                                    If EmptyString(sOurIDName) Then
                                                        'REB-booked statements don't have Name for our account in the incoming file, so we check for it here.
                                                        Err.Raise(35072, "WriteISO_Camt_054_001_02", LRS(35072, oPayment.I_Account, Nothing, Nothing) & vbNewLine & sErrorString & vbNewLine & sErrorString)
                                                    End If
                                                    If EmptyString(sOurID) Then
                                                        'REB-booked statements don't have CompanyNo for our account in the incoming file, so we check for it here.
                                                        Err.Raise(35073, "WriteISO_Camt_054_001_02", LRS(35073, oPayment.I_Account, Nothing, Nothing) & vbNewLine & sErrorString & vbNewLine & sErrorString)
                                                    End If
                                                End If
                                                ' Set even when the lookup did not run because the
                                                ' profile is not in use, so every account change
                                                ' starts a new Ntfctn.
                                                bNewNtfctn = True
                                            End If

                                            ' The BIC and currency checks run for every written
                                            ' payment, whether or not the lookup ran for it. The
                                            ' first failing check ends the export.
                                            If EmptyString(sI_SWIFTCode) Then
                                                Err.Raise(15144, "WriteISO_Camt_054_001_02", LRS(15144, " ", Nothing, Nothing) & vbNewLine & sErrorString & vbNewLine & sErrorString)
                                            End If
                                            ' A BIC must be 8 or 11 characters long. The country
                                            ' is then resolved from the two-letter code when there
                                            ' is one, and from the whole BIC otherwise.
                                            If Len(sI_SWIFTCode) <> 8 And Len(sI_SWIFTCode) <> 11 Then
                                                Err.Raise(15144, "WriteISO_Camt_054_001_02", LRS(15144, oPayment.BANK_I_SWIFTCode, Nothing, Nothing) & vbNewLine & sErrorString & vbNewLine & sErrorString)
                                            Else
                                                'Find country
                                                If Len(sOutCountryCode) = 2 Then
                                                    eCountry = bb_utils.FindCountryNameFromSWIFT(sOutCountryCode)
                                                Else
                                                    eCountry = bb_utils.FindCountryNameFromSWIFT(sI_SWIFTCode)
                                                End If
                                            End If

                                            'Check for currency
                                            If Len(sAccountCurrency) <> 3 Then
                                                ' An account currency that is not three characters
                                                ' stops the export here. This includes an empty
                                                ' currency when no account matched in the last
                                                ' client searched.
                                                Err.Raise(15145, "WriteISO_Camt_054_001_02", LRS(15145, oPayment.I_Account, Nothing, Nothing) & vbNewLine & sErrorString & vbNewLine & sErrorString)
                                            End If

                                            ' From here on the payment will be written, so the
                                            ' output file is kept.
                                            bWritten = True

                                            'Write MessageHeader
                                            If Not bGrpHdrWritten Then
                                                oIsoWriter.WriteStartElement("GrpHdr")

                                                sTempMessageNo = ""
                                                ' A message number from the file is cleaned with
                                                ' ValidateISO20022Characters. Without one,
                                                ' CreateMessageReference builds a number from the
                                                ' babel file and the offset.
                                                If Not EmptyString(oBabel.EDI_MessageNo) Then
                                                    sTempMessageNo = ValidateISO20022Characters(oBabel.EDI_MessageNo, "EDI_MessageNo")
                                                    If bVismaIntegrator Then
                                                        'Don't build own ID, MsgId is from File.
                                                    Else
                                                        ' With a non-zero offset, the numeric part of the
                                                        ' message number is increased by it. If
                                                        ' FindNumericPartOfString returns 100 and the text
                                                        ' "MSG" for "MSG100", an offset of 5 gives "MSG105".
                                                        ' When no numeric part is found, the number stays as
                                                        ' it is.
                                                        If dPrenumberedMessageNumber = 0 Then
                                                        Else
                                                            If bb_utils.FindNumericPartOfString(sTempMessageNo, dTempAmount, sDummy) Then
                                                                dTempAmount = dTempAmount + dPrenumberedMessageNumber
                                                                sTempMessageNo = sDummy & dTempAmount.ToString
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    sTempMessageNo = bb_utils.CreateMessageReference(oBabel, dPrenumberedMessageNumber)
                                                End If

                                                ' Right keeps the last 35 characters, so a
                                                ' 40-character number loses its first 5.
                                                sReference = Right(sTempMessageNo, 35) '35 is the limit set for MSG ID

                                                oIsoWriter.WriteStartElement("MsgId")
                                                oIsoWriter.WriteString(sReference)
                                                oIsoWriter.WriteEndElement() 'MsgId-End

                                                sReference = ""
                                                ' This is local time in the form yyyy-MM-ddTHH:mm:ss
                                                ' with no zone offset, all parts from one read of Now.
                                                Dim dNow As Date = Now
                                                sReference = Format(dNow, "yyyy-MM-dd")
                                                sReference = sReference & "T"
                                                sReference = sReference & Format(dNow, "HH") & ":" & Format(dNow, "mm") & ":" & Format(dNow, "ss")

                                                oIsoWriter.WriteStartElement("CreDtTm")
                                                oIsoWriter.WriteString(sReference)

                                                'END CreDtTm
                                                oIsoWriter.WriteEndElement()

                                                'START MsgRcpt
                                                oIsoWriter.WriteStartElement("MsgRcpt")

                                                'START Id
                                                oIsoWriter.WriteStartElement("Id")

                                                'START OrgId
                                                oIsoWriter.WriteStartElement("OrgId")

                                                'START Othr
                                                oIsoWriter.WriteStartElement("Othr")

                                                oIsoWriter.WriteStartElement("Id")
                                                ' The trimmed company number fills the first Othr.
                                                ' An empty one has already raised an error whenever
                                                ' the lookup ran.
                                                oIsoWriter.WriteString(sOurID.Trim)
                                                'END Id
                                                oIsoWriter.WriteEndElement()

                                                oIsoWriter.WriteStartElement("SchmeNm")
                                                oIsoWriter.WriteStartElement("Cd")
                                                ' The first Othr carries the company number with
                                                ' scheme CUST, and the second carries the division
                                                ' with scheme BANK. For Miderel eGateway, the second
                                                ' holds a fixed value instead of the division.
                                                oIsoWriter.WriteString("CUST") 'CUST for "Custom" Else OrANY
                                                oIsoWriter.WriteEndElement() 'END Cd
                                                oIsoWriter.WriteEndElement() 'END SchmeNm

                                                'END Othr
                                                oIsoWriter.WriteEndElement()

                                                'START Othr
                                                oIsoWriter.WriteStartElement("Othr")

                                                oIsoWriter.WriteStartElement("Id")
                                                Select Case eBank
                                                    Case BabelFiles.Bank.Miderel_eGateway
                                                        oIsoWriter.WriteString("NORDEAPROD")

                                                    Case Else
                                                        oIsoWriter.WriteString(sOurIDDiv.Trim)

                                                End Select

                                                'END Id
                                                oIsoWriter.WriteEndElement()

                                                oIsoWriter.WriteStartElement("SchmeNm")
                                                oIsoWriter.WriteStartElement("Cd")
                                                oIsoWriter.WriteString("BANK")
                                                oIsoWriter.WriteEndElement() 'END Cd
                                                oIsoWriter.WriteEndElement() 'END SchmeNm

                                                'END Othr
                                                oIsoWriter.WriteEndElement()

                                                'END OrgId
                                                oIsoWriter.WriteEndElement()

                                                'END Id
                                                oIsoWriter.WriteEndElement()

                                                'END MsgRcpt
                                                oIsoWriter.WriteEndElement()

                                                ' AddtlInf is written only for Miderel eGateway. Only
                                                ' TransactionType_Incoming gives /CRED/. Outgoing,
                                                ' Unknown and OutgoingAndIncoming all give /DEBT/.
                                                If eBank = BabelFiles.Bank.Miderel_eGateway Then
                                                    oIsoWriter.WriteStartElement("AddtlInf")

                                                    If eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Incoming Then
                                                        oIsoWriter.WriteString("/CRED/")
                                                    Else
                                                        oIsoWriter.WriteString("/DEBT/")
                                                    End If
                                                    oIsoWriter.WriteEndElement() 'END AddtlInf
                                                End If

                                                'END GrpHdr
                                                oIsoWriter.WriteEndElement()

                                                bGrpHdrWritten = True
                                            End If
                                            'Slutt Grouppheader

                                            iTxCounter = iTxCounter + 1
                                            If iTxCounter > iMaxNoOfTx Then
                                                bNewNtfctn = True
                                                iTxCounter = 1
                                            End If

                                            If bNewNtfctn Then
                                                ' The closing order mirrors the open elements:
                                                ' NtryDtls, then Ntry, then the previous Ntfctn.
                                                ' bTxDtlsCreated is cleared so the Ntry check below
                                                ' does not close them a second time. bISOFirstNtry
                                                ' is set so the new Ntfctn gets its own Ntry.
                                                If bNtfctnOpen Then
                                                    'END NtryDtls
                                                    oIsoWriter.WriteEndElement()

                                                    'END Ntry
                                                    oIsoWriter.WriteEndElement()

                                                    'END Ntfctn
                                                    oIsoWriter.WriteEndElement()

                                                    bTxDtlsCreated = False
                                                    bISOFirstNtry = True
                                                End If

                                                ' Both flags change before anything is written, so
                                                ' the next payment under the same account adds to
                                                ' this Ntfctn.
                                                bNewNtfctn = False
                                                bNtfctnOpen = True

                                                'START Ntfctn
                                                oIsoWriter.WriteStartElement("Ntfctn")

                                                sReference = ""
                                                ' With an own reference on the batch and bDrasator
                                                ' False, the Id is that reference joined to the
                                                ' payment index: "B77" and index 3 give "B77-3", cut
                                                ' to the last 35 characters. Otherwise the Id is the
                                                ' message number plus the babel file index padded to
                                                ' 4 digits and the batch counter padded to 5:
                                                ' "MSG105", 1 and 2 give "MSG105000100002".
                                                If Len(oBatch.REF_Own) > 0 And Not bDrasator Then
                                                    sReference = Right(ValidateISO20022Characters(Trim(oBatch.REF_Own) & "-" & oPayment.Index.ToString, ""), 35)
                                                Else
                                                    If bVismaIntegrator Then
                                                        'Don't buid own ID
                                                    Else
                                                        sReference = Right(sTempMessageNo & PadLeft(oBabel.Index.ToString, 4, "0") & PadLeft(iPmtInfTotalCount.ToString, 5, "0"), 35)
                                                    End If
                                                End If

                                                'START Id
                                                oIsoWriter.WriteStartElement("Id")

                                                sNtfctnId = sReference
                                                oIsoWriter.WriteString(sReference)
                                                'END Id
                                                oIsoWriter.WriteEndElement()

                                                sReference = ""
                                                ' This is a second read of Now, so the Ntfctn
                                                ' CreDtTm can be a second later than the GrpHdr one.
                                                Dim dNow As Date = Now
                                                sReference = Format(dNow, "yyyy-MM-dd")
                                                sReference = sReference & "T"
                                                sReference = sReference & Format(dNow, "HH") & ":" & Format(dNow, "mm") & ":" & Format(dNow, "ss")

                                                'START CreDtTm
                                                oIsoWriter.WriteStartElement("CreDtTm")
                                                oIsoWriter.WriteString(sReference)
                                                'END CreDtTm
                                                oIsoWriter.WriteEndElement()

                                                'START Acct
                                                oIsoWriter.WriteStartElement("Acct")

                                                'START Id
                                                oIsoWriter.WriteStartElement("Id")

                                                'Sjekk for IBAN
                                                sReference = ""
                                                ' The Acct is the payment's receiving account, which
                                                ' is the same for every payment in this Ntfctn
                                                ' because an account change opens a new one.
                                                sReference = oPayment.I_Account

                                                ' IsIBANNumber's tri-state result picks the form.
                                                ' TristateTrue writes IBAN. TristateUseDefault also
                                                ' writes IBAN but records error 15142 when the
                                                ' control level is above zero. Any other result
                                                ' writes the number under Othr with scheme BBAN.
                                                iIBANResult = IsIBANNumber(sReference, True, False, "")
                                                Select Case iIBANResult
                                                    Case Scripting.Tristate.TristateTrue
                                                        oIsoWriter.WriteStartElement("IBAN")
                                                        oIsoWriter.WriteString(sReference)
                                                        'END IBAN
                                                        oIsoWriter.WriteEndElement()
                                                    Case Scripting.Tristate.TristateUseDefault
                                                        oIsoWriter.WriteStartElement("IBAN")
                                                        oIsoWriter.WriteString(sReference)
                                                        'END IBAN
                                                        oIsoWriter.WriteEndElement()
                                                        If enumValidationControlLevel > 0 Then
                                                            AddToErrorArray("I_Account", LRS(15142, sReference, Nothing, Nothing), "0")
                                                        End If
                                                    Case Else
                                                        oIsoWriter.WriteStartElement("Othr")
                                                        oIsoWriter.WriteStartElement("Id")
                                                        oIsoWriter.WriteString(sReference)
                                                        'END Id
                                                        oIsoWriter.WriteEndElement()

                                                        oIsoWriter.WriteStartElement("SchmeNm")
                                                        oIsoWriter.WriteStartElement("Cd")
                                                        oIsoWriter.WriteString("BBAN")
                                                        'END Cd
                                                        oIsoWriter.WriteEndElement()
                                                        'END SchmeNm
                                                        oIsoWriter.WriteEndElement()
                                                        'END Othr
                                                        oIsoWriter.WriteEndElement()
                                                End Select

                                                'END Id
                                                oIsoWriter.WriteEndElement()

                                                ' Acct Ccy is the matched account's currency, not
                                                ' the payment's invoice currency.
                                                oIsoWriter.WriteStartElement("Ccy")
                                                oIsoWriter.WriteString(sAccountCurrency)
                                                'END Ccy
                                                oIsoWriter.WriteEndElement()

                                                oIsoWriter.WriteStartElement("Svcr")
                                                oIsoWriter.WriteStartElement("FinInstnId")

                                                'START BIC
                                                oIsoWriter.WriteStartElement("BIC")
                                                ' The servicer BIC is the one from the account
                                                ' lookup, already checked to be 8 or 11 characters.
                                                oIsoWriter.WriteString(sI_SWIFTCode)
                                                'END BIC
                                                oIsoWriter.WriteEndElement()

                                                ' Only Miderel eGateway gets the servicer's country.
                                                ' It is left out when no country code is known.
                                                If eBank = BabelFiles.Bank.Miderel_eGateway Then
                                                    If Not EmptyString(sOutCountryCode) Then
                                                        oIsoWriter.WriteStartElement("PstlAdr")
                                                        oIsoWriter.WriteStartElement("Ctry")
                                                        oIsoWriter.WriteString(sOutCountryCode)
                                                        oIsoWriter.WriteEndElement()
                                                        oIsoWriter.WriteEndElement() 'END PstlAdr
                                                    End If
                                                End If

                                                'END FinInstnId
                                                oIsoWriter.WriteEndElement()

                                                'END Svcr
                                                oIsoWriter.WriteEndElement()

                                                'END Acct
                                                oIsoWriter.WriteEndElement()

                                                bNewNtfctn = False

                                            End If

                                            ' A new Ntry opens for the first payment of a pass or
                                            ' of a new Ntfctn. Its NtryDtls stays open for the
                                            ' following TxDtls. NtryDtls and Ntry are closed
                                            ' together at the next Ntry, at a new Ntfctn, or at
                                            ' the end of the document.
                                            If bISOFirstNtry Then
                                                bISOFirstNtry = False
                                                If bTxDtlsCreated Then
                                                    'END NtryDtls
                                                    oIsoWriter.WriteEndElement()

                                                    'END Ntry
                                                    oIsoWriter.WriteEndElement()
                                                End If
                                                bTxDtlsCreated = True

                                                'START Ntry
                                                oIsoWriter.WriteStartElement("Ntry")

                                                sReference = ""
                                                ' The test is on the batch's REF_Bank, but the value
                                                ' written comes from the first payment's REF_Bank1.
                                                ' Under the special value DRADERA_CAMT054, a generated
                                                ' reference is used instead, in the same form as the
                                                ' generated Ntfctn Id. With the Visma integrator,
                                                ' that generated reference stays empty.
                                                If Len(oBatch.REF_Bank) > 0 And sSpecial <> "DRADERA_CAMT054" Then
                                                    ' The reference passes the character check and is
                                                    ' then cut to its last 35 characters.
                                                    sReference = Right(ValidateISO20022Characters(Trim(oPayment.REF_Bank1), ""), 35)
                                                Else
                                                    If bVismaIntegrator Then
                                                        'Don't buid own ID
                                                    Else
                                                        sReference = Right(sTempMessageNo & PadLeft(oBabel.Index.ToString, 4, "0") & PadLeft(iPmtInfTotalCount.ToString, 5, "0"), 35)
                                                    End If
                                                End If

                                                'START NtryRef
                                                oIsoWriter.WriteStartElement("NtryRef")
                                                oIsoWriter.WriteString(sReference)
                                                'END NtryRef
                                                oIsoWriter.WriteEndElement()

                                                bCurrencyFound = False

                                                ' The currency is fixed when the Ntry opens: the
                                                ' first payment's invoice currency, or the account
                                                ' currency when that is empty. Later payments in the
                                                ' same Ntry use it for their amounts even if their
                                                ' own currency differs.
                                                If EmptyString(oPayment.MON_InvoiceCurrency) Then
                                                    sCurrency = sAccountCurrency
                                                Else
                                                    sCurrency = oPayment.MON_InvoiceCurrency
                                                End If

                                                TotalAmount = TotalAmount + oPayment.MON_TransferredAmount

                                                'START CdtDbtInd
                                                '-------Handle credit/debit indicator-----
                                                oIsoWriter.WriteStartElement("CdtDbtInd")
                                                If eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Incoming Then
                                                    oIsoWriter.WriteString("CRDT")
                                                Else
                                                    oIsoWriter.WriteString("DBIT")
                                                End If
                                                'END CdtDbtInd
                                                oIsoWriter.WriteEndElement()

                                                'START Sts
                                                oIsoWriter.WriteStartElement("Sts")
                                                ' Every Ntry is written with status BOOK.
                                                oIsoWriter.WriteString("BOOK")
                                                'END Sts
                                                oIsoWriter.WriteEndElement()

                                                ' Hvis DATE_Value = "19900101" settes dagens dato
                                                '    som valutadato.
                                                sReference = ""
                                                ' A date of "19900101" counts as no date. BookgDt
                                                ' prefers the payment date, then the value date.
                                                ' When both are missing, today's date is used only
                                                ' when eControlLevel is TightControl; otherwise an
                                                ' error entry is recorded and Dt is written empty.
                                                If oPayment.DATE_Payment = "19900101" Then
                                                    If oPayment.DATE_Value = "19900101" Then
                                                        If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                            sReference = Format(Now, "yyyy-MM-dd")
                                                        Else
                                                            AddToErrorArray("PAYMENTDATE", LRS(15192, "7", Nothing, Nothing), "1")
                                                        End If
                                                    Else
                                                        sReference = FormatISO20022Date(oPayment.DATE_Value)
                                                    End If
                                                Else
                                                    sReference = FormatISO20022Date(oPayment.DATE_Payment)
                                                End If

                                                'START BookgDt
                                                oIsoWriter.WriteStartElement("BookgDt")

                                                'START Dt
                                                oIsoWriter.WriteStartElement("Dt")
                                                oIsoWriter.WriteString(sReference)
                                                'END Dt
                                                oIsoWriter.WriteEndElement()

                                                'END BookgDt
                                                oIsoWriter.WriteEndElement()

                                                sReference = ""
                                                ' ValDt reverses the order: value date first,
                                                ' payment date second. The handling when both are
                                                ' "19900101" is the same.
                                                If oPayment.DATE_Value = "19900101" Then
                                                    If oPayment.DATE_Payment = "19900101" Then
                                                        If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                            sReference = Format(Now, "yyyy-MM-dd")
                                                        Else
                                                            AddToErrorArray("VALUEDATE", LRS(15192, "7", Nothing, Nothing), "1")
                                                        End If
                                                    Else
                                                        sReference = FormatISO20022Date(oPayment.DATE_Payment)
                                                    End If
                                                Else
                                                    sReference = FormatISO20022Date(oPayment.DATE_Value)
                                                End If

                                                'START ValDt
                                                oIsoWriter.WriteStartElement("ValDt")

                                                'START Dt
                                                oIsoWriter.WriteStartElement("Dt")
                                                oIsoWriter.WriteString(sReference)
                                                'END Dt
                                                oIsoWriter.WriteEndElement()

                                                'END VALDt
                                                oIsoWriter.WriteEndElement()

                                                ' The batch's bank reference, character-checked and
                                                ' cut to 35 characters, is written only when it is
                                                ' not empty.
                                                sReference = Right(ValidateISO20022Characters(Trim(oBatch.REF_Bank), ""), 35)
                                                If Not EmptyString(sReference) Then
                                                    oIsoWriter.WriteStartElement("AcctSvcrRef")
                                                    oIsoWriter.WriteString(sReference)
                                                    oIsoWriter.WriteEndElement()
                                                End If

                                                'Transaction type
                                                'START BkTxCd
                                                oIsoWriter.WriteStartElement("BkTxCd")

                                                'START Domn
                                                oIsoWriter.WriteStartElement("Domn")

                                                'START Cd
                                                oIsoWriter.WriteStartElement("Cd")
                                                ' The domain, family and sub-family codes, and the
                                                ' proprietary code with its issuer, are fixed for
                                                ' every Ntry, whatever CdtDbtInd says.
                                                oIsoWriter.WriteString("PMNT")
                                                'END Cd
                                                oIsoWriter.WriteEndElement()

                                                'START Fmly
                                                oIsoWriter.WriteStartElement("Fmly")

                                                'START Cd
                                                oIsoWriter.WriteStartElement("Cd")
                                                oIsoWriter.WriteString("RCDT")
                                                'END CD
                                                oIsoWriter.WriteEndElement()

                                                'START SubFmlyCd
                                                oIsoWriter.WriteStartElement("SubFmlyCd")
                                                oIsoWriter.WriteString("VCOM")
                                                'END SubFmlyCd
                                                oIsoWriter.WriteEndElement()

                                                'END Fmly
                                                oIsoWriter.WriteEndElement()

                                                'END Domn
                                                oIsoWriter.WriteEndElement()

                                                'START Prtry
                                                oIsoWriter.WriteStartElement("Prtry")

                                                'START Cd
                                                oIsoWriter.WriteStartElement("Cd")

                                                oIsoWriter.WriteString("230")

                                                'END Cd
                                                oIsoWriter.WriteEndElement()

                                                'START Issr
                                                oIsoWriter.WriteStartElement("Issr")
                                                oIsoWriter.WriteString("NETS")
                                                'END Issr
                                                oIsoWriter.WriteEndElement()

                                                'END Prtry
                                                oIsoWriter.WriteEndElement()

                                                'END BkTxCd
                                                oIsoWriter.WriteEndElement()

                                                'NtryDtls
                                                oIsoWriter.WriteStartElement("NtryDtls")
                                            End If

                                            'TxDtls
                                            oIsoWriter.WriteStartElement("TxDtls")

                                            'Refs
                                            oIsoWriter.WriteStartElement("Refs")

                                            ' The payment's bank reference is written twice, as
                                            ' AcctSvcrRef and as ClrSysRef, each cut to its last
                                            ' 35 characters. When there is none, an empty Refs
                                            ' element remains.
                                            If Not EmptyString(oPayment.REF_Bank1) Then
                                                oIsoWriter.WriteStartElement("AcctSvcrRef")
                                                oIsoWriter.WriteString(Right(ValidateISO20022Characters(Trim(oPayment.REF_Bank1), ""), 35))
                                                oIsoWriter.WriteEndElement()
                                                oIsoWriter.WriteStartElement("ClrSysRef")
                                                oIsoWriter.WriteString(Right(ValidateISO20022Characters(Trim(oPayment.REF_Bank1), ""), 35))
                                                oIsoWriter.WriteEndElement()

                                            End If
                                            oIsoWriter.WriteEndElement()


                                            'AMTS - Detail amount
                                            oIsoWriter.WriteStartElement("AmtDtls")

                                            ' Only payments with PayType "I" get InstdAmt and,
                                            ' after TxAmt, a PrtryAmt of type IBS. All three carry
                                            ' the same transferred amount in the Ntry currency.
                                            If oPayment.PayType <> "I" Then

                                            Else
                                                'InstdAmt
                                                oIsoWriter.WriteStartElement("InstdAmt")

                                                'Amt
                                                oIsoWriter.WriteStartElement("Amt")
                                                oIsoWriter.WriteStartAttribute("Ccy")
                                                oIsoWriter.WriteValue(sCurrency)
                                                oIsoWriter.WriteEndAttribute()
                                                oIsoWriter.WriteString(ConvertFromAmountToString(oPayment.MON_TransferredAmount, "", "."))
                                                'END Amt
                                                oIsoWriter.WriteEndElement()
                                                'END InstdAmt
                                                oIsoWriter.WriteEndElement()

                                            End If

                                            'TxAmt
                                            oIsoWriter.WriteStartElement("TxAmt")

                                            'Amt
                                            oIsoWriter.WriteStartElement("Amt")
                                            oIsoWriter.WriteStartAttribute("Ccy")
                                            oIsoWriter.WriteValue(sCurrency)
                                            oIsoWriter.WriteEndAttribute()
                                            ' TxAmt is written for every payment. The DOM pass
                                            ' after writing sums these elements into the Ntry's
                                            ' Amt.
                                            oIsoWriter.WriteString(ConvertFromAmountToString(oPayment.MON_TransferredAmount, "", "."))
                                            'END Amt
                                            oIsoWriter.WriteEndElement()

                                            'END TxAmt
                                            oIsoWriter.WriteEndElement()

                                            If oPayment.PayType <> "I" Then

                                            Else

                                                'START PrtryAmt
                                                oIsoWriter.WriteStartElement("PrtryAmt")

                                                'START Tp
                                                oIsoWriter.WriteStartElement("Tp")
                                                oIsoWriter.WriteString("IBS")
                                                'END Tp
                                                oIsoWriter.WriteEndElement()

                                                'Amt
                                                oIsoWriter.WriteStartElement("Amt")
                                                oIsoWriter.WriteStartAttribute("Ccy")
                                                oIsoWriter.WriteValue(sCurrency)
                                                oIsoWriter.WriteEndAttribute()
                                                oIsoWriter.WriteString(ConvertFromAmountToString(oPayment.MON_TransferredAmount, "", "."))
                                                'END Amt
                                                oIsoWriter.WriteEndElement()

                                                'END PrtryAmt
                                                oIsoWriter.WriteEndElement()

                                            End If

                                            'END AmtDtls
                                            oIsoWriter.WriteEndElement()

                                            ' -- Charges (when sender or split)
                                            If Not oPayment.MON_ChargesAmount = 0 Then
                                                ' Charges appear only when non-zero, and carry the
                                                ' charges currency rather than the Ntry currency.
                                                oIsoWriter.WriteStartElement("Chrgs")

                                                'Amt
                                                oIsoWriter.WriteStartElement("Amt")
                                                oIsoWriter.WriteStartAttribute("Ccy")
                                                oIsoWriter.WriteValue(oPayment.MON_ChargesCurrency)
                                                oIsoWriter.WriteEndAttribute()
                                                oIsoWriter.WriteString(ConvertFromAmountToString(oPayment.MON_ChargesAmount, "", "."))
                                                'END Amt
                                                oIsoWriter.WriteEndElement()

                                                'END Chrgs
                                                oIsoWriter.WriteEndElement()

                                            End If

                                            'RltdPties
                                            oIsoWriter.WriteStartElement("RltdPties")

                                            ' Dbtr is written when the payment has a name or any
                                            ' address part on the E_ side. The I_ fields fill Cdtr
                                            ' the same way, for credit and debit entries alike.
                                            bAddressPresent = False
                                            If Not EmptyString(oPayment.E_Name) Then
                                                bAddressPresent = True
                                            Else
                                                If Not EmptyString(oPayment.E_Adr1) Then
                                                    bAddressPresent = True
                                                Else
                                                    If Not EmptyString(oPayment.E_Adr2) Then
                                                        bAddressPresent = True
                                                    Else
                                                        If Not EmptyString(oPayment.E_Adr3) Then
                                                            bAddressPresent = True
                                                        Else
                                                            If Not EmptyString(oPayment.E_City) Then
                                                                bAddressPresent = True
                                                            Else
                                                                If Not EmptyString(oPayment.E_Zip) Then
                                                                    bAddressPresent = True
                                                                Else
                                                                    If Not EmptyString(oPayment.E_CountryCode) Then
                                                                        bAddressPresent = True
                                                                    Else
                                                                        bAddressPresent = False
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            If bAddressPresent Then
                                                'Dbtr
                                                oIsoWriter.WriteStartElement("Dbtr")

                                                If Not EmptyString(oPayment.E_Name) Then
                                                    oIsoWriter.WriteStartElement("Nm")
                                                    ' Name and address values are trimmed but not passed
                                                    ' through the ISO 20022 character check.
                                                    oIsoWriter.WriteString(oPayment.E_Name.Trim)
                                                    'END Nm
                                                    oIsoWriter.WriteEndElement()
                                                    bAddressPresent = True
                                                End If

                                                ' The flag is recomputed without the name, so
                                                ' PstlAdr appears only when an address part exists.
                                                ' A name alone gives a Dbtr with just Nm.
                                                bAddressPresent = False
                                                If Not EmptyString(oPayment.E_Adr1) Then
                                                    bAddressPresent = True
                                                Else
                                                    If Not EmptyString(oPayment.E_Adr2) Then
                                                        bAddressPresent = True
                                                    Else
                                                        If Not EmptyString(oPayment.E_Adr3) Then
                                                            bAddressPresent = True
                                                        Else
                                                            If Not EmptyString(oPayment.E_City) Then
                                                                bAddressPresent = True
                                                            Else
                                                                If Not EmptyString(oPayment.E_Zip) Then
                                                                    bAddressPresent = True
                                                                Else
                                                                    If Not EmptyString(oPayment.E_CountryCode) Then
                                                                        bAddressPresent = True
                                                                    Else
                                                                        bAddressPresent = False
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                                If bAddressPresent Then

                                                    'PstlAdr
                                                    oIsoWriter.WriteStartElement("PstlAdr")

                                                    ' Postcode, town and country come first, then up to
                                                    ' three AdrLine elements, in this fixed order.
                                                    If Not EmptyString(oPayment.E_Zip) Then
                                                        'PstCd
                                                        oIsoWriter.WriteStartElement("PstCd")
                                                        oIsoWriter.WriteString(oPayment.E_Zip.Trim)
                                                        'PstCd
                                                        oIsoWriter.WriteEndElement()
                                                    End If

                                                    If Not EmptyString(oPayment.E_City) Then
                                                        'TwnNm
                                                        oIsoWriter.WriteStartElement("TwnNm")
                                                        oIsoWriter.WriteString(oPayment.E_City.Trim)
                                                        'END TwnNm
                                                        oIsoWriter.WriteEndElement()
                                                    End If

                                                    If Not EmptyString(oPayment.E_CountryCode) Then
                                                        'Ctry
                                                        oIsoWriter.WriteStartElement("Ctry")
                                                        oIsoWriter.WriteString(oPayment.E_CountryCode.Trim)
                                                        'END Ctry
                                                        oIsoWriter.WriteEndElement()
                                                    End If

                                                    If Not EmptyString(oPayment.E_Adr1) Then
                                                        'AdrLine
                                                        oIsoWriter.WriteStartElement("AdrLine")
                                                        oIsoWriter.WriteString(oPayment.E_Adr1.Trim)
                                                        'END AdrLine
                                                        oIsoWriter.WriteEndElement()
                                                    End If

                                                    If Not EmptyString(oPayment.E_Adr2) Then
                                                        'AdrLine
                                                        oIsoWriter.WriteStartElement("AdrLine")
                                                        oIsoWriter.WriteString(oPayment.E_Adr2.Trim)
                                                        'END AdrLine
                                                        oIsoWriter.WriteEndElement()
                                                    End If

                                                    If Not EmptyString(oPayment.E_Adr3) Then
                                                        'AdrLine
                                                        oIsoWriter.WriteStartElement("AdrLine")
                                                        oIsoWriter.WriteString(oPayment.E_Adr3.Trim)
                                                        'END AdrLine
                                                        oIsoWriter.WriteEndElement()
                                                    End If

                                                    'END PstlAdr
                                                    oIsoWriter.WriteEndElement()

                                                End If

                                                'Dbtr
                                                oIsoWriter.WriteEndElement()

                                            End If


                                            ' The account is always written under Othr; only the
                                            ' scheme code switches.
                                            If Not EmptyString(oPayment.E_Account) Then

                                                'DbtrAcct
                                                oIsoWriter.WriteStartElement("DbtrAcct")

                                                'Id
                                                oIsoWriter.WriteStartElement("Id")

                                                'Othr
                                                oIsoWriter.WriteStartElement("Othr")

                                                'Id
                                                oIsoWriter.WriteStartElement("Id")
                                                oIsoWriter.WriteString(oPayment.E_Account.Trim)
                                                'END Id
                                                oIsoWriter.WriteEndElement()

                                                'START SchmeNm
                                                oIsoWriter.WriteStartElement("SchmeNm")

                                                'START Cd
                                                oIsoWriter.WriteStartElement("Cd")
                                                ' Any IsIBANNumber result other than TristateFalse,
                                                ' including TristateUseDefault, counts as IBAN.
                                                If IsIBANNumber(oPayment.E_Account, False, False, "") <> Scripting.Tristate.TristateFalse Then
                                                    oIsoWriter.WriteString("IBAN")
                                                Else
                                                    oIsoWriter.WriteString("BBAN")
                                                End If
                                                'END Cd
                                                oIsoWriter.WriteEndElement()

                                                'END SchmeNm
                                                oIsoWriter.WriteEndElement()

                                                'END Othr
                                                oIsoWriter.WriteEndElement()

                                                'END Id
                                                oIsoWriter.WriteEndElement()

                                                'END DbtrAcct
                                                oIsoWriter.WriteEndElement()

                                            End If

                                            ' Same presence test as for the debtor, this time on
                                            ' the I_ fields.
                                            bAddressPresent = False
                                            If Not EmptyString(oPayment.I_Name) Then
                                                bAddressPresent = True
                                            Else
                                                If Not EmptyString(oPayment.I_Adr1) Then
                                                    bAddressPresent = True
                                                Else
                                                    If Not EmptyString(oPayment.I_Adr2) Then
                                                        bAddressPresent = True
                                                    Else
                                                        If Not EmptyString(oPayment.I_Adr3) Then
                                                            bAddressPresent = True
                                                        Else
                                                            If Not EmptyString(oPayment.I_City) Then
                                                                bAddressPresent = True
                                                            Else
                                                                If Not EmptyString(oPayment.I_Zip) Then
                                                                    bAddressPresent = True
                                                                Else
                                                                    If Not EmptyString(oPayment.I_CountryCode) Then
                                                                        bAddressPresent = True
                                                                    Else
                                                                        bAddressPresent = False
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If


                                            If bAddressPresent Then

                                                'Cdtr
                                                oIsoWriter.WriteStartElement("Cdtr")

                                                If Not EmptyString(oPayment.I_Name) Then

                                                    'Nm
                                                    oIsoWriter.WriteStartElement("Nm")
                                                    oIsoWriter.WriteString(oPayment.I_Name.Trim)
                                                    'Nm
                                                    oIsoWriter.WriteEndElement()
                                                    bAddressPresent = True
                                                End If

                                                bAddressPresent = False
                                                If Not EmptyString(oPayment.I_Adr1) Then
                                                    bAddressPresent = True
                                                Else
                                                    If Not EmptyString(oPayment.I_Adr2) Then
                                                        bAddressPresent = True
                                                    Else
                                                        If Not EmptyString(oPayment.I_Adr3) Then
                                                            bAddressPresent = True
                                                        Else
                                                            If Not EmptyString(oPayment.I_City) Then
                                                                bAddressPresent = True
                                                            Else
                                                                If Not EmptyString(oPayment.I_Zip) Then
                                                                    bAddressPresent = True
                                                                Else
                                                                    If Not EmptyString(oPayment.I_CountryCode) Then
                                                                        bAddressPresent = True
                                                                    Else
                                                                        bAddressPresent = False
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                                If bAddressPresent Then

                                                    'PstlAdr
                                                    oIsoWriter.WriteStartElement("PstlAdr")

                                                    If Not EmptyString(oPayment.I_Zip) Then
                                                        'PstCd
                                                        oIsoWriter.WriteStartElement("PstCd")
                                                        oIsoWriter.WriteString(oPayment.I_Zip.Trim)
                                                        'END PstCd
                                                        oIsoWriter.WriteEndElement()
                                                    End If

                                                    If Not EmptyString(oPayment.I_City) Then
                                                        'TwnNm
                                                        oIsoWriter.WriteStartElement("TwnNm")
                                                        oIsoWriter.WriteString(oPayment.I_City.Trim)
                                                        'END TwnNm
                                                        oIsoWriter.WriteEndElement()
                                                    End If

                                                    If Not EmptyString(oPayment.I_CountryCode) Then
                                                        'Ctry
                                                        oIsoWriter.WriteStartElement("Ctry")
                                                        oIsoWriter.WriteString(oPayment.I_CountryCode.Trim)
                                                        'END Ctry
                                                        oIsoWriter.WriteEndElement()
                                                    End If

                                                    If Not EmptyString(oPayment.I_Adr1) Then
                                                        'AdrLine
                                                        oIsoWriter.WriteStartElement("AdrLine")
                                                        oIsoWriter.WriteString(oPayment.I_Adr1.Trim)
                                                        'END AdrLine
                                                        oIsoWriter.WriteEndElement()
                                                    End If

                                                    If Not EmptyString(oPayment.I_Adr2) Then
                                                        'AdrLine
                                                        oIsoWriter.WriteStartElement("AdrLine")
                                                        oIsoWriter.WriteString(oPayment.I_Adr2.Trim)
                                                        'END AdrLine
                                                        oIsoWriter.WriteEndElement()
                                                    End If

                                                    If Not EmptyString(oPayment.I_Adr3) Then
                                                        'AdrLine
                                                        oIsoWriter.WriteStartElement("AdrLine")
                                                        oIsoWriter.WriteString(oPayment.I_Adr3.Trim)
                                                        'END AdrLine
                                                        oIsoWriter.WriteEndElement()
                                                    End If

                                                    'END PstlAdr
                                                    oIsoWriter.WriteEndElement()

                                                End If

                                                'END Cdtr
                                                oIsoWriter.WriteEndElement()

                                            End If

                                            ' CdtrAcct uses the receiving account that the Ntfctn
                                            ' Acct also shows, trimmed, with the same scheme rule
                                            ' as DbtrAcct.
                                            If Not EmptyString(oPayment.I_Account) Then

                                                'CdtrAcct
                                                oIsoWriter.WriteStartElement("CdtrAcct")

                                                'Id
                                                oIsoWriter.WriteStartElement("Id")

                                                'Othr
                                                oIsoWriter.WriteStartElement("Othr")

                                                'START Id
                                                oIsoWriter.WriteStartElement("Id")
                                                oIsoWriter.WriteString(oPayment.I_Account.Trim)
                                                'END Id
                                                oIsoWriter.WriteEndElement()

                                                'START SchmeNm
                                                oIsoWriter.WriteStartElement("SchmeNm")

                                                'START Cd
                                                oIsoWriter.WriteStartElement("Cd")

                                                If IsIBANNumber(oPayment.I_Account, False, False, "") <> Scripting.Tristate.TristateFalse Then
                                                    oIsoWriter.WriteString("IBAN")
                                                Else
                                                    oIsoWriter.WriteString("BBAN")
                                                End If

                                                'END Cd
                                                oIsoWriter.WriteEndElement()

                                                'END SchmeNm
                                                oIsoWriter.WriteEndElement()

                                                'END Othr
                                                oIsoWriter.WriteEndElement()

                                                'END Id
                                                oIsoWriter.WriteEndElement()

                                                'END CdtrAcct
                                                oIsoWriter.WriteEndElement()
                                            End If

                                            'END RltdPties
                                            oIsoWriter.WriteEndElement()

                                            ' RltdAgt is written when the BIC, name, first address
                                            ' line or country of the payment's bank is present.
                                            ' The second and third address lines alone do not
                                            ' trigger it.
                                            If oPayment.BANK_SWIFTCode <> "" Or oPayment.BANK_Name <> "" Or oPayment.BANK_Adr1 <> "" Or oPayment.BANK_CountryCode <> "" Then

                                                'START RltdAgents
                                                oIsoWriter.WriteStartElement("RltdAgt")

                                                'Start DbtrAgt
                                                oIsoWriter.WriteStartElement("DbtrAgt")

                                                'START FinInstnId
                                                oIsoWriter.WriteStartElement("FinInstnId")

                                                'BIC
                                                If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                                    oIsoWriter.WriteStartElement("BIC")
                                                    oIsoWriter.WriteString(oPayment.BANK_SWIFTCode)
                                                    'END BIC
                                                    oIsoWriter.WriteEndElement()
                                                End If

                                                'Nm
                                                If Not EmptyString(oPayment.BANK_Name) Then
                                                    oIsoWriter.WriteStartElement("Nm")
                                                    oIsoWriter.WriteString(oPayment.BANK_Name)
                                                    'END Nm
                                                    oIsoWriter.WriteEndElement()
                                                End If

                                                'PstlAdr
                                                oIsoWriter.WriteStartElement("PstlAdr")

                                                ' PstlAdr is always opened inside FinInstnId, so it
                                                ' is empty when only a BIC or name is present.
                                                ' Values here are written without trimming or
                                                ' character checks.
                                                If Not EmptyString(oPayment.BANK_CountryCode) Then
                                                    'Ctry
                                                    oIsoWriter.WriteStartElement("Ctry")
                                                    oIsoWriter.WriteString(oPayment.BANK_CountryCode)
                                                    'END Ctry
                                                    oIsoWriter.WriteEndElement()
                                                End If

                                                If Not EmptyString(oPayment.BANK_Adr1) Then
                                                    'AdrLine
                                                    oIsoWriter.WriteStartElement("AdrLine")
                                                    oIsoWriter.WriteString(oPayment.BANK_Adr1)
                                                    'END AdrLine
                                                    oIsoWriter.WriteEndElement()
                                                End If

                                                If Not EmptyString(oPayment.BANK_Adr2) Then
                                                    'AdrLine
                                                    oIsoWriter.WriteStartElement("AdrLine")
                                                    oIsoWriter.WriteString(oPayment.BANK_Adr2)
                                                    'END AdrLine
                                                    oIsoWriter.WriteEndElement()
                                                End If

                                                If Not EmptyString(oPayment.BANK_Adr3) Then
                                                    'AdrLine
                                                    oIsoWriter.WriteStartElement("AdrLine")
                                                    oIsoWriter.WriteString(oPayment.BANK_Adr3)
                                                    'END AdrLine
                                                    oIsoWriter.WriteEndElement()
                                                End If

                                                'END PstlAdr
                                                oIsoWriter.WriteEndElement()

                                                'END FinInstnId
                                                oIsoWriter.WriteEndElement()

                                                'END DbtrAgt
                                                oIsoWriter.WriteEndElement()

                                                'END RltdAgt
                                                oIsoWriter.WriteEndElement()
                                            End If

                                            ' bAmountPresent is reused here to mean that RmtInf is
                                            ' not yet open. RmtInf opens with the first invoice
                                            ' whose MATCH_Final is set, and is closed after the
                                            ' loop only if it was opened.
                                            bAmountPresent = True

                                            For Each oInvoice In oPayment.Invoices
                                                '13.09.2012 - Changed test for credit notes
                                                If oInvoice.MATCH_Final Then
                                                    If bAmountPresent Then
                                                        oIsoWriter.WriteStartElement("RmtInf")
                                                        bAmountPresent = False
                                                    End If

                                                    oIsoWriter.WriteStartElement("Strd")

                                                    'START RfrdDocInf
                                                    oIsoWriter.WriteStartElement("RfrdDocInf")

                                                    'START Tp
                                                    oIsoWriter.WriteStartElement("Tp")

                                                    'START CdOrPrtry
                                                    oIsoWriter.WriteStartElement("CdOrPrtry")

                                                    'START CD
                                                    oIsoWriter.WriteStartElement("Cd")
                                                    ' The threshold counts zero and tiny negative
                                                    ' rounding values as invoices. An amount of 0 gives
                                                    ' CINV and RmtdAmt; -500 gives CREN and CdtNoteAmt,
                                                    ' with the amount written as 500.
                                                    If oInvoice.MON_InvoiceAmount > -0.000001 Then
                                                        oIsoWriter.WriteString("CINV")
                                                    Else
                                                        oIsoWriter.WriteString("CREN")
                                                    End If
                                                    'End Cd
                                                    oIsoWriter.WriteEndElement()

                                                    'END CdOrPrtry
                                                    oIsoWriter.WriteEndElement()

                                                    'END Tp
                                                    oIsoWriter.WriteEndElement()

                                                    'Number
                                                    'Can be max 35 characters in the element
                                                    oIsoWriter.WriteStartElement("Nb")
                                                    ' Open-invoice matches carry the client's no-match
                                                    ' account as their number; all other matches carry
                                                    ' MATCH_ID.
                                                    If oInvoice.MATCH_MatchType = BabelFiles.MatchType.OpenInvoice Then
                                                        oIsoWriter.WriteString(sNoMatchAccount)
                                                    Else
                                                        oIsoWriter.WriteString(oInvoice.MATCH_ID)
                                                    End If
                                                    'END Nb
                                                    oIsoWriter.WriteEndElement()

                                                    'END RfrdDocInf
                                                    oIsoWriter.WriteEndElement()

                                                    'START RfrdDocAmt
                                                    oIsoWriter.WriteStartElement("RfrdDocAmt")

                                                    If oInvoice.MON_InvoiceAmount > -0.000001 Then
                                                        'START RmtdAmt
                                                        oIsoWriter.WriteStartElement("RmtdAmt")
                                                    Else
                                                        'START CdtNoteAmt
                                                        oIsoWriter.WriteStartElement("CdtNoteAmt")
                                                    End If

                                                    oIsoWriter.WriteStartAttribute("Ccy")
                                                    oIsoWriter.WriteValue(sCurrency)
                                                    oIsoWriter.WriteEndAttribute()
                                                    ' Invoice amounts use the Ntry currency, not a
                                                    ' currency of their own.
                                                    oIsoWriter.WriteString(ConvertFromAmountToString(System.Math.Abs(oInvoice.MON_InvoiceAmount), "", "."))
                                                    'END RmtdAmt / CdtNoteAmt
                                                    oIsoWriter.WriteEndElement()

                                                    'END RfrdDocAmt
                                                    oIsoWriter.WriteEndElement()

                                                    'END Strd
                                                    oIsoWriter.WriteEndElement()
                                                End If
                                            Next 'oInvoice
                                            If Not bAmountPresent Then
                                                ' Closes RmtInf only when a final invoice opened it,
                                                ' so TxDtls without final invoices have no RmtInf.
                                                oIsoWriter.WriteEndElement() ' End RmtInf
                                            End If

                                            'END TxDtls
                                            oIsoWriter.WriteEndElement()

                                            ' Marking the payment as exported keeps later passes
                                            ' and later calls from writing it again, since every
                                            ' filter above requires Exported to be False.
                                            oPayment.Exported = True

                                        End If
                                    Next oPayment

                                    ' Marks are cleared after each pass so the next pass starts
                                    ' from unmarked payments. The loop stops once
                                    ' AllPaymentsMarkedAsExported reports true.
                                    oGroupPayments.RemoveSpecialMark()
                                    If oGroupPayments.AllPaymentsMarkedAsExported Then
                                        Exit For
                                    End If
                                Next iBDCount

                            End If
                        Next oBatch

                    End If

                    ' A babel file that contributed nothing has its message number cleared.
                    If bVismaIntegrator Then
                        If Not bFound Then
                            oBabel.EDI_MessageNo = ""
                        End If
                    End If

                Next oBabel

                ' Closes whatever is still open: the last NtryDtls and Ntry if an Ntry was
                ' started, then the last Ntfctn.
                If bWritten Then
                    If bTxDtlsCreated Then
                        'END NtryDtls
                        oIsoWriter.WriteEndElement()

                        'END Ntry
                        oIsoWriter.WriteEndElement()

                    End If

                    'END Ntfctn
                    oIsoWriter.WriteEndElement()

                End If

                'Close the Document tag
                oIsoWriter.Close()

            End Using

            If bWritten Then
                ' UBS gets the SIX namespace and schema location. Miderel eGateway gets neither
                ' the xsi declaration nor schemaLocation, and Swedbank gets no schemaLocation.
                If eBank = BabelFiles.Bank.UBS_Bank_Switzerland Then
                    sNamespace = "http://www.six-interbank-clearing.com/de/camt.054.001.02.ch.02.xsd"
                Else
                    sNamespace = "urn:iso:std:iso:20022:tech:xsd:camt.054.001.02"
                End If
                xXsi = "http://www.w3.org/2001/XMLSchema-instance"

                ' The attributes are added to the Document element only after all content exists.
                ' The elements themselves keep an empty namespace URI, so the unprefixed XPath
                ' below still finds them.
                oXMLElement.SetAttribute("xmlns", sNamespace)
                If Not eBank = BabelFiles.Bank.Miderel_eGateway Then
                    oXMLElement.SetAttribute("xmlns:xsi", xXsi)
                End If

                If Not eBank = BabelFiles.Bank.Swedbank And Not eBank = BabelFiles.Bank.Miderel_eGateway Then
                    If eBank = BabelFiles.Bank.UBS_Bank_Switzerland Then
                        oXMLElement.SetAttribute("schemaLocation", xXsi, "http://www.six-interbank-clearing.com/de/camt.054.001.02.ch.02.xsd  camt.054.001.02.ch.02.xsd")
                    Else
                        oXMLElement.SetAttribute("schemaLocation", xXsi, "urn:iso:std:iso:20022:tech:xsd:camt.054.001.02 camt.054.001.02.xsd")
                    End If

                End If
            End If

            ' Element references are dropped, but the document stays for the total pass and
            ' saving.
            xIntago = Nothing
            oXMLCdtDbtInd = Nothing
            oXMLNode2_TotalAmount = Nothing
            oXMLNode = Nothing
            oXMLElement = Nothing
            cNode = Nothing
            oXMLNodeList = Nothing

            If bWritten Then

                ' For each Ntry, the DOM pass sums the TxAmt amounts and inserts an Amt element
                ' before CdtDbtInd, giving the order NtryRef, Amt, CdtDbtInd.
                oXMLNodes = oXMLDocument.SelectNodes("/Document/BkToCstmrDbtCdtNtfctn/Ntfctn/Ntry")
                'Legg inn en ny tag her TOTAL AMOUNT

                For iBDCount = 0 To oXMLNodes.Count - 1
                    nDecimals = 0
                    TotalAmount = 0
                    sReference = ""

                    oXMLNodes2 = oXMLNodes.Item(iBDCount).SelectNodes("NtryDtls/TxDtls/AmtDtls/TxAmt/Amt")
                    For iCount = 0 To oXMLNodes2.Count - 1
                        ' Each written amount is multiplied by 100 before summing. The sum then
                        ' goes back through ConvertFromAmountToString, the function that formatted
                        ' the payment amounts. Texts "100.50" and "20.00" thus add up to 12050,
                        ' which is formatted like a payment amount of that size.
                        TotalAmount = TotalAmount + (Val(oXMLNodes2.Item(iCount).InnerText) * 100)
                        ' nDecimals counts the amounts read, so Ccy comes from the first TxAmt
                        ' only. TxAmt elements in other currencies are still added into the same
                        ' total.
                        If nDecimals = 0 Then
                            sReference = oXMLNodes2.Item(iCount).Attributes.GetNamedItem("Ccy").Value
                        End If
                        nDecimals = nDecimals + 1
                    Next

                    'Add TotalAmount
                    oXMLCdtDbtInd = oXMLNodes.Item(iBDCount).SelectSingleNode("CdtDbtInd")
                    oXMLNode2_TotalAmount = oXMLDocument.CreateElement("Amt")
                    ' An Ntry without any TxAmt would get an Amt with no Ccy and a total of zero.
                    If Not EmptyString(sReference) Then
                        oXMLAttribute = oXMLDocument.CreateAttribute("Ccy")
                        oXMLAttribute.Value = sReference
                        oXMLNode2_TotalAmount.SetAttributeNode(oXMLAttribute)
                    End If

                    oXMLNode2_TotalAmount.InnerText = ConvertFromAmountToString(TotalAmount, "", ".")
                    ' Inserting before the located CdtDbtInd keeps the total directly after
                    ' NtryRef.
                    oXMLNodes.Item(iBDCount).InsertBefore(oXMLNode2_TotalAmount, oXMLCdtDbtInd)

                Next iBDCount
            End If

            ' StreamWriter given a path writes UTF-8 without a byte order mark and replaces any
            ' existing file. The declaration in OuterXml also says UTF-8.
            Using sw As New StreamWriter(sFILE_Name)
                sw.Write(oXMLDocument.OuterXml)
                sw.Close()
            End Using
            oXMLDocument = Nothing

            ' With nothing written, the file just saved is deleted, so an export without payments
            ' leaves no file.
            If bWritten = False Then
                oFs = New Scripting.FileSystemObjectClass
                oFs.DeleteFile(sFILE_Name, True)
            Else
                oFs = New Scripting.FileSystemObjectClass
                ' Schema validation runs only at run time, and only if camt.054.001.02.xsd is in
                ' the application folder.
                If RunTime() Then
                    If oFs.FileExists(My.Application.Info.DirectoryPath & "\camt.054.001.02.xsd") Then
                        XMLValidate(My.Application.Info.DirectoryPath & "\camt.054.001.02.xsd", "urn:iso:std:iso:20022:tech:xsd:camt.054.001.02", sFILE_Name, False, Nothing)
                    End If
                End If
                ' bValidationErrorExists, bValidationWarningExists and aValidationError are not
                ' local to this function; they are read here after XMLValidate. Errors or warnings
                ' throw error 35074 with all collected messages when the control level is above
                ' zero or outside run time. The saved file stays on disk in that case.
                If bValidationErrorExists Then
                    If enumValidationControlLevel > 0 Or Not RunTime() Then

                        For Each sReference In aValidationError
                            sTemp = sTemp & sReference & vbNewLine
                        Next sReference

                        Throw New Exception(LRS(35074, sTemp, sFILE_Name, Nothing))
                    End If
                Else
                    If bValidationWarningExists Then
                        If enumValidationControlLevel > 0 Or Not RunTime() Then
                            For Each sReference In aValidationError
                                sTemp = sTemp & sReference & vbNewLine
                            Next sReference

                            Throw New Exception(LRS(35074, sTemp, sFILE_Name, Nothing))
                        End If
                    End If
                End If
            End If

        Catch ex As Exception

            ' Every failure, including the Err.Raise checks, is wrapped together with the file
            ' name and oPayment, which is whichever payment the loops last reached.
            Throw New Payment.PaymentException("Function: WriteISO_Camt_054_001_02" & vbNewLine & ex.Message, ex, oPayment, "", sFILE_Name)

        Finally

            ' The database connection is closed whether the export succeeded or failed.
            If Not oDAL Is Nothing Then
                oDAL.Close()
                oDAL = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

            If Not xIntago Is Nothing Then
                xIntago = Nothing
            End If
            If Not oXMLCdtDbtInd Is Nothing Then
                oXMLCdtDbtInd = Nothing
            End If
            If Not oXMLNode2_TotalAmount Is Nothing Then
                oXMLNode2_TotalAmount = Nothing
            End If
            If Not oXMLElement Is Nothing Then
                oXMLElement = Nothing
            End If
            If Not oXMLNode Is Nothing Then
                oXMLNode = Nothing
            End If
            If Not cNode Is Nothing Then
                cNode = Nothing
            End If
            If Not oXMLDocument Is Nothing Then
                oXMLDocument = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Reached only when no exception was thrown, so the function's result is always True.
        WriteOLDBAMA_CAMT_054_001_02 = True

    End Function

End Module
