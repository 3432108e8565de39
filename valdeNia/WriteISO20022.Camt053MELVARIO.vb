Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Xml

' Alle funksjoner for å skrive ISO 20022 meldinger
Partial Module WriteISO20022

    ''' <summary>
    ''' Writes a camt.053.001.02 statement from every payment of oBabelFiles that passes the
    ''' selection rule below, one Stmt per run of payments on the same I_Account. Each written
    ''' payment is marked Exported, and PayType, E_Account and E_AccountType may be changed on the
    ''' payment objects. sFrDtTm and sToDtTm are expected as yyyyMMdd. sOrgnlBizQry goes into GrpHdr
    ''' and must not be Nothing. With bJustReturnXMLDoc the document comes back in XMLDocReturn, and
    ''' nothing is written or validated. The function never returns False: any failure is rethrown
    ''' as a PaymentException.
    ''' </summary>
    Public Function WriteISO_CAMT_053_001_02_MELVARIO(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef sFILE_Name As String, ByRef iVB_Format_ID As Integer, ByRef sVB_I_Account As String, ByRef sVB_AdditionalID As String, ByRef sVB_CompanyNo As String, ByRef sVB_Branch As String, ByRef sVB_ClientNo As String, ByRef sSpecial As String, ByRef eBank As BabelFiles.Bank, ByRef sOrgnlBizQry As String, ByVal sFrDtTm As String, ByVal sToDtTm As String, ByVal bLimited As Boolean, Optional ByRef bJustReturnXMLDoc As Boolean = False, Optional ByRef XMLDocReturn As System.Xml.XmlDocument = Nothing) As Boolean

        ' XML-related
        Dim oXMLDoc As System.Xml.XmlDocument
        ' xmlDec holds the declaration node (version 1.0, UTF-8, standalone yes). It is created
        ' before the root exists and ends up as the first child of the document. It is released
        ' again after the DOM passes and once more in Finally.
        Dim xmlDec As System.Xml.XmlDeclaration
        ' oXMLRoot is the Document element, which gets its namespace attributes only at the very
        ' end. oXMLStatement is BkToCstmrStmt, the one element under which the streaming writer
        ' puts GrpHdr and every Stmt. Both are built through the DOM before the writer exists.
        Dim oXMLRoot, oXMLStatement As System.Xml.XmlElement
        ' The two DOM passes after streaming share oXMLNodelist and oXMLNodelist2. The outer list
        ' holds every Ntry, and later every TxsSummry. The inner list holds the TxAmt amounts of
        ' one entry, and later the Ntry elements of one statement.
        Dim oXMLNodes, oXMLNodelist, oXMLNodelist2 As System.Xml.XmlNodeList
        ' In the DOM passes, oXMLParent is the node an insert goes in front of or an append goes
        ' into. oXMLElement and oXMLElement2 hold the node just read or just created, and
        ' oXMLAmount holds the Amt of the entry being summed. The names are reused from step to
        ' step, so each step assigns them before it reads them.
        Dim oXMLParent, oXMLElement, oXMLAmount, oXMLElement2 As System.Xml.XmlElement
        Dim oXMLAttribute As System.Xml.XmlAttribute
        ' sNamespace is the camt.053.001.02 URN that becomes the default namespace of the root.
        ' sXsiNamespace is the schema-instance namespace bound to the xsi prefix. Both are set
        ' only when at least one payment was written.
        Dim sNamespace, sXsiNamespace As String
        ' oFs3 is created only after the document has been written to sFILE_Name. It is used
        ' either to delete an empty result or to check whether the schema file lies in the
        ' application folder before validation.
        Dim oFs3 As Scripting.FileSystemObject
        ' sValidationErrors gathers every message of aValidationError, each followed by a line
        ' break. The one exception raised after validation therefore reports every problem found,
        ' not just the first.
        Dim sValidationErrors As String
        Dim sVersionString As String
        Dim oGroupPayments As GroupPayments
        Dim bExportoBabel_File, bExportoBabel_Batch, bExportoBabel_Payment As Boolean
        Dim iTransaction As Long = 0
        Dim iExportCounter As Long = 0
        ' bWriteOccured turns True at the first payment that passes the BIC and currency checks
        ' and is never reset. It decides whether the last Stmt and entry are closed, whether the
        ' namespace is set, whether both DOM passes run, and whether the written file is kept and
        ' validated or deleted again.
        Dim bWriteOccured As Boolean
        ' bFileIsExported is the match flag of the profile account search. It is True once a
        ' profile account equals I_Account, or for any account under the special sSpecial value,
        ' and False when nothing matched. Every read of oClient after the search is guarded by it,
        ' because oClient only points at a matched client when it is True.
        Dim bFileIsExported As Boolean = False
        Dim bSpecifiedBankFound As Boolean = False
        ' sOldI_Account starts empty, so the first payment triggers the profile lookup unless its
        ' own I_Account is empty too. In that case no lookup runs, sAcctSvcrRef stays empty, and
        ' the BIC check stops the export with 15144.
        Dim sOldI_Account As String = ""
        Dim bLocalExportDone, bAdjustStrdRfrdDocInfForSchemaValidation As Boolean
        Dim eValidationLevel As BabelFiles.ControlLevel = BabelFiles.ControlLevel.NormalControl
        ' iLineCounter is the round counter over one batch during streaming. It then serves as the
        ' index over every Ntry in the first DOM pass and over every TxsSummry in the second. Each
        ' loop sets it from scratch, so no value carries over between these uses.
        Dim iLineCounter As Long = 0
        Dim iInnerCounter As Long = 0
        ' sXMLAddressString is a scratch string used for many values in turn. These include MsgId,
        ' timestamps, the statement Id, the account, the booking and value dates, the
        ' Domain&Family&SubFamily code, the agent identifier, the pieces of a parsed exchange text
        ' and, in the DOM passes, the entry currency. Each use assigns it before reading, so an
        ' old value never reaches the output.
        Dim sXMLAddressString As String
        ' sEndToEndId never holds REF_EndToEnd. It is cleared for each payment and only receives
        ' the whole freetext that marked the payment cross-border. The AmtDtls parse and the
        ' missing-SWIFT exception read it later.
        Dim sEndToEndId As String
        ' iPos is the zero-based position of the exchange-rate marker inside sEndToEndId. It is -1
        ' when the marker is missing or the expected dot before it is not there, and values are
        ' only taken when it is above 4.
        Dim iPos As Integer
        ' sCRNM is the document number for RfrdDocInf. It is the trimmed InvoiceNo when that has
        ' characters, otherwise the trimmed CustomerNo, otherwise empty. When it is empty,
        ' RfrdDocInf is left out and only RfrdDocAmt is written.
        Dim sCRNM As String
        Dim bFirstRmtInf As Boolean
        Dim sErrorString As String = ""
        ' bHasStartedStatement marks that GrpHdr has been written. It starts False and is never
        ' reset, so a second BabelFile in the same call writes no second header.
        Dim bHasStartedStatement As Boolean
        Dim sOldGLN_Buyer As String = ""
        Dim sCompanyNo As String = ""
        Dim sDivision As String = ""
        Dim sCompanyName As String = ""
        Dim sClientName As String = ""
        Dim sClientCompanyNo As String = ""
        Dim sClientDivision As String = ""
        Dim sCountry As String
        Dim eCountryName As BabelFiles.CountryName
        ' sCurrency is reset to empty for each client the lookup visits and is only set when an
        ' account matches. A lookup that visits clients but matches nothing therefore leaves it
        ' empty, and the three-character check stops the export with 15144. When no lookup runs,
        ' it keeps the currency of the account looked up before.
        Dim sCurrency As String = ""
        ' sAcctSvcrRef is the trimmed SWIFTAddress of the matched account: the BIC that must have
        ' 8 or 11 characters and that Svcr carries. It is not cleared when a lookup finds no
        ' match, so an unmatched account keeps the BIC of the account looked up before it.
        Dim sAcctSvcrRef As String = ""
        ' dTmp keeps the message-number offset of the last matched client. GrpHdr reads it only
        ' once, for the first exported payment, so offsets of clients matched later in the call do
        ' not change MsgId.
        Dim dTmp As Double
        Dim sSetupCompanyNo As String = ""
        Dim sSetupDivision As String = ""
        Dim bRemoveBICInSEPA As Boolean
        ' sInstrId is built once, inside GrpHdr, and then reused as the leading part of every
        ' statement Id. All statements of one call therefore share the same prefix and differ only
        ' in the BabelFile index and the batch counter.
        Dim sInstrId As String
        Dim dMsgNumber As Double
        Dim sTmpString As String
        Dim iMaxStatementNumber, iStatementNumber As Integer
        ' bNewStatement starts True so that the first exported payment opens a Stmt. An I_Account
        ' change and the payment count limit set it again. It is cleared as soon as the Stmt
        ' header has been written.
        Dim bNewStatement As Boolean = True
        ' bStatementStarted tells whether any Stmt has been opened on the writer, so the closes of
        ' a previous Stmt are skipped before the very first one. It is never cleared; the end of
        ' streaming relies on bWriteOccured instead.
        Dim bStatementStarted As Boolean
        Dim bFirstNtryInfo As Boolean = True
        ' bNtryOpen is True while an Ntry and its NtryDtls are open on the writer. Every place
        ' that closes them tests it first, so each Ntry is closed once and the writer's nesting
        ' matches the elements it opened.
        Dim bNtryOpen As Boolean = False
        Dim sStatementId As String
        ' sLastCurrency is the currency of the current entry: MON_InvoiceCurrency when the payment
        ' has one, otherwise the account currency. Every TxAmt, the InstdAmt fallback and each
        ' remittance amount of the payment use it. In the first DOM pass, the Ccy of the first
        ' TxAmt becomes the Ccy of the entry Amt.
        Dim sLastCurrency As String
        Dim bAddressExists As Boolean
        ' In the first DOM pass, nTotalAmount holds the amount of one entry in hundredths. nCount
        ' holds the number of TxAmt amounts read for it and only serves to take the currency from
        ' the first one. Both are reset for every entry.
        Dim nTotalAmount, nCount As Double
        ' eTransactionType is set for each payment from the sign of MON_InvoiceAmount when its
        ' Ntry is opened. It is read for every invoice of that payment in RltdPties and RltdAgts.
        ' It starts as Unknown, but no TxDtls is written before the Ntry has set it.
        Dim eTransactionType As BabelFiles.TypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Unknown
        ' These Doubles hold one statement's sums in hundredths and its entry counts. Debit and
        ' credit sums are both gathered as negative numbers. The Abs calls and the sign test in
        ' the totals rely on that, so a change to either accumulation must be matched in the
        ' totals.
        Dim iTotalSum, iNoTotal, iDebitSum, iNoDebit, iCreditSum, iNoCredit As Double
        Dim sOldI_EnterpriseNo As String
        Dim sOldIDENT_Sender As String
        Dim bCreditline As Boolean = False
        ' bUseAcctSrvrRef decides whether CdtrAgt is written, and bUseDbtrAgt whether DbtrAgt is.
        ' They depend on opposite transaction directions, so at most one agent appears in each
        ' RltdAgts.
        Dim bUseAcctSrvrRef As Boolean = False
        Dim bUseDbtrAgt As Boolean = False
        ' sXMLString only holds UNBSegmentet or UNHSegmentet of the current BabelFile, for their
        ' empty tests in Ownr.
        Dim sXMLString As String

        ' Any Err.Raise, Throw or library exception inside this block goes to the Catch at the
        ' end, and nothing after the failing step runs. A failure before the StreamWriter step
        ' leaves no file behind. Payments written before the failure keep their Exported mark in
        ' memory.
        Try
            ' eValidationLevel starts at NoControl and only changes when a matching client account
            ' is found.
            eValidationLevel = BabelFiles.ControlLevel.NoControl
            ' Once more than this many payments have been exported, a new Stmt is started.
            iMaxStatementNumber = 9999
            iStatementNumber = 0

            ' One grouping object serves every batch of every BabelFile. Its Batch property is set
            ' again in each round before it marks payments, so it always works on the batch being
            ' exported.
            oGroupPayments = New GroupPayments
            oGroupPayments.GroupCrossBorderPayments = True
            oGroupPayments.SetGroupingParameters(True, True, True, True, True, True, True, False, False)

            oXMLDoc = New System.Xml.XmlDocument
            oXMLDoc.PreserveWhitespace = True

            xmlDec = oXMLDoc.CreateXmlDeclaration("1.0", "UTF-8", "yes")

            ' The version string is the ProductVersion of the library file in the application
            ' folder, with each ".0." collapsed to a single dot. GetVersionInfo throws when that
            ' file is absent, and the export then ends in the Catch before any payment is read.
            sVersionString = Replace(System.Diagnostics.FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\valdeNia.dll").ProductVersion, ".0.", ".")
            oXMLRoot = oXMLDoc.CreateElement("Document")
            ' DocumentElement is still Nothing here, so InsertBefore appends the declaration.
            ' Appending the root afterwards keeps the declaration first in the output.
            oXMLDoc.InsertBefore(xmlDec, oXMLDoc.DocumentElement)
            oXMLDoc.AppendChild(oXMLRoot)

            ' BkToCstmrStmt is attached to the root before the writer is opened on it. The
            ' navigator's writer adds every streamed element as a child of this element, so GrpHdr
            ' and all Stmt elements appear below it in the order they are written.
            oXMLStatement = oXMLDoc.CreateElement("BkToCstmrStmt")
            oXMLRoot.AppendChild(oXMLStatement)

            ' All statement content is streamed through this writer into the DOM under
            ' BkToCstmrStmt. The amount and totals passes after it work on the DOM.
            Using oXmlWriter As XmlWriter = oXMLStatement.CreateNavigator.AppendChild

                ' Each BabelFile is first scanned for any selectable payment, and only then are
                ' its batches walked. A BabelFile with nothing to export adds no statement, and
                ' its Index never appears in a statement Id.
                For Each oBabel In oBabelFiles
                    ' The flag is reset for each BabelFile. Inside the scan it is tested after
                    ' every payment, so the first payment that sets it ends the scan.
                    bExportoBabel_File = False
                    For Each oBatch In oBabel.Batches
                        For Each oPayment In oBatch.Payments
                            ' Selection rule, repeated for batches and payments: the payment must
                            ' belong to iVB_Format_ID and must not be Exported. With
                            ' bVB_MultiFiles, VB_ClientNo must equal sVB_ClientNo, and a non-empty
                            ' sVB_I_Account then also requires a matching I_Account. Option
                            ' Compare Text makes these comparisons case-insensitive.
                            If oPayment.VB_FilenameOut_ID = iVB_Format_ID And oPayment.Exported = False Then
                                ' Without bVB_MultiFiles, every unexported payment of the format
                                ' counts, whatever its client number or account.
                                If bVB_MultiFiles = False Then
                                    bExportoBabel_File = True
                                Else
                                    ' A payment whose VB_ClientNo differs from sVB_ClientNo leaves
                                    ' the flag unchanged, and the account test below is skipped
                                    ' for it. A matching I_Account alone therefore cannot select a
                                    ' payment in this scan.
                                    If oPayment.VB_ClientNo = sVB_ClientNo Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                bExportoBabel_File = True
                                            End If
                                        Else
                                            bExportoBabel_File = True
                                        End If
                                        ' A non-empty sVB_I_Account can turn the flag back to
                                        ' False after the client test set it. An empty
                                        ' sVB_I_Account leaves the client result as it is.
                                        If sVB_I_Account <> "" Then
                                            If oPayment.I_Account = sVB_I_Account Then
                                                bExportoBabel_File = True
                                            Else
                                                bExportoBabel_File = False
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            ' One selected payment is enough to export the BabelFile. Its batches
                            ' are tested one by one below.
                            If bExportoBabel_File Then
                                Exit For
                            End If
                        Next
                        ' Leaving the batch loop ends only the scan. The export walk below starts
                        ' again at the first batch of the file and tests each batch on its own.
                        If bExportoBabel_File Then
                            Exit For
                        End If
                    Next
                    If bExportoBabel_File Then
                        ' iExportCounter numbers the exported batches of this BabelFile and goes
                        ' into the statement Id.
                        iExportCounter = 0

                        If oBabel.ImportFormat = BabelFiles.FileType.CREMUL Or oBabel.ImportFormat = BabelFiles.FileType.Camt054 Then
                            bLocalExportDone = True
                        End If

                        ' Every batch is scanned with the selection rule before any of its
                        ' payments is written. Batches without selectable payments are passed over
                        ' and do not raise iExportCounter.
                        For Each oBatch In oBabel.Batches
                            bExportoBabel_Batch = False
                            For Each oPayment In oBatch.Payments
                                If oPayment.VB_FilenameOut_ID = iVB_Format_ID And oPayment.Exported = False Then
                                    If bVB_MultiFiles = False Then
                                        bExportoBabel_Batch = True
                                    Else
                                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                    bExportoBabel_Batch = True
                                                End If
                                            Else
                                                bExportoBabel_Batch = True
                                            End If
                                        End If
                                        ' Here the account test runs even when the client test did
                                        ' not match, unlike in the file scan above. With a
                                        ' non-empty sVB_I_Account the account alone decides the
                                        ' batch flag; with an empty one only the client test
                                        ' counts.
                                        If sVB_I_Account <> "" Then
                                            If oPayment.I_Account = sVB_I_Account Then
                                                bExportoBabel_Batch = True
                                            Else
                                                bExportoBabel_Batch = False
                                            End If
                                        End If
                                    End If
                                End If
                                If bExportoBabel_Batch Then
                                    Exit For
                                End If
                            Next
                            ' A batch that passes the scan takes the next counter value. A new
                            ' batch on the same I_Account does not open a new Stmt, so its
                            ' payments join the open statement and its balances and counter value
                            ' are not written.
                            If bExportoBabel_Batch Then
                                iExportCounter = iExportCounter + 1
                                iTransaction = 0
                                sErrorString = ""

                                ' The batch is passed over at most Payments.Count times, so the
                                ' loop ends even if the grouping marks nothing. It is left earlier
                                ' once every payment is exported.
                                For iLineCounter = 1 To oBatch.Payments.Count
                                    bFirstNtryInfo = True
                                    iTransaction = 0
                                    sErrorString = ""
                                    ' The grouping is pointed at this batch again in every round
                                    ' before it marks payments.
                                    oGroupPayments.Batch = oBatch
                                    ' The False argument is passed as given. Whatever the grouping
                                    ' marks decides what this round writes. A round in which
                                    ' nothing is marked writes nothing, and the loop moves on to
                                    ' the next round.
                                    oGroupPayments.MarkIdenticalPayments(False)

                                    ' The selection rule is applied once more to each payment.
                                    ' This time the account test is only reached when the client
                                    ' test passed.
                                    For Each oPayment In oBatch.Payments
                                        ' The flag is reset for every payment, unlike the file and
                                        ' batch flags, so each payment is judged on its own.
                                        bExportoBabel_Payment = False
                                        If oPayment.VB_FilenameOut_ID = iVB_Format_ID And oPayment.Exported = False Then
                                            If bVB_MultiFiles = False Then
                                                bExportoBabel_Payment = True
                                            Else
                                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                            bExportoBabel_Payment = True
                                                        End If
                                                    Else
                                                        bExportoBabel_Payment = True
                                                    End If
                                                End If
                                                If bExportoBabel_Payment And sVB_I_Account <> "" Then
                                                    If oPayment.I_Account = sVB_I_Account Then
                                                        bExportoBabel_Payment = True
                                                    Else
                                                        bExportoBabel_Payment = False
                                                    End If
                                                End If
                                            End If
                                        End If
                                        ' Only payments that MarkIdenticalPayments flagged with
                                        ' SpecialMark are written in a round. The others wait for
                                        ' a later round of the iLineCounter loop.
                                        If bExportoBabel_Payment Then
                                            'Make a special to get stop after each payment
                                            If oPayment.SpecialMark Then
                                                'OK
                                            Else
                                                bExportoBabel_Payment = False
                                            End If
                                        End If

                                        ' Everything from here up to setting Exported writes one
                                        ' payment. That covers the account lookup when I_Account
                                        ' changed, the BIC and currency checks, GrpHdr once, a new
                                        ' Stmt when needed, one Ntry, and then one TxDtls per
                                        ' invoice.
                                        If bExportoBabel_Payment Then

                                            ' The text describes the current payment and is added
                                            ' to the errors raised for it.
                                            sErrorString = CreateStandardErrorText(oPayment, Nothing)
                                            iTransaction = iTransaction + 1
                                            ' First find correct filesetup
                                            sSetupCompanyNo = ""
                                            sSetupDivision = ""

                                            ' The profile lookup only runs when I_Account differs
                                            ' from the last value stored in sOldI_Account.
                                            ' Payments that follow on the same account reuse
                                            ' sCurrency, sCountry, sAcctSvcrRef, dTmp and the
                                            ' validation settings found for the first one.
                                            ' sOldI_Account itself is only updated inside the
                                            ' account loop below.
                                            If oPayment.I_Account <> sOldI_Account Then
                                                ' The match flag and the country are cleared at each
                                                ' account change, so values from the previous
                                                ' account cannot leak into this lookup. sCurrency is
                                                ' cleared per client inside the loop instead.
                                                bFileIsExported = False
                                                sCountry = ""
                                                ' Without VB_ProfileInUse no lookup runs. sCurrency,
                                                ' sAcctSvcrRef and the validation settings keep the
                                                ' previous account's values, and when no account was
                                                ' looked up earlier the BIC check fails.
                                                ' sOldI_Account is not updated on this path, so
                                                ' every such payment whose account differs from the
                                                ' last looked-up one opens its own Stmt.
                                                If oPayment.VB_ProfileInUse Then
                                                    ' The search walks every file setup of the batch
                                                    ' profile and every client of each, not only the
                                                    ' setup for iVB_Format_ID. That setup is read only
                                                    ' for the fallback company values once a match is
                                                    ' found.
                                                    For Each oFilesetup In oBatch.VB_Profile.FileSetups
                                                        For Each oClient In oFilesetup.Clients
                                                            bSpecifiedBankFound = True
                                                            sCurrency = ""
                                                            ' Accounts are visited in order and the first match
                                                            ' wins; the Exit For statements then keep oAccount
                                                            ' and oClient on it. Account is compared with
                                                            ' I_Account as stored, without trimming either side.
                                                            For Each oAccount In oClient.Accounts
                                                                ' sOldI_Account is set as soon as any account is
                                                                ' visited, match or not. The next payment on this
                                                                ' I_Account therefore skips the lookup even when
                                                                ' nothing matched here, and keeps whatever currency
                                                                ' and BIC this search left.
                                                                sOldI_Account = oPayment.I_Account
                                                                If oAccount.Account = oPayment.I_Account Then
                                                                    bFileIsExported = True
                                                                ElseIf Not EmptyString(oAccount.ConvertedAccount) And Trim(oAccount.ConvertedAccount) = oPayment.I_Account Then
                                                                    bFileIsExported = True
                                                                End If
                                                                ' With sSpecial "ZENMETRO_MELVARIO" every account counts
                                                                ' as a match. The first account of the first client
                                                                ' that has any accounts is taken, whatever I_Account
                                                                ' holds. Option Compare Text makes this comparison
                                                                ' case-insensitive.
                                                                If sSpecial = "ZENMETRO_MELVARIO" Then
                                                                    bFileIsExported = True
                                                                End If

                                                                ' Currency, country, BIC, message offset and
                                                                ' validation settings are taken from this account
                                                                ' and its client only on a match. Without a match
                                                                ' none of them change, except sCurrency, which the
                                                                ' client loop has already cleared.
                                                                If bFileIsExported Then

                                                                    ' sCurrency takes the account's CurrencyCode and is
                                                                    ' what the Ccy attributes of the account and
                                                                    ' balances carry. It must be exactly three
                                                                    ' characters further down, or the export stops.
                                                                    ' sCountry takes DebitAccountCountryCode.
                                                                    sCurrency = oAccount.CurrencyCode
                                                                    sCountry = oAccount.DebitAccountCountryCode
                                                                    ' Trim removes spaces around SWIFTAddress, so a BIC
                                                                    ' stored with padding still passes the 8-or-11
                                                                    ' character check and is written without the spaces.
                                                                    sAcctSvcrRef = Trim(oAccount.SWIFTAddress)

                                                                    If EmptyString(sCountry) Then
                                                                        ' When no country code is set, characters 5 and 6 of
                                                                        ' the BIC are used, the country part of a BIC.
                                                                        ' Example: "ABCDSEXX" gives "SE".
                                                                        sCountry = Mid(sAcctSvcrRef, 5, 2)
                                                                    End If

                                                                    If EmptyString(oClient.MsgID_Variable) Then
                                                                        dTmp = 0
                                                                    Else
                                                                        ' CDbl reads MsgID_Variable with the current
                                                                        ' culture, and a non-numeric value throws here and
                                                                        ' ends the export. dTmp is the offset added to the
                                                                        ' message reference number. A value of 0 leaves the
                                                                        ' number as it is.
                                                                        dTmp = CDbl(oClient.MsgID_Variable)
                                                                    End If

                                                                    ' Only 0, 2 and 4 map to a level, and any other
                                                                    ' value is treated as NoControl. The level decides
                                                                    ' whether an IBAN flagged as Mixed is queued as an
                                                                    ' error and whether schema errors stop the export.
                                                                    Select Case oClient.ValidationLevel
                                                                        Case 0
                                                                            eValidationLevel = BabelFiles.ControlLevel.NoControl
                                                                        Case 2
                                                                            eValidationLevel = BabelFiles.ControlLevel.NormalControl
                                                                        Case 4
                                                                            eValidationLevel = BabelFiles.ControlLevel.TightControl
                                                                        Case Else
                                                                            eValidationLevel = BabelFiles.ControlLevel.NoControl
                                                                    End Select

                                                                    bAdjustStrdRfrdDocInfForSchemaValidation = oClient.AdjustForSchemaValidation
                                                                    bRemoveBICInSEPA = oClient.ISORemoveBICInSEPA
                                                                    ' Exit For leaves oAccount and oClient on the
                                                                    ' matched entries. The code after the loops reads
                                                                    ' oClient, so the loops must stop as soon as a match
                                                                    ' is found and must not run to the end.
                                                                    Exit For

                                                                End If
                                                            Next
                                                            If bFileIsExported Then
                                                                Exit For
                                                            End If
                                                        Next
                                                        If bFileIsExported Then
                                                            ' These values come from FileSetups(iVB_Format_ID)
                                                            ' and serve only as fallbacks when sCompanyNo or
                                                            ' sDivision is still empty after the branches below.
                                                            sSetupCompanyNo = oBatch.VB_Profile.FileSetups(iVB_Format_ID).CompanyNo
                                                            sSetupDivision = oBatch.VB_Profile.FileSetups(iVB_Format_ID).Division
                                                            Exit For
                                                        End If
                                                    Next

                                                    ' This branch depends on eBank, not on sSpecial. For
                                                    ' the bank tested here, company data comes from the
                                                    ' profile, with the matched client as fallback. For
                                                    ' every other bank it comes from the matched client,
                                                    ' or from the payment's profile when no file setup
                                                    ' has a client.
                                                    If IsZenmeTro(eBank) Then
                                                        sClientCompanyNo = ""
                                                        sClientDivision = ""

                                                        ' Use CompanyNo in Profile
                                                        sCompanyNo = oBatch.VB_Profile.CompanyNo
                                                        sDivision = oBatch.VB_Profile.Division
                                                        ' When the profile carries neither CompanyNo nor
                                                        ' Division, the matched client's values are used.
                                                        ' oClient is only read here when a match was found.
                                                        If EmptyString(oBatch.VB_Profile.CompanyNo) And EmptyString(oBatch.VB_Profile.Division) And bFileIsExported Then
                                                            sCompanyNo = oClient.CompNo
                                                            sDivision = oClient.Division
                                                        End If
                                                        ' An empty division falls back to the batch's
                                                        ' I_Branch.
                                                        If EmptyString(sDivision) Then sDivision = oBatch.I_Branch
                                                        ' In this branch the company name always comes from
                                                        ' the profile. An empty profile CompanyName
                                                        ' therefore stops the export with 35072, even when a
                                                        ' client matched.
                                                        sCompanyName = oBatch.VB_Profile.CompanyName

                                                        ' The sClient values are filled only when the
                                                        ' profile itself carries a company number or
                                                        ' division. When it carries neither, the client's
                                                        ' values were already taken as the main ones above.
                                                        If bFileIsExported Then
                                                            If EmptyString(oBatch.VB_Profile.CompanyNo) And EmptyString(oBatch.VB_Profile.Division) Then
                                                                sClientCompanyNo = ""
                                                                sClientDivision = ""
                                                                sClientName = ""
                                                            Else
                                                                sClientCompanyNo = oClient.CompNo
                                                                sClientDivision = oClient.Division
                                                                sClientName = oClient.Name.Trim
                                                            End If
                                                        End If
                                                    Else
                                                        ' For other banks, the matched client's name is
                                                        ' cleaned with ValidateISO20022Characters and
                                                        ' trimmed, and its CompNo and Division are taken
                                                        ' unchanged.
                                                        If bFileIsExported Then
                                                            sCompanyName = ValidateISO20022Characters(oClient.Name, "").Trim
                                                            sCompanyNo = oClient.CompNo
                                                            sDivision = oClient.Division
                                                        ElseIf bSpecifiedBankFound Then
                                                            ' bSpecifiedBankFound is set as soon as any file
                                                            ' setup has a client and is never reset. A profile
                                                            ' with clients but no matching account therefore
                                                            ' leaves sCompanyName empty and ends in error 35072
                                                            ' below.
                                                            sCompanyName = ""
                                                            sCompanyNo = ""
                                                        Else
                                                            ' This fallback reads the payment's own profile. It
                                                            ' is reached only when no file setup had any client
                                                            ' at all.
                                                            sCompanyName = ValidateISO20022Characters(oPayment.VB_Profile.CompanyName, "")
                                                            sCompanyNo = oPayment.VB_Profile.CompanyNo
                                                        End If
                                                    End If

                                                    ' The setup fallbacks hold values only when a match
                                                    ' was found. For an unmatched account an empty
                                                    ' sCompanyNo can therefore stay empty and end in
                                                    ' 35073.
                                                    If EmptyString(sCompanyNo) Then sCompanyNo = sSetupCompanyNo
                                                    If EmptyString(sDivision) Then sDivision = sSetupDivision
                                                    ' A name and a company number are required for every
                                                    ' new account. Without them the export stops with
                                                    ' 35072 or 35073.
                                                    If EmptyString(sCompanyName) Then
                                                        ' The raise comes before bNewStatement is set and
                                                        ' before anything of this payment is streamed. The
                                                        ' Catch turns it into a PaymentException, and no
                                                        ' file is written.
                                                        Err.Raise(35072, "WriteISO_Camt_053_001_02_MELVARIO", LRS(35072, oPayment.I_Account, Nothing, Nothing) & vbCrLf & sErrorString & vbCrLf & sErrorString)
                                                    End If
                                                    If EmptyString(sCompanyNo) Then
                                                        Err.Raise(35073, "WriteISO_Camt_053_001_02_MELVARIO", LRS(35073, oPayment.I_Account, Nothing, Nothing) & vbCrLf & sErrorString & vbCrLf & sErrorString)
                                                    End If

                                                End If

                                                ' Any change of I_Account starts a new Stmt, whether
                                                ' or not a profile was used.
                                                bNewStatement = True
                                            End If

                                            ' These checks run for every payment, using the values
                                            ' from the last profile lookup. An empty BIC, or one
                                            ' of neither 8 nor 11 characters, stops the export.
                                            If EmptyString(sAcctSvcrRef) Then
                                                ' An empty BIC is reported here with a blank in the
                                                ' message, for example when no lookup in this call
                                                ' has matched any account yet.
                                                Err.Raise(15144, "WriteISO_Camt_053_001_02_MELVARIO", LRS(15144, " ", Nothing, Nothing) & vbCrLf & sErrorString & vbCrLf & sErrorString)
                                            End If
                                            If Len(sAcctSvcrRef) <> 8 And Len(sAcctSvcrRef) <> 11 Then
                                                ' An empty BIC would also fail this length test, but
                                                ' the raise above comes first. The message here
                                                ' carries the payment's BANK_I_SWIFTCode.
                                                Err.Raise(15144, "WriteISO_Camt_053_001_02_MELVARIO", LRS(15144, oPayment.BANK_I_SWIFTCode, Nothing, Nothing) & vbCrLf & sErrorString & vbCrLf & sErrorString)
                                            Else
                                                ' A two-character sCountry is passed on as a
                                                ' country code. Otherwise the full BIC is given to
                                                ' FindCountryNameFromSWIFT.
                                                If Len(sCountry) = 2 Then
                                                    eCountryName = FindCountryNameFromSWIFT(sCountry)
                                                Else
                                                    eCountryName = FindCountryNameFromSWIFT(sAcctSvcrRef)
                                                End If
                                            End If

                                            ' sCurrency is written as Ccy, and any length other
                                            ' than three raises error 15144 with message 15145.
                                            If Len(sCurrency) <> 3 Then
                                                Err.Raise(15144, "WriteISO_Camt_053_001_02_MELVARIO", LRS(15145, oPayment.I_Account, Nothing, Nothing) & vbCrLf & sErrorString & vbCrLf & sErrorString)
                                            End If

                                            ' The flag is set just before anything of the payment
                                            ' is streamed. From here on the call counts as
                                            ' written: the last Stmt will be closed, the namespace
                                            ' set and both DOM passes run.
                                            bWriteOccured = True

                                            ' GrpHdr is written once per file, from the BabelFile
                                            ' of the first exported payment. Later BabelFiles add
                                            ' their statements under the same header.
                                            If Not bHasStartedStatement Then
                                                oXmlWriter.WriteStartElement("GrpHdr")

                                                sInstrId = ""

                                                ' An EDI message number is the base of MsgId when
                                                ' there is one; otherwise CreateMessageReference
                                                ' builds it.
                                                If Not EmptyString(oBabel.EDI_MessageNo) Then
                                                    ' The EDI message number is cleaned for ISO 20022
                                                    ' characters first, so the numeric search below
                                                    ' works on the cleaned text, not the raw one.
                                                    sInstrId = ValidateISO20022Characters(oBabel.EDI_MessageNo, "EDI_MessageNo")

                                                    If dTmp = 0 Then
                                                        ' Use as it is !
                                                    Else
                                                        ' When a numeric part is found, dTmp is added to it
                                                        ' and the sum is appended to sTmpString. Example: a
                                                        ' numeric part of 100 with dTmp 5 becomes 105. When
                                                        ' no numeric part is found, the message number is
                                                        ' used unchanged.
                                                        If FindNumericPartOfString(sInstrId, dMsgNumber, sTmpString) Then
                                                            dMsgNumber = dMsgNumber + dTmp
                                                            sInstrId = sTmpString & dMsgNumber.ToString
                                                        End If
                                                    End If
                                                Else
                                                    ' Without an EDI number, CreateMessageReference gets
                                                    ' the BabelFile and the offset and returns the
                                                    ' complete reference; the offset is not added again
                                                    ' here.
                                                    sInstrId = CreateMessageReference(oBabel, dTmp)
                                                End If

                                                ' MsgId takes at most 35 characters. Right keeps the
                                                ' end of the reference, where the number added above
                                                ' sits.
                                                sXMLAddressString = Right(sInstrId, 35)
                                                ' MsgId uses the shortened value. sInstrId itself
                                                ' keeps its full length and is shortened again where
                                                ' the statement Id is built.
                                                oXmlWriter.WriteStartElement("MsgId")
                                                oXmlWriter.WriteString(sXMLAddressString)
                                                oXmlWriter.WriteEndElement()

                                                sXMLAddressString = ""
                                                sXMLAddressString = Format(Now, "yyyy-MM-dd")
                                                sXMLAddressString = sXMLAddressString & "T"
                                                ' Local time with no offset, as yyyy-MM-ddTHH:mm:ss.
                                                ' Now is read separately for each part.
                                                sXMLAddressString = sXMLAddressString & Format(Now, "HH") & ":" & Format(Now, "mm") & ":" & Format(Now, "ss")

                                                oXmlWriter.WriteStartElement("CreDtTm")
                                                oXmlWriter.WriteString(sXMLAddressString)
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteStartElement("OrgnlBizQry")
                                                oXmlWriter.WriteStartElement("MsgId")
                                                ' Trim is applied to sOrgnlBizQry directly, so the
                                                ' caller's value is written without surrounding
                                                ' spaces.
                                                oXmlWriter.WriteString(sOrgnlBizQry.Trim)
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteEndElement()
                                                ' This third close ends GrpHdr after MsgId, CreDtTm
                                                ' and OrgnlBizQry. The writer is left at
                                                ' BkToCstmrStmt level, ready for the first Stmt.
                                                oXmlWriter.WriteEndElement()
                                                bHasStartedStatement = True
                                            End If

                                            ' iStatementNumber counts exported payments over the
                                            ' whole file, not per statement, and is reset only
                                            ' here. The 10000th payment forces a new Stmt even on
                                            ' the same account, and the count starts again at 1.
                                            iStatementNumber = iStatementNumber + 1
                                            If iStatementNumber > iMaxStatementNumber Then
                                                bNewStatement = True
                                                iStatementNumber = 1
                                            End If

                                            If bNewStatement Then

                                                ' Three elements of the previous statement are still
                                                ' open here: NtryDtls, Ntry and Stmt. All three are
                                                ' closed before the next Stmt so the writer's
                                                ' nesting stays in step. bNtryOpen is cleared
                                                ' because the old entry is now closed.
                                                If bStatementStarted Then
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteEndElement()
                                                    bNtryOpen = False
                                                End If
                                                bNewStatement = False
                                                bStatementStarted = True
                                                ' Stmt opens here and stays open while its entries
                                                ' are streamed. It is closed only when the next Stmt
                                                ' starts or after the last BabelFile.
                                                oXmlWriter.WriteStartElement("Stmt")

                                                'ID
                                                sXMLAddressString = ""
                                                ' The statement Id joins the message reference, the
                                                ' BabelFile index padded to four digits and
                                                ' iExportCounter padded to five. The last 35
                                                ' characters are kept so that both counters survive
                                                ' a long reference. Example: "MSG12", index 3 and
                                                ' counter 2 give "MSG12000300002".
                                                sXMLAddressString = Right(sInstrId & PadLeft(oBabel.Index.ToString, 4, "0") & PadLeft(iExportCounter.ToString, 5, "0"), 35)

                                                oXmlWriter.WriteStartElement("Id")
                                                sStatementId = sXMLAddressString
                                                oXmlWriter.WriteString(sXMLAddressString)
                                                oXmlWriter.WriteEndElement()

                                                ' Pagination is only written for BabelFiles with
                                                ' rejects, always as page 1 with LastPgInd false.
                                                If oBabel.RejectsExists Then
                                                    ' Pagination sits between Id and CreDtTm, the place
                                                    ' the camt.053 Stmt sequence gives it, so it must
                                                    ' not move below the dates.
                                                    oXmlWriter.WriteStartElement("StmtPgntn")
                                                    oXmlWriter.WriteStartElement("PgNb")
                                                    oXmlWriter.WriteString("1")
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteStartElement("LastPgInd")
                                                    oXmlWriter.WriteString("false")
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteEndElement()
                                                End If

                                                sXMLAddressString = ""
                                                ' The statement CreDtTm reads Now again, so it can
                                                ' differ by a few seconds from the GrpHdr value and
                                                ' between statements of the same call.
                                                sXMLAddressString = Format(Now, "yyyy-MM-dd")
                                                sXMLAddressString = sXMLAddressString & "T"
                                                sXMLAddressString = sXMLAddressString & Format(Now, "HH") & ":" & Format(Now, "mm") & ":" & Format(Now, "ss")

                                                oXmlWriter.WriteStartElement("CreDtTm")
                                                oXmlWriter.WriteString(sXMLAddressString)
                                                oXmlWriter.WriteEndElement()
                                                ' FrToDt is always written with both FrDtTm and
                                                ' ToDtTm. When a period string is empty, the element
                                                ' carries no text.
                                                oXmlWriter.WriteStartElement("FrToDt")
                                                oXmlWriter.WriteStartElement("FrDtTm")

                                                ' An eight-character sFrDtTm is read as yyyyMMdd and
                                                ' widened to the start of that day. Any other
                                                ' non-empty length is replaced by a fixed value, and
                                                ' an empty one stays empty. sFrDtTm is ByVal, so the
                                                ' rewrite stays inside this call.
                                                If Not EmptyString(sFrDtTm) Then
                                                    If sFrDtTm.Length = 8 Then
                                                        sFrDtTm = sFrDtTm.Substring(0, 4) & "-" & sFrDtTm.Substring(4, 2) & "-" & sFrDtTm.Substring(6, 2) & "T00:00:00"
                                                    Else
                                                        sFrDtTm = "2000-01-01T00:00:00"
                                                    End If
                                                End If

                                                oXmlWriter.WriteString(sFrDtTm)
                                                oXmlWriter.WriteEndElement()

                                                oXmlWriter.WriteStartElement("ToDtTm")

                                                ' Same rule for sToDtTm, widened to the last second
                                                ' of the day.
                                                If Not EmptyString(sToDtTm) Then
                                                    If sToDtTm.Length = 8 Then
                                                        sToDtTm = sToDtTm.Substring(0, 4) & "-" & sToDtTm.Substring(4, 2) & "-" & sToDtTm.Substring(6, 2) & "T23:59:59"
                                                    Else
                                                        sToDtTm = "2000-01-01T23:59:59"
                                                    End If
                                                End If
                                                oXmlWriter.WriteString(sToDtTm)
                                                oXmlWriter.WriteEndElement()

                                                oXmlWriter.WriteEndElement()

                                                ' Acct carries Id, then Tp unless bLimited, then
                                                ' Ccy, Ownr and Svcr, in that order.
                                                oXmlWriter.WriteStartElement("Acct")
                                                oXmlWriter.WriteStartElement("Id")

                                                'i_account
                                                sXMLAddressString = ""
                                                ' The statement account is the I_Account of the
                                                ' payment that opened the Stmt, written as it is,
                                                ' without trimming.
                                                sXMLAddressString = oPayment.I_Account

                                                ' At this point TristateTrue and TristateMixed are
                                                ' both written as IBAN. Any other answer is written
                                                ' as Othr with scheme BBAN.
                                                Select Case IsIBANNumber(sXMLAddressString, True, False, "")
                                                    Case Scripting.Tristate.TristateTrue
                                                        oXmlWriter.WriteStartElement("IBAN")
                                                        oXmlWriter.WriteString(sXMLAddressString)
                                                        oXmlWriter.WriteEndElement()
                                                    Case Scripting.Tristate.TristateMixed
                                                        oXmlWriter.WriteStartElement("IBAN")
                                                        oXmlWriter.WriteString(sXMLAddressString)
                                                        oXmlWriter.WriteEndElement()
                                                        ' The Mixed case is only queued as an error when a
                                                        ' validation level above NoControl is set.
                                                        If eValidationLevel > 0 Then
                                                            ' IBAN not fully correct, BBAN error
                                                            Call AddToErrorArray("I_Account", LRS(15142, sXMLAddressString, Nothing, Nothing), "0")
                                                        End If
                                                    Case Else
                                                        oXmlWriter.WriteStartElement("Othr")
                                                        oXmlWriter.WriteStartElement("Id")
                                                        oXmlWriter.WriteString(sXMLAddressString)
                                                        oXmlWriter.WriteEndElement() 'Id
                                                        oXmlWriter.WriteStartElement("SchmeNm")
                                                        oXmlWriter.WriteStartElement("Cd")
                                                        oXmlWriter.WriteString("BBAN")
                                                        oXmlWriter.WriteEndElement() 'Cd
                                                        oXmlWriter.WriteEndElement() 'SchmeNm
                                                        oXmlWriter.WriteEndElement()
                                                End Select

                                                oXmlWriter.WriteEndElement()

                                                ' bLimited drops Tp from Acct and reduces Ownr to
                                                ' the TXID identifier alone.
                                                If bLimited = False Then
                                                    oXmlWriter.WriteStartElement("Tp")

                                                    oXmlWriter.WriteStartElement("Prtry")
                                                    ' The proprietary account type is a fixed text, the
                                                    ' same for every statement.
                                                    oXmlWriter.WriteString("Företakskonto")
                                                    oXmlWriter.WriteEndElement()

                                                    oXmlWriter.WriteEndElement()
                                                End If

                                                ' Ccy is sCurrency, which the earlier check
                                                ' guarantees has exactly three characters.
                                                oXmlWriter.WriteStartElement("Ccy")
                                                oXmlWriter.WriteString(sCurrency)  ' currency
                                                oXmlWriter.WriteEndElement()

                                                oXmlWriter.WriteStartElement("Ownr")
                                                If bLimited Then
                                                    oXmlWriter.WriteStartElement("Id")
                                                    oXmlWriter.WriteStartElement("OrgId")
                                                    oXmlWriter.WriteStartElement("Othr")
                                                    oXmlWriter.WriteStartElement("Id")
                                                    ' Both Ownr forms carry the BabelFile's IDENT_Sender
                                                    ' as a TXID organisation identifier. An empty
                                                    ' IDENT_Sender writes an empty Id.
                                                    oXmlWriter.WriteString(oBabel.IDENT_Sender)
                                                    oXmlWriter.WriteEndElement()

                                                    oXmlWriter.WriteStartElement("SchmeNm")
                                                    oXmlWriter.WriteStartElement("Cd")
                                                    oXmlWriter.WriteString("TXID")
                                                    oXmlWriter.WriteEndElement()
                                                    'SchmeNm
                                                    oXmlWriter.WriteEndElement()
                                                    'Othr
                                                    oXmlWriter.WriteEndElement()
                                                    'OrgId
                                                    oXmlWriter.WriteEndElement()
                                                    'Id
                                                    oXmlWriter.WriteEndElement()

                                                Else
                                                    oXmlWriter.WriteStartElement("Nm")
                                                    ' The owner name comes from UNBSegmentet. When that
                                                    ' is empty, "Unknown" is written so Nm is never
                                                    ' empty.
                                                    sXMLString = oBabel.UNBSegmentet
                                                    If EmptyString(sXMLString) Then
                                                        oXmlWriter.WriteString("Unknown")
                                                    Else
                                                        ' UNBSegmentet is written as it is, without trimming
                                                        ' or ISO 20022 character cleaning.
                                                        oXmlWriter.WriteString(oBabel.UNBSegmentet)
                                                    End If
                                                    oXmlWriter.WriteEndElement()

                                                    '<PstlAdr>
                                                    sXMLString = oBabel.UNHSegmentet
                                                    ' PstlAdr is left out entirely when UNHSegmentet is
                                                    ' empty, and Ownr then holds only Nm and Id.
                                                    If Not EmptyString(sXMLString) Then

                                                        oXmlWriter.WriteStartElement("PstlAdr")

                                                        ' UNHSegmentet holds the owner address. With "##" in
                                                        ' it only the first two parts become AdrLine
                                                        ' elements. Example: "A##B##C" gives "A" and "B".
                                                        If oBabel.UNHSegmentet.Contains("##") Then
                                                            oXmlWriter.WriteStartElement("AdrLine")
                                                            oXmlWriter.WriteString(xDelim(oBabel.UNHSegmentet, "##", 1, "", "", ""))
                                                            oXmlWriter.WriteEndElement()
                                                            oXmlWriter.WriteStartElement("AdrLine")
                                                            oXmlWriter.WriteString(xDelim(oBabel.UNHSegmentet, "##", 2, "", "", ""))
                                                            oXmlWriter.WriteEndElement()
                                                        Else
                                                            ' Without the separator the whole value becomes one
                                                            ' AdrLine, whatever its length.
                                                            oXmlWriter.WriteStartElement("AdrLine")
                                                            oXmlWriter.WriteString(oBabel.UNHSegmentet)
                                                            oXmlWriter.WriteEndElement()
                                                        End If

                                                        '</PstlAdr>
                                                        oXmlWriter.WriteEndElement()
                                                    End If

                                                    '<Id>
                                                    oXmlWriter.WriteStartElement("Id")
                                                    oXmlWriter.WriteStartElement("OrgId")
                                                    oXmlWriter.WriteStartElement("Othr")
                                                    oXmlWriter.WriteStartElement("Id")
                                                    oXmlWriter.WriteString(oBabel.IDENT_Sender)
                                                    oXmlWriter.WriteEndElement()

                                                    oXmlWriter.WriteStartElement("SchmeNm")
                                                    oXmlWriter.WriteStartElement("Cd")
                                                    oXmlWriter.WriteString("TXID")
                                                    oXmlWriter.WriteEndElement()
                                                    'SchmeNm
                                                    oXmlWriter.WriteEndElement()
                                                    'Othr
                                                    oXmlWriter.WriteEndElement()
                                                    'OrgId
                                                    oXmlWriter.WriteEndElement()
                                                    'Id
                                                    oXmlWriter.WriteEndElement()
                                                End If

                                                oXmlWriter.WriteEndElement()

                                                ' With "ZENMETRO_MELVARIO" the servicer is given by name,
                                                ' and otherwise by the BIC checked above. Both
                                                ' branches leave Svcr and FinInstnId open for the
                                                ' closes that follow.
                                                If sSpecial = "ZENMETRO_MELVARIO" Then
                                                    oXmlWriter.WriteStartElement("Svcr")
                                                    oXmlWriter.WriteStartElement("FinInstnId")
                                                    oXmlWriter.WriteStartElement("Nm")
                                                    oXmlWriter.WriteString("ZenmeTro ASA")
                                                    oXmlWriter.WriteEndElement()
                                                Else
                                                    oXmlWriter.WriteStartElement("Svcr")
                                                    oXmlWriter.WriteStartElement("FinInstnId")
                                                    oXmlWriter.WriteStartElement("BIC")
                                                    oXmlWriter.WriteString(sAcctSvcrRef)
                                                    oXmlWriter.WriteEndElement()
                                                End If
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteEndElement() 'Acct

                                                'balances
                                                oXmlWriter.WriteStartElement("Bal")
                                                oXmlWriter.WriteStartElement("Tp")
                                                oXmlWriter.WriteStartElement("CdOrPrtry")
                                                oXmlWriter.WriteStartElement("Cd")
                                                oXmlWriter.WriteString("OPBD")
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteEndElement()

                                                oXmlWriter.WriteStartElement("Amt")
                                                oXmlWriter.WriteStartAttribute("Ccy")
                                                oXmlWriter.WriteValue(sCurrency)  ' currency
                                                oXmlWriter.WriteEndAttribute()
                                                ' Balances are written unsigned, and the sign goes
                                                ' into CdtDbtInd. Only a balance above zero is CRDT,
                                                ' so a zero balance is written as DBIT.
                                                oXmlWriter.WriteString(ConvertFromAmountToString(System.Math.Abs(oBatch.MON_BalanceIN), "", "."))  ' startbalance
                                                oXmlWriter.WriteEndElement()

                                                oXmlWriter.WriteStartElement("CdtDbtInd")
                                                ' Example: a MON_BalanceIN of -50000 is written as
                                                ' 500.00 with DBIT.
                                                If oBatch.MON_BalanceIN > 0 Then
                                                    oXmlWriter.WriteString("CRDT")
                                                Else
                                                    oXmlWriter.WriteString("DBIT")
                                                End If
                                                oXmlWriter.WriteEndElement()

                                                oXmlWriter.WriteStartElement("Dt")
                                                ' The outer Dt is the balance date choice and the
                                                ' inner Dt its date value, which is why Dt appears
                                                ' twice in a row.
                                                oXmlWriter.WriteStartElement("Dt")
                                                If Not EmptyString(sFrDtTm) Then
                                                    ' The balance date takes the first ten characters,
                                                    ' the yyyy-MM-dd part of the value built for FrDtTm.
                                                    If sFrDtTm.Length > 10 Then
                                                        sFrDtTm = sFrDtTm.Substring(0, 10)
                                                    Else
                                                        sFrDtTm = sFrDtTm
                                                    End If
                                                End If
                                                ' An empty sFrDtTm writes an empty date, since
                                                ' neither the widening nor the cut applies to it.
                                                oXmlWriter.WriteValue(sFrDtTm)
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteEndElement()

                                                oXmlWriter.WriteStartElement("Bal")
                                                oXmlWriter.WriteStartElement("Tp")
                                                oXmlWriter.WriteStartElement("CdOrPrtry")
                                                oXmlWriter.WriteStartElement("Cd")
                                                oXmlWriter.WriteString("CLBD")
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteEndElement()

                                                oXmlWriter.WriteStartElement("Amt")
                                                oXmlWriter.WriteStartAttribute("Ccy")
                                                oXmlWriter.WriteValue(sCurrency)  ' currency
                                                oXmlWriter.WriteEndAttribute()
                                                oXmlWriter.WriteString(ConvertFromAmountToString(System.Math.Abs(oBatch.MON_BalanceOUT), "", "."))  ' closing/ending balance
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteStartElement("CdtDbtInd")
                                                ' The closing balance follows the same sign rule:
                                                ' only a value above zero is CRDT.
                                                If oBatch.MON_BalanceOUT > 0 Then
                                                    oXmlWriter.WriteString("CRDT")
                                                Else
                                                    oXmlWriter.WriteString("DBIT")
                                                End If
                                                oXmlWriter.WriteEndElement()

                                                oXmlWriter.WriteStartElement("Dt")
                                                oXmlWriter.WriteStartElement("Dt")

                                                If Not EmptyString(sToDtTm) Then
                                                    If sToDtTm.Length > 10 Then
                                                        sToDtTm = sToDtTm.Substring(0, 10)
                                                    Else
                                                        sToDtTm = sToDtTm
                                                    End If
                                                End If
                                                oXmlWriter.WriteValue(sToDtTm)
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteEndElement()

                                                ' TxsSummry is written empty here only to fix its
                                                ' place in Stmt, after the balances and before the
                                                ' first Ntry. It is filled after streaming, when
                                                ' every entry amount is known. Moving this element
                                                ' would move the totals with it.
                                                oXmlWriter.WriteStartElement("TxsSummry")
                                                oXmlWriter.WriteEndElement()

                                                ' A payment with E_Name "EMPTY FILE" produces a
                                                ' statement header and balances only. It is marked
                                                ' Exported, and the payment loop is left before any
                                                ' Ntry is opened.
                                                If oPayment.E_Name = "EMPTY FILE" Then
                                                    oPayment.Exported = True
                                                    Exit For
                                                End If

                                                bNewStatement = False

                                            End If

                                            bFirstNtryInfo = True
                                            If bFirstNtryInfo Then
                                                bFirstNtryInfo = False
                                                ' Every exported payment gets its own Ntry, because
                                                ' bFirstNtryInfo is set True just above and this
                                                ' block runs each time. If the previous payment's
                                                ' entry is still open, its NtryDtls and Ntry are
                                                ' closed first.
                                                If bNtryOpen Then
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteEndElement()
                                                End If
                                                bNtryOpen = True

                                                oXmlWriter.WriteStartElement("Ntry")

                                                ' An empty invoice currency falls back to the
                                                ' account currency, so every entry has a currency
                                                ' for its amounts.
                                                If EmptyString(oPayment.MON_InvoiceCurrency) Then
                                                    sLastCurrency = sCurrency
                                                Else
                                                    sLastCurrency = oPayment.MON_InvoiceCurrency
                                                End If

                                                nTotalAmount = nTotalAmount + oPayment.MON_TransferredAmount

                                                oXmlWriter.WriteStartElement("CdtDbtInd")
                                                ' The sign of MON_InvoiceAmount decides the entry.
                                                ' Below zero is DBIT and outgoing; zero or above is
                                                ' CRDT and incoming. eTransactionType set here later
                                                ' decides which side of RltdPties is the account
                                                ' owner and whether CdtrAgt or DbtrAgt is written.
                                                If oPayment.MON_InvoiceAmount < 0 Then
                                                    oXmlWriter.WriteString("DBIT")
                                                    eTransactionType = BabelFiles.TypeOfTransaction.TransactionType_Outgoing
                                                Else
                                                    oXmlWriter.WriteString("CRDT")
                                                    eTransactionType = BabelFiles.TypeOfTransaction.TransactionType_Incoming
                                                End If
                                                oXmlWriter.WriteEndElement()

                                                ' The two branches write different shapes: Sts with
                                                ' a Cd child for "ZENMETRO_MELVARIO", and plain text in
                                                ' Sts otherwise.
                                                If sSpecial = "ZENMETRO_MELVARIO" Then
                                                    oXmlWriter.WriteStartElement("Sts")
                                                    oXmlWriter.WriteStartElement("Cd")
                                                    oXmlWriter.WriteString("BOOK")
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteEndElement()
                                                Else
                                                    oXmlWriter.WriteStartElement("Sts")
                                                    oXmlWriter.WriteString("BOOK")
                                                    oXmlWriter.WriteEndElement()
                                                End If

                                                sXMLAddressString = ""
                                                ' A DATE_Payment of "19900101" counts as no date,
                                                ' and DATE_Value is used instead. When both carry
                                                ' it, Dt gets today's date only under TightControl.
                                                ' Otherwise an error is queued and Dt is written
                                                ' empty.
                                                If oPayment.DATE_Payment = "19900101" Then
                                                    If oPayment.DATE_Value = "19900101" Then
                                                        If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                            sXMLAddressString = Format(Now, "yyyy-MM-dd")
                                                        Else
                                                            Call AddToErrorArray("PAYMENTDATE", LRS(15192, "7", Nothing, Nothing), "1")
                                                        End If
                                                    Else
                                                        sXMLAddressString = FormatISO20022Date(oPayment.DATE_Value)
                                                    End If
                                                Else
                                                    sXMLAddressString = FormatISO20022Date(oPayment.DATE_Payment)
                                                End If
                                                ' BookgDt and ValDt are always written, even when
                                                ' the date stays empty after an error was queued.
                                                oXmlWriter.WriteStartElement("BookgDt")
                                                oXmlWriter.WriteStartElement("Dt")
                                                oXmlWriter.WriteString(sXMLAddressString)
                                                oXmlWriter.WriteEndElement() 'Dt
                                                oXmlWriter.WriteEndElement() 'BookgDt

                                                sXMLAddressString = ""
                                                ' The value date follows the same rule the other way
                                                ' round: DATE_Value first, and DATE_Payment as the
                                                ' fallback.
                                                If oPayment.DATE_Value = "19900101" Then
                                                    If oPayment.DATE_Payment = "19900101" Then
                                                        If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                            sXMLAddressString = Format(Now, "yyyy-MM-dd")
                                                        Else
                                                            Call AddToErrorArray("VALUEDATE", LRS(15192, "7", Nothing, Nothing), "1")
                                                        End If
                                                    Else
                                                        sXMLAddressString = FormatISO20022Date(oPayment.DATE_Payment)
                                                    End If
                                                Else
                                                    sXMLAddressString = FormatISO20022Date(oPayment.DATE_Value)
                                                End If

                                                oXmlWriter.WriteStartElement("ValDt")
                                                oXmlWriter.WriteStartElement("Dt")
                                                oXmlWriter.WriteString(sXMLAddressString)
                                                oXmlWriter.WriteEndElement() 'Dt
                                                oXmlWriter.WriteEndElement() 'ValDt

                                                '<AcctSvcrRef>
                                                sXMLAddressString = Right(ValidateISO20022Characters(Trim(oPayment.REF_Bank1), ""), 35)
                                                ' REF_Bank1 is cut to its last 35 characters after
                                                ' cleaning, and AcctSvcrRef is left out when nothing
                                                ' remains.
                                                If Not EmptyString(sXMLAddressString) Then
                                                    oXmlWriter.WriteStartElement("AcctSvcrRef")
                                                    oXmlWriter.WriteString(sXMLAddressString)
                                                    oXmlWriter.WriteEndElement()
                                                End If

                                                ' BkTxCd opens before the code is chosen. The
                                                ' freetext scan below decides the code, and it is
                                                ' written after the scan together with Prtry.
                                                oXmlWriter.WriteStartElement("BkTxCd")

                                                ' This is the default code by sign, kept when no
                                                ' freetext below matches.
                                                If oPayment.MON_InvoiceAmount >= 0 Then
                                                    sXMLAddressString = "PMNT&RCDT&OTH"
                                                Else
                                                    sXMLAddressString = "PMNT&ICDT&OTH"
                                                End If

                                                ' sOldGLN_Buyer becomes the Prtry code text,
                                                ' sOldI_EnterpriseNo the agent Nm and
                                                ' sOldIDENT_Sender the MmbId or BIC in RltdAgts.
                                                ' Each match below sets all three together.
                                                sOldGLN_Buyer = "Diverse"
                                                sOldI_EnterpriseNo = "Bankgirot"
                                                sOldIDENT_Sender = "9900"
                                                bCreditline = False

                                                Dim sAcctSvcrRef1 As String = ""
                                                Dim sAcctSvcrRef2 As String = ""
                                                Dim sAcctSvcrRef3 As String = ""

                                                ' The value records which freetext rule matched
                                                ' last; -1 means none. Only 5, 9, 14, 15, 16, 21 and
                                                ' 44 lead to a counterpart account after the scan,
                                                ' and 4 also blocks a later "till BG" match.
                                                Dim iSpecialFromZENMETRO As Integer = -1

                                                ' The variable is cleared for each payment, so one
                                                ' payment's cross-border text cannot reach the
                                                ' AmtDtls parse or the error message of the next.
                                                sEndToEndId = ""

                                                ' PayType is set on the payment object and stays
                                                ' after this call. "I" moves AmtDtls from TxDtls up
                                                ' to Ntry level.
                                                oPayment.PayType = "D"

                                                ' Every freetext of the first invoice is tested in
                                                ' turn. A later text that matches replaces what an
                                                ' earlier one set, so the last matching text wins.
                                                ' Within one text only the first matching ElseIf
                                                ' counts, so the order of the tests matters: a key
                                                ' tested further down is never reached for a text
                                                ' that also contains an earlier key. Invoices(1)
                                                ' must exist for any exported payment.
                                                For Each oFreetext In oPayment.Invoices(1).Freetexts
                                                    ' Empty freetexts are ignored entirely. They neither
                                                    ' store a text for the counterpart search nor reset
                                                    ' bCreditline.
                                                    If Not EmptyString(oFreetext.Text) Then

                                                        ' The texts with Index 1 to 3 are kept for the
                                                        ' counterpart account search after the loop.
                                                        If oFreetext.Index = 1 Then
                                                            sAcctSvcrRef1 = oFreetext.Text.Trim
                                                        ElseIf oFreetext.Index = 2 Then
                                                            sAcctSvcrRef2 = oFreetext.Text.Trim
                                                        ElseIf oFreetext.Index = 3 Then
                                                            sAcctSvcrRef3 = oFreetext.Text.Trim
                                                        End If

                                                        ' This rule only acts on a credit. A debit with the
                                                        ' same text keeps the defaults and records no rule
                                                        ' value.
                                                        If InStr(oFreetext.Text, "???????", vbTextCompare) > 0 Then
                                                            If oPayment.MON_InvoiceAmount >= 0 Then
                                                                iSpecialFromZENMETRO = 2
                                                                sXMLAddressString = "PMNT&RCDT&XBCT"
                                                                sOldGLN_Buyer = "Utlandsöverföring"
                                                                sOldI_EnterpriseNo = "ZenmeTro"
                                                                sOldIDENT_Sender = "DNBASESX"
                                                            End If

                                                        ElseIf InStr(oFreetext.Text, "till BG", vbTextCompare) > 0 And Not iSpecialFromZENMETRO = 4 Then
                                                            ' The "Not iSpecialFromZENMETRO = 4" test keeps an
                                                            ' earlier "BG inbetalningar " match from being
                                                            ' replaced by a later "till BG" text. Only an Index
                                                            ' 2 text on a credit sets this code.
                                                            If oPayment.MON_InvoiceAmount >= 0 Then
                                                                If oFreetext.Index = 2 Then
                                                                    iSpecialFromZENMETRO = 3
                                                                    sXMLAddressString = "PMNT&RCDT&DMCT"
                                                                    sOldGLN_Buyer = "Bankgiroinbetalning"
                                                                    sOldI_EnterpriseNo = "Bankgirot"
                                                                    sOldIDENT_Sender = "9900"
                                                                End If
                                                            End If
                                                        ElseIf InStr(oFreetext.Text, "BG inbetalningar ", vbTextCompare) > 0 Then
                                                            ' iSpecialFromZENMETRO becomes 4 even for a debit. In
                                                            ' that case it only blocks later "till BG" texts and
                                                            ' leaves the transaction code as it was.
                                                            iSpecialFromZENMETRO = 4
                                                            If oPayment.MON_InvoiceAmount >= 0 Then
                                                                iSpecialFromZENMETRO = 4
                                                                sXMLAddressString = "PMNT&RCDT&ACDT"
                                                                sOldGLN_Buyer = "Bankgiroinbetalning"
                                                                sOldI_EnterpriseNo = "Bankgirot"
                                                                sOldIDENT_Sender = "9900"
                                                            End If
                                                        ElseIf InStr(oFreetext.Text, "Internal transfer from", vbTextCompare) > 0 Then
                                                            If oPayment.MON_InvoiceAmount >= 0 Then
                                                                iSpecialFromZENMETRO = 5
                                                                sXMLAddressString = "PMNT&RCDT&BOOK"
                                                                sOldGLN_Buyer = "Internöverföring"
                                                                sOldI_EnterpriseNo = "ZENMETRO"
                                                                sOldIDENT_Sender = "9190"
                                                            End If
                                                        ElseIf InStr(oFreetext.Text, "Int. Adjustment", vbTextCompare) > 0 Then
                                                            ' Here an amount of exactly zero takes the MDOP
                                                            ' code. The other branches treat zero as a credit.
                                                            If oPayment.MON_InvoiceAmount > 0 Then
                                                                iSpecialFromZENMETRO = 6
                                                                sXMLAddressString = "ACMT&MCOP&FLTA"
                                                            Else
                                                                iSpecialFromZENMETRO = 17
                                                                sXMLAddressString = "ACMT&MDOP&FLTA"
                                                            End If
                                                            sOldGLN_Buyer = "n/a"
                                                            sOldI_EnterpriseNo = "ZENMETRO"
                                                            sOldIDENT_Sender = "9190"
                                                        ElseIf InStr(oFreetext.Text, "AVVISADE", vbTextCompare) > 0 Then
                                                            If oPayment.MON_InvoiceAmount >= 0 Then
                                                                If oFreetext.Index = 1 Then
                                                                    iSpecialFromZENMETRO = 7
                                                                    sXMLAddressString = "PMNT&ICDT&RPCR"
                                                                    sOldGLN_Buyer = "Returnerad betalning"
                                                                    sOldI_EnterpriseNo = "Bankgirot"
                                                                    sOldIDENT_Sender = "9900"
                                                                End If
                                                            End If
                                                        ElseIf InStr(oFreetext.Text, "Autogiro 0", vbTextCompare) > 0 Then
                                                            If oPayment.MON_InvoiceAmount >= 0 Then
                                                                iSpecialFromZENMETRO = 8
                                                                sXMLAddressString = "PMNT&RDDT&PMDD"
                                                                sOldGLN_Buyer = "Autogiro"
                                                                sOldI_EnterpriseNo = "Bankgirot"
                                                                sOldIDENT_Sender = "9900"
                                                            End If
                                                        ElseIf InStr(oFreetext.Text, "Autogiro. Betalning", vbTextCompare) > 0 Then
                                                            If oPayment.MON_InvoiceAmount < 0 Then
                                                                iSpecialFromZENMETRO = 9
                                                                sXMLAddressString = "PMNT&IDDT&PMDD"
                                                                sOldGLN_Buyer = "Autogiro"
                                                                sOldI_EnterpriseNo = "Bankgirot"
                                                                sOldIDENT_Sender = "9900"
                                                            End If
                                                        ElseIf InStr(oFreetext.Text, " CHRGE", vbTextCompare) > 0 Or InStr(oFreetext.Text, "$RSAVGIFT", vbTextCompare) > 0 Then
                                                            ' This branch leaves iSpecialFromZENMETRO unchanged, so
                                                            ' no counterpart account is looked for after the
                                                            ' loop.
                                                            If oPayment.MON_InvoiceAmount < 0 Then
                                                                sXMLAddressString = "PMNT&MDOP&CHRG"
                                                                sOldGLN_Buyer = "Avgifter"
                                                                sOldI_EnterpriseNo = "ZENMETRO"
                                                                sOldIDENT_Sender = "9190"
                                                            End If
                                                        ElseIf InStr(oFreetext.Text, "BGfaktura nr", vbTextCompare) > 0 Then
                                                            If oPayment.MON_InvoiceAmount < 0 Then
                                                                If oFreetext.Index = 3 Then
                                                                    iSpecialFromZENMETRO = 13
                                                                    sXMLAddressString = "PMNT&MDOP&CHRG"
                                                                    sOldGLN_Buyer = "Avgifter"
                                                                    sOldI_EnterpriseNo = "ZENMETRO"
                                                                    sOldIDENT_Sender = "9190"
                                                                End If
                                                            End If
                                                        ElseIf InStr(oFreetext.Text, "MSG HUB", vbTextCompare) > 0 Then
                                                            If oPayment.MON_InvoiceAmount < 0 Then
                                                                If oFreetext.Index = 1 Then
                                                                    iSpecialFromZENMETRO = 14
                                                                    sXMLAddressString = "PMNT&ICDT&DMCT"
                                                                    sOldGLN_Buyer = "Utbetalning"
                                                                    sOldI_EnterpriseNo = "Bankgirot"
                                                                    sOldIDENT_Sender = "9900"
                                                                End If
                                                            End If
                                                        ElseIf InStr(oFreetext.Text, "BG", vbTextCompare) > 0 And bCreditline And oFreetext.Index = 2 Then
                                                            ' bCreditline must already have been set by the
                                                            ' Index 1 text. This relies on the Index 1 freetext
                                                            ' being visited before the Index 2 one. It is
                                                            ' cleared for each payment before the scan.
                                                            If oPayment.MON_InvoiceAmount < 0 Then
                                                                iSpecialFromZENMETRO = 15
                                                                sXMLAddressString = "PMNT&ICDT&DMCT"
                                                                sOldGLN_Buyer = "Utbetalning"
                                                                sOldI_EnterpriseNo = "Bankgirot"
                                                                sOldIDENT_Sender = "9900"
                                                            End If
                                                        ElseIf InStr(oFreetext.Text, "Internal transfer to ", vbTextCompare) > 0 Then
                                                            If oPayment.MON_InvoiceAmount < 0 Then
                                                                If oFreetext.Index = 2 Then
                                                                    iSpecialFromZENMETRO = 16
                                                                    sXMLAddressString = "PMNT&ICDT&BOOK"
                                                                    sOldGLN_Buyer = "Internöverföring"
                                                                    sOldI_EnterpriseNo = "ZENMETRO"
                                                                    sOldIDENT_Sender = "9190"
                                                                End If
                                                            End If
                                                        ElseIf InStr(oFreetext.Text, "Int. Adjustment ", vbTextCompare) > 0 Then
                                                            If oPayment.MON_InvoiceAmount < 0 Then
                                                                iSpecialFromZENMETRO = 17
                                                                sXMLAddressString = "ACMT&MDOP&FLTA"
                                                                sOldGLN_Buyer = "n/a"
                                                                sOldI_EnterpriseNo = "ZENMETRO"
                                                                sOldIDENT_Sender = "9190"
                                                            End If
                                                        ElseIf InStr(oFreetext.Text, "LB uttag BG ", vbTextCompare) > 0 Then
                                                            If oPayment.MON_InvoiceAmount < 0 Then
                                                                iSpecialFromZENMETRO = 18
                                                                sXMLAddressString = "PMNT&ICDT&ADBT"
                                                                sOldGLN_Buyer = "Utbetalning"
                                                                sOldI_EnterpriseNo = "Bankgirot"
                                                                sOldIDENT_Sender = "9900"
                                                            End If
                                                        ElseIf InStr(oFreetext.Text, "LÖN", vbTextCompare) > 0 Or InStr(oFreetext.Text, "L@N", vbTextCompare) > 0 Then
                                                            If oPayment.MON_InvoiceAmount < 0 Then
                                                                ' Only the Index 2 text of a debit counts; it
                                                                ' records 19 with the SALA subfamily, and no
                                                                ' counterpart account is read.
                                                                If oFreetext.Index = 2 Then
                                                                    iSpecialFromZENMETRO = 19
                                                                    sXMLAddressString = "PMNT&ICDT&SALA"
                                                                    sOldGLN_Buyer = "Lön"
                                                                    sOldI_EnterpriseNo = "Bankgirot"
                                                                    sOldIDENT_Sender = "9900"
                                                                End If
                                                            End If
                                                        ElseIf InStr(oFreetext.Text, "Lön uttag BG", vbTextCompare) > 0 Then
                                                            If oPayment.MON_InvoiceAmount < 0 Then
                                                                iSpecialFromZENMETRO = 20
                                                                sXMLAddressString = "PMNT&ICDT&SALA"
                                                                sOldGLN_Buyer = "Lön"
                                                                sOldI_EnterpriseNo = "Bankgirot"
                                                                sOldIDENT_Sender = "9900"
                                                            End If
                                                        ElseIf InStr(oFreetext.Text, "PG", vbTextCompare) > 0 And bCreditline And oFreetext.Index = 2 Then
                                                            If oPayment.MON_InvoiceAmount < 0 Then
                                                                iSpecialFromZENMETRO = 21
                                                                ' Betalning Plusgiro
                                                                sXMLAddressString = "PMNT&ICDT&DMCT"
                                                                sOldGLN_Buyer = "Utbetalning"
                                                                sOldI_EnterpriseNo = "Plusgirot"
                                                                sOldIDENT_Sender = "9960"
                                                            End If
                                                        ElseIf InStr(oFreetext.Text, "Return ", vbTextCompare) > 0 Then
                                                            If oPayment.MON_InvoiceAmount >= 0 Then
                                                                iSpecialFromZENMETRO = 22
                                                                sXMLAddressString = "PMNT&ICDT&RPCR"
                                                                sOldGLN_Buyer = "Returnerad betalning"
                                                                sOldI_EnterpriseNo = "ZenmeTro"
                                                                sOldIDENT_Sender = "DNBASESX"
                                                            End If
                                                        ElseIf InStr(oFreetext.Text, "@ ", vbTextCompare) > 0 Or InStr(oFreetext.Text, " Ö ", vbTextCompare) > 0 Then
                                                            ' A match here marks the payment cross-border:
                                                            ' PayType becomes "I" and the whole freetext is kept
                                                            ' in sEndToEndId for the amount and rate parsing
                                                            ' further down. sOldIDENT_Sender takes
                                                            ' BANK_SWIFTCode, so an empty BANK_SWIFTCode ends in
                                                            ' the exception in RltdAgts.
                                                            If oPayment.MON_InvoiceAmount < 0 Then
                                                                iSpecialFromZENMETRO = 23
                                                                sXMLAddressString = "PMNT&ICDT&XBCT"
                                                                sOldGLN_Buyer = "Utlandsöverföring"
                                                                sOldI_EnterpriseNo = ""
                                                                sOldIDENT_Sender = oPayment.BANK_SWIFTCode
                                                                oPayment.PayType = "I"
                                                                sEndToEndId = oFreetext.Text
                                                            End If
                                                        ElseIf InStr(oFreetext.Text, "Överföring", vbTextCompare) > 0 Or InStr(oFreetext.Text, "@verf¦ring", vbTextCompare) > 0 Then
                                                            If oPayment.MON_InvoiceAmount < 0 Then
                                                                ' Only the Index 2 text of a debit counts here. It
                                                                ' records 24 with the DMCT code, and no counterpart
                                                                ' account is read for it.
                                                                If oFreetext.Index = 2 Then
                                                                    iSpecialFromZENMETRO = 24
                                                                    sXMLAddressString = "PMNT&ICDT&DMCT"
                                                                    sOldGLN_Buyer = "Inrikesbetalning"
                                                                    sOldI_EnterpriseNo = "Bankgirot"
                                                                    sOldIDENT_Sender = "9900"
                                                                End If
                                                            End If
                                                        ElseIf InStr(oFreetext.Text, "Group swep to", vbTextCompare) > 0 Or
                                                            InStr(oFreetext.Text, "Group retn fr", vbTextCompare) > 0 Or
                                                            InStr(oFreetext.Text, "FrwdIntSwp to", vbTextCompare) > 0 Or
                                                            InStr(oFreetext.Text, "FrwdIntRtn fr", vbTextCompare) > 0 Or
                                                            InStr(oFreetext.Text, "Group swep fr", vbTextCompare) > 0 Or
                                                            InStr(oFreetext.Text, "Group retn to", vbTextCompare) > 0 Or
                                                            InStr(oFreetext.Text, "FrwdIntSwp fr", vbTextCompare) > 0 Or
                                                            InStr(oFreetext.Text, "FrwdIntRtn to", vbTextCompare) > 0 Then
                                                            ' These sweep texts match whatever the sign of the
                                                            ' amount is, and they leave iSpecialFromZENMETRO
                                                            ' unchanged.
                                                            sXMLAddressString = "CAMT&ACCB&SWEP"
                                                            sOldGLN_Buyer = "Cash pool"
                                                            sOldI_EnterpriseNo = "ZENMETRO"
                                                            sOldIDENT_Sender = "9190"
                                                        ElseIf InStr(oFreetext.Text, "Comp XXXXX fr", vbTextCompare) > 0 Or InStr(oFreetext.Text, "Comp XXXXX to", vbTextCompare) > 0 Then
                                                            sXMLAddressString = "CAMT&ACCB&INTR"
                                                            sOldGLN_Buyer = "Ränta"
                                                            sOldI_EnterpriseNo = "ZENMETRO"
                                                            sOldIDENT_Sender = "9190"
                                                        ElseIf InStr(oFreetext.Text, "Resd ", vbTextCompare) > 0 Then
                                                            iSpecialFromZENMETRO = 35
                                                            sXMLAddressString = "CAMT&ACCB&INTR"
                                                            sOldGLN_Buyer = "Ränta"
                                                            sOldI_EnterpriseNo = "ZENMETRO"
                                                            sOldIDENT_Sender = "9190"
                                                        ElseIf InStr(oFreetext.Text, "Zero Bal swep to", vbTextCompare) > 0 Or InStr(oFreetext.Text, "Zero Bal swep fr", vbTextCompare) > 0 Then
                                                            sXMLAddressString = "CAMT&ZABA&SWEP"
                                                            sOldGLN_Buyer = "Zero Balancing"
                                                            sOldI_EnterpriseNo = "ZENMETRO"
                                                            sOldIDENT_Sender = "9190"
                                                        ElseIf InStr(oFreetext.Text, "Int. Applied to ", vbTextCompare) > 0 Then
                                                            ' This records 38, which, like 35, has no
                                                            ' counterpart case after the scan.
                                                            iSpecialFromZENMETRO = 38
                                                            'Interest applied to Credit A/c
                                                            sXMLAddressString = "CAMT&ACCB&INTR"
                                                            sOldGLN_Buyer = "Ränta"
                                                            sOldI_EnterpriseNo = "ZENMETRO"
                                                            sOldIDENT_Sender = "9190"
                                                        ElseIf InStr(oFreetext.Text, "BIC:", vbTextCompare) > 0 Then
                                                            ' The BIC rule applies only to the Index 2 text. Its
                                                            ' sign test puts an amount of exactly zero with the
                                                            ' negatives.
                                                            If oFreetext.Index = 2 Then
                                                                If oPayment.MON_InvoiceAmount > 0 Then
                                                                    iSpecialFromZENMETRO = 39
                                                                    sXMLAddressString = "PMNT&ICDT&XBCT"
                                                                Else
                                                                    iSpecialFromZENMETRO = 40
                                                                    sXMLAddressString = "PMNT&RCDT&XBCT"
                                                                End If
                                                                sOldGLN_Buyer = "Utlandsöverföring"
                                                                sOldI_EnterpriseNo = "ZENMETRO"
                                                                ' Substring(4) drops the first four characters, the
                                                                ' "BIC:" prefix when the text starts with it. A text
                                                                ' of eight characters or fewer keeps the fixed
                                                                ' identifier instead.
                                                                If oFreetext.Text.Length > 8 Then
                                                                    sOldIDENT_Sender = oFreetext.Text.Substring(4)
                                                                Else
                                                                    sOldIDENT_Sender = "9190"
                                                                End If
                                                            End If
                                                        ElseIf InStr(oFreetext.Text, "Insättning från", vbTextCompare) > 0 Or InStr(oFreetext.Text, "Ins{ttning från", vbTextCompare) > 0 Then
                                                            ' A credit with either text records 43 with the DMCT
                                                            ' code. No counterpart account is read for it.
                                                            If oPayment.MON_InvoiceAmount >= 0 Then
                                                                iSpecialFromZENMETRO = 43
                                                                sXMLAddressString = "PMNT&RCDT&DMCT"
                                                                sOldGLN_Buyer = "Överföring"
                                                                sOldI_EnterpriseNo = "Bankgirot"
                                                                sOldIDENT_Sender = "9900"
                                                            End If
                                                        ElseIf InStr(oFreetext.Text, "Retur PGbet", vbTextCompare) > 0 Then
                                                            ' The Index 1 text of a credit records 44, and the
                                                            ' account is then read from the last ten characters
                                                            ' of that same text.
                                                            If oFreetext.Index = 1 Then
                                                                If oPayment.MON_InvoiceAmount >= 0 Then
                                                                    iSpecialFromZENMETRO = 44
                                                                    sXMLAddressString = "PMNT&ICDT&RPCR"
                                                                    sOldGLN_Buyer = "Returnerad betalning"
                                                                    sOldI_EnterpriseNo = "Plusgirot"
                                                                    sOldIDENT_Sender = "9960"
                                                                End If
                                                            End If

                                                        ElseIf oFreetext.Index = 1 Then

                                                            ' The final branch only looks at an Index 1 text
                                                            ' that matched none of the keys above. bCreditline
                                                            ' is set when the text is longer than five
                                                            ' characters, starts with an uppercase A to Z
                                                            ' (character codes 65 to 90) and continues with five
                                                            ' digits. Example: "K12345 text" sets it. The "BG"
                                                            ' and "PG" branches need this flag.
                                                            bCreditline = False
                                                            If oFreetext.Text.Length > 5 Then
                                                                If Asc(oFreetext.Text.Substring(0, 1)) > 64 And Asc(oFreetext.Text.Substring(0, 1)) < 91 Then
                                                                    If vbIsNumeric(oFreetext.Text.Substring(1, 5), "0123456789") Then
                                                                        bCreditline = True
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                Next

                                                ' When no freetext made the payment cross-border, a
                                                ' non-empty BANK_SWIFTCode alone does so. It then
                                                ' replaces any code, text and agent chosen from the
                                                ' freetexts, and PayType becomes "I".
                                                If oPayment.PayType <> "I" Then
                                                    If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                                        ' The sign only chooses ICDT or RCDT. Both sides
                                                        ' take the payment's BIC as agent identifier, with
                                                        ' an empty agent name.
                                                        If oPayment.MON_InvoiceAmount < 0 Then
                                                            sXMLAddressString = "PMNT&ICDT&XBCT"
                                                            sOldGLN_Buyer = "Utlandsöverföring"
                                                            sOldI_EnterpriseNo = ""
                                                            sOldIDENT_Sender = oPayment.BANK_SWIFTCode
                                                            oPayment.PayType = "I"
                                                        Else
                                                            sXMLAddressString = "PMNT&RCDT&XBCT"
                                                            sOldGLN_Buyer = "Utlandsöverföring"
                                                            sOldI_EnterpriseNo = ""
                                                            sOldIDENT_Sender = oPayment.BANK_SWIFTCode
                                                            oPayment.PayType = "I"
                                                        End If
                                                    End If
                                                End If

                                                ' Find the counterpart account in the freetext
                                                Select Case iSpecialFromZENMETRO
                                                    ' The counterpart account is only taken from the
                                                    ' freetexts for the codes listed here. The result is
                                                    ' written into E_Account and E_AccountType of the
                                                    ' payment itself, so it stays after this call and
                                                    ' RltdPties below reads it.
                                                    Case 5      'Internal transfer from
                                                        If Not EmptyString(sAcctSvcrRef3) Then
                                                            If sAcctSvcrRef3.Length > 7 Then
                                                                ' The Index 3 text must be longer than seven
                                                                ' characters, have "-" as its fourth character and
                                                                ' hold only digits and dashes. Example: "123-45678"
                                                                ' becomes "12345678".
                                                                If sAcctSvcrRef3.Substring(3, 1) = "-" Then
                                                                    If vbIsNumeric(sAcctSvcrRef3, "0123456789-") Then
                                                                        oPayment.E_Account = sAcctSvcrRef3.Replace("-", "")
                                                                        oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount
                                                                    End If
                                                                End If
                                                            End If
                                                        End If

                                                    Case 9      'Autogiro. Betalning
                                                        If Not EmptyString(sAcctSvcrRef2) Then
                                                            If sAcctSvcrRef2.Length > 12 Then
                                                                ' The account is the last nine characters of the
                                                                ' Index 2 text, with a dash fifth from the end.
                                                                ' Example: a text ending "1234-5678" gives
                                                                ' "12345678". Shorter texts of 12 characters or
                                                                ' fewer are skipped.
                                                                If sAcctSvcrRef2.Substring(sAcctSvcrRef2.Length - 5, 1) = "-" Then
                                                                    If vbIsNumeric(sAcctSvcrRef2.Substring(sAcctSvcrRef2.Length - 9, 9), "0123456789-") Then
                                                                        oPayment.E_Account = sAcctSvcrRef2.Substring(sAcctSvcrRef2.Length - 9, 9).Replace("-", "")
                                                                        oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro
                                                                    End If
                                                                End If
                                                            End If
                                                        End If

                                                    Case 14, 15
                                                        ' This applies only when the first invoice has
                                                        ' exactly two freetexts. The last eight characters
                                                        ' may hold digits and spaces and are trimmed.
                                                        ' Example: a text ending " 1234567" gives "1234567".
                                                        If oPayment.Invoices(1).Freetexts.Count = 2 Then
                                                            If Not EmptyString(sAcctSvcrRef2) Then
                                                                If Not sAcctSvcrRef2.Length < 8 Then
                                                                    If vbIsNumeric(sAcctSvcrRef2.Substring(sAcctSvcrRef2.Length - 8, 8), "0123456789 ") Then
                                                                        oPayment.E_Account = sAcctSvcrRef2.Substring(sAcctSvcrRef2.Length - 8, 8).Trim
                                                                        oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro
                                                                    End If
                                                                End If
                                                            End If
                                                        End If

                                                    Case 16     'Internal transfer to
                                                        If Not EmptyString(sAcctSvcrRef3) Then
                                                            If sAcctSvcrRef3.Length > 7 Then
                                                                ' The whole Index 3 text must be digits only and
                                                                ' longer than seven characters, and it is taken
                                                                ' unchanged.
                                                                If vbIsNumeric(sAcctSvcrRef3, "0123456789") Then
                                                                    oPayment.E_Account = sAcctSvcrRef3
                                                                    oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount
                                                                End If
                                                            End If
                                                        End If

                                                    ' Case 21 follows the same eight-character rule as
                                                    ' 14 and 15 but sets the account type to
                                                    ' SE_PlusGiro.
                                                    Case 21     'Plusgiro
                                                        If oPayment.Invoices(1).Freetexts.Count = 2 Then
                                                            If Not EmptyString(sAcctSvcrRef2) Then
                                                                If Not sAcctSvcrRef2.Length < 8 Then
                                                                    If vbIsNumeric(sAcctSvcrRef2.Substring(sAcctSvcrRef2.Length - 8, 8), "0123456789 ") Then
                                                                        oPayment.E_Account = sAcctSvcrRef2.Substring(sAcctSvcrRef2.Length - 8, 8).Trim
                                                                        oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro
                                                                    End If
                                                                End If
                                                            End If
                                                        End If

                                                    Case 44     'Retur PGbet
                                                        If Not EmptyString(sAcctSvcrRef1) Then
                                                            If Not sAcctSvcrRef1.Length < 11 Then
                                                                ' The text needs at least eleven characters, and its
                                                                ' last ten must be digits. Leading zeros are then
                                                                ' stripped. Example: a text ending "0001234567"
                                                                ' gives "1234567".
                                                                If vbIsNumeric(sAcctSvcrRef1.Substring(sAcctSvcrRef1.Length - 10, 10), "0123456789") Then
                                                                    oPayment.E_Account = RemoveLeadingCharacters(sAcctSvcrRef1.Substring(sAcctSvcrRef1.Length - 10, 10), "0")
                                                                    oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro
                                                                End If
                                                            End If
                                                        End If
                                                End Select

                                                ' Domain, family and subfamily code
                                                If Not EmptyString(xDelim(sXMLAddressString, "&", 1, "", "", "")) Then
                                                    ' The code is held as Domain&Family&SubFamily and
                                                    ' split on "&". Fmly is only written with a family
                                                    ' part, and SubFmlyCd only with a subfamily part.
                                                    ' Example: "PMNT&RCDT&XBCT" gives Domn/Cd PMNT,
                                                    ' Fmly/Cd RCDT and SubFmlyCd XBCT. Prtry is only
                                                    ' written when a Domn was.
                                                    oXmlWriter.WriteStartElement("Domn")
                                                    oXmlWriter.WriteStartElement("Cd")
                                                    oXmlWriter.WriteString(xDelim(sXMLAddressString, "&", 1, "", "", ""))
                                                    oXmlWriter.WriteEndElement()
                                                    If Not EmptyString(xDelim(sXMLAddressString, "&", 2, "", "", "")) Then
                                                        oXmlWriter.WriteStartElement("Fmly")
                                                        oXmlWriter.WriteStartElement("Cd")
                                                        oXmlWriter.WriteString(xDelim(sXMLAddressString, "&", 2, "", "", ""))
                                                        oXmlWriter.WriteEndElement()
                                                        If Not EmptyString(xDelim(sXMLAddressString, "&", 3, "", "", "")) Then
                                                            oXmlWriter.WriteStartElement("SubFmlyCd")
                                                            oXmlWriter.WriteString(xDelim(sXMLAddressString, "&", 3, "", "", ""))
                                                            oXmlWriter.WriteEndElement()
                                                        End If
                                                        oXmlWriter.WriteEndElement() 'Fmly
                                                    End If
                                                    oXmlWriter.WriteEndElement() 'Domn
                                                    ' Prtry follows Domn inside BkTxCd and carries the
                                                    ' trimmed descriptive text chosen together with the
                                                    ' code.
                                                    If Not EmptyString(sOldGLN_Buyer) Then
                                                        oXmlWriter.WriteStartElement("Prtry")
                                                        oXmlWriter.WriteStartElement("Cd")
                                                        oXmlWriter.WriteString(sOldGLN_Buyer.Trim)
                                                        oXmlWriter.WriteEndElement()
                                                        oXmlWriter.WriteEndElement()
                                                    End If
                                                End If
                                                oXmlWriter.WriteEndElement() 'BkTxCd

                                                ' For cross-border entries AmtDtls sits at Ntry
                                                ' level and the TxDtls carry none. The amount pass
                                                ' after streaming falls back to this element for
                                                ' such entries, so it must keep its TxAmt/Amt.
                                                If oPayment.PayType = "I" Then
                                                    oXmlWriter.WriteStartElement("AmtDtls")
                                                    If Not EmptyString(sEndToEndId) Then
                                                        ' sEndToEndId holds the freetext that matched as
                                                        ' cross-border. The parse expects an amount, a
                                                        ' three-letter currency, then " @ " or " Ö ", then
                                                        ' the rate, with a dot six characters before the
                                                        ' marker. Example: "1234.56EUR @ 10.5" gives
                                                        ' currency EUR, an original amount of 123456 in
                                                        ' hundredths and a rate of 10.5. Without that dot,
                                                        ' iPos is set to -1 and nothing is taken.
                                                        If InStr(sEndToEndId, " @ ", vbTextCompare) > 0 Or InStr(sEndToEndId, " Ö ", vbTextCompare) > 0 Then
                                                            ' iPos takes the first " @ ", and only when that is
                                                            ' absent the first " Ö ". The earlier -1 is always
                                                            ' replaced by IndexOf.
                                                            iPos = -1
                                                            iPos = sEndToEndId.IndexOf(" @ ")
                                                            If iPos = -1 Then iPos = sEndToEndId.IndexOf(" Ö ")
                                                            If iPos > 4 And sEndToEndId.Length > 10 Then
                                                                ' The dot must sit six places before the marker,
                                                                ' which means exactly two decimals followed by three
                                                                ' currency letters. Example: in "1234.5EUR @ 10" the
                                                                ' marker is at 9 and index 3 holds "4", so nothing
                                                                ' is taken.
                                                                If sEndToEndId.Substring(iPos - 6, 1) = "." Then
                                                                    'OK
                                                                Else
                                                                    iPos = -1
                                                                End If
                                                            End If
                                                            If iPos > 4 And sEndToEndId.Length > 10 Then
                                                                ' Currency and original amount are written on the
                                                                ' payment object and stay after this call. The three
                                                                ' characters just before the marker are the
                                                                ' currency. Everything before them, with dots
                                                                ' removed, is the amount in hundredths.
                                                                oPayment.MON_OriginallyPaidCurrency = sEndToEndId.Substring(iPos - 3, 3)
                                                                sXMLAddressString = sEndToEndId.Substring(0, iPos - 3)
                                                                sXMLAddressString = sXMLAddressString.Replace(".", "")
                                                                oPayment.MON_OriginallyPaidAmount = CDbl(sXMLAddressString)
                                                                ' Substring(iPos + 2) starts at the space that ends
                                                                ' the marker. Trim removes it and any trailing
                                                                ' spaces, leaving the rate text.
                                                                sXMLAddressString = sEndToEndId.Substring(iPos + 2).Trim
                                                                If vbIsNumeric(sXMLAddressString, "0123456789.") Then
                                                                    ' CDbl reads the current culture, and the text
                                                                    ' handed to it carries a comma as decimal mark. The
                                                                    ' rate is only taken when it holds nothing but
                                                                    ' digits and dots.
                                                                    oPayment.MON_AccountExchRate = CDbl(sXMLAddressString.Replace(".", ","))
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                    ' InstdAmt is written only for a non-zero original
                                                    ' amount. Without a parsed currency it takes the
                                                    ' payment's invoice currency.
                                                    If Not IsEqualAmount(oPayment.MON_OriginallyPaidAmount, 0) Then
                                                        oXmlWriter.WriteStartElement("InstdAmt")
                                                        oXmlWriter.WriteStartElement("Amt")
                                                        oXmlWriter.WriteStartAttribute("Ccy")
                                                        If Not EmptyString(oPayment.MON_OriginallyPaidCurrency) Then
                                                            oXmlWriter.WriteValue(oPayment.MON_OriginallyPaidCurrency)
                                                        Else
                                                            oXmlWriter.WriteValue(sLastCurrency)
                                                        End If
                                                        oXmlWriter.WriteEndAttribute()
                                                        oXmlWriter.WriteString(ConvertFromAmountToString(System.Math.Abs(oPayment.MON_OriginallyPaidAmount), "", "."))
                                                        oXmlWriter.WriteEndElement()
                                                        oXmlWriter.WriteEndElement()
                                                    End If
                                                    ' The Ntry-level TxAmt is the payment's
                                                    ' MON_InvoiceAmount, unsigned, in the entry
                                                    ' currency.
                                                    oXmlWriter.WriteStartElement("TxAmt")
                                                    oXmlWriter.WriteStartElement("Amt")
                                                    oXmlWriter.WriteStartAttribute("Ccy")
                                                    oXmlWriter.WriteValue(sLastCurrency)
                                                    oXmlWriter.WriteEndAttribute()
                                                    oXmlWriter.WriteString(ConvertFromAmountToString(System.Math.Abs(oPayment.MON_InvoiceAmount), "", "."))
                                                    oXmlWriter.WriteEndElement()
                                                    ' CcyXchg is left out for a rate of 0 or 100 and
                                                    ' when MON_InvoiceCurrency is empty. The rate is
                                                    ' written with a dot whatever the culture.
                                                    If Not IsEqualAmount(oPayment.MON_AccountExchRate, 0) And Not IsEqualAmount(oPayment.MON_AccountExchRate, 100) Then
                                                        If Not EmptyString(oPayment.MON_InvoiceCurrency) Then
                                                            oXmlWriter.WriteStartElement("CcyXchg")
                                                            oXmlWriter.WriteStartElement("SrcCcy")
                                                            ' SrcCcy is the parsed original currency, which can
                                                            ' be empty when no exchange text was parsed.
                                                            oXmlWriter.WriteValue(oPayment.MON_OriginallyPaidCurrency)
                                                            oXmlWriter.WriteEndElement()
                                                            oXmlWriter.WriteStartElement("TrgtCcy")
                                                            oXmlWriter.WriteValue(oPayment.MON_InvoiceCurrency)
                                                            oXmlWriter.WriteEndElement()
                                                            oXmlWriter.WriteStartElement("XchgRate")
                                                            oXmlWriter.WriteValue(Replace(oPayment.MON_AccountExchRate.ToString, ",", "."))
                                                            oXmlWriter.WriteEndElement()
                                                            oXmlWriter.WriteEndElement()
                                                        End If
                                                    End If
                                                    oXmlWriter.WriteEndElement() 'TxAmt
                                                    oXmlWriter.WriteEndElement() 'AmtDtls
                                                End If

                                                ' NtryDtls stays open after this point so the TxDtls
                                                ' of every invoice can go into it. It is closed
                                                ' together with the Ntry when the next entry or
                                                ' statement starts, or when streaming ends.
                                                oXmlWriter.WriteStartElement("NtryDtls")
                                            End If

                                            ' One TxDtls is written per invoice, and the
                                            ' payment-level references are repeated in each.
                                            For Each oInvoice In oPayment.Invoices
                                                oXmlWriter.WriteStartElement("TxDtls")
                                                oXmlWriter.WriteStartElement("Refs")
                                                oXmlWriter.WriteStartElement("EndToEndId")
                                                ' An empty REF_EndToEnd is written as "NOTPROVIDED";
                                                ' otherwise its last 35 characters are kept.
                                                If Not EmptyString(oPayment.REF_EndToEnd) Then
                                                    oXmlWriter.WriteString(Right(ValidateISO20022Characters(Trim(oPayment.REF_EndToEnd), ""), 35))
                                                Else
                                                    oXmlWriter.WriteString("NOTPROVIDED")
                                                End If
                                                oXmlWriter.WriteEndElement()
                                                ' REF_Bank2 is cleaned, trimmed and cut to its last
                                                ' 35 characters, like REF_Bank1 at entry level, and
                                                ' left out when empty.
                                                If Not EmptyString(oPayment.REF_Bank2) Then
                                                    oXmlWriter.WriteStartElement("AcctSvcrRef")
                                                    oXmlWriter.WriteString(Right(ValidateISO20022Characters(Trim(oPayment.REF_Bank2), ""), 35))
                                                    oXmlWriter.WriteEndElement()
                                                End If
                                                oXmlWriter.WriteEndElement() 'Refs

                                                ' Here the TxDtls amount is the invoice's
                                                ' MON_TransferredAmount, while InstdAmt and the
                                                ' exchange data come from the payment.
                                                If oPayment.PayType <> "I" Then
                                                    oXmlWriter.WriteStartElement("AmtDtls")
                                                    ' InstdAmt is a payment-level amount, so a payment
                                                    ' with several invoices repeats the same instructed
                                                    ' amount in each TxDtls.
                                                    If Not IsEqualAmount(oPayment.MON_OriginallyPaidAmount, 0) Then
                                                        oXmlWriter.WriteStartElement("InstdAmt")
                                                        oXmlWriter.WriteStartElement("Amt")
                                                        oXmlWriter.WriteStartAttribute("Ccy")
                                                        If Not EmptyString(oPayment.MON_OriginallyPaidCurrency) Then
                                                            oXmlWriter.WriteValue(oPayment.MON_OriginallyPaidCurrency)
                                                        Else
                                                            oXmlWriter.WriteValue(sLastCurrency)
                                                        End If
                                                        oXmlWriter.WriteEndAttribute()
                                                        oXmlWriter.WriteString(ConvertFromAmountToString(System.Math.Abs(oPayment.MON_OriginallyPaidAmount), "", "."))
                                                        oXmlWriter.WriteEndElement()
                                                        oXmlWriter.WriteEndElement()
                                                    End If
                                                    oXmlWriter.WriteStartElement("TxAmt")
                                                    oXmlWriter.WriteStartElement("Amt")
                                                    oXmlWriter.WriteStartAttribute("Ccy")
                                                    oXmlWriter.WriteValue(sLastCurrency)
                                                    oXmlWriter.WriteEndAttribute()
                                                    ' Example: two invoices transferring 10000 and 2345
                                                    ' in hundredths write TxAmt 100.00 and 23.45. The
                                                    ' first DOM pass adds these up to 123.45 for the
                                                    ' entry.
                                                    oXmlWriter.WriteString(ConvertFromAmountToString(System.Math.Abs(oInvoice.MON_TransferredAmount), "", "."))
                                                    oXmlWriter.WriteEndElement()
                                                    If Not IsEqualAmount(oPayment.MON_AccountExchRate, 0) And Not IsEqualAmount(oPayment.MON_AccountExchRate, 100) Then
                                                        If Not EmptyString(oPayment.MON_InvoiceCurrency) Then
                                                            oXmlWriter.WriteStartElement("CcyXchg")
                                                            oXmlWriter.WriteStartElement("SrcCcy")
                                                            oXmlWriter.WriteValue(oPayment.MON_OriginallyPaidCurrency)
                                                            oXmlWriter.WriteEndElement()
                                                            oXmlWriter.WriteStartElement("TrgtCcy")
                                                            oXmlWriter.WriteValue(oPayment.MON_InvoiceCurrency)
                                                            oXmlWriter.WriteEndElement()
                                                            oXmlWriter.WriteStartElement("XchgRate")
                                                            oXmlWriter.WriteValue(Replace(oPayment.MON_AccountExchRate.ToString, ",", "."))
                                                            oXmlWriter.WriteEndElement()
                                                            oXmlWriter.WriteEndElement()
                                                        End If
                                                    End If
                                                    oXmlWriter.WriteEndElement() 'TxAmt
                                                    oXmlWriter.WriteEndElement() 'AmtDtls
                                                End If

                                                oXmlWriter.WriteStartElement("RltdPties")
                                                ' Each party is tested twice. The first test writes
                                                ' the party element when it has a name or any
                                                ' address part. The second decides PstlAdr.
                                                If eTransactionType = BabelFiles.TypeOfTransaction.TransactionType_Incoming Then
                                                    ' Debtor is the sender (E_), creditor is the account owner (I_)
                                                    bAddressExists = False
                                                    If Not EmptyString(oPayment.E_Name) Then
                                                        bAddressExists = True
                                                    ElseIf Not EmptyString(oPayment.E_Adr1) Then
                                                        bAddressExists = True
                                                    ElseIf Not EmptyString(oPayment.E_Adr2) Then
                                                        bAddressExists = True
                                                    ElseIf Not EmptyString(oPayment.E_Adr3) Then
                                                        bAddressExists = True
                                                    ElseIf Not EmptyString(oPayment.E_City) Then
                                                        bAddressExists = True
                                                    ElseIf Not EmptyString(oPayment.E_Zip) Then
                                                        bAddressExists = True
                                                    ElseIf Not EmptyString(oPayment.E_CountryCode) Then
                                                        bAddressExists = True
                                                    Else
                                                        bAddressExists = False
                                                    End If
                                                    If bAddressExists Then
                                                        ' Dbtr can hold Nm alone when no address part
                                                        ' exists, or PstlAdr without Nm when the name is
                                                        ' empty.
                                                        oXmlWriter.WriteStartElement("Dbtr")
                                                        If Not EmptyString(oPayment.E_Name) Then
                                                            oXmlWriter.WriteStartElement("Nm")
                                                            oXmlWriter.WriteString(oPayment.E_Name.Trim)
                                                            oXmlWriter.WriteEndElement()
                                                            bAddressExists = True
                                                        End If
                                                        ' The flag is reset so that a name alone does not
                                                        ' produce a PstlAdr. From here only address parts
                                                        ' count.
                                                        bAddressExists = False
                                                        If Not EmptyString(oPayment.E_Adr1) Then
                                                            bAddressExists = True
                                                        ElseIf Not EmptyString(oPayment.E_Adr2) Then
                                                            bAddressExists = True
                                                        ElseIf Not EmptyString(oPayment.E_Adr3) Then
                                                            bAddressExists = True
                                                        ElseIf Not EmptyString(oPayment.E_City) Then
                                                            bAddressExists = True
                                                        ElseIf Not EmptyString(oPayment.E_Zip) Then
                                                            bAddressExists = True
                                                        ElseIf Not EmptyString(oPayment.E_CountryCode) Then
                                                            bAddressExists = True
                                                        Else
                                                            bAddressExists = False
                                                        End If
                                                        If bAddressExists Then
                                                            oXmlWriter.WriteStartElement("PstlAdr")
                                                            ' The postal address parts keep the order PstCd,
                                                            ' TwnNm, Ctry, AdrLine, the order the schema
                                                            ' sequence of a postal address requires. Reordering
                                                            ' them makes schema validation fail.
                                                            If Not EmptyString(oPayment.E_Zip) Then
                                                                oXmlWriter.WriteStartElement("PstCd")
                                                                oXmlWriter.WriteString(oPayment.E_Zip.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.E_City) Then
                                                                oXmlWriter.WriteStartElement("TwnNm")
                                                                oXmlWriter.WriteString(oPayment.E_City.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.E_CountryCode) Then
                                                                oXmlWriter.WriteStartElement("Ctry")
                                                                oXmlWriter.WriteString(oPayment.E_CountryCode.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.E_Adr1) Then
                                                                oXmlWriter.WriteStartElement("AdrLine")
                                                                oXmlWriter.WriteString(oPayment.E_Adr1.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.E_Adr2) Then
                                                                oXmlWriter.WriteStartElement("AdrLine")
                                                                oXmlWriter.WriteString(oPayment.E_Adr2.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.E_Adr3) Then
                                                                oXmlWriter.WriteStartElement("AdrLine")
                                                                oXmlWriter.WriteString(oPayment.E_Adr3.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                            End If
                                                            oXmlWriter.WriteEndElement() 'PstlAdr
                                                        End If
                                                        oXmlWriter.WriteEndElement() 'Dbtr
                                                    End If
                                                    ' DbtrAcct is written only when E_Account is set,
                                                    ' whether it came with the payment or from the
                                                    ' counterpart search above. Otherwise the incoming
                                                    ' entry names no debtor account.
                                                    If Not EmptyString(oPayment.E_Account) Then
                                                        ' A result below zero takes both TristateTrue (-1)
                                                        ' and TristateMixed (-2), so both are written as
                                                        ' IBAN.
                                                        If IsIBANNumber(oPayment.E_Account, False, False, "") < 0 Then
                                                            oXmlWriter.WriteStartElement("DbtrAcct")
                                                            oXmlWriter.WriteStartElement("Id")
                                                            oXmlWriter.WriteStartElement("IBAN")
                                                            oXmlWriter.WriteString(oPayment.E_Account.Trim)
                                                            oXmlWriter.WriteEndElement()
                                                            oXmlWriter.WriteEndElement()
                                                            oXmlWriter.WriteEndElement()
                                                        Else
                                                            oXmlWriter.WriteStartElement("DbtrAcct")
                                                            ' A SE_Bankgiro account is written twice: once as
                                                            ' Othr with proprietary scheme BGNR and issuer BGC,
                                                            ' and once as Prxy of type BGNR.
                                                            If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                                oXmlWriter.WriteStartElement("Id")
                                                                oXmlWriter.WriteStartElement("Othr")
                                                                oXmlWriter.WriteStartElement("Id")
                                                                oXmlWriter.WriteString(oPayment.E_Account.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteStartElement("SchmeNm")
                                                                oXmlWriter.WriteStartElement("Prtry")
                                                                oXmlWriter.WriteString("BGNR")
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteStartElement("Issr")
                                                                oXmlWriter.WriteString("BGC")
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteEndElement() 'Othr
                                                                oXmlWriter.WriteEndElement() 'Id
                                                                oXmlWriter.WriteStartElement("Prxy")
                                                                oXmlWriter.WriteStartElement("Tp")
                                                                oXmlWriter.WriteStartElement("Cd")
                                                                oXmlWriter.WriteString("BGNR")
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteStartElement("Id")
                                                                oXmlWriter.WriteString(oPayment.E_Account.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteEndElement() 'Prxy
                                                            Else
                                                                oXmlWriter.WriteStartElement("Id")
                                                                oXmlWriter.WriteStartElement("Othr")
                                                                oXmlWriter.WriteStartElement("Id")
                                                                oXmlWriter.WriteString(oPayment.E_Account.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteStartElement("SchmeNm")
                                                                oXmlWriter.WriteStartElement("Cd")
                                                                If IsIBANNumber(oPayment.E_Account, False, False, "") < 0 Then
                                                                    oXmlWriter.WriteString("IBAN")
                                                                Else
                                                                    oXmlWriter.WriteString("BBAN")
                                                                End If
                                                                oXmlWriter.WriteEndElement() 'Cd
                                                                oXmlWriter.WriteEndElement() 'SchmeNm
                                                                oXmlWriter.WriteEndElement() 'Othr
                                                                oXmlWriter.WriteEndElement() 'Id
                                                            End If
                                                            oXmlWriter.WriteEndElement() 'DbtrAcct
                                                        End If
                                                    End If

                                                    ' The account owner side (I_ fields) comes after the
                                                    ' counterpart for incoming entries and before it for
                                                    ' outgoing ones. In both cases Dbtr and DbtrAcct
                                                    ' come before Cdtr and CdtrAcct.
                                                    bAddressExists = False
                                                    If Not EmptyString(oPayment.I_Name) Then
                                                        bAddressExists = True
                                                    ElseIf Not EmptyString(oPayment.I_Adr1) Then
                                                        bAddressExists = True
                                                    ElseIf Not EmptyString(oPayment.I_Adr2) Then
                                                        bAddressExists = True
                                                    ElseIf Not EmptyString(oPayment.I_Adr3) Then
                                                        bAddressExists = True
                                                    ElseIf Not EmptyString(oPayment.I_City) Then
                                                        bAddressExists = True
                                                    ElseIf Not EmptyString(oPayment.I_Zip) Then
                                                        bAddressExists = True
                                                    ElseIf Not EmptyString(oPayment.I_CountryCode) Then
                                                        bAddressExists = True
                                                    Else
                                                        bAddressExists = False
                                                    End If
                                                    If bAddressExists Then
                                                        ' Cdtr mirrors the Dbtr block, using the I_ fields
                                                        ' of the account owner.
                                                        oXmlWriter.WriteStartElement("Cdtr")
                                                        If Not EmptyString(oPayment.I_Name) Then
                                                            oXmlWriter.WriteStartElement("Nm")
                                                            oXmlWriter.WriteString(oPayment.I_Name.Trim)
                                                            oXmlWriter.WriteEndElement()
                                                            bAddressExists = True
                                                        End If
                                                        bAddressExists = False
                                                        If Not EmptyString(oPayment.I_Adr1) Then
                                                            bAddressExists = True
                                                        ElseIf Not EmptyString(oPayment.I_Adr2) Then
                                                            bAddressExists = True
                                                        ElseIf Not EmptyString(oPayment.I_Adr3) Then
                                                            bAddressExists = True
                                                        ElseIf Not EmptyString(oPayment.I_City) Then
                                                            bAddressExists = True
                                                        ElseIf Not EmptyString(oPayment.I_Zip) Then
                                                            bAddressExists = True
                                                        ElseIf Not EmptyString(oPayment.I_CountryCode) Then
                                                            bAddressExists = True
                                                        Else
                                                            bAddressExists = False
                                                        End If
                                                        If bAddressExists Then
                                                            oXmlWriter.WriteStartElement("PstlAdr")
                                                            If Not EmptyString(oPayment.I_Zip) Then
                                                                oXmlWriter.WriteStartElement("PstCd")
                                                                oXmlWriter.WriteString(oPayment.I_Zip.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.I_City) Then
                                                                oXmlWriter.WriteStartElement("TwnNm")
                                                                oXmlWriter.WriteString(oPayment.I_City.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.I_CountryCode) Then
                                                                oXmlWriter.WriteStartElement("Ctry")
                                                                oXmlWriter.WriteString(oPayment.I_CountryCode.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.I_Adr1) Then
                                                                oXmlWriter.WriteStartElement("AdrLine")
                                                                oXmlWriter.WriteString(oPayment.I_Adr1.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.I_Adr2) Then
                                                                oXmlWriter.WriteStartElement("AdrLine")
                                                                oXmlWriter.WriteString(oPayment.I_Adr2.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.I_Adr3) Then
                                                                oXmlWriter.WriteStartElement("AdrLine")
                                                                oXmlWriter.WriteString(oPayment.I_Adr3.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                            End If
                                                            oXmlWriter.WriteEndElement() 'PstlAdr
                                                        End If
                                                        oXmlWriter.WriteEndElement() 'Cdtr
                                                    End If
                                                    ' CdtrAcct repeats the statement's own account in
                                                    ' the same IBAN, SE_Bankgiro or Othr forms, with
                                                    ' I_AccountType selecting the SE_Bankgiro form.
                                                    If Not EmptyString(oPayment.I_Account) Then
                                                        If IsIBANNumber(oPayment.I_Account, False, False, "") < 0 Then
                                                            oXmlWriter.WriteStartElement("CdtrAcct")
                                                            oXmlWriter.WriteStartElement("Id")
                                                            oXmlWriter.WriteStartElement("IBAN")
                                                            oXmlWriter.WriteString(oPayment.I_Account.Trim)
                                                            oXmlWriter.WriteEndElement()
                                                            oXmlWriter.WriteEndElement()
                                                            oXmlWriter.WriteEndElement()
                                                        Else
                                                            oXmlWriter.WriteStartElement("CdtrAcct")
                                                            If oPayment.I_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                                oXmlWriter.WriteStartElement("Id")
                                                                oXmlWriter.WriteStartElement("Othr")
                                                                oXmlWriter.WriteStartElement("Id")
                                                                oXmlWriter.WriteString(oPayment.I_Account.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteStartElement("SchmeNm")
                                                                oXmlWriter.WriteStartElement("Prtry")
                                                                oXmlWriter.WriteString("BGNR")
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteStartElement("Issr")
                                                                oXmlWriter.WriteString("BGC")
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteEndElement() 'Othr
                                                                oXmlWriter.WriteEndElement() 'Id
                                                                oXmlWriter.WriteStartElement("Prxy")
                                                                oXmlWriter.WriteStartElement("Tp")
                                                                oXmlWriter.WriteStartElement("Cd")
                                                                oXmlWriter.WriteString("BGNR")
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteStartElement("Id")
                                                                oXmlWriter.WriteString(oPayment.I_Account.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteEndElement() 'Prxy
                                                            Else
                                                                oXmlWriter.WriteStartElement("Id")
                                                                oXmlWriter.WriteStartElement("Othr")
                                                                oXmlWriter.WriteStartElement("Id")
                                                                oXmlWriter.WriteString(oPayment.I_Account.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteStartElement("SchmeNm")
                                                                oXmlWriter.WriteStartElement("Cd")
                                                                If IsIBANNumber(oPayment.I_Account, False, False, "") < 0 Then
                                                                    oXmlWriter.WriteString("IBAN")
                                                                Else
                                                                    oXmlWriter.WriteString("BBAN")
                                                                End If
                                                                oXmlWriter.WriteEndElement() 'Cd
                                                                oXmlWriter.WriteEndElement() 'SchmeNm
                                                                oXmlWriter.WriteEndElement() 'Othr
                                                                oXmlWriter.WriteEndElement() 'Id
                                                            End If
                                                            oXmlWriter.WriteEndElement() 'CdtrAcct
                                                        End If
                                                    End If
                                                Else
                                                    ' Debtor is the account owner (I_), creditor is the receiver (E_)
                                                    bAddressExists = False
                                                    If Not EmptyString(oPayment.I_Name) Then
                                                        bAddressExists = True
                                                    ElseIf Not EmptyString(oPayment.I_Adr1) Then
                                                        bAddressExists = True
                                                    ElseIf Not EmptyString(oPayment.I_Adr2) Then
                                                        bAddressExists = True
                                                    ElseIf Not EmptyString(oPayment.I_Adr3) Then
                                                        bAddressExists = True
                                                    ElseIf Not EmptyString(oPayment.I_City) Then
                                                        bAddressExists = True
                                                    ElseIf Not EmptyString(oPayment.I_Zip) Then
                                                        bAddressExists = True
                                                    ElseIf Not EmptyString(oPayment.I_CountryCode) Then
                                                        bAddressExists = True
                                                    Else
                                                        bAddressExists = False
                                                    End If
                                                    If bAddressExists Then
                                                        oXmlWriter.WriteStartElement("Dbtr")
                                                        If Not EmptyString(oPayment.I_Name) Then
                                                            oXmlWriter.WriteStartElement("Nm")
                                                            oXmlWriter.WriteString(oPayment.I_Name.Trim)
                                                            oXmlWriter.WriteEndElement()
                                                            bAddressExists = True
                                                        End If
                                                        bAddressExists = False
                                                        If Not EmptyString(oPayment.I_Adr1) Then
                                                            bAddressExists = True
                                                        ElseIf Not EmptyString(oPayment.I_Adr2) Then
                                                            bAddressExists = True
                                                        ElseIf Not EmptyString(oPayment.I_Adr3) Then
                                                            bAddressExists = True
                                                        ElseIf Not EmptyString(oPayment.I_City) Then
                                                            bAddressExists = True
                                                        ElseIf Not EmptyString(oPayment.I_Zip) Then
                                                            bAddressExists = True
                                                        ElseIf Not EmptyString(oPayment.I_CountryCode) Then
                                                            bAddressExists = True
                                                        Else
                                                            bAddressExists = False
                                                        End If
                                                        If bAddressExists Then
                                                            oXmlWriter.WriteStartElement("PstlAdr")
                                                            If Not EmptyString(oPayment.I_Zip) Then
                                                                oXmlWriter.WriteStartElement("PstCd")
                                                                oXmlWriter.WriteString(oPayment.I_Zip.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.I_City) Then
                                                                oXmlWriter.WriteStartElement("TwnNm")
                                                                oXmlWriter.WriteString(oPayment.I_City.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.I_CountryCode) Then
                                                                oXmlWriter.WriteStartElement("Ctry")
                                                                oXmlWriter.WriteString(oPayment.I_CountryCode.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.I_Adr1) Then
                                                                oXmlWriter.WriteStartElement("AdrLine")
                                                                oXmlWriter.WriteString(oPayment.I_Adr1.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.I_Adr2) Then
                                                                oXmlWriter.WriteStartElement("AdrLine")
                                                                oXmlWriter.WriteString(oPayment.I_Adr2.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.I_Adr3) Then
                                                                oXmlWriter.WriteStartElement("AdrLine")
                                                                oXmlWriter.WriteString(oPayment.I_Adr3.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                            End If
                                                            oXmlWriter.WriteEndElement() 'PstlAdr
                                                        End If
                                                        oXmlWriter.WriteEndElement() 'Dbtr
                                                    End If
                                                    If Not EmptyString(oPayment.I_Account) Then
                                                        If IsIBANNumber(oPayment.I_Account, False, False, "") < 0 Then
                                                            oXmlWriter.WriteStartElement("DbtrAcct")
                                                            oXmlWriter.WriteStartElement("Id")
                                                            oXmlWriter.WriteStartElement("IBAN")
                                                            oXmlWriter.WriteString(oPayment.I_Account.Trim)
                                                            oXmlWriter.WriteEndElement()
                                                            oXmlWriter.WriteEndElement()
                                                            oXmlWriter.WriteEndElement()
                                                        Else
                                                            oXmlWriter.WriteStartElement("DbtrAcct")
                                                            ' Unlike the other account blocks, an SE_Bankgiro
                                                            ' owner account on the debtor side is written only
                                                            ' as Prxy, with no Id/Othr element.
                                                            If oPayment.I_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                                oXmlWriter.WriteStartElement("Prxy")
                                                                oXmlWriter.WriteStartElement("Tp")
                                                                oXmlWriter.WriteStartElement("Cd")
                                                                oXmlWriter.WriteString("BGNR")
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteStartElement("Id")
                                                                oXmlWriter.WriteString(oPayment.I_Account.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteEndElement() 'Prxy
                                                            Else
                                                                oXmlWriter.WriteStartElement("Id")
                                                                oXmlWriter.WriteStartElement("Othr")
                                                                oXmlWriter.WriteStartElement("Id")
                                                                oXmlWriter.WriteString(oPayment.I_Account.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteStartElement("SchmeNm")
                                                                oXmlWriter.WriteStartElement("Cd")
                                                                If IsIBANNumber(oPayment.I_Account, False, False, "") < 0 Then
                                                                    oXmlWriter.WriteString("IBAN")
                                                                Else
                                                                    oXmlWriter.WriteString("BBAN")
                                                                End If
                                                                oXmlWriter.WriteEndElement() 'Cd
                                                                oXmlWriter.WriteEndElement() 'SchmeNm
                                                                oXmlWriter.WriteEndElement() 'Othr
                                                                oXmlWriter.WriteEndElement() 'Id
                                                            End If
                                                            oXmlWriter.WriteEndElement() 'DbtrAcct
                                                        End If
                                                    End If

                                                    bAddressExists = False
                                                    If Not EmptyString(oPayment.E_Name) Then
                                                        bAddressExists = True
                                                    ElseIf Not EmptyString(oPayment.E_Adr1) Then
                                                        bAddressExists = True
                                                    ElseIf Not EmptyString(oPayment.E_Adr2) Then
                                                        bAddressExists = True
                                                    ElseIf Not EmptyString(oPayment.E_Adr3) Then
                                                        bAddressExists = True
                                                    ElseIf Not EmptyString(oPayment.E_City) Then
                                                        bAddressExists = True
                                                    ElseIf Not EmptyString(oPayment.E_Zip) Then
                                                        bAddressExists = True
                                                    ElseIf Not EmptyString(oPayment.E_CountryCode) Then
                                                        bAddressExists = True
                                                    Else
                                                        bAddressExists = False
                                                    End If
                                                    If bAddressExists Then
                                                        oXmlWriter.WriteStartElement("Cdtr")
                                                        If Not EmptyString(oPayment.E_Name) Then
                                                            oXmlWriter.WriteStartElement("Nm")
                                                            oXmlWriter.WriteString(oPayment.E_Name.Trim)
                                                            oXmlWriter.WriteEndElement()
                                                            bAddressExists = True
                                                        End If
                                                        bAddressExists = False
                                                        If Not EmptyString(oPayment.E_Adr1) Then
                                                            bAddressExists = True
                                                        ElseIf Not EmptyString(oPayment.E_Adr2) Then
                                                            bAddressExists = True
                                                        ElseIf Not EmptyString(oPayment.E_Adr3) Then
                                                            bAddressExists = True
                                                        ElseIf Not EmptyString(oPayment.E_City) Then
                                                            bAddressExists = True
                                                        ElseIf Not EmptyString(oPayment.E_Zip) Then
                                                            bAddressExists = True
                                                        ElseIf Not EmptyString(oPayment.E_CountryCode) Then
                                                            bAddressExists = True
                                                        Else
                                                            bAddressExists = False
                                                        End If
                                                        If bAddressExists Then
                                                            oXmlWriter.WriteStartElement("PstlAdr")
                                                            If Not EmptyString(oPayment.E_Zip) Then
                                                                oXmlWriter.WriteStartElement("PstCd")
                                                                oXmlWriter.WriteString(oPayment.E_Zip.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.E_City) Then
                                                                oXmlWriter.WriteStartElement("TwnNm")
                                                                oXmlWriter.WriteString(oPayment.E_City.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.E_CountryCode) Then
                                                                oXmlWriter.WriteStartElement("Ctry")
                                                                oXmlWriter.WriteString(oPayment.E_CountryCode.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.E_Adr1) Then
                                                                oXmlWriter.WriteStartElement("AdrLine")
                                                                oXmlWriter.WriteString(oPayment.E_Adr1.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.E_Adr2) Then
                                                                oXmlWriter.WriteStartElement("AdrLine")
                                                                oXmlWriter.WriteString(oPayment.E_Adr2.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.E_Adr3) Then
                                                                oXmlWriter.WriteStartElement("AdrLine")
                                                                oXmlWriter.WriteString(oPayment.E_Adr3.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                            End If
                                                            oXmlWriter.WriteEndElement() 'PstlAdr
                                                        End If
                                                        oXmlWriter.WriteEndElement() 'Cdtr
                                                    End If
                                                    ' For outgoing entries, E_Account is the creditor
                                                    ' account; the counterpart search above may have
                                                    ' filled it from the freetexts.
                                                    If Not EmptyString(oPayment.E_Account) Then
                                                        If IsIBANNumber(oPayment.E_Account, False, False, "") < 0 Then
                                                            oXmlWriter.WriteStartElement("CdtrAcct")
                                                            oXmlWriter.WriteStartElement("Id")
                                                            oXmlWriter.WriteStartElement("IBAN")
                                                            oXmlWriter.WriteString(oPayment.E_Account.Trim)
                                                            oXmlWriter.WriteEndElement()
                                                            oXmlWriter.WriteEndElement()
                                                            oXmlWriter.WriteEndElement()
                                                        Else
                                                            oXmlWriter.WriteStartElement("CdtrAcct")
                                                            If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                                oXmlWriter.WriteStartElement("Id")
                                                                oXmlWriter.WriteStartElement("Othr")
                                                                oXmlWriter.WriteStartElement("Id")
                                                                oXmlWriter.WriteString(oPayment.E_Account.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteStartElement("SchmeNm")
                                                                oXmlWriter.WriteStartElement("Prtry")
                                                                oXmlWriter.WriteString("BGNR")
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteStartElement("Issr")
                                                                oXmlWriter.WriteString("BGC")
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteEndElement() 'Othr
                                                                oXmlWriter.WriteEndElement() 'Id
                                                                oXmlWriter.WriteStartElement("Prxy")
                                                                oXmlWriter.WriteStartElement("Tp")
                                                                oXmlWriter.WriteStartElement("Cd")
                                                                oXmlWriter.WriteString("BGNR")
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteStartElement("Id")
                                                                oXmlWriter.WriteString(oPayment.E_Account.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteEndElement() 'Prxy
                                                            Else
                                                                oXmlWriter.WriteStartElement("Id")
                                                                oXmlWriter.WriteStartElement("Othr")
                                                                oXmlWriter.WriteStartElement("Id")
                                                                oXmlWriter.WriteString(oPayment.E_Account.Trim)
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteStartElement("SchmeNm")
                                                                oXmlWriter.WriteStartElement("Cd")
                                                                If IsIBANNumber(oPayment.E_Account, False, False, "") < 0 Then
                                                                    oXmlWriter.WriteString("IBAN")
                                                                Else
                                                                    oXmlWriter.WriteString("BBAN")
                                                                End If
                                                                oXmlWriter.WriteEndElement() 'Cd
                                                                oXmlWriter.WriteEndElement() 'SchmeNm
                                                                oXmlWriter.WriteEndElement() 'Othr
                                                                oXmlWriter.WriteEndElement() 'Id
                                                            End If
                                                            oXmlWriter.WriteEndElement() 'CdtrAcct
                                                        End If
                                                    End If
                                                End If
                                                oXmlWriter.WriteEndElement() 'RltdPties

                                                oXmlWriter.WriteStartElement("RltdAgts")
                                                ' Both flags and the identifier are reset for each
                                                ' invoice, because RltdAgts is written inside every
                                                ' TxDtls.
                                                bUseAcctSrvrRef = False
                                                sXMLAddressString = ""

                                                ' For outgoing entries the counterpart bank is
                                                ' written as CdtrAgt, for incoming entries as
                                                ' DbtrAgt. sOldIDENT_Sender is tried first and
                                                ' BANK_SWIFTCode second. The defaults set before the
                                                ' freetext scan are never empty. The throw is
                                                ' therefore only reached when a branch copied an
                                                ' empty BANK_SWIFTCode into sOldIDENT_Sender.
                                                If eTransactionType = BabelFiles.TypeOfTransaction.TransactionType_Outgoing And Not EmptyString(sOldIDENT_Sender) Then
                                                    bUseAcctSrvrRef = True
                                                    sXMLAddressString = sOldIDENT_Sender
                                                ElseIf eTransactionType = BabelFiles.TypeOfTransaction.TransactionType_Outgoing And Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                                    bUseAcctSrvrRef = True
                                                    sXMLAddressString = oPayment.BANK_SWIFTCode
                                                ElseIf eTransactionType = BabelFiles.TypeOfTransaction.TransactionType_Outgoing Then
                                                    If Not EmptyString(sEndToEndId) Then
                                                        ' This text reaches the user inside the
                                                        ' PaymentException from the Catch below. The amount
                                                        ' is formatted with a space and a comma, and the
                                                        ' parsed cross-border text is added when there is
                                                        ' one.
                                                        Throw New System.Exception("##ERROR## SWIFT-koden på transaktionen saknas, belopp " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, " ", ",") & vbCrLf & "Kursinformation: " & sEndToEndId.Trim)
                                                    Else
                                                        Throw New System.Exception("##ERROR## SWIFT-koden på transaktionen saknas, belopp " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, " ", ","))
                                                    End If
                                                End If

                                                ' CdtrAgt is written only for outgoing entries and
                                                ' DbtrAgt only for incoming ones. Each TxDtls
                                                ' therefore names exactly one agent, unless the
                                                ' exception above ends the export first.
                                                If bUseAcctSrvrRef Then
                                                    oXmlWriter.WriteStartElement("CdtrAgt")
                                                    oXmlWriter.WriteStartElement("FinInstnId")

                                                    ' An identifier equal to BANK_SWIFTCode goes into
                                                    ' BICFI. Any other value is written as a clearing
                                                    ' member id under code SESBA, with
                                                    ' sOldI_EnterpriseNo as the name. A value from the
                                                    ' freetexts that happens to equal BANK_SWIFTCode
                                                    ' also ends up in BICFI.
                                                    If sXMLAddressString = oPayment.BANK_SWIFTCode Then
                                                        oXmlWriter.WriteStartElement("BICFI")
                                                        oXmlWriter.WriteString(oPayment.BANK_SWIFTCode)
                                                        oXmlWriter.WriteEndElement()
                                                    Else
                                                        oXmlWriter.WriteStartElement("ClrSysMmbId")
                                                        oXmlWriter.WriteStartElement("ClrSysId")
                                                        oXmlWriter.WriteStartElement("Cd")
                                                        oXmlWriter.WriteString("SESBA")
                                                        oXmlWriter.WriteEndElement()
                                                        oXmlWriter.WriteEndElement()
                                                        oXmlWriter.WriteStartElement("MmbId")
                                                        oXmlWriter.WriteString(sXMLAddressString)
                                                        oXmlWriter.WriteEndElement()
                                                        oXmlWriter.WriteEndElement()

                                                        ' The agent name is the text chosen with the code.
                                                        ' Cross-border branches leave it empty, but they
                                                        ' take the BICFI path whenever the identifier equals
                                                        ' BANK_SWIFTCode.
                                                        oXmlWriter.WriteStartElement("Nm")
                                                        oXmlWriter.WriteString(sOldI_EnterpriseNo)
                                                        oXmlWriter.WriteEndElement()
                                                    End If
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteEndElement()
                                                End If

                                                bUseDbtrAgt = False
                                                sXMLAddressString = ""

                                                ' This is the same two-step choice as for CdtrAgt,
                                                ' for incoming entries: the chosen identifier first,
                                                ' then BANK_SWIFTCode, then the exception.
                                                If eTransactionType = BabelFiles.TypeOfTransaction.TransactionType_Incoming And Not EmptyString(sOldIDENT_Sender) Then
                                                    bUseDbtrAgt = True
                                                    sXMLAddressString = sOldIDENT_Sender
                                                ElseIf eTransactionType = BabelFiles.TypeOfTransaction.TransactionType_Incoming And Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                                    bUseDbtrAgt = True
                                                    sXMLAddressString = oPayment.BANK_SWIFTCode
                                                ElseIf eTransactionType = BabelFiles.TypeOfTransaction.TransactionType_Incoming Then
                                                    If Not EmptyString(sEndToEndId) Then
                                                        Throw New System.Exception("##ERROR## SWIFT-koden på transaktionen saknas, belopp " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, " ", ",") & vbCrLf & "Kursinformation: " & sEndToEndId.Trim)
                                                    Else
                                                        Throw New System.Exception("##ERROR## SWIFT-koden på transaktionen saknas, belopp " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, " ", ","))
                                                    End If
                                                End If

                                                If bUseDbtrAgt Then
                                                    oXmlWriter.WriteStartElement("DbtrAgt")
                                                    oXmlWriter.WriteStartElement("FinInstnId")

                                                    ' Same rule as for CdtrAgt, with the same identifier
                                                    ' and name.
                                                    If sXMLAddressString = oPayment.BANK_SWIFTCode Then
                                                        oXmlWriter.WriteStartElement("BICFI")
                                                        oXmlWriter.WriteString(oPayment.BANK_SWIFTCode)
                                                        oXmlWriter.WriteEndElement()
                                                    Else
                                                        oXmlWriter.WriteStartElement("ClrSysMmbId")
                                                        oXmlWriter.WriteStartElement("ClrSysId")
                                                        oXmlWriter.WriteStartElement("Cd")
                                                        oXmlWriter.WriteString("SESBA")
                                                        oXmlWriter.WriteEndElement()
                                                        oXmlWriter.WriteEndElement()
                                                        oXmlWriter.WriteStartElement("MmbId")
                                                        oXmlWriter.WriteString(sXMLAddressString)
                                                        oXmlWriter.WriteEndElement()
                                                        oXmlWriter.WriteEndElement()

                                                        oXmlWriter.WriteStartElement("Nm")
                                                        oXmlWriter.WriteString(sOldI_EnterpriseNo)
                                                        oXmlWriter.WriteEndElement()
                                                    End If
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteEndElement()
                                                End If

                                                oXmlWriter.WriteEndElement() 'RltdAgts

                                                ' Remittance information
                                                bFirstRmtInf = True
                                                ' Structured remittance is written for KID or
                                                ' structured payments, and unstructured Ustrd from
                                                ' the invoice freetexts otherwise.
                                                If IsOutgoingKIDPayment(oPayment.PayCode) Or IsStructuredPayment(oPayment) Then
                                                    If bFirstRmtInf Then
                                                        oXmlWriter.WriteStartElement("RmtInf")
                                                        bFirstRmtInf = False
                                                    End If
                                                    oXmlWriter.WriteStartElement("Strd")
                                                    ' A Unique_Id is written as a creditor reference of
                                                    ' type SCOR, together with the remitted amount.
                                                    If Not EmptyString(oInvoice.Unique_Id) Then
                                                        oXmlWriter.WriteStartElement("RfrdDocAmt")
                                                        oXmlWriter.WriteStartElement("RmtdAmt")
                                                        oXmlWriter.WriteStartAttribute("Ccy")
                                                        oXmlWriter.WriteValue(sLastCurrency)
                                                        oXmlWriter.WriteEndAttribute()
                                                        ' RmtdAmt here is the invoice's MON_InvoiceAmount,
                                                        ' unsigned, so a negative invoice with a Unique_Id
                                                        ' shows no credit-note marker.
                                                        oXmlWriter.WriteString(ConvertFromAmountToString(System.Math.Abs(oInvoice.MON_InvoiceAmount), "", "."))
                                                        oXmlWriter.WriteEndElement()
                                                        oXmlWriter.WriteEndElement()
                                                        oXmlWriter.WriteStartElement("CdtrRefInf")
                                                        oXmlWriter.WriteStartElement("Tp")
                                                        oXmlWriter.WriteStartElement("CdOrPrtry")
                                                        oXmlWriter.WriteStartElement("Cd")
                                                        oXmlWriter.WriteString("SCOR")
                                                        oXmlWriter.WriteEndElement()
                                                        oXmlWriter.WriteEndElement()
                                                        oXmlWriter.WriteEndElement()
                                                        oXmlWriter.WriteStartElement("Ref")
                                                        oXmlWriter.WriteString(oInvoice.Unique_Id)
                                                        oXmlWriter.WriteEndElement()
                                                        oXmlWriter.WriteEndElement() 'CdtrRefInf
                                                    Else
                                                        sCRNM = ""
                                                        ' Use the invoice number, or else the customer number
                                                        If Not oInvoice.InvoiceNo Is Nothing Then
                                                            If oInvoice.InvoiceNo.Length > 0 Then
                                                                sCRNM = oInvoice.InvoiceNo.Trim
                                                            End If
                                                        End If
                                                        ' The customer number is used only when the invoice
                                                        ' number is Nothing or empty.
                                                        If sCRNM = "" Then
                                                            If Not oInvoice.CustomerNo Is Nothing Then
                                                                If oInvoice.CustomerNo.Length > 0 Then
                                                                    sCRNM = oInvoice.CustomerNo.Trim
                                                                End If
                                                            End If
                                                        End If
                                                        If Not EmptyString(sCRNM) Then
                                                            oXmlWriter.WriteStartElement("RfrdDocInf")
                                                            oXmlWriter.WriteStartElement("Tp")
                                                            oXmlWriter.WriteStartElement("CdOrPrtry")
                                                            oXmlWriter.WriteStartElement("Cd")
                                                            ' The small negative tolerance makes an amount of
                                                            ' zero, or a rounding residue just below it, count
                                                            ' as an invoice (CINV, RmtdAmt) rather than a credit
                                                            ' note (CREN, CdtNoteAmt).
                                                            If oInvoice.MON_InvoiceAmount > -0.000001 Then
                                                                oXmlWriter.WriteString("CINV")
                                                            Else
                                                                oXmlWriter.WriteString("CREN")
                                                            End If
                                                            oXmlWriter.WriteEndElement()
                                                            oXmlWriter.WriteEndElement()
                                                            oXmlWriter.WriteEndElement()
                                                            oXmlWriter.WriteStartElement("Nb")
                                                            oXmlWriter.WriteString(sCRNM)
                                                            oXmlWriter.WriteEndElement()
                                                            oXmlWriter.WriteEndElement() 'RfrdDocInf
                                                        End If
                                                        oXmlWriter.WriteStartElement("RfrdDocAmt")
                                                        ' The same tolerance picks RmtdAmt or CdtNoteAmt, so
                                                        ' the amount tag always agrees with the CINV or CREN
                                                        ' code above. Example: -0.0000005 counts as an
                                                        ' invoice, -1 as a credit note.
                                                        If oInvoice.MON_InvoiceAmount > -0.000001 Then
                                                            oXmlWriter.WriteStartElement("RmtdAmt")
                                                        Else
                                                            oXmlWriter.WriteStartElement("CdtNoteAmt")
                                                        End If
                                                        oXmlWriter.WriteStartAttribute("Ccy")
                                                        oXmlWriter.WriteValue(sLastCurrency)
                                                        oXmlWriter.WriteEndAttribute()
                                                        oXmlWriter.WriteString(ConvertFromAmountToString(System.Math.Abs(oInvoice.MON_InvoiceAmount), "", "."))
                                                        oXmlWriter.WriteEndElement()
                                                        oXmlWriter.WriteEndElement() 'RfrdDocAmt
                                                    End If
                                                    oXmlWriter.WriteEndElement() 'Strd
                                                Else
                                                    bFirstRmtInf = True
                                                    ' RmtInf is opened at the first non-empty freetext
                                                    ' only. An invoice whose freetexts are all blank
                                                    ' gets no RmtInf at all.
                                                    For Each oFreetext In oInvoice.Freetexts
                                                        If bFirstRmtInf Then
                                                            If Not EmptyString(oFreetext.Text) Then
                                                                oXmlWriter.WriteStartElement("RmtInf")
                                                                bFirstRmtInf = False
                                                            End If
                                                        End If
                                                        If Not EmptyString(oFreetext.Text) Then
                                                            oXmlWriter.WriteStartElement("Ustrd")
                                                            ' Each non-empty freetext becomes its own Ustrd
                                                            ' after trimming and character cleaning; no length
                                                            ' cut is applied.
                                                            oXmlWriter.WriteString(ValidateISO20022Characters(oFreetext.Text.Trim, ""))
                                                            oXmlWriter.WriteEndElement()
                                                        End If
                                                    Next
                                                End If
                                                ' RmtInf is closed only when one of the two branches
                                                ' opened it. bFirstRmtInf must stay True whenever no
                                                ' RmtInf was written.
                                                If Not bFirstRmtInf Then oXmlWriter.WriteEndElement() 'RmtInf

                                                oXmlWriter.WriteEndElement() 'TxDtls
                                            Next 'Invoices

                                            ' Exported is set on the payment once all its invoices
                                            ' are written. The selection tests skip exported
                                            ' payments, so neither later rounds nor later calls
                                            ' write it again.
                                            oPayment.Exported = True

                                        End If

                                    Next 'oPayment

                                    ' SpecialMark is cleared after each round so the next
                                    ' MarkIdenticalPayments call starts from unmarked payments.
                                    oGroupPayments.RemoveSpecialMark()
                                    ' When the grouping reports every payment as exported, the
                                    ' remaining rounds are skipped.
                                    If oGroupPayments.AllPaymentsMarkedAsExported Then
                                        Exit For
                                    End If

                                Next iLineCounter
                            End If
                        Next 'oBatch
                    End If
                Next 'BabelFile

                ' After the last BabelFile the writer still holds the last Stmt, plus its last
                ' Ntry and NtryDtls when one was opened. These closes leave nothing open on the
                ' writer before Close.
                If bWriteOccured Then
                    If bNtryOpen Then
                        oXmlWriter.WriteEndElement()
                        oXmlWriter.WriteEndElement()
                    End If
                    oXmlWriter.WriteEndElement()
                End If
                ' The writer came from a navigator on oXMLStatement, so everything it wrote
                ' belongs inside BkToCstmrStmt. The streamed nodes are part of oXMLDoc once the
                ' writer is closed. Every SelectNodes pass below depends on that and must stay
                ' after this call.
                oXmlWriter.Close()
            End Using

            ' If nothing was written, the document keeps an empty BkToCstmrStmt without namespace,
            ' and both DOM passes are skipped.
            If bWriteOccured Then
                sNamespace = "urn:iso:std:iso:20022:tech:xsd:camt.053.001.02"
                sXsiNamespace = "http://www.w3.org/2001/XMLSchema-instance"

                ' The xmlns attribute is only added after all elements were created without a
                ' namespace. That is why the unprefixed XPath below, such as
                ' /Document/BkToCstmrStmt/Stmt/Ntry, still matches. The namespace appears in the
                ' serialized text on disk. A document handed back through XMLDocReturn still holds
                ' elements with an empty NamespaceURI, and callers querying it must not use a
                ' namespace manager for this URI.
                oXMLRoot.SetAttribute("xmlns", sNamespace)
                oXMLRoot.SetAttribute("xmlns:xsi", sXsiNamespace)
            End If

            ' Only the element references are cleared. oXMLDoc keeps the tree, and the passes
            ' below find their nodes again through XPath.
            oXMLElement = Nothing
            oXMLParent = Nothing
            oXMLElement2 = Nothing
            oXMLStatement = Nothing
            oXMLRoot = Nothing
            xmlDec = Nothing
            oXMLNodes = Nothing

            If bWriteOccured Then
                'Insert Amt into each Ntry element, in front of CdtDbtInd
                oXMLNodelist = oXMLDoc.SelectNodes("/Document/BkToCstmrStmt/Stmt/Ntry")
                ' Each Ntry takes its Amt from its own TxDtls only. iLineCounter is reused here as
                ' a plain index.
                For iLineCounter = 0 To oXMLNodelist.Count - 1

                    nCount = 0
                    nTotalAmount = 0
                    sXMLAddressString = ""
                    ' Only TxAmt amounts inside TxDtls are gathered here; InstdAmt and the
                    ' Ntry-level AmtDtls are not on this path.
                    oXMLNodelist2 = oXMLNodelist.Item(CInt(iLineCounter)).SelectNodes("NtryDtls/TxDtls/AmtDtls/TxAmt/Amt")
                    If oXMLNodelist2.Count < 1 Then
                        ' Use TxAmt after Ntry element
                        oXMLElement = oXMLNodelist.Item(CInt(iLineCounter)).SelectSingleNode("AmtDtls/TxAmt/Amt")
                        ' Val reads the text with a dot as the decimal mark whatever the current
                        ' culture is. The factor 100 brings the value back to hundredths, the
                        ' scale the MON_ amounts have when they reach ConvertFromAmountToString.
                        ' Example: "123.45" becomes 12345. This fallback serves entries whose
                        ' AmtDtls sits directly under Ntry (PayType "I"), because their TxDtls
                        ' carry no AmtDtls. An entry with neither element leaves oXMLElement as
                        ' Nothing here.
                        nTotalAmount = Val(oXMLElement.InnerText) * 100
                        ' In this fallback the entry currency comes from the Ccy attribute of the
                        ' Ntry-level TxAmt.
                        sXMLAddressString = oXMLElement.Attributes.GetNamedItem("Ccy").Value
                    Else
                        For iInnerCounter = 0 To oXMLNodelist2.Count - 1
                            ' The entry amount is the sum of the TxAmt amounts of all TxDtls below
                            ' the entry, so an entry with several invoices shows their total.
                            ' Example: "100.00" and "23.45" add up to 12345 in hundredths. Ccy is
                            ' taken from the first TxAmt only, and the currencies of later ones
                            ' are not compared.
                            nTotalAmount = nTotalAmount + Val(oXMLNodelist2.Item(CInt(iInnerCounter)).InnerText) * 100
                            If nCount = 0 Then
                                sXMLAddressString = oXMLNodelist2.Item(CInt(iInnerCounter)).Attributes.GetNamedItem("Ccy").Value
                            End If
                            nCount = nCount + 1
                        Next iInnerCounter
                    End If
                    ' CdtDbtInd was written first in every Ntry, which makes it the reference node
                    ' for the insert.
                    oXMLParent = oXMLNodelist.Item(CInt(iLineCounter)).SelectSingleNode("CdtDbtInd")

                    oXMLElement2 = oXMLDoc.CreateElement("Amt")
                    ' Ccy is left off when no amount element carried one.
                    If Not EmptyString(sXMLAddressString) Then
                        oXMLAttribute = oXMLDoc.CreateAttribute("Ccy")
                        oXMLAttribute.Value = sXMLAddressString
                        oXMLElement2.SetAttributeNode(oXMLAttribute)
                    End If
                    ' nTotalAmount is in hundredths here, so the conversion gives back the dotted
                    ' form; for example, 12345 becomes 123.45.
                    oXMLElement2.InnerText = ConvertFromAmountToString(nTotalAmount, "", ".")
                    ' Amt is put in front of CdtDbtInd because each Ntry was streamed without it.
                    ' Its value is only known once every TxDtls of the entry exists. After this
                    ' insert each Ntry starts with Amt and then CdtDbtInd. Appending Amt at the
                    ' end instead would place it after NtryDtls, and the element order of the
                    ' entry would change.
                    oXMLNodelist.Item(CInt(iLineCounter)).InsertBefore(oXMLElement2, oXMLParent)
                Next iLineCounter

                ' Totals for each statement
                oXMLNodelist = oXMLDoc.SelectNodes("/Document/BkToCstmrStmt/Stmt/TxsSummry")
                For iLineCounter = 0 To oXMLNodelist.Count - 1

                    iTotalSum = 0
                    iNoTotal = 0
                    iDebitSum = 0
                    iNoDebit = 0
                    iCreditSum = 0
                    iNoCredit = 0
                    sXMLAddressString = ""
                    ' The totals are per statement. ParentNode of TxsSummry is its Stmt, so only
                    ' that statement's Ntry elements are summed. This pass needs the Amt that the
                    ' pass above inserted into every Ntry. Running it first would find no Amt, and
                    ' InnerText on Nothing would throw.
                    oXMLNodelist2 = oXMLNodelist.Item(CInt(iLineCounter)).ParentNode.SelectNodes("Ntry")

                    For iInnerCounter = 0 To oXMLNodelist2.Count - 1
                        ' By now every Ntry has both children: CdtDbtInd from streaming and Amt
                        ' from the first pass.
                        oXMLElement = oXMLNodelist2.Item(CInt(iInnerCounter)).SelectSingleNode("CdtDbtInd")
                        oXMLAmount = oXMLNodelist2.Item(CInt(iInnerCounter)).SelectSingleNode("Amt")
                        ' The indicator comes from the sign of MON_InvoiceAmount, while the Amt
                        ' beside it was summed from the TxAmt values. The totals therefore take
                        ' their sign from the indicator and their size from the Amt.
                        If oXMLElement.InnerText = "DBIT" Then
                            ' Removing the dot turns the Amt text, written with two decimals, into
                            ' hundredths before CDbl. The current culture's decimal separator
                            ' therefore plays no part. Example: "123.45" gives 12345. NbOfNtries
                            ' counts every entry, including those with an amount of zero.
                            iTotalSum = iTotalSum - CDbl(oXMLAmount.InnerText.Replace(".", ""))
                            iNoTotal = iNoTotal + 1
                            iDebitSum = iDebitSum - CDbl(oXMLAmount.InnerText.Replace(".", ""))
                            iNoDebit = iNoDebit + 1
                        Else
                            ' Any indicator other than "DBIT" is counted on the credit side, and
                            ' Option Compare Text makes the comparison case-insensitive.
                            iTotalSum = iTotalSum + CDbl(oXMLAmount.InnerText.Replace(".", ""))
                            iNoTotal = iNoTotal + 1
                            iCreditSum = iCreditSum - CDbl(oXMLAmount.InnerText.Replace(".", ""))
                            iNoCredit = iNoCredit + 1
                        End If
                    Next iInnerCounter

                    oXMLParent = oXMLNodelist.Item(CInt(iLineCounter))
                    ' TtlNtries, TtlCdtNtries and TtlDbtNtries are appended to the empty TxsSummry
                    ' in this fixed order. Reordering these blocks changes the element order the
                    ' schema check sees. SelectSingleNode then finds the element just appended,
                    ' because TxsSummry holds nothing else.
                    oXMLElement2 = oXMLDoc.CreateElement("TtlNtries")
                    oXMLParent.AppendChild(oXMLElement2)
                    oXMLElement = oXMLParent.SelectSingleNode("TtlNtries")

                    oXMLElement2 = oXMLDoc.CreateElement("NbOfNtries")
                    ' NbOfNtries comes from a Double through ToString, which for whole counts
                    ' gives plain digits such as 3.
                    oXMLElement2.InnerText = iNoTotal.ToString
                    oXMLElement.AppendChild(oXMLElement2)
                    oXMLElement2 = oXMLDoc.CreateElement("Sum")
                    ' Both sums are negative, so the absolute value of their sum is the gross of
                    ' all entries. In the example, Abs(-3000 + -15000) gives 18000, written
                    ' 180.00.
                    oXMLElement2.InnerText = ConvertFromAmountToString(System.Math.Abs(iDebitSum + iCreditSum), "", ".")
                    oXMLElement.AppendChild(oXMLElement2)
                    oXMLElement2 = oXMLDoc.CreateElement("TtlNetNtry")
                    oXMLElement.AppendChild(oXMLElement2)
                    oXMLElement = oXMLDoc.CreateElement("Amt")
                    ' With both sums negative, iDebitSum - iCreditSum equals credits minus debits.
                    ' In the example, -3000 - (-15000) = 12000, written 120.00 with CRDT. A net of
                    ' exactly zero is also CRDT.
                    oXMLElement.InnerText = ConvertFromAmountToString(System.Math.Abs(iDebitSum - iCreditSum), "", ".")
                    oXMLElement2.AppendChild(oXMLElement)
                    oXMLElement = oXMLDoc.CreateElement("CdtDbtInd")

                    If iDebitSum - iCreditSum >= 0 Then
                        oXMLElement.InnerText = "CRDT"
                    Else
                        oXMLElement.InnerText = "DBIT"
                    End If

                    oXMLElement2.AppendChild(oXMLElement)

                    oXMLParent = oXMLNodelist.Item(CInt(iLineCounter))
                    oXMLElement2 = oXMLDoc.CreateElement("TtlCdtNtries")
                    oXMLParent.AppendChild(oXMLElement2)
                    oXMLElement = oXMLParent.SelectSingleNode("TtlCdtNtries")

                    oXMLElement2 = oXMLDoc.CreateElement("NbOfNtries")
                    oXMLElement2.InnerText = iNoCredit.ToString
                    oXMLElement.AppendChild(oXMLElement2)
                    oXMLElement2 = oXMLDoc.CreateElement("Sum")
                    ' In the example, TtlCdtNtries gets 2 entries and Sum 150.00.
                    oXMLElement2.InnerText = ConvertFromAmountToString(System.Math.Abs(iCreditSum), "", ".")
                    oXMLElement.AppendChild(oXMLElement2)

                    oXMLParent = oXMLNodelist.Item(CInt(iLineCounter))
                    oXMLElement2 = oXMLDoc.CreateElement("TtlDbtNtries")
                    oXMLParent.AppendChild(oXMLElement2)
                    oXMLElement = oXMLParent.SelectSingleNode("TtlDbtNtries")

                    oXMLElement2 = oXMLDoc.CreateElement("NbOfNtries")
                    oXMLElement2.InnerText = iNoDebit.ToString
                    oXMLElement.AppendChild(oXMLElement2)
                    oXMLElement2 = oXMLDoc.CreateElement("Sum")
                    ' In the example, TtlDbtNtries gets 1 entry and Sum 30.00.
                    oXMLElement2.InnerText = ConvertFromAmountToString(System.Math.Abs(iDebitSum), "", ".")
                    oXMLElement.AppendChild(oXMLElement2)

                Next iLineCounter

            End If

            ' With bJustReturnXMLDoc the document goes back through XMLDocReturn and is neither
            ' written nor validated, even when empty.
            If bJustReturnXMLDoc Then
                ' The caller receives the document with namespace attributes, entry amounts and
                ' totals in place, but not validated. The payments written are already marked
                ' Exported.
                XMLDocReturn = oXMLDoc
            Else

                ' StreamWriter with a path overwrites an existing file and writes UTF-8 without a
                ' byte order mark, which matches the declaration. The file is already on disk
                ' before validation, so it remains when validation throws.
                Using sw As New StreamWriter(sFILE_Name)
                    ' OuterXml includes the declaration and the namespace attributes and adds no
                    ' indentation, so the markup has no line breaks of its own.
                    sw.Write(oXMLDoc.OuterXml)
                    sw.Close()
                End Using

                ' The document is released here. The validation below reads the file on disk, not
                ' the document in memory.
                oXMLDoc = Nothing

                ' A run that selected no payment still wrote the file, so it is deleted here.
                If Not bWriteOccured Then
                    oFs3 = New Scripting.FileSystemObject
                    ' The True argument makes DeleteFile remove the file even when it is
                    ' read-only.
                    oFs3.DeleteFile(sFILE_Name, True)
                Else
                    oFs3 = New Scripting.FileSystemObject

                    ' Schema validation only runs when RunTime() is true and the xsd file lies in
                    ' the application folder. Otherwise no check is made.
                    If RunTime() Then
                        If oFs3.FileExists(My.Application.Info.DirectoryPath & "\camt.053.001.02.xsd") Then
                            ' The findings are read afterwards from bValidationErrorExists,
                            ' bValidationWarningExists and aValidationError.
                            XMLValidate(My.Application.Info.DirectoryPath & "\camt.053.001.02.xsd", "urn:iso:std:iso:20022:tech:xsd:camt.053.001.02", sFILE_Name, False, Nothing)
                        End If
                    End If

                    ' Errors and warnings stop the export the same way, and only at a validation
                    ' level above NoControl or outside RunTime(). The exception carries every
                    ' collected message and the file name.
                    If bValidationErrorExists Then
                        ' eValidationLevel is the level of the last account looked up, so that one
                        ' client's setting decides for the whole file.
                        If eValidationLevel > 0 Or Not RunTime() Then
                            For Each sXMLAddressString In aValidationError
                                sValidationErrors = sValidationErrors & sXMLAddressString & vbCrLf
                            Next
                            Throw New System.Exception(LRS(35074, sValidationErrors, sFILE_Name, Nothing))
                        End If
                    ElseIf bValidationWarningExists Then
                        If eValidationLevel > 0 Or Not RunTime() Then
                            For Each sXMLAddressString In aValidationError
                                sValidationErrors = sValidationErrors & sXMLAddressString & vbCrLf
                            Next
                            Throw New System.Exception(LRS(35074, sValidationErrors, sFILE_Name, Nothing))
                        End If
                    End If

                End If

            End If 'Return XML or write to disk (JustReturnXMLDoc)

        Catch ex As System.Exception
            ' Every failure, including the SWIFT and validation exceptions above, is rethrown as a
            ' PaymentException naming this function and carrying the payment last assigned to
            ' oPayment.
            Throw New Payment.PaymentException("Function: WriteISO_Camt_053_001_02_MELVARIO" & vbCrLf & ex.Message, ex, oPayment, "", sFILE_Name)

        Finally
            ' Finally only drops references, on both paths. It neither closes nor deletes a file
            ' already written.
            If Not oFs3 Is Nothing Then oFs3 = Nothing
            If Not oXMLElement Is Nothing Then oXMLElement = Nothing
            If Not oXMLParent Is Nothing Then oXMLParent = Nothing
            If Not oXMLElement2 Is Nothing Then oXMLElement2 = Nothing
            If Not oXMLRoot Is Nothing Then oXMLRoot = Nothing
            If Not oXMLStatement Is Nothing Then oXMLStatement = Nothing
            If Not xmlDec Is Nothing Then xmlDec = Nothing
            If Not oXMLDoc Is Nothing Then oXMLDoc = Nothing
            If Not oFs3 Is Nothing Then oFs3 = Nothing
        End Try

        Return True

    End Function

End Module
