' Reads one ISO 20022 pain.001 credit transfer node into this Payment and builds its Invoice
' children from the remittance blocks. Header data such as references, amount, currency, creditor
' bank, creditor name, address and account come from the XML. Account, pay type, dates and pay
' code come from oCargo. Remittance handling takes one of three paths: no RmtInf gives a single
' invoice with the payment amount, any Strd block hands every Strd to
' Invoice.ReadPain001_Structured or ReadPain001_D365_SemiStructured, and otherwise each RmtInf
' goes to Invoice.ReadPain001. Afterwards empty invoice references are filled from the payment,
' and regulatory reporting values are copied onto those invoices. With Option Compare Text, every
' string comparison in the file ignores case, including "NONREF", "NULL", the Special values and
' the Select Case labels.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment

    'Local variables to hold PropertyValues
    'XNET 18.08.2011- Adding- Beginning
    'XNET 23.09.2011- Adding- begin
    'XNET 23.09.2011- Adding- end

    ' Added 06.08.2010

    'Added 30.12.2015 7

    'added 22.10.2020

    Friend Function ReadPain001(ByRef nodPayment As System.Xml.XmlNode, ByRef nsMgr As System.Xml.XmlNamespaceManager, ByRef sFileNameIn As String, ByVal sBatchCounter As String) As Boolean


        Dim nodes As System.Xml.XmlNodeList
        Dim nodesGroupOfLines As System.Xml.XmlNodeList
        Dim nodesGroupOfInvoices As System.Xml.XmlNodeList
        Dim nodeDetailsLine As System.Xml.XmlNode
        Dim nodeDetailsGroupOfLines As System.Xml.XmlNode
        Dim nodeDetailsGroupOfInvoices As System.Xml.XmlNode
        Dim oInvoice As Invoice
        Dim sAccountNo As String
        Dim sTmp As String
        Dim sLine As String
        Dim nAmount As Double
        Dim sSpecial As String
        Dim sLastFreetext As String
        Dim dtmDate As Date
        Dim nCounter As Double
        Dim i As Double
        Dim bCreditInvoice As Boolean
        Dim bIncludeRef As Boolean
        Dim sREFFromCargo As String
        Dim sOwnRef As String
        Dim sGetSpecial As String
        Dim bRemoveTrailingZeros As Boolean
        Dim nNoOfInvoices As Integer
        Dim nCounterOfDetailLines As Integer
        Dim bReturnValue As Boolean = True
        Dim bForeignAccount As Boolean
        Dim bMultiPaymentNoRef As Boolean

        Dim bUniqueReferences As Boolean
        Dim oTempInvoice As Invoice
        Dim k As Double
        Dim iCounter As Long
        Dim nInvoiceAmount As Double
        Dim l As Long
        Dim oFreetext As Freetext
        Dim oNewFreetext As Freetext
        Dim sTmp2, sTmp3 As String
        Dim bStructured As Boolean
        Dim sStructuredRemittanceInfo As String
        Dim bPelnoVikStructured As Boolean
        Dim sTagName As String
        Dim sXMLCcy As String
        Dim lNegativeTo As Long

        Dim nodDocument As System.Xml.XmlNode
        Dim nodCtry As System.Xml.XmlNode
        Dim nodTxId As System.Xml.XmlNode
        Dim nodBICOrBEI As System.Xml.XmlNode
        Dim nodOrgnlTxId As System.Xml.XmlNode
        Dim nodInstdAmt As System.Xml.XmlNode
        Dim nodTxAmt As System.Xml.XmlNode
        Dim nodRltdPties As System.Xml.XmlNode
        Dim nodChildDebtor As System.Xml.XmlNode
        Dim nodPstlAdr As System.Xml.XmlNode
        Dim nodDbtrAcct As System.Xml.XmlNode
        Dim nodRmtInf As System.Xml.XmlNode

        Dim nodChild As System.Xml.XmlNode
        Dim nodChildren As System.Xml.XmlNodeList

        Try

            ' Create Payment elements
            'XNET 23.09.2011 Next Line is added
            sI_Account = oCargo.I_Account
            ' Kept as a local copy so the context text built for invoice readers and error
            ' messages can show the account.
            sAccountNo = sI_Account

            ' Double check the PayType
            sPayType = oCargo.PayType
            'XNET 30.03.2011 - 3 New Lines

            sREF_Own = GetInnerText(nodPayment, "ISO:PmtId/ISO:InstrId", nsMgr)

            ' "NONREF" (any case, because of Option Compare Text) means no end-to-end id, so it is
            ' stored as an empty string.
            sREF_EndToEnd = GetInnerText(nodPayment, "ISO:PmtId/ISO:EndToEndId", nsMgr)
            ' changed from Left 30
            If sREF_EndToEnd = "NONREF" Then
                sREF_EndToEnd = ""
            End If
            ' The InstrId from the XML wins, and the cargo reference is only a fallback when
            ' InstrId is empty.
            If EmptyString(sREF_Own) Then
                sREF_Own = oCargo.REF
            End If
            ' The parsed instructed amount becomes both invoice and transferred amount, and its
            ' Ccy attribute becomes both currencies, so no currency conversion is assumed.
            sTmp = GetInnerText(nodPayment, "ISO:Amt/ISO:InstdAmt", nsMgr)
            'XNET 06.08.2010 - New Code
            nMON_InvoiceAmount = CDbl(ConvertToAmount(sTmp, "", ".", True, False))
            nMON_TransferredAmount = nMON_InvoiceAmount
            ' If Amt/InstdAmt is missing, SelectSingleNode returns Nothing and reading Attributes
            ' throws. The catch block then wraps that error.
            sMON_InvoiceCurrency = nodPayment.SelectSingleNode("ISO:Amt/ISO:InstdAmt", nsMgr).Attributes.GetNamedItem("Ccy").Value

            sMON_TransferCurrency = sMON_InvoiceCurrency
            'End of code 6 August 2010

            ' changed 30.01.2015 - network
            sBANK_SWIFTCode = GetInnerText(nodPayment, "ISO:CdtrAgt/ISO:FinInstnId/ISO:BIC", nsMgr)
            ' Only for this Special value, a literal "NULL" BIC is replaced by a fixed placeholder
            ' BIC so the country-code step below still gets a value.
            If oCargo.Special = "PELDEVIO_TORROLIX" Then
                If sBANK_SWIFTCode = "NULL" Then
                    sBANK_SWIFTCode = "XXXXDKXXXXX"
                End If
            End If
            'changed 16.12.2014 to get BIC even when the dash is missing in BIC-code
            If Not EmptyString(sBANK_SWIFTCode) Then
                ' Characters 5-6 of a BIC are its ISO country code, so "DEUTDEFF" gives "DE".
                sBANK_CountryCode = Mid(sBANK_SWIFTCode, 5, 2)
            End If

            ' When there is no BIC, the country falls back to the creditor agent's postal country.
            ' If that node is absent too, the field keeps whatever value it already had.
            If EmptyString(sBANK_CountryCode) Then
                sBANK_CountryCode = GetInnerText(nodPayment, "ISO:CdtrAgt/ISO:FinInstnId/ISO:PstlAdr/ISO:Ctry", nsMgr)
            End If

            ' XNET 01.02.2013 - new block
            sBANK_BranchNo = GetInnerText(nodPayment, "ISO:CdtrAgt/ISO:FinInstnId/ISO:ClrSysMmbId/ISO:MmbId", nsMgr)
            ' A clearing member id only sets the branch type when no BIC was given. Countries not
            ' listed leave eBANK_BranchType unchanged.
            If EmptyString(sBANK_SWIFTCode) And Not EmptyString(sBANK_BranchNo) Then
                Select Case sBANK_CountryCode
                    Case "US"
                        eBANK_BranchType = BabelFiles.BankBranchType.Fedwire    'Added 7 Jan 2019
                    Case "GB"
                        eBANK_BranchType = BabelFiles.BankBranchType.SortCode    'Added 30 Jan 2019
                    Case "DE"
                        eBANK_BranchType = BabelFiles.BankBranchType.Bankleitzahl    'Added 30 Jan 2019
                    Case "CA"
                        eBANK_BranchType = BabelFiles.BankBranchType.CC    'Added 30 Jan 2019
                    Case "AT"
                        eBANK_BranchType = BabelFiles.BankBranchType.Bankleitzahl_Austria    'Added 30 Jan 2019
                    Case "ZA"
                        eBANK_BranchType = BabelFiles.BankBranchType.ZASortCode    'Added 30 Jan 2019
                    Case "AU"
                        eBANK_BranchType = BabelFiles.BankBranchType.BSB    'Added 30 Jan 2019
                End Select
            End If

            sE_Name = GetInnerText(nodPayment, "ISO:Cdtr/ISO:Nm", nsMgr)

            ' Name and address
            nodChildren = nodPayment.SelectNodes("ISO:Cdtr/ISO:PstlAdr/child::*", nsMgr)
            ' Each child of Cdtr/PstlAdr is matched by element name. AdrLine entries fill Adr1,
            ' Adr2 and Adr3 in order, and any after the third are dropped. StrtNm always
            ' overwrites Adr1, so with AdrLine "A" followed by StrtNm "S", Adr1 ends as "S".
            If Not nodChildren Is Nothing Then
                For Each nodChild In nodChildren
                    Select Case nodChild.Name
                        Case "Ctry"
                            sE_CountryCode = nodChild.InnerText
                        Case "AdrLine"
                            If EmptyString(sE_Adr1) Then
                                sE_Adr1 = nodChild.InnerText
                            ElseIf EmptyString(sE_Adr2) Then
                                sE_Adr2 = nodChild.InnerText
                            ElseIf EmptyString(sE_Adr3) Then 'Two addresslines plus city
                                sE_Adr3 = nodChild.InnerText
                            End If
                        Case "StrtNm"
                            sE_Adr1 = nodChild.InnerText
                        Case "PstCd"
                            sE_Zip = nodChild.InnerText
                        Case "TwnNm"
                            sE_City = nodChild.InnerText
                        ' We dont care about the rest !
                    End Select
                Next nodChild
            End If

            ' A private Othr/Id is stored as the social security number only when its scheme code
            ' is SOSE. Any other scheme is ignored.
            nodChild = nodPayment.SelectSingleNode("ISO:Cdtr/ISO:Id/ISO:PrvtId/ISO:Othr/ISO:Id", nsMgr)
            'XNET 18.08.2011- Adding- Beginning
            If Not nodChild Is Nothing Then
                sTmp = GetInnerText(nodPayment, "ISO:Cdtr/ISO:Id/ISO:PrvtId/ISO:Othr/ISO:SchmeNm/ISO:Cd", nsMgr)
                'XNET - 19.01.2015
                Select Case sTmp
                    Case "SOSE"
                        sE_Social_Security_Number = nodChild.InnerText
                        'XNET - 19.01.2015
                    Case Else

                End Select

            End If
            'XNET 18.08.2011- Adding- End

            ' Look for IBAN first, then for othr/id.

            sE_Account = GetInnerText(nodPayment, "ISO:CdtrAcct/ISO:Id/ISO:IBAN", nsMgr)
            ' An IBAN is preferred, and the generic Othr/Id account is read only when no IBAN is
            ' present.
            If EmptyString(sE_Account) Then
                sE_Account = GetInnerText(nodPayment, "ISO:CdtrAcct/ISO:Id/ISO:Othr/ISO:Id", nsMgr)
            End If

            sText_E_Statement = GetInnerText(nodPayment, "ISO:Purp/ISO:Prtry", nsMgr)
            sBANK_I_SWIFTCode = oCargo.BANK_I_SWIFTCode

            ' Payment and value dates both come from the cargo date, not from the XML.
            dDate_Payment = StringToDate(oCargo.DATE_Payment)
            dDATE_Value = dDate_Payment

            ' 22.08.17 added the following IF
            If oCargo.Special = "BRIRETROINDUSTRI" Then  'OBSOpayment.BANK_CountryCode replcace by oCargo.BANK_I_SWIFTCode
                ' For this Special value, the pay type is derived by comparing countries. If the
                ' debtor bank BIC's country (characters 5-6) equals the creditor bank country, the
                ' type is "D", otherwise "I".
                If Mid$(oCargo.BANK_I_SWIFTCode, 5, 2) = sBANK_CountryCode Then
                    sPayType = "D"
                Else
                    sPayType = "I"
                End If
            End If

            sPayCode = oCargo.PayCode

            'Handle remittance information blocks
            'If there are no blocks, add empty invoice.
            nodes = nodPayment.SelectNodes("ISO:RmtInf", nsMgr)

            ' Without any RmtInf block the payment still gets exactly one invoice, and that
            ' invoice carries the full payment amount.
            If nodes.Count = 0 Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                If VB_ProfileInUse Then
                    oInvoice.VB_Profile = oProfile
                End If
                oInvoice.Cargo = oCargo
                'Added 30.12.2015
                oInvoice.ImportFormat = iImportFormat
                oInvoice.StatusCode = sStatusCode
                'XNET 06.08.2010 - Next lines
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_TransferredAmount

            Else
                ' One Strd anywhere under any RmtInf sends the whole payment down the structured
                ' path. In that path, Ustrd nodes are only passed along as nodesGroupOfInvoices.
                bStructured = False
                nodDocument = nodPayment.SelectSingleNode("ISO:RmtInf/ISO:Strd", nsMgr)
                If Not nodDocument Is Nothing Then
                    bStructured = True
                Else
                    nodDocument = nodPayment.SelectSingleNode("ISO:RmtInf/ISO:Ustrd", nsMgr)
                End If
                If bStructured Then
                    ' Each Strd under each RmtInf gets its own invoice, so two RmtInf blocks with
                    ' two Strd each give four invoices. An RmtInf with only Ustrd adds none here.
                    For Each nodDocument In nodes
                        nodesGroupOfLines = nodDocument.SelectNodes("ISO:Strd", nsMgr)
                        nodesGroupOfInvoices = nodDocument.SelectNodes("ISO:Ustrd", nsMgr)
                        For Each nodeDetailsGroupOfLines In nodesGroupOfLines

                            oInvoice = oInvoices.Add("")
                            oInvoice.objFile = oFile
                            If bProfileInUse Then
                                oInvoice.VB_Profile = oProfile
                            End If
                            oInvoice.Cargo = oCargo
                            'Added 30.12.2015
                            oInvoice.ImportFormat = iImportFormat
                            oInvoice.StatusCode = sStatusCode
                            ' The context text (account, creditor name, payment amount, bank
                            ' reference) is handed to the invoice reader and rebuilt the same way
                            ' in the catch block.
                            sStructuredRemittanceInfo = LRS(11047, Nothing, Nothing, Nothing) & sAccountNo

                            '30.05.2008 XokNET
                            sStructuredRemittanceInfo = sStructuredRemittanceInfo & vbCrLf & LRS(60086, Nothing, Nothing, Nothing) & ": " & sE_Name

                            sStructuredRemittanceInfo = sStructuredRemittanceInfo & vbCrLf & LRS(40104, Nothing, Nothing, Nothing) & " " & ConvertFromAmountToString(MON_InvoiceAmount, " ", ",")
                            sStructuredRemittanceInfo = sStructuredRemittanceInfo & vbCrLf & LRS(40005, Nothing, Nothing, Nothing) & " " & sREF_Bank1

                            ' 19.01.18 added if code below - to avoid extra 0000 after invoice amount
                            If oCargo.Special = "BRIRETROINDUSTRI" Then
                                ' bReturnValue only keeps the result of the last invoice reader
                                ' called.
                                bReturnValue = oInvoice.ReadPain001_D365_SemiStructured(nodeDetailsGroupOfLines, nsMgr, sFileNameIn, sBatchCounter, sStructuredRemittanceInfo, nodesGroupOfInvoices, sPayCode)
                            Else
                                bReturnValue = oInvoice.ReadPain001_Structured(nodeDetailsGroupOfLines, nsMgr, sFileNameIn, sBatchCounter, sStructuredRemittanceInfo, nodesGroupOfInvoices, sPayCode)
                            End If

                        Next
                    Next

                    ' oInvoice is the last invoice added. A single invoice whose reader set no
                    ' amount inherits the payment amount.
                    If Me.Invoices.Count = 1 And oInvoice.MON_InvoiceAmount = 0 And Not oInvoice.AmountSetInvoice Then
                        'XNET 06.08.2010 - Next lines
                        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                        oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                    ElseIf Me.Invoices.Count > 1 And Me.Invoices.Item(1).MON_InvoiceAmount = 0 And Not Me.Invoices.Item(1).AmountSetInvoice Then
                        'XNET 10.07.2013 - Now we handle more than one invoice
                        iCounter = oInvoices.Count
                        oTempInvoice = oInvoices.Add("")
                        oTempInvoice.objFile = oFile
                        oTempInvoice.VB_Profile = oProfile
                        oTempInvoice.ImportFormat = iImportFormat
                        oTempInvoice.REF_Bank = sREF_Bank2
                        oTempInvoice.REF_Bank = sREF_Bank1
                        oTempInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                        oTempInvoice.MON_TransferredAmount = nMON_TransferredAmount
                        ' Loop add freetext
                        l = 1
                        ' Freetexts are copied invoice by invoice in their original order, so the
                        ' merged invoice keeps all remittance text.
                        Do Until l > iCounter
                            oInvoice = Me.Invoices.Item(l)
                            For Each oFreetext In oInvoice.Freetexts
                                oNewFreetext = oTempInvoice.Freetexts.Add("")
                                oNewFreetext.Text = oFreetext.Text
                            Next
                            l = l + 1
                        Loop

                        ' Loop rem original invoices
                        For l = Me.Invoices.Count - 1 To 1 Step -1
                            Me.Invoices.Remove(l)
                        Next

                        ' renumber index
                        l = 0
                        For Each oInvoice In Me.Invoices
                            l = l + 1
                            oInvoice.Index = l
                        Next
                    End If
                    ' The first invoice with an empty Unique_Id clears the flag and ends the scan.
                    ' On this path sPayCode ends as "301" on either outcome.
                    bUniqueReferences = True
                    For Each oInvoice In Me.Invoices
                        If EmptyString(oInvoice.Unique_Id) Then
                            bUniqueReferences = False
                            Exit For
                        End If
                    Next
                    ' setting the rigth payment type
                    If bUniqueReferences Then
                        sPayCode = "301"
                    Else
                        ' 9.6.2021 Don't mark the unmached payments as matched, it's confusing for operators !
                        sPayCode = "301"
                    End If

                Else
                    ' *****    Here we have ISO/Ustrd - free text

                    For Each nodDocument In nodes
                        ' Free-text path: each RmtInf becomes one invoice and is parsed by
                        ' Invoice.ReadPain001.
                        oInvoice = oInvoices.Add("")
                        oInvoice.objFile = oFile
                        If bProfileInUse Then
                            oInvoice.VB_Profile = oProfile
                        End If
                        oInvoice.Cargo = oCargo
                        'Added 30.12.2015
                        oInvoice.ImportFormat = iImportFormat
                        oInvoice.StatusCode = sStatusCode
                        sStructuredRemittanceInfo = LRS(11047, Nothing, Nothing, Nothing) & sAccountNo

                        '30.05.2008 XokNET
                        sStructuredRemittanceInfo = sStructuredRemittanceInfo & vbCrLf & LRS(60086, Nothing, Nothing, Nothing) & ": " & sE_Name
                        sStructuredRemittanceInfo = sStructuredRemittanceInfo & vbCrLf & LRS(40104, Nothing, Nothing, Nothing) & " " & ConvertFromAmountToString(MON_InvoiceAmount, " ", ",")
                        sStructuredRemittanceInfo = sStructuredRemittanceInfo & vbCrLf & LRS(40005, Nothing, Nothing, Nothing) & " " & sREF_Bank1
                        ' This check runs inside the loop, so only the first invoice can inherit
                        ' the payment amount, and only if its reader left it at 0.
                        bReturnValue = oInvoice.ReadPain001(nodDocument, nsMgr, sFileNameIn, sBatchCounter, sStructuredRemittanceInfo)
                        ' Added 31.12.2015
                        If Me.Invoices.Count = 1 And oInvoice.MON_InvoiceAmount = 0 Then
                            'XNET 06.08.2010 - Next lines
                            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                            oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                        End If

                    Next
                End If
            End If

            '' XNET - 07.02.2013 - Added next IF
            If Me.Invoices.Count > 1 Then
                bReturnValue = True
            End If
            '' XNET - 07.02.2013 - End of new code

            'Calculate
            If Me.bProfileInUse Then
                ' The output file id is resolved from the debtor account and own reference only
                ' when a profile is in use. Otherwise iFilenameOut_ID is left as it was.
                iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
            End If

            ' 01.03.2018
            ' Added info from ISO:RgltryRptg - regulatory reporting
            ' the code is taken from
            '      ISO:RgltryRptg/ISO:Dtls/ISO:Cd
            ' the text is taken from
            '      ISO:RgltryRptg/ISO:Dtls/ISO:Inf
            ' code is moved to statebank code and text to statebank text
            Dim sREF_Statebank_Code As String = ""
            Dim sREF_Statebank_Text As String = ""
            ' Regulatory reporting code and text are read once per payment. A missing node leaves
            ' them empty, and then they are not copied.
            sREF_Statebank_Code = GetInnerText(nodPayment, "ISO:RgltryRptg/ISO:Dtls/ISO:Cd", nsMgr)
            sREF_Statebank_Text = GetInnerText(nodPayment, "ISO:RgltryRptg/ISO:Dtls/ISO:Inf", nsMgr)


            ' Only invoices without their own reference receive the payment's own reference and
            ' the statebank values. Invoices that already have a REF_Own keep it and get no
            ' statebank data.
            For Each oInvoice In Me.Invoices
                If EmptyString(oInvoice.REF_Own) Then
                    oInvoice.REF_Own = sREF_Own
                    If Not String.IsNullOrEmpty(sREF_Statebank_Code) Then
                        oInvoice.STATEBANK_Code = sREF_Statebank_Code
                    End If
                    If Not String.IsNullOrEmpty(sREF_Statebank_Text) Then
                        oInvoice.STATEBANK_Text = sREF_Statebank_Text
                    End If
                End If
            Next oInvoice
            'End changes 01.03.2018
            Return bReturnValue

        Catch ex As Exception

            ' Messages that start with "BBBBB" were already wrapped further down, so they are
            ' rethrown as they are instead of being wrapped a second time.
            If Left(ex.Message, 5) = "BBBBB" Then

                Throw New Exception(ex.Message)
            Else

                ' The context text is rebuilt here because an exception may have happened before
                ' the normal path built it.
                sStructuredRemittanceInfo = LRS(11047, Nothing, Nothing, Nothing) & sAccountNo
                sStructuredRemittanceInfo = sStructuredRemittanceInfo & vbCrLf & LRS(60086, Nothing, Nothing, Nothing) & ": " & sE_Name
                sStructuredRemittanceInfo = sStructuredRemittanceInfo & vbCrLf & LRS(40104, Nothing, Nothing, Nothing) & " " & ConvertFromAmountToString(MON_InvoiceAmount, " ", ",")
                sStructuredRemittanceInfo = sStructuredRemittanceInfo & vbCrLf & LRS(40005, Nothing, Nothing, Nothing) & " " & sREF_Bank1

                ' The new message starts with "BBBBB" so that callers which check for that prefix
                ' pass it through unchanged.
                Throw New Exception("BBBBBFunction: ReadPain001_Payment" & vbCrLf & ex.Message & vbCrLf & LRS(11044, sFileNameIn, sBatchCounter, sStructuredRemittanceInfo))

            End If

        Finally
            ' Setting these locals to Nothing only drops the references. The XML document itself
            ' is not changed.
            If Not nodes Is Nothing Then
                nodes = Nothing
            End If
            If Not nodDocument Is Nothing Then
                nodDocument = Nothing
            End If
            If Not nodChild Is Nothing Then
                nodChild = Nothing
            End If
            If Not nodeDetailsLine Is Nothing Then
                nodeDetailsLine = Nothing
            End If
            If Not nodChildren Is Nothing Then
                nodChildren = Nothing
            End If

        End Try

    End Function


End Class
