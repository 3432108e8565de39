' Builds a camt.054.001.02 debit/credit notification XML file from the payments held in a
' BabelFiles collection and writes it to sFILE_Name. One XmlWriter appends GrpHdr once, then one
' Ntfctn per account change, one Ntry per group of payments that GroupPayments marks in a pass,
' and one TxDtls per payment. Outgoing formats and all other formats get different party and
' reference layouts. After the writer closes, a DOM pass inserts a summed Amt into each Ntry and
' namespace attributes are added. The file is then saved, and it is deleted when nothing was
' written or optionally checked against a schema. Written payments are flagged Exported, so later
' calls skip them, and every failure reaches the caller as a PaymentException.
Option Compare Text
Option Explicit On

Imports System.Xml

Partial Module WriteISO20022

    ''' <summary>
    ''' Returns True on success and never returns False. Every failure, including the Err.Raise
    ''' calls and the validation throws, is rethrown by the Catch block as a PaymentException. A
    ''' payment qualifies when its VB_FilenameOut_ID equals iVB_Format_ID and it is not yet
    ''' Exported. With bVB_MultiFiles set it must also pass the client and account filters built
    ''' from sVB_ClientNo and sVB_I_Account. iVB_Format_ID is also the key into the profile's
    ''' FileSetups. sSpecial switches a few value-specific tweaks, and eBank selects bank-specific
    ''' elements, literals and namespaces.
    ''' </summary>
    Function WriteISO_CAMT_054_001_02(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef sFILE_Name As String, ByRef iVB_Format_ID As Integer, ByRef sVB_I_Account As String, ByRef sVB_AdditionalID As String, ByRef sVB_CompanyNo As String, ByRef sVB_Branch As String, ByRef sVB_ClientNo As String, ByRef sSpecial As String, ByRef eBank As BabelFiles.Bank) As Boolean

        ' Write content of oBabelFiles to a camt.054.001.02 XML file
        Dim oBabel As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim oFilesetup As FileSetup
        ' After the account lookup ends with Exit For, this still points at the client that owns
        ' the account. The reporting name, company number and division are read from it further
        ' down, so the lookup must run before those reads.
        Dim oClient As Client
        Dim oAccount As Account

        Dim oXMLDocument As XmlDocument
        Dim xmlDeclaration As XmlDeclaration
        Dim oRoot As XmlElement
        Dim oMessage As XmlElement
        Dim oEntity As XmlElement
        Dim xmlSingleNode3 As XmlElement
        Dim xmlSingleNode2 As XmlElement

        Dim fs As Scripting.FileSystemObject
        Dim sDummy As String
        Dim bWriteFile As Boolean
        Dim bCompanyInfoWritten As Boolean ' We only write the Company info once. At the start of file.
        Dim sCountryCode As String
        Dim nReturn As BabelFiles.CountryName
        Dim dNewMsgNo As Double
        ' Holds the GrpHdr message reference. It is set only when GrpHdr is written and never
        ' cleared afterwards, so it keeps seeding generated Ntfctn Ids and NtryRefs for every
        ' later batch and BabelFile in the same call.
        Dim sTmp As String
        Dim dNumericPart As Double
        Dim sNonNumericPart As String
        Dim bWriteStatement As Boolean
        ' Currency written on every amount of the current entry: the payment's invoice currency,
        ' or the account currency when the payment has none.
        Dim sCurrency As String
        Dim bIsZenmeTro As Boolean
        Dim dAmountSum As Double
        Dim oDal As DAL

        Dim xmlNodeListAmount1 As XmlNodeList
        Dim xmlNodeList As XmlNodeList
        Dim xmlNodeListAmount As XmlNodeList
        Dim xmlAttribute As XmlAttribute
        Dim sBankFormingDocument As String
        Dim sW3URL As String
        Dim sTmpString3 As String
        Dim oGroupPayments As GroupPayments
        Dim bBatchHasBeenExported As Boolean
        Dim bExportoBabel As Boolean
        Dim bCorrectAccount As Boolean
        Dim lRecordNo As Long = 0
        ' Counts exported batches within the current BabelFile. It is reset for each BabelFile and
        ' padded to five digits inside generated Ntfctn Ids and NtryRefs, which keeps those ids
        ' distinct between batches of one file.
        Dim lOperationNo As Long = 0
        Dim bAccountHasBeenFound As Boolean = False
        Dim bClientHasBeenFound As Boolean = False
        ' Account of the last payment for which the client lookup ran. A payment on the same
        ' I_Account reuses the currency, BIC, country, control level and reporting identity found
        ' earlier instead of searching the profile again. A different account triggers a new
        ' lookup and a new Ntfctn.
        Dim sOldAccountNo As String = ""
        Dim bDoNotExport As Boolean
        Dim bAdjustForSchemaValidation As Boolean
        Dim bSEBIntegratorActive As Boolean = False
        Dim bZENMETROIntegratorActive As Boolean = False
        Dim bVismaIntegratorActive As Boolean = False
        ' Per-client control level taken from the matched client's ValidationLevel. Any value
        ' above 0 makes invalid IBANs go to the error array and makes schema validation findings
        ' stop the export.
        Dim eClientControlLevel As BabelFiles.ControlLevel = BabelFiles.ControlLevel.NormalControl
        Dim lCounter As Long = 0
        Dim iAmountCounter As Int64 = 0
        Dim sTmpString As String
        Dim retValue As Integer
        Dim sInvoiceNo As String
        Dim bInvoices As Boolean
        Dim sError As String = ""
        Dim sReportingCompanyIdentifier As String = ""
        Dim sReportingDivision As String = ""
        Dim sReportingCompanyName As String = ""
        Dim sCompanyLevel As String = ""
        Dim sCompanyIdentifier As String = ""
        Dim sCompanyDivision As String = ""
        Dim sDbtrAcctCcy As String = ""
        Dim sDbtrAcctSvcr As String = ""
        ' Company number and division read from FileSetups.Item(iVB_Format_ID) once the account is
        ' found. When non-empty they override the reporting identifier and division chosen from
        ' the client or the profile.
        Dim sTmpMsgNo As String = ""
        Dim sTmp2 As String = ""
        Dim bISORemoveBICInSEPA As Boolean
        Dim iNoOfStmtPerFile As Integer
        Dim iStmtCounter As Integer
        ' True means the next written payment must open a new Ntfctn. It starts True so that the
        ' first written payment opens one, and it is set again on every account change and when
        ' the per-Ntfctn payment ceiling is passed.
        Dim bNewFileAfterStmt As Boolean = True
        ' Set True at the start of every grouping pass, so the first payment written in that pass
        ' opens a new Ntry. Later payments of the same pass only add a TxDtls inside that Ntry's
        ' NtryDtls.
        Dim bNewPayment As Boolean = True
        ' Tracks whether an Ntry with an open NtryDtls is on the writer. Each of the three closing
        ' points (before the next Ntry, before a new Ntfctn, after the last BabelFile) relies on
        ' it to close the pair exactly once.
        Dim bNtryOpen As Boolean = False
        Dim sTmpMessageIdentification As String
        Dim bTemp As Boolean
        ' In the Ntry total pass this counts how many amounts were read. It is not an amount; only
        ' the count lets the first Amt's currency be taken.
        Dim dControlAmount As Double
        Dim bNegativeInvoice As Boolean
        ' Direction of the current BabelFile's format: Outgoing selects the outgoing TxDtls layout
        ' and /DEBT/. Incoming, OutgoingAndIncoming and Unknown share the other layout, and they
        ' differ only in AddtlInf and in how CdtDbtInd is derived.
        Dim eTypeOfTransaction As BabelFiles.TypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Unknown
        Dim sPaymentType As String
        Dim bDelieveredFromAccSys As Boolean
        Dim bPaymentOut As Boolean
        ' Running transaction number written as MsgId for Miderel_eGateway in the non-outgoing
        ' layout. It is never reset, so the numbering runs across the whole file and starts at 1.
        Dim lLocalNo As Long = 0

        Try
            If IsThisSEBIntegrator() Then
                bSEBIntegratorActive = True
            End If

            ' Either integrator check turns on the fallbacks that fill an empty reporting name,
            ' identifier or division from the profile and the file setups before the mandatory
            ' checks run.
            If IsThisZENMETROIntegrator() Or IsThisDNBXMLIntegrator() Then
                bZENMETROIntegratorActive = True
            End If

            ' When this flag is set the GrpHdr MsgId is not shifted by the client's MsgID offset.
            ' Without a batch reference, Ntfctn Id and NtryRef are written empty instead of
            ' generated. BabelFiles that exported nothing get their EDI_MessageNo cleared.
            bVismaIntegratorActive = IsThisVismaIntegrator()

            ' Starting level until an account lookup maps the client's ValidationLevel. If no
            ' account is ever matched, invalid IBANs are not logged and validation findings only
            ' throw when RunTime() is false.
            eClientControlLevel = BabelFiles.ControlLevel.NoControl
            ' Ceiling on payments per Ntfctn. iStmtCounter counts written payments, and passing
            ' 9999 forces a new Ntfctn and restarts the count at 1.
            iNoOfStmtPerFile = 9999
            iStmtCounter = 0

            ' GroupPayments decides which payments share one Ntry. In each pass it marks a group
            ' with SpecialMark, only marked payments are written, and the marks are removed
            ' afterwards. The positional switches below are interpreted inside GroupPayments.
            oGroupPayments = New GroupPayments
            oGroupPayments.GroupCrossBorderPayments = True
            With oGroupPayments
                .SetGroupingParameters(True, True, True, True, True, True, True, False, False)
            End With
            oXMLDocument = New XmlDocument

            oXMLDocument.PreserveWhitespace = True
            ' The declaration states UTF-8. The StreamWriter used at the end writes UTF-8 by
            ' default, so the declared encoding and the written encoding agree.
            xmlDeclaration = oXMLDocument.CreateXmlDeclaration("1.0", "UTF-8", "yes")

            ' Avoiding hardcoding of version
            sTmpString3 = Replace(FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\valdeNia.dll").ProductVersion, ".0.", ".", , , vbTextCompare)

            oMessage = oXMLDocument.CreateElement("Document")
            ' DocumentElement is still Nothing here, so InsertBefore with a null reference node
            ' simply appends the declaration. Appending the root element only afterwards keeps the
            ' declaration first in the saved document.
            oXMLDocument.InsertBefore(xmlDeclaration, oXMLDocument.DocumentElement)
            oXMLDocument.AppendChild(oMessage)

            ' Elements are created without a namespace. The xmlns attribute added at the end is
            ' only an attribute in the DOM, which is why the later XPath can address
            ' Document/BkToCstmrDbtCdtNtfctn/Ntfctn/Ntry without a namespace manager.
            oEntity = oXMLDocument.CreateElement("BkToCstmrDbtCdtNtfctn")

            oMessage.AppendChild(oEntity)

            ' The writer from AppendChild builds the children of BkToCstmrDbtCdtNtfctn. Its output
            ' is committed to the DOM when the writer is closed, so the Ntry totals and namespace
            ' attributes must come after this block. Every WriteStartElement below needs a
            ' matching WriteEndElement on the same path, or the nesting of all later elements
            ' shifts.
            Using xmlW5 As XmlWriter = oEntity.CreateNavigator().AppendChild()

                For Each oBabel In oBabelFiles

                    ' The transaction direction is looked up per BabelFile only when a profile is
                    ' in use. Otherwise eTypeOfTransaction keeps the value left by the previous
                    ' BabelFile, which is Unknown for the first one.
                    If oBabel.VB_ProfileInUse Then
                        ' Find out what kind of file we're writing; Outgoing, incoming or both ways
                        If Not oDal Is Nothing Then
                            oDal.Close()
                        End If
                        oDal = New DAL
                        oDal.TypeOfDB = DAL.DatabaseType.BBDB
                        ' A failed connection throws with the DAL's own message, and the Catch
                        ' block wraps it into a PaymentException.
                        If Not oDal.ConnectToDB() Then
                            Throw New System.Exception(oDal.ErrorMessage)
                        End If

                        eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Unknown
                        ' Joins FileSetup to Format on Format_ID for this BabelFile's
                        ' VB_FileSetupID. It reads whether that format is an outgoing payment
                        ' format and whether it is delivered from an accounting system.
                        sPaymentType = "SELECT PaymentOut, FromAccountingSystem FROM Format F, FileSetup Fi WHERE FI.Format_ID = F.Format_ID AND FI.Filesetup_ID = " & oBabel.VB_FileSetupID.ToString

                        oDal.SQL = sPaymentType

                        If oDal.Reader_Execute(-1) Then
                            If oDal.Reader_HasRows Then
                                ' Only the first row is read: PaymentOut True gives Outgoing and
                                ' False gives Incoming. When no rows come back the type stays
                                ' Unknown, which is written like incoming except that GrpHdr gets
                                ' no AddtlInf marker.
                                While oDal.Reader_ReadRecord()
                                    bDelieveredFromAccSys = CBool(oDal.Reader_GetString("FromAccountingSystem", True))
                                    bPaymentOut = CBool(oDal.Reader_GetString("PaymentOut", True))
                                    If bPaymentOut Then
                                        eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Outgoing
                                    Else
                                        eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Incoming
                                    End If
                                    Exit While 'Only support one paymenttype per company/filesetup
                                End While
                                ' Only when the query returned rows, an import that was itself
                                ' camt.053 or camt.054 overrides the database answer with
                                ' OutgoingAndIncoming. That type writes no AddtlInf, uses the
                                ' non-outgoing TxDtls layout, and sets CdtDbtInd from the amount
                                ' sign alone.
                                If oBabel.ImportFormat = BabelFiles.FileType.Camt053 Or oBabel.ImportFormat = BabelFiles.FileType.Camt054 Then
                                    eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_OutgoingAndIncoming
                                End If
                            End If
                        End If
                    End If

                    ' Pre-scan that decides whether this BabelFile holds at least one payment for
                    ' this output. Both loops stop at the first qualifying payment, and only a
                    ' positive result lets the BabelFile be walked again below.
                    bBatchHasBeenExported = False
                    For Each oBatch In oBabel.Batches
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                                If Not bVB_MultiFiles Then
                                    bBatchHasBeenExported = True
                                Else
                                    ' The multi-file client filter needs equal client numbers, so
                                    ' an empty client number qualifies only when sVB_ClientNo is
                                    ' empty too. A matching account also qualifies the payment,
                                    ' but in this pre-scan an account mismatch does not undo a
                                    ' client match.
                                    If oPayment.VB_ClientNo = sVB_ClientNo Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                bBatchHasBeenExported = True
                                            End If
                                        Else
                                            bBatchHasBeenExported = True
                                        End If
                                        If sVB_I_Account <> "" Then
                                            If oPayment.I_Account = sVB_I_Account Then
                                                bBatchHasBeenExported = True
                                            Else
                                                bCorrectAccount = False
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            If bBatchHasBeenExported Then
                                Exit For 'We only need one payment if the batch is to be exported
                            End If
                        Next oPayment
                        If bBatchHasBeenExported Then
                            Exit For 'We only need one payment if the batch is to be exported
                        End If
                    Next oBatch

                    ' Only BabelFiles that passed the pre-scan are walked again batch by batch,
                    ' and lOperationNo restarts at 0 for each of them.
                    If bBatchHasBeenExported Then
                        lOperationNo = 0
                        If oBabel.ImportFormat = BabelFiles.FileType.CREMUL Or oBabel.ImportFormat = BabelFiles.FileType.Camt054 Then
                            bDoNotExport = True
                        End If

                        ' Same qualification test as the pre-scan, now per batch. Batches without
                        ' a payment for this output produce no elements and do not advance
                        ' lOperationNo.
                        For Each oBatch In oBabel.Batches
                            bExportoBabel = False
                            For Each oPayment In oBatch.Payments
                                If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                                    If Not bVB_MultiFiles Then
                                        bExportoBabel = True
                                    Else
                                        'Set to True if
                                        '1) The payment has the same clientno, and the clientno has length > 0
                                        '2) None of the above is true
                                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                    bExportoBabel = True
                                                End If
                                            Else
                                                bExportoBabel = True
                                            End If
                                        End If
                                        If sVB_I_Account <> "" Then
                                            If oPayment.I_Account = sVB_I_Account Then
                                                bExportoBabel = True
                                            Else
                                                bCorrectAccount = False
                                            End If
                                        End If
                                    End If
                                End If
                                If bExportoBabel Then
                                    Exit For 'We only need one payment if the batch is to be exported
                                End If
                            Next oPayment

                            If bExportoBabel Then
                                ' Numbers exported batches for generated ids. Example: message
                                ' reference MSG1, BabelFile index 2 and the third batch give MSG1
                                ' + 0002 + 00003 = MSG1000200003, assuming PadLeft pads with zeros
                                ' to the given width.
                                lOperationNo = lOperationNo + 1
                                lRecordNo = 0
                                sError = ""

                                ' Grouping passes: each pass marks one group, writes its
                                ' qualifying payments and clears the marks. The loop is bounded by
                                ' Payments.Count and ends early once GroupPayments reports every
                                ' payment exported.
                                For lCounter = 1 To oBatch.Payments.Count

                                    ' Resetting this flag makes the first payment written in this
                                    ' pass open a new Ntry, so one group of payments ends up in
                                    ' one Ntry.
                                    bNewPayment = True
                                    lRecordNo = 0
                                    sError = ""

                                    ' Points GroupPayments at this batch and marks the next set of
                                    ' payments that belong together. Only payments that carry
                                    ' SpecialMark after this call are written in this pass.
                                    oGroupPayments.Batch = oBatch : oGroupPayments.MarkIdenticalPayments(False)

                                    ' For this sSpecial value a full garbage collection is forced
                                    ' once per grouping pass.
                                    If sSpecial = "VALROBEX_UTBYTTE" Then
                                        System.GC.Collect()
                                    End If

                                    For Each oPayment In oBatch.Payments
                                        ' Qualification is recomputed for each payment. Unlike the
                                        ' pre-scan, a non-empty sVB_I_Account decides alone here:
                                        ' a matching account qualifies even with a different
                                        ' client number, and a different account disqualifies even
                                        ' with a matching client. Example: with filter client A
                                        ' and account 123, a payment of client B on account 123 is
                                        ' written.
                                        bCorrectAccount = False
                                        If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                                            If Not bVB_MultiFiles Then
                                                bCorrectAccount = True
                                            Else
                                                'Set to True if
                                                '1) The payment has the same clientno, and the clientno has length > 0
                                                '2) None of the above is true
                                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                            bCorrectAccount = True
                                                        End If
                                                    Else
                                                        bCorrectAccount = True
                                                    End If
                                                End If
                                                If sVB_I_Account <> "" Then
                                                    If oPayment.I_Account = sVB_I_Account Then
                                                        bCorrectAccount = True
                                                    Else
                                                        bCorrectAccount = False
                                                    End If
                                                End If
                                            End If
                                        End If
                                        ' A qualifying payment is written only if the current pass
                                        ' marked it. The others wait for a later pass, or for the
                                        ' loop bound to end the passes.
                                        If bCorrectAccount Then
                                            If oPayment.SpecialMark Then
                                            Else
                                                bCorrectAccount = False
                                            End If
                                        End If

                                        If bCorrectAccount Then
                                            ' WE HAVE ONE RECORD
                                            sError = CreateStandardErrorText(oPayment, Nothing)
                                            lRecordNo = lRecordNo + 1

                                            sTmpMsgNo = ""
                                            sTmp2 = ""

                                            ' The client lookup runs only when the account differs
                                            ' from the previous payment's. Consecutive payments on
                                            ' one account keep the earlier results, including
                                            ' sDbtrAcctSvcr, which is not cleared here.
                                            If oPayment.I_Account <> sOldAccountNo Then
                                                bAccountHasBeenFound = False
                                                sCountryCode = ""

                                                If oPayment.VB_ProfileInUse Then
                                                    ' Searches every FileSetup and Client of the batch's
                                                    ' profile for an account equal to I_Account, or
                                                    ' whose trimmed ConvertedAccount equals it. On a
                                                    ' match the Exit For statements leave oClient and
                                                    ' oFilesetup pointing at the match, and the identity
                                                    ' code below relies on that.
                                                    For Each oFilesetup In oBatch.VB_Profile.FileSetups
                                                        For Each oClient In oFilesetup.Clients
                                                            ' Set as soon as any client is visited, match or
                                                            ' not. It only separates "the profile has clients
                                                            ' but none owns this account" from "the profile has
                                                            ' no clients at all".
                                                            bClientHasBeenFound = True
                                                            sDbtrAcctCcy = ""
                                                            For Each oAccount In oClient.Accounts
                                                                ' Recorded inside the account loop, so it changes
                                                                ' only when the profile has at least one account to
                                                                ' compare against.
                                                                sOldAccountNo = oPayment.I_Account
                                                                If oAccount.Account = oPayment.I_Account Then
                                                                    bAccountHasBeenFound = True
                                                                Else
                                                                    If Not EmptyString(oAccount.ConvertedAccount) And Trim(oAccount.ConvertedAccount) = oPayment.I_Account Then
                                                                        bAccountHasBeenFound = True
                                                                    End If
                                                                End If
                                                                If bAccountHasBeenFound Then
                                                                    ' From the matched account come the currency for
                                                                    ' Acct/Ccy and the default amount currency, the
                                                                    ' country code, and the servicer BIC written in
                                                                    ' Svcr.
                                                                    sDbtrAcctCcy = oAccount.CurrencyCode
                                                                    sCountryCode = oAccount.DebitAccountCountryCode
                                                                    sDbtrAcctSvcr = Trim(oAccount.SWIFTAddress)
                                                                    ' Do not find the country code from the swift code when it is already present
                                                                    If EmptyString(sCountryCode) Then
                                                                        sCountryCode = Mid(sDbtrAcctSvcr, 5, 2)
                                                                    End If
                                                                    ' MsgID_Variable is an offset added to the numeric
                                                                    ' part of EDI_MessageNo, or passed to
                                                                    ' CreateMessageReference; an empty value means 0.
                                                                    ' CDbl fails on non-numeric text, which ends the
                                                                    ' export with a PaymentException.
                                                                    If EmptyString(oClient.MsgID_Variable) Then
                                                                        dNewMsgNo = 0
                                                                    Else
                                                                        dNewMsgNo = CDbl(oClient.MsgID_Variable)
                                                                    End If
                                                                    ' Maps ValidationLevel 0, 2 and 4 to NoControl,
                                                                    ' NormalControl and TightControl. Any other value is
                                                                    ' treated as NoControl.
                                                                    Select Case oClient.ValidationLevel
                                                                        Case 0
                                                                            eClientControlLevel = BabelFiles.ControlLevel.NoControl
                                                                        Case 2
                                                                            eClientControlLevel = BabelFiles.ControlLevel.NormalControl
                                                                        Case 4
                                                                            eClientControlLevel = BabelFiles.ControlLevel.TightControl
                                                                        Case Else
                                                                            eClientControlLevel = BabelFiles.ControlLevel.NoControl
                                                                    End Select

                                                                    bAdjustForSchemaValidation = oClient.AdjustForSchemaValidation
                                                                    ' Parameter for not to write BIC in SEPA-XMLs
                                                                    bISORemoveBICInSEPA = oClient.ISORemoveBICInSEPA

                                                                    Exit For
                                                                End If
                                                            Next oAccount
                                                            If bAccountHasBeenFound Then
                                                                Exit For
                                                            End If
                                                        Next oClient
                                                        ' Once a setup holds the account, the company number
                                                        ' and division are read from the setup keyed by
                                                        ' iVB_Format_ID, not necessarily from the setup that
                                                        ' matched. If non-empty they later override the
                                                        ' reporting identifier and division chosen below.
                                                        If bAccountHasBeenFound Then
                                                            sTmpMsgNo = oBatch.VB_Profile.FileSetups.Item(iVB_Format_ID).CompanyNo.Trim
                                                            sTmp2 = oBatch.VB_Profile.FileSetups.Item(iVB_Format_ID).Division.Trim
                                                            Exit For
                                                        End If
                                                    Next oFilesetup

                                                    ' For IsZenmeTro banks the reporting identifier and
                                                    ' division come from the profile, or from the
                                                    ' matched client when both profile values are empty,
                                                    ' and an empty division falls back to the batch's
                                                    ' I_Branch. The company identifier, division and
                                                    ' level are filled from the client only when the
                                                    ' profile has its own values.
                                                    If IsZenmeTro(eBank) Then
                                                        sCompanyIdentifier = ""
                                                        sCompanyDivision = ""

                                                        sReportingCompanyIdentifier = oBatch.VB_Profile.CompanyNo
                                                        sReportingDivision = oBatch.VB_Profile.Division
                                                        If EmptyString(oBatch.VB_Profile.CompanyNo) And EmptyString(oBatch.VB_Profile.Division) And bAccountHasBeenFound Then
                                                            sReportingCompanyIdentifier = oClient.CompNo
                                                            sReportingDivision = oClient.Division
                                                        End If

                                                        If EmptyString(sReportingDivision) Then
                                                            sReportingDivision = oBatch.I_Branch
                                                        End If

                                                        sReportingCompanyName = oBatch.VB_Profile.CompanyName

                                                        If bAccountHasBeenFound Then
                                                            If EmptyString(oBatch.VB_Profile.CompanyNo) And EmptyString(oBatch.VB_Profile.Division) Then
                                                                sCompanyIdentifier = ""
                                                                sCompanyDivision = ""
                                                                sCompanyLevel = ""
                                                            Else
                                                                sCompanyIdentifier = oClient.CompNo
                                                                sCompanyDivision = oClient.Division
                                                                sCompanyLevel = oClient.Name.Trim
                                                            End If
                                                        End If
                                                    Else
                                                        ' All other
                                                        If bAccountHasBeenFound Then
                                                            ' For all other banks a matched client supplies the
                                                            ' filtered name, its number and its division. When
                                                            ' the profile has clients but none owns the account,
                                                            ' name and identifier are blanked, so the checks
                                                            ' below raise unless an override fills them. With no
                                                            ' clients at all, the profile's name and number are
                                                            ' used.
                                                            sReportingCompanyName = ValidateISO20022Characters(oClient.Name, "")
                                                            sReportingCompanyIdentifier = oClient.CompNo
                                                            sReportingDivision = oClient.Division
                                                        ElseIf bClientHasBeenFound Then
                                                            sReportingCompanyName = ""
                                                            sReportingCompanyIdentifier = ""
                                                        Else
                                                            sReportingCompanyName = ValidateISO20022Characters(oPayment.VB_Profile.CompanyName, "")
                                                            sReportingCompanyIdentifier = oPayment.VB_Profile.CompanyNo
                                                        End If
                                                    End If

                                                    ' Setup-level company number and division win over
                                                    ' every value chosen above.
                                                    If Not EmptyString(sTmpMsgNo) Then
                                                        sReportingCompanyIdentifier = sTmpMsgNo
                                                    End If

                                                    If Not EmptyString(sTmp2) Then
                                                        sReportingDivision = sTmp2
                                                    End If

                                                    ' Integrator fallbacks for fields that are still
                                                    ' empty: the profile name, the company number of
                                                    ' oFilesetup (the matched setup, or the last one
                                                    ' visited), and the division of the setup selected
                                                    ' by its FileSetupOut.
                                                    If bZENMETROIntegratorActive Then
                                                        If EmptyString(sReportingCompanyName) Then
                                                            sReportingCompanyName = ValidateISO20022Characters(oPayment.VB_Profile.CompanyName, "")
                                                        End If
                                                        If EmptyString(sReportingCompanyIdentifier) Then
                                                            sReportingCompanyIdentifier = oFilesetup.CompanyNo
                                                        End If
                                                        If EmptyString(sReportingDivision) Then
                                                            sReportingDivision = oBatch.VB_Profile.FileSetups.Item(oFilesetup.FileSetupOut).Division
                                                        End If
                                                    End If

                                                    ' A reporting name and a reporting identifier are
                                                    ' mandatory. Without them the export stops with
                                                    ' error 35072 or 35073, naming the account.
                                                    If EmptyString(sReportingCompanyName) Then
                                                        Err.Raise(35072, "WriteISO_Camt_054_001_02", LRS(35072, oPayment.I_Account, Nothing, Nothing) & vbCrLf & sError & vbCrLf & sError)
                                                    End If
                                                    If EmptyString(sReportingCompanyIdentifier) Then
                                                        Err.Raise(35073, "WriteISO_Camt_054_001_02", LRS(35073, oPayment.I_Account, Nothing, Nothing) & vbCrLf & sError & vbCrLf & sError)
                                                    End If
                                                End If

                                                ' An account change always starts a new Ntfctn for
                                                ' the next payment written.
                                                bNewFileAfterStmt = True
                                            End If

                                            ' These checks run for every payment, not only on an
                                            ' account change. The servicer BIC must have 8 or 11
                                            ' characters, the two BIC lengths. nReturn, the
                                            ' country later tested for Norway when the bank
                                            ' transaction code is chosen, comes from the
                                            ' two-letter country code when there is one and
                                            ' otherwise from the BIC.
                                            If EmptyString(sDbtrAcctSvcr) Then
                                                Err.Raise(15144, "WriteISO_Camt_054_001_02", LRS(15144, " ", Nothing, Nothing) & vbCrLf & sError & vbCrLf & sError)
                                            End If
                                            If Not (Len(sDbtrAcctSvcr) = 8) And Not (Len(sDbtrAcctSvcr) = 11) Then
                                                Err.Raise(15144, "WriteISO_Camt_054_001_02", LRS(15144, oPayment.BANK_I_SWIFTCode, Nothing, Nothing) & vbCrLf & sError & vbCrLf & sError)
                                            Else
                                                If Len(sCountryCode) = 2 Then
                                                    nReturn = FindCountryNameFromSWIFT(sCountryCode)
                                                Else
                                                    nReturn = FindCountryNameFromSWIFT(sDbtrAcctSvcr)
                                                End If
                                            End If

                                            ' The account currency must have three characters, as
                                            ' ISO currency codes do. Otherwise error 15144 is
                                            ' raised with the 15145 text naming the account.
                                            If Not (Len(sDbtrAcctCcy) = 3) Then
                                                Err.Raise(15144, "WriteISO_Camt_054_001_02", LRS(15145, oPayment.I_Account, Nothing, Nothing) & vbCrLf & sError & vbCrLf & sError)
                                            End If

                                            ' At least one payment is being written, so the
                                            ' closing elements are written, the Ntry totals are
                                            ' added and the file is kept instead of deleted.
                                            bWriteFile = True

                                            ' GrpHdr is written once per call, from the first
                                            ' written payment's BabelFile, client offset and
                                            ' reporting identity. Later BabelFiles with other
                                            ' message numbers or clients do not change it.
                                            If Not bCompanyInfoWritten Then
                                                xmlW5.WriteStartElement("GrpHdr")

                                                sTmp = ""
                                                ' When there is an EDI message number, its numeric
                                                ' part is raised by the client's offset, unless the
                                                ' integrator flag is set or the offset is 0.
                                                ' Example: if FindNumericPartOfString splits ABC100
                                                ' into ABC and 100, an offset of 5 gives ABC105.
                                                ' Without an EDI number, CreateMessageReference
                                                ' builds the reference from the BabelFile and the
                                                ' offset.
                                                If Not EmptyString(oBabel.EDI_MessageNo) Then
                                                    sTmp = ValidateISO20022Characters(oBabel.EDI_MessageNo, "EDI_MessageNo")

                                                    If Not bVismaIntegratorActive Then
                                                        If dNewMsgNo = 0 Then
                                                            ' do nothing
                                                        Else
                                                            If FindNumericPartOfString(sTmp, dNumericPart, sNonNumericPart) Then
                                                                dNumericPart = dNumericPart + dNewMsgNo
                                                                sTmp = sNonNumericPart & dNumericPart.ToString
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    ' Creating a MessageNo
                                                    sTmp = CreateMessageReference(oBabel, dNewMsgNo)
                                                End If

                                                ' MsgId is limited to 35 characters in ISO 20022, so
                                                ' Right keeps the last 35 characters, the end that
                                                ' holds the numeric part.
                                                sTmpString = Right(sTmp, 35)

                                                xmlW5.WriteStartElement("MsgId")
                                                xmlW5.WriteString(sTmpString)
                                                xmlW5.WriteEndElement() ' End MsgId

                                                'Construct element <CreDtTm> in <GrpHdr>
                                                sTmpString = ""
                                                ' Local time as yyyy-MM-ddTHH:mm:ss with no zone
                                                ' offset, the ISODateTime form shown in the example
                                                ' further down.
                                                sTmpString = Format(Now(), "yyyy-MM-dd")
                                                sTmpString = sTmpString & "T"
                                                sTmpString = sTmpString & Format(Now(), "HH") & ":" & Format(Now(), "mm") & ":" & Format(Now(), "ss")

                                                xmlW5.WriteStartElement("CreDtTm")
                                                xmlW5.WriteString(sTmpString)
                                                xmlW5.WriteEndElement() ' End CreDtTm

                                                'Construct element <MsgRcpt> in <GrpHdr>
                                                xmlW5.WriteStartElement("MsgRcpt")
                                                ' MsgRcpt carries two Othr ids: the trimmed
                                                ' reporting company identifier with scheme CUST,
                                                ' then the reporting division with scheme BANK, or a
                                                ' fixed literal in place of the division for
                                                ' Miderel_eGateway.
                                                xmlW5.WriteStartElement("Id")
                                                xmlW5.WriteStartElement("OrgId")
                                                xmlW5.WriteStartElement("Othr")
                                                xmlW5.WriteStartElement("Id")
                                                xmlW5.WriteString(sReportingCompanyIdentifier.Trim)
                                                xmlW5.WriteEndElement() 'END Id
                                                xmlW5.WriteStartElement("SchmeNm")
                                                xmlW5.WriteStartElement("Cd")
                                                xmlW5.WriteString("CUST")
                                                xmlW5.WriteEndElement() 'END Cd
                                                xmlW5.WriteEndElement() 'End SchmeNm
                                                xmlW5.WriteEndElement() ' End Othr
                                                xmlW5.WriteStartElement("Othr")
                                                xmlW5.WriteStartElement("Id")
                                                Select Case eBank
                                                    Case BabelFiles.Bank.Miderel_eGateway
                                                        xmlW5.WriteString("NORDEAPROD")
                                                    Case Else
                                                        xmlW5.WriteString(sReportingDivision.Trim)
                                                End Select
                                                xmlW5.WriteEndElement() 'END Id
                                                xmlW5.WriteStartElement("SchmeNm")
                                                xmlW5.WriteStartElement("Cd")
                                                xmlW5.WriteString("BANK")
                                                xmlW5.WriteEndElement() 'END Cd
                                                xmlW5.WriteEndElement() 'END SchmeNm
                                                xmlW5.WriteEndElement() 'End Othr
                                                xmlW5.WriteEndElement() 'END OrgId
                                                xmlW5.WriteEndElement() 'End Id
                                                xmlW5.WriteEndElement() 'End MsgRcpt

                                                ' Information about transaction type - debit/credit
                                                If eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Incoming Then
                                                    ' AddtlInf marks the file as /CRED/ for incoming
                                                    ' formats and /DEBT/ for outgoing ones. Both-ways
                                                    ' and unknown types write no AddtlInf.
                                                    xmlW5.WriteStartElement("AddtlInf")
                                                    xmlW5.WriteString("/CRED/")
                                                    xmlW5.WriteEndElement() ' End AddtlInf
                                                ElseIf eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Outgoing Then
                                                    xmlW5.WriteStartElement("AddtlInf")
                                                    xmlW5.WriteString("/DEBT/")
                                                    xmlW5.WriteEndElement() ' End AddtlInf
                                                Else
                                                    ' Not recognized - Not written to XML-file
                                                End If

                                                xmlW5.WriteEndElement() ' End GrpHdr
                                                bCompanyInfoWritten = True
                                            End If

                                            ' Counts written payments across the whole call, not
                                            ' Ntfctns. Exceeding 9999 forces a new Ntfctn and
                                            ' restarts the count at 1.
                                            iStmtCounter = iStmtCounter + 1

                                            If iStmtCounter > iNoOfStmtPerFile Then
                                                bNewFileAfterStmt = True
                                                iStmtCounter = 1
                                            End If

                                            ' Opening a new Ntfctn first closes the previous one.
                                            ' Because a payment was written there, an Ntry with
                                            ' its NtryDtls is taken to be open and is closed in
                                            ' the same step.
                                            If bNewFileAfterStmt Then
                                                If bWriteStatement Then
                                                    xmlW5.WriteEndElement() ' End NtryDtls
                                                    xmlW5.WriteEndElement() ' End Ntry
                                                    xmlW5.WriteEndElement() ' End Ntfctn

                                                    bNtryOpen = False
                                                End If

                                                bNewFileAfterStmt = False

                                                bWriteStatement = True
                                                xmlW5.WriteStartElement("Ntfctn")

                                                sTmpString = ""
                                                ' Ntfctn Id is the batch's own reference plus "-"
                                                ' and the payment index, so BATCH7 and index 12 give
                                                ' BATCH7-12. Otherwise, unless the integrator flag
                                                ' is set, it is the message reference plus the
                                                ' BabelFile index and the operation number. Right
                                                ' keeps at most the last 35 characters. With the
                                                ' integrator flag and no batch reference, Id is
                                                ' written empty.
                                                If Len(oBatch.REF_Own) > 0 And Not bIsZenmeTro Then
                                                    sTmpString = Right(ValidateISO20022Characters(Trim(oBatch.REF_Own) & "-" & oPayment.Index.ToString, ""), 35)
                                                Else
                                                    If bVismaIntegratorActive Then
                                                        ' Reference has to be unique, and this is connected to payments
                                                    Else
                                                        sTmpString = Right(sTmp & PadLeft(oBabel.Index.ToString, 4, "0") & PadLeft(lOperationNo.ToString, 5, "0"), 35)
                                                    End If
                                                End If

                                                xmlW5.WriteStartElement("Id")
                                                sTmpMessageIdentification = sTmpString
                                                xmlW5.WriteString(sTmpString)
                                                xmlW5.WriteEndElement() 'End Id

                                                ' <CreDtTm>  Type: ISODateTime, Example: 2001-12-17T09:30:47
                                                sTmpString = ""
                                                sTmpString = Format(Now(), "yyyy-MM-dd")
                                                sTmpString = sTmpString & "T"
                                                sTmpString = sTmpString & Format(Now(), "HH") & ":" & Format(Now(), "mm") & ":" & Format(Now(), "ss")

                                                xmlW5.WriteStartElement("CreDtTm")
                                                xmlW5.WriteString(sTmpString)
                                                xmlW5.WriteEndElement() ' End CreDtTm

                                                ' Acct names the reported account. Valid and invalid
                                                ' IBANs both go in the IBAN element, and an invalid
                                                ' one is also logged when the client control level
                                                ' is above 0. Anything else is written in Othr with
                                                ' scheme BBAN.
                                                xmlW5.WriteStartElement("Acct")
                                                xmlW5.WriteStartElement("Id")
                                                sTmpString = ""
                                                sTmpString = oPayment.I_Account

                                                ' Results -1 and -2 both select the IBAN element,
                                                ' and only -2 adds an entry to the error array. Any
                                                ' other result is treated as a non-IBAN account.
                                                retValue = IsIBANNumber(sTmpString, True, False, "")

                                                If retValue = -1 Then
                                                    'VALID IBAN
                                                    xmlW5.WriteStartElement("IBAN")
                                                    xmlW5.WriteString(sTmpString)
                                                    xmlW5.WriteEndElement() ' IBAN
                                                ElseIf retValue = -2 Then
                                                    ' INVALID IBAN
                                                    xmlW5.WriteStartElement("IBAN")
                                                    xmlW5.WriteString(sTmpString)
                                                    xmlW5.WriteEndElement() ' IBAN

                                                    ' The invalid IBAN is recorded in the error array
                                                    ' rather than stopping the export, and only when the
                                                    ' client's control level is above 0.
                                                    If eClientControlLevel > 0 Then
                                                        AddToErrorArray("I_Account", LRS(15142, sTmpString, Nothing, Nothing), "0")
                                                    End If
                                                Else
                                                    'NOT IBAN
                                                    xmlW5.WriteStartElement("Othr")
                                                    xmlW5.WriteStartElement("Id")
                                                    xmlW5.WriteString(sTmpString)
                                                    xmlW5.WriteEndElement() ' END Id

                                                    xmlW5.WriteStartElement("SchmeNm")
                                                    xmlW5.WriteStartElement("Cd")
                                                    xmlW5.WriteString("BBAN")
                                                    xmlW5.WriteEndElement() 'End Cd
                                                    xmlW5.WriteEndElement() 'End SchmeNm
                                                    xmlW5.WriteEndElement() 'End Othr
                                                End If

                                                xmlW5.WriteEndElement() 'End Id   <Acct><Id>  Account Identification

                                                xmlW5.WriteStartElement("Ccy")
                                                xmlW5.WriteString(sDbtrAcctCcy)
                                                xmlW5.WriteEndElement() 'End  <Ccy> Account Currency

                                                ' Svcr carries the BIC of the account's bank. For
                                                ' Miderel_eGateway a postal country is added when a
                                                ' country code is known.
                                                xmlW5.WriteStartElement("Svcr")
                                                xmlW5.WriteStartElement("FinInstnId")
                                                xmlW5.WriteStartElement("BIC")
                                                xmlW5.WriteString(sDbtrAcctSvcr)
                                                xmlW5.WriteEndElement() ' BIC

                                                If eBank = BabelFiles.Bank.Miderel_eGateway Then
                                                    If Not EmptyString(sCountryCode) Then
                                                        xmlW5.WriteStartElement("PstlAdr")
                                                        xmlW5.WriteStartElement("Ctry")
                                                        xmlW5.WriteString(sCountryCode)
                                                        xmlW5.WriteEndElement() 'END Ctry
                                                        xmlW5.WriteEndElement() 'END PstlAdr
                                                    End If
                                                End If

                                                xmlW5.WriteEndElement() 'End FinInstnId
                                                xmlW5.WriteEndElement() ' End Svcr
                                                xmlW5.WriteEndElement() 'End Acct

                                                bNewFileAfterStmt = False

                                            End If

                                            ' Opens a new Ntry for the first payment written in
                                            ' this pass, closing the previous Ntry and its
                                            ' NtryDtls first. Header values such as dates,
                                            ' references and codes come from this first payment.
                                            ' The Ntry's Amt total is inserted later by the DOM
                                            ' pass.
                                            If bNewPayment Then
                                                bNewPayment = False

                                                If bNtryOpen Then
                                                    xmlW5.WriteEndElement() ' End NtryDtls
                                                    xmlW5.WriteEndElement() ' End Ntry
                                                End If

                                                bNtryOpen = True

                                                xmlW5.WriteStartElement("Ntry")
                                                sTmpString = ""

                                                ' NtryRef is the payment's REF_Bank1 cut to its last
                                                ' 35 characters when the batch has a bank reference
                                                ' and sSpecial is not the value tested here.
                                                ' Otherwise it is the generated
                                                ' message/BabelFile/operation reference, or empty
                                                ' when the integrator flag is set.
                                                If Len(oBatch.REF_Bank) > 0 And sSpecial <> "DRADERA_CAMT054" Then
                                                    sTmpString = Right(ValidateISO20022Characters(Trim(oPayment.REF_Bank1), ""), 35)
                                                Else
                                                    If bVismaIntegratorActive Then
                                                        ' Reference has to be unique, and this is connected to payments
                                                    Else
                                                        sTmpString = Right(sTmp & PadLeft(oBabel.Index.ToString, 4, "0") & PadLeft(lOperationNo.ToString, 5, "0"), 35)
                                                    End If
                                                End If

                                                xmlW5.WriteStartElement("NtryRef")
                                                xmlW5.WriteString(sTmpString)
                                                xmlW5.WriteEndElement() ' End NtryRef

                                                bNegativeInvoice = False

                                                ' Amounts default to the account currency when the
                                                ' payment has no invoice currency.
                                                If EmptyString(oPayment.MON_InvoiceCurrency) Then sCurrency = sDbtrAcctCcy Else sCurrency = oPayment.MON_InvoiceCurrency

                                                dAmountSum = dAmountSum + oPayment.MON_TransferredAmount

                                                ' CdtDbtInd depends on direction and sign. Incoming
                                                ' writes CRDT for zero or positive invoice amounts
                                                ' and DBIT for negative ones. Outgoing is reversed:
                                                ' -100 writes CRDT and 100 writes DBIT. Both-ways
                                                ' and unknown follow the incoming rule. The DOM pass
                                                ' inserts the Ntry's Amt directly before this
                                                ' element.
                                                xmlW5.WriteStartElement("CdtDbtInd")
                                                If eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Incoming Then
                                                    If oPayment.MON_InvoiceAmount < 0 Then
                                                        xmlW5.WriteString("DBIT")
                                                    Else
                                                        xmlW5.WriteString("CRDT")
                                                    End If
                                                ElseIf eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Outgoing Then
                                                    If oPayment.MON_InvoiceAmount < 0 Then
                                                        xmlW5.WriteString("CRDT")
                                                    Else
                                                        xmlW5.WriteString("DBIT")
                                                    End If
                                                Else
                                                    If oPayment.MON_InvoiceAmount < 0 Then
                                                        xmlW5.WriteString("DBIT")
                                                    Else
                                                        xmlW5.WriteString("CRDT")
                                                    End If
                                                End If
                                                xmlW5.WriteEndElement() 'End CdtDbtInd

                                                ' Every entry is reported with status BOOK.
                                                xmlW5.WriteStartElement("Sts")
                                                xmlW5.WriteString("BOOK")
                                                xmlW5.WriteEndElement() ' End Sts

                                                '<Ntry>  <BookgDt>  <Dt>  Type: ISODate, Example: 2001-12-17
                                                sTmpString = ""
                                                ' 19900101 is the date value treated as "not set".
                                                ' BookgDt uses DATE_Payment, otherwise DATE_Value.
                                                ' When both are unset, TightControl in eControlLevel
                                                ' (a separate variable from eClientControlLevel)
                                                ' substitutes today; otherwise an error is logged
                                                ' and Dt is written empty.
                                                If oPayment.DATE_Payment = "19900101" Then
                                                    If oPayment.DATE_Value = "19900101" Then
                                                        If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                            ' Assume today
                                                            sTmpString = Format(Now(), "yyyy-MM-dd")
                                                        Else
                                                            AddToErrorArray("PAYMENTDATE", LRS(15192, "7", Nothing, Nothing), "1")
                                                        End If
                                                    Else
                                                        sTmpString = FormatISO20022Date(oPayment.DATE_Value)
                                                    End If
                                                Else
                                                    sTmpString = FormatISO20022Date(oPayment.DATE_Payment)
                                                End If
                                                xmlW5.WriteStartElement("BookgDt")
                                                xmlW5.WriteStartElement("Dt")
                                                xmlW5.WriteString(sTmpString)
                                                xmlW5.WriteEndElement() ' End Dt
                                                xmlW5.WriteEndElement() ' End BookgDt

                                                ' <ValDt>  Value Date   ISODate
                                                sTmpString = ""
                                                ' ValDt mirrors BookgDt with the roles swapped:
                                                ' DATE_Value first, DATE_Payment as fallback, and
                                                ' today or a logged error when both are unset.
                                                If oPayment.DATE_Value = "19900101" Then
                                                    If oPayment.DATE_Payment = "19900101" Then
                                                        If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                            ' Assume today
                                                            sTmpString = Format(Now(), "yyyy-MM-dd")
                                                        Else
                                                            AddToErrorArray("VALUEDATE", LRS(15192, "7", Nothing, Nothing), "1")
                                                        End If
                                                    Else
                                                        sTmpString = FormatISO20022Date(oPayment.DATE_Payment)
                                                    End If
                                                Else
                                                    sTmpString = FormatISO20022Date(oPayment.DATE_Value)
                                                End If

                                                xmlW5.WriteStartElement("ValDt")
                                                xmlW5.WriteStartElement("Dt")
                                                xmlW5.WriteString(sTmpString)
                                                xmlW5.WriteEndElement() 'End Dt
                                                xmlW5.WriteEndElement() 'End ValDt

                                                ' The entry-level AcctSvcrRef comes from the batch's
                                                ' bank reference, cut to 35 characters, and is
                                                ' omitted when empty.
                                                sTmpString = Right(ValidateISO20022Characters(Trim(oBatch.REF_Bank), ""), 35)

                                                If Not EmptyString(sTmpString) Then
                                                    xmlW5.WriteStartElement("AcctSvcrRef")
                                                    xmlW5.WriteString(sTmpString)
                                                    xmlW5.WriteEndElement() 'End <AcctSvcrRef>      Servicer Reference
                                                End If

                                                '<BkTxCd>  Bank Transaction Code
                                                xmlW5.WriteStartElement("BkTxCd")
                                                ' Outgoing Norwegian accounts pass the payment's
                                                ' ToOwnAccount flag and False as the fourth argument
                                                ' to bbGetPayCode. Every other case passes True and
                                                ' False, with country NO only when nReturn is
                                                ' Norway.
                                                If eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Outgoing Then
                                                    If nReturn = BabelFiles.CountryName.Norway Then
                                                        sTmpString = bbGetPayCode(oPayment.PayCode, "ISO20022", "", False, "NO", oPayment.ToOwnAccount)
                                                    Else
                                                        sTmpString = bbGetPayCode(oPayment.PayCode, "ISO20022", "", True, "", False)
                                                    End If
                                                Else
                                                    If nReturn = BabelFiles.CountryName.Norway Then
                                                        sTmpString = bbGetPayCode(oPayment.PayCode, "ISO20022", "", True, "NO", False)
                                                    Else
                                                        sTmpString = bbGetPayCode(oPayment.PayCode, "ISO20022", "", True, "", False)
                                                    End If
                                                End If

                                                ' bbGetPayCode returns Domain, Family and SubFamily
                                                ' joined by "&", for example PMNT&RCDT&NTAV. Each
                                                ' level is written only when present and Family only
                                                ' inside Domain, so an empty first part writes no
                                                ' Domn at all and leaves BkTxCd with at most Prtry.
                                                If Not EmptyString(xDelim(sTmpString, "&", 1, "", "", "")) Then

                                                    '<Domn>  Domain
                                                    xmlW5.WriteStartElement("Domn")
                                                    xmlW5.WriteStartElement("Cd")
                                                    xmlW5.WriteString(xDelim(sTmpString, "&", 1, "", "", "")) ' PMNT
                                                    xmlW5.WriteEndElement() ' End Cd

                                                    '<Fmly>  Family
                                                    If Not EmptyString(xDelim(sTmpString, "&", 2, "", "", "")) Then

                                                        xmlW5.WriteStartElement("Fmly")
                                                        xmlW5.WriteStartElement("Cd")
                                                        xmlW5.WriteString(xDelim(sTmpString, "&", 2, "", "", "")) ' RCDT
                                                        xmlW5.WriteEndElement() ' End Cd

                                                        '<SubFmlyCd>  SubFamily Code
                                                        If Not EmptyString(xDelim(sTmpString, "&", 3, "", "", "")) Then
                                                            xmlW5.WriteStartElement("SubFmlyCd")
                                                            xmlW5.WriteString(xDelim(sTmpString, "&", 3, "", "", "")) ' NTAV
                                                            xmlW5.WriteEndElement() ' End SubFmlyCd
                                                        End If

                                                        xmlW5.WriteEndElement() ' End Fmly
                                                    End If

                                                    xmlW5.WriteEndElement() ' End Domn

                                                End If

                                                '<Prtry>  Proprietary
                                                If eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Incoming Then
                                                    ' A proprietary code is added for incoming formats
                                                    ' except Miderel_eGateway. It is the statement text,
                                                    ' else REF_Bank1, else REF_Bank2, else the literal
                                                    ' TRANSFER.
                                                    If Not (eBank = BabelFiles.Bank.Miderel_eGateway) Then

                                                        xmlW5.WriteStartElement("Prtry")
                                                        xmlW5.WriteStartElement("Cd")

                                                        If Not EmptyString(oPayment.Text_E_Statement) Then
                                                            xmlW5.WriteString(oPayment.Text_E_Statement)
                                                        ElseIf Not EmptyString(oPayment.REF_Bank1) Then
                                                            xmlW5.WriteString(oPayment.REF_Bank1)
                                                        ElseIf Not EmptyString(oPayment.REF_Bank2) Then
                                                            xmlW5.WriteString(oPayment.REF_Bank2)
                                                        Else
                                                            xmlW5.WriteString("TRANSFER.")
                                                        End If

                                                        xmlW5.WriteEndElement() 'End Cd
                                                        xmlW5.WriteEndElement() ' End Prtry

                                                    End If
                                                End If
                                                xmlW5.WriteEndElement() ' End BkTxCd

                                                ' NtryDtls stays open across the payments of this
                                                ' pass. Each payment adds one TxDtls inside it, and
                                                ' the Ntry is closed by the next new Ntry, a new
                                                ' Ntfctn or the end of the file.
                                                xmlW5.WriteStartElement("NtryDtls")
                                            End If

                                            ' In the outgoing layout our own account is the debtor
                                            ' (I_ fields) and the counterparty is the creditor (E_
                                            ' fields), with the counterparty bank as CdtrAgt.
                                            ' Every other type, whether incoming, both-ways or
                                            ' unknown, uses the branch below with the roles
                                            ' swapped.
                                            If eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Outgoing Then

                                                xmlW5.WriteStartElement("TxDtls")
                                                xmlW5.WriteStartElement("Refs")

                                                ' Each reference is filtered by
                                                ' ValidateISO20022Characters and cut to its last 35
                                                ' characters. MsgId, PmtInfId and InstrId are
                                                ' omitted when empty; EndToEndId is always written
                                                ' and falls back to NOTPROVIDED.
                                                If Not EmptyString(oPayment.REF_MessageID) Then
                                                    xmlW5.WriteStartElement("MsgId")
                                                    xmlW5.WriteString(Right(ValidateISO20022Characters(Trim(oPayment.REF_MessageID), ""), 35))
                                                    xmlW5.WriteEndElement() ' End MsgId
                                                End If

                                                ' For this sSpecial value, fixed references
                                                ' overwrite REF_Bank2 and REF_Own on the payment
                                                ' object itself before they are written, so the
                                                ' payment keeps the changed values after the export.
                                                If sSpecial = "ZENRIZO" Then
                                                    ' Fixed values
                                                    oPayment.REF_Bank2 = "0053321337"
                                                    oPayment.REF_Own = "BG inbetalningar 00001"
                                                End If

                                                If EmptyString(oPayment.REF_Bank2) Then
                                                Else
                                                    xmlW5.WriteStartElement("PmtInfId")
                                                    xmlW5.WriteString(Right(ValidateISO20022Characters(Trim(oPayment.REF_Bank2), ""), 35))
                                                    xmlW5.WriteEndElement() ' End PmtInfId
                                                End If

                                                If EmptyString(oPayment.REF_Own) Then
                                                Else
                                                    xmlW5.WriteStartElement("InstrId")
                                                    xmlW5.WriteString(Right(ValidateISO20022Characters(Trim(oPayment.REF_Own), ""), 35))
                                                    xmlW5.WriteEndElement() ' End InstrId
                                                End If

                                                xmlW5.WriteStartElement("EndToEndId")
                                                If Not EmptyString(oPayment.REF_EndToEnd) Then
                                                    xmlW5.WriteString(Right(ValidateISO20022Characters(Trim(oPayment.REF_EndToEnd), ""), 35))
                                                Else
                                                    xmlW5.WriteString("NOTPROVIDED") ' ["NOTPROVIDED"/"NONREF"]
                                                End If
                                                xmlW5.WriteEndElement() ' End EndToEndId

                                                xmlW5.WriteEndElement() ' End Refs

                                                ' For PayType I, InstdAmt is written in the
                                                ' originally paid currency (or sCurrency) when an
                                                ' original amount exists, followed by TxAmt with an
                                                ' optional currency exchange block, and then
                                                ' CntrValAmt. Other pay types get TxAmt only. TxAmt
                                                ' is what the Ntry total later sums.
                                                xmlW5.WriteStartElement("AmtDtls")
                                                If oPayment.PayType <> "I" Then

                                                    xmlW5.WriteStartElement("TxAmt")
                                                    xmlW5.WriteStartElement("Amt")
                                                    xmlW5.WriteStartAttribute("Ccy")
                                                    xmlW5.WriteValue(sCurrency)
                                                    xmlW5.WriteEndAttribute()
                                                    xmlW5.WriteString(ConvertFromAmountToString(oPayment.MON_TransferredAmount, "", "."))
                                                    xmlW5.WriteEndElement() 'End <Amt>
                                                    xmlW5.WriteEndElement() ' End <TxAmt>

                                                Else
                                                    If Not IsEqualAmount(oPayment.MON_OriginallyPaidAmount, 0) Then
                                                        xmlW5.WriteStartElement("InstdAmt")

                                                        xmlW5.WriteStartElement("Amt")
                                                        xmlW5.WriteStartAttribute("Ccy")
                                                        If Not EmptyString(oPayment.MON_OriginallyPaidCurrency) Then
                                                            xmlW5.WriteValue(oPayment.MON_OriginallyPaidCurrency)
                                                        Else
                                                            xmlW5.WriteValue(sCurrency)
                                                        End If
                                                        xmlW5.WriteEndAttribute()
                                                        xmlW5.WriteString(ConvertFromAmountToString(oPayment.MON_OriginallyPaidAmount, "", "."))
                                                        xmlW5.WriteEndElement() 'End <Amt>

                                                        xmlW5.WriteEndElement() 'End InstdAmt

                                                    End If

                                                    xmlW5.WriteStartElement("TxAmt")

                                                    xmlW5.WriteStartElement("Amt")
                                                    xmlW5.WriteStartAttribute("Ccy")
                                                    xmlW5.WriteValue(sCurrency)
                                                    xmlW5.WriteEndAttribute()
                                                    xmlW5.WriteString(ConvertFromAmountToString(oPayment.MON_TransferredAmount, "", "."))
                                                    xmlW5.WriteEndElement() 'End <Amt>

                                                    ' CcyXchg is written only when the account exchange
                                                    ' rate is non-zero and the payment has an invoice
                                                    ' currency. The rate goes through the same
                                                    ' ConvertFromAmountToString formatting as the
                                                    ' amounts.
                                                    If Not IsEqualAmount(oPayment.MON_AccountExchRate, 0) Then
                                                        If Not EmptyString(oPayment.MON_InvoiceCurrency) Then
                                                            xmlW5.WriteStartElement("CcyXchg")
                                                            xmlW5.WriteStartElement("SrcCcy")
                                                            xmlW5.WriteValue(sCurrency)
                                                            xmlW5.WriteEndElement() ' End SrcCcy
                                                            xmlW5.WriteStartElement("TrgtCcy")
                                                            xmlW5.WriteValue(oPayment.MON_InvoiceCurrency)
                                                            xmlW5.WriteEndElement() ' End TrgtCcy
                                                            xmlW5.WriteStartElement("XchgRate")
                                                            xmlW5.WriteValue(ConvertFromAmountToString(oPayment.MON_AccountExchRate, "", "."))
                                                            xmlW5.WriteEndElement() ' End XchgRate
                                                            xmlW5.WriteEndElement() ' End CcyXchg
                                                        End If
                                                    End If

                                                    xmlW5.WriteEndElement() ' End TxAmt

                                                    xmlW5.WriteStartElement("CntrValAmt")

                                                    xmlW5.WriteStartElement("Amt")
                                                    xmlW5.WriteStartAttribute("Ccy")
                                                    xmlW5.WriteValue(sCurrency)
                                                    xmlW5.WriteEndAttribute()
                                                    xmlW5.WriteString(ConvertFromAmountToString(oPayment.MON_TransferredAmount, "", "."))
                                                    xmlW5.WriteEndElement() 'End Amt
                                                    xmlW5.WriteEndElement() 'End CntrValAmt
                                                End If

                                                xmlW5.WriteEndElement() ' End AmtDtls

                                                '<Chrgs>  Charges Information
                                                If Not IsEqualAmount(oPayment.MON_ChargesAmount, 0) Then

                                                    ' Charges are written in their own currency, and
                                                    ' only when non-zero.
                                                    xmlW5.WriteStartElement("Chrgs")
                                                    xmlW5.WriteStartElement("Amt")
                                                    xmlW5.WriteStartAttribute("Ccy")
                                                    xmlW5.WriteValue(oPayment.MON_ChargesCurrency)
                                                    xmlW5.WriteEndAttribute()
                                                    xmlW5.WriteString(ConvertFromAmountToString(oPayment.MON_ChargesAmount, "", "."))
                                                    xmlW5.WriteEndElement() ' End Amt
                                                    xmlW5.WriteEndElement() ' End Chrgs
                                                End If

                                                ' Dbtr is written when any of name, address lines,
                                                ' city, zip or country is set. Its PstlAdr appears
                                                ' only when a field other than the name is set, in
                                                ' the order PstCd, TwnNm, Ctry, AdrLine.
                                                xmlW5.WriteStartElement("RltdPties")

                                                bTemp = False
                                                If Not EmptyString(oPayment.I_Name) Then
                                                    bTemp = True
                                                ElseIf Not EmptyString(oPayment.I_Adr1) Then
                                                    bTemp = True
                                                ElseIf Not EmptyString(oPayment.I_Adr2) Then
                                                    bTemp = True
                                                ElseIf Not EmptyString(oPayment.I_Adr3) Then
                                                    bTemp = True
                                                ElseIf Not EmptyString(oPayment.I_City) Then
                                                    bTemp = True
                                                ElseIf Not EmptyString(oPayment.I_Zip) Then
                                                    bTemp = True
                                                ElseIf Not EmptyString(oPayment.I_CountryCode) Then
                                                    bTemp = True
                                                Else
                                                    bTemp = False
                                                End If

                                                If bTemp Then
                                                    xmlW5.WriteStartElement("Dbtr")

                                                    If Not EmptyString(oPayment.I_Name) Then
                                                        xmlW5.WriteStartElement("Nm")
                                                        xmlW5.WriteString(oPayment.I_Name.Trim)
                                                        xmlW5.WriteEndElement() 'END Nm
                                                        bTemp = True
                                                    End If

                                                    ' At least one of the address fields has been filled in
                                                    bTemp = False
                                                    If Not EmptyString(oPayment.I_Adr1) Then
                                                        bTemp = True
                                                    ElseIf Not EmptyString(oPayment.I_Adr2) Then
                                                        bTemp = True
                                                    ElseIf Not EmptyString(oPayment.I_Adr3) Then
                                                        bTemp = True
                                                    ElseIf Not EmptyString(oPayment.I_City) Then
                                                        bTemp = True
                                                    ElseIf Not EmptyString(oPayment.I_Zip) Then
                                                        bTemp = True
                                                    ElseIf Not EmptyString(oPayment.I_CountryCode) Then
                                                        bTemp = True
                                                    Else
                                                        bTemp = False
                                                    End If

                                                    If bTemp Then

                                                        xmlW5.WriteStartElement("PstlAdr")

                                                        'I_Zip
                                                        If Not EmptyString(oPayment.I_Zip) Then
                                                            xmlW5.WriteStartElement("PstCd")
                                                            xmlW5.WriteString(oPayment.I_Zip.Trim)
                                                            xmlW5.WriteEndElement() 'END PstCd
                                                        End If

                                                        'I_City
                                                        If Not EmptyString(oPayment.I_City) Then
                                                            xmlW5.WriteStartElement("TwnNm")
                                                            xmlW5.WriteString(oPayment.I_City.Trim)
                                                            xmlW5.WriteEndElement() 'END TwnNm
                                                        End If

                                                        'I_CountryCode
                                                        If Not EmptyString(oPayment.I_CountryCode) Then
                                                            xmlW5.WriteStartElement("Ctry")
                                                            xmlW5.WriteString(oPayment.I_CountryCode.Trim)
                                                            xmlW5.WriteEndElement() 'END Ctry
                                                        End If

                                                        'I_Adress1
                                                        If Not EmptyString(oPayment.I_Adr1) Then
                                                            xmlW5.WriteStartElement("AdrLine")
                                                            xmlW5.WriteString(oPayment.I_Adr1.Trim)
                                                            xmlW5.WriteEndElement() 'END AdrLine
                                                        End If

                                                        'I_Adress2
                                                        If Not EmptyString(oPayment.I_Adr2) Then
                                                            xmlW5.WriteStartElement("AdrLine")
                                                            xmlW5.WriteString(oPayment.I_Adr2.Trim)
                                                            xmlW5.WriteEndElement() 'END AdrLine
                                                        End If

                                                        'I_Adress3
                                                        If Not EmptyString(oPayment.I_Adr3) Then
                                                            xmlW5.WriteStartElement("AdrLine")
                                                            xmlW5.WriteString(oPayment.I_Adr3.Trim)
                                                            xmlW5.WriteEndElement() 'END AdrLine
                                                        End If

                                                        xmlW5.WriteEndElement() 'END PstlAdr

                                                    End If

                                                    xmlW5.WriteEndElement() ' </Dbtr>

                                                End If

                                                ' DbtrAcct is written only for a non-empty own
                                                ' account.
                                                If Not EmptyString(oPayment.I_Account) Then
                                                    xmlW5.WriteStartElement("DbtrAcct")
                                                    xmlW5.WriteStartElement("Id")
                                                    xmlW5.WriteStartElement("Othr")
                                                    xmlW5.WriteStartElement("Id")
                                                    xmlW5.WriteString(oPayment.I_Account.Trim)
                                                    xmlW5.WriteEndElement() 'End Id
                                                    xmlW5.WriteStartElement("SchmeNm")
                                                    xmlW5.WriteStartElement("Cd")

                                                    ' A negative (true) result from this IsIBANNumber call
                                                    ' selects scheme code IBAN. The account itself is
                                                    ' always written in Othr/Id, never in the IBAN
                                                    ' element.
                                                    If IsIBANNumber(oPayment.I_Account, False, False, "") < 0 Then
                                                        xmlW5.WriteString("IBAN")
                                                    Else
                                                        xmlW5.WriteString("BBAN")
                                                    End If

                                                    xmlW5.WriteEndElement() 'End Cd
                                                    xmlW5.WriteEndElement() 'End SchmeNm
                                                    xmlW5.WriteEndElement() 'End Othr
                                                    xmlW5.WriteEndElement() 'End Id

                                                    xmlW5.WriteEndElement() 'End DbtrAcct
                                                End If

                                                bTemp = False
                                                If Not EmptyString(oPayment.E_Name) Then
                                                    bTemp = True
                                                ElseIf Not EmptyString(oPayment.E_Adr1) Then
                                                    bTemp = True
                                                ElseIf Not EmptyString(oPayment.E_Adr2) Then
                                                    bTemp = True
                                                ElseIf Not EmptyString(oPayment.E_Adr3) Then
                                                    bTemp = True
                                                ElseIf Not EmptyString(oPayment.E_City) Then
                                                    bTemp = True
                                                ElseIf Not EmptyString(oPayment.E_Zip) Then
                                                    bTemp = True
                                                ElseIf Not EmptyString(oPayment.E_CountryCode) Then
                                                    bTemp = True
                                                Else
                                                    bTemp = False
                                                End If

                                                If bTemp Then
                                                    ' The creditor block follows the same presence rules
                                                    ' as Dbtr, using the counterparty's E_ fields.
                                                    xmlW5.WriteStartElement("Cdtr")

                                                    If Not EmptyString(oPayment.E_Name) Then
                                                        xmlW5.WriteStartElement("Nm")
                                                        xmlW5.WriteString(oPayment.E_Name.Trim)
                                                        xmlW5.WriteEndElement() 'END Nm
                                                        bTemp = True
                                                    End If

                                                    ' At least one of the address fields has been filled in
                                                    bTemp = False
                                                    If Not EmptyString(oPayment.E_Adr1) Then
                                                        bTemp = True
                                                    ElseIf Not EmptyString(oPayment.E_Adr2) Then
                                                        bTemp = True
                                                    ElseIf Not EmptyString(oPayment.E_Adr3) Then
                                                        bTemp = True
                                                    ElseIf Not EmptyString(oPayment.E_City) Then
                                                        bTemp = True
                                                    ElseIf Not EmptyString(oPayment.E_Zip) Then
                                                        bTemp = True
                                                    ElseIf Not EmptyString(oPayment.E_CountryCode) Then
                                                        bTemp = True
                                                    Else
                                                        bTemp = False
                                                    End If

                                                    If bTemp Then

                                                        xmlW5.WriteStartElement("PstlAdr")

                                                        'E_Zip
                                                        If Not EmptyString(oPayment.E_Zip) Then
                                                            xmlW5.WriteStartElement("PstCd")
                                                            xmlW5.WriteString(oPayment.E_Zip.Trim)
                                                            xmlW5.WriteEndElement() 'END PstCd
                                                        End If

                                                        'E_City
                                                        If Not EmptyString(oPayment.E_City) Then
                                                            xmlW5.WriteStartElement("TwnNm")
                                                            xmlW5.WriteString(oPayment.E_City.Trim)
                                                            xmlW5.WriteEndElement() 'END TwnNm
                                                        End If

                                                        'E_CountryCode
                                                        If Not EmptyString(oPayment.E_CountryCode) Then
                                                            xmlW5.WriteStartElement("Ctry")
                                                            xmlW5.WriteString(oPayment.E_CountryCode.Trim)
                                                            xmlW5.WriteEndElement() 'END Ctry
                                                        End If

                                                        'E_Adress1
                                                        If Not EmptyString(oPayment.E_Adr1) Then
                                                            xmlW5.WriteStartElement("AdrLine")
                                                            xmlW5.WriteString(oPayment.E_Adr1.Trim)
                                                            xmlW5.WriteEndElement() 'END AdrLine
                                                        End If

                                                        'E_Adress2
                                                        If Not EmptyString(oPayment.E_Adr2) Then
                                                            xmlW5.WriteStartElement("AdrLine")
                                                            xmlW5.WriteString(oPayment.E_Adr2.Trim)
                                                            xmlW5.WriteEndElement() 'END AdrLine
                                                        End If

                                                        'E_Adress3
                                                        If Not EmptyString(oPayment.E_Adr3) Then
                                                            xmlW5.WriteStartElement("AdrLine")
                                                            xmlW5.WriteString(oPayment.E_Adr3.Trim)
                                                            xmlW5.WriteEndElement() 'END AdrLine
                                                        End If

                                                        xmlW5.WriteEndElement() 'END PstlAdr

                                                    End If

                                                    xmlW5.WriteEndElement() ' </Cdtr>

                                                End If

                                                ' CdtrAcct uses the same Othr/Id form and IBAN/BBAN
                                                ' scheme test as DbtrAcct.
                                                If Not EmptyString(oPayment.E_Account) Then
                                                    xmlW5.WriteStartElement("CdtrAcct")
                                                    xmlW5.WriteStartElement("Id")
                                                    xmlW5.WriteStartElement("Othr")
                                                    xmlW5.WriteStartElement("Id")
                                                    xmlW5.WriteString(oPayment.E_Account.Trim)
                                                    xmlW5.WriteEndElement() 'End Id
                                                    xmlW5.WriteStartElement("SchmeNm")
                                                    xmlW5.WriteStartElement("Cd")

                                                    If IsIBANNumber(oPayment.E_Account, False, False, "") < 0 Then
                                                        xmlW5.WriteString("IBAN")
                                                    Else
                                                        xmlW5.WriteString("BBAN")
                                                    End If

                                                    xmlW5.WriteEndElement() 'End Cd
                                                    xmlW5.WriteEndElement() 'End SchmeNm
                                                    xmlW5.WriteEndElement() 'End Othr
                                                    xmlW5.WriteEndElement() 'End Id

                                                    xmlW5.WriteEndElement() 'End CdtrAcct
                                                End If
                                                xmlW5.WriteEndElement() ' End RltdPties

                                                ' Bank of the counterpart
                                                If oPayment.BANK_SWIFTCode <> "" Or oPayment.BANK_Name <> "" Or oPayment.BANK_Adr1 <> "" Or oPayment.BANK_CountryCode <> "" Then

                                                    ' The counterparty bank becomes CdtrAgt when any of
                                                    ' BIC, name, first address line or country is set.
                                                    ' PstlAdr is always opened inside it, so it can be
                                                    ' empty when only the BIC or the name is known.
                                                    xmlW5.WriteStartElement("RltdAgt")
                                                    xmlW5.WriteStartElement("CdtrAgt")

                                                    xmlW5.WriteStartElement("FinInstnId")
                                                    If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                                        xmlW5.WriteStartElement("BIC")
                                                        xmlW5.WriteString(oPayment.BANK_SWIFTCode)
                                                        xmlW5.WriteEndElement() 'End BIC
                                                    End If

                                                    If Not EmptyString(oPayment.BANK_Name) Then
                                                        xmlW5.WriteStartElement("Nm")
                                                        xmlW5.WriteString(oPayment.BANK_Name)
                                                        xmlW5.WriteEndElement() 'End Nm
                                                    End If

                                                    xmlW5.WriteStartElement("PstlAdr")

                                                    ' Country
                                                    If Not EmptyString(oPayment.BANK_CountryCode) Then
                                                        xmlW5.WriteStartElement("Ctry")
                                                        xmlW5.WriteString(oPayment.BANK_CountryCode)
                                                        xmlW5.WriteEndElement() 'End Ctry
                                                    End If

                                                    ' Address line 1
                                                    If Not EmptyString(oPayment.BANK_Adr1) Then
                                                        xmlW5.WriteStartElement("AdrLine")
                                                        xmlW5.WriteString(oPayment.BANK_Adr1)
                                                        xmlW5.WriteEndElement() 'End AdrLine
                                                    End If

                                                    ' Address line 2
                                                    If Not EmptyString(oPayment.BANK_Adr2) Then
                                                        xmlW5.WriteStartElement("AdrLine")
                                                        xmlW5.WriteString(oPayment.BANK_Adr2)
                                                        xmlW5.WriteEndElement() 'End AdrLine
                                                    End If

                                                    ' Address line 3
                                                    If Not EmptyString(oPayment.BANK_Adr3) Then
                                                        xmlW5.WriteStartElement("AdrLine")
                                                        xmlW5.WriteString(oPayment.BANK_Adr3)
                                                        xmlW5.WriteEndElement() 'End AdrLine
                                                    End If

                                                    xmlW5.WriteEndElement() '  End PstlAdr

                                                    xmlW5.WriteEndElement() ' End FinInstnId

                                                    xmlW5.WriteEndElement() '  </CdtrAgt>
                                                    xmlW5.WriteEndElement() '  </RltdAgt>

                                                End If

                                                ' RmtInf
                                                bInvoices = True

                                                ' Structured remittance for outgoing KID or
                                                ' structured payments writes one Strd per invoice.
                                                ' RmtInf is opened lazily by the first invoice, with
                                                ' bInvoices meaning "not opened yet", so a payment
                                                ' without invoices writes no RmtInf.
                                                If IsOutgoingKIDPayment(oPayment.PayCode) Or IsStructuredPayment(oPayment) Then
                                                    ' Write all the invoices

                                                    For Each oInvoice In oPayment.Invoices
                                                        If bInvoices Then
                                                            xmlW5.WriteStartElement("RmtInf")
                                                            bInvoices = False
                                                        End If
                                                        ' Strd is opened for every invoice, even one with
                                                        ' neither Unique_Id nor a document number, which
                                                        ' then carries only RfrdDocAmt.
                                                        xmlW5.WriteStartElement("Strd")

                                                        ' A Unique_Id is written as a SCOR creditor
                                                        ' reference, with the signed invoice amount as
                                                        ' RmtdAmt.
                                                        If Not EmptyString(oInvoice.Unique_Id) Then
                                                            xmlW5.WriteStartElement("RfrdDocAmt")
                                                            xmlW5.WriteStartElement("RmtdAmt")    'Invoice Amount
                                                            xmlW5.WriteStartAttribute("Ccy")
                                                            xmlW5.WriteValue(sCurrency)
                                                            xmlW5.WriteEndAttribute() 'End Attr currency
                                                            xmlW5.WriteString(ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", "."))
                                                            xmlW5.WriteEndElement() 'End RmtdAmt
                                                            xmlW5.WriteEndElement() ' End RfrdDocAmt

                                                            xmlW5.WriteStartElement("CdtrRefInf")
                                                            xmlW5.WriteStartElement("Tp")
                                                            xmlW5.WriteStartElement("CdOrPrtry")
                                                            xmlW5.WriteStartElement("Cd")
                                                            xmlW5.WriteString("SCOR") '(SCOR = Structured creditor reference or KID)
                                                            xmlW5.WriteEndElement() 'End Cd
                                                            xmlW5.WriteEndElement() 'End CdOrPrtry
                                                            xmlW5.WriteEndElement() 'End Tp

                                                            xmlW5.WriteStartElement("Ref")
                                                            xmlW5.WriteString(oInvoice.Unique_Id)
                                                            xmlW5.WriteEndElement() 'End Ref

                                                            xmlW5.WriteEndElement() ' End CdtrRefInf

                                                        Else
                                                            ' Otherwise the document number is the trimmed
                                                            ' InvoiceNo, falling back to CustomerNo. When
                                                            ' neither exists, only RfrdDocAmt is written.
                                                            sInvoiceNo = ""
                                                            If Not oInvoice.InvoiceNo Is Nothing Then
                                                                If oInvoice.InvoiceNo.Length > 0 Then
                                                                    sInvoiceNo = oInvoice.InvoiceNo.Trim
                                                                End If
                                                            End If
                                                            If sInvoiceNo = "" Then
                                                                If Not oInvoice.CustomerNo Is Nothing Then
                                                                    If oInvoice.CustomerNo.Length > 0 Then
                                                                        sInvoiceNo = oInvoice.CustomerNo.Trim
                                                                    End If
                                                                End If
                                                            End If

                                                            If Not EmptyString(sInvoiceNo) Then

                                                                xmlW5.WriteStartElement("RfrdDocInf")
                                                                xmlW5.WriteStartElement("Tp")
                                                                xmlW5.WriteStartElement("CdOrPrtry")
                                                                xmlW5.WriteStartElement("Cd")

                                                                ' The -0.000001 threshold treats zero and tiny
                                                                ' negative rounding residues as invoices (CINV) and
                                                                ' real negative amounts as credit notes (CREN).
                                                                If oInvoice.MON_InvoiceAmount > -0.000001 Then 'Invoice
                                                                    xmlW5.WriteString("CINV")
                                                                Else 'CreditNote
                                                                    xmlW5.WriteString("CREN")
                                                                End If

                                                                xmlW5.WriteEndElement() 'End Cd
                                                                xmlW5.WriteEndElement() 'End CdOrPrtry
                                                                xmlW5.WriteEndElement() 'End Tp

                                                                xmlW5.WriteStartElement("Nb")
                                                                xmlW5.WriteString(sInvoiceNo)
                                                                xmlW5.WriteEndElement() ' End Nb

                                                                xmlW5.WriteEndElement() ' End RfrdDocInf

                                                            End If

                                                            xmlW5.WriteStartElement("RfrdDocAmt")

                                                            ' Credit notes go in CdtNoteAmt and invoices in
                                                            ' RmtdAmt, both as absolute values: an invoice
                                                            ' amount of -250 is written as CdtNoteAmt 250.
                                                            If oInvoice.MON_InvoiceAmount > -0.000001 Then
                                                                xmlW5.WriteStartElement("RmtdAmt")    'Invoice Amount
                                                            Else
                                                                xmlW5.WriteStartElement("CdtNoteAmt")
                                                            End If
                                                            xmlW5.WriteStartAttribute("Ccy")
                                                            xmlW5.WriteValue(sCurrency)
                                                            xmlW5.WriteEndAttribute() 'End Attr currency
                                                            xmlW5.WriteString(ConvertFromAmountToString(Math.Abs(oInvoice.MON_InvoiceAmount), "", "."))
                                                            xmlW5.WriteEndElement() 'End Amt

                                                            xmlW5.WriteEndElement() ' End RfrdDocAmt

                                                        End If

                                                        xmlW5.WriteEndElement() ' End Strd
                                                    Next oInvoice
                                                    If Not bInvoices Then
                                                        xmlW5.WriteEndElement() ' End RmtInf
                                                    End If
                                                Else
                                                    ' Free text in TxDtls
                                                    bInvoices = True
                                                    ' Unstructured fallback: every non-blank free text
                                                    ' of every invoice becomes one trimmed Ustrd line.
                                                    ' RmtInf is opened only when the first non-blank
                                                    ' text appears, so blank texts alone produce
                                                    ' nothing.
                                                    For Each oInvoice In oPayment.Invoices
                                                        For Each oFreetext In oInvoice.Freetexts
                                                            If bInvoices Then
                                                                If Not EmptyString(oFreetext.Text) Then
                                                                    xmlW5.WriteStartElement("RmtInf")
                                                                    bInvoices = False
                                                                End If
                                                            End If
                                                            If Not EmptyString(oFreetext.Text) Then
                                                                xmlW5.WriteStartElement("Ustrd")
                                                                xmlW5.WriteString(oFreetext.Text.Trim)
                                                                xmlW5.WriteEndElement() 'End Ustrd
                                                            End If
                                                        Next oFreetext
                                                    Next oInvoice
                                                    If Not bInvoices Then
                                                        xmlW5.WriteEndElement() ' End RmtInf
                                                    End If
                                                End If

                                                xmlW5.WriteEndElement() ' End TxDtls
                                            Else
                                                ' Non-outgoing layout: the counterparty (E_ fields)
                                                ' is the debtor, our own account (I_ fields) is the
                                                ' creditor, and the counterparty bank is DbtrAgt.
                                                xmlW5.WriteStartElement("TxDtls")

                                                xmlW5.WriteStartElement("Refs")

                                                If eBank = BabelFiles.Bank.Miderel_eGateway Then
                                                    xmlW5.WriteStartElement("MsgId")
                                                    lLocalNo = lLocalNo + 1
                                                    xmlW5.WriteString(lLocalNo.ToString)
                                                    xmlW5.WriteEndElement() ' End MsgId
                                                End If

                                                xmlW5.WriteStartElement("EndToEndId")

                                                ' A missing end-to-end id becomes NONREF for
                                                ' Miderel_eGateway and NOTPROVIDED for every other
                                                ' bank.
                                                If Not EmptyString(oPayment.REF_EndToEnd) Then
                                                    xmlW5.WriteString(Right(ValidateISO20022Characters(Trim(oPayment.REF_EndToEnd), ""), 35))
                                                Else
                                                    If eBank = BabelFiles.Bank.Miderel_eGateway Then
                                                        xmlW5.WriteString("NONREF")
                                                    Else
                                                        xmlW5.WriteString("NOTPROVIDED")
                                                    End If
                                                End If
                                                xmlW5.WriteEndElement() '  End EndToEndId

                                                If Not EmptyString(oPayment.REF_Bank2) Then
                                                    xmlW5.WriteStartElement("AcctSvcrRef")
                                                    xmlW5.WriteString(Right(ValidateISO20022Characters(Trim(oPayment.REF_Bank2), ""), 35))
                                                    xmlW5.WriteEndElement() ' End AcctSvcrRef
                                                End If

                                                ' TxId is always written from REF_Bank1, even when
                                                ' that is empty.
                                                xmlW5.WriteStartElement("TxId")
                                                xmlW5.WriteString(Right(ValidateISO20022Characters(Trim(oPayment.REF_Bank1), ""), 35))
                                                xmlW5.WriteEndElement() ' End TxId
                                                xmlW5.WriteEndElement() ' End Refs

                                                xmlW5.WriteStartElement("AmtDtls")
                                                ' For Miderel_eGateway with a pay type other than I,
                                                ' InstdAmt and the IBS PrtryAmt are left out and
                                                ' only TxAmt remains. In all other cases all three
                                                ' carry the same transferred amount in sCurrency.
                                                If eBank = BabelFiles.Bank.Miderel_eGateway And Not oPayment.PayType = "I" Then
                                                Else

                                                    xmlW5.WriteStartElement("InstdAmt")

                                                    xmlW5.WriteStartElement("Amt")
                                                    xmlW5.WriteStartAttribute("Ccy")
                                                    xmlW5.WriteValue(sCurrency)
                                                    xmlW5.WriteEndAttribute()
                                                    xmlW5.WriteString(ConvertFromAmountToString(oPayment.MON_TransferredAmount, "", "."))
                                                    xmlW5.WriteEndElement() ' End <Amt>
                                                    xmlW5.WriteEndElement() 'End <InstdAmt>
                                                End If

                                                xmlW5.WriteStartElement("TxAmt")

                                                xmlW5.WriteStartElement("Amt")
                                                xmlW5.WriteStartAttribute("Ccy")
                                                xmlW5.WriteValue(sCurrency)
                                                xmlW5.WriteEndAttribute()
                                                xmlW5.WriteString(ConvertFromAmountToString(oPayment.MON_TransferredAmount, "", "."))
                                                xmlW5.WriteEndElement() 'End <Amt>

                                                xmlW5.WriteEndElement() 'End TxAmt

                                                If eBank = BabelFiles.Bank.Miderel_eGateway And Not oPayment.PayType = "I" Then
                                                Else
                                                    xmlW5.WriteStartElement("PrtryAmt")
                                                    xmlW5.WriteStartElement("Tp")
                                                    xmlW5.WriteString("IBS") 'The only valid proprietary value here
                                                    xmlW5.WriteEndElement() 'End <Tp>
                                                    xmlW5.WriteStartElement("Amt")
                                                    xmlW5.WriteStartAttribute("Ccy")
                                                    xmlW5.WriteValue(sCurrency)
                                                    xmlW5.WriteEndAttribute()
                                                    xmlW5.WriteString(ConvertFromAmountToString(oPayment.MON_TransferredAmount, "", "."))
                                                    xmlW5.WriteEndElement() ' Amt
                                                    xmlW5.WriteEndElement() ' PrtryAmt
                                                End If

                                                xmlW5.WriteEndElement() ' End AmtDtls

                                                '<Chrgs>  Charges Information
                                                If Not oPayment.MON_ChargesAmount = 0 Then

                                                    ' Charges are written in their own currency, and
                                                    ' only when MON_ChargesAmount is not exactly 0.
                                                    xmlW5.WriteStartElement("Chrgs")
                                                    xmlW5.WriteStartElement("Amt")
                                                    xmlW5.WriteStartAttribute("Ccy")
                                                    xmlW5.WriteValue(oPayment.MON_ChargesCurrency)
                                                    xmlW5.WriteEndAttribute()
                                                    xmlW5.WriteString(ConvertFromAmountToString(oPayment.MON_ChargesAmount, "", "."))
                                                    xmlW5.WriteEndElement() ' end Amt
                                                    xmlW5.WriteEndElement() ' end Chrgs

                                                End If

                                                ' Here Dbtr holds the counterparty. It is written
                                                ' when any E_ name or address field is set, with
                                                ' PstlAdr only when a field other than the name
                                                ' exists.
                                                xmlW5.WriteStartElement("RltdPties")

                                                bTemp = False
                                                If Not EmptyString(oPayment.E_Name) Then
                                                    bTemp = True
                                                ElseIf Not EmptyString(oPayment.E_Adr1) Then
                                                    bTemp = True
                                                ElseIf Not EmptyString(oPayment.E_Adr2) Then
                                                    bTemp = True
                                                ElseIf Not EmptyString(oPayment.E_Adr3) Then
                                                    bTemp = True
                                                ElseIf Not EmptyString(oPayment.E_City) Then
                                                    bTemp = True
                                                ElseIf Not EmptyString(oPayment.E_Zip) Then
                                                    bTemp = True
                                                ElseIf Not EmptyString(oPayment.E_CountryCode) Then
                                                    bTemp = True
                                                Else
                                                    bTemp = False
                                                End If

                                                If bTemp Then
                                                    xmlW5.WriteStartElement("Dbtr") 'Debitor here is EXTERN

                                                    If Not EmptyString(oPayment.E_Name) Then
                                                        xmlW5.WriteStartElement("Nm")
                                                        xmlW5.WriteString(oPayment.E_Name.Trim)
                                                        xmlW5.WriteEndElement() 'END Nm
                                                        bTemp = True
                                                    End If

                                                    ' At least one of the address fields has been filled in
                                                    bTemp = False
                                                    If Not EmptyString(oPayment.E_Adr1) Then
                                                        bTemp = True
                                                    ElseIf Not EmptyString(oPayment.E_Adr2) Then
                                                        bTemp = True
                                                    ElseIf Not EmptyString(oPayment.E_Adr3) Then
                                                        bTemp = True
                                                    ElseIf Not EmptyString(oPayment.E_City) Then
                                                        bTemp = True
                                                    ElseIf Not EmptyString(oPayment.E_Zip) Then
                                                        bTemp = True
                                                    ElseIf Not EmptyString(oPayment.E_CountryCode) Then
                                                        bTemp = True
                                                    Else
                                                        bTemp = False
                                                    End If

                                                    If bTemp Then

                                                        xmlW5.WriteStartElement("PstlAdr")

                                                        'E_Zip
                                                        If Not EmptyString(oPayment.E_Zip) Then
                                                            xmlW5.WriteStartElement("PstCd")
                                                            xmlW5.WriteString(oPayment.E_Zip.Trim)
                                                            xmlW5.WriteEndElement() 'END PstCd
                                                        End If

                                                        'E_City
                                                        If Not EmptyString(oPayment.E_City) Then
                                                            xmlW5.WriteStartElement("TwnNm")
                                                            xmlW5.WriteString(oPayment.E_City.Trim)
                                                            xmlW5.WriteEndElement() 'END TwnNm
                                                        End If

                                                        'E_CountryCode
                                                        If Not EmptyString(oPayment.E_CountryCode) Then
                                                            xmlW5.WriteStartElement("Ctry")
                                                            xmlW5.WriteString(oPayment.E_CountryCode.Trim)
                                                            xmlW5.WriteEndElement() 'END Ctry
                                                        End If

                                                        'E_Adress1
                                                        If Not EmptyString(oPayment.E_Adr1) Then
                                                            xmlW5.WriteStartElement("AdrLine")
                                                            xmlW5.WriteString(oPayment.E_Adr1.Trim)
                                                            xmlW5.WriteEndElement() 'END AdrLine
                                                        End If

                                                        'E_Adress2
                                                        If Not EmptyString(oPayment.E_Adr2) Then
                                                            xmlW5.WriteStartElement("AdrLine")
                                                            xmlW5.WriteString(oPayment.E_Adr2.Trim)
                                                            xmlW5.WriteEndElement() 'END AdrLine
                                                        End If

                                                        'E_Adress3
                                                        If Not EmptyString(oPayment.E_Adr3) Then
                                                            xmlW5.WriteStartElement("AdrLine")
                                                            xmlW5.WriteString(oPayment.E_Adr3.Trim)
                                                            xmlW5.WriteEndElement() 'END AdrLine
                                                        End If

                                                        xmlW5.WriteEndElement() 'END PstlAdr

                                                    End If

                                                    xmlW5.WriteEndElement() ' </Dbtr>

                                                End If

                                                ' The counterparty account becomes DbtrAcct, with
                                                ' scheme IBAN or BBAN from the same IsIBANNumber
                                                ' test.
                                                If Not EmptyString(oPayment.E_Account) Then
                                                    xmlW5.WriteStartElement("DbtrAcct")
                                                    xmlW5.WriteStartElement("Id")
                                                    xmlW5.WriteStartElement("Othr")
                                                    xmlW5.WriteStartElement("Id")
                                                    xmlW5.WriteString(oPayment.E_Account.Trim)
                                                    xmlW5.WriteEndElement() 'End Id
                                                    xmlW5.WriteStartElement("SchmeNm")
                                                    xmlW5.WriteStartElement("Cd")

                                                    If IsIBANNumber(oPayment.E_Account, False, False, "") < 0 Then
                                                        xmlW5.WriteString("IBAN")
                                                    Else
                                                        xmlW5.WriteString("BBAN")
                                                    End If

                                                    xmlW5.WriteEndElement() 'End Cd
                                                    xmlW5.WriteEndElement() 'End SchmeNm
                                                    xmlW5.WriteEndElement() 'End Othr
                                                    xmlW5.WriteEndElement() 'End Id

                                                    xmlW5.WriteEndElement() 'End DbtrAcct
                                                End If

                                                bTemp = False
                                                If Not EmptyString(oPayment.I_Name) Then
                                                    bTemp = True
                                                ElseIf Not EmptyString(oPayment.I_Adr1) Then
                                                    bTemp = True
                                                ElseIf Not EmptyString(oPayment.I_Adr2) Then
                                                    bTemp = True
                                                ElseIf Not EmptyString(oPayment.I_Adr3) Then
                                                    bTemp = True
                                                ElseIf Not EmptyString(oPayment.I_City) Then
                                                    bTemp = True
                                                ElseIf Not EmptyString(oPayment.I_Zip) Then
                                                    bTemp = True
                                                ElseIf Not EmptyString(oPayment.I_CountryCode) Then
                                                    bTemp = True
                                                Else
                                                    bTemp = False
                                                End If

                                                If bTemp Then
                                                    ' Our own name and address form Cdtr under the same
                                                    ' presence rules as the other party blocks.
                                                    xmlW5.WriteStartElement("Cdtr") 'Creditor here is INTERN

                                                    If Not EmptyString(oPayment.I_Name) Then
                                                        xmlW5.WriteStartElement("Nm")
                                                        xmlW5.WriteString(oPayment.I_Name.Trim)
                                                        xmlW5.WriteEndElement() 'END Nm
                                                        bTemp = True
                                                    End If

                                                    ' At least one of the address fields has been filled in
                                                    bTemp = False
                                                    If Not EmptyString(oPayment.I_Adr1) Then
                                                        bTemp = True
                                                    ElseIf Not EmptyString(oPayment.I_Adr2) Then
                                                        bTemp = True
                                                    ElseIf Not EmptyString(oPayment.I_Adr3) Then
                                                        bTemp = True
                                                    ElseIf Not EmptyString(oPayment.I_City) Then
                                                        bTemp = True
                                                    ElseIf Not EmptyString(oPayment.I_Zip) Then
                                                        bTemp = True
                                                    ElseIf Not EmptyString(oPayment.I_CountryCode) Then
                                                        bTemp = True
                                                    Else
                                                        bTemp = False
                                                    End If

                                                    If bTemp Then

                                                        xmlW5.WriteStartElement("PstlAdr")

                                                        'I_Zip
                                                        If Not EmptyString(oPayment.I_Zip) Then
                                                            xmlW5.WriteStartElement("PstCd")
                                                            xmlW5.WriteString(oPayment.I_Zip.Trim)
                                                            xmlW5.WriteEndElement() 'END PstCd
                                                        End If

                                                        'I_City
                                                        If Not EmptyString(oPayment.I_City) Then
                                                            xmlW5.WriteStartElement("TwnNm")
                                                            xmlW5.WriteString(oPayment.I_City.Trim)
                                                            xmlW5.WriteEndElement() 'END TwnNm
                                                        End If

                                                        'I_CountryCode
                                                        If Not EmptyString(oPayment.I_CountryCode) Then
                                                            xmlW5.WriteStartElement("Ctry")
                                                            xmlW5.WriteString(oPayment.I_CountryCode.Trim)
                                                            xmlW5.WriteEndElement() 'END Ctry
                                                        End If

                                                        'I_Adress1
                                                        If Not EmptyString(oPayment.I_Adr1) Then
                                                            xmlW5.WriteStartElement("AdrLine")
                                                            xmlW5.WriteString(oPayment.I_Adr1.Trim)
                                                            xmlW5.WriteEndElement() 'END AdrLine
                                                        End If

                                                        'I_Adress2
                                                        If Not EmptyString(oPayment.I_Adr2) Then
                                                            xmlW5.WriteStartElement("AdrLine")
                                                            xmlW5.WriteString(oPayment.I_Adr2.Trim)
                                                            xmlW5.WriteEndElement() 'END AdrLine
                                                        End If

                                                        'I_Adress3
                                                        If Not EmptyString(oPayment.I_Adr3) Then
                                                            xmlW5.WriteStartElement("AdrLine")
                                                            xmlW5.WriteString(oPayment.I_Adr3.Trim)
                                                            xmlW5.WriteEndElement() 'END AdrLine
                                                        End If

                                                        xmlW5.WriteEndElement() 'END PstlAdr

                                                    End If

                                                    xmlW5.WriteEndElement() ' </Cdtr>

                                                End If

                                                ' Our own account becomes CdtrAcct in the Othr/Id
                                                ' form.
                                                If Not EmptyString(oPayment.I_Account) Then
                                                    xmlW5.WriteStartElement("CdtrAcct")
                                                    xmlW5.WriteStartElement("Id")
                                                    xmlW5.WriteStartElement("Othr")
                                                    xmlW5.WriteStartElement("Id")
                                                    xmlW5.WriteString(oPayment.I_Account.Trim)
                                                    xmlW5.WriteEndElement() 'End Id
                                                    xmlW5.WriteStartElement("SchmeNm")
                                                    xmlW5.WriteStartElement("Cd")

                                                    If IsIBANNumber(oPayment.I_Account, False, False, "") < 0 Then
                                                        xmlW5.WriteString("IBAN")
                                                    Else
                                                        xmlW5.WriteString("BBAN")
                                                    End If

                                                    xmlW5.WriteEndElement() 'End Cd
                                                    xmlW5.WriteEndElement() 'End SchmeNm
                                                    xmlW5.WriteEndElement() 'End Othr
                                                    xmlW5.WriteEndElement() 'End Id

                                                    xmlW5.WriteEndElement() 'End CdtrAcct
                                                End If

                                                xmlW5.WriteEndElement() ' End RltdPties

                                                ' Bank of the Debitor
                                                If oPayment.BANK_SWIFTCode <> "" Or oPayment.BANK_Name <> "" Or oPayment.BANK_Adr1 <> "" Or oPayment.BANK_CountryCode <> "" Then

                                                    ' The counterparty bank is written as DbtrAgt, with
                                                    ' the same presence test and layout as CdtrAgt in
                                                    ' the outgoing branch.
                                                    xmlW5.WriteStartElement("RltdAgt")
                                                    xmlW5.WriteStartElement("DbtrAgt")

                                                    xmlW5.WriteStartElement("FinInstnId")
                                                    If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                                        xmlW5.WriteStartElement("BIC")
                                                        xmlW5.WriteString(oPayment.BANK_SWIFTCode)
                                                        xmlW5.WriteEndElement() 'End BIC
                                                    End If

                                                    If Not EmptyString(oPayment.BANK_Name) Then
                                                        xmlW5.WriteStartElement("Nm")
                                                        xmlW5.WriteString(oPayment.BANK_Name)
                                                        xmlW5.WriteEndElement() 'End Nm
                                                    End If

                                                    xmlW5.WriteStartElement("PstlAdr")

                                                    ' Country
                                                    If Not EmptyString(oPayment.BANK_CountryCode) Then
                                                        xmlW5.WriteStartElement("Ctry")
                                                        xmlW5.WriteString(oPayment.BANK_CountryCode)
                                                        xmlW5.WriteEndElement() 'End Ctry
                                                    End If

                                                    ' Address line 1
                                                    If Not EmptyString(oPayment.BANK_Adr1) Then
                                                        xmlW5.WriteStartElement("AdrLine")
                                                        xmlW5.WriteString(oPayment.BANK_Adr1)
                                                        xmlW5.WriteEndElement() 'End AdrLine
                                                    End If

                                                    ' Address line 2
                                                    If Not EmptyString(oPayment.BANK_Adr2) Then
                                                        xmlW5.WriteStartElement("AdrLine")
                                                        xmlW5.WriteString(oPayment.BANK_Adr2)
                                                        xmlW5.WriteEndElement() 'End AdrLine
                                                    End If

                                                    ' Address line 3
                                                    If Not EmptyString(oPayment.BANK_Adr3) Then
                                                        xmlW5.WriteStartElement("AdrLine")
                                                        xmlW5.WriteString(oPayment.BANK_Adr3)
                                                        xmlW5.WriteEndElement() 'End AdrLine
                                                    End If

                                                    xmlW5.WriteEndElement() '  End PstlAdr

                                                    xmlW5.WriteEndElement() ' End FinInstnId

                                                    xmlW5.WriteEndElement() '  </DbtrAgt>

                                                    xmlW5.WriteEndElement() '  </RltdAgt>

                                                End If

                                                ' RmtInf
                                                bInvoices = True

                                                ' For non-outgoing payments, structured remittance
                                                ' is chosen by pay code: IsOCR, IsAutogiro or one of
                                                ' the three listed codes. The per-invoice output
                                                ' matches the outgoing branch: a SCOR reference when
                                                ' Unique_Id is set, otherwise a CINV/CREN document
                                                ' number plus an absolute amount.
                                                If IsOCR(oPayment.PayCode) Or IsAutogiro(oPayment.PayCode) Or oPayment.PayCode = "610" Or oPayment.PayCode = "629" Or oPayment.PayCode = "801" Then
                                                    ' Write all the invoices

                                                    For Each oInvoice In oPayment.Invoices
                                                        If bInvoices Then
                                                            xmlW5.WriteStartElement("RmtInf")
                                                            bInvoices = False
                                                        End If
                                                        xmlW5.WriteStartElement("Strd")

                                                        If Not EmptyString(oInvoice.Unique_Id) Then
                                                            xmlW5.WriteStartElement("RfrdDocAmt")
                                                            xmlW5.WriteStartElement("RmtdAmt")    'Invoice Amount
                                                            xmlW5.WriteStartAttribute("Ccy")
                                                            xmlW5.WriteValue(sCurrency)
                                                            xmlW5.WriteEndAttribute() 'End Attr currency
                                                            xmlW5.WriteString(ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", "."))
                                                            xmlW5.WriteEndElement() 'End RmtdAmt
                                                            xmlW5.WriteEndElement() ' End RfrdDocAmt

                                                            xmlW5.WriteStartElement("CdtrRefInf")
                                                            xmlW5.WriteStartElement("Tp")
                                                            xmlW5.WriteStartElement("CdOrPrtry")
                                                            xmlW5.WriteStartElement("Cd")
                                                            xmlW5.WriteString("SCOR") '(SCOR = Structured creditor reference or KID)
                                                            xmlW5.WriteEndElement() 'End Cd
                                                            xmlW5.WriteEndElement() 'End CdOrPrtry
                                                            xmlW5.WriteEndElement() 'End Tp

                                                            xmlW5.WriteStartElement("Ref")
                                                            xmlW5.WriteString(oInvoice.Unique_Id)
                                                            xmlW5.WriteEndElement() 'End Ref

                                                            xmlW5.WriteEndElement() ' End CdtrRefInf

                                                        Else
                                                            sInvoiceNo = ""
                                                            If Not oInvoice.InvoiceNo Is Nothing Then
                                                                If oInvoice.InvoiceNo.Length > 0 Then
                                                                    sInvoiceNo = oInvoice.InvoiceNo.Trim
                                                                End If
                                                            End If
                                                            If sInvoiceNo = "" Then
                                                                If Not oInvoice.CustomerNo Is Nothing Then
                                                                    If oInvoice.CustomerNo.Length > 0 Then
                                                                        sInvoiceNo = oInvoice.CustomerNo.Trim
                                                                    End If
                                                                End If
                                                            End If

                                                            If Not EmptyString(sInvoiceNo) Then

                                                                xmlW5.WriteStartElement("RfrdDocInf")
                                                                xmlW5.WriteStartElement("Tp")
                                                                xmlW5.WriteStartElement("CdOrPrtry")
                                                                xmlW5.WriteStartElement("Cd")

                                                                If oInvoice.MON_InvoiceAmount > -0.000001 Then 'Invoice
                                                                    xmlW5.WriteString("CINV")
                                                                Else 'CreditNote
                                                                    xmlW5.WriteString("CREN")
                                                                End If

                                                                xmlW5.WriteEndElement() 'End Cd
                                                                xmlW5.WriteEndElement() 'End CdOrPrtry
                                                                xmlW5.WriteEndElement() 'End Tp

                                                                xmlW5.WriteStartElement("Nb")
                                                                xmlW5.WriteString(sInvoiceNo)
                                                                xmlW5.WriteEndElement() ' End Nb

                                                                xmlW5.WriteEndElement() ' End RfrdDocInf

                                                            End If

                                                            xmlW5.WriteStartElement("RfrdDocAmt")

                                                            If oInvoice.MON_InvoiceAmount > -0.000001 Then
                                                                xmlW5.WriteStartElement("RmtdAmt")    'Invoice Amount
                                                            Else
                                                                xmlW5.WriteStartElement("CdtNoteAmt")
                                                            End If
                                                            xmlW5.WriteStartAttribute("Ccy")
                                                            xmlW5.WriteValue(sCurrency)
                                                            xmlW5.WriteEndAttribute() 'End Attr currency
                                                            xmlW5.WriteString(ConvertFromAmountToString(Math.Abs(oInvoice.MON_InvoiceAmount), "", "."))
                                                            xmlW5.WriteEndElement() 'End Amt

                                                            xmlW5.WriteEndElement() ' End RfrdDocAmt

                                                        End If
                                                        xmlW5.WriteEndElement() ' End Strd
                                                    Next oInvoice

                                                    If Not bInvoices Then
                                                        xmlW5.WriteEndElement() ' End RmtInf
                                                    End If
                                                Else
                                                    ' Other pay codes get unstructured Ustrd lines from
                                                    ' the invoices' free texts. Again, RmtInf is opened
                                                    ' only when a non-blank text exists.
                                                    bInvoices = True
                                                    For Each oInvoice In oPayment.Invoices
                                                        For Each oFreetext In oInvoice.Freetexts
                                                            If bInvoices Then
                                                                If Not EmptyString(oFreetext.Text) Then
                                                                    xmlW5.WriteStartElement("RmtInf")
                                                                    bInvoices = False
                                                                End If
                                                            End If
                                                            If Not EmptyString(oFreetext.Text) Then
                                                                xmlW5.WriteStartElement("Ustrd")
                                                                xmlW5.WriteString(oFreetext.Text.Trim)
                                                                xmlW5.WriteEndElement() 'End Ustrd
                                                            End If
                                                        Next oFreetext
                                                    Next oInvoice

                                                    If Not bInvoices Then
                                                        xmlW5.WriteEndElement() ' End RmtInf
                                                    End If

                                                End If

                                                xmlW5.WriteEndElement() ' End TxDtls
                                            End If

                                            ' Marking the payment Exported keeps it out of later
                                            ' passes, lets AllPaymentsMarkedAsExported end the
                                            ' pass loop, and stops later calls for the same format
                                            ' from writing it again.
                                            oPayment.Exported = True
                                        End If
                                    Next oPayment

                                    ' Clearing the marks lets the next MarkIdenticalPayments call
                                    ' select a fresh group. The pass loop stops once GroupPayments
                                    ' reports every payment exported.
                                    oGroupPayments.RemoveSpecialMark()
                                    If oGroupPayments.AllPaymentsMarkedAsExported Then
                                        Exit For
                                    End If

                                Next lCounter
                            End If
                        Next oBatch

                    End If
                    ' With the integrator flag set, a BabelFile that had nothing for this output
                    ' loses its EDI_MessageNo.
                    If bVismaIntegratorActive Then
                        If Not bBatchHasBeenExported Then
                            oBabel.EDI_MessageNo = ""
                        End If
                    End If
                Next oBabel

                ' Closes the last Ntry and Ntfctn still open after all BabelFiles. When nothing
                ' was written no Ntfctn was opened, so nothing is closed.
                If bWriteFile Then
                    If bNtryOpen Then
                        xmlW5.WriteEndElement() ' End NtryDtls
                        xmlW5.WriteEndElement() ' End Ntry
                    End If
                    xmlW5.WriteEndElement() ' End Ntfctn
                End If

                ' Closing commits the written nodes into oEntity, and the DOM pass below needs
                ' them there.
                xmlW5.Close()
            End Using

            ' Namespace attributes are added only to a non-empty document: the Swiss schema
            ' namespace for the Swiss-schema bank value, and the ISO 20022 camt.054.001.02 urn for
            ' every other bank.
            If bWriteFile Then
                If eBank = BabelFiles.Bank.UBS_Bank_Switzerland Then
                    sBankFormingDocument = "http://www.six-interbank-clearing.com/de/camt.054.001.02.ch.02.xsd"
                Else
                    sBankFormingDocument = "urn:iso:std:iso:20022:tech:xsd:camt.054.001.02"
                End If
                sW3URL = "http://www.w3.org/2001/XMLSchema-instance"

                oMessage.SetAttribute("xmlns", sBankFormingDocument)
                ' xsi is declared for every bank except Miderel_eGateway. schemaLocation is added
                ' except for Miderel_eGateway and one further bank value. Passing the xsi
                ' namespace URI to SetAttribute makes it serialize as xsi:schemaLocation.
                If Not eBank = BabelFiles.Bank.Miderel_eGateway Then
                    oMessage.SetAttribute("xmlns:xsi", sW3URL)
                End If

                If Not eBank = BabelFiles.Bank.Swedbank And Not eBank = BabelFiles.Bank.Miderel_eGateway Then
                    If eBank = BabelFiles.Bank.UBS_Bank_Switzerland Then
                        oMessage.SetAttribute("schemaLocation", sW3URL, "http://www.six-interbank-clearing.com/de/camt.054.001.02.ch.02.xsd  camt.054.001.02.ch.02.xsd")
                    Else
                        oMessage.SetAttribute("schemaLocation", sW3URL, "urn:iso:std:iso:20022:tech:xsd:camt.054.001.02 camt.054.001.02.xsd")
                    End If
                End If
            End If

            ' Dropping these references leaves the document intact; from here on only oXMLDocument
            ' is needed.
            oRoot = Nothing
            xmlSingleNode3 = Nothing
            xmlSingleNode2 = Nothing
            oEntity = Nothing
            oMessage = Nothing
            xmlDeclaration = Nothing
            xmlNodeListAmount1 = Nothing

            ' Add the sum of the amounts as Amt in each Ntry
            If bWriteFile Then
                ' The elements were created without a namespace, so this plain path still matches
                ' after the xmlns attribute was set.
                xmlNodeList = oXMLDocument.SelectNodes("/Document/BkToCstmrDbtCdtNtfctn/Ntfctn/Ntry")

                ' For each Ntry, sums the TxAmt/Amt values of all its TxDtls. Val reads the
                ' dot-decimal text, and the factor 100 turns it back into the hundredths that
                ' ConvertFromAmountToString takes. Example: 100.50 and 20.00 give 10050 + 2000 =
                ' 12050, written as 120.50 in the same form as the inputs. An Ntry without TxAmt
                ' gets 0 and no Ccy.
                For lCounter = 0 To xmlNodeList.Count - 1
                    dControlAmount = 0
                    dAmountSum = 0
                    sTmpString = ""

                    xmlNodeListAmount = xmlNodeList.Item(CInt(lCounter)).SelectNodes("NtryDtls/TxDtls/AmtDtls/TxAmt/Amt")
                    For iAmountCounter = 0 To xmlNodeListAmount.Count - 1
                        ' Sum them, multiplied by 100
                        dAmountSum = dAmountSum + Val(xmlNodeListAmount.Item(CInt(iAmountCounter)).InnerText) * 100

                        ' Collect currency, assume only one ccy pr. Ntry
                        If dControlAmount = 0 Then
                            ' Only the first Amt's currency is taken, and it is used for the whole
                            ' entry's total.
                            sTmpString = xmlNodeListAmount.Item(CInt(iAmountCounter)).Attributes.GetNamedItem("Ccy").Value
                        End If

                        dControlAmount = dControlAmount + 1
                    Next iAmountCounter

                    ' New element inserted before CdtDbtInd
                    xmlSingleNode3 = xmlNodeList.Item(CInt(lCounter)).SelectSingleNode("CdtDbtInd")
                    xmlSingleNode2 = oXMLDocument.CreateElement("Amt")

                    If Not EmptyString(sTmpString) Then
                        xmlAttribute = oXMLDocument.CreateAttribute("Ccy")
                        xmlAttribute.Value = sTmpString
                        xmlSingleNode2.SetAttributeNode(xmlAttribute)
                    End If

                    xmlSingleNode2.InnerText = ConvertFromAmountToString(dAmountSum, "", ".")
                    xmlNodeList.Item(CInt(lCounter)).InsertBefore(xmlSingleNode2, xmlSingleNode3)

                Next lCounter
            End If

            ' The document is saved even when nothing was written and is deleted below.
            ' StreamWriter overwrites an existing file and writes UTF-8, which matches the
            ' declaration.
            Using sw As New System.IO.StreamWriter(sFILE_Name)
                sw.Write(oXMLDocument.OuterXml)
                sw.Close()
            End Using

            oXMLDocument = Nothing

            ' An output without payments is removed rather than left behind as an empty Document.
            If Not bWriteFile Then
                fs = New Scripting.FileSystemObjectClass
                fs.DeleteFile(sFILE_Name, True)
            Else
                'Validates the file
                fs = New Scripting.FileSystemObjectClass
                ' Schema validation runs only when RunTime() is true and camt.054.001.02.xsd sits
                ' in the application folder. Otherwise the validation flags below stay as the
                ' shared state left them.
                If RunTime() Then
                    If fs.FileExists(My.Application.Info.DirectoryPath & "\camt.054.001.02.xsd") Then
                        XMLValidate(My.Application.Info.DirectoryPath & "\camt.054.001.02.xsd", "urn:iso:std:iso:20022:tech:xsd:camt.054.001.02", sFILE_Name, False, Nothing)
                    End If
                End If

                ' Validation errors, and failing those warnings, stop the export when the client
                ' control level is above 0 or RunTime() is false. Both join aValidationError into
                ' message 35074. The Throw lands in the Catch below, so the caller sees a
                ' PaymentException while the written file stays on disk.
                If bValidationErrorExists Then
                    If eClientControlLevel > 0 Or Not RunTime() Then

                        'Make errormessage
                        For Each sTmpString In aValidationError
                            sDummy = sDummy & sTmpString & vbCrLf
                        Next sTmpString

                        Throw New Exception(LRS(35074, sDummy, sFILE_Name, Nothing))
                    End If
                ElseIf bValidationWarningExists Then
                    If eClientControlLevel > 0 Or Not RunTime() Then

                        'Make errormessage
                        For Each sTmpString In aValidationError
                            sDummy = sDummy & sTmpString & vbCrLf
                        Next sTmpString

                        Throw New Exception(LRS(35074, sDummy, sFILE_Name, Nothing))
                    End If
                End If
            End If

        Catch ex As Exception

            ' Every failure inside Try, including Err.Raise calls and validation throws, is
            ' wrapped with the function name, the payment being processed at that moment (possibly
            ' Nothing or the last one iterated) and the file name.
            Throw New Payment.PaymentException("Function: WriteISO_Camt_054_001_02" & vbCrLf & ex.Message, ex, oPayment, "", sFILE_Name)

        Finally

            ' Closes the last DAL connection on success and on failure alike.
            If Not oDal Is Nothing Then
                oDal.Close()
                oDal = Nothing
            End If
            If Not fs Is Nothing Then fs = Nothing
            If Not oRoot Is Nothing Then oRoot = Nothing
            If Not xmlSingleNode3 Is Nothing Then xmlSingleNode3 = Nothing
            If Not xmlSingleNode2 Is Nothing Then xmlSingleNode2 = Nothing
            If Not oMessage Is Nothing Then oMessage = Nothing
            If Not oEntity Is Nothing Then oEntity = Nothing
            If Not xmlDeclaration Is Nothing Then xmlDeclaration = Nothing
            If Not oXMLDocument Is Nothing Then oXMLDocument = Nothing
            If Not fs Is Nothing Then fs = Nothing

        End Try

        ' Reached only when nothing was thrown, so True is the only value ever returned.
        Return True

    End Function

End Module
