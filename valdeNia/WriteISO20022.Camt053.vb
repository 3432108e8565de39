' Builds an ISO 20022 camt.053.001.02 bank-to-customer statement from the payments held in a
' BabelFiles collection, and either saves it to a file or hands the XmlDocument back to the
' caller. A single XmlWriter streams the output: one GrpHdr, a Stmt each time the account changes
' or 9999 transactions pass, one Ntry per exported payment and one TxDtls per invoice. Flags such
' as bGrpHdrWritten, bFirstRunInFile and bFirstPaymentInStatement record which elements are still
' open. After the writer closes, a DOM pass inserts each Ntry's summed Amt, and then namespaces,
' saving and schema validation follow. Option Compare Text makes every string = and <> here
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.IO

' ISO formats

Partial Module WriteISO20022
#Region "Camt"

    ''' <summary>
    ''' Payments qualify by iVB_Format_ID and by not being Exported. When bVB_MultiFiles is True
    ''' they must also match sVB_ClientNo and, if it is given, sVB_I_Account. sSpecial only changes
    ''' the statement account id, and eBank only changes how customer numbers and names are chosen.
    ''' With bJustReturnXMLDoc the document goes back through XMLDocReturn instead of being written
    ''' to sFILE_Name. The result is True whenever no exception escapes; every failure leaves as a
    ''' Payment.PaymentException.
    ''' </summary>
    Public Function WriteISO_CAMT_053_001_02(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef sFILE_Name As String, ByRef iVB_Format_ID As Integer, ByRef sVB_I_Account As String, ByRef sVB_AdditionalID As String, ByRef sVB_CompanyNo As String, ByRef sVB_Branch As String, ByRef sVB_ClientNo As String, ByRef sSpecial As String, ByRef eBank As BabelFiles.Bank, Optional ByRef bJustReturnXMLDoc As Boolean = False, Optional ByRef XMLDocReturn As XmlDocument = Nothing) As Boolean
        ' Write ISO camt.053.001.02
        ' ----------------------------------

        Dim oXMLDocument As XmlDocument
        Dim oXMLDeclaration As XmlDeclaration
        Dim oMainNode As XmlElement
        Dim oBkToCstmrStmtNode As XmlElement
        Dim oAmountNode As XmlElement
        ' Created only at the end, either to delete an output file that received no payments or to
        ' check that the schema file exists.
        Dim oFs As Scripting.FileSystemObject
        Dim oClientNodes, oMovementNode, oAmountNodes As XmlNodeList
        Dim oAttribute As XmlAttribute
        Dim oCdDtIndNode As XmlElement
        Dim oStatement As XmlElement
        Dim sSchemaCamt053 As String
        Dim sInstanceCamt053 As String
        Dim sErrString As String = ""
        Dim sErrorString As String
        Dim bFileHasPayments As Boolean
        Dim bBatchHasPayments As Boolean
        Dim bClientHasPayments As Boolean
        Dim bFound As Boolean = False
        Dim lCounter As Long = 0
        Dim lBatchCounter As Long = 0
        Dim lPaymentCounter As Long = 0
        Dim lStatementCounter As Long = 0
        Dim bAccountFound As Boolean = False
        ' Account of the statement now open. It starts empty, so the first exported payment always
        ' triggers the setup lookup and a new Stmt.
        Dim sStmtInf_I_Account As String = ""
        Dim sStmtInf_Ccy As String = ""
        Dim sStmtInf_I_CompNo As String = ""
        Dim sStmtInf_I_Division As String = ""
        Dim sSWIFT As String = ""
        Dim sCountry As String
        Dim eCountryName As BabelFiles.CountryName
        ' Amount added to the numeric part of the message id. It comes from the matched client's
        ' MsgID_Variable and is 0 when that is empty.
        Dim dMsgIDAddition As Double
        Dim sMessageID As String
        Dim dNumericPartOfMessageReference As Double
        Dim sNONNumericPartOfMessageReference As String
        ' Set after the first GrpHdr, so a call writes at most one GrpHdr however many BabelFiles,
        ' batches or accounts follow.
        Dim bGrpHdrWritten As Boolean
        Dim bFromCREMUL As Boolean
        ' True when the next exported payment must open a new Stmt. It is set on an account change
        ' and when the transaction cap is passed, and cleared once the Stmt header and balances
        ' are written.
        Dim bFirstRound As Boolean = True
        ' True once a Stmt has been opened in this call, so that a later new Stmt first closes the
        ' open NtryDtls, Ntry and Stmt.
        Dim bFirstRunInFile As Boolean
        Dim bFirstRunInStatement As Boolean = True
        ' True while an Ntry and its NtryDtls are open in the current Stmt. Whichever step opens
        ' the next Ntry or Stmt closes them first, as does the final close after the loops.
        Dim bFirstPaymentInStatement As Boolean = False
        ' Cap of transactions per Stmt. The 10000th exported payment since the last rollover
        ' starts a new Stmt for the same account, and the counter goes back to 1.
        Dim iMaxNumberTransactions As Integer
        Dim iTransactionCounter As Integer
        Dim dTotalAmount As Double
        Dim dAmount As Double
        ' Starts at NormalControl but is set to NoControl as soon as the Try begins. Only a
        ' matched client account's ValidationLevel changes it. It is compared with zero to decide
        ' whether doubtful IBANs are logged and whether schema findings are thrown.
        Dim eErrorLevel As BabelFiles.ControlLevel = BabelFiles.ControlLevel.NormalControl

        ' Customer number, name and entity name carry over from one account change to the next;
        ' each lookup only overwrites them on the paths that assign them.
        Dim sCustomerName As String = ""
        Dim sCustomerNo As String = ""
        Dim sUnstructuredEntityName As String = ""
        Dim sCustomerAccountCurrency As String

        Dim sIdentifier As String
        Dim bTreatAsNorwegian As Boolean
        Dim bDoAdjustForSchemaValidation As Boolean
        Dim bRemoveBICInSEPA As Boolean
        Dim bFreetext2Conc As Boolean
        Dim sInvoiceNumber As String
        Dim sMsgCompanyNo As String = ""
        Dim sMsgDivision As String = ""
        Dim sMsgCompanyName As String = ""
        Dim bPmtInf As Boolean

        Dim sTmp As String
        Dim bCompanyGroup As Boolean
        Dim oGroupPayments As GroupPayments = Nothing
        Dim eTypeOfTransaction As BabelFiles.TypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Unknown
        Dim lTransactionCounter As Long = 0
        ' Result of the IBAN test on the statement account: -1 selects IBAN, -2 selects IBAN with
        ' a logged warning, and any other value selects BBAN.
        Dim iPaymentMode As Integer
        Dim sVersion As String

        ' Everything raised inside ends in the Catch and is rethrown as a PaymentException. This
        ' includes Err.Raise calls for missing setup and the exceptions built from validation
        ' messages.
        Try
            ' Error types
            eErrorLevel = BabelFiles.ControlLevel.NoControl

            iMaxNumberTransactions = 9999
            ' iTransactionCounter is not reset per account, batch or BabelFile, only when it
            ' passes the cap.
            iTransactionCounter = 0

            ' grouping of payments
            oGroupPayments = New GroupPayments
            ' The same grouping object serves every batch. Each statement pass points it at a
            ' batch, lets MarkIdenticalPayments set SpecialMark on the payments for that pass, and
            ' removes the marks afterwards.
            oGroupPayments.GroupCrossBorderPayments = True

            oGroupPayments.SetGroupingParameters(True, True, True, True, True, True, True, False, False)

            ' create document
            oXMLDocument = New XmlDocument
            oXMLDocument.PreserveWhitespace = True
            ' Declares UTF-8 with standalone yes. The StreamWriter used to save writes UTF-8 by
            ' default, so the declaration matches the bytes on disk.
            oXMLDeclaration = oXMLDocument.CreateXmlDeclaration("1.0", "UTF-8", "yes")

            ' Check versioning ----------------
            ' Get current DLL version
            sVersion = Replace(System.Diagnostics.FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\valdeNia.dll").ProductVersion, ".0.", ".")

            ' ---------------------------------


            ' topNode
            oMainNode = oXMLDocument.CreateElement("Document")
            ' DocumentElement is still Nothing here, and InsertBefore with a Nothing reference
            ' node appends. So the declaration becomes the first child and the Document root
            ' follows it.
            oXMLDocument.InsertBefore(oXMLDeclaration, oXMLDocument.DocumentElement)
            oXMLDocument.AppendChild(oMainNode)

            ' BkToCstmrStmt is the only element below Document built through the DOM API. All
            ' statement content under it comes from the XmlWriter opened on its navigator, which
            ' appends children to this node.
            oBkToCstmrStmtNode = oXMLDocument.CreateElement("BkToCstmrStmt")
            oMainNode.AppendChild(oBkToCstmrStmtNode)

            ' create a XMLwriter
            Using xmlW As System.Xml.XmlWriter = oBkToCstmrStmtNode.CreateNavigator.AppendChild()

                ' Each BabelFile first gets a quick scan for at least one qualifying payment, so
                ' files with none are skipped entirely.
                For Each oBabel In oBabelFiles
                    'Check if there are payments for the current company in the current BabelFile
                    ' -------------------------------------------------------------------------
                    bBatchHasPayments = False
                    For Each oBatch In oBabel.Batches
                        For Each oPayment In oBatch.Payments
                            ' The payment must have the right output format id and not yet be
                            ' exported. In single-file mode that is enough. In multi-file mode the
                            ' client number must equal sVB_ClientNo, and when sVB_I_Account is set
                            ' the account then decides. Example: client numbers match,
                            ' sVB_I_Account is "100" and I_Account is "200", so the payment does
                            ' not count.
                            If oPayment.VB_FilenameOut_ID = iVB_Format_ID And oPayment.Exported = False Then
                                If bVB_MultiFiles = False Then
                                    bBatchHasPayments = True
                                Else
                                    If oPayment.VB_ClientNo = sVB_ClientNo Then
                                        ' Once the client numbers are equal both branches set the
                                        ' flag, so a matching client number counts whether or not
                                        ' it is empty.
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                bBatchHasPayments = True
                                            End If
                                        Else
                                            bBatchHasPayments = True
                                        End If

                                        If sVB_I_Account <> "" Then
                                            If oPayment.I_Account = sVB_I_Account Then
                                                '20.5.2019
                                                bBatchHasPayments = True
                                            Else
                                                bBatchHasPayments = False
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            ' One qualifying payment is enough to process the BabelFile, so the
                            ' scan stops at the first hit.
                            If bBatchHasPayments Then
                                Exit For
                            End If
                        Next
                        If bBatchHasPayments Then
                            Exit For
                        End If
                    Next
                    ' -------------------------------------------------------------------------

                    If bBatchHasPayments Then

                        ' Counts the batches with qualifying payments inside this BabelFile. The
                        ' count becomes the last five digits of each Stmt Id.
                        lBatchCounter = 0

                        If oBabel.ImportFormat = BabelFiles.FileType.CREMUL Or oBabel.ImportFormat = BabelFiles.FileType.Camt054 Then
                            bFromCREMUL = True
                        End If

                        For Each oBatch In oBabel.Batches
                            ' This second scan, run per batch, decides whether the batch goes
                            ' through the statement passes below.
                            bClientHasPayments = False
                            For Each oPayment In oBatch.Payments
                                If oPayment.VB_FilenameOut_ID = iVB_Format_ID And oPayment.Exported = False Then
                                    If bVB_MultiFiles = False Then
                                        bClientHasPayments = True
                                    Else
                                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                    bClientHasPayments = True
                                                End If
                                            Else
                                                bClientHasPayments = True
                                            End If
                                        End If

                                        ' Here the account test sits outside the client-number
                                        ' test. So with sVB_I_Account set, a payment on that
                                        ' account qualifies the batch whatever its client number.
                                        ' The per-payment filter further down still demands both.
                                        If sVB_I_Account <> "" Then
                                            If oPayment.I_Account = sVB_I_Account Then
                                                bClientHasPayments = True
                                            Else
                                                bClientHasPayments = False
                                            End If
                                        End If
                                    End If
                                End If
                                If bClientHasPayments Then
                                    Exit For
                                End If
                            Next
                            If bClientHasPayments Then
                                lBatchCounter = lBatchCounter + 1
                                lPaymentCounter = 0
                                sErrString = ""

                                ' Runs up to one pass per payment in the batch. Each pass marks a
                                ' group, writes the marked payments and clears the marks. The loop
                                ' ends early once AllPaymentsMarkedAsExported reports that the
                                ' batch is done.
                                For lStatementCounter = 1 To oBatch.Payments.Count()
                                    ' These are reset for each pass. The open Stmt itself carries
                                    ' over between passes, unless the account changes or the cap
                                    ' is reached.
                                    bFirstRunInStatement = True
                                    lPaymentCounter = 0
                                    sErrString = ""

                                    oGroupPayments.Batch = oBatch
                                    ' MarkIdenticalPayments sets SpecialMark on the payments that
                                    ' belong together. Only those are written in this pass; the
                                    ' rest wait for a later one.
                                    oGroupPayments.MarkIdenticalPayments(False)

                                    For Each oPayment In oBatch.Payments

                                        bPmtInf = False
                                        ' Per-payment filter with the same format, export and
                                        ' multi-file rules. Here the account test only narrows a
                                        ' payment that already matched on client number.
                                        If oPayment.VB_FilenameOut_ID = iVB_Format_ID And oPayment.Exported = False Then
                                            If bVB_MultiFiles = False Then
                                                bPmtInf = True
                                            Else
                                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                            bPmtInf = True
                                                        End If
                                                    Else
                                                        bPmtInf = True
                                                    End If
                                                End If

                                                If bPmtInf And sVB_I_Account <> "" Then
                                                    If oPayment.I_Account = sVB_I_Account Then
                                                        '20.5.2019
                                                        bPmtInf = True
                                                    Else
                                                        bPmtInf = False
                                                    End If
                                                End If
                                            End If
                                        End If
                                        If bPmtInf Then
                                            ' SpecialMark is the last gate: a payment that
                                            ' qualifies but lacks the mark is left for another
                                            ' pass.
                                            If oPayment.SpecialMark Then
                                                ' To be exported
                                            Else
                                                bPmtInf = False
                                            End If
                                        End If

                                        If bPmtInf Then
                                            ' Text describing the current payment, appended to
                                            ' every error message raised while it is processed.
                                            sErrString = CreateStandardErrorText(oPayment, Nothing)
                                            lPaymentCounter = lPaymentCounter + 1
                                            ' Cleared for each payment and refilled only by a
                                            ' successful account lookup. So the customer number
                                            ' and name fallbacks below see them empty unless the
                                            ' account was found.
                                            sStmtInf_I_CompNo = ""
                                            sStmtInf_I_Division = ""

                                            ' A statement can only have one account, so
                                            ' find the setup for the account when it changes
                                            ' ------------------------
                                            If oPayment.I_Account <> sStmtInf_I_Account Then
                                                bAccountFound = False
                                                sCountry = ""

                                                ' Only profile-based setups are searched. Without a
                                                ' profile, currency, BIC, country and customer data
                                                ' are not refreshed here, and the checks that follow
                                                ' use whatever values they already hold.
                                                If oPayment.VB_ProfileInUse Then
                                                    ' Walks every file setup, client and account of the
                                                    ' batch's profile. The first account whose Account,
                                                    ' or trimmed non-empty ConvertedAccount, equals the
                                                    ' payment's I_Account supplies the currency, BIC,
                                                    ' country, message id addition and validation level.
                                                    ' It also fixes the owning client used below.
                                                    For Each oFilesetup In oBatch.VB_Profile.FileSetups
                                                        For Each oClient In oFilesetup.Clients
                                                            ' Records that the profile has at least one client.
                                                            ' This later separates the case where clients exist
                                                            ' but none owns the account from the case with no
                                                            ' clients at all.
                                                            bFound = True
                                                            ' Cleared for each client searched. So when clients
                                                            ' exist but no account matches, the currency ends
                                                            ' empty and the three-character currency check below
                                                            ' raises an error.
                                                            sStmtInf_Ccy = ""

                                                            For Each oAccount In oClient.Accounts
                                                                ' Assigned for every account visited, matched or
                                                                ' not. So the payment's account is remembered as the
                                                                ' current one even when no setup was found.
                                                                sStmtInf_I_Account = oPayment.I_Account
                                                                If oAccount.Account = oPayment.I_Account Then
                                                                    bAccountFound = True
                                                                Else
                                                                    If Not EmptyString(oAccount.ConvertedAccount) And Trim(oAccount.ConvertedAccount) = oPayment.I_Account Then
                                                                        bAccountFound = True
                                                                    End If
                                                                End If
                                                                If bAccountFound Then
                                                                    sStmtInf_Ccy = oAccount.CurrencyCode
                                                                    sCountry = oAccount.DebitAccountCountryCode
                                                                    sSWIFT = Trim$(oAccount.SWIFTAddress)
                                                                    ' A BIC holds the country code in characters 5 and
                                                                    ' 6, so an account without its own country falls
                                                                    ' back to that. For example, "ABCDNOXX" gives "NO".
                                                                    If EmptyString(sCountry) Then sCountry = Mid$(sSWIFT, 5, 2)

                                                                    ' An empty MsgID_Variable means no addition.
                                                                    ' Otherwise its value is added to the numeric part
                                                                    ' of the message id when GrpHdr is written.
                                                                    If EmptyString(oClient.MsgID_Variable) Then
                                                                        dMsgIDAddition = 0
                                                                    Else
                                                                        dMsgIDAddition = oClient.MsgID_Variable
                                                                    End If

                                                                    ' Values other than 0, 2 and 4 fall back to
                                                                    ' NoControl. The level set by the most recently
                                                                    ' matched account is the one used for IBAN warnings
                                                                    ' and for the final validation decision.
                                                                    Select Case oClient.ValidationLevel
                                                                        Case 0
                                                                            eErrorLevel = BabelFiles.ControlLevel.NoControl
                                                                        Case 2
                                                                            eErrorLevel = BabelFiles.ControlLevel.NormalControl
                                                                        Case 4
                                                                            eErrorLevel = BabelFiles.ControlLevel.TightControl
                                                                        Case Else
                                                                            eErrorLevel = BabelFiles.ControlLevel.NoControl
                                                                    End Select

                                                                    bDoAdjustForSchemaValidation = oClient.AdjustForSchemaValidation()
                                                                    bRemoveBICInSEPA = oClient.ISORemoveBICInSEPA
                                                                    ' Got our ClientSetup via Account!
                                                                    Exit For
                                                                End If
                                                            Next
                                                            If bAccountFound Then
                                                                Exit For
                                                            End If
                                                        Next
                                                        If bAccountFound Then
                                                            ' Company number and division are read from the file
                                                            ' setup at index iVB_Format_ID, not from the setup
                                                            ' the loop stopped on. They only serve as fallbacks
                                                            ' for the customer number and name.
                                                            sStmtInf_I_CompNo = oBatch.VB_Profile.FileSetups(iVB_Format_ID).CompanyNo
                                                            sStmtInf_I_Division = oBatch.VB_Profile.FileSetups(iVB_Format_ID).Division
                                                            Exit For
                                                        End If
                                                    Next
                                                    ' For this bank, the customer number and name come
                                                    ' from the profile's CompanyNo and Division. The
                                                    ' matched client's CompNo and Division are used only
                                                    ' when both profile fields are empty. The name then
                                                    ' falls back to the batch's I_Branch, and the entity
                                                    ' name is the profile's CompanyName.
                                                    If IsZenmeTro(eBank) Then
                                                        sMsgCompanyNo = ""
                                                        sMsgDivision = ""

                                                        sCustomerNo = oBatch.VB_Profile.CompanyNo
                                                        sCustomerName = oBatch.VB_Profile.Division
                                                        If EmptyString(oBatch.VB_Profile.CompanyNo) And EmptyString(oBatch.VB_Profile.Division) And bAccountFound Then
                                                            ' No company on the profile, use the client's
                                                            sCustomerNo = oClient.CompNo
                                                            sCustomerName = oClient.Division
                                                        End If
                                                        If EmptyString(sCustomerName) Then sCustomerName = oBatch.I_Branch
                                                        sUnstructuredEntityName = oBatch.VB_Profile.CompanyName
                                                        If bAccountFound Then
                                                            If EmptyString(oBatch.VB_Profile.CompanyNo) And EmptyString(oBatch.VB_Profile.Division) Then
                                                                sMsgCompanyNo = ""
                                                                sMsgDivision = ""
                                                                sMsgCompanyName = ""
                                                            Else
                                                                sMsgCompanyNo = oClient.CompNo
                                                                sMsgDivision = oClient.Division
                                                                sMsgCompanyName = oClient.Name.Trim
                                                            End If
                                                        End If
                                                    Else
                                                        ' For other banks, a matched account gives the
                                                        ' client's cleaned Name, CompNo and Division.
                                                        ' Clients without a matching account give an empty
                                                        ' entity name, which raises error 35072 below. With
                                                        ' no clients at all, the profile's company name and
                                                        ' number are used.
                                                        If bAccountFound Then
                                                            sUnstructuredEntityName = ValidateISO20022Characters(oClient.Name, "").Trim
                                                            sCustomerNo = oClient.CompNo
                                                            sCustomerName = oClient.Division
                                                        ElseIf bFound Then
                                                            sUnstructuredEntityName = ""
                                                            sCustomerNo = ""
                                                        Else
                                                            sUnstructuredEntityName = ValidateISO20022Characters(oPayment.VB_Profile.CompanyName, "")
                                                            sCustomerNo = oPayment.VB_Profile.CompanyNo
                                                        End If

                                                    End If
                                                    ' Both fall back to the file setup's CompanyNo and
                                                    ' Division, which are only filled when the account
                                                    ' was found.
                                                    If EmptyString(sCustomerNo) Then
                                                        sCustomerNo = sStmtInf_I_CompNo
                                                    End If
                                                    If EmptyString(sCustomerName) Then
                                                        sCustomerName = sStmtInf_I_Division
                                                    End If

                                                    ' An empty entity name or customer number stops the
                                                    ' export. Both messages name the payment's account,
                                                    ' and the Catch wraps them.
                                                    If EmptyString(sUnstructuredEntityName) Then
                                                        Err.Raise(35072, "WriteISO_Camt_053_001_02", LRS(35072, oPayment.I_Account) & vbNewLine & sErrString & vbNewLine & sErrString)
                                                    End If
                                                    ' check if companyNo is missing
                                                    If EmptyString(sCustomerNo) Then
                                                        Err.Raise(35073, "WriteISO_Camt_053_001_02", LRS(35073, oPayment.I_Account) & vbNewLine & sErrString & vbNewLine & sErrString)
                                                    End If
                                                End If

                                                bFirstRound = True
                                            End If


                                            ' The BIC must be present and 8 or 11 characters long,
                                            ' the two lengths a BIC can have. These checks run for
                                            ' every exported payment, so an account with a bad
                                            ' setup fails on its first payment.
                                            If EmptyString(sSWIFT) Then
                                                ' Missing SWIFT code
                                                Err.Raise(15144, "WriteISO_Camt_053_001_02", LRS(15144, " ") & vbNewLine & sErrString & vbNewLine & sErrString)
                                            End If

                                            'eCountryName, need it later
                                            If Not (Len(sSWIFT) = 8) And Not (Len(sSWIFT) = 11) Then
                                                Err.Raise(15144, "WriteISO_Camt_053_001_02", LRS(15144, oPayment.BANK_I_SWIFTCode) & vbNewLine & sErrString & vbNewLine & sErrString)
                                            Else
                                                ' A two-letter country from the setup is preferred
                                                ' for the country lookup; otherwise the whole BIC is
                                                ' passed. The result only decides whether the
                                                ' Norwegian bank transaction code mapping is used.
                                                If Len(sCountry) = 2 Then
                                                    eCountryName = FindCountryNameFromSWIFT(sCountry)
                                                Else
                                                    eCountryName = FindCountryNameFromSWIFT(sSWIFT)
                                                End If
                                            End If

                                            ' AccountCurrency is mandatory, need it later
                                            If Not Len(sStmtInf_Ccy) = 3 Then
                                                ' The account currency must be exactly three
                                                ' characters, the length of an ISO currency code.
                                                ' The error raised uses number 15144 with the
                                                ' message text of 15145.
                                                Err.Raise(15144, "WriteISO_Camt_053_001_02", LRS(15145, oPayment.I_Account) & vbNewLine & sErrString & vbNewLine & sErrString)
                                            End If

                                            ' From here on the file has content. This flag
                                            ' controls the final closing of the Stmt, the
                                            ' namespace attributes, the Ntry amount pass and
                                            ' whether the saved file is kept.
                                            bFileHasPayments = True

                                            ' GrpHdr is built from the first exported payment's
                                            ' BabelFile and customer number; later BabelFiles and
                                            ' accounts do not change it. sMessageID keeps this
                                            ' value for the Stmt Ids of the whole call.
                                            If Not bGrpHdrWritten Then
                                                xmlW.WriteStartElement("GrpHdr")

                                                sMessageID = ""
                                                ' The message id is the cleaned EDI message number,
                                                ' with MsgID_Variable added to its numeric part. For
                                                ' example, non-numeric part "MSG" and numeric part
                                                ' 100 with an addition of 5 give "MSG105". If
                                                ' FindNumericPartOfString fails, the cleaned number
                                                ' stays unchanged. Without an EDI number,
                                                ' CreateMessageReference builds the id.
                                                If Not EmptyString(oBabel.EDI_MessageNo) Then
                                                    sMessageID = ValidateISO20022Characters(oBabel.EDI_MessageNo, "EDI_MessageNo")
                                                    If dMsgIDAddition = 0 Then
                                                    Else
                                                        If FindNumericPartOfString(sMessageID, dNumericPartOfMessageReference, sNONNumericPartOfMessageReference) Then
                                                            dNumericPartOfMessageReference = dNumericPartOfMessageReference + dMsgIDAddition
                                                            sMessageID = sNONNumericPartOfMessageReference & dNumericPartOfMessageReference.ToString
                                                        End If
                                                    End If
                                                Else
                                                    sMessageID = CreateMessageReference(oBabel, dMsgIDAddition)
                                                End If

                                                ' Only the last 35 characters are kept, the maximum
                                                ' length allowed for MsgId.
                                                sTmp = Right$(sMessageID, 35)

                                                xmlW.WriteStartElement("MsgId")
                                                xmlW.WriteString(sTmp)
                                                xmlW.WriteEndElement()

                                                ' mandatory, but should be contructed!
                                                sTmp = ""
                                                ' The creation time is local time in the form
                                                ' yyyy-MM-ddTHH:mm:ss, with no UTC offset.
                                                sTmp = Format(Now(), "yyyy-MM-dd")
                                                sTmp = sTmp & "T"
                                                sTmp = sTmp & Format(Now(), "HH") & ":" & Format(Now(), "mm") & ":" & Format(Now(), "ss")
                                                xmlW.WriteStartElement("CreDtTm")
                                                xmlW.WriteString(sTmp)
                                                xmlW.WriteEndElement()

                                                ' mandatory...
                                                xmlW.WriteStartElement("MsgRcpt")
                                                xmlW.WriteStartElement("Id")
                                                xmlW.WriteStartElement("OrgId")
                                                xmlW.WriteStartElement("Othr")
                                                xmlW.WriteStartElement("Id")
                                                xmlW.WriteString(sCustomerNo.Trim)
                                                xmlW.WriteEndElement()
                                                xmlW.WriteStartElement("SchmeNm")
                                                xmlW.WriteStartElement("Cd")
                                                xmlW.WriteString("BANK")
                                                xmlW.WriteEndElement()
                                                xmlW.WriteEndElement() '' End schemenm
                                                xmlW.WriteEndElement() '' End othr
                                                xmlW.WriteEndElement() '' End orgID
                                                xmlW.WriteEndElement() '' End ID
                                                xmlW.WriteEndElement() '' End MsgRcpt

                                                xmlW.WriteEndElement() ' End GrpHdr

                                                bGrpHdrWritten = True ' only once

                                            End If


                                            iTransactionCounter = iTransactionCounter + 1

                                            ' When the counter passes the cap, bFirstRound forces
                                            ' a new Stmt for the same account, and this payment
                                            ' becomes number 1 of the new one.
                                            If iTransactionCounter > iMaxNumberTransactions Then
                                                bFirstRound = True
                                                iTransactionCounter = 1
                                            End If

                                            If bFirstRound Then
                                                ' Close previous statement if needed
                                                If bFirstRunInFile Then
                                                    ' Closing a Stmt assumes an Ntry with NtryDtls is
                                                    ' open. That holds because each Stmt receives the
                                                    ' Ntry of the payment that opened it before another
                                                    ' Stmt can start. Clearing bFirstPaymentInStatement
                                                    ' keeps that Ntry from being closed a second time.
                                                    xmlW.WriteEndElement() '' End NtryDtls
                                                    xmlW.WriteEndElement() '' End Ntry
                                                    xmlW.WriteEndElement() '' End Stmt
                                                    bFirstPaymentInStatement = False
                                                End If
                                                bFirstRound = False

                                                bFirstRunInFile = True

                                                ' ----------------------------------------------------------------------

                                                xmlW.WriteStartElement("Stmt")  ' comes after GrpHdr

                                                ' Stmt Id: message id, BabelFile index and batch counter
                                                sTmp = ""
                                                ' Stmt Id joins the message id, the BabelFile index
                                                ' padded to 4 digits and the batch counter padded to
                                                ' 5, keeping the last 35 characters. For example,
                                                ' message id "MSG105", index 2 and batch 3 give
                                                ' "MSG105000200003".
                                                sTmp = Right(sMessageID & PadLeft(oBabel.Index.ToString, 4, "0") & PadLeft(lBatchCounter.ToString, 5, "0"), 35)
                                                xmlW.WriteStartElement("Id")
                                                sIdentifier = sTmp
                                                xmlW.WriteString(sTmp)
                                                xmlW.WriteEndElement() ' End Id

                                                xmlW.WriteStartElement("ElctrncSeqNb")
                                                ' The sequence number is made of the digits of the
                                                ' current date and time as the current culture
                                                ' formats them. So its length and digit order follow
                                                ' the machine's settings.
                                                sTmp = KeepNumericsOnly(DateTime.Now.ToString)
                                                xmlW.WriteString(sTmp)
                                                xmlW.WriteEndElement() ' End ElctrncSeqNb


                                                ' mandatory, but should be constructed by BB!
                                                sTmp = ""
                                                sTmp = Format(Now(), "yyyy-MM-dd")
                                                sTmp = sTmp & "T"
                                                sTmp = sTmp & Format(Now(), "HH") & ":" & Format(Now(), "mm") & ":" & Format(Now(), "ss")
                                                xmlW.WriteStartElement("CreDtTm")
                                                xmlW.WriteString(sTmp)
                                                xmlW.WriteEndElement() ' End CreDtTm


                                                ' account
                                                xmlW.WriteStartElement("Acct")
                                                xmlW.WriteStartElement("Id")

                                                sTmp = ""
                                                sTmp = oPayment.I_Account

                                                ' For this special setting the account gets the
                                                ' suffix _KTL. The suffixed value is the one the
                                                ' IBAN test checks and the one written.
                                                If sSpecial = "GALRIVEL_OY_KTL" Then
                                                    sTmp = sTmp & "_KTL"
                                                End If
                                                ' IsIBANNumber returns -1 for an IBAN and -2 for a
                                                ' possible IBAN. Both are written as IBAN, and the
                                                ' second also logs error 15142 when the control
                                                ' level is above zero. Anything else is written as
                                                ' Othr/Id with scheme code BBAN.
                                                iPaymentMode = IsIBANNumber(sTmp, True, False, "")
                                                Select Case iPaymentMode
                                                    Case -1 ' Is IBAN
                                                        xmlW.WriteStartElement("IBAN")
                                                        xmlW.WriteString(sTmp)
                                                        xmlW.WriteEndElement() ' End IBAN
                                                    Case -2 ' maybe IBAN
                                                        xmlW.WriteStartElement("IBAN")
                                                        xmlW.WriteString(sTmp)
                                                        xmlW.WriteEndElement() ' End IBAN
                                                        If CInt(eErrorLevel) > 0 Then
                                                            AddToErrorArray("I_Account", LRS(15142, sTmp), "0")
                                                        End If
                                                    Case Else ' BBAN
                                                        xmlW.WriteStartElement("Othr")
                                                        xmlW.WriteStartElement("Id")
                                                        xmlW.WriteString(sTmp)
                                                        xmlW.WriteEndElement() ' End Id
                                                        xmlW.WriteStartElement("SchmeNm")
                                                        xmlW.WriteStartElement("Cd")
                                                        xmlW.WriteString("BBAN")
                                                        xmlW.WriteEndElement() ' End Cd
                                                        xmlW.WriteEndElement() ' End SchmeNm
                                                        xmlW.WriteEndElement() ' End Othr
                                                End Select

                                                xmlW.WriteEndElement() ' End Id

                                                ' The currency of the matched account setup, already
                                                ' checked to be three characters; every balance Amt
                                                ' in this Stmt repeats it.
                                                xmlW.WriteStartElement("Ccy")

                                                xmlW.WriteString(sStmtInf_Ccy)

                                                xmlW.WriteEndElement() ' End Ccy

                                                ' FinsInstnID
                                                xmlW.WriteStartElement("Svcr")
                                                xmlW.WriteStartElement("FinInstnId")
                                                xmlW.WriteStartElement("BIC")
                                                xmlW.WriteString(sSWIFT)
                                                xmlW.WriteEndElement() ' End BIC

                                                ' - - - - - - - - - - - - - - - - -
                                                xmlW.WriteStartElement("PstlAdr")
                                                xmlW.WriteStartElement("Ctry")
                                                xmlW.WriteString(sCountry)
                                                xmlW.WriteEndElement() ' End Ctry
                                                xmlW.WriteEndElement() ' End PstlAdr

                                                xmlW.WriteEndElement() ' End FinInstnId
                                                xmlW.WriteEndElement() ' End Svcr

                                                xmlW.WriteEndElement() ' End Acct

                                                ' Opening balance
                                                xmlW.WriteStartElement("Bal")
                                                xmlW.WriteStartElement("Tp")
                                                xmlW.WriteStartElement("CdOrPrtry")
                                                xmlW.WriteStartElement("Cd")
                                                xmlW.WriteString("OPBD")
                                                xmlW.WriteEndElement() ' End Cd
                                                xmlW.WriteEndElement() ' end CdOrPrtry
                                                xmlW.WriteEndElement() ' end Tp

                                                ' Actual Amount
                                                xmlW.WriteStartElement("Amt")
                                                xmlW.WriteStartAttribute("Ccy")
                                                xmlW.WriteValue(sStmtInf_Ccy)
                                                xmlW.WriteEndAttribute()
                                                xmlW.WriteString(ConvertFromAmountToString(Math.Abs(oBatch.MON_BalanceIN), "", "."))
                                                xmlW.WriteEndElement() ' end Amt


                                                xmlW.WriteStartElement("CdtDbtInd")
                                                If oBatch.MON_BalanceIN > 0 Then
                                                    xmlW.WriteString("CRDT")
                                                Else
                                                    xmlW.WriteString("DBIT")
                                                End If
                                                xmlW.WriteEndElement() '' End CdtDbtInd
                                                xmlW.WriteStartElement("Dt")
                                                xmlW.WriteStartElement("Dt")

                                                ' The placeholder value compared here marks a
                                                ' missing balance date, and today's date is written
                                                ' instead. Otherwise the stored date is converted to
                                                ' yyyy-MM-dd.
                                                If oBatch.DATE_BalanceIN = "19900101" Then
                                                    xmlW.WriteValue(Format(Now(), "yyyy-MM-dd"))
                                                Else
                                                    xmlW.WriteValue(Format(StringToDate(oBatch.DATE_BalanceIN), "yyyy-MM-dd"))
                                                End If
                                                xmlW.WriteEndElement() '' End Dt

                                                xmlW.WriteEndElement() '' End Dt
                                                xmlW.WriteEndElement() '' End Bal

                                                ' Closing balance
                                                xmlW.WriteStartElement("Bal")
                                                xmlW.WriteStartElement("Tp")  '
                                                xmlW.WriteStartElement("CdOrPrtry")
                                                xmlW.WriteStartElement("Cd")
                                                xmlW.WriteString("CLBD")
                                                xmlW.WriteEndElement() '' End Cd
                                                xmlW.WriteEndElement() ' end CdOrPrtry
                                                xmlW.WriteEndElement() '' End Tp
                                                xmlW.WriteStartElement("Amt")
                                                xmlW.WriteStartAttribute("Ccy")
                                                xmlW.WriteValue(sStmtInf_Ccy)
                                                xmlW.WriteEndAttribute()
                                                xmlW.WriteString(ConvertFromAmountToString(Math.Abs(oBatch.MON_BalanceOUT), "", "."))
                                                xmlW.WriteEndElement() ' End Amt
                                                xmlW.WriteStartElement("CdtDbtInd")

                                                If oBatch.MON_BalanceOUT > 0 Then
                                                    xmlW.WriteString("CRDT")
                                                Else
                                                    xmlW.WriteString("DBIT")
                                                End If
                                                xmlW.WriteEndElement() '' End CdtDbtInd
                                                xmlW.WriteStartElement("Dt")
                                                xmlW.WriteStartElement("Dt")

                                                If oBatch.DATE_BalanceOUT = "19900101" Then
                                                    xmlW.WriteValue(Format(Now(), "yyyy-MM-dd"))
                                                Else
                                                    xmlW.WriteValue(Format(StringToDate(oBatch.DATE_BalanceOUT), "yyyy-MM-dd"))
                                                End If

                                                xmlW.WriteEndElement() '' End Dt
                                                xmlW.WriteEndElement() '' End Dt
                                                xmlW.WriteEndElement() '' End Bal

                                                ' Closing available balance
                                                xmlW.WriteStartElement("Bal")
                                                xmlW.WriteStartElement("Tp")  '
                                                xmlW.WriteStartElement("CdOrPrtry")
                                                xmlW.WriteStartElement("Cd")
                                                xmlW.WriteString("CLAV")
                                                xmlW.WriteEndElement() '' End Cd
                                                xmlW.WriteEndElement() ' end CdOrPrtry
                                                xmlW.WriteEndElement() '' End Tp
                                                xmlW.WriteStartElement("Amt")
                                                xmlW.WriteStartAttribute("Ccy")
                                                xmlW.WriteValue(sStmtInf_Ccy)
                                                xmlW.WriteEndAttribute()
                                                xmlW.WriteString(ConvertFromAmountToString(Math.Abs(oBatch.MON_BalanceOUTInterest), "", "."))
                                                xmlW.WriteEndElement() ' End Amt
                                                xmlW.WriteStartElement("CdtDbtInd")

                                                If oBatch.MON_BalanceOUTInterest > 0 Then
                                                    xmlW.WriteString("CRDT")
                                                Else
                                                    xmlW.WriteString("DBIT")
                                                End If
                                                xmlW.WriteEndElement() '' End CdtDbtInd
                                                xmlW.WriteStartElement("Dt")
                                                xmlW.WriteStartElement("Dt")

                                                If oBatch.DATE_BalanceOUT = "19900101" Then
                                                    xmlW.WriteValue(Format(Now(), "yyyy-MM-dd"))
                                                Else
                                                    xmlW.WriteValue(Format(StringToDate(oBatch.DATE_BalanceOUT), "yyyy-MM-dd"))
                                                End If

                                                xmlW.WriteEndElement() '' End Dt

                                                xmlW.WriteEndElement() '' End Dt
                                                xmlW.WriteEndElement() '' End Bal

                                                bFirstRound = False
                                            End If ' bFirstRound

                                            ' This flag is set right before it is tested, so every
                                            ' exported payment opens its own Ntry and payments are
                                            ' never merged into one entry.
                                            bFirstRunInStatement = True


                                            ' One Ntry per payment. InstdAmt is the original amount, Amt is the amount on this account
                                            If bFirstRunInStatement Then
                                                bFirstRunInStatement = False

                                                ' The previous payment's Ntry in this Stmt is still
                                                ' open and is closed before the new one starts.
                                                If bFirstPaymentInStatement Then
                                                    xmlW.WriteEndElement() '' End NtryDtls
                                                    xmlW.WriteEndElement() '' End Ntry
                                                End If
                                                bFirstPaymentInStatement = True

                                                xmlW.WriteStartElement("Ntry") ' entry

                                                ' May be missing
                                                sTmp = ""
                                                ' NtryRef is the payment's cleaned REF_Bank1, cut to
                                                ' its last 35 characters. It is written even when
                                                ' empty.
                                                sTmp = Right(ValidateISO20022Characters(Trim$(oPayment.REF_Bank1), ""), 35)
                                                xmlW.WriteStartElement("NtryRef")
                                                xmlW.WriteString(sTmp)
                                                xmlW.WriteEndElement() ' End NtryRef


                                                ' Currency for the entry's amounts: the invoice
                                                ' currency when present, otherwise the statement
                                                ' currency. It is used for TxAmt, RmtdAmt and
                                                ' CdtNoteAmt, and as fallback for InstdAmt.
                                                If EmptyString(oPayment.MON_InvoiceCurrency) Then
                                                    sCustomerAccountCurrency = sStmtInf_Ccy
                                                Else
                                                    sCustomerAccountCurrency = oPayment.MON_InvoiceCurrency
                                                End If

                                                ' Accumulate amount
                                                dTotalAmount = dTotalAmount + oPayment.MON_TransferredAmount

                                                ' Credit or debit
                                                xmlW.WriteStartElement("CdtDbtInd")
                                                ' Credit or debit follows the sign of
                                                ' MON_InvoiceAmount, read the other way round for
                                                ' outgoing pay codes. TITO imports and other codes
                                                ' give DBIT for negative and CRDT otherwise. An
                                                ' outgoing code gives CRDT for negative and DBIT
                                                ' otherwise, so an outgoing 500 is DBIT and -500 is
                                                ' CRDT.
                                                If oBabel.ImportFormat = BabelFiles.FileType.TITO Then

                                                    If oPayment.MON_InvoiceAmount < 0 Then
                                                        xmlW.WriteString("DBIT")
                                                        eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Outgoing
                                                    Else
                                                        xmlW.WriteString("CRDT")
                                                        eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Incoming
                                                    End If

                                                ElseIf IsOutgoingPayment(oPayment.PayCode) Then
                                                    If oPayment.MON_InvoiceAmount < 0 Then
                                                        xmlW.WriteString("CRDT")
                                                        eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Incoming
                                                    Else
                                                        xmlW.WriteString("DBIT")
                                                        eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Outgoing
                                                    End If
                                                Else
                                                    If oPayment.MON_InvoiceAmount < 0 Then
                                                        xmlW.WriteString("DBIT")
                                                        eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Outgoing
                                                    Else
                                                        xmlW.WriteString("CRDT")
                                                        eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Incoming
                                                    End If
                                                End If
                                                xmlW.WriteEndElement() ' End CdtDbtInd

                                                ' Status is always BOOK
                                                xmlW.WriteStartElement("Sts")
                                                xmlW.WriteString("BOOK")
                                                xmlW.WriteEndElement() ' End Sts

                                                ' BookgDt, member of choice CdOrprtry  or Dt, just use Dt, and NO Tm
                                                ' Mandatory - we should not export Year 1900;
                                                sTmp = ""
                                                ' The booking date prefers the payment date and
                                                ' falls back to the value date. When both hold the
                                                ' placeholder value, TightControl writes today's
                                                ' date; other levels log error 15192 and leave Dt
                                                ' empty. The level tested is eControlLevel, not the
                                                ' local eErrorLevel.
                                                If oPayment.DATE_Payment = "19900101" Then
                                                    If oPayment.DATE_Value = "19900101" Then
                                                        ' Not able to export at all
                                                        If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                            sTmp = Format(Now(), "yyyy-MM-dd")
                                                        Else
                                                            AddToErrorArray("PAYMENTDATE", LRS(15192, "7"), "1")
                                                        End If
                                                    Else
                                                        ' use ValueDate instead
                                                        sTmp = FormatISO20022Date(oPayment.DATE_Value)
                                                    End If
                                                Else
                                                    sTmp = FormatISO20022Date(oPayment.DATE_Payment)
                                                End If

                                                xmlW.WriteStartElement("BookgDt") ' bookingDate
                                                xmlW.WriteStartElement("Dt") '
                                                xmlW.WriteString(sTmp)
                                                xmlW.WriteEndElement() ' End Dt
                                                xmlW.WriteEndElement() ' End BookgDt

                                                sTmp = ""
                                                ' The value date mirrors the booking date rule with
                                                ' the two dates swapped: value date first, payment
                                                ' date as fallback.
                                                If oPayment.DATE_Value = "19900101" Then
                                                    If oPayment.DATE_Payment = "19900101" Then
                                                        ' Not able to export at all
                                                        If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                            sTmp = Format(Now(), "yyyy-MM-dd")
                                                        Else
                                                            AddToErrorArray("VALUEDATE", LRS(15192, "7"), "1")
                                                        End If
                                                    Else
                                                        ' use BookingDate instead
                                                        sTmp = FormatISO20022Date(oPayment.DATE_Payment)
                                                    End If
                                                Else
                                                    sTmp = FormatISO20022Date(oPayment.DATE_Value)
                                                End If

                                                xmlW.WriteStartElement("ValDt") ' ValueDate
                                                xmlW.WriteStartElement("Dt") '
                                                xmlW.WriteString(sTmp)
                                                xmlW.WriteEndElement() ' End Dt
                                                xmlW.WriteEndElement() ' ValDt

                                                ' AcctSvcrRef
                                                sTmp = Right(ValidateISO20022Characters(Trim$(oBatch.REF_Bank), ""), 35)
                                                ' This reference comes from the batch's REF_Bank, so
                                                ' every Ntry of a batch carries the same one. It is
                                                ' omitted when empty.
                                                If Not EmptyString(sTmp) Then
                                                    xmlW.WriteStartElement("AcctSvcrRef")
                                                    xmlW.WriteString(sTmp)
                                                    xmlW.WriteEndElement() ' end AcctSvcrRef
                                                End If


                                                ' Domain/Family/SubFamilyCode, is mandatory
                                                xmlW.WriteStartElement("BkTxCd")

                                                ' The Norwegian mapping is used when the account's
                                                ' country resolved to Norway. The result holds up to
                                                ' three parts separated by "&". For example,
                                                ' "PMNT&RCDT&DMCT" becomes Domn/Cd PMNT, Fmly/Cd
                                                ' RCDT and SubFmlyCd DMCT.
                                                If eCountryName = BabelFiles.CountryName.Norway Then

                                                    sTmp = bbGetPayCode(oPayment.PayCode, "ISO20022", "", True, "NO", False)

                                                Else
                                                    sTmp = bbGetPayCode(oPayment.PayCode, "ISO20022", "", True, "", False)
                                                End If
                                                ' Each level is written only if the level above it
                                                ' exists, so an empty domain leaves BkTxCd without
                                                ' children.
                                                If Not EmptyString(xDelim(sTmp, "&", 1, "", "", "")) Then
                                                    xmlW.WriteStartElement("Domn")
                                                    xmlW.WriteStartElement("Cd")
                                                    xmlW.WriteString(xDelim(sTmp, "&", 1, "", "", ""))
                                                    xmlW.WriteEndElement() ' end Cd

                                                    If Not EmptyString(xDelim(sTmp, "&", 2, "", "", "")) Then
                                                        xmlW.WriteStartElement("Fmly")
                                                        xmlW.WriteStartElement("Cd")
                                                        xmlW.WriteString(xDelim(sTmp, "&", 2, "", "", ""))
                                                        xmlW.WriteEndElement() ' end code
                                                        If Not EmptyString(xDelim(sTmp, "&", 3, "", "", "")) Then
                                                            xmlW.WriteStartElement("SubFmlyCd")
                                                            xmlW.WriteString(xDelim(sTmp, "&", 3, "", "", ""))
                                                            xmlW.WriteEndElement() ' end subfamily
                                                        End If

                                                        xmlW.WriteEndElement() ' end Family
                                                    End If

                                                    xmlW.WriteEndElement() ' end Domn

                                                End If

                                                xmlW.WriteEndElement() ' End BkTxCd

                                                ' NtryDtls stays open across all invoices of the
                                                ' payment. It is closed when the next Ntry or Stmt
                                                ' starts, or after the loops.
                                                xmlW.WriteStartElement("NtryDtls")

                                            End If 'bFirstRunInStatement

                                            ' TxDtls
                                            ' ---------------------------------------------------------------
                                            ' One TxDtls for each invoice
                                            For Each oInvoice In oPayment.Invoices

                                                ' One TxDtls per invoice. A payment without invoices
                                                ' leaves NtryDtls empty, and the amount pass then
                                                ' gives its Ntry an Amt of zero with no Ccy.
                                                xmlW.WriteStartElement("TxDtls") ' Transaction

                                                ' Refs
                                                xmlW.WriteStartElement("Refs")


                                                ' end to end reference shall be 1) unique, 2) End to end, that is, travel with the payment with no change
                                                xmlW.WriteStartElement("EndToEndId") ' Transaction Ref

                                                ' EndToEndId is required, so a missing reference is
                                                ' written as NOTPROVIDED. Otherwise the cleaned
                                                ' reference is cut to its last 35 characters.
                                                If Not EmptyString(oPayment.REF_EndToEnd) Then
                                                    xmlW.WriteString(Right(ValidateISO20022Characters(Trim$(oPayment.REF_EndToEnd), ""), 35))
                                                Else
                                                    ' Missing EndtoEND
                                                    xmlW.WriteString("NOTPROVIDED")
                                                End If

                                                xmlW.WriteEndElement() ' End EndToEndId

                                                ' The transaction-level AcctSvcrRef comes from
                                                ' REF_Bank2 and is only written when present.
                                                If Not EmptyString(oPayment.REF_Bank2) Then
                                                    xmlW.WriteStartElement("AcctSvcrRef")

                                                    xmlW.WriteString(Right(ValidateISO20022Characters(Trim$(oPayment.REF_Bank2), ""), 35))

                                                    xmlW.WriteEndElement() '' End AcctSvcrRef
                                                End If


                                                ' TxId repeats REF_Bank1 only when it differs from
                                                ' the end-to-end reference. Under Option Compare
                                                ' Text the comparison ignores case, so references
                                                ' that differ only in case produce no TxId.
                                                If oPayment.REF_Bank1 <> oPayment.REF_EndToEnd Then
                                                    xmlW.WriteStartElement("TxId")
                                                    xmlW.WriteString(Right(ValidateISO20022Characters(Trim$(oPayment.REF_Bank1), ""), 35))
                                                    xmlW.WriteEndElement() '' End TxId
                                                End If

                                                xmlW.WriteEndElement() '' End Refs

                                                xmlW.WriteStartElement("AmtDtls")

                                                ' InstdAmt appears only when an originally paid
                                                ' amount exists. It is written unsigned, in the
                                                ' original currency, or in the entry currency when
                                                ' that is missing.
                                                If Not IsEqualAmount(oPayment.MON_OriginallyPaidAmount, 0) Then

                                                    xmlW.WriteStartElement("InstdAmt")
                                                    xmlW.WriteStartElement("Amt")

                                                    xmlW.WriteStartAttribute("Ccy")
                                                    If Not EmptyString(oPayment.MON_OriginallyPaidCurrency) Then
                                                        xmlW.WriteValue(oPayment.MON_OriginallyPaidCurrency)
                                                    Else
                                                        xmlW.WriteValue(sCustomerAccountCurrency)
                                                    End If
                                                    xmlW.WriteEndAttribute()
                                                    xmlW.WriteString(ConvertFromAmountToString(System.Math.Abs(oPayment.MON_OriginallyPaidAmount), "", "."))
                                                    xmlW.WriteEndElement() 'Amt
                                                    xmlW.WriteEndElement() 'InstdAmt

                                                End If  ' If oPayment.MON_OriginallyPaidAmount <> 0 Then



                                                ' MON_AccountExchRate 0 or 100 means no exchange information

                                                xmlW.WriteStartElement("TxAmt")
                                                ' Holds the invoice's transferred amount, unsigned.
                                                ' These Amt values are what the amount pass later
                                                ' sums into the Ntry's own Amt, so their text must
                                                ' stay parseable with a period as decimal separator.
                                                xmlW.WriteStartElement("Amt")

                                                xmlW.WriteStartAttribute("Ccy")
                                                xmlW.WriteValue(sCustomerAccountCurrency)
                                                xmlW.WriteEndAttribute()


                                                xmlW.WriteString(ConvertFromAmountToString(System.Math.Abs(oInvoice.MON_TransferredAmount), "", "."))

                                                xmlW.WriteEndElement() '' End Amt


                                                ' Exchange details are written only for a rate other
                                                ' than 0 or 100, and only when an invoice currency
                                                ' exists. Source is the originally paid currency and
                                                ' target the invoice currency. A decimal comma in
                                                ' the rate becomes a period, so 10,25 is written as
                                                ' 10.25.
                                                If Not IsEqualAmount(oPayment.MON_AccountExchRate, 0) And Not IsEqualAmount(oPayment.MON_AccountExchRate, 100) Then
                                                    If Not EmptyString(oPayment.MON_InvoiceCurrency) Then

                                                        xmlW.WriteStartElement("CcyXchg")
                                                        xmlW.WriteStartElement("SrcCcy")
                                                        xmlW.WriteValue(oPayment.MON_OriginallyPaidCurrency)
                                                        xmlW.WriteEndElement() '' End SrcCcy
                                                        xmlW.WriteStartElement("TrgtCcy")
                                                        xmlW.WriteValue(oPayment.MON_InvoiceCurrency)
                                                        xmlW.WriteEndElement() '' End trgtccy

                                                        xmlW.WriteStartElement("XchgRate")
                                                        xmlW.WriteValue(Replace(oPayment.MON_AccountExchRate.ToString, ",", "."))

                                                        xmlW.WriteEndElement() '' End XchgRate
                                                        xmlW.WriteEndElement() '' End CcyXchg

                                                    End If
                                                End If

                                                xmlW.WriteEndElement() '' End TxAmt
                                                xmlW.WriteEndElement() '' End AmtDtls

                                                ' RltdPties
                                                xmlW.WriteStartElement("RltdPties") '

                                                ' Debtor GroupHeading:
                                                bCompanyGroup = False
                                                ' Dbtr is written when any of the payer's name or
                                                ' address fields has content; name alone is enough.
                                                If Not EmptyString(oPayment.E_Name) Then
                                                    bCompanyGroup = True
                                                ElseIf Not EmptyString(oPayment.E_Adr1) Then
                                                    bCompanyGroup = True
                                                ElseIf Not EmptyString(oPayment.E_Adr2) Then
                                                    bCompanyGroup = True
                                                ElseIf Not EmptyString(oPayment.E_Adr3) Then
                                                    bCompanyGroup = True
                                                ElseIf Not EmptyString(oPayment.E_City) Then
                                                    bCompanyGroup = True
                                                ElseIf Not EmptyString(oPayment.E_Zip) Then
                                                    bCompanyGroup = True
                                                ElseIf Not EmptyString(oPayment.E_CountryCode) Then
                                                    bCompanyGroup = True
                                                Else
                                                    bCompanyGroup = False
                                                End If

                                                If bCompanyGroup Then
                                                    xmlW.WriteStartElement("Dbtr")
                                                    If Not EmptyString(oPayment.E_Name) Then
                                                        xmlW.WriteStartElement("Nm")
                                                        xmlW.WriteString(oPayment.E_Name.Trim)
                                                        xmlW.WriteEndElement() '' End Nm
                                                        bCompanyGroup = True
                                                    End If
                                                    ' The flag is reused from here on: it now tells
                                                    ' whether any address field exists, which decides
                                                    ' whether PstlAdr is written.
                                                    bCompanyGroup = False

                                                    If Not EmptyString(oPayment.E_Adr1) Then
                                                        bCompanyGroup = True
                                                    ElseIf Not EmptyString(oPayment.E_Adr2) Then
                                                        bCompanyGroup = True
                                                    ElseIf Not EmptyString(oPayment.E_Adr3) Then
                                                        bCompanyGroup = True
                                                    ElseIf Not EmptyString(oPayment.E_City) Then
                                                        bCompanyGroup = True
                                                    ElseIf Not EmptyString(oPayment.E_Zip) Then
                                                        bCompanyGroup = True
                                                    ElseIf Not EmptyString(oPayment.E_CountryCode) Then
                                                        bCompanyGroup = True
                                                    Else
                                                        bCompanyGroup = False
                                                    End If

                                                    If bCompanyGroup Then
                                                        xmlW.WriteStartElement("PstlAdr")

                                                        ' Fields go in the order PstCd, TwnNm, Ctry,
                                                        ' AdrLine, which follows the element sequence of a
                                                        ' postal address in the schema. Up to three AdrLine
                                                        ' elements come from E_Adr1 to E_Adr3.
                                                        If Not EmptyString(oPayment.E_Zip) Then
                                                            xmlW.WriteStartElement("PstCd")
                                                            xmlW.WriteString(oPayment.E_Zip.Trim)
                                                            xmlW.WriteEndElement() '' End PstCd
                                                        End If

                                                        If Not EmptyString(oPayment.E_City) Then
                                                            xmlW.WriteStartElement("TwnNm")
                                                            xmlW.WriteString(oPayment.E_City.Trim)
                                                            xmlW.WriteEndElement() '' End TwnNm
                                                        End If

                                                        If Not EmptyString(oPayment.E_CountryCode) Then
                                                            xmlW.WriteStartElement("Ctry")
                                                            xmlW.WriteString(oPayment.E_CountryCode.Trim)
                                                            xmlW.WriteEndElement() '' End Ctry
                                                        End If

                                                        If Not EmptyString(oPayment.E_Adr1) Then
                                                            xmlW.WriteStartElement("AdrLine")
                                                            xmlW.WriteString(oPayment.E_Adr1.Trim)
                                                            xmlW.WriteEndElement() '' End AdrLine
                                                        End If

                                                        If Not EmptyString(oPayment.E_Adr2) Then
                                                            xmlW.WriteStartElement("AdrLine")
                                                            xmlW.WriteString(oPayment.E_Adr2.Trim)
                                                            xmlW.WriteEndElement() '' End AdrLine
                                                        End If

                                                        If Not EmptyString(oPayment.E_Adr3) Then
                                                            xmlW.WriteStartElement("AdrLine")
                                                            xmlW.WriteString(oPayment.E_Adr3.Trim)
                                                            xmlW.WriteEndElement() '' End AdrLine
                                                        End If

                                                        xmlW.WriteEndElement() '' End PstlAdr
                                                    End If

                                                    xmlW.WriteEndElement() '' End Dbtr
                                                End If

                                                ' The payer account is always written as Othr/Id.
                                                ' The scheme code says IBAN when IsIBANNumber
                                                ' returns any negative value, and BBAN otherwise.
                                                If Not EmptyString(oPayment.E_Account) Then
                                                    xmlW.WriteStartElement("DbtrAcct")
                                                    xmlW.WriteStartElement("Id")
                                                    xmlW.WriteStartElement("Othr")
                                                    xmlW.WriteStartElement("Id")

                                                    xmlW.WriteString(oPayment.E_Account.Trim)

                                                    xmlW.WriteEndElement() ' end ID
                                                    xmlW.WriteStartElement("SchmeNm")
                                                    xmlW.WriteStartElement("Cd")

                                                    ' "IBAN" or "BBAN"
                                                    If IsIBANNumber(oPayment.E_Account, False, False, "") < 0 Then
                                                        xmlW.WriteString("IBAN")
                                                    Else
                                                        xmlW.WriteString("BBAN")
                                                    End If

                                                    xmlW.WriteEndElement() ' End code
                                                    xmlW.WriteEndElement() '' End SchmeNm
                                                    xmlW.WriteEndElement() '' End Othr
                                                    xmlW.WriteEndElement() '' End Id
                                                    xmlW.WriteEndElement() '' End DbtrAcct
                                                End If


                                                ' Creditor GroupHeading:
                                                bCompanyGroup = False
                                                ' The creditor side mirrors the debtor side using
                                                ' the I_ fields, with the same presence test and
                                                ' address order.
                                                If Not EmptyString(oPayment.I_Name) Then
                                                    bCompanyGroup = True
                                                ElseIf Not EmptyString(oPayment.I_Adr1) Then
                                                    bCompanyGroup = True
                                                ElseIf Not EmptyString(oPayment.I_Adr2) Then
                                                    bCompanyGroup = True
                                                ElseIf Not EmptyString(oPayment.I_Adr3) Then
                                                    bCompanyGroup = True
                                                ElseIf Not EmptyString(oPayment.I_City) Then
                                                    bCompanyGroup = True
                                                ElseIf Not EmptyString(oPayment.I_Zip) Then
                                                    bCompanyGroup = True
                                                ElseIf Not EmptyString(oPayment.I_CountryCode) Then
                                                    bCompanyGroup = True
                                                Else
                                                    bCompanyGroup = False
                                                End If

                                                If bCompanyGroup Then
                                                    xmlW.WriteStartElement("Cdtr")
                                                    If Not EmptyString(oPayment.I_Name) Then
                                                        xmlW.WriteStartElement("Nm")
                                                        xmlW.WriteString(oPayment.I_Name.Trim)
                                                        xmlW.WriteEndElement() '' End Nm
                                                        bCompanyGroup = True
                                                    End If
                                                    bCompanyGroup = False

                                                    If Not EmptyString(oPayment.I_Adr1) Then
                                                        bCompanyGroup = True
                                                    ElseIf Not EmptyString(oPayment.I_Adr2) Then
                                                        bCompanyGroup = True
                                                    ElseIf Not EmptyString(oPayment.I_Adr3) Then
                                                        bCompanyGroup = True
                                                    ElseIf Not EmptyString(oPayment.I_City) Then
                                                        bCompanyGroup = True
                                                    ElseIf Not EmptyString(oPayment.I_Zip) Then
                                                        bCompanyGroup = True
                                                    ElseIf Not EmptyString(oPayment.I_CountryCode) Then
                                                        bCompanyGroup = True
                                                    Else
                                                        bCompanyGroup = False
                                                    End If

                                                    If bCompanyGroup Then
                                                        xmlW.WriteStartElement("PstlAdr")

                                                        If Not EmptyString(oPayment.I_Zip) Then
                                                            xmlW.WriteStartElement("PstCd")
                                                            xmlW.WriteString(oPayment.I_Zip.Trim)
                                                            xmlW.WriteEndElement() '' End PstCd
                                                        End If

                                                        If Not EmptyString(oPayment.I_City) Then
                                                            xmlW.WriteStartElement("TwnNm")
                                                            xmlW.WriteString(oPayment.I_City.Trim)
                                                            xmlW.WriteEndElement() '' End TwnNm
                                                        End If

                                                        If Not EmptyString(oPayment.I_CountryCode) Then
                                                            xmlW.WriteStartElement("Ctry")
                                                            xmlW.WriteString(oPayment.I_CountryCode.Trim)
                                                            xmlW.WriteEndElement() '' End Ctry
                                                        End If

                                                        If Not EmptyString(oPayment.I_Adr1) Then
                                                            xmlW.WriteStartElement("AdrLine")
                                                            xmlW.WriteString(oPayment.I_Adr1.Trim)
                                                            xmlW.WriteEndElement() '' End AdrLine
                                                        End If

                                                        If Not EmptyString(oPayment.I_Adr2) Then
                                                            xmlW.WriteStartElement("AdrLine")
                                                            xmlW.WriteString(oPayment.I_Adr2.Trim)
                                                            xmlW.WriteEndElement() '' End AdrLine
                                                        End If

                                                        If Not EmptyString(oPayment.I_Adr3) Then
                                                            xmlW.WriteStartElement("AdrLine")
                                                            xmlW.WriteString(oPayment.I_Adr3.Trim)
                                                            xmlW.WriteEndElement() '' End AdrLine
                                                        End If

                                                        xmlW.WriteEndElement() '' End PstlAdr
                                                    End If

                                                    xmlW.WriteEndElement() '' End Cdtr
                                                End If

                                                ' The creditor account is the payment's I_Account,
                                                ' the same account the statement is for, with the
                                                ' same IBAN or BBAN choice.
                                                If Not EmptyString(oPayment.I_Account) Then
                                                    xmlW.WriteStartElement("CdtrAcct")
                                                    xmlW.WriteStartElement("Id")
                                                    xmlW.WriteStartElement("Othr")
                                                    xmlW.WriteStartElement("Id")

                                                    xmlW.WriteString(oPayment.I_Account.Trim)

                                                    xmlW.WriteEndElement() ' end ID
                                                    xmlW.WriteStartElement("SchmeNm")
                                                    xmlW.WriteStartElement("Cd")

                                                    If IsIBANNumber(oPayment.I_Account, False, False, "") < 0 Then
                                                        xmlW.WriteString("IBAN")
                                                    Else
                                                        xmlW.WriteString("BBAN")
                                                    End If

                                                    xmlW.WriteEndElement() ' End code
                                                    xmlW.WriteEndElement() '' End SchmeNm
                                                    xmlW.WriteEndElement() '' End Othr
                                                    xmlW.WriteEndElement() '' End Id
                                                    xmlW.WriteEndElement() '' End CdtrAcct

                                                End If

                                                xmlW.WriteEndElement() '' End RltdPties

                                                ' RmtInf
                                                ' -------------------
                                                bFreetext2Conc = True

                                                ' Structured remittance is used for outgoing KID pay
                                                ' codes and for payments IsStructuredPayment
                                                ' accepts. RmtInf opens at once, and bFreetext2Conc
                                                ' set to False marks it as open for the close after
                                                ' the branch.
                                                If IsOutgoingKIDPayment(oPayment.PayCode) Or IsStructuredPayment(oPayment) Then

                                                    If bFreetext2Conc Then
                                                        xmlW.WriteStartElement("RmtInf")
                                                        bFreetext2Conc = False
                                                    End If
                                                    ' Structured remittance information
                                                    xmlW.WriteStartElement("Strd")

                                                    ' 30.10.2021
                                                    If Not EmptyString(oInvoice.Unique_Id) Then
                                                        ' An invoice with Unique_Id is reported as an
                                                        ' unsigned remitted amount plus a creditor reference
                                                        ' of type SCOR holding that id.
                                                        xmlW.WriteStartElement("RfrdDocAmt")
                                                        xmlW.WriteStartElement("RmtdAmt")
                                                        xmlW.WriteStartAttribute("Ccy")
                                                        xmlW.WriteValue(sCustomerAccountCurrency)
                                                        xmlW.WriteEndAttribute()
                                                        xmlW.WriteString(ConvertFromAmountToString(Math.Abs(oInvoice.MON_InvoiceAmount), "", "."))
                                                        xmlW.WriteEndElement() ' end Amt
                                                        xmlW.WriteEndElement() ' end rfrddocamt

                                                        xmlW.WriteStartElement("CdtrRefInf")
                                                        xmlW.WriteStartElement("Tp")
                                                        xmlW.WriteStartElement("CdOrPrtry")
                                                        xmlW.WriteStartElement("Cd")
                                                        xmlW.WriteString("SCOR") '  spesification says "should"...
                                                        xmlW.WriteEndElement()
                                                        xmlW.WriteEndElement()
                                                        xmlW.WriteEndElement()
                                                        xmlW.WriteStartElement("Ref")
                                                        xmlW.WriteString(oInvoice.Unique_Id)
                                                        xmlW.WriteEndElement() ' ref
                                                        xmlW.WriteEndElement() ' cdtrrefinf

                                                    Else

                                                        ' added 17.01.2022
                                                        sInvoiceNumber = ""
                                                        ' Without Unique_Id, the document number is the
                                                        ' invoice number, falling back to the customer
                                                        ' number; Nothing and empty values are both skipped.
                                                        ' With neither, only the amount is written.
                                                        If Not oInvoice.InvoiceNo Is Nothing Then
                                                            If oInvoice.InvoiceNo.Length > 0 Then
                                                                sInvoiceNumber = oInvoice.InvoiceNo.Trim
                                                            End If
                                                        End If
                                                        If sInvoiceNumber = "" Then
                                                            If Not oInvoice.CustomerNo Is Nothing Then
                                                                If oInvoice.CustomerNo.Length > 0 Then
                                                                    sInvoiceNumber = oInvoice.CustomerNo.Trim
                                                                End If
                                                            End If
                                                        End If
                                                        If Not EmptyString(sInvoiceNumber) Then

                                                            xmlW.WriteStartElement("RfrdDocInf") 'Referred document information
                                                            xmlW.WriteStartElement("Tp") 'Type
                                                            xmlW.WriteStartElement("CdOrPrtry") 'CodeOrProprietary
                                                            xmlW.WriteStartElement("Cd") 'Code
                                                            ' Amounts above -0.000001 count as invoices, so zero
                                                            ' becomes CINV with RmtdAmt. Negative amounts are
                                                            ' credit notes, written as CREN with CdtNoteAmt. The
                                                            ' amount itself is always written unsigned.
                                                            If oInvoice.MON_InvoiceAmount > -0.000001 Then
                                                                xmlW.WriteString("CINV")
                                                            Else
                                                                xmlW.WriteString("CREN")
                                                            End If
                                                            xmlW.WriteEndElement()
                                                            xmlW.WriteEndElement()
                                                            xmlW.WriteEndElement()
                                                            xmlW.WriteStartElement("Nb")
                                                            xmlW.WriteString(sInvoiceNumber)
                                                            xmlW.WriteEndElement()
                                                            xmlW.WriteEndElement()
                                                        End If

                                                        xmlW.WriteStartElement("RfrdDocAmt")

                                                        If oInvoice.MON_InvoiceAmount > -0.000001 Then
                                                            xmlW.WriteStartElement("RmtdAmt")
                                                        Else
                                                            xmlW.WriteStartElement("CdtNoteAmt")
                                                        End If
                                                        xmlW.WriteStartAttribute("Ccy")
                                                        xmlW.WriteValue(sCustomerAccountCurrency)
                                                        xmlW.WriteEndAttribute()
                                                        xmlW.WriteString(ConvertFromAmountToString(Math.Abs(oInvoice.MON_InvoiceAmount), "", "."))
                                                        xmlW.WriteEndElement() ' End RmtdAmt
                                                        xmlW.WriteEndElement() ' End RfrdDocAmt

                                                    End If

                                                    xmlW.WriteEndElement() ' Strd

                                                Else

                                                    ' Unstructured remittance information
                                                    bFreetext2Conc = True

                                                    ' RmtInf opens only at the first non-empty free
                                                    ' text, so an invoice whose texts are all empty gets
                                                    ' no RmtInf. Each non-empty text becomes one trimmed
                                                    ' Ustrd.
                                                    For Each oFreetext In oInvoice.Freetexts

                                                        If bFreetext2Conc Then
                                                            If Not EmptyString(oFreetext.Text) Then
                                                                xmlW.WriteStartElement("RmtInf")
                                                                bFreetext2Conc = False
                                                            End If
                                                        End If
                                                        If Not EmptyString(oFreetext.Text) Then
                                                            xmlW.WriteStartElement("Ustrd")
                                                            xmlW.WriteString(oFreetext.Text.Trim)
                                                            xmlW.WriteEndElement() ' Ustrd
                                                        End If
                                                    Next 'oFreetext
                                                End If

                                                If Not bFreetext2Conc Then
                                                    xmlW.WriteEndElement() ' RmtInf
                                                End If

                                                xmlW.WriteEndElement() ' TxDtls

                                            Next oInvoice

                                            ' Marking the payment exported drops it from later
                                            ' passes and from later calls for the same format. It
                                            ' also lets AllPaymentsMarkedAsExported end the
                                            ' passes.
                                            oPayment.Exported = True
                                        End If

                                    Next ' oPayment

                                    ' First, get rid of any previous marks:
                                    oGroupPayments.RemoveSpecialMark()

                                    ' Once every payment of the batch is exported, further passes
                                    ' would find nothing to write, so the loop stops.
                                    If oGroupPayments.AllPaymentsMarkedAsExported Then
                                        Exit For
                                    End If
                                Next lStatementCounter
                            End If
                        Next
                    End If
                Next oBabel

                ' The last Stmt, and the Ntry still open in it, are closed here because nothing
                ' inside the loops closes the final ones.
                If bFileHasPayments Then
                    If bFirstPaymentInStatement Then
                        xmlW.WriteEndElement() '' End NtryDtls
                        xmlW.WriteEndElement() '' End Ntry
                    End If
                    xmlW.WriteEndElement() '' End Stmt
                End If

                ' The writer is closed before the DOM is queried, so all written Stmt and Ntry
                ' elements are in the tree for the amount pass.
                xmlW.Close()
            End Using

            ' NAMESPACE    
            If bFileHasPayments Then
                ' Namespace attributes are added only when something was written, and they sit on
                ' the root as plain attributes. The elements themselves were created without a
                ' namespace, which is why the XPath below matches unprefixed names.
                sSchemaCamt053 = "urn:iso:std:iso:20022:tech:xsd:camt.053.001.02"
                sInstanceCamt053 = "http://www.w3.org/2001/XMLSchema-instance"
                oMainNode.SetAttribute("xmlns", sSchemaCamt053)
                oMainNode.SetAttribute("xmlns:xsi", sInstanceCamt053)
                ' schemaLocation is created in the XML Schema instance namespace declared just
                ' before it, and points the camt namespace at camt.053.001.02.xsd.
                oMainNode.SetAttribute("schemaLocation", sInstanceCamt053, "urn:iso:std:iso:20022:tech:xsd:camt.053.001.02 camt.053.001.02.xsd")
            End If


            ' Only local references are dropped here; oXMLDocument still holds the whole tree for
            ' the amount pass and saving.
            oStatement = Nothing
            oCdDtIndNode = Nothing
            oAmountNode = Nothing
            oBkToCstmrStmtNode = Nothing
            oMainNode = Nothing
            oXMLDeclaration = Nothing
            oClientNodes = Nothing

            ' Add the amount to each Ntry
            ' -------------------------------------------------
            '  Must do this all at the end, when all
            '   transactions are written
            If bFileHasPayments Then
                ' Each Ntry still lacks its Amt, because its TxDtls amounts are only known after
                ' the entry has been written. The total for each Ntry is rebuilt from its
                ' TxAmt/Amt texts.
                oMovementNode = oXMLDocument.SelectNodes("/Document/BkToCstmrStmt/Stmt/Ntry")
                For lStatementCounter = 0 To oMovementNode.Count - 1

                    '20.11.2019 - Accumulate for each movement
                    dAmount = 0
                    dTotalAmount = 0
                    sTmp = ""

                    oAmountNodes = oMovementNode.Item(lStatementCounter).SelectNodes("NtryDtls/TxDtls/AmtDtls/TxAmt/Amt")
                    For lCounter = 0 To oAmountNodes.Count - 1
                        ' Val reads the text with a period as decimal separator, matching how the
                        ' amounts were written. The value times 100 goes back through
                        ' ConvertFromAmountToString. For example, texts 100.50 and 20.00 sum to
                        ' 12050 before conversion.
                        dTotalAmount = dTotalAmount + Val(oAmountNodes.Item(lCounter).InnerText) * 100
                        If dAmount = 0 Then
                            sTmp = oAmountNodes.Item(lCounter).Attributes.GetNamedItem("Ccy").Value
                        End If
                        ' Only counts the amounts seen, so the Ccy attribute is taken from the
                        ' first TxAmt of the entry.
                        dAmount = dAmount + 1
                    Next lCounter

                    oCdDtIndNode = oMovementNode.Item(lStatementCounter).SelectSingleNode("CdtDbtInd")
                    ' The schema places Amt between NtryRef and CdtDbtInd, so the new Amt is
                    ' inserted before CdtDbtInd. An Ntry without amounts gets a zero Amt without
                    ' Ccy.
                    oAmountNode = oXMLDocument.CreateElement("Amt")
                    If Not EmptyString(sTmp) Then
                        oAttribute = oXMLDocument.CreateAttribute("Ccy")
                        oAttribute.Value = sTmp
                        oAmountNode.SetAttributeNode(oAttribute)
                    End If
                    oAmountNode.InnerText = ConvertFromAmountToString(dTotalAmount, "", ".")

                    ' Move amount node before CdtDbtInd
                    oMovementNode.Item(lStatementCounter).InsertBefore(oAmountNode, oCdDtIndNode)
                Next lStatementCounter
            End If


            'Save the document
            If bJustReturnXMLDoc Then
                ' Returning the document skips writing, deleting and schema validation.
                XMLDocReturn = oXMLDocument
            Else
                ' StreamWriter creates or overwrites sFILE_Name and writes the serialised document
                ' in UTF-8.
                Using sw As StreamWriter = New StreamWriter(sFILE_Name)
                    sw.Write(oXMLDocument.OuterXml)
                    sw.Close()
                End Using
                oXMLDocument = Nothing

                ' No payments? Delete the file.
                If Not bFileHasPayments Then
                    ' A file without payments is still written first and then deleted, so the call
                    ' leaves nothing at sFILE_Name.
                    oFs = New Scripting.FileSystemObject
                    oFs.DeleteFile(sFILE_Name, True)
                Else
                    oFs = New Scripting.FileSystemObject
                    ' Schema validation only runs when RunTime() is True and camt.053.001.02.xsd
                    ' lies in the application folder. It reads the saved file, not the in-memory
                    ' document.
                    If RunTime() Then
                        If oFs.FileExists(My.Application.Info.DirectoryPath & "\camt.053.001.02.xsd") Then
                            XMLValidate(My.Application.Info.DirectoryPath & "\camt.053.001.02.xsd", "urn:iso:std:iso:20022:tech:xsd:camt.053.001.02", sFILE_Name, False, Nothing)
                        End If
                    End If

                    ' bValidationErrorExists, bValidationWarningExists and aValidationError are
                    ' not locals; they are read as validation left them. Errors and warnings are
                    ' handled alike: with a control level above zero, or outside RunTime(), all
                    ' collected messages are joined into one exception. The Catch then wraps that
                    ' exception.
                    If bValidationErrorExists Then
                        If CInt(eErrorLevel) > 0 Or Not RunTime() Then
                            For Each sTmp In aValidationError
                                sErrorString = sErrorString & sTmp & vbNewLine
                            Next
                            Throw New System.Exception(LRS(35074, sErrorString, sFILE_Name))
                        End If
                    ElseIf bValidationWarningExists Then
                        If CInt(eErrorLevel) > 0 Or Not RunTime() Then
                            For Each sTmp In aValidationError
                                sErrorString = sErrorString & sTmp & vbNewLine
                            Next
                            Throw New System.Exception(LRS(35074, sErrorString, sFILE_Name))
                        End If
                    End If
                End If
            End If

        Catch ex As System.Exception

            ' The wrapper adds the function name and passes oPayment, the payment last iterated,
            ' together with the file name, so the caller can report where the export stopped.
            Throw New Payment.PaymentException("Function: WriteISO_Camt_053_001_02" & vbNewLine & ex.Message, ex, oPayment, "", sFILE_Name)

        Finally
            ' Only references are cleared here; a saved file is left as it stands.
            If Not oFs Is Nothing Then oFs = Nothing
            If Not oStatement Is Nothing Then oStatement = Nothing
            If Not oCdDtIndNode Is Nothing Then oCdDtIndNode = Nothing
            If Not oAmountNode Is Nothing Then oAmountNode = Nothing
            If Not oMainNode Is Nothing Then oMainNode = Nothing
            If Not oBkToCstmrStmtNode Is Nothing Then oBkToCstmrStmtNode = Nothing
            If Not oXMLDeclaration Is Nothing Then oXMLDeclaration = Nothing
            If Not oXMLDocument Is Nothing Then oXMLDocument = Nothing
            If Not oFs Is Nothing Then oFs = Nothing
        End Try

        ' True is returned even when no payment qualified and the file was deleted; callers only
        ' see failure as an exception.
        Return True

    End Function

#End Region

End Module
