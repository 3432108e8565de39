Option Compare Text
Option Strict Off
Option Explicit On
Imports vbRijndael
Imports System.Security.Cryptography
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Schema

Partial Module WriteISO20022

    ''' <summary>
    ''' Writes all unexported payments for iVB_Format_ID into one pain.001.001.03 file at
    ''' sFILE_Name. In multi-file mode only payments for sVB_ClientNo are included. sSpecial selects
    ''' VALROBEX_PAIN001 mode, and eControlLevel decides whether problems are logged, truncated or
    ''' ignored.
    ''' </summary>
    Public Function WriteISO_ZenmeTro_INPS_Pain_001_001_03(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef sFILE_Name As String, ByRef iVB_Format_ID As Integer, ByRef sVB_I_Account As String, ByRef sVB_AdditionalID As String, ByRef sVB_CompanyNo As String, ByRef sVB_Branch As String, ByRef sVB_ClientNo As String, ByRef sSpecial As String, ByRef eBank As BabelFiles.Bank) As Boolean
        ' Special ISO20022-format - ZenmeTro_INPS
        ' Basically a PAIN 001.001.03 with a new XSD
        '------------------------------------------------------------------------------
        '-  B E G I N     O F    I N I T   S E C T I O N                             -
        '------------------------------------------------------------------------------

        Dim ISO20022XMLDocument As XmlDocument
        ' insertPoint holds the XML declaration: version 1.0, UTF-8, standalone yes. It is placed
        ' once, before the Document element exists, and afterwards only released.
        Dim insertPoint As XmlDeclaration
        ' ISO20022XMLRoot is the Document element that CstmrCdtTrfInitn hangs under. It gets its
        ' xmlns, xmlns:xsi and schemaLocation attributes only after every payment has been
        ' written.
        Dim ISO20022XMLRoot As XmlElement
        ' sSchemaOne holds the pain.001.001.03 namespace URN and sSchemaTwo the XML Schema
        ' instance namespace. Both are set on the root just before the counts and control sums are
        ' inserted.
        Dim sSchemaOne As String, sSchemaTwo As String
        ' nodString first holds CstmrCdtTrfInitn, the parent the writer appends into. nodOrgId and
        ' nodAdd are reused later: nodOrgId for each new NbOfTxs or CtrlSum element, and nodAdd
        ' for the sibling it is inserted before. wantedNode holds GrpHdr.
        Dim nodString As XmlElement, nodOrgId As XmlElement, wantedNode As XmlElement, nodAdd As XmlElement
        ' nodeList holds every PmtInf once writing is done. innernodelist holds the InstdAmt
        ' elements of the block being summed.
        Dim nodeList As XmlNodeList, innernodelist As XmlNodeList
        ' nSumTransactions is the control sum of one PmtInf block. It is rebuilt from that block's
        ' InstdAmt texts and kept times 100 until it is converted for CtrlSum.
        Dim nSumTransactions As Double
        ' oGroupPayments marks, on each pass over a batch, which payments may be written together
        ' into one PmtInf block.
        Dim oGroupPayments As GroupPayments
        ' oFilesetupOut only serves as the loop variable that finds the output setup whose PreJCL
        ' holds the re-encoding table.
        Dim oFilesetupOut As FileSetup
        ' j counts grouping passes over a batch and is reused afterwards as the PmtInf index when
        ' counts are inserted. i is reused both for the two creditor address lines and for the
        ' InstdAmt elements of one block.
        Dim j As Long = 0
        Dim i As Long = 0
        ' bWriteCdtTransferTransaction turns True once the first PmtInf header is complete and
        ' never turns back. From then on, each new block closes the open one before starting.
        Dim bWriteCdtTransferTransaction As Boolean = False
        ' bDoPmtInf asks for a new PmtInf header before the next written transaction. It is raised
        ' at the start of each grouping pass and when the transaction limit is passed. It is
        ' cleared as soon as the header starts.
        Dim bDoPmtInf As Boolean = False
        ' bContainsAccountInformation records whether the last profile search found the debtor
        ' account. It decides where the debtor name, org number and division come from.
        Dim bContainsAccountInformation As Boolean = False
        ' sLastI_Account remembers the debtor account of the last profile search. A following
        ' payment with the same I_Account skips the search and reuses the debtor name, org number,
        ' division, BIC, currency and country found for it.
        Dim sLastI_Account As String = ""
        ' sDebtorAccountCurrency is the currency of the matching profile account. It is cleared
        ' for each client searched, so a search through at least one client that finds nothing
        ' leaves it empty, and the three-letter check then raises.
        Dim sDebtorAccountCurrency As String = ""
        ' bContinue tells whether a babel file holds any payment to write, and bx does the same
        ' for a batch. bExportOutPayment decides each payment anew on each grouping pass.
        Dim bContinue As Boolean, bx As Boolean, bExportOutPayment As Boolean
        ' fs deletes an empty result, checks for the schema files and copies the file for
        ' re-encoding. It is dropped and recreated around the delete that comes before
        ' re-encoding.
        Dim fs As Scripting.FileSystemObject
        ' bOK is a scratch flag reused for several checks: the creditor bank name, the cheque
        ' creditor fields, the Swedish Bankgiro creditor fields and the per-invoice filter in
        ' structured remittance.
        Dim bOK As Boolean
        ' bPaymentsExported turns True with the first written transaction. It decides whether the
        ' last PmtInf is closed, whether the saved file is kept and validated or deleted, and
        ' whether it is re-encoded.
        Dim bPaymentsExported As Boolean = False
        ' bGrpHdrWritten keeps GrpHdr to a single write, taken from the first payment that is
        ' actually exported.
        Dim bGrpHdrWritten As Boolean = False
        Dim sTmp As String = ""
        ' bPstlAdrStarted tracks whether PstlAdr is open on the unstructured creditor address
        ' path. It makes sure the element is opened at most once and closed only when it was
        ' opened.
        Dim bPstlAdrStarted As Boolean = False
        ' iIBANResult holds IsIBANNumber's result for the debtor account. The values -1 and -2
        ' give an IBAN element, and any other value gives an Othr element with a scheme code.
        Dim iIBANResult As Integer = -1
        ' nNumberOfTransactions counts each CdtTrfTxInf opened during writing and becomes the
        ' GrpHdr NbOfTxs. It is then reset and reused as the count of one PmtInf block. As a
        ' Double it prints whole values without decimals, so 3 gives "3".
        Dim nNumberOfTransactions As Double = 0
        Dim nTotalAmount As Double = 0
        ' sMessageID is set only when GrpHdr is written, from the first exported payment's babel
        ' file. Later payments, even from other babel files, build their generated PmtInfId and
        ' EndToEndId from this same value.
        Dim sMessageID As String = ""
        ' sMyOwnName, sMyOwnOrgNo and sMyOwnDivision come from the client that owns the debtor
        ' account. They stay until a different debtor account is looked up, and they fill
        ' InitgPty, the fallback debtor name and the debtor OrgId.
        Dim sMyOwnName As String = ""
        Dim sMyOwnOrgNo As String = ""
        Dim sMyOwnDivision As String = ""
        ' bClientExists turns True when a profile search meets any client and is never reset in
        ' this function. Once a profile with clients has been searched, an unmatched debtor
        ' account therefore gets empty name and org number instead of the profile's company
        ' values.
        Dim bClientExists As Boolean = False
        ' lPaymentCounter numbers the transactions written in the current grouping pass. It is
        ' reset to 0 at each pass and raised before the block header, so the first transaction of
        ' a pass carries 1.
        Dim lPaymentCounter As Long = 0
        ' lBatchCounter counts the PmtInf blocks opened in the whole file and feeds the generated
        ' PmtInfId. It is raised after the header is written.
        Dim lBatchCounter As Long = 0
        Dim bI_NameUsed As Boolean = False
        ' sOwnerSwiftCode is the debtor bank BIC from the matching profile account. It selects the
        ' debtor country, feeds the SEPA test and is written as the DbtrAgt BIC. Its characters 5
        ' and 6 serve as a country fallback for the creditor address and for regulatory reporting.
        Dim sOwnerSwiftCode As String = ""
        ' bIsSEPAPayment is worked out once for each written payment. It is then reused for the
        ' EUR check, the charge bearer, the creditor agent and the Finnish invoice limit.
        Dim bIsSEPAPayment As Boolean = False
        ' bWriteCdtr decides for each payment whether a Cdtr element may be written. A creditor
        ' name is still needed on top of it.
        Dim bWriteCdtr As Boolean = True
        ' bUseIBAN and bUseBBAN select the form of CdtrAcct. Every non-empty creditor account sets
        ' exactly one of them.
        Dim bUseIBAN As Boolean = False
        Dim bUseBBAN As Boolean = False
        ' sNationalstateCode and sNationalstateText are the regulatory code and text for the
        ' current international payment. They come from its invoices or from the setup defaults.
        Dim sNationalstateCode As String = ""
        Dim sNationalstateText As String = ""
        ' sDefaultStateCode and sDefaultStateText are the setup's default regulatory code and
        ' text. Once found they are reused for the rest of the run.
        Dim sDefaultStateCode As String = ""
        Dim sDefaultStateText As String = ""
        ' bStatebankText marks that an invoice supplied a regulatory code or text, which ends the
        ' invoice search.
        Dim bStatebankText As Boolean
        ' bDefaultStateFound keeps the setup defaults from being read again once they are found.
        ' While none are found, they are looked for again at each payment that needs them.
        Dim bDefaultStateFound As Boolean = False
        ' bStructured serves twice for each payment: first for the form of the creditor address,
        ' then for the form of the remittance. bUnstructured serves only the remittance.
        Dim bStructured As Boolean = False
        Dim bUnstructured As Boolean = False
        ' sFreetext collects the invoice free-text lines that become Ustrd elements.
        Dim sFreetext As String = ""
        ' iMaxLength is reused for the free-text total limit, the creditor reference limit and the
        ' creditor org number length. iMaxLineLength is the length of each Ustrd part.
        Dim iMaxLength As Integer = 0
        Dim iMaxLineLength As Integer = 0
        ' sErrorString joins the schema validation messages for the exception thrown after
        ' validation.
        Dim sErrorString As String = ""
        ' sCurrency is the currency written in Amt. It is reset for each payment and reused as the
        ' Ccy of every invoice amount in structured remittance.
        Dim sCurrency As String = ""
        ' sEndToEnd is rebuilt for each payment from REF_Own, invoice references or a generated
        ' value, and REF_EndToEnd takes precedence over all of them. sDebtorAccountCountryCode is
        ' the profile account's country and is the first choice for the RgltryRptg country.
        Dim sEndToEnd As String, sDebtorAccountCountryCode As String
        ' eBankCountryName is the debtor bank's country, taken from its BIC. It picks almost every
        ' country rule applied to the transaction.
        Dim eBankCountryName As BabelFiles.CountryName
        ' lMaxNumberOfInvoices and iMaxInvoiceNoLength are the structured-remittance limits, set
        ' again for each payment.
        Dim lMaxNumberOfInvoices As Integer, iMaxInvoiceNoLength As Integer
        ' bUseCreditorRef chooses, for each invoice, between an SCOR creditor reference and a
        ' referred document with invoice number.
        Dim bUseCreditorRef As Boolean
        ' bCdtrAgtStarted records that CdtrAgt and FinInstnId are open. Later parts then add into
        ' them instead of opening them again, and the two closing calls happen exactly once.
        Dim bCdtrAgtStarted As Boolean = False
        ' bBranchRequired marks German and British domestic payments that need a clearing code.
        ' bCountryCodeCreditorIncluded says Ctry goes into the unstructured creditor address.
        ' bWriteOrgNo says the creditor org number may be written.
        Dim bBranchRequired As Boolean, bCountryCodeCreditorIncluded As Boolean, bWriteOrgNo As Boolean
        ' iIBANStatus holds IsIBANNumber's result for the creditor account outside the SEPA path.
        ' A value of 0 selects BBAN and every other value IBAN.
        Dim iIBANStatus As Scripting.Tristate
        Dim bSwedishTELB As Boolean = False
        ' bConvertFinskaChar turns on the re-encoding of the saved file. sFinskaISO2022 holds the
        ' table passed to EncodeFromFile for it.
        Dim bConvertFinskaChar As Boolean = False
        Dim sFinskaISO2022 As String
        Dim sOldString As String = ""
        ' bPAYMUL makes a payment's REF_Own its end-to-end reference. It starts True in
        ' VALROBEX_PAIN001 mode and is also switched on by any babel file imported as PAYMUL.
        Dim bPAYMUL As Boolean = False
        ' bUseFilter is passed to MarkIdenticalPayments on every grouping pass.
        Dim bUseFilter As Boolean = False
        ' bTruncateFreetext lets the free-text limit cut the text even under NoControl.
        Dim bTruncateFreetext As Boolean = False

        ' Under Option Compare Text this and every other string comparison in this file ignore
        ' case, so pay types, currencies and account numbers match in any case. VALROBEX_PAIN001
        ' mode turns off validation and grouping, cuts over-long free text and re-encodes the file
        ' afterwards.
        If Left(sSpecial, 16) = "VALROBEX_PAIN001" Then
            ' In this mode every payment with a REF_Own uses it as EndToEndId from the very first
            ' payment.
            bPAYMUL = True
            ' No validation
            eControlLevel = BabelFiles.ControlLevel.NoControl
            ' No grouping of identical payments
            bUseFilter = False
            bTruncateFreetext = True
            bConvertFinskaChar = True
        Else
            ' eControlLevel is set at module level and overwritten on every call.
            eControlLevel = BabelFiles.ControlLevel.NormalControl
            ' Grouping of identical payments
            bUseFilter = True
            bConvertFinskaChar = False
        End If

        ' At most 9999 transactions go into one PmtInf block.
        Dim iMaxNumberOfTransactions As Integer = 9999
        ' iNodeCounter counts transactions across the whole file toward the forced split. Only the
        ' split itself sets it back, to 1.
        Dim iNodeCounter As Integer = 0
        ' sPmtInfId keeps the id of the open PmtInf, so each payment written into that block can
        ' be stamped with it.
        Dim sPmtInfId As String

        '------------------------------------------------------------------------------
        '-                E  N  D     O F    I N I T   S E C T I O N                -
        '------------------------------------------------------------------------------
        Try

            ' One grouping object serves every batch. Its Batch is assigned again before each
            ' pass.
            oGroupPayments = New GroupPayments
            ' Cross-border payments are grouped as well. Both branches pass the same grouping
            ' parameters.
            oGroupPayments.GroupCrossBorderPayments = True
            ' This test compares the whole mode string, while the mode test above looks only at
            ' its first 16 characters.
            If sSpecial = "VALROBEX_PAIN001_SE" Then
                oGroupPayments.SetGroupingParameters(True, True, False, True, False, True, False, False, False)
            Else
                oGroupPayments.SetGroupingParameters(True, True, False, True, False, True, False, False, False)
            End If

            'create xml
            ISO20022XMLDocument = New XmlDocument()
            ' With whitespace preserved and none written by the writer, the saved markup carries
            ' no indentation or line breaks between elements.
            ISO20022XMLDocument.PreserveWhitespace = True
            ' The declaration names UTF-8 and standalone yes, and it is written out as the first
            ' thing in the saved text.
            insertPoint = ISO20022XMLDocument.CreateXmlDeclaration("1.0", "UTF-8", "yes")

            ' Document is created without a namespace. The pain.001 namespace is only declared on
            ' it after writing, as an attribute.
            ISO20022XMLRoot = ISO20022XMLDocument.CreateElement("Document")

            ' With no document element yet, InsertBefore appends, so the declaration ends up as
            ' the first node and Document follows it.
            ISO20022XMLDocument.InsertBefore(insertPoint, ISO20022XMLDocument.DocumentElement)
            ' Appended after the declaration, Document becomes the one root element.
            ISO20022XMLDocument.AppendChild(ISO20022XMLRoot)

            '01 GrpHdr CstmrCdtTrfInitn
            nodString = ISO20022XMLDocument.CreateElement("CstmrCdtTrfInitn")
            ' CstmrCdtTrfInitn is the only child of Document, and everything else is written
            ' beneath it through the writer.
            ISO20022XMLRoot.AppendChild(nodString)

            ' The writer appends its output under CstmrCdtTrfInitn. GrpHdr and every PmtInf are
            ' written through it in document order.
            Using writer As XmlWriter = nodString.CreateNavigator().AppendChild()
                ' Every babel file in the collection is considered. Qualifying payments from all
                ' of them go into this one file, under a single GrpHdr.
                For Each oBabel In oBabelFiles

                    ' Reset for each babel file. The scan below looks for just one qualifying
                    ' payment with a non-zero amount, and the first one found ends both loops.
                    bContinue = False
                    For Each oBatch In oBabel.Batches
                        For Each oPayment In oBatch.Payments
                            ' A payment qualifies when it belongs to this output format and is not
                            ' yet exported. In multi-file mode its VB_ClientNo must also equal
                            ' sVB_ClientNo.
                            If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                                ' In multi-file mode the client number must equal sVB_ClientNo,
                                ' compared without case. An empty client number therefore
                                ' qualifies only when sVB_ClientNo is empty as well.
                                If bVB_MultiFiles Then
                                    If oPayment.VB_ClientNo = sVB_ClientNo Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                bContinue = True
                                            End If
                                        Else
                                            bContinue = True
                                        End If
                                    End If
                                Else
                                    ' Outside multi-file mode the client number plays no part.
                                    bContinue = True
                                End If
                            End If

                            ' Zero-amount payments never count as a reason to process a babel file
                            ' or batch.
                            If oPayment.MON_InvoiceAmount = 0 Then
                                bContinue = False
                            End If

                            If bContinue Then
                                ' This leaves only the payment loop. The check after it leaves the
                                ' batch loop as well.
                                Exit For
                            End If
                        Next oPayment
                        If bContinue Then
                            Exit For
                        End If
                    Next oBatch

                    If bContinue Then
                        ' bPAYMUL is never reset, so one PAYMUL babel file switches end-to-end
                        ' references for the rest of this run.
                        If oBabel.ImportFormat = BabelFiles.FileType.PAYMUL Then
                            bPAYMUL = True
                        End If
                        ' Second walk. Each batch is checked on its own, so a batch without a
                        ' qualifying non-zero payment gets no grouping passes at all.
                        For Each oBatch In oBabel.Batches
                            ' bx is reset for each batch, so one batch's result does not carry
                            ' into the next.
                            bx = False
                            For Each oPayment In oBatch.Payments
                                ' The same qualification test as the babel-file scan above, now
                                ' applied per batch.
                                If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                                    If bVB_MultiFiles Then
                                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                    bx = True
                                                End If
                                            Else
                                                bx = True
                                            End If
                                        End If
                                    Else
                                        bx = True
                                    End If
                                End If
                                If oPayment.MON_InvoiceAmount = 0 Then
                                    bx = False
                                End If
                                If bx Then
                                    Exit For
                                End If
                            Next oPayment

                            If bx Then

                                ' A batch is walked up to Payments.Count times. On each pass the
                                ' grouping marks a set of payments, only those are written, and
                                ' they share one PmtInf block. bDoPmtInf is set again on every
                                ' pass, so each pass opens a new PmtInf.
                                For j = 1 To oBatch.Payments.Count
                                    bDoPmtInf = True
                                    ' Example: a pass that writes three payments gives them
                                    ' counters 1, 2 and 3, and the next pass starts again at 1.
                                    lPaymentCounter = 0

                                    ' Grouping
                                    oGroupPayments.Batch = oBatch
                                    ' MarkIdenticalPayments sets SpecialMark on the payments this
                                    ' pass may write. bUseFilter is True in normal mode and False
                                    ' in VALROBEX_PAIN001 mode.
                                    oGroupPayments.MarkIdenticalPayments(bUseFilter)

                                    ' Every payment in the batch is checked again on each pass.
                                    ' Payments already exported drop out through the Exported
                                    ' test.
                                    For Each oPayment In oBatch.Payments
                                        bExportOutPayment = False
                                        If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                                            If bVB_MultiFiles Then
                                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                            bExportOutPayment = True
                                                        End If
                                                    Else
                                                        bExportOutPayment = True
                                                    End If
                                                End If
                                            Else
                                                bExportOutPayment = True
                                            End If
                                        End If

                                        If bExportOutPayment Then
                                            ' A payment that passes the file and client checks is
                                            ' still skipped on this pass unless the grouping
                                            ' marked it. Unmarked payments wait for a later pass.
                                            If oPayment.SpecialMark = True Then
                                                ' This is a grouped payment or a consolidating payment
                                                ' in which we should export the line
                                            Else
                                                bExportOutPayment = False
                                            End If
                                        End If

                                        ' This test runs after the export decision and overrides
                                        ' it.
                                        If oPayment.MON_InvoiceAmount = 0 Then
                                            ' Zero-amount payments are marked as exported without
                                            ' being written. This keeps them from holding back
                                            ' AllPaymentsMarkedAsExported and from being picked up
                                            ' by a later run.
                                            oPayment.Exported = True
                                            bExportOutPayment = False
                                        End If

                                        If bExportOutPayment Then
                                            ' Counted before anything is written. The PmtInfId and
                                            ' EndToEndId built from the counter therefore see 1
                                            ' for the first payment of a pass.
                                            lPaymentCounter = lPaymentCounter + 1
                                            ' All payments in a Batch are sent from a specified client in a
                                            ' specificed account
                                            If oPayment.I_Account <> sLastI_Account Then
                                                ' The search below runs only for a new debtor
                                                ' account. The match flag and country code are
                                                ' cleared first, while the BIC and division are
                                                ' replaced only on a match.
                                                bContainsAccountInformation = False
                                                sDebtorAccountCountryCode = ""
                                                ' Without a profile in use no search is made. The
                                                ' debtor values from earlier payments stay in force,
                                                ' and when there are none, the empty BIC stops the
                                                ' export below.
                                                If oPayment.VB_ProfileInUse Then
                                                    ' The search runs through file setup, then client,
                                                    ' then account, and the first matching account wins.
                                                    For Each oFilesetup In oBatch.VB_Profile.FileSetups
                                                        For Each oClient In oFilesetup.Clients
                                                            bClientExists = True
                                                            ' Cleared for each client, so a currency is kept
                                                            ' only from the client whose account matches.
                                                            sDebtorAccountCurrency = ""
                                                            For Each oAccount In oClient.Accounts
                                                                ' Set whenever any account is examined. A search
                                                                ' that finds nothing is therefore not repeated for
                                                                ' the next payment with the same debtor account.
                                                                sLastI_Account = oPayment.I_Account
                                                                If oAccount.Account = oPayment.I_Account Then
                                                                    bContainsAccountInformation = True
                                                                Else
                                                                    ' The extra parentheses pass the property by value.
                                                                    ' A converted account matches after trimming.
                                                                    If Not EmptyString((oAccount.ConvertedAccount)) And Trim(oAccount.ConvertedAccount) = oPayment.I_Account Then
                                                                        bContainsAccountInformation = True
                                                                    End If
                                                                End If
                                                                If bContainsAccountInformation Then
                                                                    ' Currency, country and the trimmed BIC are read
                                                                    ' only from the matching account.
                                                                    sDebtorAccountCurrency = oAccount.CurrencyCode
                                                                    sDebtorAccountCountryCode = oAccount.AccountCountryCode
                                                                    ' Get SWIFTAddress
                                                                    sOwnerSwiftCode = Trim(oAccount.SWIFTAddress)
                                                                    Exit For
                                                                End If
                                                            Next oAccount
                                                            If bContainsAccountInformation Then
                                                                Exit For
                                                            End If
                                                        Next oClient
                                                        If bContainsAccountInformation Then
                                                            ' The re-encoding table is read only when a debtor
                                                            ' account matches. It comes from the setup whose
                                                            ' Index equals the matching setup's FileSetupOut.
                                                            If bConvertFinskaChar Then
                                                                For Each oFilesetupOut In oBatch.VB_Profile.FileSetups
                                                                    ' If no setup has that Index, sFinskaISO2022 keeps
                                                                    ' the table from an earlier lookup.
                                                                    If oFilesetupOut.Index = oFilesetup.FileSetupOut Then
                                                                        sFinskaISO2022 = oFilesetupOut.PreJCL
                                                                        Exit For
                                                                    End If
                                                                Next oFilesetupOut
                                                            End If
                                                            Exit For
                                                        End If
                                                    Next oFilesetup

                                                    ' After Exit For, oClient and oFilesetup still refer
                                                    ' to the client and setup that hold the matching
                                                    ' account. The name, organisation number and
                                                    ' division are read from that client.
                                                    If bContainsAccountInformation Then
                                                        ' The name is passed through
                                                        ' ValidateISO20022Characters, while the org number
                                                        ' and the division are used as stored.
                                                        sMyOwnName = ValidateISO20022Characters(oClient.Name, "")
                                                        sMyOwnOrgNo = oClient.CompNo
                                                        sMyOwnDivision = oClient.Division
                                                        If EmptyString(sMyOwnDivision) Then
                                                            ' When the account is found, the client must have a
                                                            ' division. It is written as the debtor's OrgId with
                                                            ' scheme CUST.
                                                            Err.Raise(15154, "WriteISO_ZenmeTro_INPS", LRS(15154, " "))
                                                        End If
                                                    ElseIf bClientExists Then
                                                        ' Clients exist but none owns the account. Name and
                                                        ' org number are emptied, so the checks below raise
                                                        ' for this payment.
                                                        sMyOwnName = ""
                                                        sMyOwnOrgNo = ""
                                                    Else
                                                        ' Only a profile with no clients at all falls back
                                                        ' to its company name and number. The division keeps
                                                        ' whatever value it already had.
                                                        sMyOwnName = ValidateISO20022Characters(oPayment.VB_Profile.CompanyName, "")
                                                        sMyOwnOrgNo = oPayment.VB_Profile.CompanyNo
                                                    End If
                                                    ' Err.Raise goes to the Catch, which ends the whole
                                                    ' export before anything is saved, so no file is
                                                    ' written for a missing debtor name or org number.
                                                    If EmptyString(sMyOwnName) Then
                                                        Err.Raise(35072, "WriteISO_ZenmeTro_INPS", LRS(35072, oPayment.I_Account))
                                                    End If
                                                    If EmptyString(sMyOwnOrgNo) Then
                                                        Err.Raise(35073, "WriteISO_ZenmeTro_INPS", LRS(35073, oPayment.I_Account))
                                                    End If
                                                End If
                                            End If

                                            ' sOwnerSwiftCode is only filled by the profile lookup
                                            ' above. Without a profile, and with no earlier match,
                                            ' it stays empty and the export stops here.
                                            If EmptyString(sOwnerSwiftCode) Then
                                                Err.Raise(15144, "WriteISO_ZenmeTro_INPS", LRS(15144, " "))
                                            End If

                                            bIsSEPAPayment = IsSEPAPayment(oPayment, sOwnerSwiftCode, True, False)
                                            ' A BIC must be 8 or 11 characters. Its country
                                            ' decides most of the country-specific rules below.
                                            If Not (Len(sOwnerSwiftCode) = 8) And Not (Len(sOwnerSwiftCode) = 11) Then
                                                Err.Raise(15144, "WriteISO_ZenmeTro_INPS", LRS(15144, oPayment.BANK_I_SWIFTCode))
                                            Else
                                                eBankCountryName = FindCountryNameFromSWIFT(sOwnerSwiftCode)
                                            End If

                                            ' The debtor account currency from the profile must be
                                            ' a three-letter code.
                                            If Not Len(sDebtorAccountCurrency) = 3 Then
                                                ' Example: an account currency of EU or EURO raises
                                                ' here, and EUR passes.
                                                Err.Raise(15144, "WriteISO_ZenmeTro_INPS", LRS(15145, oPayment.I_Account))
                                            End If

                                            ' A non-IBAN Swedish account without a type is
                                            ' classified here. Under NoControl an unknown one is
                                            ' treated as Bankgiro, so the Bankgiro rules below
                                            ' apply.
                                            If oPayment.PayType <> "I" And eBankCountryName = BabelFiles.CountryName.Sweden Then
                                                ' An account that passes the IBAN check needs no
                                                ' Swedish type, so only other account numbers are
                                                ' classified.
                                                If Not IsIBANNumber((oPayment.E_Account), False, False, "") Then
                                                    sTmp = ""
                                                    If oPayment.E_AccountType = BabelFiles.AccountType.NoAccountType Then
                                                        ' sTmp is passed in so that its resulting text can
                                                        ' be logged. That text is logged whenever the type
                                                        ' is not found, at every control level, next to the
                                                        ' NoControl fallback to Bankgiro.
                                                        If Not FindTypeOfSwedishAccount(oPayment, sTmp) Then
                                                            If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                                AddToErrorArray("E_Account", LRS(35024, oPayment.E_Account), "0") ' Unrecognized Swedish account
                                                            Else
                                                                oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro
                                                            End If
                                                            AddToErrorArray("E_Account", sTmp, "0") ' Cannot find special Swedish account type
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            ' Set before GrpHdr or PmtInf is started. Any raise
                                            ' after this point still ends in the Catch, so no
                                            ' partial file is saved.
                                            bPaymentsExported = True

                                            ' GrpHdr, only once
                                            If Not bGrpHdrWritten Then
                                                ' GrpHdr is written once, from the first exported
                                                ' payment's babel file and debtor name. Its NbOfTxs
                                                ' is inserted after the writer closes.
                                                writer.WriteStartElement("GrpHdr")
                                                sMessageID = ""
                                                ' A non-empty EDI message number from the babel file
                                                ' is preferred and cleaned by
                                                ' ValidateISO20022Characters. Otherwise
                                                ' CreateMessageReference builds one for this babel
                                                ' file.
                                                If Not EmptyString(oBabel.EDI_MessageNo) Then
                                                    sMessageID = ValidateISO20022Characters(oBabel.EDI_MessageNo, "")
                                                Else
                                                    sMessageID = CreateMessageReference(oBabel, 0)
                                                End If
                                                ' Keeps the last 35 characters. Example: a
                                                ' 40-character id loses its first 5.
                                                sTmp = Right(sMessageID, 35)
                                                writer.WriteStartElement("MsgId")
                                                writer.WriteString(sTmp)
                                                writer.WriteEndElement()

                                                sTmp = ""
                                                ' Now is read once, so the date part and the time
                                                ' part of CreDtTm cannot fall on different days.
                                                Dim dNow As Date = Now
                                                sTmp = Format(dNow, "yyyy-MM-dd")
                                                sTmp = sTmp & "T"
                                                ' The result has the form yyyy-MM-ddTHH:mm:ss in
                                                ' local time, with no time zone and no fraction of a
                                                ' second.
                                                sTmp = sTmp & Format(dNow, "HH:mm:ss")
                                                writer.WriteStartElement("CreDtTm")
                                                writer.WriteString(sTmp)
                                                writer.WriteEndElement()

                                                ' InitgPty carries the debtor client's name and org
                                                ' number from the first exported payment, even when
                                                ' later payments in the file come from other
                                                ' clients.
                                                writer.WriteStartElement("InitgPty")
                                                writer.WriteStartElement("Nm")
                                                writer.WriteString(sMyOwnName)
                                                writer.WriteEndElement()
                                                writer.WriteStartElement("Id")
                                                writer.WriteStartElement("OrgId")
                                                writer.WriteStartElement("Othr")
                                                writer.WriteStartElement("Id")
                                                writer.WriteString(sMyOwnOrgNo)
                                                writer.WriteEndElement()
                                                ' Scheme code CUST is written for the org number
                                                ' here, and again for the division under Dbtr.
                                                writer.WriteStartElement("SchmeNm")
                                                writer.WriteStartElement("Cd")
                                                writer.WriteString("CUST")
                                                ' These seven closes end, in order, Cd, SchmeNm,
                                                ' Othr, OrgId, Id, InitgPty and GrpHdr.
                                                writer.WriteEndElement()
                                                writer.WriteEndElement()
                                                writer.WriteEndElement()
                                                writer.WriteEndElement()
                                                writer.WriteEndElement()
                                                writer.WriteEndElement()
                                                writer.WriteEndElement()
                                                bGrpHdrWritten = True
                                            End If

                                            iNodeCounter = iNodeCounter + 1

                                            ' iNodeCounter is never reset when a block opens for
                                            ' grouping reasons. The forced split therefore comes
                                            ' after every 9999 transactions counted across the
                                            ' whole file, and the payment that forces it counts as
                                            ' 1 in the new block.
                                            If iNodeCounter > iMaxNumberOfTransactions Then
                                                bDoPmtInf = True
                                                iNodeCounter = 1
                                            End If

                                            ' New PmtInf
                                            If bDoPmtInf Then

                                                ' A new PmtInf closes the previous one first.
                                                ' Payment method, service level, local instrument,
                                                ' category purpose, execution date, debtor, debtor
                                                ' account and debtor agent are all taken from the
                                                ' payment that opens the block, and they apply to
                                                ' every transaction written into it.
                                                If bWriteCdtTransferTransaction Then
                                                    ' End last PmtInf
                                                    writer.WriteEndElement()
                                                End If

                                                ' Cleared before the header, so every further
                                                ' payment of this pass is written into this block
                                                ' until a forced split.
                                                bDoPmtInf = False

                                                writer.WriteStartElement("PmtInf")

                                                ' PmtInfId / Maxlength 35
                                                sTmp = ""
                                                ' In VALROBEX_PAIN001 mode the id joins a time stamp
                                                ' or the batch REF_Own with babel, batch and payment
                                                ' indexes, keeping the last 35 characters so the
                                                ' indexes survive.
                                                If Left(sSpecial, 16) = "VALROBEX_PAIN001" Then
                                                    ' In VALROBEX_PAIN001 mode, an empty batch REF_Own
                                                    ' falls back to a time stamp.
                                                    If EmptyString(oBatch.REF_Own) Then
                                                        ' Create from date,BB-profile index,BB-batch index,BB-payment index
                                                        sTmp = Right(Format(Now, "yyMMddHHmmss") & "-" & ValidateISO20022Characters(oBabel.Index.ToString & "-" & oBatch.Index.ToString & "-" & oPayment.Index.ToString, ""), 35)
                                                    Else
                                                        'Use batch.ref_own
                                                        sTmp = Right(ValidateISO20022Characters(Trim(oBatch.REF_Own) & "-" & oBabel.Index.ToString & "-" & oBatch.Index.ToString & "-" & oPayment.Index.ToString, ""), 35)
                                                    End If
                                                ElseIf Len(oBatch.REF_Own) > 0 Then
                                                    ' Normal mode with a batch REF_Own: the id is
                                                    ' REF_Own, a hyphen and the Index of the payment
                                                    ' that opens the block. Example: ABC and index 7
                                                    ' give ABC-7.
                                                    sTmp = Right(ValidateISO20022Characters(Trim(oBatch.REF_Own) & "-" & oPayment.Index.ToString, ""), 35)
                                                Else
                                                    ' Example: message id, then babel index 1 as 0001,
                                                    ' batch counter as 00000 for the first block, and
                                                    ' payment counter 1 as 00000001. 17 digits follow
                                                    ' the id, and only the last 35 characters are kept.
                                                    sTmp = Right(sMessageID & PadLeft(oBabel.Index.ToString, 4, "0") & PadLeft(lBatchCounter.ToString, 5, "0") & PadLeft(lPaymentCounter.ToString, 8, "0"), 35)
                                                End If

                                                sPmtInfId = sTmp
                                                writer.WriteStartElement("PmtInfId")
                                                writer.WriteString(sTmp)
                                                writer.WriteEndElement()

                                                ' *** PAYMENT METHOD ***
                                                '   CHK Payment by cheque
                                                '   TRF Payment by credit transfer
                                                sTmp = ""
                                                ' Cheques are written as CHK only for international
                                                ' payments and for British or Danish debtor banks.
                                                ' Everywhere else the method is TRF.
                                                If oPayment.PayType = "I" Then
                                                    ' Any cheque type other than noCheque makes the
                                                    ' method CHK.
                                                    If oPayment.Cheque = BabelFiles.ChequeType.noCheque Then
                                                        sTmp = "TRF"
                                                    Else
                                                        sTmp = "CHK"
                                                    End If
                                                Else
                                                    If eBankCountryName = BabelFiles.CountryName.Great_Britain Or eBankCountryName = BabelFiles.CountryName.Denmark Then
                                                        If oPayment.Cheque = BabelFiles.ChequeType.noCheque Then
                                                            sTmp = "TRF"
                                                        Else
                                                            sTmp = "CHK"
                                                        End If
                                                    Else
                                                        sTmp = "TRF"
                                                    End If
                                                End If
                                                writer.WriteStartElement("PmtMtd")
                                                writer.WriteString(sTmp)
                                                writer.WriteEndElement()

                                                ' *** BATCH BOOKING ***
                                                writer.WriteStartElement("BtchBookg")
                                                ' BtchBookg is always true. In ISO 20022 this asks
                                                ' for the whole block to be booked as one debit
                                                ' entry.
                                                writer.WriteString("true")
                                                writer.WriteEndElement()

                                                ' *** SERVICE LEVEL ***
                                                sTmp = ""
                                                ' PmtTpInf opened here stays open until after
                                                ' LclInstrm and CtgyPurp.
                                                writer.WriteStartElement("PmtTpInf")
                                                writer.WriteStartElement("SvcLvl")
                                                writer.WriteStartElement("Cd")
                                                ' Service level: Priority gives URGP or SDVA
                                                ' depending on debtor country, own-account transfers
                                                ' give SDVA where supported, and everything else is
                                                ' NURG.
                                                If oPayment.PayType = "I" Then
                                                    If oPayment.Priority Then
                                                        sTmp = "URGP"
                                                    ElseIf oPayment.ToOwnAccount Then
                                                        sTmp = "SDVA"
                                                    Else
                                                        sTmp = "NURG"
                                                    End If
                                                Else
                                                    Select Case eBankCountryName
                                                        ' Canada and USA never use URGP. Priority gives
                                                        ' SDVA, and an own-account transfer without priority
                                                        ' gives NURG.
                                                        Case BabelFiles.CountryName.Canada, BabelFiles.CountryName.USA
                                                            If oPayment.Priority Then
                                                                sTmp = "SDVA"
                                                            Else
                                                                sTmp = "NURG"
                                                            End If
                                                        ' Denmark, Finland and Great Britain treat priority
                                                        ' and own-account alike: either one gives SDVA.
                                                        Case BabelFiles.CountryName.Denmark, BabelFiles.CountryName.Finland, BabelFiles.CountryName.Great_Britain
                                                            If oPayment.Priority Or oPayment.ToOwnAccount Then
                                                                sTmp = "SDVA"
                                                            Else
                                                                sTmp = "NURG"
                                                            End If
                                                        ' Norway and Germany use the same order as
                                                        ' international payments: priority first, then
                                                        ' own-account.
                                                        Case BabelFiles.CountryName.Norway, BabelFiles.CountryName.Germany
                                                            If oPayment.Priority Then
                                                                sTmp = "URGP"
                                                            ElseIf oPayment.ToOwnAccount Then
                                                                sTmp = "SDVA"
                                                            Else
                                                                sTmp = "NURG"
                                                            End If
                                                        ' Poland ignores priority, and only own-account
                                                        ' transfers get SDVA.
                                                        Case BabelFiles.CountryName.Poland
                                                            If oPayment.ToOwnAccount Then
                                                                sTmp = "SDVA"
                                                            Else
                                                                sTmp = "NURG"
                                                            End If
                                                        Case BabelFiles.CountryName.Russia
                                                            sTmp = "NURG"
                                                        ' Any other debtor country ignores own-account, and
                                                        ' only priority changes the code, to URGP.
                                                        Case Else
                                                            If oPayment.Priority Then
                                                                sTmp = "URGP"
                                                            Else
                                                                sTmp = "NURG"
                                                            End If
                                                    End Select
                                                End If
                                                ' Every branch above sets a code, so this NURG
                                                ' fallback does not change the output as written.
                                                If EmptyString(sTmp) Then
                                                    writer.WriteString("NURG")
                                                Else
                                                    writer.WriteString(sTmp)
                                                End If
                                                ' These two closes end Cd and SvcLvl, and PmtTpInf
                                                ' stays open for LclInstrm.
                                                writer.WriteEndElement()
                                                writer.WriteEndElement()

                                                ' *** LOCAL INSTRUMENT ***
                                                If oPayment.PayType = "I" Then
                                                    ' International payments get local instrument IN and
                                                    ' all others DO.
                                                    writer.WriteStartElement("LclInstrm")
                                                    writer.WriteStartElement("Cd")
                                                    writer.WriteString("IN")
                                                    writer.WriteEndElement()
                                                    writer.WriteEndElement()
                                                Else
                                                    writer.WriteStartElement("LclInstrm")
                                                    writer.WriteStartElement("Cd")
                                                    writer.WriteString("DO")
                                                    writer.WriteEndElement()
                                                    writer.WriteEndElement()
                                                End If

                                                ' *** CATEGORY PURPOSE ***
                                                If oPayment.PayType = "S" Then
                                                    ' Pay type S is marked as salary.
                                                    writer.WriteStartElement("CtgyPurp")
                                                    writer.WriteStartElement("Cd")
                                                    writer.WriteString("SALA")
                                                    writer.WriteEndElement()
                                                    writer.WriteEndElement()
                                                End If
                                                ' Closes PmtTpInf. LclInstrm and CtgyPurp must stay
                                                ' inside it.
                                                writer.WriteEndElement()

                                                ' *** REQUESTED EXECUTION DATE ***
                                                sTmp = ""
                                                ' The date 19900101 stands for no date given and is
                                                ' replaced by today.
                                                If oPayment.DATE_Payment = "19900101" Then
                                                    sTmp = Format(Now, "yyyy-MM-dd")
                                                Else
                                                    sTmp = FormatISO20022Date(oPayment.DATE_Payment)
                                                End If
                                                writer.WriteStartElement("ReqdExctnDt")
                                                writer.WriteString(sTmp)
                                                writer.WriteEndElement()

                                                ' *** Debitor ***
                                                writer.WriteStartElement("Dbtr")
                                                sTmp = ""
                                                bI_NameUsed = False
                                                ' The payment's own I_Name wins over the debtor
                                                ' client's name from the profile. Either way, the
                                                ' name comes from the payment that opens this block.
                                                If Not EmptyString(oPayment.I_Name) Then
                                                    sTmp = ValidateISO20022Characters(oPayment.I_Name, "I_Name")
                                                    bI_NameUsed = True
                                                Else
                                                    sTmp = sMyOwnName
                                                End If
                                                If Not EmptyString(sTmp) Then
                                                    ' Names over 40 characters are logged but still
                                                    ' written, up to 70.
                                                    If Len(sTmp) > 40 Then
                                                        AddToErrorArray("I_Name", LRS(15141), "0")
                                                    End If
                                                    writer.WriteStartElement("Nm")
                                                    ' Example: a 50-character name is logged and written
                                                    ' whole. An 80-character name is logged and cut to
                                                    ' its first 70 characters.
                                                    writer.WriteString(Left(sTmp, 70))
                                                    writer.WriteEndElement()
                                                End If
                                                ' Finnish debtor banks get no debtor Id. All others
                                                ' require a division, which is written with scheme
                                                ' CUST.
                                                If Not (eBankCountryName = BabelFiles.CountryName.Finland) Then
                                                    If Not EmptyString(sMyOwnDivision) Then
                                                        writer.WriteStartElement("Id")
                                                        writer.WriteStartElement("OrgId")
                                                        writer.WriteStartElement("Othr")
                                                        writer.WriteStartElement("Id")
                                                        writer.WriteString(sMyOwnDivision)
                                                        writer.WriteEndElement()
                                                        writer.WriteStartElement("SchmeNm")
                                                        writer.WriteStartElement("Cd")
                                                        writer.WriteString("CUST")
                                                        writer.WriteEndElement()
                                                        writer.WriteEndElement()
                                                        writer.WriteEndElement()
                                                        writer.WriteEndElement()
                                                        writer.WriteEndElement()
                                                    Else
                                                        Err.Raise(15157, "WriteISO_ZenmeTro_INPS", LRS(15157, oPayment.BANK_I_SWIFTCode))
                                                    End If
                                                End If
                                                ' Closes Dbtr. For Finnish debtor banks it holds
                                                ' only Nm.
                                                writer.WriteEndElement()

                                                ' *** Debitor account ***
                                                writer.WriteStartElement("DbtrAcct")
                                                writer.WriteStartElement("Id")
                                                sTmp = ""
                                                ' The debtor account is written exactly as stored,
                                                ' without trimming.
                                                sTmp = oPayment.I_Account
                                                iIBANResult = IsIBANNumber(sTmp, True, False, "")
                                                ' Result -1 is written as IBAN. Result -2 is also
                                                ' written as IBAN but logged under control levels
                                                ' above zero. Anything else is written as Othr.
                                                If iIBANResult = -1 Then
                                                    writer.WriteStartElement("IBAN")
                                                    writer.WriteString(sTmp)
                                                    writer.WriteEndElement()
                                                ElseIf iIBANResult = -2 Then
                                                    writer.WriteStartElement("IBAN")
                                                    writer.WriteString(sTmp)
                                                    writer.WriteEndElement()
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        AddToErrorArray("I_Account", LRS(15142, sTmp), "0")
                                                    End If
                                                Else
                                                    ' Othr carries the account as Id, followed by a
                                                    ' scheme code.
                                                    writer.WriteStartElement("Othr")
                                                    writer.WriteStartElement("Id")
                                                    writer.WriteString(sTmp)
                                                    writer.WriteEndElement()
                                                    writer.WriteStartElement("SchmeNm")
                                                    writer.WriteStartElement("Cd")
                                                    ' For this debtor BIC, pay codes 341 to 350 use BBAN
                                                    ' and all others use BGNR.
                                                    If sOwnerSwiftCode = "NDEASESS" Then
                                                        ' Val reads the leading digits of PayCode, and a
                                                        ' non-numeric code gives 0. Example: 345 gives BBAN,
                                                        ' while 301 or an empty code gives BGNR.
                                                        If Val(oPayment.PayCode) > 340 And Val(oPayment.PayCode) < 351 Then
                                                            writer.WriteString("BBAN")
                                                        Else
                                                            writer.WriteString("BGNR")
                                                        End If
                                                    Else
                                                        writer.WriteString("BBAN")
                                                    End If
                                                    writer.WriteEndElement()
                                                    writer.WriteEndElement()
                                                    writer.WriteEndElement()
                                                End If
                                                ' These two closes end Id and DbtrAcct.
                                                writer.WriteEndElement()
                                                writer.WriteEndElement()

                                                ' *** Debitor agent - BIC ***
                                                writer.WriteStartElement("DbtrAgt")
                                                ' DbtrAgt carries only the debtor BIC from the
                                                ' profile lookup.
                                                writer.WriteStartElement("FinInstnId")
                                                writer.WriteStartElement("BIC")
                                                writer.WriteString(sOwnerSwiftCode)
                                                writer.WriteEndElement()
                                                writer.WriteEndElement()
                                                writer.WriteEndElement()

                                                ' The batch counter rises after the block header, so
                                                ' the first PmtInfId built from it uses 00000.
                                                lBatchCounter = lBatchCounter + 1
                                                bWriteCdtTransferTransaction = True
                                            End If

                                            sEndToEnd = ""
                                            ' End-to-end reference precedence: REF_EndToEnd wins
                                            ' over everything. Next, for ImportFormat 33, comes
                                            ' the first invoice's REF_Own, or else the payment's
                                            ' REF_Own. Then, in PAYMUL mode, comes the payment's
                                            ' REF_Own, and otherwise the generated value.
                                            If Len(oPayment.REF_Own) > 0 And bPAYMUL Then
                                                ' Cleaned with field name PAYERSREFERENCE and cut to
                                                ' its last 35 characters.
                                                sEndToEnd = Right(ValidateISO20022Characters(Trim(oPayment.REF_Own), "PAYERSREFERENCE"), 35)
                                            Else
                                                ' Example of the generated value: message id, babel
                                                ' index padded to 4, batch index padded to 5 and
                                                ' payment counter padded to 8, keeping the last 35
                                                ' characters. A message id longer than 18 characters
                                                ' loses its start. This value uses oBatch.Index,
                                                ' where PmtInfId uses lBatchCounter.
                                                sEndToEnd = Right(sMessageID & PadLeft(oBabel.Index.ToString, 4, "0") & PadLeft(oBatch.Index.ToString, 5, "0") & PadLeft(lPaymentCounter.ToString, 8, "0"), 35)
                                            End If

                                            ' Counted as soon as CdtTrfTxInf opens, so
                                            ' transactions that later get no Amt still count.
                                            writer.WriteStartElement("CdtTrfTxInf")
                                            nNumberOfTransactions = nNumberOfTransactions + 1

                                            ' Records on the payment which PmtInf block it was
                                            ' written into.
                                            oPayment.Ref_Own_PelnoVikGenerated = sPmtInfId
                                            ' sTmp becomes the InstrId source. For ImportFormat 33
                                            ' it is the first invoice's REF_Own, or the payment's
                                            ' own when there are no invoices, and it replaces the
                                            ' end-to-end value as well. For every other format it
                                            ' is the payment's REF_Own.
                                            If oPayment.ImportFormat = 33 Then
                                                If oPayment.Invoices.Count > 0 Then
                                                    ' Invoices is indexed from 1 here.
                                                    sTmp = Trim(oPayment.Invoices.Item(1).REF_Own)
                                                    sEndToEnd = sTmp
                                                Else
                                                    sTmp = Trim(oPayment.REF_Own)
                                                    sEndToEnd = sTmp
                                                End If
                                            Else
                                                sTmp = Trim(oPayment.REF_Own)
                                            End If

                                            ' PmtId is opened even when neither InstrId nor
                                            ' EndToEndId follows.
                                            writer.WriteStartElement("PmtId")
                                            ' An empty reference writes no InstrId element at all.
                                            If Not EmptyString(sTmp) Then
                                                writer.WriteStartElement("InstrId")
                                                sTmp = ValidateISO20022Characters(sTmp, "PAYERSREFERENCE")
                                                ' Under control levels above zero, a reference over
                                                ' 35 characters is logged and not written, which
                                                ' leaves InstrId empty.
                                                If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                    ' The length is measured after cleaning. Under
                                                    ' NoControl a longer reference is written in full.
                                                    If Len(sTmp) > 35 Then
                                                        AddToErrorArray("PAYERSREFERENCE", LRS(15183, CStr(35)), "1")
                                                    Else
                                                        writer.WriteString(ValidateISO20022Characters(sTmp, "PAYERSREFERENCE"))
                                                    End If
                                                Else
                                                    writer.WriteString(ValidateISO20022Characters(sTmp, "PAYERSREFERENCE"))
                                                End If
                                                writer.WriteEndElement()
                                            End If

                                            ' End To End ref
                                            If Not EmptyString(oPayment.REF_EndToEnd) Then
                                                sEndToEnd = Trim(oPayment.REF_EndToEnd)
                                            End If
                                            If Not EmptyString(sEndToEnd) Then
                                                ' Cleaned before measuring, so the 35-character test
                                                ' applies to the text as it will be written.
                                                sEndToEnd = ValidateISO20022Characters(sEndToEnd, "")
                                                writer.WriteStartElement("EndToEndId")
                                                If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                    If Len(sEndToEnd) > 35 Then
                                                        AddToErrorArray("ENDTOENDREFERENCE", LRS(15183, CStr(35)), "1")
                                                    Else
                                                        writer.WriteString(sEndToEnd)
                                                    End If
                                                Else
                                                    ' Under NoControl the reference is written whatever
                                                    ' its length.
                                                    writer.WriteString(sEndToEnd)
                                                End If
                                                writer.WriteEndElement()
                                            Else
                                                ' A missing end-to-end reference is logged under
                                                ' control levels above zero, and no EndToEndId is
                                                ' written.
                                                If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                    AddToErrorArray("ENDTOENDREFERENCE", LRS(15183, CStr(35)), "1")
                                                End If
                                            End If
                                            writer.WriteEndElement()

                                            ' *** Amount ***
                                            If EmptyString(oPayment.MON_TransferCurrency) Then
                                                ' An empty transfer currency takes the invoice
                                                ' currency on the payment itself.
                                                oPayment.MON_TransferCurrency = oPayment.MON_InvoiceCurrency
                                            End If
                                            ' The length check only logs. The value is still
                                            ' compared and used below.
                                            If Not (Len(oPayment.MON_TransferCurrency) = 3) Then
                                                AddToErrorArray("MON_TransferCurrency", LRS(15147, oPayment.MON_InvoiceCurrency), "1")
                                            End If
                                            ' SEPA payments must be in EUR.
                                            If bIsSEPAPayment And oPayment.MON_TransferCurrency <> "EUR" Then
                                                AddToErrorArray("MON_TransferCurrency", LRS(15155), "1")
                                            End If
                                            sCurrency = ""
                                            ' When transfer and invoice currencies differ, no Amt
                                            ' is written and an error is logged. The transaction
                                            ' is still counted in the GrpHdr NbOfTxs.
                                            If oPayment.MON_InvoiceCurrency = oPayment.MON_TransferCurrency Or EmptyString(oPayment.MON_TransferCurrency) Then
                                                writer.WriteStartElement("Amt")
                                                writer.WriteStartElement("InstdAmt")
                                                writer.WriteStartAttribute("Ccy")
                                                If EmptyString(oPayment.MON_TransferCurrency) Then
                                                    writer.WriteValue(oPayment.MON_InvoiceCurrency)
                                                    sCurrency = oPayment.MON_InvoiceCurrency
                                                Else
                                                    writer.WriteValue(oPayment.MON_TransferCurrency)
                                                    sCurrency = oPayment.MON_TransferCurrency
                                                End If
                                                writer.WriteEndAttribute()
                                                ' On this branch the two currencies are equal, so
                                                ' the invoice amount is written under the transfer
                                                ' currency, with a period as decimal separator.
                                                writer.WriteString(ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", "."))
                                                nTotalAmount = nTotalAmount + oPayment.MON_InvoiceAmount
                                                ' These two closes end InstdAmt and Amt.
                                                writer.WriteEndElement()
                                                writer.WriteEndElement()
                                            Else
                                                AddToErrorArray("MON_TransferCurrency", LRS(15159, oPayment.MON_TransferCurrency), "1")
                                            End If

                                            ' *** Exchange rate information ***
                                            If Not (oPayment.FRW_ForwardContractRate = 0) Then
                                                ' Any non-zero forward contract rate raises here.
                                                ' The Catch below turns that into an exception for
                                                ' the whole file.
                                                Err.Raise(15146, "WriteISO_ZenmeTro_INPS", "ForwardContractRate: You've trying to create a sort of payment that is not possible in this format!" & vbCrLf & "Please contact Your dealer!")
                                                If EmptyString(oPayment.FRW_ForwardContractNo) Then
                                                    AddToErrorArray("FRW_FORWARDCONTRACTNO", LRS(15132), "1")
                                                Else
                                                    writer.WriteStartElement("XchgRateInf")
                                                    writer.WriteStartElement("XchgRate")
                                                    writer.WriteString(ConvertFromAmountToString(oPayment.FRW_ForwardContractRate, "", "."))
                                                    writer.WriteEndElement()
                                                    writer.WriteStartElement("RateTp")
                                                    writer.WriteString("SALE")
                                                    writer.WriteEndElement()
                                                    writer.WriteStartElement("CtrctId")
                                                    writer.WriteString(Trim(oPayment.FRW_ForwardContractNo))
                                                    writer.WriteEndElement()
                                                    writer.WriteEndElement()
                                                End If
                                            ElseIf Not (oPayment.ERA_ExchRateAgreed = 0) Then
                                                ' Any non-zero agreed exchange rate raises here as
                                                ' well, so neither rate kind ends up in the file.
                                                Err.Raise(15146, "WriteISO_ZenmeTro_INPS", "ExchangerateAgreed: You've trying to create a sort of payment that is not possible in this format!" & vbCrLf & "Please contact Your dealer!")
                                                If EmptyString(oPayment.ERA_DealMadeWith) Then
                                                    AddToErrorArray("ERA_DEALMADEWITH", LRS(15133), "1")
                                                Else
                                                    writer.WriteStartElement("XchgRateInf")
                                                    writer.WriteStartElement("XchgRate")
                                                    writer.WriteString(ConvertFromAmountToString(oPayment.FRW_ForwardContractRate, "", "."))
                                                    writer.WriteEndElement()
                                                    writer.WriteStartElement("RateTp")
                                                    writer.WriteString("AGRD")
                                                    writer.WriteEndElement()
                                                    writer.WriteStartElement("CtrctId")
                                                    writer.WriteString(ValidateISO20022Characters(Trim(oPayment.ERA_DealMadeWith), "ERA_DEALMADEWITH"))
                                                    writer.WriteEndElement()
                                                    writer.WriteEndElement()
                                                End If
                                            End If

                                            ' *** Charges ***
                                            writer.WriteStartElement("ChrgBr")
                                            ' Charge bearer: domestic and abroad charges on the
                                            ' payer give DEBT. Domestic only gives SLEV for SEPA
                                            ' and SHAR otherwise. Abroad only gives SHAR, and
                                            ' neither gives CRED.
                                            If oPayment.MON_ChargeMeDomestic Then
                                                If oPayment.MON_ChargeMeAbroad Then
                                                    writer.WriteString("DEBT")
                                                Else
                                                    If bIsSEPAPayment Then
                                                        writer.WriteString("SLEV")
                                                    Else
                                                        writer.WriteString("SHAR")
                                                    End If
                                                End If
                                            Else
                                                If oPayment.MON_ChargeMeAbroad Then
                                                    writer.WriteString("SHAR")
                                                Else
                                                    writer.WriteString("CRED")
                                                End If
                                            End If
                                            writer.WriteEndElement()

                                            ' *** Intermediary ***
                                            If Not EmptyString(oPayment.BANK_I_SWIFTCode) And oPayment.PayType = "I" Then
                                                If eBankCountryName = BabelFiles.CountryName.Canada Or eBankCountryName = BabelFiles.CountryName.Denmark Or eBankCountryName = BabelFiles.CountryName.Germany Or eBankCountryName = BabelFiles.CountryName.Great_Britain Or eBankCountryName = BabelFiles.CountryName.Lithuania Or eBankCountryName = BabelFiles.CountryName.USA Then
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        Err.Raise(15146, "WriteISO_ZenmeTro_INPS", "Intermediary bank: The use of intermediary bank is not allowed for Canada, Denmark, Germany, UK, Lithusania or USA!" & vbCrLf & "Please contact Your dealer!")
                                                    End If
                                                End If
                                                ' Any international payment with an intermediary BIC
                                                ' raises here, whatever the control level. The first
                                                ' raise, inside the country check, only gives a
                                                ' different message.
                                                Err.Raise(15146, "WriteISO_ZenmeTro_INPS", "Intermediary bank: You've trying to create a sort of payment that is not yet tested in PelnoVik!" & vbCrLf & "Please contact Your dealer!")
                                                If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                    If Not (Len(oPayment.BANK_I_SWIFTCode) = 8) And Not (Len(oPayment.BANK_I_SWIFTCode) = 11) Then
                                                        AddToErrorArray("BANK_I_SWIFTCODE", LRS(15148, oPayment.BANK_I_SWIFTCode), "1")
                                                    End If
                                                End If
                                                writer.WriteStartElement("IntrmyAgt1")
                                                writer.WriteStartElement("FinInstnId")
                                                writer.WriteStartElement("BIC")
                                                writer.WriteString(Trim(oPayment.BANK_I_SWIFTCode))
                                                writer.WriteEndElement()
                                                writer.WriteEndElement()
                                                writer.WriteEndElement()
                                            End If

                                            ' *** Creditor agent ***
                                            bCdtrAgtStarted = False
                                            bBranchRequired = False
                                            ' SEPA payments, except Finnish domestic ones, always
                                            ' get a CdtrAgt with BIC. An invalid length is logged
                                            ' but the value is still written.
                                            If bIsSEPAPayment And Not (eBankCountryName = BabelFiles.CountryName.Finland And oPayment.PayType = "D") Then
                                                writer.WriteStartElement("CdtrAgt")
                                                writer.WriteStartElement("FinInstnId")
                                                If Not (Len(oPayment.BANK_SWIFTCode) = 8) And Not (Len(oPayment.BANK_SWIFTCode) = 11) Then
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        AddToErrorArray("BANK_SWIFTCODE", LRS(15148, oPayment.BANK_SWIFTCode), "1")
                                                    End If
                                                End If
                                                ' Only BIC is closed here. FinInstnId and CdtrAgt
                                                ' stay open, so a clearing id, bank name and address
                                                ' can still be added inside them.
                                                writer.WriteStartElement("BIC")
                                                writer.WriteString(oPayment.BANK_SWIFTCode)
                                                bCdtrAgtStarted = True
                                                writer.WriteEndElement()
                                            Else
                                                ' International payments get a creditor agent BIC
                                                ' only when one is given. A wrong length raises
                                                ' under control levels above zero.
                                                If oPayment.PayType = "I" And Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                                    writer.WriteStartElement("CdtrAgt")
                                                    writer.WriteStartElement("FinInstnId")
                                                    writer.WriteStartElement("BIC")
                                                    If (Not (Len(oPayment.BANK_SWIFTCode) = 8) And Not (Len(oPayment.BANK_SWIFTCode) = 11)) And Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                                        If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                            Err.Raise(15146, "WriteISO_ZenmeTro_INPS", "No valid BIC-code is stated for this check-payment." & vbCrLf & "Please contact Your dealer!")
                                                        End If
                                                    End If
                                                    ' Under NoControl a BIC of the wrong length is
                                                    ' written as given.
                                                    writer.WriteString(oPayment.BANK_SWIFTCode)
                                                    bCdtrAgtStarted = True
                                                    writer.WriteEndElement()
                                                ElseIf oPayment.PayType = "D" Then
                                                    Select Case eBankCountryName
                                                        ' A Finnish domestic BIC is written only when it is
                                                        ' 8 or 11 characters. Other lengths are logged only
                                                        ' under TightControl.
                                                        Case BabelFiles.CountryName.Finland
                                                            If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                                                If Len(oPayment.BANK_SWIFTCode) = 8 Or Len(oPayment.BANK_SWIFTCode) = 11 Then
                                                                    writer.WriteStartElement("CdtrAgt")
                                                                    writer.WriteStartElement("FinInstnId")
                                                                    writer.WriteStartElement("BIC")
                                                                    writer.WriteString(oPayment.BANK_SWIFTCode)
                                                                    bCdtrAgtStarted = True
                                                                    writer.WriteEndElement()
                                                                Else
                                                                    If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                        AddToErrorArray("BANK_SWIFTCODE", LRS(15148, oPayment.BANK_SWIFTCode), "1")
                                                                    End If
                                                                End If
                                                            End If
                                                        Case BabelFiles.CountryName.Germany
                                                            bBranchRequired = True
                                                        Case BabelFiles.CountryName.Great_Britain
                                                            bBranchRequired = True
                                                    End Select
                                                End If
                                            End If

                                            ' Clearing system / branch
                                            If oPayment.BANK_BranchType > 1 Then
                                                ' A branch type above 1 adds a clearing member id.
                                                ' It opens CdtrAgt here if no BIC opened it.
                                                If Not bCdtrAgtStarted Then
                                                    writer.WriteStartElement("CdtrAgt")
                                                    writer.WriteStartElement("FinInstnId")
                                                    bCdtrAgtStarted = True
                                                End If
                                                ' ClrSysMmbId holds ClrSysId with its Cd, then MmbId
                                                ' with the branch number.
                                                writer.WriteStartElement("ClrSysMmbId")
                                                writer.WriteStartElement("ClrSysId")
                                                writer.WriteStartElement("Cd")
                                                sTmp = ""
                                                ' Example: a sort code maps to GBDSC, and Fedwire
                                                ' and US_ABA both map to USABA.
                                                Select Case oPayment.BANK_BranchType
                                                    Case BabelFiles.BankBranchType.Bankleitzahl
                                                        sTmp = "DEBLZ"
                                                    Case BabelFiles.BankBranchType.Bankleitzahl_Austria
                                                        sTmp = "ATBLZ"
                                                    Case BabelFiles.BankBranchType.BSB
                                                        sTmp = "AUBSB"
                                                    Case BabelFiles.BankBranchType.CC
                                                        sTmp = "CACPA"
                                                    Case BabelFiles.BankBranchType.Chips
                                                        sTmp = "USPID"
                                                    Case BabelFiles.BankBranchType.Fedwire
                                                        sTmp = "USABA"
                                                    Case BabelFiles.BankBranchType.SortCode
                                                        sTmp = "GBDSC"
                                                    Case BabelFiles.BankBranchType.US_ABA
                                                        sTmp = "USABA"
                                                    Case Else
                                                        ' An unknown branch type is logged and leaves Cd
                                                        ' empty. MmbId is still written, even when the
                                                        ' branch number is empty.
                                                        AddToErrorArray("BENBANKID_BRANCH", LRS(15161, Trim(Str(oPayment.BANK_BranchType))), "1")
                                                End Select
                                                writer.WriteString(sTmp)
                                                If EmptyString(oPayment.BANK_BranchNo) Then
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        AddToErrorArray("BENBANKID_BRANCH", LRS(30011, oPayment.BANK_BranchNo), "1")
                                                    End If
                                                End If
                                                ' These two closes end Cd and ClrSysId before MmbId
                                                ' is written.
                                                writer.WriteEndElement()
                                                writer.WriteEndElement()
                                                writer.WriteStartElement("MmbId")
                                                writer.WriteString(oPayment.BANK_BranchNo)
                                                writer.WriteEndElement()
                                                ' Closes ClrSysMmbId. FinInstnId and CdtrAgt stay
                                                ' open for the bank name.
                                                writer.WriteEndElement()
                                            Else
                                                ' German and British domestic payments need a branch
                                                ' code when they have no branch type.
                                                If bBranchRequired Then
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        AddToErrorArray("BENBANKID_BRANCH", LRS(15164), "1")
                                                    End If
                                                End If
                                            End If

                                            ' Bank name and address
                                            bOK = False
                                            ' For non-Finnish debtor banks, any non-empty bank
                                            ' name is written.
                                            If Not EmptyString(oPayment.BANK_Name) Then
                                                ' For Finnish debtor banks, the creditor bank name
                                                ' is written only with a two-letter bank country
                                                ' code, unless control is off.
                                                If eBankCountryName = BabelFiles.CountryName.Finland Then
                                                    If Not (Len(oPayment.BANK_CountryCode) = 2) Then
                                                        If eControlLevel = BabelFiles.ControlLevel.NoControl Then
                                                            bOK = True
                                                        Else
                                                            bOK = False
                                                        End If
                                                    Else
                                                        bOK = True
                                                    End If
                                                Else
                                                    bOK = True
                                                End If
                                            End If
                                            If bOK Then
                                                ' Nm follows BIC and ClrSysMmbId inside FinInstnId,
                                                ' as the schema orders them, which is why the name
                                                ' and address come after the clearing id.
                                                If Not bCdtrAgtStarted Then
                                                    writer.WriteStartElement("CdtrAgt")
                                                    writer.WriteStartElement("FinInstnId")
                                                    bCdtrAgtStarted = True
                                                End If
                                                writer.WriteStartElement("Nm")
                                                writer.WriteString(ValidateISO20022Characters(Trim(oPayment.BANK_Name), ""))
                                                writer.WriteEndElement()
                                                ' RearrangeBankAddress is called on the payment
                                                ' before its address lines are read, so the lines
                                                ' tested below are the ones it leaves.
                                                RearrangeBankAddress(oPayment, True, False)
                                                If Not EmptyString(oPayment.BANK_Adr1) Then
                                                    ' The three lines joined by spaces are used only for
                                                    ' the TightControl length check. Only Adr1, cut to
                                                    ' 140 characters, is written as AdrLine.
                                                    sTmp = Trim(oPayment.BANK_Adr1) & " " & Trim(oPayment.BANK_Adr2) & " " & Trim(oPayment.BANK_Adr3)
                                                    If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                        If Len(sTmp) > 140 Then
                                                            AddToErrorArray("BENEFICIARYADDRESS2", LRS(15165), "1")
                                                        End If
                                                    End If
                                                    writer.WriteStartElement("PstlAdr")
                                                    ' Ctry comes before AdrLine inside PstlAdr, as the
                                                    ' schema orders them.
                                                    If Not EmptyString(oPayment.BANK_CountryCode) Then
                                                        If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                            If Not (Len(oPayment.BANK_CountryCode) = 2) Then
                                                                AddToErrorArray("BENEFICIARYBANKCOUNTRY", LRS(15166), "1")
                                                            End If
                                                        End If
                                                        writer.WriteStartElement("Ctry")
                                                        writer.WriteString(oPayment.BANK_CountryCode)
                                                        writer.WriteEndElement()
                                                    End If
                                                    writer.WriteStartElement("AdrLine")
                                                    writer.WriteString(ValidateISO20022Characters(Left(Trim(oPayment.BANK_Adr1), 140), ""))
                                                    writer.WriteEndElement()
                                                    ' Closes PstlAdr.
                                                    writer.WriteEndElement()
                                                End If
                                            End If
                                            ' Every path above that opens CdtrAgt also opens
                                            ' FinInstnId and sets bCdtrAgtStarted. These two
                                            ' closes depend on that pairing.
                                            If bCdtrAgtStarted Then
                                                writer.WriteEndElement()
                                                writer.WriteEndElement()
                                            End If

                                            ' *** Creditor ***
                                            bWriteCdtr = False
                                            ' Any cheque type above zero takes this path. Example:
                                            ' a cheque with a name and a city but no Adr1 is
                                            ' logged under control levels above zero. It gets no
                                            ' Cdtr element except under NoControl.
                                            If oPayment.Cheque > 0 Then
                                                bOK = True
                                                If EmptyString(oPayment.E_Name) Then
                                                    bOK = False
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        AddToErrorArray("BENEFICIARYADDRESS1", LRS(15167), "1")
                                                    End If
                                                End If
                                                If EmptyString(oPayment.E_Adr1) Then
                                                    bOK = False
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        AddToErrorArray("BENEFICIARYADDRESS2", LRS(15168), "1")
                                                    End If
                                                End If
                                                If EmptyString(oPayment.E_City) Then
                                                    bOK = False
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        AddToErrorArray("BENEFICIARYADDRESS4", LRS(15169), "1")
                                                    End If
                                                End If
                                                ' A cheque needs creditor name, first address line
                                                ' and city. Without them the Cdtr element is left
                                                ' out, except under NoControl.
                                                If bOK Then
                                                    bWriteCdtr = True
                                                ElseIf eControlLevel = BabelFiles.ControlLevel.NoControl Then
                                                    bWriteCdtr = True
                                                End If
                                            Else
                                                ' Non-cheque international payments always allow
                                                ' Cdtr.
                                                If oPayment.PayType = "I" Then
                                                    bWriteCdtr = True
                                                Else
                                                    Select Case eBankCountryName
                                                        Case BabelFiles.CountryName.Sweden
                                                            ' Swedish Bankgiro creditors are written only with
                                                            ' name, city and zip, and PlusGiro creditors are
                                                            ' never written.
                                                            If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                                bOK = True
                                                                If EmptyString(oPayment.E_Name) Then
                                                                    bOK = False
                                                                End If
                                                                If EmptyString(oPayment.E_City) Then
                                                                    bOK = False
                                                                End If
                                                                If EmptyString(oPayment.E_Zip) Then
                                                                    bOK = False
                                                                End If
                                                                ' Example: a Bankgiro creditor with a name and a
                                                                ' city but no zip gets no Cdtr element.
                                                                bWriteCdtr = bOK
                                                            ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Then
                                                                bWriteCdtr = False
                                                            Else
                                                                bWriteCdtr = True
                                                            End If
                                                        Case BabelFiles.CountryName.Finland
                                                            If Not EmptyString(oPayment.E_Name) Then
                                                                If EmptyString(oPayment.E_CountryCode) Or Not (Len(oPayment.E_CountryCode) = 2) Then
                                                                    ' A Finnish creditor with a name but no valid
                                                                    ' two-letter country code is set to FI on the
                                                                    ' payment itself.
                                                                    oPayment.E_CountryCode = "FI"
                                                                End If
                                                            End If
                                                            bWriteCdtr = True
                                                        Case Else
                                                            bWriteCdtr = True
                                                    End Select
                                                End If
                                            End If

                                            If bWriteCdtr Then
                                                ' A Cdtr element needs a name. Without one nothing
                                                ' is written here, and the check further down
                                                ' decides whether that is logged.
                                                If Not EmptyString(oPayment.E_Name) Then
                                                    writer.WriteStartElement("Cdtr")
                                                    writer.WriteStartElement("Nm")
                                                    writer.WriteString(ValidateISO20022Characters(oPayment.E_Name, "BENEFICIARYADDRESS1"))
                                                    writer.WriteEndElement()

                                                    bWriteOrgNo = False
                                                    ' A creditor org number may be written for Finnish
                                                    ' debtor banks at any pay type. For Danish, Baltic,
                                                    ' Polish and Russian ones it is written only on
                                                    ' domestic payments.
                                                    If eBankCountryName = BabelFiles.CountryName.Finland Then
                                                        If Not EmptyString(oPayment.e_OrgNo) Then
                                                            bWriteOrgNo = True
                                                        End If
                                                    ElseIf eBankCountryName = BabelFiles.CountryName.Denmark Or eBankCountryName = BabelFiles.CountryName.Baltic Or eBankCountryName = BabelFiles.CountryName.Poland Or eBankCountryName = BabelFiles.CountryName.Russia Then
                                                        If oPayment.PayType = "D" Then
                                                            If Not EmptyString(oPayment.e_OrgNo) Then
                                                                bWriteOrgNo = True
                                                            End If
                                                        End If
                                                    End If

                                                    ' A structured address is used only for
                                                    ' non-international payments that have both city and
                                                    ' zip. Everything else goes through the unstructured
                                                    ' branch.
                                                    If Not EmptyString(oPayment.E_City) And Not EmptyString(oPayment.E_Zip) Then
                                                        If oPayment.PayType = "I" Then
                                                            bStructured = False
                                                        Else
                                                            bStructured = True
                                                        End If
                                                    Else
                                                        bStructured = False
                                                    End If

                                                    If bStructured Then
                                                        ' Structured address
                                                        writer.WriteStartElement("PstlAdr")
                                                        sTmp = ""
                                                        ' The address lines are trimmed and joined with
                                                        ' single spaces. Example: Main Street and Block 2
                                                        ' give Main Street Block 2.
                                                        If Not EmptyString(oPayment.E_Adr1) Then
                                                            sTmp = Trim(oPayment.E_Adr1)
                                                        End If
                                                        If Not EmptyString(oPayment.E_Adr2) Then
                                                            sTmp = sTmp & " " & Trim(oPayment.E_Adr2)
                                                        End If
                                                        If Not EmptyString(oPayment.E_Adr3) Then
                                                            sTmp = sTmp & " " & Trim(oPayment.E_Adr3)
                                                        End If
                                                        sTmp = Trim(sTmp)
                                                        ' Limits: street 70, zip 9, town 35. TightControl
                                                        ' logs, NormalControl truncates, and NoControl
                                                        ' writes the full value.
                                                        If Len(sTmp) > 70 Then
                                                            If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                AddToErrorArray("BENEFICIARYADDRESS2", LRS(15170), "1")
                                                            ElseIf eControlLevel = BabelFiles.ControlLevel.NormalControl Then
                                                                sTmp = Left(sTmp, 70)
                                                            End If
                                                        End If
                                                        ' StrtNm is left out when all address lines are
                                                        ' empty.
                                                        If Not EmptyString(sTmp) Then
                                                            writer.WriteStartElement("StrtNm")
                                                            writer.WriteString(ValidateISO20022Characters(sTmp, "BENEFICIARYADDRESS2"))
                                                            writer.WriteEndElement()
                                                        End If

                                                        sTmp = Trim(oPayment.E_Zip)
                                                        If Len(sTmp) > 9 Then
                                                            If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                AddToErrorArray("BENEFICIARYZIP", LRS(15171), "1")
                                                            ElseIf eControlLevel = BabelFiles.ControlLevel.NormalControl Then
                                                                sTmp = Left(sTmp, 9)
                                                            End If
                                                        End If
                                                        If Not EmptyString(sTmp) Then
                                                            writer.WriteStartElement("PstCd")
                                                            writer.WriteString(ValidateISO20022Characters(sTmp, "BENEFICIARYADDRESS4"))
                                                            writer.WriteEndElement()
                                                        End If

                                                        sTmp = Trim(oPayment.E_City)
                                                        If Len(sTmp) > 35 Then
                                                            If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                AddToErrorArray("BENEFICIARYZIP", LRS(15172, "35"), "1")
                                                            ElseIf eControlLevel = BabelFiles.ControlLevel.NormalControl Then
                                                                sTmp = Left(sTmp, 35)
                                                            End If
                                                        End If
                                                        If Not EmptyString(sTmp) Then
                                                            writer.WriteStartElement("TwnNm")
                                                            writer.WriteString(ValidateISO20022Characters(sTmp, "BENEFICIARYADDRESS4"))
                                                            writer.WriteEndElement()
                                                        End If

                                                        ' Ctry is written only for a two-letter code. Other
                                                        ' non-empty codes are logged under TightControl.
                                                        If Len(oPayment.E_CountryCode) = 2 Then
                                                            writer.WriteStartElement("Ctry")
                                                            writer.WriteString(ValidateISO20022Characters(oPayment.E_CountryCode, "BENEFICIARYADDRESS4"))
                                                            writer.WriteEndElement()
                                                        Else
                                                            If Not EmptyString(oPayment.E_CountryCode) Then
                                                                If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                    AddToErrorArray("BENEFICIARYCOUNTRY", LRS(15173), "1")
                                                                End If
                                                            End If
                                                        End If
                                                        ' Closes the structured PstlAdr.
                                                        writer.WriteEndElement()
                                                    Else
                                                        ' Unstructured address
                                                        bCountryCodeCreditorIncluded = False
                                                        ' A two-letter creditor country code is used as it
                                                        ' stands.
                                                        If Len(oPayment.E_CountryCode) = 2 Then
                                                            bCountryCodeCreditorIncluded = True
                                                        Else
                                                            If oPayment.PayType <> "I" Then
                                                                ' In a BIC, characters 5 and 6 are the country code.
                                                                ' Domestic payments take the creditor country from
                                                                ' the debtor bank's BIC, and international ones from
                                                                ' the creditor bank's BIC. The value is written back
                                                                ' into oPayment.E_CountryCode.
                                                                oPayment.E_CountryCode = Mid(sOwnerSwiftCode, 5, 2)
                                                                bCountryCodeCreditorIncluded = True
                                                            Else
                                                                ' Without a creditor BIC of valid length, an
                                                                ' international payment has no creditor country, and
                                                                ' that is logged under control levels above zero.
                                                                If Len(oPayment.BANK_SWIFTCode) = 8 Or Len(oPayment.BANK_SWIFTCode) = 11 Then
                                                                    oPayment.E_CountryCode = Mid(oPayment.BANK_SWIFTCode, 5, 2)
                                                                    bCountryCodeCreditorIncluded = True
                                                                Else
                                                                    bCountryCodeCreditorIncluded = False
                                                                End If
                                                            End If
                                                        End If

                                                        ' PstlAdr is opened by whichever of zip, city,
                                                        ' country or address line comes first. It is closed
                                                        ' once after the address lines, and only if it was
                                                        ' opened.
                                                        bPstlAdrStarted = False
                                                        sTmp = Trim(oPayment.E_Zip)
                                                        If Not EmptyString(sTmp) Then
                                                            If Not bPstlAdrStarted Then
                                                                writer.WriteStartElement("PstlAdr")
                                                                bPstlAdrStarted = True
                                                            End If
                                                            If Len(sTmp) > 9 Then
                                                                If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                    AddToErrorArray("BENEFICIARYZIP", LRS(15171), "1")
                                                                ElseIf eControlLevel = BabelFiles.ControlLevel.NormalControl Then
                                                                    sTmp = Left(sTmp, 9)
                                                                End If
                                                            End If
                                                            writer.WriteStartElement("PstCd")
                                                            writer.WriteString(ValidateISO20022Characters(sTmp, "BENEFICIARYADDRESS4"))
                                                            writer.WriteEndElement()
                                                        End If

                                                        sTmp = Trim(oPayment.E_City)
                                                        If Not EmptyString(sTmp) Then
                                                            If Not bPstlAdrStarted Then
                                                                writer.WriteStartElement("PstlAdr")
                                                                bPstlAdrStarted = True
                                                            End If
                                                            If Len(sTmp) > 35 Then
                                                                If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                    AddToErrorArray("BENEFICIARYZIP", LRS(15172, "35"), "1")
                                                                ElseIf eControlLevel = BabelFiles.ControlLevel.NormalControl Then
                                                                    sTmp = Left(sTmp, 35)
                                                                End If
                                                            End If
                                                            writer.WriteStartElement("TwnNm")
                                                            writer.WriteString(ValidateISO20022Characters(sTmp, "BENEFICIARYADDRESS4"))
                                                            writer.WriteEndElement()
                                                        End If

                                                        If bCountryCodeCreditorIncluded Then
                                                            If Not bPstlAdrStarted Then
                                                                writer.WriteStartElement("PstlAdr")
                                                                bPstlAdrStarted = True
                                                            End If
                                                            writer.WriteStartElement("Ctry")
                                                            writer.WriteString(oPayment.E_CountryCode)
                                                            writer.WriteEndElement()
                                                        Else
                                                            If oPayment.PayType = "I" Then
                                                                If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                                    AddToErrorArray("BENEFICIARYCOUNTRY", LRS(15174), "1")
                                                                End If
                                                            End If
                                                        End If

                                                        sTmp = ""
                                                        If Not EmptyString(oPayment.E_Adr1) Then
                                                            sTmp = PadRight(oPayment.E_Adr1, 35, " ")
                                                        End If
                                                        If Not EmptyString(oPayment.E_Adr2) Then
                                                            sTmp = sTmp & PadRight(oPayment.E_Adr2, 35, " ")
                                                        End If
                                                        If Not EmptyString(oPayment.E_Adr3) Then
                                                            sTmp = sTmp & PadRight(oPayment.E_Adr3, 35, " ")
                                                        End If

                                                        ' Max 2 address lines of 70
                                                        For i = 0 To 1
                                                            ' Each address line is padded to 35 characters and
                                                            ' the lines are joined, then cut into at most two
                                                            ' AdrLine elements of 70. Example: Adr1, Adr2 and
                                                            ' Adr3 make 105 characters, which become one line of
                                                            ' 70 and one of 35. Anything past 140 characters is
                                                            ' not written.
                                                            If Not EmptyString(sTmp) Then
                                                                If Not bPstlAdrStarted Then
                                                                    writer.WriteStartElement("PstlAdr")
                                                                    bPstlAdrStarted = True
                                                                End If
                                                                writer.WriteStartElement("AdrLine")
                                                                writer.WriteString(ValidateISO20022Characters(Left(sTmp, 70), "BENEFICIARYADDRESS2"))
                                                                writer.WriteEndElement()
                                                                bPstlAdrStarted = True
                                                                If Len(sTmp) > 70 Then
                                                                    ' Mid from 71 keeps the rest of the text for the
                                                                    ' second AdrLine.
                                                                    sTmp = Mid(sTmp, 71)
                                                                Else
                                                                    sTmp = ""
                                                                End If
                                                            End If
                                                        Next i
                                                        If bPstlAdrStarted Then
                                                            writer.WriteEndElement()
                                                        End If

                                                        ' The creditor organisation number is written only
                                                        ' on this unstructured-address path. A structured
                                                        ' address above writes no creditor Id even when
                                                        ' bWriteOrgNo is set.
                                                        If bWriteOrgNo Then
                                                            If Not EmptyString(oPayment.e_OrgNo) Then
                                                                ' Scheme codes by debtor country: Denmark, Estonia,
                                                                ' Latvia and Russia use CUST, and Poland and
                                                                ' Lithuania use TXID. Any other country writes an
                                                                ' empty Cd.
                                                                Select Case eBankCountryName
                                                                    Case BabelFiles.CountryName.Denmark
                                                                        iMaxLength = 35
                                                                        sTmp = "CUST"
                                                                    Case BabelFiles.CountryName.Estonia, BabelFiles.CountryName.Latvia
                                                                        iMaxLength = 15
                                                                        sTmp = "CUST"
                                                                    Case BabelFiles.CountryName.Poland
                                                                        iMaxLength = 25
                                                                        sTmp = "TXID"
                                                                    Case BabelFiles.CountryName.Lithuania
                                                                        iMaxLength = 28
                                                                        sTmp = "TXID"
                                                                    Case BabelFiles.CountryName.Russia
                                                                        iMaxLength = 10
                                                                        sTmp = "CUST"
                                                                    Case Else
                                                                        iMaxLength = 0
                                                                        sTmp = ""
                                                                End Select
                                                                writer.WriteStartElement("Id")
                                                                writer.WriteStartElement("OrgId")
                                                                writer.WriteStartElement("Othr")
                                                                writer.WriteStartElement("Id")
                                                                ' The org number is written trimmed.
                                                                writer.WriteString(Trim(oPayment.e_OrgNo))
                                                                writer.WriteEndElement()
                                                                writer.WriteStartElement("SchmeNm")
                                                                writer.WriteStartElement("Cd")
                                                                writer.WriteString(sTmp)
                                                                ' These five closes end Cd, SchmeNm, Othr, OrgId and
                                                                ' Id.
                                                                writer.WriteEndElement()
                                                                writer.WriteEndElement()
                                                                writer.WriteEndElement()
                                                                writer.WriteEndElement()
                                                                writer.WriteEndElement()
                                                            End If
                                                        End If
                                                    End If
                                                    ' Closes Cdtr.
                                                    writer.WriteEndElement()
                                                Else
                                                    ' Need at least one Creditoraddress
                                                    If eBankCountryName = BabelFiles.CountryName.Baltic Or eBankCountryName = BabelFiles.CountryName.USA Or eBankCountryName = BabelFiles.CountryName.Canada Then
                                                        ' A creditor without a name is an error for these
                                                        ' debtor countries and for every international
                                                        ' payment.
                                                        AddToErrorArray("BENEFICIARYADDRESS1", LRS(15175), "1")
                                                    ElseIf oPayment.PayType = "I" Then
                                                        AddToErrorArray("BENEFICIARYADDRESS1", LRS(15175), "1")
                                                    End If
                                                End If
                                            End If

                                            ' *** Creditor account ***
                                            If Not EmptyString(oPayment.E_Account) Then
                                                ' Both flags are cleared for each payment, and the
                                                ' branches below set exactly one of them.
                                                bUseBBAN = False
                                                bUseIBAN = False
                                                sTmp = ""
                                                ' Account form: Russia, Canada and USA always use
                                                ' BBAN for domestic payments, and Latvia, Lithuania
                                                ' and Poland always use IBAN. SEPA payments use
                                                ' IBAN. Otherwise IBAN status 0 means BBAN and any
                                                ' other status means IBAN.
                                                If oPayment.PayType <> "I" Then
                                                    Select Case eBankCountryName
                                                        Case BabelFiles.CountryName.Russia, BabelFiles.CountryName.Canada, BabelFiles.CountryName.USA
                                                            bUseBBAN = True
                                                        Case BabelFiles.CountryName.Latvia, BabelFiles.CountryName.Lithuania, BabelFiles.CountryName.Poland
                                                            bUseIBAN = True
                                                        Case Else
                                                            If IsSEPAPayment(oPayment, sOwnerSwiftCode, True, False) Then
                                                                ' A SEPA creditor account is always written as IBAN.
                                                                ' One that fails the IBAN check is logged under
                                                                ' control levels above zero.
                                                                If Not (IsIBANNumber(oPayment.E_Account, True, False, sTmp) = -1) Then
                                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                                        AddToErrorArray("E_ACCOUNT", LRS(15151, oPayment.E_Account) & vbCrLf & sTmp, "1")
                                                                    End If
                                                                End If
                                                                bUseIBAN = True
                                                            Else
                                                                ' Whatever text sTmp holds after the call is
                                                                ' appended to the logged message.
                                                                iIBANStatus = IsIBANNumber(oPayment.E_Account, True, False, sTmp)
                                                                ' Example: status -2 still writes an IBAN, and it is
                                                                ' logged only under TightControl.
                                                                If iIBANStatus = 0 Then
                                                                    bUseBBAN = True
                                                                Else
                                                                    If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                        If iIBANStatus = -2 Then
                                                                            AddToErrorArray("E_ACCOUNT", LRS(15151, oPayment.E_Account) & vbCrLf & sTmp, "1")
                                                                        End If
                                                                    End If
                                                                    bUseIBAN = True
                                                                End If
                                                            End If
                                                    End Select
                                                Else
                                                    If IsSEPAPayment(oPayment, sOwnerSwiftCode, True, False) Then
                                                        If Not (IsIBANNumber(oPayment.E_Account, True, False, sTmp) = -1) Then
                                                            If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                                AddToErrorArray("E_ACCOUNT", LRS(15151, oPayment.E_Account) & vbCrLf & sTmp, "1")
                                                            End If
                                                        End If
                                                        bUseIBAN = True
                                                    Else
                                                        iIBANStatus = IsIBANNumber(oPayment.E_Account, True, False, sTmp)
                                                        If iIBANStatus = 0 Then
                                                            bUseBBAN = True
                                                        Else
                                                            If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                If iIBANStatus = -2 Then
                                                                    AddToErrorArray("E_ACCOUNT", LRS(15151, oPayment.E_Account) & vbCrLf & sTmp, "1")
                                                                End If
                                                            End If
                                                            bUseIBAN = True
                                                        End If
                                                    End If
                                                End If

                                                If bUseIBAN Then
                                                    writer.WriteStartElement("CdtrAcct")
                                                    writer.WriteStartElement("Id")
                                                    writer.WriteStartElement("IBAN")
                                                    writer.WriteString(Trim(oPayment.E_Account))
                                                    writer.WriteEndElement()
                                                    writer.WriteEndElement()
                                                    writer.WriteEndElement()
                                                ElseIf bUseBBAN Then
                                                    ' The creditor account is trimmed here. IBANs are
                                                    ' trimmed when they are written.
                                                    sTmp = Trim(oPayment.E_Account)
                                                    If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                        If oPayment.PayType <> "I" Then
                                                            Select Case eBankCountryName
                                                                Case BabelFiles.CountryName.Canada
                                                                    If Len(sTmp) > 10 Then
                                                                        AddToErrorArray("E_ACCOUNT", LRS(15178, sTmp, "10"), "1")
                                                                    End If
                                                                Case BabelFiles.CountryName.Denmark
                                                                    If Not (Len(sTmp) = 14) Then
                                                                        AddToErrorArray("E_ACCOUNT", LRS(15176, sTmp, "14"), "1")
                                                                    End If
                                                                Case BabelFiles.CountryName.Estonia
                                                                    If Len(sTmp) < 4 Or Len(sTmp) > 20 Then
                                                                        AddToErrorArray("E_ACCOUNT", LRS(15176, sTmp, "4", "20"), "1")
                                                                    End If
                                                                Case BabelFiles.CountryName.Finland
                                                                    ' For these countries a BBAN is not accepted under
                                                                    ' TightControl, so it is always logged there.
                                                                    AddToErrorArray("E_ACCOUNT", LRS(15177, sTmp), "1")
                                                                Case BabelFiles.CountryName.Germany
                                                                    If Len(sTmp) < 10 Then
                                                                        ' German account numbers are padded with leading
                                                                        ' zeros only under TightControl. Example: "12345678"
                                                                        ' becomes "0012345678". Under other levels the value
                                                                        ' is written as given.
                                                                        sTmp = PadLeft(sTmp, 10, "0")
                                                                    ElseIf Len(sTmp) > 10 Then
                                                                        AddToErrorArray("E_ACCOUNT", LRS(15176, sTmp, "10"), "1")
                                                                    End If
                                                                Case BabelFiles.CountryName.Latvia
                                                                    AddToErrorArray("E_ACCOUNT", LRS(15177, sTmp), "1")
                                                                Case BabelFiles.CountryName.Lithuania
                                                                    AddToErrorArray("E_ACCOUNT", LRS(15177, sTmp), "1")
                                                                Case BabelFiles.CountryName.Norway
                                                                    If Not (Len(sTmp) = 11) Then
                                                                        AddToErrorArray("E_ACCOUNT", LRS(15176, sTmp, "11"), "1")
                                                                    End If
                                                                Case BabelFiles.CountryName.Poland
                                                                    AddToErrorArray("E_ACCOUNT", LRS(15177, sTmp), "1")
                                                                Case BabelFiles.CountryName.Russia
                                                                    If Not (Len(sTmp) = 20) Then
                                                                        AddToErrorArray("E_ACCOUNT", LRS(15176, sTmp, "20"), "1")
                                                                    End If
                                                                Case BabelFiles.CountryName.Sweden
                                                                    If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                                        If Len(sTmp) < 7 Or Len(sTmp) > 8 Then
                                                                            AddToErrorArray("E_ACCOUNT", LRS(15176, sTmp, "7", "8"), "1")
                                                                        End If
                                                                    ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Then
                                                                        If Len(sTmp) < 2 Or Len(sTmp) > 8 Then
                                                                            AddToErrorArray("E_ACCOUNT", LRS(15176, sTmp, "2", "8"), "1")
                                                                        End If
                                                                    ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount Then
                                                                        If Len(sTmp) < 11 Or Len(sTmp) > 16 Then
                                                                            AddToErrorArray("E_ACCOUNT", LRS(15176, sTmp, "11", "16"), "1")
                                                                        End If
                                                                    End If
                                                                Case BabelFiles.CountryName.Great_Britain
                                                                    If Not (Len(sTmp) = 8) Then
                                                                        AddToErrorArray("E_ACCOUNT", LRS(15176, sTmp, "8"), "1")
                                                                    End If
                                                                Case BabelFiles.CountryName.USA
                                                                    If Not (Len(sTmp) = 10) Then
                                                                        AddToErrorArray("E_ACCOUNT", LRS(15178, sTmp, "10"), "1")
                                                                    End If
                                                                Case BabelFiles.CountryName.Iceland, BabelFiles.CountryName.Ireland, BabelFiles.CountryName.Netherlands, BabelFiles.CountryName.Belgium, BabelFiles.CountryName.Luxemburg, BabelFiles.CountryName.France
                                                                    ' No check
                                                            End Select
                                                        End If
                                                    End If
                                                    ' Othr/Id carries the account, followed by
                                                    ' SchmeNm/Cd.
                                                    writer.WriteStartElement("CdtrAcct")
                                                    writer.WriteStartElement("Id")
                                                    writer.WriteStartElement("Othr")
                                                    writer.WriteStartElement("Id")
                                                    writer.WriteString(sTmp)
                                                    writer.WriteEndElement()
                                                    writer.WriteStartElement("SchmeNm")
                                                    writer.WriteStartElement("Cd")
                                                    ' Swedish Bankgiro accounts get scheme BGNR, and
                                                    ' every other BBAN gets BBAN.
                                                    If eBankCountryName = BabelFiles.CountryName.Sweden Then
                                                        If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                            writer.WriteString("BGNR")
                                                        Else
                                                            writer.WriteString("BBAN")
                                                        End If
                                                    Else
                                                        writer.WriteString("BBAN")
                                                    End If
                                                    ' These four closes end Cd, SchmeNm, Othr and Id.
                                                    writer.WriteEndElement()
                                                    writer.WriteEndElement()
                                                    writer.WriteEndElement()
                                                    writer.WriteEndElement()
                                                    ' Tp follows Id inside CdtrAcct, as the schema
                                                    ' orders them.
                                                    If eBankCountryName = BabelFiles.CountryName.USA Or eBankCountryName = BabelFiles.CountryName.Canada Then
                                                        writer.WriteStartElement("Tp")
                                                        writer.WriteString("CACC")
                                                        writer.WriteEndElement()
                                                    End If
                                                    ' Closes CdtrAcct.
                                                    writer.WriteEndElement()
                                                End If
                                            Else
                                                ' Cheques may go without a creditor account. Other
                                                ' payments without one are logged only under
                                                ' TightControl.
                                                If oPayment.Cheque > 0 Then
                                                    ' No account required for cheques
                                                Else
                                                    If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                        AddToErrorArray("E_ACCOUNT", LRS(15179), "1")
                                                    End If
                                                End If
                                            End If

                                            ' *** Instruction for creditor agent ***
                                            If eBankCountryName = BabelFiles.CountryName.Sweden Then
                                                If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount And oPayment.PayType = "D" Then
                                                    If bSwedishTELB Then
                                                        If oPayment.Cheque = BabelFiles.ChequeType.noCheque Then
                                                            writer.WriteStartElement("InstrForCdtrAgt")
                                                            writer.WriteStartElement("Cd")
                                                            writer.WriteString("TELB")
                                                            writer.WriteEndElement()
                                                            writer.WriteEndElement()
                                                        End If
                                                    End If
                                                End If
                                            ElseIf eBankCountryName = BabelFiles.CountryName.Denmark Then
                                                If oPayment.Cheque = BabelFiles.ChequeType.noCheque Then
                                                    ' Danish non-cheque payments always get instruction
                                                    ' code TELB.
                                                    writer.WriteStartElement("InstrForCdtrAgt")
                                                    writer.WriteStartElement("Cd")
                                                    writer.WriteString("TELB")
                                                    writer.WriteEndElement()
                                                    writer.WriteEndElement()
                                                End If
                                            End If

                                            ' *** Purpose ***
                                            If Not EmptyString(oPayment.Text_E_Statement) And oPayment.PayType <> "I" Then
                                                ' Purpose text limits: a Swedish bank account takes
                                                ' 12 characters, and Denmark domestic, Norway
                                                ' non-domestic and the rest take 20. International
                                                ' payments get none.
                                                If eBankCountryName = BabelFiles.CountryName.Sweden Then
                                                    ' Among Swedish accounts, only bank accounts get
                                                    ' Purp. Bankgiro and PlusGiro accounts get none.
                                                    If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount Then
                                                        writer.WriteStartElement("Purp")
                                                        writer.WriteStartElement("Prtry")
                                                        ' Example: the statement text Rent for the month
                                                        ' becomes Rent for the.
                                                        writer.WriteString(ValidateISO20022Characters(Left(oPayment.Text_E_Statement, 12), ""))
                                                        writer.WriteEndElement()
                                                        writer.WriteEndElement()
                                                    End If
                                                ElseIf eBankCountryName = BabelFiles.CountryName.Denmark And oPayment.PayType = "D" Then
                                                    writer.WriteStartElement("Purp")
                                                    writer.WriteStartElement("Prtry")
                                                    writer.WriteString(ValidateISO20022Characters(Left(oPayment.Text_E_Statement, 20), ""))
                                                    writer.WriteEndElement()
                                                    writer.WriteEndElement()
                                                ElseIf eBankCountryName = BabelFiles.CountryName.Norway Then
                                                    ' Together with the outer pay-type test, only
                                                    ' Norwegian pay types other than D and I, such as S,
                                                    ' get Purp here.
                                                    If oPayment.PayType <> "D" Then
                                                        writer.WriteStartElement("Purp")
                                                        writer.WriteStartElement("Prtry")
                                                        writer.WriteString(ValidateISO20022Characters(Left(oPayment.Text_E_Statement, 20), ""))
                                                        writer.WriteEndElement()
                                                        writer.WriteEndElement()
                                                    End If
                                                Else
                                                    writer.WriteStartElement("Purp")
                                                    writer.WriteStartElement("Prtry")
                                                    writer.WriteString(ValidateISO20022Characters(Left(oPayment.Text_E_Statement, 20), ""))
                                                    writer.WriteEndElement()
                                                    writer.WriteEndElement()
                                                End If
                                            End If

                                            ' *** Regulatory reporting ***
                                            If oPayment.PayType = "I" Then
                                                If eBankCountryName = BabelFiles.CountryName.Norway Or eBankCountryName = BabelFiles.CountryName.Sweden Or eBankCountryName = BabelFiles.CountryName.Estonia Or eBankCountryName = BabelFiles.CountryName.Latvia Then
                                                    ' The three values are reset for each international
                                                    ' payment from these countries.
                                                    bStatebankText = False
                                                    sNationalstateCode = ""
                                                    sNationalstateText = ""
                                                    ' The first invoice that has either a state bank
                                                    ' code or a text decides both values. A code from
                                                    ' one invoice is never paired with a text from
                                                    ' another.
                                                    For Each oInvoice In oPayment.Invoices
                                                        If Not EmptyString(oInvoice.STATEBANK_Code) Then
                                                            sNationalstateCode = Trim(oInvoice.STATEBANK_Code)
                                                            bStatebankText = True
                                                        End If
                                                        If Not EmptyString(oInvoice.STATEBANK_Text) Then
                                                            sNationalstateText = Trim(oInvoice.STATEBANK_Text)
                                                            bStatebankText = True
                                                        End If
                                                        If bStatebankText Then
                                                            Exit For
                                                        End If
                                                    Next oInvoice
                                                    If Not bStatebankText Then
                                                        ' Use default code and text from the setup
                                                        If Not bDefaultStateFound Then
                                                            ' The default code and text from the profile's
                                                            ' FileSetups(iVB_Format_ID) are read once and reused
                                                            ' for the rest of the run. A CodeNB of -1, or an
                                                            ' empty ExplanationNB, leaves no default.
                                                            If oPayment.VB_ProfileInUse Then
                                                                ' FileSetups is indexed here by iVB_Format_ID, not
                                                                ' by the setup that matched the debtor account.
                                                                If Not EmptyString(oPayment.VB_Profile.FileSetups(iVB_Format_ID).ExplanationNB) Then
                                                                    If Not (oPayment.VB_Profile.FileSetups(iVB_Format_ID).CodeNB = -1) Then
                                                                        sDefaultStateCode = CStr(oPayment.VB_Profile.FileSetups(iVB_Format_ID).CodeNB)
                                                                        sDefaultStateText = oPayment.VB_Profile.FileSetups(iVB_Format_ID).ExplanationNB
                                                                        bDefaultStateFound = True
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                        ' When no default was found, both values end up
                                                        ' empty and no RgltryRptg is written.
                                                        sNationalstateCode = sDefaultStateCode
                                                        sNationalstateText = sDefaultStateText
                                                    End If
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        If EmptyString(sNationalstateCode) Then
                                                            ' A missing regulatory code is logged under control
                                                            ' levels above zero. Missing text is logged only for
                                                            ' Norway.
                                                            AddToErrorArray("NATIONALCODE", LRS(15176, sTmp, "11", "16"), "1")
                                                        End If
                                                        If EmptyString(sNationalstateText) Then
                                                            If eBankCountryName = BabelFiles.CountryName.Norway Then
                                                                AddToErrorArray("NATIONALNARR", LRS(15176, sTmp, "11", "16"), "1")
                                                            End If
                                                        End If
                                                    End If
                                                    If Not EmptyString(sNationalstateCode) Then
                                                        ' RgltryRptg is written only when a code exists; a
                                                        ' text alone is not enough.
                                                        writer.WriteStartElement("RgltryRptg")
                                                        ' Dtls holds Ctry, Cd and an optional Inf, in that
                                                        ' order.
                                                        writer.WriteStartElement("Dtls")
                                                        sTmp = sDebtorAccountCountryCode
                                                        writer.WriteStartElement("Ctry")
                                                        If EmptyString(sTmp) Then
                                                            ' The debtor account's country is preferred, with
                                                            ' the country part of the debtor BIC as fallback.
                                                            sTmp = Mid(sOwnerSwiftCode, 5, 2)
                                                        End If
                                                        ' Example: with no account country and a debtor BIC
                                                        ' AAAABBCC, Ctry is BB.
                                                        writer.WriteString(sTmp)
                                                        writer.WriteEndElement()
                                                        writer.WriteStartElement("Cd")
                                                        writer.WriteString(Trim(sNationalstateCode))
                                                        writer.WriteEndElement()
                                                        If Not EmptyString(sNationalstateText) Then
                                                            writer.WriteStartElement("Inf")
                                                            ' The regulatory text is cut to 35 characters.
                                                            writer.WriteString(Trim(ValidateISO20022Characters(Left(sNationalstateText, 35), "INVOICE_STATEBANK_TEXT")))
                                                            writer.WriteEndElement()
                                                        End If
                                                        ' These two closes end Dtls and RgltryRptg.
                                                        writer.WriteEndElement()
                                                        writer.WriteEndElement()
                                                    End If
                                                End If
                                            End If

                                            ' *** Remittance information ***
                                            If eBankCountryName = BabelFiles.CountryName.Germany Or eBankCountryName = BabelFiles.CountryName.Great_Britain Or eBankCountryName = BabelFiles.CountryName.Poland Or eBankCountryName = BabelFiles.CountryName.Russia Then
                                                ' German, British, Polish and Russian debtor banks
                                                ' always get unstructured remittance only. Elsewhere
                                                ' KID or structured payments get structured data,
                                                ' plus unstructured for Finland.
                                                bUnstructured = True
                                                bStructured = False
                                            Else
                                                ' IsOutgoingKIDPayment looks at PayCode and
                                                ' IsStructuredPayment looks at the payment. Either
                                                ' one makes the remittance structured.
                                                If IsOutgoingKIDPayment(oPayment.PayCode) Or IsStructuredPayment(oPayment) Then
                                                    bStructured = True
                                                    If eBankCountryName = BabelFiles.CountryName.Finland Then
                                                        bUnstructured = True
                                                    Else
                                                        bUnstructured = False
                                                    End If
                                                Else
                                                    bUnstructured = True
                                                    bStructured = False
                                                End If
                                            End If

                                            ' RmtInf is opened only when structured or
                                            ' unstructured data will follow. It is closed under
                                            ' the same condition below.
                                            If bStructured Or bUnstructured Then
                                                writer.WriteStartElement("RmtInf")
                                            End If
                                            sFreetext = ""
                                            If bUnstructured Then
                                                ' With several invoices, each invoice's first
                                                ' freetext line is prefixed by resource text 35002
                                                ' holding the invoice amount with a comma separator.
                                                ' The lines are joined without trimming.
                                                If oPayment.Invoices.Count > 1 Then
                                                    ' Example: two invoices, each with one line, give a
                                                    ' space, the resource text with the first amount and
                                                    ' the first line, then the same for the second
                                                    ' invoice. The leading space is trimmed off
                                                    ' afterwards.
                                                    For Each oInvoice In oPayment.Invoices
                                                        For Each oFreetext In oInvoice.Freetexts
                                                            If oFreetext.Index = 1 Then
                                                                sFreetext = sFreetext & " " & LRS(35002, ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ",")) & oFreetext.Text
                                                            Else
                                                                sFreetext = sFreetext & oFreetext.Text
                                                            End If
                                                        Next oFreetext
                                                    Next oInvoice
                                                    sFreetext = LTrim(sFreetext)
                                                Else
                                                    ' With one invoice or none, the lines are trimmed
                                                    ' and joined with no separator, so words at line
                                                    ' ends run together.
                                                    For Each oInvoice In oPayment.Invoices
                                                        For Each oFreetext In oInvoice.Freetexts
                                                            sFreetext = sFreetext & Trim(oFreetext.Text)
                                                        Next oFreetext
                                                    Next oInvoice
                                                End If
                                                ' Trimmed again so that surrounding spaces do not
                                                ' count toward the length limits.
                                                sFreetext = Trim(sFreetext)

                                                ' Max length per line and in total
                                                iMaxLineLength = 0
                                                If oPayment.PayType = "I" Then
                                                    ' Line and total limits depend on pay type and
                                                    ' debtor country. International payments allow 140
                                                    ' in lines of 140, or 130 for Russia.
                                                    iMaxLineLength = 140
                                                    If eBankCountryName = BabelFiles.CountryName.Russia Then
                                                        iMaxLength = 130
                                                    Else
                                                        iMaxLength = 140
                                                    End If
                                                Else
                                                    ' Example: British non-priority payments allow 18
                                                    ' characters in total.
                                                    Select Case eBankCountryName
                                                        Case BabelFiles.CountryName.Sweden
                                                            iMaxLineLength = 50
                                                            If oPayment.PayType <> "D" Then
                                                                iMaxLength = 0
                                                            Else
                                                                If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount Then
                                                                    iMaxLength = 11
                                                                Else
                                                                    iMaxLength = 1250
                                                                End If
                                                            End If
                                                        Case BabelFiles.CountryName.Finland
                                                            iMaxLineLength = 140
                                                            iMaxLength = 140
                                                        ' Norway: domestic payments allow 350 in lines of
                                                        ' 70, and other non-international types get 0.
                                                        Case BabelFiles.CountryName.Norway
                                                            iMaxLineLength = 70
                                                            If oPayment.PayType <> "D" Then
                                                                iMaxLength = 0
                                                            Else
                                                                iMaxLength = 350
                                                            End If
                                                        ' Denmark: domestic payments with a creditor account
                                                        ' allow 1400 and those without one allow 140. Other
                                                        ' types get 0.
                                                        Case BabelFiles.CountryName.Denmark
                                                            iMaxLineLength = 140
                                                            If oPayment.PayType <> "D" Then
                                                                iMaxLength = 0
                                                            Else
                                                                If Not EmptyString(oPayment.E_Account) Then
                                                                    iMaxLength = 1400
                                                                Else
                                                                    iMaxLength = 140
                                                                End If
                                                            End If
                                                        Case BabelFiles.CountryName.Baltic
                                                            iMaxLineLength = 140
                                                            iMaxLength = 140
                                                        ' Poland allows 1680 in lines of 70.
                                                        Case BabelFiles.CountryName.Poland
                                                            iMaxLineLength = 70
                                                            iMaxLength = 1680
                                                        Case BabelFiles.CountryName.Russia
                                                            iMaxLineLength = 140
                                                            iMaxLength = 200
                                                        Case BabelFiles.CountryName.Germany
                                                            iMaxLineLength = 70
                                                            iMaxLength = 140
                                                        Case BabelFiles.CountryName.USA
                                                            iMaxLineLength = 70
                                                            iMaxLength = 70
                                                        Case BabelFiles.CountryName.Great_Britain
                                                            If oPayment.Priority Then
                                                                iMaxLineLength = 70
                                                                iMaxLength = 140
                                                            Else
                                                                iMaxLineLength = 18
                                                                iMaxLength = 18
                                                            End If
                                                        ' Canada gets limit 0, so under NormalControl no
                                                        ' free text is written.
                                                        Case BabelFiles.CountryName.Canada
                                                            iMaxLineLength = 140
                                                            iMaxLength = 0
                                                        Case Else
                                                            iMaxLineLength = 140
                                                            iMaxLength = 140
                                                    End Select
                                                End If

                                                ' TightControl logs an over-long text. NormalControl
                                                ' cuts it to iMaxLength, and NoControl cuts it only
                                                ' when bTruncateFreetext is set in VALROBEX_PAIN001
                                                ' mode. A limit of 0 leaves no free text under
                                                ' NormalControl. Example: 30 characters for a
                                                ' Swedish domestic bank account are cut to 11.
                                                If Len(sFreetext) > iMaxLength Then
                                                    If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                        AddToErrorArray("INFOTOBENEFICIARY", LRS(15153, iMaxLength.ToString, Len(sFreetext).ToString, oPayment.E_Name), "1")
                                                    ElseIf eControlLevel = BabelFiles.ControlLevel.NormalControl Then
                                                        sFreetext = Left(sFreetext, iMaxLength)
                                                    Else
                                                        If bTruncateFreetext Then
                                                            sFreetext = Left(sFreetext, iMaxLength)
                                                        End If
                                                    End If
                                                End If
                                                sFreetext = ValidateISO20022Characters(sFreetext, "INFOTOBENEFICIARY")
                                                ' Every branch that sets iMaxLineLength gives it a
                                                ' value above zero. A zero would never shorten
                                                ' sFreetext, and this loop would not end. Example:
                                                ' 300 characters at a line length of 140 become
                                                ' Ustrd parts of 140, 140 and 20 characters.
                                                Do While Len(sFreetext) > 0
                                                    writer.WriteStartElement("Ustrd")
                                                    writer.WriteString(Left(sFreetext, iMaxLineLength))
                                                    writer.WriteEndElement()
                                                    ' Mid from iMaxLineLength + 1 drops the part just
                                                    ' written.
                                                    sFreetext = Mid(sFreetext, iMaxLineLength + 1)
                                                Loop
                                            End If

                                            If bStructured Then
                                                ' Invoice limits: Sweden Bankgiro 15 with invoice
                                                ' numbers up to 25 characters, and Sweden PlusGiro
                                                ' 300. Finland allows 9 for SEPA and 1 for other
                                                ' types or when there is no account. Denmark and the
                                                ' Baltic states allow 1. Norway keeps the default
                                                ' 9999.
                                                lMaxNumberOfInvoices = 9999
                                                iMaxInvoiceNoLength = 35
                                                Select Case eBankCountryName
                                                    Case BabelFiles.CountryName.Sweden
                                                        ' Sweden: Bankgiro allows 15 invoices with numbers
                                                        ' up to 25 characters, and PlusGiro allows 300. Bank
                                                        ' accounts keep 9999.
                                                        If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                            lMaxNumberOfInvoices = 15
                                                            iMaxInvoiceNoLength = 25
                                                        ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Then
                                                            lMaxNumberOfInvoices = 300
                                                        End If
                                                    Case BabelFiles.CountryName.Finland
                                                        If bIsSEPAPayment Then
                                                            lMaxNumberOfInvoices = 9
                                                        ElseIf oPayment.PayType <> "I" And oPayment.PayType <> "D" Then
                                                            lMaxNumberOfInvoices = 1
                                                        Else
                                                            If EmptyString(oPayment.E_Account) Then
                                                                lMaxNumberOfInvoices = 1
                                                            End If
                                                        End If
                                                    Case BabelFiles.CountryName.Norway
                                                    Case BabelFiles.CountryName.Denmark
                                                        lMaxNumberOfInvoices = 1
                                                    Case BabelFiles.CountryName.Estonia, BabelFiles.CountryName.Latvia, BabelFiles.CountryName.Lithuania
                                                        lMaxNumberOfInvoices = 1
                                                End Select

                                                ' Going over the limit is only logged; all invoices
                                                ' are still written.
                                                If oPayment.Invoices.Count > lMaxNumberOfInvoices Then
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        AddToErrorArray("INFOTOBENEFICIARY", LRS(15152, oPayment.E_Name, CStr(lMaxNumberOfInvoices)), "1")
                                                    End If
                                                End If

                                                For Each oInvoice In oPayment.Invoices
                                                    bOK = True
                                                    ' Zero-amount invoices are skipped, except for
                                                    ' Swedish Bankgiro and PlusGiro accounts.
                                                    If Not (oInvoice.MON_InvoiceAmount = 0) Then
                                                        bOK = True
                                                    Else
                                                        ' Example: a zero-amount invoice on a Bankgiro
                                                        ' account still gets a Strd element with a zero
                                                        ' RmtdAmt.
                                                        If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Or oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Then
                                                            bOK = True
                                                        Else
                                                            bOK = False
                                                        End If
                                                    End If
                                                    If bOK Then
                                                        ' Each written invoice gets its own Strd element.
                                                        writer.WriteStartElement("Strd")
                                                        ' A creditor reference (SCOR) is used only for
                                                        ' non-international payments outside Denmark and the
                                                        ' Baltic states that have a Unique_Id. Otherwise the
                                                        ' invoice number is written as a referred document.
                                                        If oPayment.PayType = "I" Or eBankCountryName = BabelFiles.CountryName.Denmark Or IsBaltic(eBankCountryName) Then
                                                            bUseCreditorRef = False
                                                        Else
                                                            If Not EmptyString(oInvoice.Unique_Id) Then
                                                                bUseCreditorRef = True
                                                            Else
                                                                bUseCreditorRef = False
                                                            End If
                                                        End If

                                                        If Not bUseCreditorRef Then
                                                            ' RfrdDocInf holds the type code and the invoice
                                                            ' number. Outside Finland and Sweden it also holds
                                                            ' the invoice date.
                                                            writer.WriteStartElement("RfrdDocInf")
                                                            writer.WriteStartElement("Tp")
                                                            writer.WriteStartElement("CdOrPrtry")
                                                            writer.WriteStartElement("Cd")
                                                            ' The small negative tolerance makes zero count as
                                                            ' an invoice (CINV). Only amounts clearly below zero
                                                            ' are written as credit notes (CREN and CdtNoteAmt).
                                                            If oInvoice.MON_InvoiceAmount > -0.0000000001 Then
                                                                writer.WriteString("CINV")
                                                            Else
                                                                writer.WriteString("CREN")
                                                            End If
                                                            writer.WriteEndElement()
                                                            writer.WriteEndElement()
                                                            writer.WriteEndElement()
                                                            writer.WriteStartElement("Nb")
                                                            ' Example: a 30-character invoice number on a
                                                            ' Bankgiro account is cut to its first 25
                                                            ' characters.
                                                            writer.WriteString(Left(oInvoice.InvoiceNo, iMaxInvoiceNoLength))
                                                            writer.WriteEndElement()
                                                            ' RltdDt is written only for debtor banks outside
                                                            ' Finland and Sweden.
                                                            If Not (eBankCountryName = BabelFiles.CountryName.Finland) And Not (eBankCountryName = BabelFiles.CountryName.Sweden) Then
                                                                sTmp = oInvoice.InvoiceDate
                                                                If Not EmptyString(sTmp) Then
                                                                    writer.WriteStartElement("RltdDt")
                                                                    ' Dates starting 200 to 203 are taken as year-first
                                                                    ' and passed to FormatISO20022Date. Other values are
                                                                    ' read day-first. Example: "31.12.2019" (10
                                                                    ' characters) and "31122019" (8 characters) both
                                                                    ' become "2019-12-31".
                                                                    If Left(sTmp, 3) = "200" Or Left(oInvoice.InvoiceDate, 3) = "201" Or Left(oInvoice.InvoiceDate, 3) = "202" Or Left(oInvoice.InvoiceDate, 3) = "203" Then
                                                                        writer.WriteString(FormatISO20022Date(oInvoice.InvoiceDate))
                                                                    Else
                                                                        If sTmp.Length = 10 Then
                                                                            writer.WriteString(Right(sTmp, 4) & "-" & Mid(sTmp, 4, 2) & "-" & Left(sTmp, 2))
                                                                        Else
                                                                            writer.WriteString(Right(sTmp, 4) & "-" & Mid(sTmp, 3, 2) & "-" & Left(sTmp, 2))
                                                                        End If
                                                                    End If
                                                                    writer.WriteEndElement()
                                                                End If
                                                            End If
                                                            ' Closes RfrdDocInf.
                                                            writer.WriteEndElement()
                                                        End If

                                                        writer.WriteStartElement("RfrdDocAmt")
                                                        ' The same tolerance as the CINV/CREN choice picks
                                                        ' RmtdAmt or CdtNoteAmt, so the type code and the
                                                        ' amount element agree.
                                                        If oInvoice.MON_InvoiceAmount > -0.0000000001 Then
                                                            writer.WriteStartElement("RmtdAmt")
                                                        Else
                                                            writer.WriteStartElement("CdtNoteAmt")
                                                        End If
                                                        writer.WriteStartAttribute("Ccy")
                                                        ' sCurrency comes from the Amt written above. It is
                                                        ' empty when Amt was skipped, and then the Ccy
                                                        ' attribute is empty too.
                                                        writer.WriteValue(sCurrency)
                                                        writer.WriteEndAttribute()
                                                        ' The invoice amount uses a period separator, like
                                                        ' InstdAmt.
                                                        writer.WriteString(ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", "."))
                                                        writer.WriteEndElement()
                                                        ' These two closes end the amount element and
                                                        ' RfrdDocAmt.
                                                        writer.WriteEndElement()

                                                        If bUseCreditorRef Then
                                                            iMaxLength = 35
                                                            ' Reference limits: international 16, Finland and
                                                            ' Estonia 20, Norway and Sweden Bankgiro 25, others
                                                            ' 35. An over-long reference is logged under
                                                            ' TightControl and still written in full.
                                                            If oPayment.PayType = "I" Then
                                                                iMaxLength = 16
                                                            Else
                                                                Select Case eBankCountryName
                                                                    Case BabelFiles.CountryName.Sweden
                                                                        If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                                            iMaxLength = 25
                                                                        End If
                                                                    Case BabelFiles.CountryName.Finland
                                                                        iMaxLength = 20
                                                                    Case BabelFiles.CountryName.Norway
                                                                        iMaxLength = 25
                                                                    Case BabelFiles.CountryName.Estonia
                                                                        iMaxLength = 20
                                                                    Case BabelFiles.CountryName.USA
                                                                        iMaxLength = 35
                                                                    Case BabelFiles.CountryName.Canada
                                                                        iMaxLength = 35
                                                                    Case Else
                                                                        iMaxLength = 35
                                                                End Select
                                                            End If
                                                            ' The reference is measured and written in trimmed
                                                            ' form.
                                                            If Len(Trim(oInvoice.Unique_Id)) > iMaxLength Then
                                                                If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                    AddToErrorArray("INFOTOBENEFICIARY", LRS(15163, iMaxLength.ToString, oInvoice.Unique_Id, oPayment.E_Name), "1")
                                                                End If
                                                            End If
                                                            ' CdtrRefInf holds Tp/CdOrPrtry/Cd with SCOR, then
                                                            ' Ref with the Unique_Id.
                                                            writer.WriteStartElement("CdtrRefInf")
                                                            writer.WriteStartElement("Tp")
                                                            writer.WriteStartElement("CdOrPrtry")
                                                            writer.WriteStartElement("Cd")
                                                            writer.WriteString("SCOR")
                                                            writer.WriteEndElement()
                                                            writer.WriteEndElement()
                                                            writer.WriteEndElement()
                                                            writer.WriteStartElement("Ref")
                                                            writer.WriteString(Trim(oInvoice.Unique_Id))
                                                            writer.WriteEndElement()
                                                            writer.WriteEndElement()
                                                        End If
                                                        ' Closes Strd.
                                                        writer.WriteEndElement()
                                                    End If
                                                Next oInvoice
                                            End If
                                            If bStructured Or bUnstructured Then
                                                writer.WriteEndElement()
                                            End If

                                            ' End CdtTrfTxInf
                                            writer.WriteEndElement()
                                            ' Exported is set only after the transaction is
                                            ' closed. A payment whose writing raised stays
                                            ' unexported.
                                            oPayment.Exported = True

                                        End If   'If bExportOutPayment = True Then

                                    Next oPayment 'Payment

                                    ' The marks are cleared before the next pass so a new group
                                    ' can be marked. The pass loop stops early once every payment
                                    ' in the batch carries Exported.
                                    oGroupPayments.RemoveSpecialMark()
                                    ' If this never reports True, the pass loop still ends after
                                    ' Payments.Count passes.
                                    If oGroupPayments.AllPaymentsMarkedAsExported Then
                                        Exit For
                                    End If
                                Next j
                            End If

                        Next oBatch 'Batch

                    End If

                Next oBabel
                If bPaymentsExported Then
                    ' End last PmtInf
                    writer.WriteEndElement()
                End If
                ' A navigator's writer commits its content into nodString on Close. The XPath
                ' queries that add counts and control sums depend on that, so they must stay after
                ' this line.
                writer.Close()
            End Using

            ' Add namespace(s) in root and schemalocation
            sSchemaOne = "urn:iso:std:iso:20022:tech:xsd:pain.001.001.03"
            sSchemaTwo = "http://www.w3.org/2001/XMLSchema-instance"

            ' The elements were created with no namespace, and setting xmlns as a plain attribute
            ' does not change that in the DOM. So the unprefixed XPath queries below still match.
            ' Once saved as text, the default namespace declaration puts every element in the
            ' pain.001.001.03 namespace.
            ISO20022XMLRoot.SetAttribute("xmlns", sSchemaOne)
            ' xmlns:xsi is set before schemaLocation, so the element already declares the prefix
            ' for that namespace.
            ISO20022XMLRoot.SetAttribute("xmlns:xsi", sSchemaTwo)
            ' schemaLocation is created in the xsi namespace. Its value pairs the pain.001.001.03
            ' URN with the schema file name.
            ISO20022XMLRoot.SetAttribute("schemaLocation", sSchemaTwo, "urn:iso:std:iso:20022:tech:xsd:pain.001.001.03 pain.001.001.03.xsd")

            ' GrpHdr, NbOfTxs incl total in all PmtInf
            ' Looped PmtInf, with NbOfTxs and CtrlSum for each PmtInf
            wantedNode = ISO20022XMLDocument.SelectSingleNode("/Document/CstmrCdtTrfInitn/GrpHdr")
            nodAdd = ISO20022XMLDocument.SelectSingleNode("/Document/CstmrCdtTrfInitn/GrpHdr/Grpg")
            If nodAdd Is Nothing Then
                ' Without Grpg, NbOfTxs goes before InitgPty.
                nodAdd = ISO20022XMLDocument.SelectSingleNode("/Document/CstmrCdtTrfInitn/GrpHdr/InitgPty")
            End If
            ' GrpHdr/NbOfTxs Obligatory
            nodOrgId = ISO20022XMLDocument.CreateElement("NbOfTxs")
            nodOrgId.InnerText = nNumberOfTransactions.ToString
            ' In pain.001.001.03, GrpHdr runs MsgId, CreDtTm, NbOfTxs, then InitgPty, so NbOfTxs
            ' is inserted before InitgPty. No Grpg element is written in this function, so the
            ' lookup above always falls through to InitgPty.
            If Not wantedNode Is Nothing Then wantedNode.InsertBefore(nodOrgId, nodAdd)

            ' Find all PmtInf
            nodeList = ISO20022XMLDocument.SelectNodes("/Document/CstmrCdtTrfInitn/PmtInf")

            ' For a file with no blocks the list is empty and this loop does nothing.
            For j = 0 To nodeList.Count - 1

                ' For every PmtInf
                nSumTransactions = 0
                ' Both running values restart for each block. From here on, nNumberOfTransactions
                ' no longer holds the file total.
                nNumberOfTransactions = 0
                ' Only transactions that got an Amt element are counted and summed for this block.
                ' A transaction whose currency check skipped Amt still counts in the GrpHdr
                ' NbOfTxs, which comes from nNumberOfTransactions.
                innernodelist = nodeList.Item(j).SelectNodes("CdtTrfTxInf/Amt/InstdAmt")

                For i = 0 To innernodelist.Count - 1
                    ' Val reads the text with a period as decimal separator whatever the locale,
                    ' which is why InstdAmt was written with "." above. The sum is kept times 100
                    ' and handed to the same ConvertFromAmountToString used for each InstdAmt.
                    ' Example: 125.50 and 74.50 add up to 20000 here.
                    nSumTransactions = nSumTransactions + (Val(innernodelist.Item(i).InnerText) * 100)
                    nNumberOfTransactions = nNumberOfTransactions + 1
                Next i

                nodAdd = nodeList.Item(j).SelectSingleNode("PmtTpInf")

                nodOrgId = ISO20022XMLDocument.CreateElement("NbOfTxs")
                nodOrgId.InnerText = nNumberOfTransactions.ToString
                ' The schema puts NbOfTxs and CtrlSum after BtchBookg and before PmtTpInf. Every
                ' PmtInf written above has a PmtTpInf, and inserting NbOfTxs first and CtrlSum
                ' second before it keeps them in that order.
                nodeList.Item(j).InsertBefore(nodOrgId, nodAdd)
                'Control total
                nodOrgId = ISO20022XMLDocument.CreateElement("CtrlSum")
                nodOrgId.InnerText = ConvertFromAmountToString(nSumTransactions, "", ".")
                nodeList.Item(j).InsertBefore(nodOrgId, nodAdd)
            Next j

            ' The node references are released, but the document itself is still needed for
            ' saving.
            wantedNode = Nothing
            nodAdd = Nothing
            nodOrgId = Nothing
            nodString = Nothing
            ISO20022XMLRoot = Nothing
            insertPoint = Nothing
            innernodelist = Nothing

            ' StreamWriter writes UTF-8 without a byte order mark, matching the UTF-8 declaration.
            Using sw = New StreamWriter(sFILE_Name)
                ' OuterXml includes the declaration, so the file starts with it.
                sw.Write(ISO20022XMLDocument.OuterXml)
                sw.Close()
            End Using

            ISO20022XMLDocument = Nothing

            ' The file is written even when nothing qualified, then deleted.
            If Not bPaymentsExported Then
                fs = New Scripting.FileSystemObject
                ' DeleteFile with True also removes a read-only file.
                fs.DeleteFile(sFILE_Name, True)
            Else
                fs = New Scripting.FileSystemObject
                ' At run time the Valrobex schema is used, only if present and only under control
                ' levels above zero. Otherwise the standard pain.001.001.03 schema is used when
                ' present.
                If RunTime() Then
                    If fs.FileExists(My.Application.Info.DirectoryPath & "\Mapping\pain.001.001.03_ValrobexeGateway.xsd") Then
                        If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                            XMLValidate(My.Application.Info.DirectoryPath & "\Mapping\pain.001.001.03_ValrobexeGateway.xsd", "urn:iso:std:iso:20022:tech:xsd:pain.001.001.03", sFILE_Name, False)
                        End If
                    End If
                Else
                    If fs.FileExists(My.Application.Info.DirectoryPath & "\mapping\pain.001.001.03.xsd") Then
                        XMLValidate(My.Application.Info.DirectoryPath & "\Mapping\pain.001.001.03.xsd", "urn:iso:std:iso:20022:tech:xsd:pain.001.001.03", sFILE_Name, False)
                    End If
                End If
                ' Validation errors or warnings abort with the collected messages, except at run
                ' time under NoControl.
                If bValidationErrorExists Then
                    If eControlLevel > BabelFiles.ControlLevel.NoControl Or Not RunTime() Then
                        ' sTmp is reused as the loop variable, and each message is followed by a
                        ' line break.
                        For Each sTmp In aValidationError
                            sErrorString = sErrorString & sTmp & vbCrLf
                        Next sTmp
                        ' The joined messages go into resource text 35074. The Catch below then
                        ' wraps this exception once more.
                        Throw New System.Exception(LRS(35074, sErrorString))
                    End If
                ElseIf bValidationWarningExists Then
                    If eControlLevel > BabelFiles.ControlLevel.NoControl Or Not RunTime() Then
                        For Each sTmp In aValidationError
                            sErrorString = sErrorString & sTmp & vbCrLf
                        Next sTmp
                        Throw New System.Exception(LRS(35074, sErrorString))
                    End If
                End If
            End If

            If Not oGroupPayments Is Nothing Then
                oGroupPayments = Nothing
            End If

            ' Re-encode the characters of the file
            If bConvertFinskaChar And bPaymentsExported Then
                ' The written file is copied and the original deleted. EncodeFromFile then
                ' rebuilds it from the copy using sFinskaISO2022, taken from PreJCL of the output
                ' file setup at the last debtor lookup.
                sOldString = ""
                ' Example: out.xml is copied to out.xml_copy, replacing any earlier copy.
                fs.CopyFile(sFILE_Name, sFILE_Name & "_copy", True)
                ' Pause due to "file-in-use"-errors
                Pause(5)
                ' The fs references are dropped before the collection below so they can be
                ' reclaimed before the file is rewritten.
                fs = Nothing
                fs = New Scripting.FileSystemObject
                ' DeleteFile with False does not remove a read-only file.
                fs.DeleteFile(sFILE_Name, False)
                fs = Nothing

                GC.Collect()
                EncodeFromFile(sFILE_Name & "_copy", sFILE_Name, sFinskaISO2022)
            End If

        Catch exCollection As System.Exception

            ' The Catch releases the same references as the Finally below, which still runs after
            ' the rethrow.
            If Not wantedNode Is Nothing Then
                wantedNode = Nothing
            End If
            If Not nodAdd Is Nothing Then
                nodAdd = Nothing
            End If
            If Not nodOrgId Is Nothing Then
                nodOrgId = Nothing
            End If
            If Not ISO20022XMLRoot Is Nothing Then
                ISO20022XMLRoot = Nothing
            End If
            If Not nodString Is Nothing Then
                nodString = Nothing
            End If
            If Not ISO20022XMLDocument Is Nothing Then
                ISO20022XMLDocument = Nothing
            End If
            If Not oGroupPayments Is Nothing Then
                oGroupPayments = Nothing
            End If
            If Not fs Is Nothing Then
                fs = Nothing
            End If

            ' Err.Raise calls inside the Try also end up here. Only the message is carried into
            ' the new exception, behind a source prefix.
            Throw New System.Exception("(BB)Source: WriteISO_ZenmeTro_INPSeGateway" & vbCrLf & exCollection.Message)

        Finally

            ' Runs after success and after the rethrow. Each reference is only set to Nothing, so
            ' nothing is closed here.
            If Not fs Is Nothing Then
                fs = Nothing
            End If
            If Not wantedNode Is Nothing Then
                wantedNode = Nothing
            End If
            If Not nodAdd Is Nothing Then
                nodAdd = Nothing
            End If
            If Not nodOrgId Is Nothing Then
                nodOrgId = Nothing
            End If
            If Not ISO20022XMLRoot Is Nothing Then
                ISO20022XMLRoot = Nothing
            End If
            If Not nodString Is Nothing Then
                nodString = Nothing
            End If
            If Not insertPoint Is Nothing Then
                insertPoint = Nothing
            End If
            If Not ISO20022XMLDocument Is Nothing Then
                ISO20022XMLDocument = Nothing
            End If
            If Not oGroupPayments Is Nothing Then
                oGroupPayments = Nothing
            End If
            If Not fs Is Nothing Then
                fs = Nothing
            End If

        End Try

        ' Every failure path throws, so the function only ever returns True.
        WriteISO_ZenmeTro_INPS_Pain_001_001_03 = True

    End Function

End Module
