' Builds an ISO 20022 pain.001.001.02 credit-transfer XML file from the payments held in a
' BabelFiles collection and saves it to a given path. One function walks files, batches and
' payments and picks those meant for the requested output format and client. It streams GrpHdr,
' PmtInf and CdtTrfTxInf elements through an XmlWriter that appends under the message root. The
' transaction count and control sum gathered while writing are inserted into the group header
' afterwards through the DOM. The file is then saved, and either deleted when nothing was written
' or checked against an XSD; each written payment is flagged as exported. Option Compare Text
' makes the = and <> string tests and Select Case here case-insensitive, so a PayType of "i"
' matches "I".
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.xml
Imports Scripting
Imports System.IO

Partial Module WriteISO20022

    ''' <summary>
    ''' Writes every unexported payment whose VB_FilenameOut_ID equals iVB_Format_ID into
    ''' sFILE_Name. When bVB_MultiFiles is set, only payments whose VB_ClientNo equals sVB_ClientNo
    ''' qualify. iVB_Format_ID also indexes the profile's FileSetups for the state bank defaults,
    ''' eBank switches bank-specific checks, and sSpecial "LANVITIX_TEST" turns on test overrides
    ''' when RunTime() is False. Returns True whenever it finishes. Every failure, including each
    ''' Err.Raise below, leaves as an Exception whose message is prefixed with the function name.
    ''' </summary>
    Public Function WriteISO_20022Valvoro(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef sFILE_Name As String, ByRef iVB_Format_ID As Integer, ByRef sVB_I_Account As String, ByRef sVB_AdditionalID As String, ByRef sVB_CompanyNo As String, ByRef sVB_Branch As String, ByRef sVB_ClientNo As String, ByRef sSpecial As String, ByRef eBank As BabelFiles.Bank) As Boolean

        'THIS IS AN ALTERED VERSION THAT ONLY HOLDS VALVORO ISO 20022
        Dim xmlDOc As XMLDocument
        Dim xmlNewChild As System.Xml.XmlElement
        Dim xmlRoot As System.Xml.XmlElement
        Dim xmlNode As System.Xml.XmlElement
        Dim xmlSettings As System.Xml.XmlElement
        Dim xmlC As System.Xml.XmlElement
        Dim oGrouping As GroupPayments
        Dim oFs As Scripting.FileSystemObject
        Dim sNamespace As String
        ' Counts the grouping passes over one batch's payments, from 1 to that batch's
        ' Payments.Count.
        Dim lcount As Long = 0
        ' True once a PmtInf element has been opened, so that the next new block first closes the
        ' previous one; the last block is closed after all loops end.
        Dim bPmtInfOpen As Boolean = False 'Managing sections in XML
        ' Set at the start of every grouping pass, so the first payment written in that pass opens
        ' a fresh PmtInf block.
        Dim bNewBatch As Boolean = False
        Dim bOwnAccount As Boolean = False
        ' Account number of the last payment whose debtor account lookup ran. A payment with the
        ' same account reuses the company name, number, BIC and currency already found.
        Dim sZenmeTroAccount As String = ""
        ' Currency code taken from the client accounts during the lookup; it must be three
        ' characters long and is compared with the invoice currency further down.
        Dim sOpprinnesBank As String = ""
        Dim bExportoBabel As Boolean
        Dim bExportoBatch As Boolean
        Dim bSpecialMark As Boolean
        ' True once any payment has been written; it decides whether the last PmtInf is closed and
        ' whether the saved file is kept or deleted.
        Dim bPaymentsWritten As Boolean = False
        ' Ensures GrpHdr is written exactly once per call, before the first PmtInf, using the file
        ' and company of the first written payment.
        Dim bGrpHdrWritten As Boolean = False
        Dim sTmp As String = ""
        Dim bAddressOK As Boolean = False
        Dim iIBANStatus As Integer = -1
        Dim bZipCity As Boolean = False
        ' Running number of CdtTrfTxInf elements written in this call; it becomes NbOfTxs in the
        ' group header after writing.
        Dim nNoOfTxs As Double = 0
        ' Sum of MON_InvoiceAmount over the transactions whose InstdAmt was written; it becomes
        ' CtrlSum after writing.
        Dim nCtrlSum As Double = 0
        Dim sMessageIdentification As String = ""
        Dim sCompanyName As String = ""
        Dim sCompanyNo As String = ""
        Dim sCustomer As String = ""
        ' Set to True as soon as any client is looped over and never reset in this call, so from
        ' then on an unmatched account empties the company name rather than falling back to the
        ' profile.
        Dim bFoundClientNo As Boolean = False
        ' Payments written so far in the current batch, across all of its grouping passes; it is
        ' reset per batch and feeds the PmtInfId and EndToEndId numbers.
        Dim lPaymentCounter As Long = 0
        ' PmtInf blocks opened so far in the whole call; it is not reset per batch, so it keeps
        ' generated PmtInfIds apart across batches.
        Dim lBatchCounter As Long = 0
        Dim bUseDebtorAddress As Boolean = False
        Dim bFoundUseOnlyFirstInvoice As Boolean = False
        Dim sOwnAccountSWIFTAddress As String = ""
        Dim bIsSEPA As Boolean = False
        Dim iAdrLineCounter As Short = 0
        Dim bCreditorAddressOK As Boolean = True
        Dim bIBAN As Boolean = False
        Dim bBBAN As Boolean = False
        Dim sStateBankCode As String = ""
        Dim sStateBankText As String = ""
        Dim sDefaultStateBankCode As String = ""
        Dim sDefaultStateBankText As String = ""
        Dim bStateBankFound As Boolean = False
        ' Becomes True after the profile's state bank default code and text have been loaded once,
        ' so later payments reuse sDefaultStateBankCode and sDefaultStateBankText without reading
        ' the profile again.
        Dim bDefinedStateBank As Boolean = False
        Dim bStructuredPayment As Boolean = False
        Dim sFreetext As String = ""
        Dim iMaxVarLen As Integer = 0
        Dim sErrorString As String = ""
        Dim sTxt As String = ""
        Dim sEndToEndId As String
        Dim eCountryName As BabelFiles.CountryName
        Dim bImportBabel As Boolean = False

        ' eControlLevel is not declared here, and nothing else in this function assigns it. At
        ' NormalControl, checks that need TightControl are skipped and checks that need more than
        ' NoControl run.
        eControlLevel = BabelFiles.ControlLevel.NormalControl
        Try
            'Set groupingparameters and group
            oGrouping = New GroupPayments
            ' The grouping object is later bound to each batch so that it can mark groups of
            ' identical payments; the flags are passed through to GroupPayments unchanged.
            oGrouping.GroupCrossBorderPayments = True
            oGrouping.SetGroupingParameters(True, True, True, True, False, False, False, False, False)

            xmlDOc = New XMLDocument
            ' With PreserveWhitespace True, XmlDocument.Save writes the elements without adding
            ' indentation.
            xmlDOc.PreserveWhitespace = True

            Dim xmlDec As XmlDeclaration
            xmlDec = xmlDOc.CreateXmlDeclaration("1.0", "UTF-8", "yes")
            xmlNewChild = xmlDOc.CreateElement("Document")
            ' DocumentElement is still Nothing here, so InsertBefore appends the declaration as
            ' the first child, and Document is appended after it.
            xmlDOc.InsertBefore(xmlDec, xmlDOc.DocumentElement)
            xmlDOc.AppendChild(xmlNewChild)

            ' Every element the writer produces goes under this message element, which is why the
            ' XPath lookups after writing start at /Document/pain.001.001.02.
            xmlRoot = xmlDOc.CreateElement("pain.001.001.02")
            xmlNewChild.AppendChild(xmlRoot)

            ' The writer appends children to xmlRoot. Its output becomes part of the DOM only once
            ' it is closed, which happens before the NbOfTxs and CtrlSum insertion below.
            Using writer As System.Xml.XmlWriter = xmlRoot.CreateNavigator().AppendChild()

                ' First pass over each file: decide whether it holds at least one payment for this
                ' export before anything of it is written.
                For Each oBabel In oBabelFiles
                    bExportoBabel = False

                    'Check: use this client
                    For Each oBatch In oBabel.Batches
                        For Each oPayment In oBatch.Payments
                            ' A payment qualifies when its output id matches, it is not yet
                            ' exported, and either single-file mode is on or its client number
                            ' equals sVB_ClientNo. The same test is repeated at batch and payment
                            ' level below.
                            If oPayment.VB_FilenameOut_ID = iVB_Format_ID Then
                                If Not oPayment.Exported Then
                                    If Not bVB_MultiFiles Then
                                        bExportoBabel = True
                                    Else
                                        ' Both inner branches set the flag once the client numbers
                                        ' are equal, so the result is simply equality. An empty
                                        ' VB_ClientNo qualifies only when sVB_ClientNo is empty
                                        ' too.
                                        If oPayment.VB_ClientNo = sVB_ClientNo Then 'sVB_ClientNo contains the actual clientno
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                    bExportoBabel = True
                                                End If
                                            Else
                                                bExportoBabel = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            ' One qualifying payment is enough, so the payment and batch scans
                            ' stop at the first hit.
                            If bExportoBabel Then
                                Exit For
                            End If
                        Next oPayment
                        If bExportoBabel Then
                            Exit For
                        End If
                    Next oBatch

                    ' Files without a qualifying payment are skipped entirely and change none of
                    ' the counters or state kept across files.
                    If bExportoBabel Then
                        ' bImportBabel is set again for each file.
                        If oBabel.ImportFormat = BabelFiles.FileType.PAYMUL Then
                            ' Marks the file as imported from PAYMUL, which lets each payment's
                            ' REF_Own become its EndToEndId further down.
                            bImportBabel = True
                        Else
                            bImportBabel = False
                        End If

                        For Each oBatch In oBabel.Batches
                            'Check: Are there payments in this batch to export?
                            bExportoBatch = False

                            ' Same qualification test applied to a single batch, so that batches
                            ' with nothing to export do not reset lPaymentCounter or run the
                            ' grouping passes.
                            For Each oPayment In oBatch.Payments
                                If oPayment.VB_FilenameOut_ID = iVB_Format_ID Then
                                    If Not oPayment.Exported Then
                                        If Not bVB_MultiFiles Then
                                            bExportoBatch = True
                                        Else
                                            If oPayment.VB_ClientNo = sVB_ClientNo Then 'sVB_ClientNo contains the actual clientno
                                                If Len(oPayment.VB_ClientNo) > 0 Then
                                                    If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                        bExportoBatch = True
                                                    End If
                                                Else
                                                    bExportoBatch = True
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                If bExportoBatch Then
                                    Exit For
                                End If

                            Next oPayment

                            If bExportoBatch Then
                                lPaymentCounter = 0

                                ' Each pass binds the grouping object to the batch and marks one
                                ' set of identical payments as SpecialMark. Only marked payments
                                ' are written, the marks are cleared, and the loop stops once
                                ' every payment is exported. Each pass that writes anything gets
                                ' its own PmtInf, so the number of passes is capped by the payment
                                ' count.
                                For lcount = 1 To oBatch.Payments.Count
                                    bNewBatch = True
                                    oGrouping.Batch = oBatch
                                    oGrouping.MarkIdenticalPayments(True)

                                    For Each oPayment In oBatch.Payments
                                        ' Re-runs the qualification test for each payment, then
                                        ' narrows the result to payments that the grouping marked
                                        ' in this pass.
                                        bSpecialMark = False

                                        If oPayment.VB_FilenameOut_ID = iVB_Format_ID Then
                                            If Not oPayment.Exported Then
                                                If Not bVB_MultiFiles Then
                                                    bSpecialMark = True
                                                Else
                                                    If oPayment.VB_ClientNo = sVB_ClientNo Then 'sVB_ClientNo contains the actual clientno
                                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                                            If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                                bSpecialMark = True
                                                            End If
                                                        Else
                                                            bSpecialMark = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                        If bSpecialMark Then
                                            If oPayment.SpecialMark Then
                                            Else
                                                bSpecialMark = False
                                            End If
                                        End If

                                        'Write the payment
                                        If bSpecialMark Then
                                            ' Counted before the PmtInf and ids are built, so the
                                            ' first payment written in a batch already carries the
                                            ' number 1.
                                            lPaymentCounter = lPaymentCounter + 1

                                            'Check if the account is the same as the previous one
                                            If Not oPayment.I_Account = sZenmeTroAccount Then
                                                bOwnAccount = False
                                                If oPayment.VB_ProfileInUse Then
                                                    ' Searches every file setup, client and account of
                                                    ' the batch profile. An account matches on Account
                                                    ' itself, or on a non-empty trimmed
                                                    ' ConvertedAccount, and all three loops stop at the
                                                    ' first match.
                                                    For Each oFilesetup In oBatch.VB_Profile.FileSetups
                                                        For Each oClient In oFilesetup.Clients
                                                            bFoundClientNo = True
                                                            sOpprinnesBank = ""
                                                            For Each oAccount In oClient.Accounts
                                                                ' sZenmeTroAccount is assigned only inside the account
                                                                ' loop. If no client has any accounts, the next
                                                                ' payment with the same account repeats the lookup.
                                                                sZenmeTroAccount = oPayment.I_Account
                                                                ' Every account examined overwrites the currency, so
                                                                ' after a match it holds the matched account's
                                                                ' currency, and without one it holds the currency of
                                                                ' the last account looked at.
                                                                sOpprinnesBank = oAccount.CurrencyCode

                                                                If oAccount.Account = oPayment.I_Account Then
                                                                    bOwnAccount = True
                                                                Else
                                                                    If Not EmptyString(oAccount.ConvertedAccount) And Trim$(oAccount.ConvertedAccount) = oPayment.I_Account Then
                                                                        bOwnAccount = True
                                                                    End If
                                                                End If

                                                                If bOwnAccount Then
                                                                    ' The matched account's BIC becomes the debtor agent
                                                                    ' and sets the country used for the SEPA, Swedish,
                                                                    ' Finnish and Norwegian rules below.
                                                                    sOwnAccountSWIFTAddress = Trim$(oAccount.SWIFTAddress)
                                                                    Exit For
                                                                End If

                                                            Next oAccount
                                                            If bOwnAccount Then
                                                                Exit For
                                                            End If
                                                        Next oClient
                                                        If bOwnAccount Then
                                                            Exit For
                                                        End If
                                                    Next oFilesetup

                                                    If bOwnAccount Then
                                                        ' oClient still refers to the client where the match
                                                        ' left the loops; its name, company number and
                                                        ' division become the initiating party data.
                                                        sCompanyName = ValidateISO20022Characters(oClient.Name, "")
                                                        sCompanyNo = oClient.CompNo
                                                        sCustomer = oClient.Division
                                                        ' For SEB_SE the client division must be filled,
                                                        ' otherwise export stops with error 15154.
                                                        If eBank = BabelFiles.Bank.SEB_SE Then
                                                            If EmptyString(sCustomer) Then
                                                                Err.Raise(15154, "WriteISO_20022Valvoro", LRS(15154, " ", Nothing, Nothing))
                                                            End If
                                                        End If
                                                    ElseIf bFoundClientNo Then
                                                        ' Clients exist but none owns the account, so the
                                                        ' name is cleared and the check below raises 35072
                                                        ' for this account.
                                                        sCompanyName = ""
                                                        sCompanyNo = ""
                                                    Else
                                                        ' The profile has no clients at all, so the
                                                        ' profile's own company name and number are used.
                                                        sCompanyName = ValidateISO20022Characters(oPayment.VB_Profile.CompanyName, "")
                                                        sCompanyNo = oPayment.VB_Profile.CompanyNo
                                                    End If

                                                    If EmptyString(sCompanyName) Then
                                                        Err.Raise(35072, "WriteISO_20022Valvoro", LRS(35072, oPayment.I_Account, Nothing, Nothing))
                                                    End If

                                                    ' An empty company number is fatal except for
                                                    ' SEB_SE, where the Dbtr Id element is then left
                                                    ' out.
                                                    If EmptyString(sCompanyNo) Then
                                                        If Not eBank = BabelFiles.Bank.SEB_SE Then
                                                            Err.Raise(35073, "WriteISO_20022Valvoro", LRS(35073, oPayment.I_Account, Nothing, Nothing))
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            ' The SEPA decision is made per payment, but PmtTpInf
                                            ' is written only by the payment that opens a PmtInf
                                            ' block, so that payment's result applies to the whole
                                            ' block.
                                            bIsSEPA = bb_utils.IsSEPAPayment(oPayment, sOwnAccountSWIFTAddress, True, False)
                                            If sSpecial = "LANVITIX_TEST" And Not RunTime() Then
                                                bIsSEPA = True
                                            End If

                                            ' An empty own BIC stops the export with error 15144;
                                            ' this also covers an account lookup that found no
                                            ' match for the first account.
                                            If EmptyString(sOwnAccountSWIFTAddress) Then
                                                Err.Raise(15144, "WriteISO_20022Valvoro", LRS(15144, " ", Nothing, Nothing))
                                            End If
                                            ' A BIC must be 8 or 11 characters. Its characters 5
                                            ' and 6 are the ISO country code, read below with
                                            ' Mid(..., 5, 2); "AAAASESS" gives "SE".
                                            If Not Len(sOwnAccountSWIFTAddress) = 8 And Not Len(sOwnAccountSWIFTAddress) = 11 Then
                                                Err.Raise(15144, "WriteISO_20022Valvoro", LRS(15144, oPayment.BANK_I_SWIFTCode, Nothing, Nothing))
                                            Else
                                                eCountryName = bb_utils.FindCountryNameFromSWIFT(sOwnAccountSWIFTAddress)
                                            End If
                                            ' The account currency must be a three-letter code;
                                            ' the export stops with code 15144 carrying message
                                            ' text 15145.
                                            If Not Len(sOpprinnesBank) = 3 Then
                                                Err.Raise(15144, "WriteISO_20022Valvoro", LRS(15145, oPayment.I_Account, Nothing, Nothing))
                                            End If

                                            ' Set before the header is written, so the final
                                            ' PmtInf close and the keep-or-delete decision after
                                            ' saving see that output exists.
                                            bPaymentsWritten = True

                                            If Not bGrpHdrWritten Then
                                                writer.WriteStartElement("GrpHdr")

                                                sMessageIdentification = ""
                                                ' MsgId is the file's EDI message number when
                                                ' present, otherwise a reference generated for the
                                                ' file; only its last 35 characters are kept.
                                                If Not EmptyString(oBabel.EDI_MessageNo) Then
                                                    sMessageIdentification = oBabel.EDI_MessageNo
                                                Else
                                                    sMessageIdentification = bb_utils.CreateMessageReference(oBabel, 0)
                                                End If
                                                sTmp = Right(sMessageIdentification, 35)
                                                writer.WriteStartElement("MsgId")
                                                writer.WriteString(sTmp)
                                                writer.WriteEndElement()

                                                sTmp = ""
                                                ' One Now value feeds both parts, so date and time
                                                ' cannot straddle midnight; the result is local time
                                                ' with no zone offset, as yyyy-MM-ddTHH:mm:ss.
                                                Dim dNow As Date = Now
                                                sTmp = Format(dNow, "yyyy-MM-dd")
                                                sTmp = sTmp & "T"
                                                sTmp = sTmp & Format(dNow, "HH:mm:ss")
                                                writer.WriteStartElement("CreDtTm")
                                                writer.WriteString(sTmp)
                                                writer.WriteEndElement()

                                                ' BtchBookg and Grpg are fixed values. NbOfTxs and
                                                ' CtrlSum are inserted later between BtchBookg and
                                                ' Grpg, because their totals are only known after
                                                ' all payments are written.
                                                writer.WriteStartElement("BtchBookg")
                                                writer.WriteString("true")
                                                writer.WriteEndElement()

                                                writer.WriteStartElement("Grpg")
                                                writer.WriteString("MIXD")
                                                writer.WriteEndElement()

                                                writer.WriteStartElement("InitgPty")
                                                writer.WriteStartElement("Nm")
                                                writer.WriteString(sCompanyName)
                                                writer.WriteEndElement() ' Nm
                                                writer.WriteEndElement() ' InitgPty

                                                writer.WriteEndElement() ' GrpHdr
                                                bGrpHdrWritten = True
                                            End If

                                            If bNewBatch Then
                                                ' A new grouping pass closes the previous block
                                                ' first, so PmtInf elements are siblings and never
                                                ' nested.
                                                If bPmtInfOpen Then
                                                    writer.WriteEndElement() ' PmtInf
                                                End If
                                                bNewBatch = False

                                                writer.WriteStartElement("PmtInf")

                                                sTmp = ""
                                                ' With a batch REF_Own, the id is the cleaned
                                                ' reference, a hyphen and the 8-digit payment
                                                ' counter, cut to its last 35 characters.
                                                If Len(oBatch.REF_Own) > 0 Then
                                                    ' lPaymentCounter already counts this payment here,
                                                    ' because it is incremented before the block is
                                                    ' opened and reset once per batch. With REF_Own "ABC"
                                                    ' the batch's first id is "ABC-00000001".
                                                    sTmp = Right(ValidateISO20022Characters(Trim(oBatch.REF_Own) & "-" & PadLeft(lPaymentCounter.ToString, 8, "0"), ""), 35)
                                                Else
                                                    ' Without REF_Own, the id is MsgId, the 4-digit file
                                                    ' index, the 5-digit block counter and the 8-digit
                                                    ' payment counter. MsgId "M1", file 1, block 0 and
                                                    ' payment 1 give "M100010000000000001"; Right keeps
                                                    ' the counters when MsgId is long.
                                                    sTmp = Right(sMessageIdentification & PadLeft(oBabel.Index.ToString, 4, "0") & PadLeft(lBatchCounter.ToString, 5, "0") & PadLeft(lPaymentCounter.ToString, 8, "0"), 35)
                                                End If
                                                writer.WriteStartElement("PmtInfId")
                                                writer.WriteString(sTmp)
                                                writer.WriteEndElement()

                                                sTmp = ""
                                                ' Cheque payments give CHK, all others TRF, judged
                                                ' on the payment that opens the block.
                                                If oPayment.Cheque = BabelFiles.ChequeType.noCheque Then
                                                    sTmp = "TRF"
                                                Else
                                                    sTmp = "CHK"
                                                End If
                                                writer.WriteStartElement("PmtMtd")
                                                writer.WriteString(sTmp)
                                                writer.WriteEndElement()

                                                ' SEPA blocks get NORM priority and service level
                                                ' SEPA, plus category SALA for PayType "S". Other
                                                ' international payments get NORM, plus URGP when
                                                ' Priority is set. Domestic non-SEPA blocks get no
                                                ' PmtTpInf.
                                                If bIsSEPA Then
                                                    writer.WriteStartElement("PmtTpInf")
                                                    writer.WriteStartElement("InstrPrty")
                                                    writer.WriteString("NORM")
                                                    writer.WriteEndElement()
                                                    writer.WriteStartElement("SvcLvl")
                                                    writer.WriteStartElement("Cd")
                                                    writer.WriteString("SEPA")
                                                    writer.WriteEndElement() ' Cd
                                                    writer.WriteEndElement() ' SvcLvl
                                                    If oPayment.PayType = "S" Then
                                                        writer.WriteStartElement("CtgyPurp")
                                                        writer.WriteString("SALA")
                                                        writer.WriteEndElement()
                                                    End If
                                                    writer.WriteEndElement() ' PmtTpInf
                                                ElseIf oPayment.PayType = "I" Then
                                                    writer.WriteStartElement("PmtTpInf")
                                                    writer.WriteStartElement("InstrPrty")
                                                    writer.WriteString("NORM")
                                                    writer.WriteEndElement()
                                                    If oPayment.Priority Then
                                                        writer.WriteStartElement("SvcLvl")
                                                        writer.WriteStartElement("Cd")
                                                        writer.WriteString("URGP")
                                                        writer.WriteEndElement() ' Cd
                                                        writer.WriteEndElement() ' SvcLvl
                                                    End If
                                                    writer.WriteEndElement() ' PmtTpInf
                                                End If

                                                sTmp = ""
                                                ' The date "19900101" is treated as a placeholder
                                                ' and replaced with today's date; any other value
                                                ' goes through FormatISO20022Date.
                                                If oPayment.DATE_Payment = "19900101" Then
                                                    sTmp = Format(Now, "yyyy-MM-dd")
                                                Else
                                                    sTmp = FormatISO20022Date(oPayment.DATE_Payment)
                                                End If
                                                writer.WriteStartElement("ReqdExctnDt")
                                                writer.WriteString(sTmp)
                                                writer.WriteEndElement()

                                                writer.WriteStartElement("Dbtr")
                                                sTmp = ""
                                                ' The debtor name comes from the payment's I_Name
                                                ' when present, with its postal address; otherwise
                                                ' it is the company name with no address.
                                                bUseDebtorAddress = False
                                                If Not EmptyString(oPayment.I_Name) Then
                                                    sTmp = ValidateISO20022Characters(oPayment.I_Name, "I_Name")
                                                    bUseDebtorAddress = True
                                                Else
                                                    sTmp = sCompanyName
                                                End If
                                                If Not EmptyString(sTmp) Then
                                                    ' A name over 70 characters is logged as error
                                                    ' 15141, but a name cut to 70 characters is still
                                                    ' written so the document stays well formed.
                                                    If Len(sTmp) > 70 Then
                                                        AddToErrorArray("I_Name", LRS(15141, Nothing, Nothing, Nothing), "0")
                                                    End If
                                                    writer.WriteStartElement("Nm")
                                                    writer.WriteString(Left(ValidateISO20022Characters(sTmp, ""), 70))
                                                    writer.WriteEndElement()

                                                    If bUseDebtorAddress Then
                                                        sTmp = ""
                                                        bAddressOK = False
                                                        bZipCity = False
                                                        If Not EmptyString(ValidateISO20022Characters(oPayment.I_Adr1, "I_ADR1")) Then
                                                            bAddressOK = True
                                                        End If
                                                        If Not EmptyString(ValidateISO20022Characters(oPayment.I_Adr2, "I_ADR2")) Then
                                                            bAddressOK = True
                                                        End If
                                                        If Len(oPayment.I_CountryCode) = 2 Then
                                                            bAddressOK = True
                                                        End If
                                                        ' Zip and city have no element of their own here.
                                                        ' They only appear appended to the Adr2 line, so
                                                        ' with an empty Adr2 they are not written even
                                                        ' though they make the address count as present.
                                                        If Not EmptyString(oPayment.I_Zip) Or Not EmptyString(oPayment.I_City) Then
                                                            bZipCity = True
                                                            bAddressOK = True
                                                        End If

                                                        If bAddressOK Then
                                                            writer.WriteStartElement("PstlAdr")
                                                            If Not EmptyString(oPayment.I_Adr1) Then
                                                                writer.WriteStartElement("AdrLine")
                                                                writer.WriteString(ValidateISO20022Characters(oPayment.I_Adr1, "I_ADR1"))
                                                                writer.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.I_Adr2) Then
                                                                ' Adr2 "Main St 1", zip "1234" and city "Town" give
                                                                ' the line "Main St 1, 1234 Town", cut to 70
                                                                ' characters before validation.
                                                                sTmp = oPayment.I_Adr2
                                                                If bZipCity Then
                                                                    sTmp = sTmp & ", " & oPayment.I_Zip & " " & ValidateISO20022Characters(oPayment.I_City, "")
                                                                End If
                                                                writer.WriteStartElement("AdrLine")
                                                                writer.WriteString(ValidateISO20022Characters(Left(sTmp, 70), "I_ADR1"))
                                                                writer.WriteEndElement()
                                                            End If
                                                            If Len(oPayment.I_CountryCode) = 2 Then
                                                                writer.WriteStartElement("Ctry")
                                                                writer.WriteString(oPayment.I_CountryCode)
                                                                writer.WriteEndElement()
                                                            End If
                                                            writer.WriteEndElement() ' PstlAdr
                                                        End If
                                                    End If
                                                End If

                                                ' The company number, when known, is the debtor's
                                                ' bank party id; SEB_SE may leave it empty, and then
                                                ' no Id element is written.
                                                If Not EmptyString(sCompanyNo) Then
                                                    writer.WriteStartElement("Id")
                                                    writer.WriteStartElement("OrgId")
                                                    writer.WriteStartElement("BkPtyId")
                                                    writer.WriteString(sCompanyNo)
                                                    writer.WriteEndElement() ' BkPtyId
                                                    writer.WriteEndElement() ' OrgId
                                                    writer.WriteEndElement() ' Id
                                                End If
                                                writer.WriteEndElement() ' Dbtr

                                                writer.WriteStartElement("DbtrAcct")
                                                writer.WriteStartElement("Id")
                                                sTmp = ""
                                                sTmp = oPayment.I_Account
                                                ' IsIBANNumber status -1 writes the account as IBAN.
                                                ' Status -2 also writes it as IBAN, but logs error
                                                ' 15142 when the control level is above NoControl.
                                                ' Any other status writes it as BBAN.
                                                iIBANStatus = IsIBANNumber(sTmp, True, False, "")
                                                If iIBANStatus = -1 Then
                                                    writer.WriteStartElement("IBAN")
                                                    writer.WriteString(sTmp)
                                                    writer.WriteEndElement()
                                                ElseIf iIBANStatus = -2 Then
                                                    writer.WriteStartElement("IBAN")
                                                    writer.WriteString(sTmp)
                                                    writer.WriteEndElement()
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        AddToErrorArray("I_Account", LRS(15142, sTmp, Nothing, Nothing), "0")
                                                    End If
                                                Else
                                                    ' A BBAN debtor account is logged as error 15143 for
                                                    ' bank DnBNOR_D or when the own BIC is Finnish; the
                                                    ' account is still written.
                                                    If eBank = BabelFiles.Bank.DnBNOR_D Then
                                                        AddToErrorArray("I_Account", LRS(15143, sTmp, Nothing, Nothing), "1")
                                                    ElseIf Mid(sOwnAccountSWIFTAddress, 5, 2) = "FI" Then
                                                        AddToErrorArray("I_Account", LRS(15143, sTmp, Nothing, Nothing), "1")
                                                    End If
                                                    writer.WriteStartElement("BBAN")
                                                    writer.WriteString(sTmp)
                                                    writer.WriteEndElement()
                                                End If
                                                writer.WriteEndElement() ' Id
                                                writer.WriteEndElement() ' DbtrAcct

                                                writer.WriteStartElement("DbtrAgt")
                                                writer.WriteStartElement("FinInstnId")
                                                writer.WriteStartElement("BIC")
                                                writer.WriteString(sOwnAccountSWIFTAddress)
                                                writer.WriteEndElement() ' BIC
                                                writer.WriteEndElement() ' FinInstnId
                                                writer.WriteEndElement() ' DbtrAgt

                                                ' Counted after the PmtInfId is built, so the first
                                                ' block of the call uses 0 in its generated id.
                                                lBatchCounter = lBatchCounter + 1
                                                bPmtInfOpen = True
                                            End If

                                            sEndToEndId = ""
                                            ' The payer's own reference becomes the EndToEndId
                                            ' only for a PAYMUL file. bImportBabel is set again
                                            ' for each file in this call.
                                            If Len(oPayment.REF_Own) > 0 And bImportBabel Then
                                                ' For PAYMUL files the payment's REF_Own, cleaned
                                                ' and cut to its last 35 characters, becomes the
                                                ' default EndToEndId.
                                                sEndToEndId = Right(ValidateISO20022Characters(Trim(oPayment.REF_Own), "PAYERSREFERENCE"), 35)
                                            Else
                                                ' Otherwise the id is built from MsgId, file index,
                                                ' batch index and payment counter. Unlike PmtInfId
                                                ' it uses oBatch.Index, so payments of one batch
                                                ' differ only in the last eight digits.
                                                sEndToEndId = Right(sMessageIdentification & PadLeft(oBabel.Index.ToString, 4, "0") & PadLeft(oBatch.Index.ToString, 5, "0") & PadLeft(lPaymentCounter.ToString, 8, "0"), 35)
                                            End If

                                            writer.WriteStartElement("CdtTrfTxInf")
                                            ' Counted as soon as the transaction element opens,
                                            ' whatever amount branch follows.
                                            nNoOfTxs = nNoOfTxs + 1

                                            writer.WriteStartElement("PmtId")
                                            If Not EmptyString(oPayment.REF_Own) Then
                                                writer.WriteStartElement("InstrId")
                                                writer.WriteString(ValidateISO20022Characters(oPayment.REF_Own, "PAYERSREFERENCE"))
                                                writer.WriteEndElement()
                                            End If
                                            ' An explicit REF_EndToEnd overrides both generated
                                            ' and PAYMUL values; it is cleaned but not cut to 35
                                            ' here.
                                            If Not EmptyString(oPayment.REF_EndToEnd) Then
                                                sEndToEndId = ValidateISO20022Characters(oPayment.REF_EndToEnd, "")
                                            End If
                                            writer.WriteStartElement("EndToEndId")
                                            writer.WriteString(sEndToEndId)
                                            writer.WriteEndElement()
                                            writer.WriteEndElement() ' PmtId

                                            ' Currency problems are only logged through
                                            ' AddToErrorArray, so the transaction is still
                                            ' written.
                                            If Not Len(oPayment.MON_InvoiceCurrency) = 3 Then
                                                AddToErrorArray("MON_InvoiceCurrency", LRS(15147, oPayment.MON_InvoiceCurrency, Nothing, Nothing), "1")
                                            End If
                                            If bIsSEPA And oPayment.MON_InvoiceCurrency <> "EUR" Then
                                                AddToErrorArray("MON_InvoiceCurrency", LRS(15155, Nothing, Nothing, Nothing), "1")
                                            End If

                                            sTxt = ""
                                            ' When the transfer currency is empty or equals the
                                            ' invoice currency, InstdAmt carries the invoice
                                            ' amount with Ccy set to the transfer currency, or to
                                            ' the invoice currency when the transfer currency is
                                            ' empty.
                                            If oPayment.MON_InvoiceCurrency = oPayment.MON_TransferCurrency Or EmptyString(oPayment.MON_TransferCurrency) Then
                                                writer.WriteStartElement("Amt")
                                                writer.WriteStartElement("InstdAmt")
                                                writer.WriteStartAttribute("Ccy")
                                                If EmptyString(oPayment.MON_TransferCurrency) Then
                                                    writer.WriteValue(oPayment.MON_InvoiceCurrency)
                                                Else
                                                    writer.WriteValue(oPayment.MON_TransferCurrency)
                                                End If
                                                writer.WriteEndAttribute()
                                                writer.WriteString(ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", "."))
                                                ' The control sum adds the same MON_InvoiceAmount
                                                ' that was just formatted into InstdAmt, so CtrlSum
                                                ' matches the written amounts.
                                                nCtrlSum = nCtrlSum + oPayment.MON_InvoiceAmount
                                                writer.WriteEndElement() ' InstdAmt
                                                writer.WriteEndElement() ' Amt
                                            Else
                                                ' A transfer in another currency where the account
                                                ' currency equals the invoice currency stops the
                                                ' export with error 15146. When the currencies
                                                ' differ otherwise, error 15146 is only logged and
                                                ' no Amt element is written.
                                                If sOpprinnesBank = oPayment.MON_InvoiceCurrency Then
                                                    Err.Raise(15146, "WriteISO_20022Valvoro", "Currency: You've trying to create a sort of payment that is not yet tested in PelnoVik!" & vbCrLf & "Please contact Your dealer!")
                                                    writer.WriteStartElement("Amt")
                                                    writer.WriteStartElement("EqvtAmt")
                                                    writer.WriteStartElement("Amt")
                                                    writer.WriteString(ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", "."))
                                                    nCtrlSum = nCtrlSum + oPayment.MON_InvoiceAmount
                                                    writer.WriteEndElement() ' Amt
                                                    writer.WriteEndElement() ' EqvtAmt
                                                    writer.WriteStartElement("CcyOfTrf")
                                                    writer.WriteString(oPayment.MON_InvoiceCurrency)
                                                    writer.WriteEndElement()
                                                    writer.WriteEndElement() ' Amt
                                                Else
                                                    AddToErrorArray("MON_InvoiceCurrency", LRS(15146, oPayment.MON_TransferCurrency, sOpprinnesBank, oPayment.MON_InvoiceCurrency), "1")
                                                End If
                                            End If

                                            ' Any nonzero forward contract rate stops the export
                                            ' with error 15146.
                                            If Not oPayment.FRW_ForwardContractRate = 0 Then
                                                Err.Raise(15146, "WriteISO_20022Valvoro", "ForwardContractRate: You've trying to create a sort of payment that is not yet tested in PelnoVik!" & vbCrLf & "Please contact Your dealer!")
                                                If EmptyString(oPayment.FRW_ForwardContractNo) Then
                                                    AddToErrorArray("FRW_FORWARDCONTRACTNO", LRS(15132, Nothing, Nothing, Nothing), "1")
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
                                                    writer.WriteEndElement() ' XchgRateInf
                                                End If
                                            End If

                                            ' Any nonzero agreed exchange rate stops the export
                                            ' with error 15146.
                                            If Not oPayment.ERA_ExchRateAgreed = 0 Then
                                                Err.Raise(15146, "WriteISO_20022Valvoro", "ExchRateAgreed: You've trying to create a sort of payment that is not yet tested in PelnoVik!" & vbCrLf & "Please contact Your dealer!")
                                                If EmptyString(oPayment.ERA_DealMadeWith) Then
                                                    AddToErrorArray("ERA_DEALMADEWITH", LRS(15133, Nothing, Nothing, Nothing), "1")
                                                Else
                                                    writer.WriteStartElement("XchgRateInf")
                                                    writer.WriteStartElement("XchgRate")
                                                    writer.WriteString(ConvertFromAmountToString(oPayment.ERA_ExchRateAgreed, "", "."))
                                                    writer.WriteEndElement()
                                                    writer.WriteStartElement("RateTp")
                                                    writer.WriteString("AGRD")
                                                    writer.WriteEndElement()
                                                    writer.WriteStartElement("CtrctId")
                                                    writer.WriteString(ValidateISO20022Characters(oPayment.ERA_DealMadeWith, "ERA_DEALMADEWITH"))
                                                    writer.WriteEndElement()
                                                    writer.WriteEndElement() ' XchgRateInf
                                                End If
                                            End If

                                            ' Domestic and foreign charges on the payer give DEBT.
                                            ' Domestic only gives SLEV for SEPA, SHAR otherwise.
                                            ' Foreign only gives SHAR, and neither gives CRED.
                                            writer.WriteStartElement("ChrgBr")
                                            If oPayment.MON_ChargeMeDomestic Then
                                                If oPayment.MON_ChargeMeAbroad Then
                                                    writer.WriteString("DEBT")
                                                Else
                                                    If bIsSEPA Then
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
                                            writer.WriteEndElement() ' ChrgBr

                                            ' A non-empty intermediary bank BIC stops the export
                                            ' with error 15146.
                                            If Not EmptyString(oPayment.BANK_I_SWIFTCode) Then
                                                Err.Raise(15146, "WriteISO_20022Valvoro", "Intermediary bank: You're trying to create a sort of payment that is not yet tested in PelnoVik!" & vbCrLf & "Please contact Your dealer!")
                                                If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                    If Not Len(oPayment.BANK_I_SWIFTCode) = 8 And Not Len(oPayment.BANK_I_SWIFTCode) = 11 Then
                                                        AddToErrorArray("BANK_I_SWIFTCODE", LRS(15148, oPayment.BANK_I_SWIFTCode, Nothing, Nothing), "1")
                                                    End If
                                                End If
                                                writer.WriteStartElement("IntrmyAgt1")
                                                writer.WriteStartElement("FinInstnId")
                                                writer.WriteStartElement("BIC")
                                                writer.WriteString(Trim(oPayment.BANK_I_SWIFTCode))
                                                writer.WriteEndElement() ' BIC
                                                writer.WriteEndElement() ' FinInstnId
                                                writer.WriteEndElement() ' IntrmyAgt1
                                            End If

                                            ' An empty creditor account or PayType "160" makes the
                                            ' transaction a bank cheque, written without any
                                            ' CdtrAgt element.
                                            If EmptyString(oPayment.E_Account) Or oPayment.PayType = "160" Then
                                                writer.WriteStartElement("ChqInstr")
                                                writer.WriteStartElement("ChqTp")
                                                writer.WriteString("BCHQ")
                                                writer.WriteEndElement() ' ChqTp
                                                writer.WriteEndElement() ' ChqInstr
                                            Else
                                                ' For non-international payments from a Swedish own
                                                ' BIC, a creditor account that is not an IBAN is
                                                ' classified as bankgiro, plusgiro or bank account.
                                                ' The result is written back onto the payment
                                                ' object, which belongs to the caller's collection.
                                                If oPayment.PayType <> "I" And Mid(sOwnAccountSWIFTAddress, 5, 2) = "SE" Then
                                                    ' Not is applied bitwise to the integer status, so
                                                    ' only status -1 gives 0 and skips the block; 0 and
                                                    ' -2 both enter it.
                                                    If Not IsIBANNumber((oPayment.E_Account), False, False, "") Then
                                                        If Not EmptyString((oPayment.BANK_SWIFTCode)) Then
                                                            ' Here BANK_SWIFTCode is used as a marker:
                                                            ' "BANKGIRO" and "NDEASESS" are cleared after
                                                            ' setting the account type, so no BIC is written for
                                                            ' them in CdtrAgt.
                                                            Select Case oPayment.BANK_SWIFTCode
                                                                Case "BANKGIRO"
                                                                    oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro
                                                                    oPayment.BANK_BranchNo = "SESBA9900"
                                                                    oPayment.BANK_SWIFTCode = ""
                                                                Case "NDEASESS"
                                                                    oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro
                                                                    oPayment.E_Account = Trim(oPayment.E_Account)
                                                                    oPayment.BANK_BranchNo = "SESBA9960"
                                                                    oPayment.BANK_SWIFTCode = ""
                                                                Case Else
                                                                    oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount
                                                                    oPayment.E_Account = Trim(oPayment.E_Account)
                                                                    ' Any other BIC leaves BANK_SWIFTCode in place, and
                                                                    ' the first four account characters become the
                                                                    ' clearing part of the branch number.
                                                                    oPayment.BANK_BranchNo = "SESBA" & Left(oPayment.E_Account, 4)
                                                            End Select
                                                        Else
                                                            oPayment.E_Account = Trim(oPayment.E_Account)
                                                            ' Without a BIC, the account length decides: 7 or 8
                                                            ' characters is bankgiro, and 11 to 16 is a bank
                                                            ' account.
                                                            Select Case Len(oPayment.E_Account)
                                                                Case 7, 8
                                                                    oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro
                                                                    oPayment.BANK_BranchNo = "SESBA9900"
                                                                ' "123456789012" gives branch "SESBA1234" and
                                                                ' account "56789012", since the four clearing digits
                                                                ' are removed from the account.
                                                                Case 11 To 16
                                                                    oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount
                                                                    oPayment.BANK_BranchNo = "SESBA" & Left(oPayment.E_Account, 4)
                                                                    oPayment.E_Account = Mid(oPayment.E_Account, 5)
                                                                ' Any other length is logged as error 35024 above
                                                                ' NoControl. At NoControl the bankgiro branch is set
                                                                ' instead; both cases end as bankgiro.
                                                                Case Else
                                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                                        AddToErrorArray("E_Account", LRS(35024, oPayment.E_Account, Nothing, Nothing), "0")
                                                                    Else
                                                                        oPayment.BANK_BranchNo = "SESBA9900"
                                                                    End If
                                                                    oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro
                                                            End Select
                                                        End If
                                                    End If
                                                End If

                                                writer.WriteStartElement("CdtrAgt")
                                                writer.WriteStartElement("FinInstnId")
                                                ' In the LANVITIX_TEST test mode the creditor BIC is
                                                ' overwritten on the payment object itself.
                                                If sSpecial = "LANVITIX_TEST" And Not RunTime() Then
                                                    oPayment.BANK_SWIFTCode = "HANDFIHH"
                                                End If
                                                If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                                    writer.WriteStartElement("BIC")
                                                    writer.WriteString(Trim(oPayment.BANK_SWIFTCode))
                                                    writer.WriteEndElement()
                                                End If
                                                If Not EmptyString(oPayment.BANK_Name) Then
                                                    writer.WriteStartElement("Nm")
                                                    writer.WriteString(ValidateISO20022Characters(Trim(oPayment.BANK_Name), "BENEFICIARYBANKADDRESS1"))
                                                    writer.WriteEndElement()
                                                End If
                                                sTmp = ""
                                                ' Joins the three bank address fields with spaces
                                                ' only to test whether any address exists; the
                                                ' PstlAdr needs both address text and a country
                                                ' code.
                                                sTmp = Trim(oPayment.BANK_Adr1) & " " & Trim(oPayment.BANK_Adr2) & " " & Trim(oPayment.BANK_Adr3)
                                                If Not EmptyString(sTmp) And Not EmptyString(oPayment.BANK_CountryCode) Then
                                                    ' RearrangeBankAddress receives the payment and runs
                                                    ' before the BANK_Adr fields are read, so what gets
                                                    ' written is the state after that call.
                                                    bb_utils.RearrangeBankAddress(oPayment, True, False)
                                                    writer.WriteStartElement("PstlAdr")
                                                    If Not EmptyString(oPayment.BANK_Adr1) Then
                                                        writer.WriteStartElement("AdrLine")
                                                        writer.WriteString(ValidateISO20022Characters(oPayment.BANK_Adr1, "BENEFICIARYBANKADDRESS2"))
                                                        writer.WriteEndElement()
                                                    End If
                                                    If Not EmptyString(oPayment.BANK_Adr2) Then
                                                        writer.WriteStartElement("AdrLine")
                                                        writer.WriteString(ValidateISO20022Characters(oPayment.BANK_Adr2, "BENEFICIARYBANKADDRESS3"))
                                                        writer.WriteEndElement()
                                                    End If
                                                    If Not EmptyString(oPayment.BANK_Adr3) Then
                                                        writer.WriteStartElement("AdrLine")
                                                        writer.WriteString(ValidateISO20022Characters(oPayment.BANK_Adr3, "BENEFICIARYBANKADDRESS4"))
                                                        writer.WriteEndElement()
                                                    End If
                                                    If Not EmptyString(oPayment.BANK_CountryCode) Then
                                                        writer.WriteStartElement("Ctry")
                                                        writer.WriteString(oPayment.BANK_CountryCode)
                                                        writer.WriteEndElement()
                                                    End If
                                                    writer.WriteEndElement() ' PstlAdr
                                                End If
                                                writer.WriteEndElement() ' FinInstnId
                                                writer.WriteEndElement() ' CdtrAgt
                                            End If

                                            ' Cdtr is written only when there is a creditor name
                                            ' or organisation number; otherwise the transaction
                                            ' has no Cdtr element.
                                            If Not EmptyString(oPayment.E_Name) Or Not EmptyString(oPayment.e_OrgNo) Then
                                                bCreditorAddressOK = True
                                                ' A missing or non-two-letter country logs error
                                                ' 15149 and drops the address under TightControl.
                                                ' Otherwise a non-international payment takes the
                                                ' own BIC's country onto the payment. An
                                                ' international one drops the address, with the
                                                ' error logged only at NormalControl.
                                                If EmptyString(oPayment.E_CountryCode) Or Not Len(oPayment.E_CountryCode) = 2 Then
                                                    If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                        AddToErrorArray("E_COUNTRYCODE", LRS(15149, oPayment.E_Name, Nothing, Nothing), "1")
                                                        bCreditorAddressOK = False
                                                    Else
                                                        If oPayment.PayType <> "I" Then
                                                            oPayment.E_CountryCode = Mid(sOwnAccountSWIFTAddress, 5, 2)
                                                        Else
                                                            bCreditorAddressOK = False
                                                            If eControlLevel = BabelFiles.ControlLevel.NormalControl Then
                                                                AddToErrorArray("E_COUNTRYCODE", LRS(15149, oPayment.E_Name, Nothing, Nothing), "1")
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                                writer.WriteStartElement("Cdtr")
                                                If Not EmptyString(oPayment.E_Name) Then
                                                    writer.WriteStartElement("Nm")
                                                    writer.WriteString(ValidateISO20022Characters(oPayment.E_Name, "BENEFICIARYADDRESS1"))
                                                    writer.WriteEndElement()
                                                End If

                                                ' The PstlAdr needs at least one of Adr1, Adr2, Adr3
                                                ' or zip and a usable country; a city alone does not
                                                ' produce an address.
                                                If Not EmptyString(oPayment.E_Adr1 & oPayment.E_Adr2 & oPayment.E_Adr3 & oPayment.E_Zip) And bCreditorAddressOK Then
                                                    iAdrLineCounter = 0
                                                    writer.WriteStartElement("PstlAdr")
                                                    If Not EmptyString(oPayment.E_Adr1) Then
                                                        iAdrLineCounter = iAdrLineCounter + 1
                                                        writer.WriteStartElement("AdrLine")
                                                        writer.WriteString(ValidateISO20022Characters(oPayment.E_Adr1, "BENEFICIARYADDRESS2"))
                                                        writer.WriteEndElement()
                                                    End If
                                                    If Not EmptyString(oPayment.E_Adr2) Then
                                                        iAdrLineCounter = iAdrLineCounter + 1
                                                        writer.WriteStartElement("AdrLine")
                                                        writer.WriteString(ValidateISO20022Characters(oPayment.E_Adr2, "BENEFICIARYADDRESS3"))
                                                        writer.WriteEndElement()
                                                    End If
                                                    If Not EmptyString(oPayment.E_Adr3) Then
                                                        ' For DnBNOR_D, Adr3 is written only when fewer than
                                                        ' two lines came before it; otherwise it is left out
                                                        ' and error 15150 is logged.
                                                        If eBank = BabelFiles.Bank.DnBNOR_D Then
                                                            If iAdrLineCounter < 2 Then
                                                                writer.WriteStartElement("AdrLine")
                                                                writer.WriteString(ValidateISO20022Characters(oPayment.E_Adr3, "BENEFICIARYADDRESS4"))
                                                                writer.WriteEndElement()
                                                            Else
                                                                AddToErrorArray("BENEFICIARYADDRESS4", LRS(15150, oPayment.E_Name, Nothing, Nothing), "1")
                                                            End If
                                                        Else
                                                            writer.WriteStartElement("AdrLine")
                                                            writer.WriteString(ValidateISO20022Characters(oPayment.E_Adr3, "BENEFICIARYADDRESS4"))
                                                            writer.WriteEndElement()
                                                        End If
                                                    End If
                                                    If Not EmptyString(oPayment.E_Zip) Then
                                                        writer.WriteStartElement("PstCd")
                                                        writer.WriteString(oPayment.E_Zip)
                                                        writer.WriteEndElement()
                                                    End If
                                                    If Not EmptyString(oPayment.E_City) Then
                                                        writer.WriteStartElement("TwnNm")
                                                        writer.WriteString(ValidateISO20022Characters(oPayment.E_City, ""))
                                                        writer.WriteEndElement()
                                                    End If
                                                    If Not EmptyString(oPayment.E_CountryCode) Then
                                                        writer.WriteStartElement("Ctry")
                                                        writer.WriteString(oPayment.E_CountryCode)
                                                        writer.WriteEndElement()
                                                    End If
                                                    writer.WriteEndElement() ' PstlAdr
                                                End If

                                                If Not EmptyString(oPayment.e_OrgNo) Then
                                                    writer.WriteStartElement("Id")
                                                    ' Payment types "S" and "M" carry the creditor
                                                    ' number as a social security number under PrvtId;
                                                    ' all others carry it trimmed as a tax id under
                                                    ' OrgId.
                                                    If oPayment.PayType = "S" Or oPayment.PayType = "M" Then
                                                        writer.WriteStartElement("PrvtId")
                                                        writer.WriteStartElement("SclSctyNb")
                                                        writer.WriteString(oPayment.e_OrgNo)
                                                        writer.WriteEndElement() ' SclSctyNb
                                                        writer.WriteEndElement() ' PrvtId
                                                    Else
                                                        writer.WriteStartElement("OrgId")
                                                        writer.WriteStartElement("TaxIdNb")
                                                        writer.WriteString(Trim(oPayment.e_OrgNo))
                                                        writer.WriteEndElement() ' TaxIdNb
                                                        writer.WriteEndElement() ' OrgId
                                                    End If
                                                    writer.WriteEndElement() ' Id
                                                End If
                                                writer.WriteEndElement() ' Cdtr
                                            End If

                                            If Not EmptyString(oPayment.E_Account) Then
                                                bBBAN = False
                                                bIBAN = False
                                                sTmp = ""
                                                ' For a SEPA payment the creditor account is always
                                                ' written as IBAN. A value that IsIBANNumber does
                                                ' not confirm as TristateTrue is only logged as
                                                ' error 15151 above NoControl.
                                                If bb_utils.IsSEPAPayment(oPayment, sOwnAccountSWIFTAddress, True, False) Then
                                                    If Not IsIBANNumber(oPayment.E_Account, True, False, sTmp) = Scripting.Tristate.TristateTrue Then
                                                        If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                            AddToErrorArray("E_ACCOUNT", LRS(15151, oPayment.E_Account, Nothing, Nothing), "1")
                                                        End If
                                                    End If
                                                    bIBAN = True
                                                Else
                                                    ' Outside SEPA the account is written as BBAN only
                                                    ' when IsIBANNumber returns TristateFalse; every
                                                    ' other status, -2 included, writes it as IBAN.
                                                    If IsIBANNumber(oPayment.E_Account, True, False, sTmp) = Scripting.Tristate.TristateFalse Then
                                                        bBBAN = True
                                                    Else
                                                        bIBAN = True
                                                    End If
                                                End If

                                                writer.WriteStartElement("CdtrAcct")
                                                writer.WriteStartElement("Id")
                                                If bIBAN Then
                                                    writer.WriteStartElement("IBAN")
                                                    writer.WriteString(Trim(oPayment.E_Account))
                                                    writer.WriteEndElement()
                                                ElseIf bBBAN Then
                                                    writer.WriteStartElement("BBAN")
                                                    writer.WriteString(Trim(oPayment.E_Account))
                                                    writer.WriteEndElement()
                                                End If
                                                writer.WriteEndElement() ' Id
                                                writer.WriteEndElement() ' CdtrAcct
                                            End If

                                            ' Regulatory reporting is written only for
                                            ' international payments from a Norwegian own BIC.
                                            If Mid(sOwnAccountSWIFTAddress, 5, 2) = "NO" And oPayment.PayType = "I" Then
                                                bStateBankFound = False
                                                sStateBankCode = ""
                                                sStateBankText = ""
                                                ' Stops at the first invoice that has a state bank
                                                ' code or text, so code and text always come from
                                                ' the same invoice, and a missing half stays empty.
                                                For Each oInvoice In oPayment.Invoices
                                                    If Not EmptyString(oInvoice.STATEBANK_Code) Then
                                                        sStateBankCode = Trim(oInvoice.STATEBANK_Code)
                                                        bStateBankFound = True
                                                    End If
                                                    If Not EmptyString(oInvoice.STATEBANK_Text) Then
                                                        sStateBankText = Trim(oInvoice.STATEBANK_Text)
                                                        bStateBankFound = True
                                                    End If
                                                    If bStateBankFound Then
                                                        Exit For
                                                    End If
                                                Next oInvoice

                                                If Not bStateBankFound Then
                                                    ' The profile default for this format is read once
                                                    ' per call. A CodeNB of -1 or an empty ExplanationNB
                                                    ' means no default, and the empty values then
                                                    ' suppress RgltryRptg.
                                                    If Not bDefinedStateBank Then
                                                        If oPayment.VB_ProfileInUse Then
                                                            If Not EmptyString(oPayment.VB_Profile.FileSetups(iVB_Format_ID).ExplanationNB) Then
                                                                If Not oPayment.VB_Profile.FileSetups(iVB_Format_ID).CodeNB = -1 Then
                                                                    sDefaultStateBankCode = CStr(oPayment.VB_Profile.FileSetups(iVB_Format_ID).CodeNB)
                                                                    sDefaultStateBankText = oPayment.VB_Profile.FileSetups(iVB_Format_ID).ExplanationNB
                                                                    bDefinedStateBank = True
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                    sStateBankCode = sDefaultStateBankCode
                                                    sStateBankText = sDefaultStateBankText
                                                End If

                                                If Not EmptyString(sStateBankCode) Or Not EmptyString(sStateBankText) Then
                                                    writer.WriteStartElement("RgltryRptg")
                                                    writer.WriteStartElement("RgltryDtls")
                                                    If Not EmptyString(sStateBankCode) Then
                                                        writer.WriteStartElement("Cd")
                                                        writer.WriteString(Trim(sStateBankCode))
                                                        writer.WriteEndElement()
                                                    End If
                                                    If Not EmptyString(sStateBankText) Then
                                                        writer.WriteStartElement("Inf")
                                                        ' The regulatory text is cleaned, cut to 35
                                                        ' characters and then trimmed.
                                                        writer.WriteString(Trim(Left(ValidateISO20022Characters(sStateBankText, "INVOICE_STATEBANK_TEXT"), 35)))
                                                        writer.WriteEndElement()
                                                    End If
                                                    writer.WriteEndElement() ' RgltryDtls
                                                    writer.WriteEndElement() ' RgltryRptg
                                                End If
                                            End If

                                            ' PayCode 300 to 303 marks a structured payment; only
                                            ' together with PayType "D" does it produce structured
                                            ' remittance.
                                            If oPayment.PayCode > 299 And oPayment.PayCode < 304 Then
                                                bStructuredPayment = True
                                            Else
                                                bStructuredPayment = False
                                            End If

                                            sFreetext = ""
                                            If bStructuredPayment And oPayment.PayType = "D" Then
                                                ' More than nine invoices are logged as error 15152
                                                ' above NoControl, but every invoice is still
                                                ' processed.
                                                If oPayment.Invoices.Count > 9 Then
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        AddToErrorArray("INFOTOBENEFICIARY", LRS(15152, oPayment.E_Name, CStr(9), Nothing), "1")
                                                    End If
                                                End If

                                                writer.WriteStartElement("RmtInf")
                                                ' Structured remittance is only produced when
                                                ' sSpecial is LANVITIX_TEST. Otherwise the export
                                                ' stops here with error 15146.
                                                If sSpecial <> "LANVITIX_TEST" Then
                                                    Err.Raise(15146, "WriteISO_20022SEB", "Currency: You've trying to create a structured payment. This is not yet implementeded in PelnoVik!" & vbCrLf & "Please contact Your dealer!")
                                                Else
                                                    ' Structured remittance is supported only for
                                                    ' Finnish own BICs; any other country stops the
                                                    ' export with error 15146.
                                                    If Mid(sOwnAccountSWIFTAddress, 5, 2) = "FI" Then
                                                        For Each oInvoice In oPayment.Invoices
                                                            writer.WriteStartElement("Strd")

                                                            writer.WriteStartElement("RfrdDocInf")
                                                            writer.WriteStartElement("RfrdDocTp")
                                                            writer.WriteStartElement("Cd")
                                                            ' The small negative threshold treats zero and
                                                            ' rounding noise as an invoice (CINV, RmtdAmt); only
                                                            ' truly negative amounts become credit notes (CREN,
                                                            ' CdtNoteAmt).
                                                            If oInvoice.MON_InvoiceAmount > -0.0000000001 Then
                                                                writer.WriteString("CINV")
                                                            Else
                                                                writer.WriteString("CREN")
                                                            End If
                                                            writer.WriteEndElement() ' Cd
                                                            writer.WriteEndElement() ' RfrdDocTp
                                                            writer.WriteEndElement() ' RfrdDocInf

                                                            writer.WriteStartElement("RfrdDocAmt")
                                                            If oInvoice.MON_InvoiceAmount > -0.0000000001 Then
                                                                writer.WriteStartElement("RmtdAmt")
                                                            Else
                                                                writer.WriteStartElement("CdtNoteAmt")
                                                            End If
                                                            ' The invoice line uses the same currency as
                                                            ' InstdAmt: the transfer currency, or the invoice
                                                            ' currency when the transfer currency is empty.
                                                            writer.WriteStartAttribute("Ccy")
                                                            If EmptyString(oPayment.MON_TransferCurrency) Then
                                                                writer.WriteValue(oPayment.MON_InvoiceCurrency)
                                                            Else
                                                                writer.WriteValue(oPayment.MON_TransferCurrency)
                                                            End If
                                                            writer.WriteEndAttribute()
                                                            writer.WriteString(ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", "."))
                                                            writer.WriteEndElement() ' RmtdAmt / CdtNoteAmt
                                                            writer.WriteEndElement() ' RfrdDocAmt

                                                            ' A non-empty Unique_Id is sent as a structured
                                                            ' creditor reference of type SCOR.
                                                            If Not EmptyString(oInvoice.Unique_Id) Then
                                                                writer.WriteStartElement("CdtrRefInf")
                                                                writer.WriteStartElement("CdtrRefTp")
                                                                writer.WriteStartElement("Cd")
                                                                writer.WriteString("SCOR")
                                                                writer.WriteEndElement() ' Cd
                                                                writer.WriteEndElement() ' CdtrRefTp
                                                                writer.WriteStartElement("CdtrRef")
                                                                writer.WriteString(Trim(oInvoice.Unique_Id))
                                                                writer.WriteEndElement() ' CdtrRef
                                                                writer.WriteEndElement() ' CdtrRefInf
                                                            End If

                                                            ' Reset per invoice so each Strd block carries only
                                                            ' its own invoice text. The first freetext line gets
                                                            ' the LRS 35002 prefix with the amount formatted
                                                            ' with a comma.
                                                            sFreetext = ""
                                                            For Each oFreetext In oInvoice.Freetexts
                                                                If oFreetext.Index = 1 Then
                                                                    sFreetext = sFreetext & " " & LRS(35002, ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ","), Nothing, Nothing) & oFreetext.Text
                                                                Else
                                                                    sFreetext = sFreetext & oFreetext.Text
                                                                End If
                                                            Next oFreetext

                                                            ' Over 140 characters is logged as error 15153 under
                                                            ' TightControl and cut to 140 under NormalControl;
                                                            ' at any other level the text is left unchanged.
                                                            iMaxVarLen = 140
                                                            If Len(sFreetext) > iMaxVarLen Then
                                                                If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                    AddToErrorArray("INFOTOBENEFICIARY", LRS(15153, iMaxVarLen.ToString, Len(sFreetext).ToString, oPayment.E_Name), "1")
                                                                ElseIf eControlLevel = BabelFiles.ControlLevel.NormalControl Then
                                                                    sFreetext = Left(sFreetext, iMaxVarLen)
                                                                End If
                                                            End If
                                                            ' When RunTime() returns False the remittance text
                                                            ' is replaced with a fixed test text before
                                                            ' validation.
                                                            If Not RunTime() Then
                                                                sFreetext = "TEST - Is this OK"
                                                            End If
                                                            sFreetext = ValidateISO20022Characters(sFreetext, "INFOTOBENEFICIARY")
                                                            If Not EmptyString(sFreetext) Then
                                                                writer.WriteStartElement("AddtlRmtInf")
                                                                writer.WriteString(sFreetext)
                                                                writer.WriteEndElement()
                                                            End If

                                                            writer.WriteEndElement() ' Strd
                                                        Next oInvoice
                                                    Else
                                                        Err.Raise(15146, "WriteISO_20022SEB", "Currency: You've trying to create a structured payment." & vbCrLf & "Only structured payments from finnish accounts are implemented in PelnoVik!" & vbCrLf & "Please contact Your dealer!")
                                                    End If
                                                End If
                                                writer.WriteEndElement() ' RmtInf
                                            Else
                                                ' With several invoices, each invoice's first
                                                ' freetext line is prefixed with its amount through
                                                ' LRS 35002, and the leading space of the first
                                                ' prefix is then trimmed. A single invoice's lines
                                                ' are simply concatenated.
                                                If oPayment.Invoices.Count > 1 Then
                                                    For Each oInvoice In oPayment.Invoices
                                                        For Each oFreetext In oInvoice.Freetexts
                                                            If oFreetext.Index = 1 Then
                                                                sFreetext = sFreetext & " " & LRS(35002, ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ","), Nothing, Nothing) & oFreetext.Text
                                                            Else
                                                                sFreetext = sFreetext & oFreetext.Text
                                                            End If
                                                        Next oFreetext
                                                    Next oInvoice
                                                    sFreetext = LTrim(sFreetext)
                                                Else
                                                    For Each oInvoice In oPayment.Invoices
                                                        For Each oFreetext In oInvoice.Freetexts
                                                            sFreetext = sFreetext & oFreetext.Text
                                                        Next oFreetext
                                                    Next oInvoice
                                                End If

                                                ' International payments leave room for the
                                                ' EndToEndId in the 140-character budget: a
                                                ' 35-character EndToEndId leaves 105 characters of
                                                ' free text.
                                                If oPayment.PayType = "I" Then
                                                    iMaxVarLen = 140 - Len(sEndToEndId)
                                                Else
                                                    iMaxVarLen = 140
                                                End If
                                                ' Under TightControl an overlong text is logged as
                                                ' error 15153, under NormalControl it is cut to the
                                                ' budget, and at other levels it is passed on
                                                ' unchanged.
                                                If Len(sFreetext) > iMaxVarLen Then
                                                    If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                        AddToErrorArray("INFOTOBENEFICIARY", LRS(15153, iMaxVarLen.ToString, Len(sFreetext).ToString, oPayment.E_Name), "1")
                                                    ElseIf eControlLevel = BabelFiles.ControlLevel.NormalControl Then
                                                        sFreetext = Left(sFreetext, iMaxVarLen)
                                                    End If
                                                End If
                                                sFreetext = ValidateISO20022Characters(sFreetext, "INFOTOBENEFICIARY")

                                                ' Ustrd is written even when the free text is empty
                                                ' after trimming.
                                                writer.WriteStartElement("RmtInf")
                                                writer.WriteStartElement("Ustrd")
                                                writer.WriteString(Trim(sFreetext))
                                                writer.WriteEndElement() ' Ustrd
                                                writer.WriteEndElement() ' RmtInf
                                            End If

                                            writer.WriteEndElement() ' CdtTrfTxInf

                                            ' Flagging the payment stops later grouping passes,
                                            ' batches and calls from writing it again, and lets
                                            ' AllPaymentsMarkedAsExported end the pass loop.
                                            oPayment.Exported = True
                                        End If
                                    Next oPayment

                                    ' Clearing the marks lets the next pass mark the next group of
                                    ' identical payments in this batch.
                                    oGrouping.RemoveSpecialMark()
                                    If oGrouping.AllPaymentsMarkedAsExported Then
                                        Exit For
                                    End If
                                Next lcount
                            End If
                        Next oBatch
                    End If
                Next oBabel
                ' The last PmtInf is never closed inside the loops, because no later block follows
                ' it; it is closed here only if one was opened.
                If bPaymentsWritten Then
                    writer.WriteEndElement()  ' PmtInf
                End If

                ' Closing the writer pushes all written elements into xmlRoot, which must happen
                ' before the DOM lookups below.
                writer.Close()
            End Using

            'Add extra attributes to the Document element
            sNamespace = "urn:iso:std:iso:20022:tech:xsd:pain.001.001.02"
            ' The default namespace is added only as an attribute after writing. The elements
            ' themselves have no namespace URI, which is why the unprefixed XPath paths below
            ' still match them.
            xmlNewChild.SetAttribute("xmlns", sNamespace)

            sNamespace = "http://www.w3.org/2001/XMLSchema-instance"
            xmlNewChild.SetAttribute("xmlns:xsi", sNamespace)
            ' The schemaLocation attribute is created in the XML Schema instance namespace
            ' declared just above, pointing the pain.001.001.02 namespace at its XSD file name.
            xmlNewChild.SetAttribute("schemaLocation", sNamespace, "urn:iso:std:iso:20022:tech:xsd:pain.001.001.02 pain.001.001.02.xsd")

            xmlNode = xmlDOc.SelectSingleNode("/Document/pain.001.001.02/GrpHdr")
            ' The totals are inserted before Grpg, or before InitgPty when Grpg is missing, so
            ' they follow MsgId, CreDtTm and BtchBookg.
            xmlSettings = xmlDOc.SelectSingleNode("/Document/pain.001.001.02/GrpHdr/Grpg")
            If xmlSettings Is Nothing Then
                xmlSettings = xmlDOc.SelectSingleNode("/Document/pain.001.001.02/GrpHdr/InitgPty")
            End If

            ' Without a GrpHdr, meaning nothing was written, no totals are added. Inserting
            ' NbOfTxs and then CtrlSum before the same node keeps them in that order; three
            ' transactions give NbOfTxs "3".
            If Not xmlNode Is Nothing Then
                xmlC = xmlDOc.CreateElement("NbOfTxs")
                xmlC.InnerText = nNoOfTxs.ToString
                xmlNode.InsertBefore(xmlC, xmlSettings)

                xmlC = xmlDOc.CreateElement("CtrlSum")
                xmlC.InnerText = ConvertFromAmountToString(nCtrlSum, "", ".")
                xmlNode.InsertBefore(xmlC, xmlSettings)
            End If

            xmlNode = Nothing
            xmlSettings = Nothing
            xmlC = Nothing

            xmlNewChild = Nothing
            xmlRoot = Nothing

            ' The file is always saved first, even with no payments, and removed afterwards in
            ' that case.
            xmlDOc.Save(sFILE_Name)
            xmlDOc = Nothing


            If Not bPaymentsWritten Then
                ' Delete the file
                oFs = New Scripting.FileSystemObject
                ' Without any written payment the saved file is deleted, so the caller finds no
                ' output file.
                oFs.DeleteFile(sFILE_Name, True)
            Else
                ' Validate against XSD Schema
                oFs = New Scripting.FileSystemObject
                ' When RunTime() is True the schema is looked up in the Mapping subfolder,
                ' otherwise in the application folder. Validation is skipped if the schema file is
                ' absent or the control level is NoControl.
                If RunTime() Then
                    If oFs.FileExists(My.Application.Info.DirectoryPath & "\Mapping\pain.001.001.02_Valvoro.xsd") Then
                        ' Validate new XML-file against schema
                        If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                            XMLValidate(My.Application.Info.DirectoryPath & "\Mapping\pain.001.001.02_Valvoro.xsd", "urn:iso:std:iso:20022:tech:xsd:pain.001.001.02", sFILE_Name, False, Nothing)
                        End If
                    End If
                Else
                    If oFs.FileExists(My.Application.Info.DirectoryPath & "\pain.001.001.02_Valvoro.xsd") Then
                        ' Validate new XML-file against schema
                        If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                            XMLValidate(My.Application.Info.DirectoryPath & "\pain.001.001.02_Valvoro.xsd", "urn:iso:std:iso:20022:tech:xsd:pain.001.001.02", sFILE_Name, False, Nothing)
                        End If
                    End If
                End If
                ' Validation errors and warnings are treated alike: both join the collected
                ' aValidationError texts and throw error 35074 above NoControl.
                If bValidationErrorExists Then
                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                        For Each sTmp In aValidationError
                            sErrorString = sErrorString & sTmp & vbCrLf
                        Next sTmp
                        Throw New System.Exception(LRS(35074, sErrorString, Nothing, Nothing))
                    End If
                ElseIf bValidationWarningExists Then
                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                        For Each sTmp In aValidationError
                            sErrorString = sErrorString & sTmp & vbCrLf
                        Next sTmp
                        Throw New System.Exception(LRS(35074, sErrorString, Nothing, Nothing))
                    End If
                End If
            End If

            If Not oGrouping Is Nothing Then
                oGrouping = Nothing
            End If

        Catch ex As Exception
            ' Drops the local references before rethrowing; the new exception keeps only the
            ' original message, prefixed with the function name.
            If Not xmlNode Is Nothing Then
                xmlNode = Nothing
            End If
            If Not xmlSettings Is Nothing Then
                xmlSettings = Nothing
            End If
            If Not xmlC Is Nothing Then
                xmlC = Nothing
            End If
            If Not xmlNewChild Is Nothing Then
                xmlNewChild = Nothing
            End If
            If Not xmlRoot Is Nothing Then
                xmlRoot = Nothing
            End If
            If Not xmlDOc Is Nothing Then
                xmlDOc = Nothing
            End If
            If Not oGrouping Is Nothing Then
                oGrouping = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

            Throw New System.Exception("Function: WriteISO_20022Valvoro" & vbCrLf & ex.Message)
        Finally
            ' Runs on success and failure alike and releases the same references again.
            If Not xmlNode Is Nothing Then
                xmlNode = Nothing
            End If
            If Not xmlSettings Is Nothing Then
                xmlSettings = Nothing
            End If
            If Not xmlC Is Nothing Then
                xmlC = Nothing
            End If
            If Not xmlNewChild Is Nothing Then
                xmlNewChild = Nothing
            End If
            If Not xmlRoot Is Nothing Then
                xmlRoot = Nothing
            End If
            If Not xmlDOc Is Nothing Then
                xmlDOc = Nothing
            End If
            If Not oGrouping Is Nothing Then
                oGrouping = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try
        ' Reaching this line means success; every failure inside the Try has already left as an
        ' exception, so False is never returned.
        Return True 'WriteISO_20022Valvoro

    End Function

End Module
