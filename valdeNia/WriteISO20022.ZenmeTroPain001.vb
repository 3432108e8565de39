Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.IO

Partial Module WriteISO20022
    ''' <summary>
    ''' Writes every unexported payment whose VB_FilenameOut_ID equals iVB_Format_ID (in multi-file
    ''' mode also matching sVB_ClientNo) into sFILE_Name as pain.001, and marks each one exported.
    ''' eBank selects the variant: ZenmeTro and ZENMETRO_FI use pain.001.001.02, the rest pain.001.002.03.
    ''' Failures throw an exception, so the result is never False.
    ''' </summary>
    Public Function WriteISO_20022ZenmeTro(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef sFILE_Name As String, ByRef iVB_Format_ID As Integer, ByRef sVB_I_Account As String, ByRef sVB_AdditionalID As String, ByRef sVB_CompanyNo As String, ByRef sVB_Branch As String, ByRef sVB_ClientNo As String, ByRef sSpecial As String, ByRef eBank As BabelFiles.Bank) As Boolean

        ' The whole message is built in this in-memory DOM and reaches disk only in one write near
        ' the end. This lets the group totals be added to GrpHdr after every transaction has been
        ' counted and summed.
        Dim xmldoc As XmlDocument
        Dim xmldecl As XmlDeclaration
        Dim xmlRoot As XmlElement
        ' Both strings are filled only after writing has finished. They hold the target namespace
        ' and the XML Schema instance namespace that are then set as attributes on the Document
        ' root.
        Dim sMessageNoElement As String, sXsiNamespace As String
        ' PaymentElement is the message element that the XmlWriter appends into. HeadingElement
        ' and BatchElement are looked up afterwards to place the totals. NbOfTxsElement is reused
        ' for both NbOfTxs and CtrlSum.
        Dim PaymentElement As XmlElement, NbOfTxsElement As XmlElement, HeadingElement As XmlElement, BatchElement As XmlElement
        ' One grouping object serves the whole call. Each pass binds it to the current batch, lets
        ' it mark the payments that share one PmtInf, then clears the marks again.
        Dim oGroupPayments As GroupPayments
        ' Counts the grouping passes over a batch. Its value is not used inside a pass; it only
        ' limits the number of passes to the number of payments in the batch.
        Dim iCounter As Long = 0
        ' Becomes True at the first PmtInf of the call and then stays True. From then on, every
        ' new group closes the still-open previous PmtInf before it opens its own.
        Dim bPmtInfWritten As Boolean = False
        ' Reset to True at the start of each grouping pass. The first payment written in that pass
        ' sees it, opens the PmtInf, and clears it again.
        Dim bIsFirstPmtInfElement As Boolean = False
        Dim bElementExist As Boolean = False
        ' Caches the debit account of the last profile lookup. A payment with the same I_Account
        ' reuses sSWIFTAddress, sISOCurrencyCode and the initiating party values without searching
        ' again. It is set inside the account loop, so it changes only when the profile has at
        ' least one account.
        Dim sEBIAccountNo As String = ""
        ' After a matching lookup this holds the matched account's currency. After a lookup
        ' without a match it holds the currency of the last account visited, or stays empty if the
        ' last client had no accounts.
        Dim sISOCurrencyCode As String = ""
        Dim bWriteNewPayment As Boolean, bWriteBatch As Boolean, bWriteElement As Boolean
        ' Used only after the file is written: to delete the file when no payment went into it,
        ' and to check whether a schema file exists before validation.
        Dim oFs As Scripting.FileSystemObject
        ' True as soon as any payment has passed the debit-side checks. At the end it decides
        ' whether the last PmtInf is closed, whether the file is kept, and whether it is
        ' validated.
        Dim bPmtIdWritten As Boolean = False
        ' Spans all files and batches of this call, so exactly one GrpHdr is written, and only
        ' once a payment is actually exported.
        Dim bInitgPtyElementWritten As Boolean = False
        Dim sOwnRef As String = ""
        Dim bAddressExists As Boolean = False
        ' Receives the IsIBANNumber result for the debit account. -1 and -2 both lead to an IBAN
        ' element, with -2 also recorded as error 15142. Any other value leads to BBAN.
        Dim nOperationNo As Integer = -1
        Dim bZipOrCity As Boolean = False
        ' Despite the name, dSum counts CdtTrfTxInf elements. Its ToString value becomes NbOfTxs.
        ' dControlSum adds up the same amounts written as InstdAmt or EqvtAmt.
        Dim dSum As Double = 0
        Dim dControlSum As Double = 0
        ' Set once, when GrpHdr is written, and then reused for the rest of the call as the prefix
        ' of generated PmtInfId and InstrId values in every file.
        Dim sMessageID As String = ""
        ' These three are the initiating party values. They come from the client that owns the
        ' matched debit account, or from the profile itself when the profile has no clients.
        Dim sInitPartyName As String = ""
        Dim sCompanyNo As String = ""
        Dim sDivision As String = ""
        ' Set when any client is visited in any lookup and never reset in this call. Once True, a
        ' later lookup without a match clears the name and company number, which leads to error
        ' 35072 or 35073.
        Dim bClientsExist As Boolean = False
        ' Counts payments, not invoices, written in the current batch. The number goes into
        ' PmtInfId and InstrId.
        Dim lNoOfCreditTransfers As Long = 0
        ' Counts PmtInf blocks over the whole call and is never reset. It is used only in PmtInfId
        ' when the batch has no REF_Own.
        Dim lPmtInfCounter As Long = 0
        Dim bDbTrAccountExists As Boolean = False
        ' The debit bank's BIC, taken from the matched profile account. It stays in place for
        ' later payments with the same I_Account. Characters 5 and 6, the BIC country code, drive
        ' the Finnish BBAN warning, the Finnish IBAN rule, the default creditor country and
        ' regulatory reporting.
        Dim sSWIFTAddress As String = ""
        Dim bIsSEPAPayment As Boolean = False
        ' Counts the creditor AdrLine elements written for the current Cdtr. It lets the DnBNOR_D
        ' branch drop a third line.
        Dim nNumberOfAddressLines As Short = 0
        Dim bWriteAddress As Boolean = True
        Dim bUseIBAN As Boolean = False
        Dim bUseBBAN As Boolean = False
        ' Regulatory reporting code and text for the current payment. They come from the first
        ' invoice that has either value, or else from the cached profile values.
        Dim sCodeNB As String = ""
        Dim sExplanationNB As String = ""
        ' Profile-level code and text, read at most once per call and then reused as the fallback
        ' for every later payment.
        Dim sProfileCodeNB As String = ""
        Dim sProfileExplanationNB As String = ""
        Dim bHeadingWritten As Boolean = False
        ' True once usable profile codes have been read. It stops FileSetups from being read again
        ' for each payment.
        Dim bGetEBICodes As Boolean = False
        ' Recomputed for each payment from its PayCode. True selects structured remittance (Strd).
        ' False selects one Ustrd text.
        Dim bInvoiceMode As Boolean = False
        Dim sAdditionalInfo As String = ""
        ' The remittance text limit in use. It is 120 or 140 for Ustrd and always 140 for
        ' AddtlRmtInf inside Strd.
        Dim nMaxRemittanceLength As Integer = 0
        ' Collects the schema validation messages, one per line, for the exception thrown when
        ' validation reports errors or warnings.
        Dim sValidationMessages As String = ""
        Dim sCurrencyInfo As String = ""
        Dim eDestinationCountry As BabelFiles.CountryName
        ' Set again for each BabelFile. True only for PAYMUL imports, where a payment's REF_Own is
        ' used as InstrId.
        Dim bIsInvoiceModePayment As Boolean = False
        ' Recomputed for each payment. True means one CdtTrfTxInf for each invoice, with the
        ' invoice amount as InstdAmt.
        Dim bCountCreditTransferTX As Boolean = False
        ' Passed to AnalyseSEPAStructured and read right after it. It starts True and is not reset
        ' here between payments.
        Dim bValidateSEPA As Boolean = True
        ' bFirstInvoiceDone and lInvoiceCounter are reset for each payment before its invoice
        ' loop. bWriteNewCreditTransfer decides, for each invoice, whether a new CdtTrfTxInf is
        ' opened.
        Dim bFirstInvoiceDone As Boolean = False
        Dim bWriteNewCreditTransfer As Boolean = False
        Dim lInvoiceCounter As Long = 0

        ' Cleared so that validation errors left over from an earlier run do not fail this file.
        bValidationErrorExists = False

        ' True while the payment's unstructured Ustrd text is still to be written. It is set for
        ' each payment from its PayCode and cleared right after Ustrd is written.
        Dim bNameAddr As Boolean

        ' Every failure inside, whether an Err.Raise with a message number or a validation
        ' exception, ends in the Catch block. There it is rethrown as a new Exception, so the
        ' caller never gets False back.
        Try
            ' New 26.10.2016 - added for grouping
            oGroupPayments = New GroupPayments
            ' Grouping is configured once for the call. Later only the batch it works on changes,
            ' one pass at a time.
            oGroupPayments.GroupCrossBorderPayments = True
            oGroupPayments.SetGroupingParameters(True, True, True, False, False, True, True, False, False)

            ' PreserveWhitespace is set right after the document is created. OuterXml at the end
            ' then returns the nodes exactly as they were built, with no indentation added.
            xmldoc = New XmlDocument()

            ' Added 19.01.2018 - to avoid VS tag in technical leaflet
            xmldoc.PreserveWhitespace = True

            ' The declaration states UTF-8 and standalone="yes". The StreamWriter at the end
            ' writes UTF-8 to match.
            xmldecl = xmldoc.CreateXmlDeclaration("1.0", "UTF-8", "yes")
            ' Document is created with no namespace URI. The namespace is added later only as an
            ' xmlns attribute, so the DOM nodes keep an empty namespace. That is why the plain
            ' XPath paths used for the totals find them without a namespace manager.
            xmlRoot = xmldoc.CreateElement("Document")
            ' The document has no element yet, so InsertBefore with a Nothing reference just
            ' appends the declaration ahead of the root.
            xmldoc.InsertBefore(xmldecl, xmldoc.DocumentElement)
            ' The root must be in the document before PaymentElement is attached and before the
            ' writer is created on PaymentElement.
            xmldoc.AppendChild(xmlRoot)
            ' pain.001.001.02 names its message element after the version. pain.001.002.03 uses
            ' CstmrCdtTrfInitn. This name must match the paths used for the totals below.
            If eBank = BabelFiles.Bank.DnBNOR_D Then
                ' DnBNOR_D and the default branch create the same element name. Only the ZenmeTro
                ' variants differ.
                PaymentElement = xmldoc.CreateElement("CstmrCdtTrfInitn")
            ElseIf eBank = BabelFiles.Bank.ZenmeTro Or eBank = BabelFiles.Bank.ZENMETRO_FI Then
                '29/11/2012 - New format set 001.001.02:
                '           - NbOfTxs
                '           - CtrlSum
                PaymentElement = xmldoc.CreateElement("pain.001.001.02")
            Else
                PaymentElement = xmldoc.CreateElement("CstmrCdtTrfInitn")
            End If
            ' PaymentElement must be in the tree before CreateNavigator.AppendChild is called, so
            ' that the writer's output lands inside Document.
            xmlRoot.AppendChild(PaymentElement)
            ' Make an XmlWriter
            Using oWriter As XmlWriter = PaymentElement.CreateNavigator.AppendChild()

                ' Loop through batches and payments
                For Each oBabel In oBabelFiles
                    ' This first scan only decides whether the file has any payment for this
                    ' output at all. Nothing is written until the per-batch scan below.
                    bWriteNewPayment = False
                    ' This scan stops at the first qualifying payment of the file. Its only effect
                    ' is to skip files that contribute nothing.
                    For Each oBatch In oBabel.Batches
                        For Each oPayment In oBatch.Payments
                            ' The same filter is used in all three scans and must stay identical:
                            ' the format id matches, the payment is not yet exported, and in
                            ' multi-file mode the client number also matches.
                            If oPayment.VB_FilenameOut_ID = iVB_Format_ID Then
                                If oPayment.Exported = False Then
                                    ' With a single output for all clients, the client number is
                                    ' not compared at all.
                                    If bVB_MultiFiles = False Then
                                        ' One LinkExport for all filenames
                                        bWriteNewPayment = True
                                    Else
                                        ' new 09.02.06
                                        ' Company No (often = client no, but now handled)
                                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                                            ' Because of Option Compare Text, these comparisons
                                            ' ignore case. An empty VB_ClientNo qualifies only
                                            ' when sVB_ClientNo is empty too, since the outer test
                                            ' already requires them to be equal.
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                    bWriteNewPayment = True
                                                End If
                                            Else
                                                bWriteNewPayment = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            ' Leaving at the first hit keeps the scan short. The exact set of
                            ' payments is decided again, per batch, below.
                            If bWriteNewPayment Then
                                Exit For 'Exit for oPayment
                            End If
                        Next oPayment
                        If bWriteNewPayment Then
                            Exit For 'Exit for oBatch
                        End If
                    Next oBatch
                    ' Only files that passed the scan are processed. A file with only exported or
                    ' foreign payments writes nothing and leaves counters and GrpHdr as they are.
                    If bWriteNewPayment Then

                        ' bIsInvoiceModePayment is set again for each file.
                        If oBabel.ImportFormat = BabelFiles.FileType.PAYMUL Then
                            bIsInvoiceModePayment = True
                        Else
                            bIsInvoiceModePayment = False
                        End If

                        'Changed 23.07.2012
                        ' Some of the required elements in the Grouphheaderelements may not be filed in from the source file
                        ' Therefor we check the batches and payments in advance to see if there are payments to be included.
                        For Each oBatch In oBabel.Batches
                            ' Recomputed for each batch, so a batch with nothing for this output
                            ' runs no grouping passes and adds no PmtInf.
                            bWriteBatch = False
                            For Each oPayment In oBatch.Payments
                                If oPayment.VB_FilenameOut_ID = iVB_Format_ID Then
                                    If oPayment.Exported = False Then
                                        If bVB_MultiFiles = False Then
                                            ' One LinkExport for all filenames
                                            bWriteBatch = True
                                        Else
                                            ' new 09.02.06
                                            ' Company No (often = client no, but now handled)
                                            If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                If Len(oPayment.VB_ClientNo) > 0 Then
                                                    If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                        bWriteBatch = True
                                                    End If
                                                Else
                                                    bWriteBatch = True
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                If bWriteBatch Then
                                    Exit For 'Exit for oPayment
                                End If
                            Next oPayment
                            ' The transfer count restarts for each batch but runs on across the
                            ' grouping passes, so PmtInfId and InstrId stay distinct within the
                            ' batch.
                            lNoOfCreditTransfers = 0
                            ' Only batches with at least one qualifying payment reach the grouping
                            ' passes.
                            If bWriteBatch Then
                                ' ----------------------- New Special section ---------------------
                                ' This must be done for every batch
                                ' fixing problem with grouping and filtering
                                For iCounter = 1 To oBatch.Payments.Count
                                    ' Setting this per pass is what gives each group its own
                                    ' PmtInf block.
                                    bIsFirstPmtInfElement = True

                                    ' Bound again on every pass, because the same grouping object
                                    ' is reused for each batch.
                                    oGroupPayments.Batch = oBatch
                                    ' Marks the payments that will share the PmtInf written in
                                    ' this pass, setting SpecialMark on them.
                                    oGroupPayments.MarkIdenticalPayments(True)
                                    ' Goes through the whole batch in its own order. Within a
                                    ' PmtInf, payments appear in batch order.
                                    For Each oPayment In oBatch.Payments
                                        ' Reset for each payment, so a payment that fails the
                                        ' filter or carries no mark is skipped entirely.
                                        bWriteElement = False

                                        If oPayment.VB_FilenameOut_ID = iVB_Format_ID Then
                                            If oPayment.Exported = False Then
                                                If bVB_MultiFiles = False Then
                                                    ' One LinkExport for all filenames
                                                    bWriteElement = True
                                                Else
                                                    ' new 09.02.06
                                                    ' Company No (often = client no, but now handled)
                                                    If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                                            If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                                bWriteElement = True
                                                            End If
                                                        Else
                                                            bWriteElement = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                        If bWriteElement Then
                                            ' Only payments marked by MarkIdenticalPayments in
                                            ' this pass are written. The rest wait for a later
                                            ' pass.
                                            If oPayment.SpecialMark Then
                                                'OK, we shall write this one
                                            Else
                                                'Do not write this one
                                                bWriteElement = False
                                            End If
                                        End If
                                        ' From here on the payment is written completely. The code
                                        ' depends on every Err.Raise below stopping the export,
                                        ' rather than skipping the payment.
                                        If bWriteElement Then
                                            ' Incremented before any id is built. The first
                                            ' payment of a batch therefore gets 1 in PmtInfId and
                                            ' InstrId.
                                            lNoOfCreditTransfers = lNoOfCreditTransfers + 1

                                            'Find Bank_SWIFTCode on the debit account
                                            If oPayment.I_Account <> sEBIAccountNo Then

                                                ' Cleared before the search. The Exit For chain
                                                ' below relies on it to leave all three loops as
                                                ' soon as an account matches.
                                                bElementExist = False
                                                If oPayment.VB_ProfileInUse Then

                                                    ' The first account whose Account or trimmed
                                                    ' ConvertedAccount equals I_Account wins. The Exit
                                                    ' For chain leaves sSWIFTAddress and
                                                    ' sISOCurrencyCode set from that account.
                                                    For Each oFilesetup In oBatch.VB_Profile.FileSetups
                                                        For Each oClient In oFilesetup.Clients
                                                            bClientsExist = True
                                                            ' Cleared for each client, so a client with no
                                                            ' accounts leaves the currency empty.
                                                            sISOCurrencyCode = ""
                                                            For Each oAccount In oClient.Accounts
                                                                sEBIAccountNo = oPayment.I_Account
                                                                sISOCurrencyCode = oAccount.CurrencyCode
                                                                ' Account numbers are compared as text and, because
                                                                ' of Option Compare Text, without regard to case.
                                                                ' The payment's I_Account is not trimmed.
                                                                If oAccount.Account = oPayment.I_Account Then
                                                                    bElementExist = True
                                                                    ' 02.07.2014
                                                                ElseIf Not EmptyString(oAccount.ConvertedAccount) Then
                                                                    If Trim(oAccount.ConvertedAccount) = oPayment.I_Account Then
                                                                        bElementExist = True
                                                                    End If
                                                                End If
                                                                If bElementExist Then
                                                                    ' The BIC is trimmed here. The later length check
                                                                    ' therefore sees 8 or 11 characters for a
                                                                    ' well-formed BIC even when it was stored with
                                                                    ' padding.
                                                                    sSWIFTAddress = Trim(oAccount.SWIFTAddress)
                                                                    Exit For 'Exit for oAccount
                                                                End If
                                                            Next oAccount
                                                            If bElementExist Then
                                                                Exit For 'Exit For oClient
                                                            End If
                                                        Next oClient
                                                        If bElementExist Then
                                                            Exit For 'Exit For oFilesetup
                                                        End If
                                                    Next oFilesetup

                                                    ' oClient still refers to the matching client here,
                                                    ' because the loops were left with Exit For.
                                                    If bElementExist Then
                                                        ' Passed through ValidateISO20022Characters because
                                                        ' it is written as InitgPty Nm.
                                                        sInitPartyName = ValidateISO20022Characters(oClient.Name, "")
                                                        sCompanyNo = oClient.CompNo
                                                        ' sDivision changes only when a client matches. The
                                                        ' other branches leave the value from an earlier
                                                        ' lookup.
                                                        sDivision = oClient.Division
                                                    ElseIf bClientsExist Then
                                                        ' The profile has clients but none owns this
                                                        ' account. Clearing both values makes the checks
                                                        ' below raise 35072.
                                                        sInitPartyName = ""
                                                        sCompanyNo = ""
                                                    Else
                                                        'Not exists, add on profilelevel.
                                                        sInitPartyName = ValidateISO20022Characters(oPayment.VB_Profile.CompanyName, "")
                                                        sCompanyNo = oPayment.VB_Profile.CompanyNo
                                                    End If
                                                    ' 35072 is raised for a missing initiating party
                                                    ' name and 35073 for a missing company number. Both
                                                    ' name the debit account.
                                                    If EmptyString(sInitPartyName) Then
                                                        Err.Raise(35072, "WriteISO_20022ZenmeTro", LRS(35072, oPayment.I_Account, Nothing, Nothing))
                                                    End If
                                                    If EmptyString(sCompanyNo) Then
                                                        Err.Raise(35073, "WriteISO_20022ZenmeTro", LRS(35073, oPayment.I_Account, Nothing, Nothing))
                                                    End If
                                                End If

                                            End If

                                            ' 04.05.2020 - must be set before first use
                                            bIsSEPAPayment = IsSEPAPayment(oPayment, sSWIFTAddress, True, False)

                                            ' PayCode 300 to 303 selects structured invoice mode.
                                            ' Val returns 0 for a non-numeric code, which gives
                                            ' unstructured mode.
                                            If Val(oPayment.PayCode) > 299 And Val(oPayment.PayCode) < 304 Then
                                                ' In structured mode Ustrd is not written, and each
                                                ' invoice contributes a Strd block.
                                                bInvoiceMode = True
                                                bNameAddr = False ' not to change elder SEPA code
                                            Else
                                                bInvoiceMode = False
                                                ' In unstructured mode all invoice free text is
                                                ' joined into one Ustrd, and the invoice loop stops
                                                ' after the first invoice.
                                                bNameAddr = True
                                            End If

                                            ' sSWIFTAddress is filled only by the profile lookup
                                            ' above. The first payment without a profile in use
                                            ' therefore stops here.
                                            If EmptyString(sSWIFTAddress) Then
                                                ' Reached also when a profile lookup found no
                                                ' matching account, because sSWIFTAddress then keeps
                                                ' its old value, and that value is empty only if no
                                                ' lookup has ever matched.
                                                Err.Raise(15144, "WriteISO_20022ZenmeTro", LRS(15144, " ", Nothing, Nothing))
                                            Else
                                                ' The country found from the BIC is used only by
                                                ' AnalyseSEPAStructured.
                                                eDestinationCountry = FindCountryNameFromSWIFT(sSWIFTAddress)
                                            End If

                                            ' Only a SEPA payment in invoice mode is analysed for
                                            ' one transaction per invoice. All other payments keep
                                            ' everything in a single CdtTrfTxInf.
                                            If bIsSEPAPayment And bInvoiceMode Then
                                                ' A True result splits the payment into one
                                                ' CdtTrfTxInf per invoice. bValidateSEPA is checked
                                                ' right after the call.
                                                bCountCreditTransferTX = AnalyseSEPAStructured(oPayment, bValidateSEPA, eDestinationCountry, bNameAddr)
                                                If Not bValidateSEPA Then
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        ' Reported only above NoControl. The message takes
                                                        ' the beneficiary name and the number 9, the same
                                                        ' text used for the invoice count check in
                                                        ' structured mode.
                                                        AddToErrorArray("INFOTOBENEFICIARY", LRS(15152, oPayment.E_Name, CStr(9), Nothing), "1")
                                                    End If
                                                End If
                                            Else
                                                ' Non-SEPA and unstructured payments never split.
                                                ' Each one yields exactly one CdtTrfTxInf.
                                                bCountCreditTransferTX = False
                                            End If

                                            ' 26.11.2014 - Now validates all lengths of SWIFT-addresses = 8 or 11 for all payments
                                            If Len(sSWIFTAddress) <> 8 And Len(sSWIFTAddress) <> 11 Then
                                                ' A BIC of any other length stops the whole export.
                                                ' For example, a 9-character value fails, while 8 or
                                                ' 11 characters pass.
                                                Err.Raise(15144, "WriteISO_20022ZenmeTro", LRS(15144, oPayment.BANK_I_SWIFTCode, Nothing, Nothing))
                                            End If

                                            ' The currency of the debit account must be a
                                            ' three-letter ISO 4217 code.
                                            If Len(sISOCurrencyCode) <> 3 Then
                                                ' Raised with the 15145 message naming the debit
                                                ' account. An empty currency, because no account
                                                ' matched, fails here too.
                                                Err.Raise(15144, "WriteISO_20022ZenmeTro", LRS(15145, oPayment.I_Account, Nothing, Nothing))
                                            End If

                                            ' Set before anything of the payment is written. From
                                            ' now on the file will be kept and the last PmtInf
                                            ' closed.
                                            bPmtIdWritten = True

                                            ' GrpHdr is written only once per document, at the
                                            ' first payment actually exported, because InitgPty
                                            ' and the company number come from that payment's
                                            ' profile lookup.
                                            If Not bInitgPtyElementWritten Then
                                                'MessageID
                                                'The Sender's reference of the message. It is unique and limited to 35 characters.
                                                oWriter.WriteStartElement("GrpHdr")
                                                ' The EDI message number from the import wins. Only
                                                ' without it is a reference generated for this
                                                ' BabelFile.
                                                sMessageID = ""
                                                If Not EmptyString(oBabel.EDI_MessageNo) Then
                                                    sMessageID = ValidateISO20022Characters(oBabel.EDI_MessageNo, "")
                                                Else
                                                    sMessageID = CreateMessageReference(oBabel, 0)
                                                End If
                                                ' MsgId is limited to 35 characters. Right keeps the
                                                ' last 35, so a 40-character message number loses
                                                ' its first 5.
                                                sOwnRef = Microsoft.VisualBasic.Right(sMessageID, 35)
                                                ' MsgId receives the shortened value, while
                                                ' sMessageID keeps the full one. The generated ids
                                                ' below are cut again to 35 on their own.
                                                oWriter.WriteStartElement("MsgId")
                                                oWriter.WriteString(sOwnRef)
                                                oWriter.WriteEndElement() ' from MsgId
                                                ' sOwnRef is a shared scratch string. Clearing it
                                                ' here keeps the previous element's text out of the
                                                ' next one.
                                                sOwnRef = ""

                                                'Creationdate
                                                sOwnRef = Format(Now, "yyyy-MM-dd")
                                                sOwnRef = sOwnRef & "T"
                                                sOwnRef = sOwnRef & Format(Now, "HH:mm:ss")
                                                oWriter.WriteStartElement("CreDtTm")
                                                oWriter.WriteString(sOwnRef)
                                                oWriter.WriteEndElement() ' from CreDtTm

                                                ' In pain.001.001.02, BtchBookg and Grpg belong in
                                                ' GrpHdr. In pain.001.002.03, BtchBookg belongs in
                                                ' PmtInf, which is where DnBNOR_D writes it.
                                                If eBank = BabelFiles.Bank.ZenmeTro Then
                                                    ' 29/11/2012 - This element is mandatory when ISO 02 is used
                                                    oWriter.WriteStartElement("BtchBookg")
                                                    ' The lowercase "true" is the XML Schema boolean
                                                    ' literal, which the schema accepts.
                                                    oWriter.WriteString("true")
                                                    oWriter.WriteEndElement() ' from BtchBookg
                                                End If

                                                If eBank = BabelFiles.Bank.ZenmeTro Then
                                                    oWriter.WriteStartElement("Grpg")
                                                    ' MIXD is written only for ZenmeTro, not for
                                                    ' ZENMETRO_FI. When it is present, it also becomes
                                                    ' the element the totals are placed in front of.
                                                    oWriter.WriteString("MIXD")
                                                    oWriter.WriteEndElement() ' from Grpg
                                                End If

                                                ' InitgPty is always written with the name found in
                                                ' the profile lookup, which cannot be empty, because
                                                ' an empty name is rejected earlier.
                                                oWriter.WriteStartElement("InitgPty")
                                                oWriter.WriteStartElement("Nm")
                                                oWriter.WriteString(sInitPartyName)
                                                oWriter.WriteEndElement() ' from Nm

                                                'Mandatory for ZenmeTro and ZenmeTro NORs FI (only CompanyNo is mandatory, Division optional)
                                                sOwnRef = ""
                                                ' In the OrgId element BkPtyId has to come before
                                                ' PrtryId. The division is optional, but the company
                                                ' number is always written for these variants.
                                                If eBank = BabelFiles.Bank.ZenmeTro Or eBank = BabelFiles.Bank.ZENMETRO_FI Then
                                                    ' The Id/OrgId block is written only for the two
                                                    ' pain.001.001.02 variants. DnBNOR_D sends InitgPty
                                                    ' with the name alone.
                                                    oWriter.WriteStartElement("Id")
                                                    oWriter.WriteStartElement("OrgId")
                                                    'Changed 21.02.2007
                                                    If Not EmptyString(sDivision) Then
                                                        oWriter.WriteStartElement("BkPtyId")
                                                        oWriter.WriteString(sDivision)
                                                        oWriter.WriteEndElement() ' BkPtyId
                                                    End If
                                                    oWriter.WriteStartElement("PrtryId")
                                                    oWriter.WriteStartElement("Id")
                                                    ' sCompanyNo is written as found, with no character
                                                    ' validation or trimming.
                                                    oWriter.WriteString(sCompanyNo)
                                                    oWriter.WriteEndElement() ' from Id
                                                    oWriter.WriteEndElement() ' from PrtryId
                                                    oWriter.WriteEndElement() ' from OrgId
                                                    oWriter.WriteEndElement() ' from Id
                                                End If

                                                ' End Grouptag
                                                oWriter.WriteEndElement() ' from InitgPty
                                                ' GrpHdr is closed here without totals. NbOfTxs and
                                                ' CtrlSum are inserted into it in the DOM after the
                                                ' writer is closed.
                                                oWriter.WriteEndElement() ' from GrpHdr

                                                bInitgPtyElementWritten = True
                                            End If

                                            ' Values taken here from the first payment of the pass
                                            ' (PmtMtd, ReqdExctnDt, Dbtr, DbtrAcct, DbtrAgt) apply
                                            ' to every transaction that follows in this PmtInf.
                                            If bIsFirstPmtInfElement Then
                                                'Write only PmtInf, if new batch:
                                                If bPmtInfWritten Then
                                                    ' End PmtInf (except at first PmtInf)
                                                    oWriter.WriteEndElement() ' from PmtInf
                                                End If
                                                ' Cleared so that the remaining payments of this
                                                ' pass add only CdtTrfTxInf elements to the PmtInf
                                                ' just opened.
                                                bIsFirstPmtInfElement = False

                                                ' A PmtInf is left open after DbtrAgt, so the
                                                ' transactions that follow become its children. It
                                                ' is closed by the next group or after all files.
                                                oWriter.WriteStartElement("PmtInf")

                                                'PmtInfId
                                                ' pain.001.001.02:
                                                ' max 35 char

                                                sOwnRef = ""
                                                ' With a batch reference, the id uses the batch's
                                                ' own reference and the payment counter. Without
                                                ' one, it falls back to the message-based id.
                                                If Len(oBatch.REF_Own) > 0 Then
                                                    ' Example: REF_Own "BATCH7" with a transfer count of
                                                    ' 3 gives "BATCH7-00000003". The count includes the
                                                    ' payment that opens this PmtInf.
                                                    sOwnRef = Microsoft.VisualBasic.Right(ValidateISO20022Characters(Trim$(oBatch.REF_Own) & "-" & PadLeft(lNoOfCreditTransfers.ToString, 8, "0"), ""), 35)
                                                Else
                                                    ' Without a batch reference the id is the message id
                                                    ' followed by 17 counter digits. Example: "MSG1",
                                                    ' file index 2, PmtInf counter 0 and transfer count
                                                    ' 1 give "MSG100020000000000001". Right keeps the
                                                    ' last 35 characters.
                                                    sOwnRef = Microsoft.VisualBasic.Right(sMessageID & PadLeft(oBabel.Index.ToString, 4, "0") & PadLeft(lPmtInfCounter.ToString, 5, "0") & PadLeft(lNoOfCreditTransfers.ToString, 8, "0"), 35)
                                                End If

                                                ' PmtInfId receives whichever id was built above.
                                                ' Both forms include lNoOfCreditTransfers, so two
                                                ' PmtInf blocks in one batch differ.
                                                oWriter.WriteStartElement("PmtInfId")
                                                oWriter.WriteString(sOwnRef)
                                                oWriter.WriteEndElement() ' from PmtInfId

                                                'PmtMtd
                                                ' pain.001.001.02:
                                                ' Method of payment
                                                ' 1 n Allowed values are "CHK" and "TRF".
                                                sOwnRef = ""
                                                ' Any cheque type other than noCheque makes the
                                                ' whole PmtInf a cheque group, based only on the
                                                ' first payment of the pass.
                                                If oPayment.Cheque = BabelFiles.ChequeType.noCheque Then
                                                    sOwnRef = "TRF"
                                                Else
                                                    sOwnRef = "CHK"
                                                End If
                                                oWriter.WriteStartElement("PmtMtd")
                                                oWriter.WriteString(sOwnRef)
                                                oWriter.WriteEndElement() ' from PmtMtd

                                                ' For pain.001.002.03, BtchBookg sits in PmtInf
                                                ' right after PmtMtd, which is why this is the first
                                                ' DnBNOR_D-only element here.
                                                If eBank = BabelFiles.Bank.DnBNOR_D Then
                                                    oWriter.WriteStartElement("BtchBookg")
                                                    oWriter.WriteString("true")
                                                    oWriter.WriteEndElement() ' from BtchBookg
                                                End If

                                                If eBank = BabelFiles.Bank.DnBNOR_D Then
                                                    oWriter.WriteStartElement("PmtTpInf")
                                                    ' Priority of the first payment sets the instruction
                                                    ' priority for the whole PmtInf: HIGH when set, NORM
                                                    ' otherwise.
                                                    If oPayment.Priority Then
                                                        oWriter.WriteStartElement("InstrPrty")
                                                        oWriter.WriteString("HIGH")
                                                        oWriter.WriteEndElement() ' from InstrPrty
                                                    Else
                                                        oWriter.WriteStartElement("InstrPrty")
                                                        oWriter.WriteString("NORM")
                                                        oWriter.WriteEndElement() ' from InstrPrty
                                                    End If
                                                    ' DnBNOR_D always states the SEPA service level at
                                                    ' PmtInf level, whatever IsSEPAPayment returned for
                                                    ' the payment.
                                                    oWriter.WriteStartElement("SvcLvl")
                                                    oWriter.WriteStartElement("Cd")
                                                    oWriter.WriteString("SEPA")
                                                    oWriter.WriteEndElement() ' from Cd
                                                    '20.01.2014 - No urgent for SEPA payments as ZenmeTro will not allow both SEPA and URGP
                                                    oWriter.WriteEndElement() ' from SvcLvl
                                                    oWriter.WriteEndElement() ' from PmtTpInf
                                                End If

                                                'ReqdExctnDt
                                                ' pain.001.001.02:
                                                '       Date payment is to be effected.
                                                '           Format ISODate
                                                sOwnRef = ""

                                                ' new 15.05.2015
                                                If oPayment.DATE_Payment < Format(Now, "yyyyMMdd") Then
                                                    ' Both sides are yyyyMMdd text, so the string
                                                    ' comparison orders them like dates. A payment date
                                                    ' earlier than today is sent as today's date.
                                                    sOwnRef = Format(Now, "yyyy-MM-dd")
                                                Else
                                                    ' A payment date of today or later is sent as given,
                                                    ' converted by FormatISO20022Date.
                                                    sOwnRef = FormatISO20022Date(oPayment.DATE_Payment)
                                                End If
                                                oWriter.WriteStartElement("ReqdExctnDt")
                                                oWriter.WriteString(sOwnRef)
                                                oWriter.WriteEndElement() ' from ReqdExctnDt

                                                'Dbtr. MANDATORY
                                                oWriter.WriteStartElement("Dbtr")

                                                ' bDbTrAccountExists records that the name came from
                                                ' the payment. Only then is the payer's postal
                                                ' address written.
                                                sOwnRef = ""
                                                bDbTrAccountExists = False
                                                ' In pain.001.001.02 Nm in Dbtr is mandatory, and limited to 70 characters
                                                If Not EmptyString(oPayment.I_Name) Then
                                                    sOwnRef = oPayment.I_Name
                                                    bDbTrAccountExists = True
                                                Else
                                                    ' Without I_Name, the initiating party name from the
                                                    ' profile lookup is used, and no address follows.
                                                    sOwnRef = sInitPartyName
                                                End If
                                                If Not EmptyString(sOwnRef) Then
                                                    ' 21.04.2021 - Added the check for invalid characters
                                                    sOwnRef = ValidateISO20022Characters(sOwnRef, "I_Name")
                                                    ' Names over 70 characters are reported but still
                                                    ' written, cut to 70.
                                                    If Len(sOwnRef) > 70 Then
                                                        AddToErrorArray("I_Name", LRS(15141, Nothing, Nothing, Nothing), "0")
                                                    End If
                                                    oWriter.WriteStartElement("Nm")
                                                    ' The name is cut after validation, so a
                                                    ' 75-character name is reported above and written as
                                                    ' its first 70 characters.
                                                    oWriter.WriteString(Microsoft.VisualBasic.Left$(sOwnRef, 70))
                                                    oWriter.WriteEndElement() ' from Nm

                                                    '07.11.2023 - address is only written when the name is taken from the payment
                                                    If bDbTrAccountExists Then

                                                        'PstlAdr
                                                        sOwnRef = ""
                                                        ' Both flags are reset for each PmtInf, because they
                                                        ' describe only the first payment of the group.
                                                        bAddressExists = False
                                                        bZipOrCity = False
                                                        If Not EmptyString(oPayment.I_Adr1) Then
                                                            bAddressExists = True
                                                        End If
                                                        If Not EmptyString(oPayment.I_Adr2) Then
                                                            bAddressExists = True
                                                        End If
                                                        ' A two-letter country code alone is enough to write
                                                        ' a PstlAdr.
                                                        If Len(oPayment.I_CountryCode) = 2 Then
                                                            bAddressExists = True
                                                        End If
                                                        ' Zip or city alone also opens a PstlAdr. They are
                                                        ' written only as part of the Adr2 line, though.
                                                        If Not EmptyString(oPayment.I_Zip) Or Not EmptyString(oPayment.I_City) Then
                                                            bZipOrCity = True
                                                            bAddressExists = True
                                                        End If
                                                        If bAddressExists Then

                                                            ' pain.001.002.03 puts Ctry before AdrLine, while
                                                            ' pain.001.001.02 puts AdrLine last but before Ctry.
                                                            ' That is why the two branches write the same data
                                                            ' in a different order.
                                                            If eBank = BabelFiles.Bank.DnBNOR_D Then

                                                                ' For DnBNOR_D, Ctry comes first in PstlAdr,
                                                                ' followed by up to two AdrLine elements.
                                                                oWriter.WriteStartElement("PstlAdr")
                                                                ' Added 06.01.2014
                                                                'Country: Conditional. ISO 3166
                                                                If Len(oPayment.I_CountryCode) = 2 Then
                                                                    oWriter.WriteStartElement("Ctry")
                                                                    oWriter.WriteString(oPayment.I_CountryCode)
                                                                    oWriter.WriteEndElement() ' from Ctry
                                                                End If
                                                                If Not EmptyString(oPayment.I_Adr1) Then
                                                                    oWriter.WriteStartElement("AdrLine")
                                                                    oWriter.WriteString(ValidateISO20022Characters(oPayment.I_Adr1, "I_ADR1"))
                                                                    oWriter.WriteEndElement() ' from AdrLine
                                                                End If
                                                                If Not EmptyString(oPayment.I_Adr2) Then
                                                                    sOwnRef = ValidateISO20022Characters(oPayment.I_Adr2, "I_ADR1")
                                                                    ' Zip and city only travel on the Adr2 line. With
                                                                    ' Adr2 empty they are not written.
                                                                    If bZipOrCity Then
                                                                        ' Example: Adr2 "Box 5", Zip "1234" and City "Town"
                                                                        ' give "Box 5, 1234 Town", then cut to 70. Zip is
                                                                        ' joined without character validation.
                                                                        sOwnRef = sOwnRef & ", " & oPayment.I_Zip & " " & ValidateISO20022Characters(oPayment.I_City, "")
                                                                    End If
                                                                    oWriter.WriteStartElement("AdrLine")
                                                                    oWriter.WriteString(Microsoft.VisualBasic.Left$(sOwnRef, 70))
                                                                    oWriter.WriteEndElement() ' from AdrLine
                                                                End If
                                                                oWriter.WriteEndElement() ' from PstlAdr

                                                            Else
                                                                'Use PstlAdr, max 2 lines
                                                                'Adr2 and Zip and city in the same AdrLine

                                                                oWriter.WriteStartElement("PstlAdr")
                                                                ' For the ZenmeTro variants, the same two AdrLine
                                                                ' elements come first and Ctry last.
                                                                If Not EmptyString(oPayment.I_Adr1) Then
                                                                    oWriter.WriteStartElement("AdrLine")
                                                                    oWriter.WriteString(ValidateISO20022Characters(oPayment.I_Adr1, "I_ADR1"))
                                                                    oWriter.WriteEndElement() ' from AdrLine
                                                                End If
                                                                If Not EmptyString(oPayment.I_Adr2) Then
                                                                    sOwnRef = ValidateISO20022Characters(oPayment.I_Adr2, "I_ADR1")
                                                                    If bZipOrCity Then
                                                                        sOwnRef = sOwnRef & ", " & oPayment.I_Zip & " " & ValidateISO20022Characters(oPayment.I_City, "")
                                                                    End If
                                                                    oWriter.WriteStartElement("AdrLine")
                                                                    oWriter.WriteString(Microsoft.VisualBasic.Left$(sOwnRef, 70))
                                                                    oWriter.WriteEndElement() ' from AdrLine
                                                                End If
                                                                If Len(oPayment.I_CountryCode) = 2 Then
                                                                    oWriter.WriteStartElement("Ctry")
                                                                    oWriter.WriteString(oPayment.I_CountryCode)
                                                                    oWriter.WriteEndElement() ' from Ctry
                                                                End If
                                                                oWriter.WriteEndElement() ' from PstlAdr
                                                            End If ' If eBank = BabelFiles.Bank.DnBNOR_D  Then
                                                        End If ' If bAddressExists Then
                                                    End If ' If bDbTrAccountExists Then

                                                End If
                                                ' Dbtr is closed here even when no name was
                                                ' available. In that case it stays empty, because an
                                                ' empty initiating name is rejected earlier.
                                                oWriter.WriteEndElement() ' from Dbtr

                                                'DbtrAcct
                                                oWriter.WriteStartElement("DbtrAcct")
                                                oWriter.WriteStartElement("Id")
                                                ' First, try IBAN
                                                sOwnRef = ""
                                                ' The debit account is taken as stored, untrimmed,
                                                ' both for the IBAN check and for the written value.
                                                sOwnRef = oPayment.I_Account

                                                ' If it is an IBAN, then use IBAN, else BBAN
                                                nOperationNo = IsIBANNumber(sOwnRef, True, False, "")
                                                ' -1 means the account is accepted as an IBAN and is
                                                ' written as such.
                                                If nOperationNo = -1 Then
                                                    ' IBAN
                                                    oWriter.WriteStartElement("IBAN")
                                                    oWriter.WriteString(sOwnRef)
                                                    oWriter.WriteEndElement() ' from IBAN
                                                ElseIf nOperationNo = -2 Then
                                                    oWriter.WriteStartElement("IBAN")
                                                    oWriter.WriteString(sOwnRef)
                                                    oWriter.WriteEndElement() ' from IBAN
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        AddToErrorArray("I_Account", LRS(15142, sOwnRef, Nothing, Nothing), "0")
                                                    End If
                                                Else
                                                    ' BBAN
                                                    If eBank = BabelFiles.Bank.DnBNOR_D Then
                                                        ' BBAN will cause error in Germany
                                                        AddToErrorArray("I_Account", LRS(15143, sOwnRef, Nothing, Nothing), "1")
                                                    ElseIf Mid$(sSWIFTAddress, 5, 2) = "FI" Then
                                                        ' 23.08.2011 added elseif to warn for other banks than ZenmeTro
                                                        AddToErrorArray("I_Account", LRS(15143, sOwnRef, Nothing, Nothing), "1")
                                                    End If
                                                    oWriter.WriteStartElement("BBAN")
                                                    oWriter.WriteString(sOwnRef)
                                                    oWriter.WriteEndElement() ' from BBAN
                                                End If

                                                oWriter.WriteEndElement() ' from Id
                                                oWriter.WriteEndElement() ' from DbtrAcct

                                                ' DbtrAgt always carries the BIC from the profile
                                                ' account, never the payment's own BANK_I_SWIFTCode.
                                                oWriter.WriteStartElement("DbtrAgt")
                                                oWriter.WriteStartElement("FinInstnId")
                                                oWriter.WriteStartElement("BIC")
                                                oWriter.WriteString(sSWIFTAddress)
                                                oWriter.WriteEndElement() ' from BIC
                                                oWriter.WriteEndElement() ' from FinInstnID
                                                oWriter.WriteEndElement() ' from DbtrAgt

                                                ' Incremented only after PmtInfId is written, so the
                                                ' first PmtInf of the call uses 0 in a message-based
                                                ' id.
                                                lPmtInfCounter = lPmtInfCounter + 1
                                                bPmtInfWritten = True
                                            End If

                                            ' Cleared before the invoice loop. The loop sets it
                                            ' for the first invoice and, in split mode, for each
                                            ' later one.
                                            bWriteNewCreditTransfer = False

                                            '************************************************************************************************
                                            'START INVOICES
                                            '************************************************************************************************
                                            If Not bInvoiceMode Or bNameAddr Then
                                                ' Recomputed for each payment in unstructured mode.
                                                ' In structured mode it is cleared instead for each
                                                ' Strd block.
                                                sAdditionalInfo = ""
                                                ' With several invoices, each invoice's first
                                                ' free-text line is prefixed with the LRS 35002 text
                                                ' carrying the invoice amount. A single invoice's
                                                ' lines are joined with no separator.
                                                If oPayment.Invoices.Count > 1 Then
                                                    ' Example: two invoices, each with a first line
                                                    ' "Inv" and a second line "x", give "L Inv x L Inv
                                                    ' x" after the final Trim. Here L stands for the
                                                    ' 35002 text with that invoice's amount.
                                                    For Each oInvoice In oPayment.Invoices
                                                        For Each oFreetext In oInvoice.Freetexts
                                                            If oFreetext.Index = 1 Then
                                                                ' The amount inside the text uses a comma as decimal
                                                                ' separator, unlike the XML amount fields, which use
                                                                ' a period.
                                                                sAdditionalInfo = sAdditionalInfo & " " & LRS(35002, ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ","), Nothing, Nothing) & " " & Trim(oFreetext.Text) & " "
                                                            Else
                                                                sAdditionalInfo = sAdditionalInfo & oFreetext.Text
                                                            End If
                                                        Next oFreetext
                                                    Next oInvoice
                                                    sAdditionalInfo = Trim(sAdditionalInfo)
                                                Else
                                                    For Each oInvoice In oPayment.Invoices
                                                        For Each oFreetext In oInvoice.Freetexts
                                                            ' One invoice, or none, gives its free text lines
                                                            ' joined exactly as stored, with no spaces added
                                                            ' between them.
                                                            sAdditionalInfo = sAdditionalInfo & oFreetext.Text
                                                        Next oFreetext
                                                    Next oInvoice
                                                End If
                                            End If

                                            'Find statebank code and text on the invoices
                                            bHeadingWritten = False
                                            ' Code and text are taken from the first invoice that
                                            ' has either one. If no invoice has them, the values
                                            ' from an earlier payment remain unless the profile
                                            ' values replace them below.
                                            For Each oInvoice In oPayment.Invoices
                                                ' Both values are trimmed. An invoice with only a
                                                ' code, or only a text, ends the search, and the
                                                ' other value may stay from an earlier payment.
                                                If Not EmptyString(oInvoice.STATEBANK_Code) Then
                                                    sCodeNB = Trim(oInvoice.STATEBANK_Code)
                                                    bHeadingWritten = True
                                                End If
                                                If Not EmptyString(oInvoice.STATEBANK_Text) Then
                                                    sExplanationNB = Trim(oInvoice.STATEBANK_Text)
                                                    bHeadingWritten = True
                                                End If
                                                If bHeadingWritten Then
                                                    Exit For 'Exit for oInvoice
                                                End If
                                            Next oInvoice

                                            ' lInvoiceCounter starts at 1 for each payment and
                                            ' goes into InstrId, so per-invoice transactions get
                                            ' distinct ids.
                                            bFirstInvoiceDone = False
                                            ' Counter and flag restart here, so each payment's
                                            ' first invoice opens a new CdtTrfTxInf with invoice
                                            ' number 1 in InstrId.
                                            lInvoiceCounter = 0
                                            ' The first invoice always opens a CdtTrfTxInf. With
                                            ' bCountCreditTransferTX every further invoice closes
                                            ' that transaction and opens its own. In invoice mode
                                            ' without it, further invoices add Strd blocks to the
                                            ' same RmtInf. Otherwise the loop stops after the
                                            ' first invoice, because all free text was already
                                            ' joined into sAdditionalInfo.
                                            For Each oInvoice In oPayment.Invoices
                                                ' Counted before the branch, so even an invoice
                                                ' skipped by Exit For has raised the count. That
                                                ' does not matter, because nothing is written after
                                                ' it.
                                                lInvoiceCounter = lInvoiceCounter + 1
                                                If Not bFirstInvoiceDone Then
                                                    ' The first invoice of every payment opens the
                                                    ' payment's CdtTrfTxInf.
                                                    bWriteNewCreditTransfer = True
                                                    bFirstInvoiceDone = True
                                                Else
                                                    If bCountCreditTransferTX Then
                                                        ' One CdtTrfTxInf for each invoice
                                                        bWriteNewCreditTransfer = True
                                                        ' Closes the previous invoice's RmtInf and
                                                        ' CdtTrfTxInf before the next one is opened below.
                                                        oWriter.WriteEndElement() ' from RmtInf
                                                        ' Closing both elements here relies on the previous
                                                        ' invoice having opened RmtInf inside a CdtTrfTxInf,
                                                        ' which every opened transaction does.
                                                        oWriter.WriteEndElement() ' from CdtTrfTxInf
                                                    Else
                                                        If bInvoiceMode Then
                                                            ' Further invoices in structured mode without
                                                            ' splitting add another Strd block to the RmtInf
                                                            ' that is still open.
                                                            bWriteNewCreditTransfer = False
                                                        Else
                                                            ' Unstructured payments leave after the first
                                                            ' invoice. All their free text is already in
                                                            ' sAdditionalInfo and goes out as one Ustrd.
                                                            Exit For
                                                        End If
                                                    End If
                                                End If

                                                If bWriteNewCreditTransfer Then
                                                    '************************************************************************************************
                                                    'START PAYMENTS
                                                    '************************************************************************************************
                                                    oWriter.WriteStartElement("CdtTrfTxInf")
                                                    ' dSum counts CdtTrfTxInf elements, not payments. A
                                                    ' payment split into one transaction per invoice
                                                    ' adds one per invoice, and the total becomes
                                                    ' NbOfTxs.
                                                    dSum = dSum + 1
                                                    ' PmtId always has both InstrId and EndToEndId, in
                                                    ' that order.
                                                    oWriter.WriteStartElement("PmtId")
                                                    oWriter.WriteStartElement("InstrId")
                                                    sOwnRef = ""
                                                    ' A payment's own reference becomes InstrId only for
                                                    ' PAYMUL imports. bIsInvoiceModePayment is set again
                                                    ' for each file in this call.
                                                    If Len(oPayment.REF_Own) > 0 And bIsInvoiceModePayment Then
                                                        ' The reference is trimmed and validated before
                                                        ' Right keeps its last 35 characters.
                                                        sOwnRef = Microsoft.VisualBasic.Right(ValidateISO20022Characters(Trim(oPayment.REF_Own), "PAYERSREFERENCE"), 35)
                                                    Else
                                                        ' The generated InstrId is the message id followed
                                                        ' by 17 counter digits. Example: MsgId "MSG1", file
                                                        ' index 2, batch index 1, transfer 3, invoice 1
                                                        ' gives "MSG100020001000030001". Right keeps the
                                                        ' counters and at most 18 characters of the message
                                                        ' id.
                                                        sOwnRef = Microsoft.VisualBasic.Right(sMessageID & PadLeft(oBabel.Index.ToString, 4, "0") & PadLeft(oBatch.Index.ToString, 4, "0") & PadLeft(lNoOfCreditTransfers.ToString, 5, "0") & PadLeft(lInvoiceCounter.ToString, 4, "0"), 35)
                                                    End If
                                                    oWriter.WriteString(sOwnRef)
                                                    ' sOwnRef is deliberately left holding the InstrId
                                                    ' value after this element, because EndToEndId falls
                                                    ' back to it.
                                                    oWriter.WriteEndElement() ' from InstrId
                                                    ' With no REF_EndToEnd, sOwnRef still holds the
                                                    ' InstrId built above, so EndToEndId repeats
                                                    ' InstrId.
                                                    If Not EmptyString(oPayment.REF_EndToEnd) Then
                                                        ' REF_EndToEnd is validated but not shortened here.
                                                        sOwnRef = ValidateISO20022Characters(oPayment.REF_EndToEnd, "")
                                                    End If
                                                    oWriter.WriteStartElement("EndToEndId")
                                                    oWriter.WriteString(sOwnRef)
                                                    oWriter.WriteEndElement() ' from EndToEndId
                                                    ' PmtId is closed before the payment type
                                                    ' information, following the element order of
                                                    ' pain.001.001.02.
                                                    oWriter.WriteEndElement() ' from PmtId

                                                    ' For DnBNOR_D the payment type is written once per
                                                    ' PmtInf. The other variants write it per
                                                    ' transaction: SEPA service level first, URGP only
                                                    ' for non-SEPA priority payments.
                                                    If eBank <> BabelFiles.Bank.DnBNOR_D Then
                                                        ' Written for every transaction of the ZenmeTro
                                                        ' variants. It may hold only a CtgyPurp, or be empty
                                                        ' when the payment is neither SEPA, priority nor a
                                                        ' purpose case.
                                                        oWriter.WriteStartElement("PmtTpInf")
                                                        If bIsSEPAPayment Then
                                                            oWriter.WriteStartElement("SvcLvl")
                                                            oWriter.WriteStartElement("Cd")
                                                            oWriter.WriteString("SEPA")
                                                            oWriter.WriteEndElement() ' from Cd
                                                            oWriter.WriteEndElement() ' from SvcLvl
                                                        ElseIf oPayment.Priority Then
                                                            oWriter.WriteStartElement("SvcLvl")
                                                            oWriter.WriteStartElement("Prtry")
                                                            oWriter.WriteString("URGP")
                                                            oWriter.WriteEndElement() ' from Prtry
                                                            oWriter.WriteEndElement() ' from SvcLvl
                                                        End If
                                                        sOwnRef = ""
                                                        ' Only one category purpose is written. An
                                                        ' own-account transfer wins over salary, and salary
                                                        ' wins over PayCode 405 and 406.
                                                        If oPayment.ToOwnAccount Then
                                                            ' ToOwnAccount is checked first, so INTC is used
                                                            ' even for a salary payment to an own account.
                                                            sOwnRef = "INTC"
                                                        ElseIf oPayment.PayType = "S" Then
                                                            ' PayType and PayCode are compared as text, ignoring
                                                            ' case under Option Compare Text.
                                                            sOwnRef = "SALA"
                                                        ElseIf oPayment.PayCode = "405" Then
                                                            sOwnRef = "TREA"
                                                        ElseIf oPayment.PayCode = "406" Then
                                                            sOwnRef = "CORT"
                                                        Else
                                                            sOwnRef = ""
                                                        End If
                                                        If Not EmptyString(sOwnRef) Then
                                                            oWriter.WriteStartElement("CtgyPurp")
                                                            oWriter.WriteString(sOwnRef)
                                                            oWriter.WriteEndElement() ' from CtgyPurp
                                                        End If
                                                        ' PmtTpInf is closed even when it stayed empty.
                                                        oWriter.WriteEndElement() ' from PmtTpInf
                                                    End If

                                                    ' A bad invoice currency is reported but still
                                                    ' written as the Ccy attribute.
                                                    If Len(oPayment.MON_InvoiceCurrency) <> 3 Then
                                                        ' The error is recorded only. The currency is still
                                                        ' written and the transaction goes on.
                                                        AddToErrorArray("MON_InvoiceCurrency", LRS(15147, oPayment.MON_InvoiceCurrency, Nothing, Nothing), "1")
                                                    End If
                                                    sCurrencyInfo = ""
                                                    ' When no transfer currency is given, or it equals
                                                    ' the invoice currency, the amount is sent as
                                                    ' InstdAmt in that currency.
                                                    If oPayment.MON_InvoiceCurrency = oPayment.MON_TransferCurrency Or EmptyString(oPayment.MON_TransferCurrency) Then
                                                        ' InstdAmt is used when the payment does not ask for
                                                        ' a different transfer currency.
                                                        oWriter.WriteStartElement("Amt")
                                                        oWriter.WriteStartElement("InstdAmt")
                                                        oWriter.WriteStartAttribute("Ccy")
                                                        ' The Ccy attribute is the transfer currency when
                                                        ' one is given and equal to the invoice currency,
                                                        ' otherwise the invoice currency.
                                                        If EmptyString(oPayment.MON_TransferCurrency) Then
                                                            oWriter.WriteValue(oPayment.MON_InvoiceCurrency)
                                                        Else
                                                            oWriter.WriteValue(oPayment.MON_TransferCurrency)
                                                        End If
                                                        oWriter.WriteEndAttribute() ' from Ccy
                                                        ' With one transaction per invoice the invoice
                                                        ' amount is sent. Otherwise the whole payment amount
                                                        ' is sent. The control sum follows the same choice,
                                                        ' so CtrlSum equals the sum of the InstdAmt values
                                                        ' written.
                                                        If bCountCreditTransferTX Then
                                                            ' Amounts go out with a period as decimal separator.
                                                            ' In split mode each invoice's own amount is sent.
                                                            oWriter.WriteString(ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", "."))
                                                            dControlSum = dControlSum + oInvoice.MON_InvoiceAmount
                                                        Else
                                                            ' Without splitting, the whole payment amount is
                                                            ' sent once, even when several invoices follow as
                                                            ' Strd blocks.
                                                            oWriter.WriteString(ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", "."))
                                                            dControlSum = dControlSum + oPayment.MON_InvoiceAmount
                                                        End If
                                                        oWriter.WriteEndElement() ' from InstdAmt
                                                        oWriter.WriteEndElement() ' from Amt
                                                    Else
                                                        ' A transfer currency different from the invoice
                                                        ' currency is accepted by neither branch. It stops
                                                        ' the export, or records 15146 with the three
                                                        ' currencies and writes no Amt element.
                                                        If sISOCurrencyCode = oPayment.MON_InvoiceCurrency Then
                                                            Err.Raise(15146, "WriteISO_20022ZenmeTro", "Currency: You've trying to create a sort of payment that is not yet tested in PelnoVik!" & vbCrLf & "Please contact Your dealer!")
                                                            oWriter.WriteStartElement("Amt")
                                                            oWriter.WriteStartElement("EqvtAmt")
                                                            oWriter.WriteStartElement("Amt")
                                                            If bCountCreditTransferTX Then
                                                                oWriter.WriteString(ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", "."))
                                                                dControlSum = dControlSum + oInvoice.MON_InvoiceAmount
                                                            Else
                                                                oWriter.WriteString(ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", "."))
                                                                dControlSum = dControlSum + oPayment.MON_InvoiceAmount
                                                            End If
                                                            oWriter.WriteEndElement() ' from Amt
                                                            oWriter.WriteEndElement() ' from EqvtAmt
                                                            oWriter.WriteStartElement("CcyOfTrf")
                                                            oWriter.WriteString(oPayment.MON_InvoiceCurrency)
                                                            oWriter.WriteEndElement() ' from CcyOfTrf
                                                            oWriter.WriteEndElement() ' from Amt
                                                        Else
                                                            ' The message lists the transfer currency, the debit
                                                            ' account's currency and the invoice currency.
                                                            AddToErrorArray("MON_InvoiceCurrency", LRS(15146, oPayment.MON_TransferCurrency, sISOCurrencyCode, oPayment.MON_InvoiceCurrency), "1")
                                                        End If
                                                    End If

                                                    ' A non-zero forward contract rate stops the export
                                                    ' with error 15146.
                                                    If oPayment.FRW_ForwardContractRate <> 0 Then
                                                        Err.Raise(15146, "WriteISO_20022ZenmeTro", "ForwardContractRate: You've trying to create a sort of payment that is not yet tested in PelnoVik!" & vbCrLf & "Please contact Your dealer!")
                                                        If EmptyString(oPayment.FRW_ForwardContractNo) Then
                                                            AddToErrorArray("FRW_FORWARDCONTRACTNO", LRS(15132, Nothing, Nothing, Nothing), "1")
                                                        Else
                                                            oWriter.WriteStartElement("XchgRateInf")
                                                            oWriter.WriteStartElement("XchgRate")
                                                            oWriter.WriteString(ConvertFromAmountToString(oPayment.FRW_ForwardContractRate, "", "."))
                                                            oWriter.WriteEndElement() ' from XchgRate
                                                            oWriter.WriteStartElement("RateTp")
                                                            oWriter.WriteString("SALE")
                                                            oWriter.WriteEndElement() ' from RateTp
                                                            oWriter.WriteStartElement("CtrctId")
                                                            oWriter.WriteString(Trim(oPayment.FRW_ForwardContractNo))
                                                            oWriter.WriteEndElement() ' from CtrctId
                                                            oWriter.WriteEndElement() ' from XchgRateInf
                                                        End If
                                                    End If

                                                    ' A non-zero agreed exchange rate stops the export
                                                    ' with error 15146.
                                                    If oPayment.ERA_ExchRateAgreed <> 0 Then
                                                        Err.Raise(15146, "WriteISO_20022ZenmeTro", "ExchRateAgreed: You've trying to create a sort of payment that is not yet tested in PelnoVik!" & vbCrLf & "Please contact Your dealer!")
                                                        If EmptyString(oPayment.ERA_DealMadeWith) Then
                                                            AddToErrorArray("ERA_DEALMADEWITH", LRS(15133, Nothing, Nothing, Nothing), "1")
                                                        Else
                                                            oWriter.WriteStartElement("XchgRateInf")
                                                            oWriter.WriteStartElement("XchgRate")
                                                            oWriter.WriteString(ConvertFromAmountToString(oPayment.ERA_ExchRateAgreed, "", "."))
                                                            oWriter.WriteEndElement() ' from XchgRate
                                                            oWriter.WriteStartElement("RateTp")
                                                            oWriter.WriteString("AGRD")
                                                            oWriter.WriteEndElement() ' from RateTp
                                                            oWriter.WriteStartElement("CtrctId")
                                                            oWriter.WriteString(Trim(ValidateISO20022Characters(oPayment.ERA_DealMadeWith, "ERA_DEALMADEWITH")))
                                                            oWriter.WriteEndElement() ' from CtrctId
                                                            oWriter.WriteEndElement() ' from XchgRateInf
                                                        End If
                                                    End If

                                                    ' ChrgBr is written for every transaction and always
                                                    ' gets one of DEBT, SLEV, SHAR or CRED.
                                                    oWriter.WriteStartElement("ChrgBr")
                                                    ' Charge bearer mapping. Both domestic and foreign
                                                    ' charges on the payer give DEBT. Domestic only
                                                    ' gives SLEV for SEPA, otherwise SHAR. Foreign only
                                                    ' gives SHAR. Neither gives CRED.
                                                    If oPayment.MON_ChargeMeDomestic Then
                                                        If oPayment.MON_ChargeMeAbroad Then
                                                            oWriter.WriteString("DEBT")
                                                        Else
                                                            If bIsSEPAPayment Then
                                                                oWriter.WriteString("SLEV")
                                                            Else
                                                                oWriter.WriteString("SHAR")
                                                            End If
                                                        End If
                                                    Else
                                                        If oPayment.MON_ChargeMeAbroad Then
                                                            oWriter.WriteString("SHAR")
                                                        Else
                                                            ' Neither charge flag set means the creditor bears
                                                            ' all charges.
                                                            oWriter.WriteString("CRED")
                                                        End If
                                                    End If
                                                    oWriter.WriteEndElement() ' from ChrgBr

                                                    ' A correspondent bank BIC on the payment stops the
                                                    ' export with error 15146.
                                                    If Not EmptyString(oPayment.BANK_SWIFTCodeCorrBank) Then
                                                        Err.Raise(15146, "WriteISO_20022ZenmeTro", "Intermediary bank: You've trying to create a sort of payment that is not yet tested in PelnoVik!" & vbCrLf & "Please contact Your dealer!")
                                                        If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                            If Len(oPayment.BANK_SWIFTCodeCorrBank) <> 8 And Len(oPayment.BANK_SWIFTCodeCorrBank) <> 11 Then
                                                                AddToErrorArray("BANK_SWIFTCodeCorrBank", LRS(15148, oPayment.BANK_SWIFTCodeCorrBank, Nothing, Nothing), "1")
                                                            End If
                                                        End If
                                                        oWriter.WriteStartElement("IntrmyAgt1")
                                                        oWriter.WriteStartElement("FinInstnId")
                                                        oWriter.WriteStartElement("BIC")
                                                        oWriter.WriteString(Trim(oPayment.BANK_SWIFTCodeCorrBank))
                                                        oWriter.WriteEndElement() ' from BIC
                                                        oWriter.WriteEndElement() ' from FinInstnId
                                                        oWriter.WriteEndElement() ' from IntrmyAgt1
                                                    End If

                                                    ' DnBNOR_D takes the creditor bank as a BIC only.
                                                    ' The other variants use CmbndId, which can carry
                                                    ' BIC, name and address together.
                                                    If eBank = BabelFiles.Bank.DnBNOR_D Then
                                                        ' DnBNOR_D writes CdtrAgt only when a BIC exists. A
                                                        ' bank name without a BIC is not sent.
                                                        If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                                            ' The BIC length is checked only under tight
                                                            ' control, and a wrong length is reported but still
                                                            ' written.
                                                            If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                If Len(oPayment.BANK_SWIFTCode) <> 8 And Len(oPayment.BANK_SWIFTCode) <> 11 Then
                                                                    AddToErrorArray("BANK_SWIFTCODE", LRS(15148, oPayment.BANK_SWIFTCode, Nothing, Nothing), "1")
                                                                End If
                                                            End If
                                                            oWriter.WriteStartElement("CdtrAgt")
                                                            oWriter.WriteStartElement("FinInstnId")
                                                            oWriter.WriteStartElement("BIC")
                                                            oWriter.WriteString(Trim(oPayment.BANK_SWIFTCode))
                                                            oWriter.WriteEndElement() ' from BIC
                                                            oWriter.WriteEndElement() ' from FinInstnId
                                                            oWriter.WriteEndElement() ' from CdtrAgt
                                                        End If
                                                    Else
                                                        ' A bank name alone is enough to write CdtrAgt for
                                                        ' the other variants.
                                                        If Not EmptyString(oPayment.BANK_SWIFTCode) Or Not EmptyString(oPayment.BANK_Name) Then
                                                            If eControlLevel = BabelFiles.ControlLevel.TightControl And Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                                                If Len(oPayment.BANK_SWIFTCode) <> 8 And Len(oPayment.BANK_SWIFTCode) <> 11 Then
                                                                    AddToErrorArray("BANK_SWIFTCODE", LRS(15148, oPayment.BANK_SWIFTCode, Nothing, Nothing), "1")
                                                                End If
                                                            End If
                                                            ' CmbndId holds BIC, Nm and PstlAdr in that order,
                                                            ' and each is left out when empty.
                                                            oWriter.WriteStartElement("CdtrAgt")
                                                            oWriter.WriteStartElement("FinInstnId")
                                                            oWriter.WriteStartElement("CmbndId")
                                                            If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                                                oWriter.WriteStartElement("BIC")
                                                                oWriter.WriteString(Trim(oPayment.BANK_SWIFTCode))
                                                                oWriter.WriteEndElement() ' from BIC
                                                            End If
                                                            If Not EmptyString(oPayment.BANK_Name) Then
                                                                oWriter.WriteStartElement("Nm")
                                                                ' Bank name and address lines are validated with
                                                                ' their own field names, which label the messages
                                                                ' from ValidateISO20022Characters.
                                                                oWriter.WriteString(ValidateISO20022Characters(Trim(oPayment.BANK_Name), "BENEFICIARYBANKADDRESS1"))
                                                                oWriter.WriteEndElement() ' from Nm
                                                            End If
                                                            sOwnRef = ""
                                                            ' The three bank address lines are joined only to
                                                            ' test whether any address exists. The elements
                                                            ' below use the separate lines.
                                                            sOwnRef = Trim(oPayment.BANK_Adr1) & " " & Trim(oPayment.BANK_Adr2) & " " & Trim(oPayment.BANK_Adr3)
                                                            If Not EmptyString(sOwnRef) Then
                                                                ' The bank address lines are read again after
                                                                ' RearrangeBankAddress, which receives the payment
                                                                ' itself.
                                                                RearrangeBankAddress(oPayment, True, False)
                                                                oWriter.WriteStartElement("PstlAdr")
                                                                ' Each non-empty bank address line becomes its own
                                                                ' AdrLine, so up to three are written.
                                                                If Not EmptyString(oPayment.BANK_Adr1) Then
                                                                    oWriter.WriteStartElement("AdrLine")
                                                                    oWriter.WriteString(ValidateISO20022Characters(oPayment.BANK_Adr1, "BENEFICIARYBANKADDRESS2"))
                                                                    oWriter.WriteEndElement() ' from AdrLine
                                                                End If
                                                                If Not EmptyString(oPayment.BANK_Adr2) Then
                                                                    oWriter.WriteStartElement("AdrLine")
                                                                    oWriter.WriteString(ValidateISO20022Characters(oPayment.BANK_Adr2, "BENEFICIARYBANKADDRESS3"))
                                                                    oWriter.WriteEndElement() ' from AdrLine
                                                                End If
                                                                If Not EmptyString(oPayment.BANK_Adr3) Then
                                                                    oWriter.WriteStartElement("AdrLine")
                                                                    oWriter.WriteString(ValidateISO20022Characters(oPayment.BANK_Adr3, "BENEFICIARYBANKADDRESS4"))
                                                                    oWriter.WriteEndElement() ' from AdrLine
                                                                End If
                                                                oWriter.WriteEndElement() ' from PstlAdr
                                                            End If
                                                            oWriter.WriteEndElement() ' from CmbndId
                                                            oWriter.WriteEndElement() ' from FinInstnId
                                                            oWriter.WriteEndElement() ' from CdtrAgt
                                                        End If
                                                    End If

                                                    ' Cdtr is written only when there is a name or an
                                                    ' organisation number.
                                                    If Not EmptyString(oPayment.E_Name) Or Not EmptyString(oPayment.e_OrgNo) Then
                                                        ' Reset for each creditor. The country check below
                                                        ' can switch the address off.
                                                        bWriteAddress = True
                                                        ' Under tight control a missing country is an error
                                                        ' and the address is left out. Otherwise a
                                                        ' non-international payment takes the country from
                                                        ' the debit bank's BIC, which is written back to the
                                                        ' payment. An international payment gets no address,
                                                        ' and the error is reported only under normal
                                                        ' control.
                                                        If EmptyString(oPayment.E_CountryCode) Or Len(oPayment.E_CountryCode) <> 2 Then
                                                            If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                AddToErrorArray("E_COUNTRYCODE", LRS(15149, oPayment.E_Name, Nothing, Nothing), "1")
                                                                bWriteAddress = False
                                                            Else
                                                                If oPayment.PayType <> "I" Then
                                                                    ' Characters 5 and 6 of a BIC are its country code,
                                                                    ' so a debit bank BIC of the form XXXXNOYY gives NO.
                                                                    ' The value is written back into the payment.
                                                                    oPayment.E_CountryCode = Mid(sSWIFTAddress, 5, 2)
                                                                Else
                                                                    ' International payments without a valid country
                                                                    ' code get no creditor address. The error is
                                                                    ' reported only under normal control.
                                                                    bWriteAddress = False
                                                                    If eControlLevel = BabelFiles.ControlLevel.NormalControl Then
                                                                        AddToErrorArray("E_COUNTRYCODE", LRS(15149, oPayment.E_Name, Nothing, Nothing), "1")
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                        ' Cdtr holds Nm, then PstlAdr, then Id. Nm is left
                                                        ' out when only an organisation number exists.
                                                        oWriter.WriteStartElement("Cdtr")
                                                        If Not EmptyString(oPayment.E_Name) Then
                                                            oWriter.WriteStartElement("Nm")
                                                            oWriter.WriteString(ValidateISO20022Characters(oPayment.E_Name, "BENEFICIARYADDRESS1"))
                                                            oWriter.WriteEndElement() ' from Nm
                                                        End If
                                                        If eBank = BabelFiles.Bank.DnBNOR_D Then
                                                            ' E_Zip only decides whether PstlAdr appears. The
                                                            ' element itself carries Ctry and AdrLine, with no
                                                            ' separate postal code.
                                                            If Not EmptyString(oPayment.E_Adr1 & oPayment.E_Adr2 & oPayment.E_Adr3 & oPayment.E_Zip) And bWriteAddress Then
                                                                ' Counted so that a third line can be held back when
                                                                ' two lines are already written.
                                                                nNumberOfAddressLines = 0
                                                                oWriter.WriteStartElement("PstlAdr")
                                                                ' Ctry is written whenever the country code is not
                                                                ' empty, including one just taken from the debit
                                                                ' BIC.
                                                                If Not EmptyString(oPayment.E_CountryCode) Then
                                                                    oWriter.WriteStartElement("Ctry")
                                                                    oWriter.WriteString(oPayment.E_CountryCode)
                                                                    oWriter.WriteEndElement() ' from Ctry
                                                                End If
                                                                ' DnBNOR_D allows two address lines, so three lines
                                                                ' are joined without separators and cut into two
                                                                ' 70-character lines, changing the payment itself.
                                                                ' Example: 50 + 50 + 30 characters give lines of 70
                                                                ' and 60. Over 140 characters the three lines stay,
                                                                ' and the third is reported instead of written.
                                                                If Not EmptyString(Trim(oPayment.E_Adr1)) And Not EmptyString(Trim(oPayment.E_Adr2)) And Not EmptyString(Trim(oPayment.E_Adr3)) Then
                                                                    ' Max 2 address lines, merge the three lines into two
                                                                    sOwnRef = Trim(oPayment.E_Adr1) & Trim(oPayment.E_Adr2) & Trim(oPayment.E_Adr3)
                                                                    ' Merging happens only when the joined text fits
                                                                    ' into two 70-character lines. Longer text keeps its
                                                                    ' three lines, and Adr3 is then reported.
                                                                    If Len(sOwnRef) < 141 Then
                                                                        ' These assignments change the payment itself, so
                                                                        ' the merged lines are what any later use of E_Adr1
                                                                        ' to E_Adr3 sees.
                                                                        oPayment.E_Adr1 = Left(sOwnRef, 70)
                                                                        oPayment.E_Adr2 = Mid(sOwnRef, 71, 70)
                                                                        oPayment.E_Adr3 = ""
                                                                    End If
                                                                End If
                                                                If Not EmptyString(oPayment.E_Adr1) Then
                                                                    nNumberOfAddressLines = nNumberOfAddressLines + 1
                                                                    oWriter.WriteStartElement("AdrLine")
                                                                    oWriter.WriteString(ValidateISO20022Characters(oPayment.E_Adr1, "BENEFICIARYADDRESS2"))
                                                                    oWriter.WriteEndElement() ' from AdrLine
                                                                End If
                                                                If Not EmptyString(oPayment.E_Adr2) Then
                                                                    nNumberOfAddressLines = nNumberOfAddressLines + 1
                                                                    oWriter.WriteStartElement("AdrLine")
                                                                    oWriter.WriteString(ValidateISO20022Characters(oPayment.E_Adr2, "BENEFICIARYADDRESS3"))
                                                                    oWriter.WriteEndElement() ' from AdrLine
                                                                End If
                                                                If Not EmptyString(oPayment.E_Adr3) Then
                                                                    ' After a merge Adr3 is empty, so this test matters
                                                                    ' only when merging was skipped or fewer than three
                                                                    ' lines were filled.
                                                                    If nNumberOfAddressLines < 2 Then
                                                                        oWriter.WriteStartElement("AdrLine")
                                                                        oWriter.WriteString(ValidateISO20022Characters(oPayment.E_Adr3, "BENEFICIARYADDRESS4"))
                                                                        oWriter.WriteEndElement() ' from AdrLine
                                                                    Else
                                                                        AddToErrorArray("BENEFICIARYADDRESS4", LRS(15150, oPayment.E_Name, Nothing, Nothing), "1")
                                                                    End If
                                                                End If
                                                                oWriter.WriteEndElement() ' from PstlAdr
                                                            End If
                                                            ' The Id block follows PstlAdr. S and M pay types
                                                            ' send the number untrimmed, other types trimmed.
                                                            If Not EmptyString(oPayment.e_OrgNo) Then
                                                                oWriter.WriteStartElement("Id")
                                                                ' PayType S and M carry a personal number as
                                                                ' SclSctyNb. All other types send the number as an
                                                                ' organisation TaxIdNb.
                                                                If oPayment.PayType = "S" Or oPayment.PayType = "M" Then
                                                                    oWriter.WriteStartElement("PrvtId")
                                                                    oWriter.WriteStartElement("SclSctyNb")
                                                                    oWriter.WriteString(oPayment.e_OrgNo)
                                                                    oWriter.WriteEndElement() ' from SclSctyNb
                                                                    oWriter.WriteEndElement() ' from PrvtId
                                                                Else
                                                                    oWriter.WriteStartElement("OrgId")
                                                                    oWriter.WriteStartElement("TaxIdNb")
                                                                    oWriter.WriteString(Trim(oPayment.e_OrgNo))
                                                                    oWriter.WriteEndElement() ' from TaxIdNb
                                                                    oWriter.WriteEndElement() ' from OrgId
                                                                End If
                                                                oWriter.WriteEndElement() ' from Id
                                                            End If
                                                        Else
                                                            ' The non-DnBNOR_D address writes up to three
                                                            ' AdrLine elements in order and then Ctry, following
                                                            ' the pain.001.001.02 element order.
                                                            If Not EmptyString(oPayment.E_Adr1 & oPayment.E_Adr2 & oPayment.E_Adr3 & oPayment.E_Zip) And bWriteAddress Then
                                                                nNumberOfAddressLines = 0
                                                                oWriter.WriteStartElement("PstlAdr")
                                                                If Not EmptyString(oPayment.E_Adr1) Then
                                                                    nNumberOfAddressLines = nNumberOfAddressLines + 1
                                                                    oWriter.WriteStartElement("AdrLine")
                                                                    oWriter.WriteString(ValidateISO20022Characters(oPayment.E_Adr1, "BENEFICIARYADDRESS2"))
                                                                    oWriter.WriteEndElement() ' from AdrLine
                                                                End If
                                                                If Not EmptyString(oPayment.E_Adr2) Then
                                                                    nNumberOfAddressLines = nNumberOfAddressLines + 1
                                                                    oWriter.WriteStartElement("AdrLine")
                                                                    oWriter.WriteString(ValidateISO20022Characters(oPayment.E_Adr2, "BENEFICIARYADDRESS3"))
                                                                    oWriter.WriteEndElement() ' from AdrLine
                                                                End If
                                                                ' In this branch every non-empty Adr3 is written as
                                                                ' a third AdrLine.
                                                                If Not EmptyString(oPayment.E_Adr3) Then
                                                                    If eBank = BabelFiles.Bank.DnBNOR_D Then
                                                                        If nNumberOfAddressLines < 2 Then
                                                                            oWriter.WriteStartElement("AdrLine")
                                                                            oWriter.WriteString(ValidateISO20022Characters(oPayment.E_Adr3, "BENEFICIARYADDRESS4"))
                                                                            oWriter.WriteEndElement() ' from AdrLine
                                                                        Else
                                                                            AddToErrorArray("BENEFICIARYADDRESS4", LRS(15150, oPayment.E_Name, Nothing, Nothing), "1")
                                                                        End If
                                                                    Else
                                                                        oWriter.WriteStartElement("AdrLine")
                                                                        oWriter.WriteString(ValidateISO20022Characters(oPayment.E_Adr3, "BENEFICIARYADDRESS4"))
                                                                        oWriter.WriteEndElement() ' from AdrLine
                                                                    End If
                                                                End If
                                                                ' Ctry comes after the address lines here, the
                                                                ' reverse of the DnBNOR_D order.
                                                                If Not EmptyString(oPayment.E_CountryCode) Then
                                                                    oWriter.WriteStartElement("Ctry")
                                                                    oWriter.WriteString(oPayment.E_CountryCode)
                                                                    oWriter.WriteEndElement() ' from Ctry
                                                                End If
                                                                oWriter.WriteEndElement() ' from PstlAdr
                                                            End If
                                                            ' Same rule as for DnBNOR_D: SclSctyNb for PayType S
                                                            ' or M, otherwise TaxIdNb.
                                                            If Not EmptyString(oPayment.e_OrgNo) Then
                                                                oWriter.WriteStartElement("Id")
                                                                If oPayment.PayType = "S" Or oPayment.PayType = "M" Then
                                                                    oWriter.WriteStartElement("PrvtId")
                                                                    oWriter.WriteStartElement("SclSctyNb")
                                                                    oWriter.WriteString(oPayment.e_OrgNo)
                                                                    oWriter.WriteEndElement() ' from SclSctyNb
                                                                    oWriter.WriteEndElement() ' from PrvtId
                                                                Else
                                                                    oWriter.WriteStartElement("OrgId")
                                                                    oWriter.WriteStartElement("TaxIdNb")
                                                                    oWriter.WriteString(Trim(oPayment.e_OrgNo))
                                                                    oWriter.WriteEndElement() ' from TaxIdNb
                                                                    oWriter.WriteEndElement() ' from OrgId
                                                                End If
                                                                oWriter.WriteEndElement() ' from Id
                                                            End If
                                                        End If
                                                        oWriter.WriteEndElement() ' from Cdtr
                                                    End If

                                                    ' The choice between IBAN and BBAN depends on the
                                                    ' variant. A mismatch with what IsIBANNumber finds
                                                    ' is only reported, never blocking. sOwnRef is
                                                    ' passed in with the check and added to the message.
                                                    If Not EmptyString(oPayment.E_Account) Then
                                                        ' Both flags are reset for each transaction. Every
                                                        ' branch below sets exactly one of them, so CdtrAcct
                                                        ' always gets an IBAN or a BBAN.
                                                        bUseBBAN = False
                                                        bUseIBAN = False
                                                        ' Cleared before the checks, because IsIBANNumber
                                                        ' fills it with detail text that is then added to
                                                        ' the error message.
                                                        sOwnRef = ""
                                                        ' For DnBNOR_D the creditor account is always
                                                        ' written as IBAN.
                                                        If eBank = BabelFiles.Bank.DnBNOR_D Then
                                                            ' Any result above -1 counts as not an IBAN and is
                                                            ' reported, but the account is still written as
                                                            ' IBAN.
                                                            If IsIBANNumber(oPayment.E_Account, True, False, sOwnRef) > -1 Then
                                                                If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                                    AddToErrorArray("E_ACCOUNT", LRS(15151, oPayment.E_Account, Nothing, Nothing) & vbCrLf & sOwnRef, "1")
                                                                End If
                                                            End If
                                                            bUseIBAN = True
                                                        ElseIf eBank = BabelFiles.Bank.ZenmeTro Then
                                                            ' For ZenmeTro, domestic Finnish payments, international
                                                            ' payments to SEPA countries and SEPA payments
                                                            ' always use IBAN. Other payments use BBAN only when
                                                            ' IsIBANNumber returns 0.
                                                            If Mid(sSWIFTAddress, 5, 2) = "FI" And oPayment.PayType = "D" Then
                                                                ' For Finnish domestic payments only a clean IBAN
                                                                ' result, -1, avoids the report. Even -2 is reported
                                                                ' here.
                                                                If IsIBANNumber(oPayment.E_Account, True, False, sOwnRef) <> -1 Then
                                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                                        AddToErrorArray("E_ACCOUNT", LRS(15151, oPayment.E_Account, Nothing, Nothing) & vbCrLf & sOwnRef, "1")
                                                                    End If
                                                                End If
                                                                bUseIBAN = True
                                                            ElseIf IsSEPACountry(oPayment.E_CountryCode) And oPayment.PayType = "I" Then
                                                                If IsIBANNumber(oPayment.E_Account, True, False, sOwnRef) <> -1 Then
                                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                                        AddToErrorArray("E_ACCOUNT", LRS(15151, oPayment.E_Account, Nothing, Nothing) & vbCrLf & sOwnRef, "1")
                                                                    End If
                                                                End If
                                                                bUseIBAN = True
                                                            ElseIf IsSEPAPayment(oPayment, sSWIFTAddress, True, False) Then
                                                                If IsIBANNumber(oPayment.E_Account, True, False, sOwnRef) <> -1 Then
                                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                                        AddToErrorArray("E_ACCOUNT", LRS(15151, oPayment.E_Account, Nothing, Nothing), "1")
                                                                    End If
                                                                End If
                                                                bUseIBAN = True
                                                            Else
                                                                ' Only a result of 0 leads to BBAN. Every other
                                                                ' result, including -1 and -2, leads to IBAN.
                                                                If IsIBANNumber(oPayment.E_Account, True, False, sOwnRef) = 0 Then
                                                                    bUseBBAN = True
                                                                Else
                                                                    bUseIBAN = True
                                                                End If
                                                            End If
                                                        Else
                                                            ' ZENMETRO_FI and any other bank follow the plain
                                                            ' rule: 0 gives BBAN, everything else IBAN.
                                                            If IsIBANNumber(oPayment.E_Account, True, False, sOwnRef) = 0 Then
                                                                bUseBBAN = True
                                                            Else
                                                                bUseIBAN = True
                                                            End If
                                                        End If
                                                        oWriter.WriteStartElement("CdtrAcct")
                                                        oWriter.WriteStartElement("Id")
                                                        If bUseIBAN Then
                                                            oWriter.WriteStartElement("IBAN")
                                                            ' The account is trimmed when written, even though
                                                            ' IsIBANNumber was given the untrimmed value.
                                                            oWriter.WriteString(Trim(oPayment.E_Account))
                                                            oWriter.WriteEndElement() ' from IBAN
                                                        ElseIf bUseBBAN Then
                                                            oWriter.WriteStartElement("BBAN")
                                                            oWriter.WriteString(Trim(oPayment.E_Account))
                                                            oWriter.WriteEndElement() ' from BBAN
                                                        End If
                                                        oWriter.WriteEndElement() ' from Id
                                                        oWriter.WriteEndElement() ' from CdtrAcct
                                                    End If

                                                    ' Regulatory reporting is written only for
                                                    ' international payments from a debit bank whose BIC
                                                    ' country is NO.
                                                    If Mid(sSWIFTAddress, 5, 2) = "NO" And oPayment.PayType = "I" Then
                                                        'Pick profile settings, only if not found on invoice
                                                        If Not bHeadingWritten Then
                                                            ' The profile code and text are read once per call
                                                            ' and then reused for every later payment. A CodeNB
                                                            ' of -1 means no code is set.
                                                            If Not bGetEBICodes Then
                                                                ' The profile values are used only when the file
                                                                ' setup at index iVB_Format_ID has a non-empty
                                                                ' explanation and a code other than -1.
                                                                If oPayment.VB_ProfileInUse Then
                                                                    If Not EmptyString(oPayment.VB_Profile.FileSetups(iVB_Format_ID).ExplanationNB) Then
                                                                        If oPayment.VB_Profile.FileSetups(iVB_Format_ID).CodeNB <> -1 Then
                                                                            ' CodeNB is assigned to a string through Option
                                                                            ' Strict Off conversion, so a code such as 14 is
                                                                            ' kept as "14".
                                                                            sProfileCodeNB = oPayment.VB_Profile.FileSetups(iVB_Format_ID).CodeNB
                                                                            sProfileExplanationNB = oPayment.VB_Profile.FileSetups(iVB_Format_ID).ExplanationNB
                                                                            bGetEBICodes = True
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                            ' Without usable profile codes these assignments
                                                            ' clear the invoice-less values. Any earlier
                                                            ' payment's values cannot carry over here.
                                                            sCodeNB = sProfileCodeNB
                                                            sExplanationNB = sProfileExplanationNB
                                                        End If

                                                        ' RgltryRptg is written when there is a code, a text
                                                        ' or both. Each inner element is left out when
                                                        ' empty.
                                                        If Not EmptyString(sCodeNB) Or Not EmptyString(sExplanationNB) Then
                                                            '******************* 07 RegulatoryReporting *****************************************
                                                            oWriter.WriteStartElement("RgltryRptg")

                                                            oWriter.WriteStartElement("RgltryDtls")
                                                            If Not EmptyString(sCodeNB) Then
                                                                oWriter.WriteStartElement("Cd")
                                                                oWriter.WriteString(Trim(sCodeNB))
                                                                oWriter.WriteEndElement() ' from Cd
                                                            End If

                                                            ' 23.09.2014
                                                            ' added Trim for left, to avoid empty lines/spaces first
                                                            If Not EmptyString(sExplanationNB) Then
                                                                oWriter.WriteStartElement("Inf")
                                                                ' The text is cut to 35 characters before trimming
                                                                ' and character validation, so the written value can
                                                                ' be shorter than 35.
                                                                oWriter.WriteString(ValidateISO20022Characters(Trim(Microsoft.VisualBasic.Left$(sExplanationNB, 35)), "INVOICE_STATEBANK_TEXT"))
                                                                oWriter.WriteEndElement() ' from Inf
                                                            End If

                                                            oWriter.WriteEndElement() ' from RgltryDtls

                                                            oWriter.WriteEndElement() ' from RgltryRptg
                                                        End If
                                                    End If

                                                    ' RmtInf is the last element opened for a
                                                    ' transaction and stays open for Ustrd or Strd. It
                                                    ' is closed by the next split invoice or after the
                                                    ' invoice loop.
                                                    oWriter.WriteStartElement("RmtInf")
                                                End If ' If bWriteNewCreditTransfer

                                                ' Ustrd is written once per payment. bNameAddr is
                                                ' cleared afterwards, so transactions opened for
                                                ' later invoices get no Ustrd.
                                                If bNameAddr Then
                                                    'The limit for the field REMINFO is up to 140 digits
                                                    If eBank = BabelFiles.Bank.ZenmeTro And oPayment.PayType <> "I" Then
                                                        ' Unstructured text is limited to 120 characters for
                                                        ' non-international ZenmeTro payments and to 140
                                                        ' otherwise.
                                                        nMaxRemittanceLength = 120
                                                    Else
                                                        ' 140 applies to ZenmeTro international payments and
                                                        ' to every payment of the other variants.
                                                        nMaxRemittanceLength = 140
                                                    End If
                                                    ' Tight control reports overlong text and leaves it
                                                    ' as it is. Normal control cuts it to the limit. Any
                                                    ' other level leaves it unchanged.
                                                    If Len(sAdditionalInfo) > nMaxRemittanceLength Then
                                                        If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                            AddToErrorArray("INFOTOBENEFICIARY", LRS(15153, nMaxRemittanceLength.ToString, Len(sAdditionalInfo).ToString, oPayment.E_Name), "1")
                                                        ElseIf eControlLevel = BabelFiles.ControlLevel.NormalControl Then
                                                            ' Normal control cuts the text before the characters
                                                            ' are validated, so the validated text can be
                                                            ' shorter than the limit.
                                                            sAdditionalInfo = Left(sAdditionalInfo, nMaxRemittanceLength)
                                                        Else
                                                            ' Reserved for future use. All to mailbag
                                                        End If
                                                    End If

                                                    'Will remove special Norwegian letters from string!
                                                    sAdditionalInfo = ValidateISO20022Characters(sAdditionalInfo, "INFOTOBENEFICIARY")

                                                    ' Ustrd goes into the RmtInf of the first
                                                    ' transaction only, because bNameAddr is cleared
                                                    ' right after.
                                                    oWriter.WriteStartElement("Ustrd")
                                                    oWriter.WriteString(Trim(sAdditionalInfo))
                                                    oWriter.WriteEndElement() ' from Ustrd
                                                    bNameAddr = False
                                                End If

                                                ' Structured mode runs for each invoice of the
                                                ' payment and adds one Strd per invoice, whether or
                                                ' not the invoices share one transaction.
                                                If bInvoiceMode Then
                                                    ' More than 9 invoices on a structured payment are
                                                    ' reported (15152) but still written.
                                                    If oPayment.Invoices.Count > 9 Then
                                                        ' The count check runs for each invoice in the loop,
                                                        ' so a payment with 10 invoices reports the same
                                                        ' error 10 times.
                                                        If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                            AddToErrorArray("INFOTOBENEFICIARY", LRS(15152, oPayment.E_Name, CStr(9), Nothing), "1")
                                                        End If
                                                    End If
                                                    ' Structured, with several occurences of CdtTrfTxInf
                                                    If eBank = BabelFiles.Bank.ZenmeTro Or eBank = BabelFiles.Bank.ZENMETRO_FI Then
                                                        ' Each Strd builds its own text from this invoice's
                                                        ' free text only.
                                                        sAdditionalInfo = ""

                                                        ' Each Strd holds the referred amount when needed,
                                                        ' then CdtrRefInf, then AddtlRmtInf when there is
                                                        ' text.
                                                        oWriter.WriteStartElement("Strd")

                                                        ' When several invoices share one transaction, each
                                                        ' Strd carries its own amount. A negative amount
                                                        ' becomes CdtNoteAmt holding the absolute value, so
                                                        ' -150.00 is sent as CdtNoteAmt 150.00. With one
                                                        ' transaction per invoice the amount is already in
                                                        ' InstdAmt.
                                                        If Not bCountCreditTransferTX Then
                                                            oWriter.WriteStartElement("RfrdDocAmt")
                                                            ' The sign of the invoice amount picks the element,
                                                            ' and Abs removes the sign from the written value.
                                                            If oInvoice.MON_InvoiceAmount < 0 Then
                                                                oWriter.WriteStartElement("CdtNoteAmt")
                                                            Else
                                                                oWriter.WriteStartElement("RmtdAmt")
                                                            End If
                                                            oWriter.WriteStartAttribute("Ccy")
                                                            ' The Ccy attribute is always the invoice currency,
                                                            ' even when a transfer currency was written on
                                                            ' InstdAmt.
                                                            oWriter.WriteValue(oPayment.MON_InvoiceCurrency)
                                                            oWriter.WriteEndAttribute() ' from Ccy

                                                            oWriter.WriteString(ConvertFromAmountToString(System.Math.Abs(oInvoice.MON_InvoiceAmount), "", "."))

                                                            oWriter.WriteEndElement() ' CdtNoteAmt/RmtdAmt
                                                            oWriter.WriteEndElement() ' from RfrdDocAmt
                                                        End If

                                                        ' The invoice's Unique_Id is sent as a structured
                                                        ' creditor reference of type SCOR.
                                                        oWriter.WriteStartElement("CdtrRefInf")
                                                        ' SCOR is the ISO 20022 code for a structured
                                                        ' creditor reference.
                                                        oWriter.WriteStartElement("CdtrRefTp")
                                                        oWriter.WriteStartElement("Cd")
                                                        oWriter.WriteString("SCOR")
                                                        oWriter.WriteEndElement() ' from Cd
                                                        oWriter.WriteEndElement() ' from CdtrRefTp
                                                        oWriter.WriteStartElement("CdtrRef")
                                                        ' Unique_Id is written unchanged, without trimming
                                                        ' or character validation.
                                                        oWriter.WriteString(oInvoice.Unique_Id)
                                                        oWriter.WriteEndElement() ' from CdtrRef
                                                        oWriter.WriteEndElement() ' from CdtrRefInf

                                                        For Each oFreetext In oInvoice.Freetexts
                                                            ' Each free text line is added after a space, so
                                                            ' lines "A" and "B" give " A B", and LTrim then
                                                            ' leaves "A B".
                                                            sAdditionalInfo = sAdditionalInfo & " " & oFreetext.Text
                                                        Next oFreetext
                                                        ' LTrim removes the leading space added by the join
                                                        ' above.
                                                        sAdditionalInfo = LTrim(sAdditionalInfo)

                                                        ' AddtlRmtInf always uses 140, whichever variant or
                                                        ' pay type is in use.
                                                        nMaxRemittanceLength = 140
                                                        If Len(sAdditionalInfo) > nMaxRemittanceLength Then
                                                            If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                AddToErrorArray("INFOTOBENEFICIARY", LRS(15153, nMaxRemittanceLength.ToString, Len(sAdditionalInfo).ToString, oPayment.E_Name), "1")
                                                            ElseIf eControlLevel = BabelFiles.ControlLevel.NormalControl Then
                                                                sAdditionalInfo = Left(sAdditionalInfo, nMaxRemittanceLength)
                                                            Else
                                                                ' Reserved for future use. All to mailbag
                                                            End If
                                                        End If

                                                        'Will remove special Norwegian letters from string!
                                                        sAdditionalInfo = ValidateISO20022Characters(sAdditionalInfo, "INFOTOBENEFICIARY")

                                                        ' An invoice with no free text left after validation
                                                        ' gets a Strd with no AddtlRmtInf.
                                                        If Len(sAdditionalInfo) > 0 Then
                                                            oWriter.WriteStartElement("AddtlRmtInf")
                                                            oWriter.WriteString(sAdditionalInfo)
                                                            oWriter.WriteEndElement() ' from AddtlRmtInf
                                                        End If
                                                        oWriter.WriteEndElement() ' from Strd

                                                    ElseIf eBank = BabelFiles.Bank.DnBNOR_D Then
                                                        ' Structured payments for DnBNOR_D or any other bank
                                                        ' stop the export with error 15146. Only the two
                                                        ' ZenmeTro variants write Strd.
                                                        Err.Raise(15146, "WriteISO_20022ZenmeTro", "Currency: You've trying to create a structured payment to ZenmeTro Germany. This is not yet tested in PelnoVik!" & vbCrLf & "Please contact Your dealer!")
                                                    Else
                                                        Err.Raise(15146, "WriteISO_20022ZenmeTro", "Currency: You've trying to create a structured payment. This is not yet tested in PelnoVik!" & vbCrLf & "Please contact Your dealer!")
                                                    End If
                                                End If

                                                ' Cleared after each invoice, so in
                                                ' shared-transaction mode the next invoice adds only
                                                ' its Strd block.
                                                If bWriteNewCreditTransfer Then
                                                    bWriteNewCreditTransfer = False
                                                End If
                                            Next oInvoice
                                            '************************************************************************************************
                                            'END INVOICES
                                            '************************************************************************************************

                                            oWriter.WriteEndElement() ' from RmtInf
                                            ' Closes the payment's last transaction. Earlier split
                                            ' transactions were already closed inside the loop.
                                            oWriter.WriteEndElement() ' from CdtTrfTxInf
                                            ' Marking the payment exported keeps later passes, and
                                            ' later output files, from writing it again. It is
                                            ' also what AllPaymentsMarkedAsExported checks.
                                            oPayment.Exported = True
                                        End If

                                    Next oPayment

                                    ' The marks of this pass are removed before the next pass
                                    ' marks the next group.
                                    oGroupPayments.RemoveSpecialMark()
                                    ' Stops the passes once nothing in the batch is left
                                    ' unexported.
                                    If oGroupPayments.AllPaymentsMarkedAsExported Then
                                        ' Without this exit, the remaining passes would call
                                        ' MarkIdenticalPayments again on a batch with nothing left
                                        ' to write.
                                        Exit For
                                    End If
                                Next iCounter
                            End If

                        Next oBatch

                    End If ' If bWriteNewPayment Then
                Next oBabel
                ' 10.05.2017 - bIsFirstPmtInfElement was changed to bPmtIdWritten
                If bPmtIdWritten Then
                    ' The PmtInf that is still open is closed once, after all files. bPmtIdWritten
                    ' is True exactly when at least one PmtInf was opened.
                    oWriter.WriteEndElement() ' from PmtInf
                End If
                ' Closing the writer flushes its content into the DOM. That has to happen before
                ' the DOM is searched and saved below.
                oWriter.Close()

            End Using

            'PAIN.001

            If eBank = BabelFiles.Bank.ZenmeTro Or eBank = BabelFiles.Bank.ZENMETRO_FI Then
                ' Both variant groups use the same XML Schema instance namespace. Only the message
                ' namespace and schema location differ.
                sMessageNoElement = "urn:iso:std:iso:20022:tech:xsd:pain.001.001.02"
                sXsiNamespace = "http://www.w3.org/2001/XMLSchema-instance"
                ' new 26.10.2016
                xmlRoot.SetAttribute("xmlns", sMessageNoElement)
                xmlRoot.SetAttribute("xmlns:xsi", sXsiNamespace)
                ' schemaLocation is added in the XML Schema instance namespace. Its value pairs
                ' the message namespace with the schema file name.
                xmlRoot.SetAttribute("schemaLocation", sXsiNamespace, "urn:iso:std:iso:20022:tech:xsd:pain.001.001.02 pain.001.001.02.xsd")
            Else
                sMessageNoElement = "urn:iso:std:iso:20022:tech:xsd:pain.001.002.03"
                sXsiNamespace = "http://www.w3.org/2001/XMLSchema-instance"
                ' new 26.10.2016
                xmlRoot.SetAttribute("xmlns", sMessageNoElement)
                xmlRoot.SetAttribute("xmlns:xsi", sXsiNamespace)
                ' pain.001.002.03 is declared for DnBNOR_D and for every bank other than the two
                ' ZenmeTro variants.
                xmlRoot.SetAttribute("schemaLocation", sXsiNamespace, "urn:iso:std:iso:20022:tech:xsd:pain.001.002.03 pain.001.002.03.xsd")
            End If

            ' XokNET 04.11.2011 - update sums
            If eBank = BabelFiles.Bank.DnBNOR_D Then
                ' These paths work only because the DOM elements carry no namespace URI, since the
                ' namespace was added as a plain attribute.
                HeadingElement = xmldoc.SelectSingleNode("/Document/CstmrCdtTrfInitn/GrpHdr")
                BatchElement = xmldoc.SelectSingleNode("/Document/CstmrCdtTrfInitn/GrpHdr/Grpg")
            ElseIf eBank = BabelFiles.Bank.ZenmeTro Or eBank = BabelFiles.Bank.ZENMETRO_FI Then
                ' These paths use the pain.001.001.02 element name created for the ZenmeTro
                ' variants.
                HeadingElement = xmldoc.SelectSingleNode("/Document/pain.001.001.02/GrpHdr")
                BatchElement = xmldoc.SelectSingleNode("/Document/pain.001.001.02/GrpHdr/Grpg")
            Else
                HeadingElement = xmldoc.SelectSingleNode("/Document/CstmrCdtTrfInitn/GrpHdr")
                BatchElement = xmldoc.SelectSingleNode("/Document/CstmrCdtTrfInitn/GrpHdr/Grpg")
            End If

            ' Grpg is written only for the ZenmeTro variant. For the other variants the totals go in
            ' front of InitgPty instead.
            If BatchElement Is Nothing = True Then
                ' The fallback looks only under CstmrCdtTrfInitn, the element name of the
                ' pain.001.002.03 branches.
                BatchElement = xmldoc.SelectSingleNode("/Document/CstmrCdtTrfInitn/GrpHdr/InitgPty")
            End If

            ' NbOfTxs and CtrlSum can only be known after every transaction has been written, so
            ' they are inserted into the finished DOM afterwards. Both schema versions want them
            ' after MsgId and CreDtTm and before Grpg or InitgPty, which is why they go in front
            ' of BatchElement.
            NbOfTxsElement = xmldoc.CreateElement("NbOfTxs")
            ' dSum holds a whole number, so ToString gives plain digits. For example, 3
            ' transactions give "3".
            NbOfTxsElement.InnerText = dSum.ToString
            ' When BatchElement is Nothing, InsertBefore appends the element as the last child of
            ' GrpHdr.
            HeadingElement.InsertBefore(NbOfTxsElement, BatchElement)

            NbOfTxsElement = xmldoc.CreateElement("CtrlSum")
            ' The control sum is written with a period as decimal separator, like the amounts it
            ' adds up.
            NbOfTxsElement.InnerText = ConvertFromAmountToString(dControlSum, "", ".")
            ' Inserted in front of the same reference node as NbOfTxs, so the order becomes
            ' NbOfTxs, then CtrlSum.
            HeadingElement.InsertBefore(NbOfTxsElement, BatchElement)

            ' Release elements
            HeadingElement = Nothing
            BatchElement = Nothing
            NbOfTxsElement = Nothing
            ' end of update sum info
            PaymentElement = Nothing
            xmlRoot = Nothing

            ' The StreamWriter overwrites an existing file. It writes UTF-8 without a byte order
            ' mark, which agrees with the declaration.
            Using sw As StreamWriter = New StreamWriter(sFILE_Name)
                ' OuterXml includes the XML declaration and the root's namespace attributes, so
                ' the file holds the complete message in one write.
                sw.Write(xmldoc.OuterXml)
                sw.Close()
            End Using

            xmldoc = Nothing

            ' When no payment was written, the file is removed again rather than left as an empty
            ' Document.
            If Not bPmtIdWritten Then
                ' DeleteFile is given force = True, so the file is removed even if it is
                ' read-only.
                oFs = New Scripting.FileSystemObject
                oFs.DeleteFile(sFILE_Name, True)
            Else

                'START Added XML Validation  04.10.2023
                oFs = New Scripting.FileSystemObject
                ' At run time the schemas are looked up in the Mapping folder, otherwise in the
                ' application folder. A missing schema file, or a control level of 0, skips
                ' validation with no message.
                If RunTime() Then
                    ' Schema validation covers only the two variant groups listed. Any other bank
                    ' value gets no validation.
                    Select Case eBank
                        Case BabelFiles.Bank.DnBNOR_D
                            If oFs.FileExists(My.Application.Info.DirectoryPath & "\Mapping\pain.001.002.03_ZenmeTro_D.xsd") Then
                                If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                    ' The arguments are the schema path, the target namespace and
                                    ' the written file. The results come back through
                                    ' bValidationErrorExists, bValidationWarningExists and
                                    ' aValidationError.
                                    XMLValidate(My.Application.Info.DirectoryPath & "\Mapping\" & "pain.001.002.03_ZenmeTro_D.xsd", "urn:iso:std:iso:20022:tech:xsd:pain.001.002.03", sFILE_Name, False, Nothing)
                                End If
                            End If

                        Case BabelFiles.Bank.ZenmeTro, BabelFiles.Bank.ZENMETRO_FI
                            If oFs.FileExists(My.Application.Info.DirectoryPath & "\Mapping\pain.001.001.02_ZenmeTro.xsd") Then
                                If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                    XMLValidate(My.Application.Info.DirectoryPath & "\Mapping\" & "pain.001.001.02_ZenmeTro.xsd", "urn:iso:std:iso:20022:tech:xsd:pain.001.001.02", sFILE_Name, False, Nothing)
                                End If
                            End If
                    End Select
                Else
                    Select Case eBank
                        Case BabelFiles.Bank.DnBNOR_D
                            ' Outside run time the same schema file names are looked for directly
                            ' in the application folder.
                            If oFs.FileExists(My.Application.Info.DirectoryPath & "\pain.001.002.03_ZenmeTro_D.xsd") Then
                                If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                    XMLValidate(My.Application.Info.DirectoryPath & "\" & "pain.001.002.03_ZenmeTro_D.xsd", "urn:iso:std:iso:20022:tech:xsd:pain.001.002.03", sFILE_Name, False, Nothing)
                                End If
                            End If

                        Case BabelFiles.Bank.ZenmeTro, BabelFiles.Bank.ZENMETRO_FI
                            If oFs.FileExists(My.Application.Info.DirectoryPath & "\pain.001.001.02_ZenmeTro.xsd") Then
                                If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                    XMLValidate(My.Application.Info.DirectoryPath & "\" & "pain.001.001.02_ZenmeTro.xsd", "urn:iso:std:iso:20022:tech:xsd:pain.001.001.02", sFILE_Name, False, Nothing)
                                End If
                            End If
                    End Select
                End If

                ' The file is already on disk when these exceptions are thrown, so a rejected file
                ' stays behind. Warnings fail the file the same way errors do.
                If bValidationErrorExists Then
                    ' Validation errors fail the export only above NoControl. At NoControl the
                    ' file is kept and the function returns True.
                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                        For Each sOwnRef In aValidationError
                            ' Each validation message goes on its own line, in the order stored in
                            ' aValidationError.
                            sValidationMessages = sValidationMessages & sOwnRef & vbCrLf
                        Next sOwnRef
                        ' The thrown exception is caught by the Catch block below and rethrown
                        ' with the function name in front.
                        Throw New Exception(LRS(35074, sValidationMessages, Nothing, Nothing))
                    End If
                ElseIf bValidationWarningExists Then
                    ' Warnings go through the same aValidationError array and the same message
                    ' text as errors.
                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                        For Each sOwnRef In aValidationError
                            sValidationMessages = sValidationMessages & sOwnRef & vbCrLf
                        Next sOwnRef
                        Throw New Exception(LRS(35074, sValidationMessages, Nothing, Nothing))
                    End If
                End If
            End If

            ' The grouping object is released only on the normal path here. The Finally block
            ' releases it again in every case.
            If oGroupPayments IsNot Nothing Then
                oGroupPayments = Nothing
            End If

        Catch ex As Exception

            ' The Catch block releases each object that is still set, then throws the new
            ' exception, and Finally runs after it.
            If HeadingElement IsNot Nothing Then
                HeadingElement = Nothing
            End If
            If BatchElement IsNot Nothing Then
                BatchElement = Nothing
            End If
            If NbOfTxsElement IsNot Nothing Then
                NbOfTxsElement = Nothing
            End If
            If xmlRoot IsNot Nothing Then
                xmlRoot = Nothing
            End If
            If PaymentElement IsNot Nothing Then
                PaymentElement = Nothing
            End If
            If xmldoc IsNot Nothing Then
                xmldoc = Nothing
            End If
            If oGroupPayments IsNot Nothing Then
                oGroupPayments = Nothing
            End If
            If oFs IsNot Nothing Then
                oFs = Nothing
            End If

            ' The function name is put in front of the message, but the original exception is not
            ' kept as the inner exception.
            Throw New Exception("Function: WriteISO_20022ZenmeTro" & vbCrLf & ex.Message)

        Finally

            ' Finally runs after both the normal path and the Catch block, so every reference is
            ' released whichever way the function ends.
            If HeadingElement IsNot Nothing Then
                HeadingElement = Nothing
            End If
            If BatchElement IsNot Nothing Then
                BatchElement = Nothing
            End If
            If NbOfTxsElement IsNot Nothing Then
                NbOfTxsElement = Nothing
            End If
            If xmlRoot IsNot Nothing Then
                xmlRoot = Nothing
            End If
            If PaymentElement IsNot Nothing Then
                PaymentElement = Nothing
            End If
            If xmldoc IsNot Nothing Then
                xmldoc = Nothing
            End If
            If oGroupPayments IsNot Nothing Then
                oGroupPayments = Nothing
            End If
            If oFs IsNot Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Reached only when no exception was thrown.
        Return True
    End Function

End Module
