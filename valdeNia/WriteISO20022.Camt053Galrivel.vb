' Builds camt.053.001.02 bank-to-customer statement XML files from the payments in oBabelFiles
' that are not yet Exported and whose VB_FilenameOut_ID equals iVB_Format_ID, optionally limited
' to one client and account. Each pass of the outer loop streams GrpHdr, Stmt, Ntry and TxDtls
' elements through an XmlWriter into an in-memory document and marks each written payment
' Exported. A pass stops after 7000 payments so that the next pass starts a new file. Afterwards
' each entry gets its summed Amt, and the file is saved, deleted when empty, checked against the
' XSD and, for later passes, backed up. Option Compare Text makes the string = comparisons here
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Xml

Partial Module WriteISO20022
    ''' <summary>
    ''' Returns True when it finishes. Every failure, including the Err.Raise checks and the
    ''' validation exceptions, leaves through the Catch, which rethrows it wrapped in a
    ''' PaymentException carrying the current payment and file name. The parameters are ByRef, but
    ''' none is assigned inside. sSpecial only switches the account suffix, eBank only selects the
    ''' company-number rules, and sFILE_Name is only read to derive each pass's file name.
    ''' </summary>
    Public Function WriteISO_CAMT_053_001_02_Galrivel(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef sFILE_Name As String, ByRef iVB_Format_ID As Integer, ByRef sVB_I_Account As String, ByRef sVB_AdditionalID As String, ByRef sVB_CompanyNo As String, ByRef sVB_Branch As String, ByRef sVB_ClientNo As String, ByRef sSpecial As String, ByRef eBank As BabelFiles.Bank) As Boolean

        Dim bExportoBabel As Boolean
        Dim oFs As Scripting.FileSystemObject

        Dim bExportoFilesetup As Boolean
        Dim bFilesetupOut As Boolean
        Dim bExportoClient As Boolean = False
        Dim bClientOut As Boolean = False

        Dim oDocument As XmlDocument
        Dim oXDoc As XmlElement
        Dim oXCtrlSumTag As XmlElement
        Dim oXRoot As XmlElement
        Dim oXDecl As XmlDeclaration
        Dim oAttribute As XmlAttribute
        Dim oNode As XmlNodeList
        Dim oNodeCtrlSum As XmlNodeList
        Dim oNodeList As XmlNodeList
        Dim oAmountNode As XmlElement
        Dim oControlElement As XmlElement

        Dim sNameSpace As String
        Dim sXSIType As String
        Dim sInvoiceNo As String
        ' Serves two loops: the grouping passes over a batch, and later the index of the Ntry
        ' element whose Amt is being inserted.
        Dim lCounter As Long = 0
        Dim lNodeCounter As Long = 0
        Dim lBatchCounter As Long = 0
        Dim lPaymentCounter As Long = 0
        Dim oControlLevel As BabelFiles.ControlLevel = BabelFiles.ControlLevel.NormalControl
        Dim iReturnValue As Integer
        Dim sTmp As String
        Dim sValidationMessages As String
        Dim sErrorString As String = ""
        Dim sClientCountryCode As String
        Dim sClientSWIFTCode As String = ""
        Dim sCurrency As String = ""
        Dim sCompanyNo As String = ""
        Dim sDivision As String = ""
        Dim sClientDivision As String = ""
        Dim sClientCompanyNo As String = ""
        Dim sClientCompanyName As String = ""
        Dim sProfileCompanyNo As String = ""
        Dim sProfileDivision As String = ""
        Dim sProfileCompanyName As String = ""
        ' Account of the payment whose client lookup ran last. While the next payment has the same
        ' I_Account, the lookup is skipped and the currency, BIC, sender and control-level values
        ' found before stay in force. It is cleared at the start of every pass, so each file
        ' begins with a fresh lookup and a new Stmt.
        Dim sDebAcc As String = ""
        Dim sMsgId As String
        Dim dMsgCounter As Double
        Dim dNumPartOfString As Double
        Dim sLeftPartOfString As String
        Dim sPayDate As String
        ' Becomes True once GrpHdr has been written in the current pass, so the header appears
        ' exactly once per file.
        Dim bAtLeastOneBatchToExport As Boolean
        Dim nAmount As Double
        Dim sLinje As String
        Dim lCheckCounter As Long = 0
        Dim iCountCreditTransferTransactionSLEV As Long
        ' iCountCreditTransferTransactionSLEV counts payments written in the current pass. Once it
        ' reaches 7000, no further payment is written and bMultiBabel requests another pass, so
        ' one file never holds more than 7000 payments.
        Dim iMaxCountSLEV As Long = 7000
        Dim bExportLine As Boolean
        Dim iCountryName As valdeNia.BabelFiles.CountryName
        Dim sCurrencyCode As String
        Dim sEntryCurrencyCode As String
        Dim sAccount As String
        Dim sAcctSvcrRef As String
        Dim dTotalAMount As Double
        Dim bx As Boolean
        Dim bMatch As Boolean = True
        ' True while an Ntry and its NtryDtls are open in the writer. The code that starts the
        ' next entry, the code that closes a Stmt and the final close all read it, so that those
        ' two elements are ended exactly once.
        Dim bInvoiceMatch As Boolean = False
        ' True once the current pass has opened its first Stmt, so a later statement change knows
        ' there is an open Stmt that must be closed before a new one starts.
        Dim bMultiBatch As Boolean
        ' Request to start a new Stmt before the next entry. It is raised when the payment account
        ' differs from sDebAcc or when iBatchIndex passes iBatchesPerMT940, and cleared as soon as
        ' the Stmt header has been written.
        Dim bMultiStatement As Boolean = True
        Dim bIBDirection As Boolean
        Dim bAdjustForSchemaValidation As Boolean
        Dim bISORemoveBICInSEPA As Boolean
        Dim bDoExport As Boolean
        Dim bExportOneInvoiceOnly As Boolean
        Dim sStatementNo As String
        Dim sFILE_Name_GLO As String = ""
        Dim eTypeOfTransaction As BabelFiles.TypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Unknown

        Dim iBatchesPerMT940 As Integer
        Dim iBatchIndex As Integer
        Dim oGroups As GroupPayments
        ' Drives the outer Do loop. It starts True so the first pass runs, is cleared at the top
        ' of each pass, and is set again only when the 7000-payment cap stops a pass while
        ' payments are still being visited.
        Dim bMultiBabel As Boolean = True

        Try
            ' Pass number, 0 for the first file because -1 + 1 = 0 on entry. It is added to the
            ' message counter when a message reference is generated, and it decides the output
            ' file name and whether a backup is made.
            Dim iIndexCounter As Integer = -1
            Do While bMultiBabel 'Loop until all match in oPayment.iExported

                bMultiBabel = False
                iCountCreditTransferTransactionSLEV = 0
                iIndexCounter += 1

                ' All flags that describe which XML elements are open refer to the new document,
                ' so they must start cleared on each pass. bMultiStatement is set True and then
                ' False again, and the control level stays NoControl until a client lookup sets
                ' it.
                bAtLeastOneBatchToExport = False
                bInvoiceMatch = False
                bFilesetupOut = False
                bMultiBatch = False
                bClientOut = False
                bExportoClient = False
                bMultiStatement = True
                bMatch = True

                lPaymentCounter = 0
                lBatchCounter = 0
                bMultiStatement = False
                sDebAcc = ""
                oControlLevel = BabelFiles.ControlLevel.NoControl

                ' With at most 7000 payments per pass and iBatchIndex reset here, the 9999 limit
                ' per Stmt is not reached within one file; statements are split by account changes
                ' instead.
                iBatchesPerMT940 = 9999
                iBatchIndex = 0
                ' A new grouper is created for each pass. It is pointed at each batch just before
                ' MarkIdenticalPayments, whose SpecialMark flags choose which payments a grouping
                ' pass writes.
                oGroups = New GroupPayments()
                oGroups.GroupCrossBorderPayments = True
                oGroups.SetGroupingParameters(True, True, True, True, True, True, True, False, False)

                ' Whitespace is preserved, so the text saved from OuterXml is exactly what the
                ' writer produced.
                oDocument = New XmlDocument
                oDocument.PreserveWhitespace = True
                oXDecl = oDocument.CreateXmlDeclaration("1.0", "UTF-8", "yes")
                sTmp = Replace(FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\valdeNia.dll").ProductVersion, ".0.", ".", , , vbTextCompare)

                oXDoc = oDocument.CreateElement("Document")
                ' DocumentElement is still Nothing here, and InsertBefore with a Nothing reference
                ' node appends. The declaration therefore becomes the first child, and the
                ' Document element appended next follows it.
                oDocument.InsertBefore(oXDecl, oDocument.DocumentElement)
                oDocument.AppendChild(oXDoc)
                oXRoot = oDocument.CreateElement("BkToCstmrStmt")
                oXDoc.AppendChild(oXRoot)
                ' The writer appends nodes straight into the DOM under BkToCstmrStmt, so every
                ' element it writes is created without a namespace; the unprefixed XPath in the
                ' Amt step relies on this. Elements opened here can stay open across several
                ' payments and must be closed in nesting order, which the bMultiBatch and
                ' bInvoiceMatch flags track.
                Using xWriter As System.Xml.XmlWriter = oXRoot.CreateNavigator.AppendChild()

                    'Round thru the collection
                    For Each oBabel In oBabelFiles

                        ' First scan of this BabelFile. It decides whether the file holds any
                        ' payment for this format that passes the client and account filters, and
                        ' stops at the first hit. The same filter is repeated per batch and again
                        ' per payment below.
                        bExportoBabel = False

                        For Each oBatch In oBabel.Batches
                            For Each oPayment In oBatch.Payments
                                If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                                    If Not bVB_MultiFiles Then
                                        '1 statement in the report for all clients
                                        bExportoBabel = True
                                    Else
                                        ' With bVB_MultiFiles, the payment's VB_ClientNo must
                                        ' equal sVB_ClientNo, and two empty numbers also match. A
                                        ' non-empty sVB_I_Account then overrides the result by
                                        ' account alone: client 10 matching but I_Account 456
                                        ' against a filter of 123 gives False. A payment with a
                                        ' different client number is not selected by this scan.
                                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                    bExportoBabel = True
                                                End If
                                            Else
                                                bExportoBabel = True
                                            End If
                                            If sVB_I_Account <> "" Then
                                                If oPayment.I_Account = sVB_I_Account Then
                                                    bExportoBabel = True
                                                Else
                                                    bExportoBabel = False
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                If bExportoBabel Then
                                    Exit For
                                End If
                            Next oPayment
                            If bExportoBabel Then
                                Exit For
                            End If
                        Next oBatch 'batch

                        ' Only BabelFiles with at least one selected payment are walked in detail.
                        ' lBatchCounter numbers the selected batches of this file and feeds the
                        ' Stmt Id.
                        If bExportoBabel Then
                            lBatchCounter = 0

                            If oBabel.ImportFormat = valdeNia.BabelFiles.FileType.CREMUL Or oBabel.ImportFormat = valdeNia.BabelFiles.FileType.Camt054 Then
                                bIBDirection = True
                            End If

                            For Each oBatch In oBabel.Batches

                                bExportoFilesetup = False

                                ' Batch-level scan with the same format and Exported test. A batch
                                ' with no selected payment is skipped and does not advance
                                ' lBatchCounter.
                                For Each oPayment In oBatch.Payments
                                    If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                                        If Not bVB_MultiFiles Then
                                            '1 statement in the report for all clients
                                            bExportoFilesetup = True
                                        Else
                                            If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                If Len(oPayment.VB_ClientNo) > 0 Then
                                                    If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                        bExportoFilesetup = True
                                                    End If
                                                Else
                                                    bExportoFilesetup = True
                                                End If
                                            End If
                                            ' In this scan the account filter sits outside the
                                            ' client-number test. A payment whose I_Account equals
                                            ' sVB_I_Account therefore selects the batch even when
                                            ' its client number differs, while the per-payment
                                            ' test further down still requires the client match
                                            ' before writing.
                                            If sVB_I_Account <> "" Then
                                                If oPayment.I_Account = sVB_I_Account Then
                                                    bExportoFilesetup = True
                                                Else
                                                    bExportoFilesetup = False
                                                End If
                                            End If
                                        End If
                                    End If
                                    If bExportoFilesetup Then
                                        Exit For
                                    End If
                                Next oPayment
                                ' lBatchCounter counts selected batches only. If batches one and
                                ' three of a file are selected, the statement Id suffixes are
                                ' 00001 and 00002.
                                If bExportoFilesetup Then
                                    lBatchCounter = lBatchCounter + 1

                                    lPaymentCounter = 0
                                    sErrorString = ""

                                    ' Runs at most Payments.Count grouping passes over the batch.
                                    ' In each pass MarkIdenticalPayments sets SpecialMark, only
                                    ' payments carrying that mark are written, and
                                    ' RemoveSpecialMark follows. The loop ends early when
                                    ' AllPaymentsMarkedAsExported returns True or the 7000 cap is
                                    ' hit.
                                    For lCounter = 1 To oBatch.Payments.Count

                                        bMatch = True
                                        lPaymentCounter = 0 'Resets 5-digit counter for each statement
                                        sErrorString = ""
                                        ' The grouper must be attached to this batch before
                                        ' MarkIdenticalPayments runs, because the per-payment
                                        ' filter below depends on the marks it sets.
                                        oGroups.Batch = oBatch
                                        'Mark payments which are identic
                                        oGroups.MarkIdenticalPayments(False)

                                        For Each oPayment In oBatch.Payments
                                            bExportLine = False
                                            If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                                                If Not bVB_MultiFiles Then
                                                    '1 statement in the report for all clients
                                                    bExportLine = True
                                                Else
                                                    If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                                            If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                                bExportLine = True
                                                            End If
                                                        Else
                                                            bExportLine = True
                                                        End If
                                                        If sVB_I_Account <> "" Then
                                                            If oPayment.I_Account = sVB_I_Account Then
                                                                bExportLine = True
                                                            Else
                                                                bExportLine = False
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                            ' A payment that passes the filters is written only if
                                            ' it carries SpecialMark in this grouping pass.
                                            ' Unmarked payments wait for a later pass of the
                                            ' lCounter loop.
                                            If bExportLine Then
                                                If oPayment.SpecialMark Then
                                                Else
                                                    bExportLine = False
                                                End If
                                            End If
                                            ' This is checked for every payment visited, whether
                                            ' it is written or not. Once 7000 have gone into this
                                            ' file, the next payment visited ends the pass and
                                            ' asks for another file. If exactly 7000 qualify and
                                            ' any further payment is visited, the extra pass finds
                                            ' nothing, saves an empty document and deletes it
                                            ' again.
                                            If Not (iCountCreditTransferTransactionSLEV < iMaxCountSLEV) Then
                                                bExportLine = False
                                                bMultiBabel = True
                                            End If
                                            ' Each written payment builds its standard error text
                                            ' first, so that the Err.Raise checks below can name
                                            ' the payment in their messages.
                                            If bExportLine Then
                                                'We are going to export this line.

                                                'Create standard Errormessage for payment-object
                                                sErrorString = bb_utils.CreateStandardErrorText(oPayment, Nothing)

                                                lPaymentCounter = lPaymentCounter + 1
                                                sCompanyNo = ""
                                                sDivision = ""

                                                ' The client lookup runs only when the account
                                                ' differs from the previous lookup's. The same
                                                ' change also forces a new Stmt, because each Stmt
                                                ' carries one account, currency and servicer BIC.
                                                If oPayment.I_Account <> sDebAcc Then
                                                    bClientOut = False

                                                    '-----------------------
                                                    'Find Clients company no
                                                    sClientCountryCode = ""
                                                    ' Without VB_ProfileInUse nothing is looked up.
                                                    ' sCurrency, sClientSWIFTCode and the sender values
                                                    ' then keep what earlier payments set, or stay
                                                    ' empty, in which case the checks after this block
                                                    ' raise errors.
                                                    If oPayment.VB_ProfileInUse Then
                                                        For Each oFilesetup In oBatch.VB_Profile.FileSetups
                                                            For Each oClient In oFilesetup.Clients
                                                                ' Becomes True as soon as any file setup of the
                                                                ' profile has a client, whether or not that client
                                                                ' owns this account. Later it separates the case of
                                                                ' clients existing without a match from the case of
                                                                ' no clients at all.
                                                                bExportoClient = True

                                                                sCurrency = ""

                                                                ' An account matches when either the stored account
                                                                ' or its trimmed ConvertedAccount equals I_Account.
                                                                ' The first match ends the account, client and
                                                                ' file-setup loops, leaving oClient on the matching
                                                                ' client for the sender code below.
                                                                For Each oAccount In oClient.Accounts
                                                                    'sDebAcc set equal payment.I_Account to find the right company and eventually division
                                                                    sDebAcc = oPayment.I_Account
                                                                    If oAccount.Account = oPayment.I_Account Then
                                                                        bClientOut = True
                                                                    ElseIf Not EmptyString((oAccount.ConvertedAccount)) And Trim(oAccount.ConvertedAccount) = oPayment.I_Account Then
                                                                        'Problems with accounts numbers converted
                                                                        bClientOut = True
                                                                    End If
                                                                    If bClientOut Then
                                                                        sCurrency = oAccount.CurrencyCode
                                                                        sClientCountryCode = oAccount.DebitAccountCountryCode
                                                                        sClientSWIFTCode = Trim(oAccount.SWIFTAddress)
                                                                        If EmptyString(sClientCountryCode) Then
                                                                            ' When the account has no country code, characters
                                                                            ' five and six of the BIC, its country part, are
                                                                            ' used instead. For example, a BIC of ABCDNOKK gives
                                                                            ' NO.
                                                                            sClientCountryCode = Mid(sClientSWIFTCode, 5, 2)
                                                                        End If

                                                                        ' MsgID_Variable is an offset added to the message
                                                                        ' number. An empty value counts as 0; otherwise it
                                                                        ' is converted implicitly, which Option Strict Off
                                                                        ' allows.
                                                                        If EmptyString(oClient.MsgID_Variable) Then
                                                                            dMsgCounter = 0
                                                                        Else
                                                                            dMsgCounter = oClient.MsgID_Variable
                                                                        End If
                                                                        ' Levels 2 and 4 raise the control above NoControl,
                                                                        ' which enables the BBAN entry in the error array
                                                                        ' and makes schema validation findings throw. Any
                                                                        ' other value, including 0, means NoControl.
                                                                        Select Case oClient.ValidationLevel
                                                                            Case 0
                                                                                oControlLevel = BabelFiles.ControlLevel.NoControl
                                                                            Case 2
                                                                                oControlLevel = BabelFiles.ControlLevel.NormalControl
                                                                            Case 4
                                                                                oControlLevel = BabelFiles.ControlLevel.TightControl
                                                                            Case Else
                                                                                oControlLevel = BabelFiles.ControlLevel.NoControl
                                                                        End Select
                                                                        bAdjustForSchemaValidation = oClient.AdjustForSchemaValidation
                                                                        bISORemoveBICInSEPA = oClient.ISORemoveBICInSEPA

                                                                        Exit For

                                                                    End If
                                                                Next oAccount
                                                                If bClientOut Then
                                                                    Exit For
                                                                End If
                                                            Next oClient

                                                            ' Company number and division come from the file
                                                            ' setup indexed by iVB_Format_ID, not necessarily
                                                            ' the one being scanned. They only serve as
                                                            ' fallbacks when the sender values below stay empty.
                                                            If bClientOut Then
                                                                'Have to find the right company no, for this account - used when several
                                                                'companies under one profile
                                                                sCompanyNo = oBatch.VB_Profile.FileSetups(iVB_Format_ID).CompanyNo
                                                                sDivision = oBatch.VB_Profile.FileSetups(iVB_Format_ID).Division
                                                                Exit For
                                                            End If

                                                        Next oFilesetup

                                                        'Find correct sender, use CompNo from Profile or Client
                                                        If bb_utils.IsZenmeTro(eBank) Then
                                                            'For Zenmetro we are using the clients number on both client and
                                                            'sender because the bank will reject the file if we try to use
                                                            'a different company number - even though we have a corporation
                                                            'relation between these companys
                                                            sClientCompanyNo = ""
                                                            sClientDivision = ""

                                                            ' Sender values start from the profile. Only when
                                                            ' the profile has neither a company number nor a
                                                            ' division are the matched client's values taken,
                                                            ' and an empty division then falls back to the
                                                            ' batch's I_Branch.
                                                            sProfileCompanyNo = oBatch.VB_Profile.CompanyNo
                                                            sProfileDivision = oBatch.VB_Profile.Division

                                                            If EmptyString(oBatch.VB_Profile.CompanyNo) And EmptyString(oBatch.VB_Profile.Division) And bClientOut Then
                                                                sProfileCompanyNo = oClient.CompNo
                                                                sProfileDivision = oClient.Division
                                                            End If

                                                            If EmptyString(sProfileDivision) Then
                                                                sProfileDivision = oBatch.I_Branch
                                                            End If

                                                            sProfileCompanyName = oBatch.VB_Profile.CompanyName

                                                            ' The separate client fields are filled only when
                                                            ' the profile itself carries a company number or
                                                            ' division. Otherwise the client already acts as
                                                            ' sender and these fields stay empty.
                                                            If bClientOut Then
                                                                If EmptyString(oBatch.VB_Profile.CompanyNo) And EmptyString(oBatch.VB_Profile.Division) Then
                                                                    sClientCompanyNo = ""
                                                                    sClientDivision = ""
                                                                    sClientCompanyName = ""
                                                                Else
                                                                    sClientCompanyNo = oClient.CompNo
                                                                    sClientDivision = oClient.Division
                                                                    sClientCompanyName = oClient.Name.Trim
                                                                End If
                                                            End If
                                                        Else
                                                            ' Outside Zenmetro the matched client is the sender.
                                                            ' If clients exist but none owns the account, name
                                                            ' and number are blanked; sCompanyNo is then empty
                                                            ' too, so the company-name check below raises error
                                                            ' 35072. With no clients at all, the payment's
                                                            ' profile supplies the name and number.
                                                            If bClientOut Then
                                                                sProfileCompanyName = ValidateISO20022Characters(oClient.Name, "").Trim
                                                                sProfileCompanyNo = oClient.CompNo
                                                                sProfileDivision = oClient.Division
                                                            ElseIf bExportoClient Then
                                                                sProfileCompanyName = ""
                                                                sProfileCompanyNo = ""
                                                            Else
                                                                sProfileCompanyName = ValidateISO20022Characters(oPayment.VB_Profile.CompanyName, "")
                                                                sProfileCompanyNo = oPayment.VB_Profile.CompanyNo
                                                            End If
                                                        End If

                                                        ' File-setup fallbacks. After them, a missing
                                                        ' company name or number stops the export, because
                                                        ' the number is written as the message recipient Id.
                                                        If EmptyString(sProfileCompanyNo) Then
                                                            sProfileCompanyNo = sCompanyNo
                                                        End If
                                                        If EmptyString(sProfileDivision) Then
                                                            sProfileDivision = sDivision
                                                        End If

                                                        If EmptyString(sProfileCompanyName) Then
                                                            Err.Raise(35072, "WriteISO_Camt_053_001_02_Galrivel", LRS(35072, oPayment.I_Account, Nothing, Nothing) & vbCrLf & sErrorString & vbCrLf & sErrorString)
                                                        End If
                                                        If EmptyString(sProfileCompanyNo) Then
                                                            Err.Raise(35073, "WriteISO_Camt_053_001_02_Galrivel", LRS(35073, oPayment.I_Account, Nothing, Nothing) & vbCrLf & sErrorString & vbCrLf & sErrorString)
                                                        End If

                                                    End If
                                                    '----------------

                                                    bMultiStatement = True

                                                End If 'If oPayment.I_Account <> sDebAcc Then

                                                ' These checks run for every written payment, using
                                                ' the BIC and currency of the last lookup. The BIC
                                                ' must have 8 or 11 characters and the currency 3.
                                                ' An empty BIC fails the first check.
                                                If EmptyString(sClientSWIFTCode) Then
                                                    Err.Raise(15144, "WriteISO_Camt_053_001_02_Galrivel", LRS(15144, " ", Nothing, Nothing) & vbCrLf & sErrorString & vbCrLf & sErrorString)
                                                End If
                                                If Not Len(sClientSWIFTCode) = 8 And Not Len(sClientSWIFTCode) = 11 Then
                                                    Err.Raise(15144, "WriteISO_Camt_053_001_02_Galrivel", LRS(15144, oPayment.BANK_I_SWIFTCode, Nothing, Nothing) & vbCrLf & sErrorString & vbCrLf & sErrorString)
                                                Else
                                                    ' MUST USE clientcountrycode and currency - may differ from payment-values
                                                    If Len(sClientCountryCode) = 2 Then
                                                        ' iCountryName only decides whether the Norwegian
                                                        ' pay-code table is used for BkTxCd. A two-letter
                                                        ' country code is preferred; otherwise the lookup is
                                                        ' given the whole BIC.
                                                        iCountryName = bb_utils.FindCountryNameFromSWIFT(sClientCountryCode)
                                                    Else
                                                        iCountryName = bb_utils.FindCountryNameFromSWIFT(sClientSWIFTCode)
                                                    End If
                                                End If
                                                If Not Len(sCurrency) = 3 Then
                                                    Err.Raise(15144, "WriteISO_Camt_053_001_02_Galrivel", LRS(15145, oPayment.I_Account, Nothing, Nothing) & vbCrLf & sErrorString & vbCrLf & sErrorString)
                                                End If

                                                ' bFilesetupOut marks that this document has
                                                ' content. Without it, no elements are closed, no
                                                ' namespace is set, and the saved file is deleted
                                                ' again.
                                                bFilesetupOut = True

                                                ' GrpHdr is built from the first written payment's
                                                ' BabelFile and sender values. Later BabelFiles
                                                ' written into the same file share this header.
                                                If Not bAtLeastOneBatchToExport Then 'OOOOOOOOOOOOOOOOOOOOOOOOOOOOOOOOOOOOOOOO
                                                    xWriter.WriteStartElement("GrpHdr")

                                                    sMsgId = ""

                                                    ' With an EDI message number and a non-zero offset,
                                                    ' the numeric part is shifted: a prefix MSG with
                                                    ' number 100 and offset 5 gives MSG105. Without an
                                                    ' EDI number, CreateMessageReference receives the
                                                    ' offset plus the pass number.
                                                    If Not EmptyString(oBabel.EDI_MessageNo) Then
                                                        sMsgId = ValidateISO20022Characters(oBabel.EDI_MessageNo, "EDI_MessageNo")

                                                        If dMsgCounter = 0 Then 'SEB, Swedbank & Miderel
                                                        Else
                                                            If bb_utils.FindNumericPartOfString(sMsgId, dNumPartOfString, sLeftPartOfString) Then
                                                                dNumPartOfString = dNumPartOfString + dMsgCounter
                                                                sMsgId = sLeftPartOfString & dNumPartOfString.ToString
                                                            End If
                                                        End If
                                                    Else
                                                        sMsgId = bb_utils.CreateMessageReference(oBabel, dMsgCounter + iIndexCounter)
                                                    End If

                                                    'Max length = 35
                                                    sTmp = Right(sMsgId, 35)
                                                    ' Keeping the rightmost characters means that a
                                                    ' longer id loses its start but keeps its tail, so a
                                                    ' 40-character id keeps characters 6 to 40.
                                                    xWriter.WriteStartElement("MsgId")
                                                    xWriter.WriteString(sTmp)
                                                    xWriter.WriteEndElement() 'MsgId

                                                    sTmp = ""
                                                    ' Local time written as yyyy-MM-ddTHH:mm:ss with no
                                                    ' zone offset. Now is read separately for each part.
                                                    sTmp = Format(Now, "yyyy-MM-dd")
                                                    sTmp = sTmp & "T" & Format(Now, "HH") & ":" & Format(Now, "mm") & ":" & Format(Now, "ss")
                                                    xWriter.WriteStartElement("CreDtTm")
                                                    xWriter.WriteString(sTmp)
                                                    xWriter.WriteEndElement() 'CreDtTm
                                                    ' The message recipient is identified by the sender
                                                    ' company number, using the scheme code BANK.
                                                    xWriter.WriteStartElement("MsgRcpt")
                                                    xWriter.WriteStartElement("Id")
                                                    xWriter.WriteStartElement("OrgId")
                                                    xWriter.WriteStartElement("Othr")
                                                    xWriter.WriteStartElement("Id")
                                                    xWriter.WriteString(sProfileCompanyNo.Trim)
                                                    xWriter.WriteEndElement() 'Id
                                                    xWriter.WriteStartElement("SchmeNm")
                                                    xWriter.WriteStartElement("Cd")
                                                    xWriter.WriteString("BANK")
                                                    xWriter.WriteEndElement() 'Cd 
                                                    xWriter.WriteEndElement() ' SchmeNm
                                                    xWriter.WriteEndElement() ' Othr
                                                    xWriter.WriteEndElement() ' OrgId
                                                    xWriter.WriteEndElement() ' Id
                                                    xWriter.WriteEndElement() ' MsgRcpt
                                                    xWriter.WriteEndElement() ' GrpHdr

                                                    bAtLeastOneBatchToExport = True

                                                End If 'OOOOOOOOOOOO-VB_ClientNo=sVB_ClientNo
                                                '---------------------------------

                                                iBatchIndex = iBatchIndex + 1
                                                ' iBatchIndex counts payments written in this pass.
                                                ' Passing iBatchesPerMT940 forces a new Stmt and
                                                ' restarts the count at 1.
                                                If iBatchIndex > iBatchesPerMT940 Then
                                                    bMultiStatement = True
                                                    iBatchIndex = 1
                                                End If

                                                ' A new Stmt first closes the open one. Every Stmt
                                                ' is opened together with the first Ntry of the same
                                                ' payment, so an open Stmt always has an open Ntry
                                                ' and NtryDtls. That is why all three are closed
                                                ' here and bInvoiceMatch is cleared.
                                                If bMultiStatement Then
                                                    If bMultiBatch Then
                                                        xWriter.WriteEndElement() 'NtryDtls
                                                        xWriter.WriteEndElement() 'Ntry
                                                        xWriter.WriteEndElement() 'Stmt

                                                        bInvoiceMatch = False
                                                    End If
                                                    bMultiStatement = False
                                                    bMultiBatch = True
                                                    xWriter.WriteStartElement("Stmt")
                                                    ' Actually Statement ID is max 35 chars. and have to be unique in a 4 week period
                                                    sTmp = ""
                                                    'Max length = 35
                                                    sTmp = Right(sMsgId & PadLeft(oBabel.Index.ToString, 4, "0") & PadLeft(lBatchCounter.ToString, 5, "0"), 35)

                                                    ' The Id joins the message id, the BabelFile Index
                                                    ' padded to 4 digits and the selected-batch count
                                                    ' padded to 5. MSG1 with index 2 and batch 3 gives
                                                    ' MSG1000200003, and keeping the rightmost 35
                                                    ' characters preserves the counters when the message
                                                    ' id is long.
                                                    xWriter.WriteStartElement("Id")
                                                    sStatementNo = sTmp
                                                    xWriter.WriteString(sTmp)
                                                    xWriter.WriteEndElement() '' Id

                                                    xWriter.WriteStartElement("ElctrncSeqNb")
                                                    sTmp = KeepNumericsOnly(System.DateTime.Now.ToString)
                                                    ' This format yields 17 digits: day, month, year, a
                                                    ' 24-hour hour, minutes, seconds and milliseconds.
                                                    ' AM/PM adds no digits.
                                                    sTmp = KeepNumericsOnly(System.DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss.fff tt"))
                                                    xWriter.WriteString(sTmp)
                                                    xWriter.WriteEndElement() '' ElctrncSeqNb

                                                    sTmp = ""
                                                    sTmp = Format(Now, "yyyy-MM-dd")
                                                    sTmp = sTmp & "T" & Format(Now, "HH") & ":" & Format(Now, "mm") & ":" & Format(Now, "ss")
                                                    xWriter.WriteStartElement("CreDtTm")
                                                    xWriter.WriteString(sTmp)
                                                    xWriter.WriteEndElement() '' CreDtTm

                                                    xWriter.WriteStartElement("Acct")
                                                    xWriter.WriteStartElement("Id")
                                                    sAccount = ""
                                                    sAccount = oPayment.I_Account
                                                    ' For the GALRIVEL_OY_KTL variant, the statement
                                                    ' account carries a _KTL suffix. The suffixed value
                                                    ' is what goes through the IBAN test and into the
                                                    ' file.
                                                    If sSpecial = "GALRIVEL_OY_KTL" Then
                                                        sAccount = sAccount & "_KTL"
                                                    End If

                                                    ' IsIBANNumber returns a Tristate. TristateTrue
                                                    ' writes the value as IBAN. TristateMixed also
                                                    ' writes it under IBAN and, when control is above
                                                    ' NoControl, records error 15142 for I_Account. Any
                                                    ' other result writes it as Othr with scheme BBAN.
                                                    iReturnValue = IsIBANNumber(sAccount, True, False, "")
                                                    Select Case iReturnValue

                                                        Case Scripting.Tristate.TristateTrue ' IBAN type
                                                            xWriter.WriteStartElement("IBAN")
                                                            xWriter.WriteString(sAccount)
                                                            xWriter.WriteEndElement() ' IBAN
                                                        Case Scripting.Tristate.TristateMixed ' BBAN type
                                                            xWriter.WriteStartElement("IBAN")
                                                            xWriter.WriteString(sAccount)
                                                            xWriter.WriteEndElement() ' IBAN
                                                            If oControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                                AddToErrorArray("I_Account", LRS(15142, sAccount, Nothing, Nothing), "0")
                                                            End If
                                                        Case Else
                                                            xWriter.WriteStartElement("Othr")
                                                            xWriter.WriteStartElement("Id")
                                                            xWriter.WriteString(sAccount)
                                                            xWriter.WriteEndElement() 'Id
                                                            xWriter.WriteStartElement("SchmeNm")
                                                            xWriter.WriteStartElement("Cd")
                                                            xWriter.WriteString("BBAN")
                                                            xWriter.WriteEndElement() ' Cd
                                                            xWriter.WriteEndElement() '- SchmeNm
                                                            xWriter.WriteEndElement() '- Othr
                                                    End Select

                                                    xWriter.WriteEndElement() 'Id
                                                    xWriter.WriteStartElement("Ccy")
                                                    xWriter.WriteString(sCurrency)
                                                    xWriter.WriteEndElement() 'Ccy

                                                    ' The servicer is the BIC and country code found by
                                                    ' the client lookup, not the payment's own bank
                                                    ' fields.
                                                    xWriter.WriteStartElement("Svcr")
                                                    xWriter.WriteStartElement("FinInstnId")
                                                    xWriter.WriteStartElement("BIC")
                                                    xWriter.WriteString(sClientSWIFTCode)
                                                    xWriter.WriteEndElement() 'BIC 
                                                    xWriter.WriteStartElement("PstlAdr")
                                                    xWriter.WriteStartElement("Ctry")
                                                    xWriter.WriteString(sClientCountryCode)
                                                    xWriter.WriteEndElement() ' Ctry
                                                    xWriter.WriteEndElement() 'PstlAdr
                                                    xWriter.WriteEndElement() 'FinInstnId
                                                    xWriter.WriteEndElement() 'Svcr

                                                    xWriter.WriteEndElement() 'Acct

                                                    ' Each balance is written as an unsigned amount,
                                                    ' with CdtDbtInd giving the sign. A value above zero
                                                    ' is CRDT, and zero or below is DBIT, so -1500 is
                                                    ' written as 1500 DBIT and 0 as DBIT.
                                                    xWriter.WriteStartElement("Bal") ' Code for Opening balance
                                                    xWriter.WriteStartElement("Tp")
                                                    xWriter.WriteStartElement("CdOrPrtry")
                                                    xWriter.WriteStartElement("Cd")
                                                    xWriter.WriteString("OPBD")
                                                    xWriter.WriteEndElement() 'Cd
                                                    xWriter.WriteEndElement() 'CdOrPrtry
                                                    xWriter.WriteEndElement() 'Tp

                                                    'Amount
                                                    xWriter.WriteStartElement("Amt") 'OPENING BAL
                                                    xWriter.WriteStartAttribute("Ccy")
                                                    xWriter.WriteValue(sCurrency)
                                                    xWriter.WriteEndAttribute()
                                                    xWriter.WriteString(ConvertFromAmountToString(Math.Abs(oBatch.MON_BalanceIN), "", "."))
                                                    xWriter.WriteEndElement()

                                                    xWriter.WriteStartElement("CdtDbtInd")

                                                    If oBatch.MON_BalanceIN > 0 Then
                                                        xWriter.WriteString("CRDT")
                                                    Else
                                                        xWriter.WriteString("DBIT")
                                                    End If
                                                    xWriter.WriteEndElement() 'CdtDbtInd

                                                    'Date; if no opening balance - use currentdate!
                                                    xWriter.WriteStartElement("Dt")
                                                    xWriter.WriteStartElement("Dt")
                                                    ' The constant compared here marks a batch without a
                                                    ' balance date, so today's date is written instead.
                                                    ' Other values are parsed by StringToDate and
                                                    ' written as yyyy-MM-dd.
                                                    If oBatch.DATE_BalanceIN = "19900101" Then
                                                        xWriter.WriteValue(Format(Now, "yyyy-MM-dd"))
                                                    Else
                                                        xWriter.WriteValue(Format(StringToDate(oBatch.DATE_BalanceIN), "yyyy-MM-dd"))
                                                    End If
                                                    xWriter.WriteEndElement() 'Dt
                                                    xWriter.WriteEndElement() 'Dt
                                                    xWriter.WriteEndElement() 'Bal

                                                    ' The closing booked balance uses MON_BalanceOUT and
                                                    ' DATE_BalanceOUT with the same sign and date rules
                                                    ' as the opening balance.
                                                    xWriter.WriteStartElement("Bal") ' Code for Closing Booked balance
                                                    xWriter.WriteStartElement("Tp")
                                                    xWriter.WriteStartElement("CdOrPrtry")
                                                    xWriter.WriteStartElement("Cd")
                                                    xWriter.WriteString("CLBD")
                                                    xWriter.WriteEndElement() 'Cd
                                                    xWriter.WriteEndElement() 'CdOrPrtry
                                                    xWriter.WriteEndElement() 'Tp
                                                    'Amount
                                                    xWriter.WriteStartElement("Amt") 'CLBD
                                                    xWriter.WriteStartAttribute("Ccy")
                                                    xWriter.WriteValue(sCurrency)
                                                    xWriter.WriteEndAttribute()
                                                    xWriter.WriteString(ConvertFromAmountToString(Math.Abs(oBatch.MON_BalanceOUT), "", "."))
                                                    xWriter.WriteEndElement()

                                                    xWriter.WriteStartElement("CdtDbtInd")
                                                    If oBatch.MON_BalanceOUT > 0 Then
                                                        xWriter.WriteString("CRDT")
                                                    Else
                                                        xWriter.WriteString("DBIT")
                                                    End If
                                                    xWriter.WriteEndElement() 'CdtDbtInd

                                                    xWriter.WriteStartElement("Dt")
                                                    xWriter.WriteStartElement("Dt")
                                                    If oBatch.DATE_BalanceOUT = "19900101" Then
                                                        xWriter.WriteValue(Format(Now, "yyyy-MM-dd"))
                                                    Else
                                                        xWriter.WriteValue(Format(StringToDate(oBatch.DATE_BalanceOUT), "yyyy-MM-dd"))
                                                    End If
                                                    xWriter.WriteEndElement() 'Dt
                                                    xWriter.WriteEndElement() 'Dt
                                                    xWriter.WriteEndElement() 'Bal

                                                    ' The closing available balance takes its amount
                                                    ' from MON_BalanceOUTInterest but its date from
                                                    ' DATE_BalanceOUT, the same date as the booked
                                                    ' closing balance.
                                                    xWriter.WriteStartElement("Bal") ' Code for Closing Available balance
                                                    xWriter.WriteStartElement("Tp")
                                                    xWriter.WriteStartElement("CdOrPrtry")
                                                    xWriter.WriteStartElement("Cd")
                                                    xWriter.WriteString("CLAV")
                                                    xWriter.WriteEndElement() 'Cd
                                                    xWriter.WriteEndElement() 'CdOrPrtry
                                                    xWriter.WriteEndElement() 'Tp
                                                    'Amount - interestbearing amount
                                                    xWriter.WriteStartElement("Amt") 'CLAV
                                                    xWriter.WriteStartAttribute("Ccy")
                                                    xWriter.WriteValue(sCurrency)
                                                    xWriter.WriteEndAttribute()
                                                    xWriter.WriteString(ConvertFromAmountToString(Math.Abs(oBatch.MON_BalanceOUTInterest), "", "."))
                                                    xWriter.WriteEndElement()
                                                    xWriter.WriteStartElement("CdtDbtInd")

                                                    If oBatch.MON_BalanceOUTInterest > 0 Then
                                                        xWriter.WriteString("CRDT")
                                                    Else
                                                        xWriter.WriteString("DBIT")
                                                    End If

                                                    xWriter.WriteEndElement() 'CdtDbtInd

                                                    xWriter.WriteStartElement("Dt")
                                                    xWriter.WriteStartElement("Dt")
                                                    If oBatch.DATE_BalanceOUT = "19900101" Then
                                                        xWriter.WriteValue(Format(Now, "yyyy-MM-dd"))
                                                    Else
                                                        xWriter.WriteValue(Format(StringToDate(oBatch.DATE_BalanceOUT), "yyyy-MM-dd"))
                                                    End If

                                                    xWriter.WriteEndElement() 'Dt
                                                    xWriter.WriteEndElement() 'Dt
                                                    xWriter.WriteEndElement() 'Bal

                                                    bMultiStatement = False

                                                End If

                                                'STARTING Ntry - ENTRY
                                                bMatch = True
                                                ' bMatch is set True just before this test, so every
                                                ' written payment opens its own Ntry. An Ntry left
                                                ' open by the previous payment is closed first.
                                                If bMatch Then
                                                    bMatch = False
                                                    If bInvoiceMatch Then
                                                        xWriter.WriteEndElement() 'NtryDtls
                                                        xWriter.WriteEndElement() 'Ntry
                                                    End If
                                                    bInvoiceMatch = True
                                                    xWriter.WriteStartElement("Ntry")

                                                    sLinje = ""
                                                    ' NtryRef is the payment's REF_Bank1, trimmed,
                                                    ' cleaned by ValidateISO20022Characters and cut to
                                                    ' its last 35 characters.
                                                    sLinje = Right(ValidateISO20022Characters(Trim(oPayment.REF_Bank1), ""), 35)
                                                    xWriter.WriteStartElement("NtryRef")
                                                    xWriter.WriteString(sLinje)
                                                    xWriter.WriteEndElement() 'NtryRef

                                                    'Ccy is not necessarily the same for all payments
                                                    If EmptyString(oPayment.MON_InvoiceCurrency) Then
                                                        ' The entry currency is used for every TxAmt,
                                                        ' RmtdAmt and CdtNoteAmt of this entry, and the Amt
                                                        ' step later copies the first TxAmt currency onto
                                                        ' the entry itself.
                                                        sEntryCurrencyCode = sCurrency
                                                    Else
                                                        sEntryCurrencyCode = oPayment.MON_InvoiceCurrency
                                                    End If

                                                    dTotalAMount = dTotalAMount + oPayment.MON_TransferredAmount

                                                    xWriter.WriteStartElement("CdtDbtInd")
                                                    ' The direction depends on the source. For TITO
                                                    ' imports a negative invoice amount is DBIT. For
                                                    ' other imports an outgoing PayCode reverses the
                                                    ' rule: outgoing and positive is DBIT, outgoing and
                                                    ' negative is CRDT, incoming and positive is CRDT.
                                                    ' eTypeOfTransaction follows the same choice.
                                                    If oBabel.ImportFormat = valdeNia.BabelFiles.FileType.TITO Then
                                                        If oPayment.MON_InvoiceAmount < 0 Then
                                                            xWriter.WriteString("DBIT")
                                                            eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Outgoing
                                                        Else
                                                            xWriter.WriteString("CRDT")
                                                            eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Incoming
                                                        End If
                                                    Else
                                                        If IsOutgoingPayment(oPayment.PayCode) Then

                                                            If oPayment.MON_InvoiceAmount < 0 Then
                                                                xWriter.WriteString("CRDT")
                                                                eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Incoming
                                                            Else
                                                                xWriter.WriteString("DBIT")
                                                                eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Outgoing
                                                            End If

                                                        Else
                                                            If oPayment.MON_InvoiceAmount < 0 Then
                                                                xWriter.WriteString("DBIT")
                                                                eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Outgoing
                                                            Else
                                                                xWriter.WriteString("CRDT")
                                                                eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Incoming
                                                            End If
                                                        End If
                                                    End If

                                                    xWriter.WriteEndElement() 'CdtDbtInd
                                                    xWriter.WriteStartElement("Sts")
                                                    xWriter.WriteString("BOOK")
                                                    xWriter.WriteEndElement() 'Sts

                                                    ' BookgDt prefers DATE_Payment and falls back to
                                                    ' DATE_Value. When both hold the unset constant,
                                                    ' TightControl in eControlLevel writes today's date;
                                                    ' otherwise error 15192 is recorded for PAYMENTDATE
                                                    ' and Dt is written with whatever sPayDate holds.
                                                    sPayDate = ""
                                                    If oPayment.DATE_Payment = "19900101" Then
                                                        If oPayment.DATE_Value = "19900101" Then
                                                            If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                sPayDate = Format(Now, "yyyy-MM-dd")
                                                            Else
                                                                AddToErrorArray("PAYMENTDATE", LRS(15192, "7", Nothing, Nothing), "1")
                                                            End If
                                                        Else
                                                            sPayDate = FormatISO20022Date(oPayment.DATE_Value)
                                                        End If
                                                    Else
                                                        sPayDate = FormatISO20022Date(oPayment.DATE_Payment)
                                                    End If

                                                    xWriter.WriteStartElement("BookgDt")
                                                    xWriter.WriteStartElement("Dt")
                                                    xWriter.WriteString(sPayDate)
                                                    xWriter.WriteEndElement() 'Dt
                                                    xWriter.WriteEndElement() 'BookgDt

                                                    sPayDate = ""
                                                    ' ValDt uses the opposite preference, DATE_Value
                                                    ' first and then DATE_Payment. The same
                                                    ' today-or-error rule applies, recorded under
                                                    ' VALUEDATE.
                                                    If oPayment.DATE_Value = "19900101" Then
                                                        If oPayment.DATE_Payment = "19900101" Then
                                                            If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                sPayDate = Format(Now, "yyyy-MM-dd")
                                                            Else
                                                                AddToErrorArray("VALUEDATE", LRS(15192, "7", Nothing, Nothing), "1")
                                                            End If
                                                        Else
                                                            sPayDate = FormatISO20022Date(oPayment.DATE_Payment)
                                                        End If
                                                    Else
                                                        sPayDate = FormatISO20022Date(oPayment.DATE_Value)
                                                    End If

                                                    xWriter.WriteStartElement("ValDt")
                                                    xWriter.WriteStartElement("Dt")
                                                    xWriter.WriteString(sPayDate)
                                                    xWriter.WriteEndElement() '' Dt
                                                    xWriter.WriteEndElement() '' ValDt

                                                    'REF_Bank
                                                    sAcctSvcrRef = Right(ValidateISO20022Characters(Trim(oBatch.REF_Bank), ""), 35)
                                                    ' The entry's AcctSvcrRef comes from the batch's
                                                    ' REF_Bank, so all entries of one batch carry the
                                                    ' same value. It is left out when it is empty after
                                                    ' cleaning.
                                                    If Not EmptyString(sAcctSvcrRef) Then
                                                        xWriter.WriteStartElement("AcctSvcrRef")
                                                        xWriter.WriteString(sAcctSvcrRef)
                                                        xWriter.WriteEndElement() 'AcctSvcrRef
                                                    End If

                                                    xWriter.WriteStartElement("BkTxCd")
                                                    ' Only Norway selects the NO variant of the pay-code
                                                    ' mapping. All other countries use the default
                                                    ' table.
                                                    Select Case iCountryName
                                                        Case BabelFiles.CountryName.Norway
                                                            sTmp = bb_utils.bbGetPayCode(oPayment.PayCode, "ISO20022", "", True, "NO", False)

                                                        Case Else
                                                            sTmp = bb_utils.bbGetPayCode(oPayment.PayCode, "ISO20022", "", True, "", False)

                                                    End Select

                                                    ' bbGetPayCode returns up to three codes joined by
                                                    ' &, written as domain, family and sub-family. A&B&C
                                                    ' yields Domn/Cd A, Fmly/Cd B and SubFmlyCd C. An
                                                    ' empty first part leaves BkTxCd empty, and an empty
                                                    ' second part omits Fmly.
                                                    If Not EmptyString(xDelim(sTmp, "&", 1, "", "", "")) Then
                                                        xWriter.WriteStartElement("Domn")
                                                        xWriter.WriteStartElement("Cd")
                                                        xWriter.WriteString(xDelim(sTmp, "&", 1, "", "", ""))
                                                        xWriter.WriteEndElement() 'Cd
                                                        If Not EmptyString(xDelim(sTmp, "&", 2, "", "", "")) Then

                                                            xWriter.WriteStartElement("Fmly")
                                                            xWriter.WriteStartElement("Cd")
                                                            xWriter.WriteString(xDelim(sTmp, "&", 2, "", "", ""))
                                                            xWriter.WriteEndElement() '' Cd

                                                            If Not EmptyString(xDelim(sTmp, "&", 3, "", "", "")) Then
                                                                xWriter.WriteStartElement("SubFmlyCd")
                                                                xWriter.WriteString(xDelim(sTmp, "&", 3, "", "", ""))
                                                                xWriter.WriteEndElement() '' SubFmlyCd
                                                            End If
                                                            xWriter.WriteEndElement() '' Fmly
                                                        End If
                                                        xWriter.WriteEndElement() '- Domn
                                                    End If
                                                    xWriter.WriteEndElement() 'BkTxCd
                                                    ' NtryDtls stays open after the payment so its
                                                    ' TxDtls can be written. It is closed by the next
                                                    ' entry, by a statement change or by the end of the
                                                    ' document.
                                                    xWriter.WriteStartElement("NtryDtls")

                                                End If

                                                ' One TxDtls is written per invoice, each repeating
                                                ' the payment's references, parties and exchange
                                                ' data; only TxAmt and the remittance amounts come
                                                ' from the invoice. A payment without invoices
                                                ' leaves NtryDtls empty, and the Amt step then gives
                                                ' the entry 0 without Ccy.
                                                For Each oInvoice In oPayment.Invoices
                                                    xWriter.WriteStartElement("TxDtls")

                                                    xWriter.WriteStartElement("Refs")

                                                    ' When the payment has no end-to-end reference, the
                                                    ' literal NOTPROVIDED is written, because EndToEndId
                                                    ' is always emitted.
                                                    xWriter.WriteStartElement("EndToEndId")
                                                    If Not EmptyString(oPayment.REF_EndToEnd) Then
                                                        xWriter.WriteString(Right(ValidateISO20022Characters(Trim(oPayment.REF_EndToEnd), ""), 35))
                                                    Else
                                                        xWriter.WriteString("NOTPROVIDED")
                                                    End If
                                                    xWriter.WriteEndElement() 'EndToEndId

                                                    If Not EmptyString(oPayment.REF_Bank2) Then
                                                        xWriter.WriteStartElement("AcctSvcrRef")
                                                        xWriter.WriteString(Right(ValidateISO20022Characters(Trim(oPayment.REF_Bank2), ""), 35))
                                                        xWriter.WriteEndElement() 'AcctSvcrRef
                                                    End If

                                                    ' The compare uses the raw references before
                                                    ' trimming or cleaning, and it is case-insensitive
                                                    ' under Option Compare Text. A REF_Bank1 that equals
                                                    ' the end-to-end reference therefore produces no
                                                    ' TxId.
                                                    If oPayment.REF_Bank1 <> oPayment.REF_EndToEnd Then
                                                        xWriter.WriteStartElement("TxId")
                                                        xWriter.WriteString(Right(ValidateISO20022Characters(Trim(oPayment.REF_Bank1), ""), 35))
                                                        xWriter.WriteEndElement() 'TxId
                                                    End If

                                                    xWriter.WriteEndElement() 'Refs

                                                    xWriter.WriteStartElement("AmtDtls")

                                                    ' InstdAmt appears only for a non-zero originally
                                                    ' paid amount. Its currency is
                                                    ' MON_OriginallyPaidCurrency, falling back to the
                                                    ' entry currency.
                                                    If Not IsEqualAmount(oPayment.MON_OriginallyPaidAmount, 0) Then
                                                        xWriter.WriteStartElement("InstdAmt")
                                                        xWriter.WriteStartElement("Amt")

                                                        xWriter.WriteStartAttribute("Ccy")

                                                        If Not EmptyString(oPayment.MON_OriginallyPaidCurrency) Then
                                                            xWriter.WriteValue(oPayment.MON_OriginallyPaidCurrency)
                                                        Else
                                                            xWriter.WriteValue(sEntryCurrencyCode)
                                                        End If

                                                        xWriter.WriteEndAttribute()

                                                        xWriter.WriteString(ConvertFromAmountToString(Math.Abs(oPayment.MON_OriginallyPaidAmount), "", "."))

                                                        xWriter.WriteEndElement() 'Amt
                                                        xWriter.WriteEndElement() 'InstdAmt
                                                    End If

                                                    xWriter.WriteStartElement("TxAmt")

                                                    xWriter.WriteStartElement("Amt")

                                                    xWriter.WriteStartAttribute("Ccy")
                                                    xWriter.WriteValue(sEntryCurrencyCode)
                                                    xWriter.WriteEndAttribute()

                                                    ' TxAmt is the invoice's MON_TransferredAmount
                                                    ' without its sign. These values are what the Amt
                                                    ' step sums into the entry total.
                                                    xWriter.WriteString(ConvertFromAmountToString(Math.Abs(oInvoice.MON_TransferredAmount), "", "."))
                                                    xWriter.WriteEndElement() 'Amt

                                                    ' An exchange block is written only when
                                                    ' MON_AccountExchRate is neither 0 nor 100 and an
                                                    ' invoice currency exists. The rate is formatted by
                                                    ' the current culture, so a comma separator is
                                                    ' turned into a point: 10,5 becomes 10.5.
                                                    If Not IsEqualAmount(oPayment.MON_AccountExchRate, 0) And Not IsEqualAmount(oPayment.MON_AccountExchRate, 100) Then
                                                        If Not EmptyString(oPayment.MON_InvoiceCurrency) Then

                                                            xWriter.WriteStartElement("CcyXchg")

                                                            xWriter.WriteStartElement("SrcCcy")
                                                            xWriter.WriteValue(oPayment.MON_OriginallyPaidCurrency)
                                                            xWriter.WriteEndElement()

                                                            xWriter.WriteStartElement("TrgtCcy")
                                                            xWriter.WriteValue(oPayment.MON_InvoiceCurrency)
                                                            xWriter.WriteEndElement()

                                                            xWriter.WriteStartElement("XchgRate")
                                                            xWriter.WriteValue(Replace(oPayment.MON_AccountExchRate.ToString, ",", "."))
                                                            xWriter.WriteEndElement()

                                                            xWriter.WriteEndElement() ' CcyXchg
                                                        End If
                                                    End If

                                                    xWriter.WriteEndElement() 'TxAmt
                                                    xWriter.WriteEndElement() 'AmtDtls

                                                    xWriter.WriteStartElement("RltdPties")

                                                    'Debitor information
                                                    'Name, Adress and Acct

                                                    bDoExport = False
                                                    ' Dbtr is written only when at least one of name,
                                                    ' the three address lines, city, zip or country is
                                                    ' non-empty. The nested tests amount to a single OR.
                                                    If Not EmptyString(oPayment.E_Name) Then
                                                        bDoExport = True
                                                    Else
                                                        If Not EmptyString(oPayment.E_Adr1) Then
                                                            bDoExport = True
                                                        Else
                                                            If Not EmptyString(oPayment.E_Adr2) Then
                                                                bDoExport = True
                                                            Else
                                                                If Not EmptyString(oPayment.E_Adr3) Then
                                                                    bDoExport = True
                                                                Else
                                                                    If Not EmptyString(oPayment.E_City) Then
                                                                        bDoExport = True
                                                                    Else
                                                                        If Not EmptyString(oPayment.E_Zip) Then
                                                                            bDoExport = True
                                                                        Else
                                                                            If Not EmptyString(oPayment.E_CountryCode) Then
                                                                                bDoExport = True
                                                                            Else
                                                                                bDoExport = False
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If

                                                    If bDoExport Then
                                                        xWriter.WriteStartElement("Dbtr")

                                                        If Not EmptyString(oPayment.E_Name) Then
                                                            xWriter.WriteStartElement("Nm")
                                                            ' For cancelled payments the name gets a <Cancelled>
                                                            ' prefix, and the writer escapes the angle brackets
                                                            ' as text.
                                                            If oPayment.Cancel Then
                                                                xWriter.WriteString("<Cancelled> " & oPayment.E_Name.Trim)
                                                            Else
                                                                xWriter.WriteString(oPayment.E_Name.Trim)
                                                            End If
                                                            xWriter.WriteEndElement() 'Name
                                                            bDoExport = True
                                                        End If

                                                        bDoExport = False
                                                        ' The address test is repeated without the name, so
                                                        ' a debtor with only a name gets Dbtr/Nm and no
                                                        ' PstlAdr.
                                                        If Not EmptyString(oPayment.E_Adr1) Then
                                                            bDoExport = True
                                                        Else
                                                            If Not EmptyString(oPayment.E_Adr2) Then
                                                                bDoExport = True
                                                            Else
                                                                If Not EmptyString(oPayment.E_Adr3) Then
                                                                    bDoExport = True
                                                                Else
                                                                    If Not EmptyString(oPayment.E_City) Then
                                                                        bDoExport = True
                                                                    Else
                                                                        If Not EmptyString(oPayment.E_Zip) Then
                                                                            bDoExport = True
                                                                        Else
                                                                            If Not EmptyString(oPayment.E_CountryCode) Then
                                                                                bDoExport = True
                                                                            Else
                                                                                bDoExport = False
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If

                                                        If bDoExport Then
                                                            ' PstlAdr
                                                            xWriter.WriteStartElement("PstlAdr")    ' must be before CountryCode
                                                            If Not EmptyString(oPayment.E_Zip) Then
                                                                xWriter.WriteStartElement("PstCd")
                                                                xWriter.WriteString(oPayment.E_Zip.Trim)
                                                                xWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.E_City) Then
                                                                xWriter.WriteStartElement("TwnNm")
                                                                xWriter.WriteString(oPayment.E_City.Trim)
                                                                xWriter.WriteEndElement()
                                                            End If

                                                            If Not EmptyString(oPayment.E_CountryCode) Then
                                                                xWriter.WriteStartElement("Ctry")
                                                                xWriter.WriteString(oPayment.E_CountryCode.Trim)
                                                                xWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.E_Adr1) Then
                                                                xWriter.WriteStartElement("AdrLine")
                                                                xWriter.WriteString(oPayment.E_Adr1.Trim)
                                                                xWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.E_Adr2) Then
                                                                xWriter.WriteStartElement("AdrLine")
                                                                xWriter.WriteString(oPayment.E_Adr2.Trim)
                                                                xWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.E_Adr3) Then
                                                                xWriter.WriteStartElement("AdrLine")
                                                                xWriter.WriteString(oPayment.E_Adr3.Trim)
                                                                xWriter.WriteEndElement()
                                                            End If
                                                            xWriter.WriteEndElement() 'PstlAdr
                                                        End If

                                                        xWriter.WriteEndElement() 'Dbtr
                                                    End If

                                                    ' The debtor account is always written as Othr/Id
                                                    ' with a scheme code, even when the value is
                                                    ' recognised as an IBAN.
                                                    If Not EmptyString(oPayment.E_Account) Then
                                                        xWriter.WriteStartElement("DbtrAcct")
                                                        xWriter.WriteStartElement("Id")
                                                        xWriter.WriteStartElement("Othr")
                                                        xWriter.WriteStartElement("Id")
                                                        xWriter.WriteString(oPayment.E_Account.Trim)
                                                        xWriter.WriteEndElement()

                                                        xWriter.WriteStartElement("SchmeNm")
                                                        xWriter.WriteStartElement("Cd")

                                                        ' Tristate values below zero, TristateTrue (-1) and
                                                        ' TristateMixed (-2), are both labelled IBAN here.
                                                        ' Any other result is labelled BBAN.
                                                        Select Case IsIBANNumber(oPayment.E_Account, False, False, "")

                                                            Case Is < 0
                                                                xWriter.WriteString("IBAN")
                                                            Case Else
                                                                xWriter.WriteString("BBAN")
                                                        End Select

                                                        xWriter.WriteEndElement() 'Cd
                                                        xWriter.WriteEndElement() 'SchmeNm
                                                        xWriter.WriteEndElement() 'Othr
                                                        xWriter.WriteEndElement() 'Id
                                                        xWriter.WriteEndElement() 'DbtrAcct
                                                    End If

                                                    'Kreditor information
                                                    'Name, Address and Acct

                                                    bDoExport = False
                                                    ' The creditor block mirrors the debtor block, using
                                                    ' the I_ fields and no cancellation prefix.
                                                    If Not EmptyString(oPayment.I_Name) Then
                                                        bDoExport = True
                                                    Else
                                                        If Not EmptyString(oPayment.I_Adr1) Then
                                                            bDoExport = True
                                                        Else
                                                            If Not EmptyString(oPayment.I_Adr2) Then
                                                                bDoExport = True
                                                            Else
                                                                If Not EmptyString(oPayment.I_Adr3) Then
                                                                    bDoExport = True
                                                                Else
                                                                    If Not EmptyString(oPayment.I_City) Then
                                                                        bDoExport = True
                                                                    Else
                                                                        If Not EmptyString(oPayment.I_Zip) Then
                                                                            bDoExport = True
                                                                        Else
                                                                            If Not EmptyString(oPayment.I_CountryCode) Then
                                                                                bDoExport = True
                                                                            Else
                                                                                bDoExport = False
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If

                                                    If bDoExport Then
                                                        xWriter.WriteStartElement("Cdtr")

                                                        If Not EmptyString(oPayment.I_Name) Then
                                                            xWriter.WriteStartElement("Nm")
                                                            xWriter.WriteString(oPayment.I_Name.Trim)
                                                            xWriter.WriteEndElement() 'Name
                                                            bDoExport = True
                                                        End If

                                                        'PstlAdr
                                                        bDoExport = False
                                                        If Not EmptyString(oPayment.I_Adr1) Then
                                                            bDoExport = True
                                                        Else
                                                            If Not EmptyString(oPayment.I_Adr2) Then
                                                                bDoExport = True
                                                            Else
                                                                If Not EmptyString(oPayment.I_Adr3) Then
                                                                    bDoExport = True
                                                                Else
                                                                    If Not EmptyString(oPayment.I_City) Then
                                                                        bDoExport = True
                                                                    Else
                                                                        If Not EmptyString(oPayment.I_Zip) Then
                                                                            bDoExport = True
                                                                        Else
                                                                            If Not EmptyString(oPayment.I_CountryCode) Then
                                                                                bDoExport = True
                                                                            Else
                                                                                bDoExport = False
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If

                                                        If bDoExport Then
                                                            xWriter.WriteStartElement("PstlAdr")
                                                            If Not EmptyString(oPayment.I_Zip) Then
                                                                xWriter.WriteStartElement("PstCd")
                                                                xWriter.WriteString(oPayment.I_Zip.Trim)
                                                                xWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.I_City) Then
                                                                xWriter.WriteStartElement("TwnNm")
                                                                xWriter.WriteString(oPayment.I_City.Trim)
                                                                xWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.I_CountryCode) Then
                                                                xWriter.WriteStartElement("Ctry")
                                                                xWriter.WriteString(oPayment.I_CountryCode.Trim)
                                                                xWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.I_Adr1) Then
                                                                xWriter.WriteStartElement("AdrLine")
                                                                xWriter.WriteString(oPayment.I_Adr1.Trim)
                                                                xWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.I_Adr2) Then
                                                                xWriter.WriteStartElement("AdrLine")
                                                                xWriter.WriteString(oPayment.I_Adr2.Trim)
                                                                xWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.I_Adr3) Then
                                                                xWriter.WriteStartElement("AdrLine")
                                                                xWriter.WriteString(oPayment.I_Adr3.Trim)
                                                                xWriter.WriteEndElement()
                                                            End If
                                                            xWriter.WriteEndElement() 'PstlAdr
                                                        End If

                                                        xWriter.WriteEndElement() 'Cdtr

                                                    End If ' d.I_Name

                                                    ' CdtrAcct is written from I_Account itself, so the
                                                    ' _KTL suffix added to the statement account does
                                                    ' not appear here.
                                                    If Not EmptyString(oPayment.I_Account) Then
                                                        xWriter.WriteStartElement("CdtrAcct")
                                                        xWriter.WriteStartElement("Id")
                                                        xWriter.WriteStartElement("Othr")

                                                        xWriter.WriteStartElement("Id")
                                                        xWriter.WriteString(oPayment.I_Account.Trim)
                                                        xWriter.WriteEndElement() 'Id 

                                                        xWriter.WriteStartElement("SchmeNm")
                                                        xWriter.WriteStartElement("Cd")
                                                        Select Case IsIBANNumber(oPayment.I_Account, False, 0, "")

                                                            Case Is < 0
                                                                xWriter.WriteString("IBAN")
                                                            Case Else
                                                                xWriter.WriteString("BBAN")
                                                        End Select
                                                        xWriter.WriteEndElement() 'Cd
                                                        xWriter.WriteEndElement() 'SchmeNm

                                                        xWriter.WriteEndElement() 'Othr
                                                        xWriter.WriteEndElement() 'Id 

                                                        xWriter.WriteEndElement() 'CdtrAcct
                                                    End If

                                                    xWriter.WriteEndElement() 'RltdPties

                                                    'Check if it is a Specialcase - i.e. a KID-payment or other

                                                    bExportOneInvoiceOnly = True
                                                    ' Structured remittance is used for outgoing KID pay
                                                    ' codes, or when IsStructuredPayment returns True;
                                                    ' everything else goes out as Ustrd lines from the
                                                    ' invoice free texts. In this part,
                                                    ' bExportOneInvoiceOnly being True means RmtInf is
                                                    ' not yet open for this TxDtls.
                                                    If IsOutgoingKIDPayment(oPayment.PayCode) Or IsStructuredPayment(oPayment) = True Then
                                                        If bExportOneInvoiceOnly Then
                                                            xWriter.WriteStartElement("RmtInf")
                                                            bExportOneInvoiceOnly = False
                                                        End If

                                                        xWriter.WriteStartElement("Strd")

                                                        ' With a Unique_Id, the invoice is sent as a
                                                        ' creditor reference of type SCOR together with the
                                                        ' remitted amount. Otherwise an invoice or customer
                                                        ' number is sent as a referred document.
                                                        If Not EmptyString(oInvoice.Unique_Id) Then

                                                            xWriter.WriteStartElement("RfrdDocAmt")

                                                            xWriter.WriteStartElement("RmtdAmt")
                                                            xWriter.WriteStartAttribute("Ccy")
                                                            xWriter.WriteValue(sEntryCurrencyCode)

                                                            xWriter.WriteEndAttribute()
                                                            xWriter.WriteString(ConvertFromAmountToString(Math.Abs(oInvoice.MON_InvoiceAmount), "", "."))
                                                            xWriter.WriteEndElement() 'RmtdAmt
                                                            xWriter.WriteEndElement() 'RfrdDocAmt

                                                            xWriter.WriteStartElement("CdtrRefInf")
                                                            xWriter.WriteStartElement("Tp")
                                                            xWriter.WriteStartElement("CdOrPrtry")
                                                            xWriter.WriteStartElement("Cd") ' Just a suggestion since type of structured information is unknown
                                                            xWriter.WriteString("SCOR")
                                                            xWriter.WriteEndElement() ' Cd
                                                            xWriter.WriteEndElement() ' CdOrPrtry
                                                            xWriter.WriteEndElement() ' Tp
                                                            xWriter.WriteStartElement("Ref")
                                                            xWriter.WriteString(oInvoice.Unique_Id)
                                                            xWriter.WriteEndElement() ' Ref
                                                            xWriter.WriteEndElement() ' CdtrRefInf

                                                        Else

                                                            ' InvoiceNo is preferred. Trim runs after the length
                                                            ' test, so an invoice number of only spaces ends up
                                                            ' empty and falls through to CustomerNo; if both are
                                                            ' blank, no RfrdDocInf is written.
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

                                                                xWriter.WriteStartElement("RfrdDocInf")

                                                                xWriter.WriteStartElement("Tp")
                                                                xWriter.WriteStartElement("CdOrPrtry")
                                                                xWriter.WriteStartElement("Cd")
                                                                ' The -0.000001 threshold counts zero and tiny
                                                                ' negatives as an invoice (CINV), while anything
                                                                ' lower is a credit note (CREN). So -0.0000005 gives
                                                                ' CINV and -0.01 gives CREN.
                                                                If oInvoice.MON_InvoiceAmount > -0.000001 Then
                                                                    xWriter.WriteString("CINV")
                                                                Else
                                                                    xWriter.WriteString("CREN")
                                                                End If
                                                                xWriter.WriteEndElement() 'Cd
                                                                xWriter.WriteEndElement() 'CdOrPrtry
                                                                xWriter.WriteEndElement() 'Tp

                                                                xWriter.WriteStartElement("Nb")
                                                                xWriter.WriteString(sInvoiceNo)
                                                                xWriter.WriteEndElement() 'Nb

                                                                xWriter.WriteEndElement() 'RfrdDocInf

                                                            End If

                                                            xWriter.WriteStartElement("RfrdDocAmt")
                                                            ' The same threshold chooses RmtdAmt for invoices
                                                            ' and CdtNoteAmt for credit notes. The amount itself
                                                            ' is written unsigned.
                                                            If oInvoice.MON_InvoiceAmount > -0.000001 Then
                                                                xWriter.WriteStartElement("RmtdAmt")
                                                            Else
                                                                xWriter.WriteStartElement("CdtNoteAmt")
                                                            End If

                                                            xWriter.WriteStartAttribute("Ccy")
                                                            xWriter.WriteValue(sEntryCurrencyCode)

                                                            xWriter.WriteEndAttribute()
                                                            xWriter.WriteString(ConvertFromAmountToString(Math.Abs(oInvoice.MON_InvoiceAmount), "", "."))

                                                            xWriter.WriteEndElement() 'RmtdAmt/CdtNoteAmt
                                                            xWriter.WriteEndElement() 'RfrdDocAmt
                                                        End If 'EmptyString((oInvoice.Unique_ID))
                                                        xWriter.WriteEndElement() 'Strd

                                                    Else

                                                        bExportOneInvoiceOnly = True

                                                        ' Each non-empty free text becomes one Ustrd line.
                                                        ' RmtInf is opened at the first non-empty text, so
                                                        ' an invoice whose texts are all empty gets no
                                                        ' RmtInf.
                                                        For Each oFreetext In oInvoice.Freetexts
                                                            If bExportOneInvoiceOnly Then
                                                                If Not EmptyString(oFreetext.Text) Then
                                                                    xWriter.WriteStartElement("RmtInf")
                                                                    bExportOneInvoiceOnly = False
                                                                End If
                                                            End If

                                                            If Not EmptyString(oFreetext.Text) Then
                                                                xWriter.WriteStartElement("Ustrd")
                                                                xWriter.WriteString(oFreetext.Text.Trim)
                                                                xWriter.WriteEndElement() 'Ustrd
                                                            End If
                                                        Next

                                                    End If

                                                    ' bExportOneInvoiceOnly is False only when RmtInf
                                                    ' was opened, in either branch, so the element is
                                                    ' closed exactly when it exists.
                                                    If Not bExportOneInvoiceOnly Then
                                                        xWriter.WriteEndElement() 'RmtInf
                                                    End If
                                                    xWriter.WriteEndElement() 'TxDtls
                                                Next 'invoice

                                                ' Marking the payment Exported excludes it from the
                                                ' filters of later grouping passes and of the next
                                                ' file's pass.
                                                oPayment.Exported = True

                                                iCountCreditTransferTransactionSLEV = iCountCreditTransferTransactionSLEV + 1

                                            End If 'EXPORT

                                            ' When the cap stops this pass, the grouping, batch
                                            ' and BabelFile loops are left in turn so the document
                                            ' can be finished and saved.
                                            If bMultiBabel Then
                                                Exit For
                                            End If

                                        Next oPayment

                                        ' Marks are removed before the stop tests, so a pass that
                                        ' ends here does not leave SpecialMark set for the next
                                        ' file's pass.
                                        oGroups.RemoveSpecialMark()
                                        If oGroups.AllPaymentsMarkedAsExported Then
                                            Exit For
                                        End If
                                        If bMultiBabel Then
                                            Exit For
                                        End If
                                    Next lCounter
                                End If
                                If bMultiBabel Then
                                    Exit For
                                End If
                            Next oBatch
                        End If
                        If bMultiBabel Then
                            Exit For
                        End If
                    Next oBabel

                    ' This closes whatever the flags say is still open: the last entry's NtryDtls
                    ' and Ntry, then the last Stmt. BkToCstmrStmt and Document belong to the DOM
                    ' skeleton and need no closing.
                    If bFilesetupOut Then
                        If bInvoiceMatch Then
                            xWriter.WriteEndElement() 'NtryDtls
                            xWriter.WriteEndElement() 'Ntry
                        End If

                        xWriter.WriteEndElement() 'Stmt
                    End If

                    ' Closing the writer commits the written nodes to the DOM, so the namespace
                    ' and Amt steps below work on the finished tree.
                    xWriter.Close()
                End Using
                ' The namespace is added as attributes only after writing. The DOM elements
                ' therefore keep the empty namespace that the unprefixed XPath in the Amt step
                ' depends on. schemaLocation is placed in the XML Schema instance namespace
                ' declared just before it.
                If bFilesetupOut Then
                    'Have to add the needed Namespace to the first tag
                    sNameSpace = "urn:iso:std:iso:20022:tech:xsd:camt.053.001.02"
                    sXSIType = "http://www.w3.org/2001/XMLSchema-instance"
                    oXDoc.SetAttribute("xmlns", sNameSpace)
                    oXDoc.SetAttribute("xmlns:xsi", sXSIType)
                    oXDoc.SetAttribute("schemaLocation", sXSIType, "urn:iso:std:iso:20022:tech:xsd:camt.053.001.02 camt.053.001.02.xsd")
                End If

                oXCtrlSumTag = Nothing
                oControlElement = Nothing
                oAmountNode = Nothing
                oXRoot = Nothing
                oXDoc = Nothing
                oXDecl = Nothing
                oNode = Nothing

                'Updating each entry with the total amount of its transactions
                If bFilesetupOut Then
                    ' Each Ntry gets an Amt inserted before its CdtDbtInd, holding the sum of its
                    ' TxAmt amounts; those amounts are known only after all TxDtls of the entry
                    ' have been written.
                    oNodeCtrlSum = oDocument.SelectNodes("/Document/BkToCstmrStmt/Stmt/Ntry")

                    For lCounter = 0 To oNodeCtrlSum.Count - 1
                        nAmount = 0
                        dTotalAMount = 0
                        sCurrencyCode = ""
                        oNodeList = oNodeCtrlSum.Item(lCounter).SelectNodes("NtryDtls/TxDtls/AmtDtls/TxAmt/Amt")

                        For lNodeCounter = 0 To oNodeList.Count - 1
                            ' Val reads the point-decimal text independently of culture, and the
                            ' sum is scaled by 100 before it goes back to
                            ' ConvertFromAmountToString, the helper that produced the text. TxAmt
                            ' texts 100.00 and 25.50 give 12550, and since every TxAmt was written
                            ' unsigned the total is never negative.
                            dTotalAMount = dTotalAMount + (Val(oNodeList.Item(lNodeCounter).InnerText) * 100)

                            ' nAmount counts the amounts read, so the currency comes from the
                            ' first TxAmt only. An entry without TxDtls gets an Amt with no Ccy.
                            If nAmount = 0 Then
                                sCurrencyCode = oNodeList.Item(lNodeCounter).Attributes.GetNamedItem("Ccy").Value
                            End If

                            nAmount = nAmount + 1
                        Next

                        oControlElement = CType(oNodeCtrlSum.Item(lCounter).SelectSingleNode("CdtDbtInd"), XmlElement)
                        oAmountNode = oDocument.CreateElement("Amt")
                        If Not EmptyString(sCurrencyCode) Then
                            oAttribute = oDocument.CreateAttribute("Ccy")
                            oAttribute.Value = sCurrencyCode
                            oAmountNode.SetAttributeNode(oAttribute)
                        End If
                        oAmountNode.InnerText = ConvertFromAmountToString(dTotalAMount, "", ".")

                        ' The total is placed directly in front of CdtDbtInd, ahead of the
                        ' indicator, status and date elements already written for the entry.
                        oNodeCtrlSum.Item(lCounter).InsertBefore(oAmountNode, oControlElement)
                    Next

                End If

                sFILE_Name_GLO = ""
                ' The first pass writes to sFILE_Name as given. Later passes replace every # with
                ' the pass number or, when there is no #, add an underscore and the pass number
                ' through AddTextToFilename, so stmt#.xml becomes stmt1.xml on the second pass.
                If iIndexCounter = 0 Then
                    sFILE_Name_GLO = sFILE_Name
                Else
                    If sFILE_Name.Contains("#") Then
                        sFILE_Name_GLO = sFILE_Name.Replace("#", iIndexCounter.ToString)
                    Else
                        sFILE_Name_GLO = AddTextToFilename(sFILE_Name, "_" & iIndexCounter.ToString, True, False)
                    End If
                End If

                ' StreamWriter writes UTF-8 by default, which matches the encoding in the XML
                ' declaration.
                Using Writer As New System.IO.StreamWriter(sFILE_Name_GLO)
                    Writer.Write(oDocument.OuterXml)
                    Writer.Close()
                End Using

                oDocument = Nothing

                ' A pass that wrote no payment still created its file, so the file is deleted
                ' here. This is how the trailing empty pass after an exact cap leaves nothing
                ' behind.
                If Not bFilesetupOut Then
                    oFs = New Scripting.FileSystemObjectClass
                    oFs.DeleteFile(sFILE_Name_GLO, True)
                Else
                    oFs = New Scripting.FileSystemObjectClass
                    'Validating the created file
                    If RunTime() Then
                        If oFs.FileExists(My.Application.Info.DirectoryPath & "\camt.053.001.02.xsd") Then
                            XMLValidate(My.Application.Info.DirectoryPath & "\camt.053.001.02.xsd", "urn:iso:std:iso:20022:tech:xsd:camt.053.001.02", sFILE_Name_GLO, False, Nothing)
                        End If
                    End If
                    If bValidationErrorExists Then
                        ' Errors and warnings both throw, listing every message from
                        ' aValidationError, when control is above NoControl or RunTime() is False.
                        ' Otherwise they are ignored. The file stays on disk in both cases, and
                        ' its payments stay marked Exported.
                        If (oControlLevel > BabelFiles.ControlLevel.NoControl) Or Not RunTime() Then

                            For Each sTmp In aValidationError
                                sValidationMessages = sValidationMessages & sTmp & vbCrLf
                            Next
                            Throw New System.Exception(LRS(35074, sValidationMessages, sFILE_Name_GLO, Nothing))
                        End If
                    ElseIf bValidationWarningExists Then
                        If (oControlLevel > BabelFiles.ControlLevel.NoControl) Or Not RunTime() Then

                            For Each sTmp In aValidationError
                                sValidationMessages = sValidationMessages & sTmp & vbCrLf
                            Next
                            Throw New System.Exception(LRS(35074, sValidationMessages, sFILE_Name_GLO, Nothing))
                        End If
                    End If
                    '---------------------------------
                    If iIndexCounter = 0 Then
                    Else
                        ' Backups are made here only for the second and later files of a split
                        ' export, and only when the profile asks for them. The original file is
                        ' kept, and the FileSetup_ID comes from oFilesetup as the last client
                        ' lookup left it.
                        If oBabelFiles.VB_Profile.backup Then
                            Dim myFileHandler As New BabelFileHandling
                            myFileHandler.BackupPath = oBabelFiles.VB_Profile.BackupPath
                            myFileHandler.SourceFile = sFILE_Name_GLO
                            myFileHandler.DeleteOriginalFile = False
                            myFileHandler.FilesetupID = oFilesetup.FileSetup_ID
                            myFileHandler.InOut = "O"
                            myFileHandler.Client = Nothing
                            myFileHandler.TheFilenameHasACounter = False

                            bx = myFileHandler.CreateBackup
                            myFileHandler = Nothing
                        End If

                    End If
                End If

            Loop 'Loop until all match in oPayment.iExported

        Catch ex As System.Exception

            ' All exceptions, including those from Err.Raise, are wrapped with the function name,
            ' the current oPayment and the file name of the pass that failed.
            Throw New Payment.PaymentException("Function: WriteISO_Camt_053_001_02_Galrivel" & vbCrLf & ex.Message, ex, oPayment, "", sFILE_Name_GLO)

        Finally

            ' The Finally block only drops references. It neither deletes a partly written file
            ' nor resets Exported flags, so payments written before an exception stay marked.
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
            If Not oXCtrlSumTag Is Nothing Then
                oXCtrlSumTag = Nothing
            End If
            If Not oControlElement Is Nothing Then
                oControlElement = Nothing
            End If
            If Not oAmountNode Is Nothing Then
                oAmountNode = Nothing
            End If
            If Not oXDoc Is Nothing Then
                oXDoc = Nothing
            End If
            If Not oXRoot Is Nothing Then
                oXRoot = Nothing
            End If
            If Not oXDecl Is Nothing Then
                oXDecl = Nothing
            End If
            If Not oDocument Is Nothing Then
                oDocument = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try
        ' This is reached only when no exception occurred, so callers see either True or an
        ' exception, never False.
        Return True

    End Function
End Module
