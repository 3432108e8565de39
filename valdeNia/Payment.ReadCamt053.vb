' Reads one ISO 20022 camt.053 transaction-detail node, with the ISO prefix mapped through nsMgr,
' into the fields of the current Payment and then builds its Invoice children from the remittance
' information. oCargo.Credit sets the direction. On credits the debtor side fills the E_ fields
' and the creditor side fills the I_ fields; on debits the roles swap, and references and amounts
' follow separate rules per direction. Amounts flow from AmtDtls into the MON_ fields through a
' chain of fallbacks, and debit amounts are negated for all but one import format. Each RmtInf
' becomes one or more invoices read by the Invoice camt.054 readers, which receive a context text
' built from this payment's reference, name and amount, so those fields must be filled first.
' Errors leave as one exception whose message starts with BBBBB, and outer callers pass it on
' unchanged.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Xml

Partial Public Class Payment

    ''' <summary>
    ''' Fills this payment from one transaction node in a fixed order: references, amounts, charges,
    ''' parties and accounts, agents, purpose and finally invoices. The invoice step therefore sees
    ''' the finished reference, name and amount fields. nsMgr must bind the ISO prefix to the
    ''' statement namespace, or no XPath here matches. sFileNameIn and sBatchCounter are only passed
    ''' on to the invoice readers and used in the error text. The result is the last invoice
    ''' reader's Boolean. It is True when there is no RmtInf and is forced to True once more than
    ''' one invoice exists.
    ''' </summary>
    Friend Function ReadCamt053(ByRef nodPayment As XmlNode, ByRef nsMgr As XmlNamespaceManager, ByRef sFileNameIn As String, sBatchCounter As String) As Boolean

        ' Reused for each party, account and agent node in turn; the Finally clears whatever it
        ' last held.
        Dim nodList As XmlNode = Nothing
        Dim nod As XmlNode = Nothing
        Dim nodAddressLines As XmlNodeList = Nothing
        Dim nodZip As XmlNodeList = Nothing
        Dim nodAdr As XmlNode
        Dim nodDetails As XmlNode = Nothing
        Dim nodRefs As XmlNode = Nothing
        Dim nodAmounts As XmlNode = Nothing
        Dim nodAmt As XmlNode = Nothing
        Dim bx As Invoice
        Dim nodRmtInf As XmlNodeList
        Dim sChqNo As String
        ' MsgId from Refs; used only in the context text handed to the invoice readers and in the
        ' error message.
        Dim sCargoREF As String = vbNullString
        Dim sInnerText As String = ""
        Dim sTmp As String = ""
        Dim sTmpName As String = ""
        Dim sTmpCurrency As String = ""
        Dim nTmpAmount As Double = 0
        Dim sTxt As String = ""
        Dim nodOtherIds As XmlNodeList = Nothing
        Dim sT As String
        Dim nodODids As XmlNode
        Dim nodStrd, nodUstrd As XmlNodeList
        Dim nodUnstructured, nodStructured As XmlNode
        ' Address slot counter shared by the four name/address loops; each loop resets it to 0
        ' before starting.
        Dim i As Integer
        Dim nodRltdPties As XmlNode
        ' Starts True so that a payment without RmtInf, which calls no invoice reader, still
        ' returns success.
        Dim bTmp As Boolean = True
        Dim bExportoutput As Boolean
        Dim lTmp As Integer
        Dim oTmpFree As Freetext
        ' Set for each postal address: True means PstlAdr has no AdrLine children, which sends the
        ' reader to StrtNm instead of the line loop.
        Dim bNodeOK As Boolean = False
        Try
            ' Credit entries: AcctSvcrRef becomes the first bank reference, and the other ids are
            ' placed into whichever reference slot is still empty.
            If oCargo.Credit Then

                nodRefs = nodPayment.SelectSingleNode("ISO:Refs", nsMgr)
                If Not nodRefs Is Nothing Then
                    sCargoREF = bb_utils.GetInnerText(nodRefs, "ISO:MsgId", nsMgr)
                    sREF_Bank1 = bb_utils.GetInnerText(nodRefs, "ISO:AcctSvcrRef", nsMgr)  'Or SR?

                    ' For pay type I, InstrId and then TxId each take the first free slot among
                    ' sREF_Bank1, sREF_Bank2 and finally sREF_Own. Example: AcctSvcrRef X, InstrId
                    ' A and TxId B give Bank1 X, Bank2 A, Own B. Without AcctSvcrRef the same
                    ' input gives Bank1 A, Bank2 B, and Own then comes from PmtInfId.
                    If sPayType = "I" Then
                        sTmp = ""
                        sTmp = bb_utils.GetInnerText(nodRefs, "ISO:InstrId", nsMgr)
                        If EmptyString(sREF_Bank1) Then
                            sREF_Bank1 = sTmp ' InstrId as Bank ref
                        Else
                            sREF_Bank2 = sTmp
                        End If
                        sTmp = ""
                        ' If InstrId was missing, the empty string went into the slot and left it
                        ' empty, so TxId can still land in that same slot.
                        sTmp = bb_utils.GetInnerText(nodRefs, "ISO:TxId", nsMgr)
                        If EmptyString(sREF_Bank1) Then
                            sREF_Bank1 = sTmp 'TxId as Bank ref
                        Else
                            If EmptyString(sREF_Bank2) Then
                                sREF_Bank2 = sTmp 'TxId as Bank ref
                            Else
                                sREF_Own = sTmp ' Last try
                            End If
                        End If
                        ' PmtInfId is only a fallback; it never replaces an own reference that
                        ' TxId already filled.
                        If EmptyString(sREF_Own) Then
                            sREF_Own = bb_utils.GetInnerText(nodRefs, "ISO:PmtInfId", nsMgr)
                        End If
                        sREF_EndToEnd = bb_utils.GetInnerText(nodRefs, "ISO:EndToEndId", nsMgr)
                        ' Option Compare Text makes this comparison ignore case, so NONREF in any
                        ' casing is treated as no end-to-end id and cleared.
                        If sREF_EndToEnd = "NONREF" Then
                            sREF_EndToEnd = ""
                        End If
                    Else
                        sREF_Own = bb_utils.GetInnerText(nodRefs, "ISO:InstrId", nsMgr)
                        If EmptyString(sREF_Own) Then
                            sREF_Own = bb_utils.GetInnerText(nodRefs, "ISO:PmtInfId", nsMgr)
                        End If
                        sREF_EndToEnd = bb_utils.GetInnerText(nodRefs, "ISO:EndToEndId", nsMgr)
                        If sREF_EndToEnd = "NONREF" Then
                            sREF_EndToEnd = ""
                        End If
                        sREF_Bank2 = bb_utils.GetInnerText(nodRefs, "ISO:TxId", nsMgr)
                    End If
                    ' Apostrophes are removed from the own and end-to-end references on credit
                    ' entries; the debit branch below does not strip them.
                    sREF_Own = Replace(sREF_Own, "'", "")
                    sREF_EndToEnd = Replace(sREF_EndToEnd, "'", "")


                    ' A cheque number takes the first bank slot and pushes the previous first
                    ' reference into sREF_Bank2, replacing its content. Example: Bank1 X, Bank2 B
                    ' and ChqNb 77 give Bank1 77, Bank2 X. When Bank1 was empty, Bank2 keeps its
                    ' value.
                    sChqNo = bb_utils.GetInnerText(nodRefs, "ISO:ChqNb", nsMgr) 'CR_RemittanceInfo.ChequeNumber
                    If Not EmptyString(sChqNo) Then
                        If Not EmptyString(sREF_Bank1) Then
                            sREF_Bank2 = sREF_Bank1
                        End If
                        sREF_Bank1 = sChqNo
                    End If

                    ' Find OCR/Autogiro? - last in ISO-field
                    sInnerText = bb_utils.GetInnerText(nodRefs, "ISO:Prtry/ISO:Ref", nsMgr) 'CR_RemittanceInfo.Reference
                    ' A proprietary reference fills the first empty of the two bank slots and is
                    ' dropped when both are taken. ACD and every other Tp value are handled the
                    ' same way.
                    If Not EmptyString(sInnerText) Then
                        sTxt = bb_utils.GetInnerText(nodRefs, "ISO:Prtry/ISO:Tp", nsMgr)
                        sTmp = sTxt
                        Select Case sTmp
                            Case "ACD"
                                If EmptyString(sREF_Bank1) Then
                                    sREF_Bank1 = sInnerText
                                Else
                                    If EmptyString(sREF_Bank2) Then
                                        sREF_Bank2 = sInnerText
                                    End If
                                End If
                            Case Else
                                If EmptyString(sREF_Bank1) Then
                                    sREF_Bank1 = sInnerText
                                Else
                                    If EmptyString(sREF_Bank2) Then
                                        sREF_Bank2 = sInnerText
                                    End If
                                End If
                                ' move first "reference" to first ref?
                        End Select
                    End If
                End If
            Else
                ' Debit entries: the own reference falls back from InstrId to PmtInfId and then to
                ' the end-to-end id. The cargo reference is the last resort for a bank reference.
                nodRefs = nodPayment.SelectSingleNode("ISO:Refs", nsMgr)
                If Not nodRefs Is Nothing Then
                    sCargoREF = bb_utils.GetInnerText(nodRefs, "ISO:MsgId", nsMgr)
                    sREF_Bank1 = bb_utils.GetInnerText(nodRefs, "ISO:AcctSvcrRef", nsMgr)  'Or SR?
                    sREF_Own = bb_utils.GetInnerText(nodRefs, "ISO:InstrId", nsMgr)
                    If EmptyString(sREF_Own) Then
                        sREF_Own = bb_utils.GetInnerText(nodRefs, "ISO:PmtInfId", nsMgr)
                    End If
                    sREF_EndToEnd = bb_utils.GetInnerText(nodRefs, "ISO:EndToEndId", nsMgr)
                    If sREF_EndToEnd = "NONREF" Then
                        sREF_EndToEnd = ""
                    End If
                    ' Runs after NONREF has been cleared, so a NONREF end-to-end id never becomes
                    ' the own reference.
                    If EmptyString(sREF_Own) Then
                        sREF_Own = sREF_EndToEnd
                    End If
                    ' TxId overwrites sREF_Bank2 unconditionally here; only the cheque-number step
                    ' below can still move a value into it.
                    sREF_Bank2 = bb_utils.GetInnerText(nodRefs, "ISO:TxId", nsMgr)

                    sChqNo = bb_utils.GetInnerText(nodRefs, "ISO:ChqNb", nsMgr) 'CR_RemittanceInfo.ChequeNumber
                    If Not EmptyString(sChqNo) Then
                        If Not EmptyString(sREF_Bank1) Then
                            sREF_Bank2 = sREF_Bank1
                        End If
                        sREF_Bank1 = sChqNo
                    End If

                    ' Only when neither bank slot holds a value does the cargo-level REF stand in
                    ' as sREF_Bank1. An AcctSvcrRef, TxId or cheque number prevents this, and in
                    ' that case the proprietary reference below can still fill a free slot.
                    If EmptyString(sREF_Bank1) And EmptyString(sREF_Bank2) Then
                        sREF_Bank1 = oCargo.REF
                    End If

                    ' Find OCR/Autogiro? - last in ISO-field's
                    sInnerText = bb_utils.GetInnerText(nodRefs, "ISO:Prtry/ISO:Ref", nsMgr) 'CR_RemittanceInfo.Reference
                    If Not EmptyString(sInnerText) Then
                        sTxt = bb_utils.GetInnerText(nodRefs, "ISO:Prtry/ISO:Tp", nsMgr)
                        sTmp = sTxt
                        Select Case sTmp
                            Case "ACD"
                                If EmptyString(sREF_Bank1) Then
                                    sREF_Bank1 = sInnerText
                                Else
                                    If EmptyString(sREF_Bank2) Then
                                        sREF_Bank2 = sInnerText
                                    End If
                                End If
                            Case Else
                                If EmptyString(sREF_Bank1) Then
                                    sREF_Bank1 = sInnerText
                                Else
                                    If EmptyString(sREF_Bank2) Then
                                        sREF_Bank2 = sInnerText
                                    End If
                                End If
                                ' move first "reference" to first ref?
                        End Select
                    End If

                    ' PmtInfId is the final fallback for the second bank reference and is applied
                    ' after the proprietary reference has had its chance.
                    If EmptyString(sREF_Bank2) Then
                        sREF_Bank2 = bb_utils.GetInnerText(nodRefs, "ISO:PmtInfId", nsMgr)
                    End If
                End If

            End If ' If oCargo.Credit Then

            ' When AmtDtls exists, both amount-set flags are raised up front, whatever
            ' sub-elements turn out to be present.
            nodAmounts = nodPayment.SelectSingleNode("ISO:AmtDtls", nsMgr)
            If Not (nodAmounts Is Nothing) Then
                bAmountSetInvoice = True
                bAmountSetTransferred = True
                ' Debit direction: TxAmt becomes the account amount, the later steps copy amounts
                ' across, and the last step makes them negative.
                If Not oCargo.Credit Then

                    sInnerText = bb_utils.GetInnerText(nodAmounts, "ISO:TxAmt/ISO:Amt", nsMgr)
                    If Not EmptyString(sInnerText) Then
                        nTmpAmount = ConvertToAmount(sInnerText, "", ".", True, False)
                        sTmpCurrency = ""
                        ' If the Amt element has no Ccy attribute, GetNamedItem returns Nothing
                        ' and .Value throws, so the payment ends in the Catch with the wrapped
                        ' error. The same holds for every Ccy read below.
                        sTmpCurrency = nodAmounts.SelectSingleNode("ISO:TxAmt/ISO:Amt", nsMgr).Attributes.GetNamedItem("Ccy").Value
                        nMON_AccountAmount = nTmpAmount
                        sMON_AccountCurrency = sTmpCurrency
                    End If

                    ' Exchange details: without a contract id, the rate goes to the account
                    ' exchange rate; with a contract id, the id and rate go to the
                    ' forward-contract fields instead. A contract id without a rate sets nothing.
                    ' Val always reads '.' as the decimal point and stops at the first character
                    ' it cannot parse, so 9.1234 yields 9.1234 under any culture.
                    nodAmt = nodAmounts.SelectSingleNode("ISO:TxAmt/ISO:CcyXchg", nsMgr)
                    If Not nodAmt Is Nothing Then
                        ' Forbedret håndtering av valuta, ved bruk av valutakontrakt
                        sInnerText = bb_utils.GetInnerText(nodAmt, "ISO:XchgRate", nsMgr)
                        sTmp = bb_utils.GetInnerText(nodAmt, "ISO:CtrctId", nsMgr)
                        If EmptyString(sTmp) Then
                            If Not EmptyString(sInnerText) Then
                                nMON_AccountExchRate = Val(sInnerText)
                            End If
                        Else
                            If Not EmptyString(sInnerText) Then
                                sFRW_ForwardContractNo = sTmp
                                nFRW_ForwardContractRate = Val(sInnerText)
                                'Expects FRW_... to be present if both XchgRate and CtrctId are present
                            End If
                        End If
                    End If
                    nodAmt = Nothing

                    sInnerText = bb_utils.GetInnerText(nodAmounts, "ISO:InstdAmt/ISO:Amt", nsMgr)
                    ' The instructed amount is used only when it is present and no original amount
                    ' is set yet; it then becomes the original, invoice and transferred amount at
                    ' once. In every other case all three copy the account amount, including when
                    ' an original amount already existed.
                    If Not EmptyString(sInnerText) And nMON_OriginallyPaidAmount = 0 Then
                        nTmpAmount = ConvertToAmount(sInnerText, "", ".", True, False)
                        sTmpCurrency = ""
                        sTmpCurrency = nodAmounts.SelectSingleNode("ISO:InstdAmt/ISO:Amt", nsMgr).Attributes.GetNamedItem("Ccy").Value
                        nMON_OriginallyPaidAmount = nTmpAmount
                        sMON_OriginallyPaidCurrency = sTmpCurrency
                        nMON_InvoiceAmount = nTmpAmount
                        sMON_InvoiceCurrency = sTmpCurrency
                        nMON_TransferredAmount = nTmpAmount
                        sMON_TransferCurrency = sTmpCurrency
                        bAmountSetInvoice = True
                        bAmountSetTransferred = True
                    Else
                        'Det finnes noen filer der det pr. i dag (18.02.2009) ikke er MON_InvoiceAmount (Swed_BankGirot)
                        nMON_OriginallyPaidAmount = nMON_AccountAmount
                        sMON_OriginallyPaidCurrency = sMON_AccountCurrency
                        nMON_InvoiceAmount = nMON_AccountAmount
                        sMON_InvoiceCurrency = sMON_AccountCurrency
                        nMON_TransferredAmount = nMON_AccountAmount
                        sMON_TransferCurrency = sMON_AccountCurrency
                    End If

                    ' Conversion of currency
                    If nMON_AccountAmount = 0 Then
                        sInnerText = bb_utils.GetInnerText(nodAmounts, "ISO:CntrValAmt/ISO:Amt", nsMgr)
                        If Not EmptyString(sInnerText) Then
                            nTmpAmount = ConvertToAmount(sInnerText, "", ".", True, False)
                            sTmpCurrency = ""
                            sTmpCurrency = nodAmounts.SelectSingleNode("ISO:CntrValAmt/ISO:Amt", nsMgr).Attributes.GetNamedItem("Ccy").Value
                            nMON_AccountAmount = nTmpAmount
                            sMON_AccountCurrency = sTmpCurrency
                        End If
                    End If

                    ' A proprietary amount of type IBS overrides the original amount and its
                    ' currency. Any other Tp value, including empty, changes nothing.
                    nodAmt = nodAmounts.SelectSingleNode("ISO:PrtryAmt/ISO:Tp", nsMgr)
                    If Not nodAmt Is Nothing Then
                        sTmp = nodAmt.InnerText
                        Select Case sTmp
                            Case "IBS" ' New Miderel
                                sInnerText = bb_utils.GetInnerText(nodAmounts, "ISO:PrtryAmt/ISO:Amt", nsMgr)
                                If Not EmptyString(sInnerText) Then
                                    nTmpAmount = ConvertToAmount(sInnerText, "", ".", True, False)
                                    sTmpCurrency = ""
                                    sTmpCurrency = nodAmounts.SelectSingleNode("ISO:PrtryAmt/ISO:Amt", nsMgr).Attributes.GetNamedItem("Ccy").Value
                                    nMON_OriginallyPaidAmount = nTmpAmount
                                    sMON_OriginallyPaidCurrency = sTmpCurrency
                                End If
                            Case ""
                        End Select
                    End If

                    'Charges
                    Select Case sInnerText
                        Case "CRED" 'We are bearing the charges
                            bMON_ChargeMeDomestic = False
                            bMON_ChargeMeAbroad = False
                        Case "DEBT" 'The receiver bears the charges
                            bMON_ChargeMeDomestic = True
                            bMON_ChargeMeAbroad = True
                        Case "SHAR", "SLEV"
                            bMON_ChargeMeDomestic = True
                            bMON_ChargeMeAbroad = False
                        Case Else
                            bMON_ChargeMeDomestic = True
                            bMON_ChargeMeAbroad = False
                    End Select

                    ' Debit amounts are stored negative for every import format except the one
                    ' tested here. Example: TxAmt 150.00 without InstdAmt gives account, original,
                    ' invoice and transferred amounts of -150.00. The euro and local amounts are
                    ' negated from whatever they held before this call.
                    If Not iImportFormat = BabelFiles.FileType.DanskeBank_Finland_GS274 Then
                        nMON_AccountAmount = nMON_AccountAmount * -1
                        nMON_EuroAmount = nMON_EuroAmount * -1
                        nMON_InvoiceAmount = nMON_InvoiceAmount * -1
                        nMON_LocalAmount = nMON_LocalAmount * -1
                        nMON_OriginallyPaidAmount = nMON_OriginallyPaidAmount * -1
                        nMON_TransferredAmount = nMON_TransferredAmount * -1
                    End If

                Else

                    ' Credit direction: TxAmt sets the invoice and transferred amounts. The
                    ' account amount comes from CntrValAmt below or, failing that, from the
                    ' transferred amount.
                    sInnerText = bb_utils.GetInnerText(nodAmounts, "ISO:TxAmt/ISO:Amt", nsMgr)
                    If Not EmptyString(sInnerText) Then
                        nTmpAmount = ConvertToAmount(sInnerText, "", ".", True, False)
                        sTmpCurrency = ""
                        sTmpCurrency = nodAmounts.SelectSingleNode("ISO:TxAmt/ISO:Amt", nsMgr).Attributes.GetNamedItem("Ccy").Value
                        nMON_InvoiceAmount = nTmpAmount
                        sMON_InvoiceCurrency = sTmpCurrency
                        nMON_TransferredAmount = nTmpAmount
                        sMON_TransferCurrency = sTmpCurrency
                        bAmountSetInvoice = True
                        bAmountSetTransferred = True
                    End If

                    ' Same contract-versus-plain-rate split as in the debit branch: a rate with a
                    ' contract id fills the forward-contract fields, and a rate alone fills the
                    ' account exchange rate.
                    nodAmt = nodAmounts.SelectSingleNode("ISO:TxAmt/ISO:CcyXchg", nsMgr)
                    If Not nodAmt Is Nothing Then
                        ' Forbedret håndtering av valuta, ved bruk av valutakontrakt
                        sInnerText = bb_utils.GetInnerText(nodAmt, "ISO:XchgRate", nsMgr)
                        sTmp = bb_utils.GetInnerText(nodAmt, "ISO:CtrctId", nsMgr)
                        If EmptyString(sTmp) Then
                            If Not EmptyString(sInnerText) Then
                                nMON_AccountExchRate = Val(sInnerText)
                            End If
                        Else
                            If Not EmptyString(sInnerText) Then
                                sFRW_ForwardContractNo = sTmp
                                nFRW_ForwardContractRate = Val(sInnerText)
                                'Expects FRW_... to be present if both XchgRate and CtrctId are present
                            End If
                        End If

                    End If
                    nodAmt = Nothing

                    ' The counter value, when present, becomes the account amount together with
                    ' its own currency, which may differ from the transfer currency.
                    sInnerText = bb_utils.GetInnerText(nodAmounts, "ISO:CntrValAmt/ISO:Amt", nsMgr)
                    If Not EmptyString(sInnerText) Then
                        nTmpAmount = ConvertToAmount(sInnerText, "", ".", True, False)
                        sTmpCurrency = ""
                        sTmpCurrency = nodAmounts.SelectSingleNode("ISO:CntrValAmt/ISO:Amt", nsMgr).Attributes.GetNamedItem("Ccy").Value
                        nMON_AccountAmount = nTmpAmount
                        sMON_AccountCurrency = sTmpCurrency
                        ' For the bank tested here, a difference of less than 2 between the
                        ' transferred and counter-value amounts is absorbed. Example: transferred
                        ' 1000.00 against a counter value of 1001.50 differs by 1.50, so the
                        ' account amount becomes 1000.00. At 1002.00 the difference is 2 and the
                        ' value stays.
                        If oCargo.Bank = BabelFiles.Bank.Miderel_eGateway Then
                            ' Legg til toleranse på 1 kr
                            ' 20.01.2014 - ikke sikker på at dette er nødvendig hverken for Miderel eGateway eller NB
                            If Math.Abs(nMON_TransferredAmount - nMON_AccountAmount) < 2 Then
                                nMON_AccountAmount = nMON_TransferredAmount
                            End If
                        End If
                    End If
                    nodAmt = nodAmounts.SelectSingleNode("ISO:PrtryAmt/ISO:Tp", nsMgr)
                    If Not nodAmt Is Nothing Then
                        sTmp = nodAmt.InnerText
                        Select Case sTmp
                            Case "IBS" ' New Miderel
                                sInnerText = bb_utils.GetInnerText(nodAmounts, "ISO:PrtryAmt/ISO:Amt", nsMgr)
                                If Not EmptyString(sInnerText) Then
                                    nTmpAmount = ConvertToAmount(sInnerText, "", ".", True, False)
                                    sTmpCurrency = ""
                                    sTmpCurrency = nodAmounts.SelectSingleNode("ISO:PrtryAmt/ISO:Amt", nsMgr).Attributes.GetNamedItem("Ccy").Value
                                    nMON_OriginallyPaidAmount = nTmpAmount
                                    sMON_OriginallyPaidCurrency = sTmpCurrency
                                End If
                            ' DBIT stores the proprietary amount negated as the original amount,
                            ' and seeds the invoice and transferred amounts from it only while
                            ' those are still zero. Example: PrtryAmt 250.00 with no TxAmt gives
                            ' original, invoice and transferred amounts of -250.00, and the
                            ' account fallback below then copies -250.00 as well.
                            Case "DBIT"
                                ' NETS reverse an incoming payment from our account
                                ' Do we need to split this transaction to accomodate "netting"
                                ' as for I.e B2C-payments?
                                sInnerText = bb_utils.GetInnerText(nodAmounts, "ISO:PrtryAmt/ISO:Amt", nsMgr)
                                If Not EmptyString(sInnerText) Then
                                    nTmpAmount = ConvertToAmount(sInnerText, "", ".", True, False)
                                    sTmpCurrency = ""
                                    sTmpCurrency = nodAmounts.SelectSingleNode("ISO:PrtryAmt/ISO:Amt", nsMgr).Attributes.GetNamedItem("Ccy").Value
                                    nMON_OriginallyPaidAmount = nTmpAmount * -1
                                    sMON_OriginallyPaidCurrency = sTmpCurrency
                                    If IsEqualAmount(nMON_InvoiceAmount, 0) Then
                                        nMON_InvoiceAmount = nMON_OriginallyPaidAmount
                                        sMON_InvoiceCurrency = sMON_OriginallyPaidCurrency
                                    End If
                                    If IsEqualAmount(nMON_TransferredAmount, 0) Then
                                        nMON_TransferredAmount = nMON_OriginallyPaidAmount
                                        sMON_TransferCurrency = sMON_OriginallyPaidCurrency
                                    End If
                                End If
                            Case ""
                        End Select
                    End If

                    ' InstdAmt is read after the proprietary amount and fills the original amount
                    ' only when nothing has yet, so IBS and DBIT values take precedence over it.
                    sInnerText = bb_utils.GetInnerText(nodAmounts, "ISO:InstdAmt/ISO:Amt", nsMgr)
                    If Not EmptyString(sInnerText) And nMON_OriginallyPaidAmount = 0 Then
                        nTmpAmount = ConvertToAmount(sInnerText, "", ".", True, False)
                        sTmpCurrency = ""
                        sTmpCurrency = nodAmounts.SelectSingleNode("ISO:InstdAmt/ISO:Amt", nsMgr).Attributes.GetNamedItem("Ccy").Value
                        nMON_OriginallyPaidAmount = nTmpAmount
                        sMON_OriginallyPaidCurrency = sTmpCurrency
                    End If
                    ' Fallbacks, in order: a zero original amount takes the transferred amount,
                    ' and a zero account amount takes the transferred amount. A credit that
                    ' carries only TxAmt therefore ends with invoice, transferred, original and
                    ' account amounts all equal.
                    If IsEqualAmount(nMON_OriginallyPaidAmount, 0) Then
                        'Det finnes noen filer der det pr. i dag (18.02.2009) ikke er MON_InvoiceAmount (Swed_BankGirot)
                        nMON_OriginallyPaidAmount = nMON_TransferredAmount
                        sMON_OriginallyPaidCurrency = sMON_TransferCurrency
                    End If

                    If IsEqualAmount(nMON_AccountAmount, 0) Then
                        nMON_AccountAmount = nMON_TransferredAmount
                        sMON_AccountCurrency = sMON_TransferCurrency
                    End If

                    'Seems like some transactions from SocGen (FR) are only given in EuroTotalAmount
                    'Use this one if nMON_TransferredAmount = 0
                    If oCargo.Bank = BabelFiles.Bank.SocieteGenerale_France Then
                        If nMON_InvoiceAmount = 0 Then
                            If Not nMON_OriginallyPaidAmount = 0 Then
                                nMON_InvoiceAmount = nMON_OriginallyPaidAmount
                                If nMON_TransferredAmount = 0 Then
                                    nMON_TransferredAmount = nMON_InvoiceAmount
                                End If
                            End If
                        End If
                    End If

                End If
            Else
                ' Without AmtDtls, both flags are cleared and the amounts keep whatever they held,
                ' except for the bank tested next. That bank copies the cargo-level invoice amount
                ' into the invoice, transferred and account amounts, sets both flags again, and
                ' takes the cargo currency only when no invoice currency is set yet.
                bAmountSetInvoice = False
                bAmountSetTransferred = False
                If oCargo.Bank = BabelFiles.Bank.HSBC_SG Then
                    'Special solution due to HSBC_SG PG-file
                    ' these structured transactions lack the detail-part
                    ' use info from main-file
                    nMON_InvoiceAmount = oCargo.MON_InvoiceAmount
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    nMON_AccountAmount = nMON_InvoiceAmount
                    bAmountSetInvoice = True
                    bAmountSetTransferred = True
                    If sMON_InvoiceCurrency = "" Then
                        sMON_InvoiceCurrency = oCargo.MONCurrency
                        sMON_TransferCurrency = oCargo.MONCurrency
                    End If
                End If
            End If ' If Not (nodAmounts Is Nothing) Then

            'Here: Charges? //RemittanceInfo.ChargesInformationClass.Amount/-Currency
            nodDetails = nodPayment.SelectSingleNode("ISO:Chrgs", nsMgr)
            ' Charges: the amount and currency come from Chrgs/Amt, and the Br code sets the two
            ' charge flags. CRED sets both, DEBT clears both and SHAR charges domestic only. Any
            ' other code leaves the flags as they were before.
            If Not nodDetails Is Nothing Then
                ' ISO:Br -> Charge on?
                ' CRED= bearing the charges
                ' DEBT=debtor bears chrages
                ' SHAR= shared chrges
                ' SLEV - standard lev
                sTmp = bb_utils.GetInnerText(nodDetails, "ISO:Br", nsMgr)
                sInnerText = bb_utils.GetInnerText(nodDetails, "ISO:Amt", nsMgr)
                If Not EmptyString(sInnerText) Then
                    nTmpAmount = ConvertToAmount(sInnerText, "", ".", True, False)
                    nMON_ChargesAmount = nTmpAmount
                    ' Read straight from the Amt node; a missing Ccy attribute throws here as it
                    ' does for the amounts.
                    sMON_ChargesCurrency = nodDetails.SelectSingleNode("ISO:Amt", nsMgr).Attributes.GetNamedItem("Ccy").Value
                End If

                Select Case sTmp
                    Case "CRED" 'We are bearing the charges
                        bMON_ChargeMeDomestic = True
                        bMON_ChargeMeAbroad = True
                    Case "DEBT" 'The receiver bears the charges
                        bMON_ChargeMeDomestic = False
                        bMON_ChargeMeAbroad = False
                    Case "SHAR"
                        bMON_ChargeMeDomestic = True
                        bMON_ChargeMeAbroad = False
                End Select
            End If

            ' The counterparty account comes from the debtor account on credits and from the
            ' creditor account on debits.
            If oCargo.Credit Then
                nodList = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:DbtrAcct", nsMgr)
            Else
                nodList = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:CdtrAcct", nsMgr)
            End If
            ' An IBAN wins. Otherwise the Othr id is taken, and the scheme name BGNR marks it with
            ' the SE_Bankgiro account type. Other scheme names leave the account type untouched.
            If Not nodList Is Nothing Then
                sInnerText = bb_utils.GetInnerText(nodList, "ISO:Id/ISO:IBAN", nsMgr)
                If EmptyString(sInnerText) Then
                    sTmp = bb_utils.GetInnerText(nodList, "ISO:Id/ISO:Othr/ISO:Id", nsMgr)
                    sT = bb_utils.GetInnerText(nodList, "ISO:Id/ISO:Othr/ISO:SchmeNm/ISO:Prtry", nsMgr)
                End If
                If Not EmptyString(sInnerText) Then
                    sE_Account = sInnerText
                Else
                    If Not EmptyString(sTmp) Then
                        sE_Account = sTmp
                        If sT = "BGNR" Then
                            eE_AccountType = BabelFiles.AccountType.SE_Bankgiro
                        ElseIf sT = "OCR PBS" Then
                        End If
                    End If
                End If
            End If

            If oCargo.Credit Then
                nodList = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:Dbtr", nsMgr)
            Else
                nodList = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:Cdtr", nsMgr)
            End If

            ' The counterparty is the debtor on credits and the creditor on debits. The name is
            ' cut to 35 characters, and every name and address field filled below holds at most 35
            ' characters per slot.
            If Not nodList Is Nothing Then

                sInnerText = bb_utils.GetInnerText(nodList, "ISO:Nm", nsMgr)
                If Not EmptyString(sInnerText) Then
                    sE_Name = Left(sInnerText, 35)
                End If
                If Len(sInnerText) > 35 Then
                    sInnerText = Mid(sInnerText, 36)
                End If
                ' Address
                nodAdr = nodList.SelectSingleNode("ISO:PstlAdr", nsMgr)
                ' Postal address: AdrLine elements are read when at least one exists. Otherwise
                ' StrtNm is split, with the first 35 characters going to Adr1 and everything after
                ' character 35, uncut, to Adr2. Zip, town and country are read in both cases.
                If Not nodAdr Is Nothing Then
                    nodAddressLines = nodAdr.SelectNodes("ISO:AdrLine", nsMgr)
                    'Check if we have an empty address-node - if so
                    ' - we must skip any find if the address
                    bNodeOK = False
                    If Not nodAddressLines Is Nothing Then
                        If nodAddressLines.Count = 0 Then
                            bNodeOK = True
                        End If
                    End If
                    If Not bNodeOK Then
                        ' We are dealing with address on AdrLine form
                        '- Structured or non strucured
                        i = 0
                        ' i names the next slot to fill. A line longer than 35 characters spills
                        ' its remainder into the following slot in the same pass, and empty lines
                        ' use no slot. Example with a known name: lines of 40, 10 and 20
                        ' characters give Adr1 as the first 35 characters and Adr2 as the last 5
                        ' of line one, then Adr3 as line two. The third line raises i to 4, which
                        ' ends the loop.
                        For Each nod In nodAddressLines
                            sInnerText = nod.InnerText
                            If Not EmptyString(sInnerText) Then
                                i = i + 1
                                ' With no name yet, i is reset to 0 so the first non-empty line
                                ' becomes the name. If that line exceeds 35 characters, i becomes
                                ' 1 and its remainder goes straight into Adr1.
                                If EmptyString(sE_Name) Then
                                    i = 0
                                    sE_Name = Left(sInnerText, 35)
                                    If Len(sInnerText) > 35 Then
                                        i = i + 1
                                        sInnerText = Mid(sInnerText, 36)
                                    End If
                                End If
                                If i = 1 Then
                                    sE_Adr1 = Left(sInnerText, 35)
                                    If Len(sInnerText) > 35 Then
                                        i = i + 1
                                        sInnerText = Mid(sInnerText, 36)
                                    End If
                                End If
                                If i = 2 Then
                                    sE_Adr2 = Left(sInnerText, 35)
                                    If Len(sInnerText) > 35 Then
                                        i = i + 1
                                        sInnerText = Mid(sInnerText, 36)
                                    End If
                                End If
                                If i = 3 Then
                                    sE_Adr3 = Left(sInnerText, 35)
                                    If Len(sInnerText) > 35 Then
                                        i = i + 1
                                        sInnerText = Mid(sInnerText, 36)
                                    End If
                                End If
                                ' There is no fourth address slot; reaching it ends the loop, and
                                ' any remaining lines are ignored, as is text spilling past Adr3.
                                If i = 4 Then
                                    Exit For
                                End If
                            End If
                        Next
                    Else
                        sInnerText = bb_utils.GetInnerText(nodAdr, "ISO:StrtNm", nsMgr)
                        If Not EmptyString(sInnerText) Then
                            sE_Adr1 = Left(sInnerText, 35)
                            If Len(sInnerText) > 35 Then
                                sE_Adr2 = Mid(sInnerText, 36)
                            End If
                        End If
                    End If
                    sE_Zip = bb_utils.GetInnerText(nodAdr, "ISO:PstCd", nsMgr)
                    sE_City = bb_utils.GetInnerText(nodAdr, "ISO:TwnNm", nsMgr)
                    sE_CountryCode = bb_utils.GetInnerText(nodAdr, "ISO:Ctry", nsMgr)
                End If
                ' Orgnr
                nodAdr = nodList.SelectSingleNode("ISO:Id", nsMgr)
                ' Organisation number: the text of OrgId is preferred, and OrgId/Othr/Id is read
                ' only when that text is empty.
                If Not nodAdr Is Nothing Then
                    sInnerText = bb_utils.GetInnerText(nodAdr, "ISO:OrgId", nsMgr)
                    If Not EmptyString(sInnerText) Then
                        sE_OrgNo = sInnerText
                    Else
                        sInnerText = bb_utils.GetInnerText(nodAdr, "ISO:OrgId/ISO:Othr/ISO:Id", nsMgr)
                        If Not EmptyString(sInnerText) Then
                            sE_OrgNo = sInnerText
                        End If
                    End If
                End If
            End If ' E_ -> DBIT

            ' The ultimate counterparty follows the same name, address and spilling rules and
            ' writes to the sUltimateE_ fields.
            If oCargo.Credit Then
                nodList = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:UltmtDbtr", nsMgr)
            Else
                nodList = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:UltmtCdtr", nsMgr)
            End If

            If Not nodList Is Nothing Then

                sInnerText = bb_utils.GetInnerText(nodList, "ISO:Nm", nsMgr)
                If Not EmptyString(sInnerText) Then
                    sUltimateE_Name = Left(sInnerText, 35)
                End If
                If Len(sInnerText) > 35 Then
                    sInnerText = Mid(sInnerText, 36)
                End If
                ' Address
                nodAdr = nodList.SelectSingleNode("ISO:PstlAdr", nsMgr)
                If Not nodAdr Is Nothing Then
                    nodAddressLines = nodAdr.SelectNodes("ISO:AdrLine", nsMgr)
                    'Check if we have an empty address-node - if so
                    ' - we must skip any find if the address
                    bNodeOK = False
                    If Not nodAddressLines Is Nothing Then
                        If nodAddressLines.Count = 0 Then
                            bNodeOK = True
                        End If
                    End If
                    ' When the address has no AdrLine elements, only StrtNm is used, split over
                    ' the first two ultimate address fields.
                    If Not bNodeOK Then
                        ' We are dealing with address on AdrLine form
                        '- Structured or non strucured
                        i = 0
                        For Each nod In nodAddressLines
                            sInnerText = nod.InnerText
                            If Not EmptyString(sInnerText) Then
                                i = i + 1
                                If EmptyString(sUltimateE_Name) Then
                                    i = 0
                                    sUltimateE_Name = Left(sInnerText, 35)
                                    If Len(sInnerText) > 35 Then
                                        i = i + 1
                                        sInnerText = Mid(sInnerText, 36)
                                    End If
                                End If
                                If i = 1 Then
                                    sUltimateE_Adr1 = Left(sInnerText, 35)
                                    If Len(sInnerText) > 35 Then
                                        i = i + 1
                                        sInnerText = Mid(sInnerText, 36)
                                    End If
                                End If
                                If i = 2 Then
                                    sUltimateE_Adr2 = Left(sInnerText, 35)
                                    If Len(sInnerText) > 35 Then
                                        i = i + 1
                                        sInnerText = Mid(sInnerText, 36)
                                    End If
                                End If
                                If i = 3 Then
                                    sUltimateE_Adr3 = Left(sInnerText, 35)
                                    If Len(sInnerText) > 35 Then
                                        i = i + 1
                                        sInnerText = Mid(sInnerText, 36)
                                    End If
                                End If
                                If i = 4 Then
                                    Exit For
                                End If
                            End If
                        Next
                    Else
                        sInnerText = bb_utils.GetInnerText(nodAdr, "ISO:StrtNm", nsMgr)
                        If Not EmptyString(sInnerText) Then
                            sUltimateE_Adr1 = Left(sInnerText, 35)
                            If Len(sInnerText) > 35 Then
                                sUltimateE_Adr2 = Mid(sInnerText, 36)
                            End If
                        End If
                    End If
                    sUltimateE_Zip = bb_utils.GetInnerText(nodAdr, "ISO:PstCd", nsMgr)
                    sUltimateE_City = bb_utils.GetInnerText(nodAdr, "ISO:TwnNm", nsMgr)
                    sUltimateE_CountryCode = bb_utils.GetInnerText(nodAdr, "ISO:Ctry", nsMgr)

                End If
                ' Orgnr
                nodAdr = nodList.SelectSingleNode("ISO:Nm/ISO:Id", nsMgr)
                ' Reads Id beneath Nm of the ultimate party and writes to sE_OrgNo, the same field
                ' the direct counterparty uses, so a value found here replaces the earlier
                ' organisation number.
                If Not nodAdr Is Nothing Then
                    sInnerText = bb_utils.GetInnerText(nodAdr, "ISO:OrgId", nsMgr)
                    If Not EmptyString(sInnerText) Then
                        sE_OrgNo = sInnerText
                    Else
                        sInnerText = bb_utils.GetInnerText(nodAdr, "ISO:OrgId/ISO:Othr/ISO:Id", nsMgr)
                        If Not EmptyString(sInnerText) Then
                            sE_OrgNo = sInnerText
                        End If
                    End If
                End If
            End If ' UltimateE_ -> Dbtr

            ' The own-side account is read only when none is set yet. It comes from the creditor
            ' account on credits and the debtor account on debits, with the IBAN first and Othr/Id
            ' second. The scheme name is read but does not set an account type here.
            If EmptyString(sI_Account) Then
                If oCargo.Credit Then
                    nodList = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:CdtrAcct", nsMgr)
                Else
                    nodList = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:DbtrAcct", nsMgr)
                End If
                If Not nodList Is Nothing Then
                    sInnerText = bb_utils.GetInnerText(nodList, "ISO:Id/ISO:IBAN", nsMgr)
                    If EmptyString(sInnerText) Then
                        sTmp = bb_utils.GetInnerText(nodList, "ISO:Id/ISO:Othr/ISO:Id", nsMgr)
                        sT = bb_utils.GetInnerText(nodList, "ISO:Id/ISO:Othr/ISO:SchmeNm/ISO:Prtry", nsMgr)
                    End If
                    If Not EmptyString(sInnerText) Then
                        sI_Account = sInnerText
                    Else
                        If Not EmptyString(sTmp) Then
                            sI_Account = sTmp
                        End If
                    End If
                End If
            End If

            ' Own-side party: the creditor on credits and the debtor on debits. Name and address
            ' use the same 35-character slot and spill rules as the counterparty.
            If oCargo.Credit Then
                nodList = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:Cdtr", nsMgr)
            Else
                nodList = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:Dbtr", nsMgr)
            End If
            If Not nodList Is Nothing Then
                sInnerText = bb_utils.GetInnerText(nodList, "ISO:Nm", nsMgr)
                If Not EmptyString(sInnerText) Then
                    sI_Name = Left(sInnerText, 35)
                End If
                If Len(sInnerText) > 35 Then
                    sInnerText = Mid(sInnerText, 36)
                End If
                ' Address
                nodAdr = nodList.SelectSingleNode("ISO:PstlAdr", nsMgr)
                If Not nodAdr Is Nothing Then
                    nodAddressLines = nodAdr.SelectNodes("ISO:AdrLine", nsMgr)
                    If Not nodAddressLines Is Nothing Then
                        ' We are dealing with address on AdrLine form
                        '- Structured or non strucured
                        i = 0
                        For Each nod In nodAddressLines
                            sInnerText = nod.InnerText
                            If Not EmptyString(sInnerText) Then
                                i = i + 1
                                If EmptyString(sI_Name) Then
                                    i = 0
                                    sI_Name = Left(sInnerText, 35)
                                    If Len(sInnerText) > 35 Then
                                        i = i + 1
                                        sInnerText = Mid(sInnerText, 36)
                                    End If
                                End If
                                If i = 1 Then
                                    sI_Adr1 = Left(sInnerText, 35)
                                    If Len(sInnerText) > 35 Then
                                        i = i + 1
                                        sInnerText = Mid(sInnerText, 36)
                                    End If
                                End If
                                If i = 2 Then
                                    sI_Adr2 = Left(sInnerText, 35)
                                    If Len(sInnerText) > 35 Then
                                        i = i + 1
                                        sInnerText = Mid(sInnerText, 36)
                                    End If
                                End If
                                If i = 3 Then
                                    sI_Adr3 = Left(sInnerText, 35)
                                    If Len(sInnerText) > 35 Then
                                        i = i + 1
                                        sInnerText = Mid(sInnerText, 36)
                                    End If
                                End If
                                If i = 4 Then
                                    Exit For
                                End If
                            End If
                        Next
                    Else
                        sInnerText = bb_utils.GetInnerText(nodAdr, "ISO:StrtNm", nsMgr)
                        If Not EmptyString(sInnerText) Then
                            sI_Adr1 = Left(sInnerText, 35)
                            If Len(sInnerText) > 35 Then
                                sI_Adr2 = Mid(sInnerText, 36)
                            End If
                        End If
                    End If
                    sI_Zip = bb_utils.GetInnerText(nodAdr, "ISO:PstCd", nsMgr)
                    sI_City = bb_utils.GetInnerText(nodAdr, "ISO:TwnNm", nsMgr)
                    sI_CountryCode = bb_utils.GetInnerText(nodAdr, "ISO:Ctry", nsMgr)
                End If
                nodAdr = nodList.SelectSingleNode("ISO:Nm/ISO:Id", nsMgr)

            End If

            ' The ultimate own-side party fills the sUltimateI_ fields under the same rules.
            If oCargo.Credit Then
                nodList = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:UltmtCdtr", nsMgr)
            Else
                nodList = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:UltmtDbtr", nsMgr)
            End If
            If Not nodList Is Nothing Then
                sInnerText = bb_utils.GetInnerText(nodList, "ISO:Nm", nsMgr)
                If Not EmptyString(sInnerText) Then
                    sUltimateI_Name = Left(sInnerText, 35)
                End If
                If Len(sInnerText) > 35 Then
                    sInnerText = Mid(sInnerText, 36)
                End If
                ' Address
                nodAdr = nodList.SelectSingleNode("ISO:PstlAdr", nsMgr)
                If Not nodAdr Is Nothing Then
                    nodAddressLines = nodAdr.SelectNodes("ISO:AdrLine", nsMgr)
                    If Not nodAddressLines Is Nothing Then
                        ' We are dealing with address on AdrLine form
                        '- Structured or non strucured
                        i = 0
                        For Each nod In nodAddressLines
                            sInnerText = nod.InnerText
                            If Not EmptyString(sInnerText) Then
                                i = i + 1
                                If EmptyString(sUltimateI_Name) Then
                                    i = 0
                                    sUltimateI_Name = Left(sInnerText, 35)
                                    If Len(sInnerText) > 35 Then
                                        i = i + 1
                                        sInnerText = Mid(sInnerText, 36)
                                    End If
                                End If
                                If i = 1 Then
                                    sUltimateI_Adr1 = Left(sInnerText, 35)
                                    If Len(sInnerText) > 35 Then
                                        i = i + 1
                                        sInnerText = Mid(sInnerText, 36)
                                    End If
                                End If
                                If i = 2 Then
                                    sUltimateI_Adr2 = Left(sInnerText, 35)
                                    If Len(sInnerText) > 35 Then
                                        i = i + 1
                                        sInnerText = Mid(sInnerText, 36)
                                    End If
                                End If
                                If i = 3 Then
                                    sUltimateI_Adr3 = Left(sInnerText, 35)
                                    If Len(sInnerText) > 35 Then
                                        i = i + 1
                                        sInnerText = Mid(sInnerText, 36)
                                    End If
                                End If
                                If i = 4 Then
                                    Exit For
                                End If
                            End If
                        Next
                    Else
                        sInnerText = bb_utils.GetInnerText(nodAdr, "ISO:StrtNm", nsMgr)
                        If Not EmptyString(sInnerText) Then
                            sUltimateI_Adr1 = Left(sInnerText, 35)
                            If Len(sInnerText) > 35 Then
                                sUltimateI_Adr2 = Mid(sInnerText, 36)
                            End If
                        End If
                    End If
                    sUltimateI_Zip = bb_utils.GetInnerText(nodAdr, "ISO:PstCd", nsMgr)
                    sUltimateI_City = bb_utils.GetInnerText(nodAdr, "ISO:TwnNm", nsMgr)
                    sUltimateI_CountryCode = bb_utils.GetInnerText(nodAdr, "ISO:Ctry", nsMgr)
                End If
                nodAdr = nodList.SelectSingleNode("ISO:Nm/ISO:Id", nsMgr)

            End If

            ' Counterparty bank: the debtor's agent on credits and the creditor's agent on debits.
            ' A BIC sets the branch type to SWIFT.
            If oCargo.Credit Then
                nodList = nodPayment.SelectSingleNode("ISO:RltdAgts/ISO:DbtrAgt/ISO:FinInstnId", nsMgr)
            Else
                nodList = nodPayment.SelectSingleNode("ISO:RltdAgts/ISO:CdtrAgt/ISO:FinInstnId", nsMgr)
            End If
            If Not nodList Is Nothing Then
                sBANK_SWIFTCode = bb_utils.GetInnerText(nodList, "ISO:BIC", nsMgr)
                If Not EmptyString(sBANK_SWIFTCode) Then
                    eBANK_BranchType = BabelFiles.BankBranchType.SWIFT
                End If

                'Name and address 1-3
                sInnerText = bb_utils.GetInnerText(nodList, "ISO:Nm", nsMgr)
                If Not EmptyString(sInnerText) Then
                    sBANK_Name = Left(sInnerText, 35)
                    sInnerText = Mid(sInnerText, 36)
                End If
                ' The PstlAdr text replaces the leftover of the name. It becomes the name only
                ' when Nm was empty; its next 35-character chunks then fill Adr1 to Adr3. Example
                ' with a name present and an 80-character address text: Adr1 gets characters 1 to
                ' 35, Adr2 36 to 70 and Adr3 71 to 80. Without a name, the same text gives name,
                ' Adr1 and Adr2, and anything past the third chunk is dropped.
                sInnerText = bb_utils.GetInnerText(nodList, "ISO:PstlAdr", nsMgr)
                If Not EmptyString(sInnerText) And EmptyString(sBANK_Name) Then
                    sBANK_Name = Left(sInnerText, 35)
                    sInnerText = Mid(sInnerText, 36)
                End If
                If Not EmptyString(sInnerText) Then
                    sBANK_Adr1 = Left(sInnerText, 35)
                    sInnerText = Mid(sInnerText, 36)
                End If
                If Not EmptyString(sInnerText) Then
                    sBANK_Adr2 = Left(sInnerText, 35)
                    sInnerText = Mid(sInnerText, 36)
                End If
                If Not EmptyString(sInnerText) Then
                    sBANK_Adr3 = Left(sInnerText, 35)
                    sInnerText = Mid(sInnerText, 36)
                End If

                'Countrycode
                sInnerText = bb_utils.GetInnerText(nodList, "ISO:PstlAdr/ISO:Ctry", nsMgr)
                ' Only a two-character country code is accepted; any other length leaves
                ' sBANK_CountryCode unchanged.
                If Len(sInnerText) = 2 Then
                    sBANK_CountryCode = sInnerText
                End If

            End If

            ' Own bank: only the BIC is taken, from the agent opposite the counterparty's.
            If oCargo.Credit Then
                nodList = nodPayment.SelectSingleNode("ISO:RltdAgts/ISO:CdtrAgt/ISO:FinInstnId", nsMgr)
            Else
                nodList = nodPayment.SelectSingleNode("ISO:RltdAgts/ISO:DbtrAgt/ISO:FinInstnId", nsMgr)
            End If
            If Not nodList Is Nothing Then
                sBANK_I_SWIFTCode = bb_utils.GetInnerText(nodList, "ISO:BIC", nsMgr)
            End If

            ' Corresponding Bank
            'Also in TransferCorrBank_NameAddress
            'only for outbetalinger

            nodList = nodPayment.SelectSingleNode("ISO:RltdAgts/ISO:IntrmyAgt1/ISO:FinInstnId", nsMgr)
            ' Intermediary agent: a BIC here also sets the branch type to SWIFT. Its address text
            ' is split into three 35-character lines, and anything beyond 105 characters is
            ' dropped.
            If Not nodList Is Nothing Then
                sBANK_SWIFTCodeCorrBank = bb_utils.GetInnerText(nodList, "ISO:BIC", nsMgr)
                If Not EmptyString(sBANK_SWIFTCodeCorrBank) Then
                    eBANK_BranchType = BabelFiles.BankBranchType.SWIFT
                End If
                sInnerText = bb_utils.GetInnerText(nodList, "ISO:BIC/ISO:PstlAdr", nsMgr)
                If Not EmptyString(sInnerText) Then
                    sBANK_NameAddressCorrBank1 = Left(sInnerText, 35)
                    sInnerText = Mid(sInnerText, 36)
                End If
                If Not EmptyString(sInnerText) Then
                    sBANK_NameAddressCorrBank2 = Left(sInnerText, 35)
                    sInnerText = Mid(sInnerText, 36)
                End If
                If Not EmptyString(sInnerText) Then
                    sBANK_NameAddressCorrBank3 = Left(sInnerText, 35)
                    sInnerText = Mid(sInnerText, 36)
                End If

                'Countrycode
                sInnerText = bb_utils.GetInnerText(nodList, "ISO:BIC/ISO:PstlAdr/ISO:Ctry", nsMgr)
                ' As for the counterparty bank, only a two-character code is stored.
                If Len(sInnerText) = 2 Then
                    sBANK_CountryCodeCorrBank = sInnerText
                End If


            End If

            'Purpose - to own account?

            sInnerText = bb_utils.GetInnerText(nodPayment, "ISO:Purp/ISO:Cd", nsMgr)
            ' Purpose INTC marks a transfer to own account. The flag is only ever set here, never
            ' cleared, so it keeps any True value it already had.
            If sInnerText = "INTC" Then
                bToOwnAccount = True
            End If

            ' Invoice building: with no RmtInf, a single invoice carries the payment's invoice and
            ' transferred amounts directly.
            nodRmtInf = nodPayment.SelectNodes("ISO:RmtInf", nsMgr)
            If nodRmtInf.Count = 0 Then
                bx = oInvoices.Add("")
                bx.objFile = oFile
                If VB_ProfileInUse Then
                    bx.VB_Profile = oProfile
                End If
                bx.Cargo = oCargo
                bx.ImportFormat = iImportFormat
                bx.StatusCode = sStatusCode
                bx.MON_InvoiceAmount = nMON_InvoiceAmount
                bx.MON_TransferredAmount = nMON_TransferredAmount
                If oCargo.Bank = BabelFiles.Bank.SocieteGenerale_France Then
                    ' freetext
                    If Me.Invoices.Count = 1 Then
                        nodAdr = nodPayment.SelectSingleNode("ISO:AddtlTxInf", nsMgr)
                        sTmp = ""
                        If Not nodAdr Is Nothing Then
                            sTmp = nodAdr.InnerText
                            Do While Len(sTmp) > 0
                                oTmpFree = bx.Freetexts.Add("")
                                If Len(sTmp) > 40 Then
                                    oTmpFree.Text = Left(sTmp, 40)
                                    sTmp = Mid(sTmp, 41)
                                Else
                                    oTmpFree.Text = Mid(sTmp, 1, (Len(sTmp)))
                                    sTmp = ""
                                End If
                            Loop
                        End If
                    End If
                End If
            Else
                ' Get the structured paycode once
                nodStructured = nodPayment.SelectSingleNode("ISO:RmtInf/ISO:Strd", nsMgr)
                ' The pay code is chosen once, from the first Strd under any RmtInf. It is set to
                ' 629 unless it is already OCR or Autogiro. If there is no Strd, a Ustrd sets 601;
                ' with neither, the existing code stays.
                If Not nodStructured Is Nothing Then
                    If IsOCR(sPayCode) Then
                        ' Let through, do not overwrite OCR
                    ElseIf IsAutogiro(sPayCode) Then
                        ' Let through, do not overwrite Autogiro
                    Else
                        sPayCode = "629"
                    End If
                Else
                    nodUnstructured = nodPayment.SelectSingleNode("ISO:RmtInf/ISO:Ustrd", nsMgr)
                    If Not nodUnstructured Is Nothing Then
                        sPayCode = "601"
                    End If
                End If

                ' Structured path: one invoice per Strd element across all RmtInf nodes. Each is
                ' read by ReadCamt054_Structured with its RmtInf's Ustrd list passed alongside. An
                ' RmtInf without any Strd adds no invoice on this path.
                If sPayCode = "629" Or IsOCR(sPayCode) Then
                    For Each nod In nodRmtInf
                        nodStrd = nod.SelectNodes("ISO:Strd", nsMgr)
                        nodUstrd = nod.SelectNodes("ISO:Ustrd", nsMgr)
                        For Each nodStructured In nodStrd

                            bx = oInvoices.Add("")
                            bx.objFile = oFile
                            If bProfileInUse Then
                                bx.VB_Profile = oProfile
                            End If
                            bx.Cargo = oCargo
                            bx.ImportFormat = iImportFormat
                            bx.StatusCode = sStatusCode
                            ' Only for the bank tested here is the payment's invoice amount set on
                            ' the invoice before the structured reader runs.
                            If oCargo.Bank = BabelFiles.Bank.DanskeBank_SE Then
                                bx.MON_InvoiceAmount = nMON_InvoiceAmount
                            End If
                            ' Context text made of localized labels with the message id,
                            ' counterparty name, invoice amount and first bank reference. The
                            ' Catch below builds the same text for its error message.
                            sTmp = LRS(11047, Nothing, Nothing, Nothing) & sCargoREF
                            sTmp = sTmp & vbCrLf & LRS(60086, Nothing, Nothing, Nothing) & ": " & sE_Name
                            sTmp = sTmp & vbCrLf & LRS(40104, Nothing, Nothing, Nothing) & " " & ConvertFromAmountToString(nMON_InvoiceAmount, " ", ",")
                            sTmp = sTmp & vbCrLf & LRS(40005, Nothing, Nothing, Nothing) & " " & sREF_Bank1 ' 40005 Bank ref
                            ' Reset before each call so that every Strd starts from the same
                            ' export flag value.
                            bExportoutput = False
                            bTmp = bx.ReadCamt054_Structured(nodStructured, nsMgr, sFileNameIn, sBatchCounter, sTmp, nodUstrd, sPayCode, False, bExportoutput)
                            ' Have more Norwegian paymenttypes been added?
                            If IsOCR(sPayCode) And bx.Unique_Id = "" Then
                                If bx.InvoiceNo <> "" Then
                                    ' rewrite paycode? i.e.
                                    ' "601" if not "629" etc
                                    sPayCode = "629"
                                Else
                                    sPayCode = "601"
                                End If
                            End If

                        Next nodStructured
                        ' Checked after each RmtInf: if exactly one invoice exists and it came
                        ' back with a zero amount, it takes the payment's invoice and transferred
                        ' amounts.
                        If oInvoices.Count = 1 Then
                            If bx.MON_InvoiceAmount = 0 Then
                                bx.MON_InvoiceAmount = nMON_InvoiceAmount
                                bx.MON_TransferredAmount = nMON_TransferredAmount
                            End If
                        End If
                    Next ' node_rmtinf

                Else
                    ' Unstructured path: one invoice per RmtInf, each read by ReadCamt054 with the
                    ' whole RmtInf node and the same context text.
                    For Each nod In nodRmtInf
                        bx = oInvoices.Add("")
                        bx.objFile = oFile
                        If bProfileInUse Then
                            bx.VB_Profile = oProfile
                        End If
                        bx.Cargo = oCargo
                        bx.ImportFormat = iImportFormat
                        bx.StatusCode = sStatusCode
                        sTmp = LRS(11047, Nothing, Nothing, Nothing) & sCargoREF
                        sTmp = sTmp & vbCrLf & LRS(60086, Nothing, Nothing, Nothing) & ": " & sE_Name
                        sTmp = sTmp & vbCrLf & LRS(40104, Nothing, Nothing, Nothing) & " " & ConvertFromAmountToString(nMON_InvoiceAmount, " ", ",")
                        sTmp = sTmp & vbCrLf & LRS(40005, Nothing, Nothing, Nothing) & " " & sREF_Bank1 ' 40005 Bank ref

                        bTmp = bx.ReadCamt054(nod, nsMgr, sFileNameIn, sBatchCounter, sTmp)
                        ' Same fallback as on the structured path: a sole invoice with a zero
                        ' amount inherits the payment's amounts.
                        If Me.Invoices.Count = 1 And bx.MON_InvoiceAmount = 0 Then
                            bx.MON_InvoiceAmount = nMON_InvoiceAmount
                            bx.MON_TransferredAmount = nMON_TransferredAmount
                        End If
                        ' Free text is attached only to the first invoice, because the check
                        ' requires the collection to hold exactly one invoice at that moment.
                        If oCargo.Bank = BabelFiles.Bank.SocieteGenerale_France Then
                            ' freetext
                            If Me.Invoices.Count = 1 Then
                                nodAdr = nodPayment.SelectSingleNode("ISO:AddtlTxInf", nsMgr)
                                sTmp = ""
                                If Not nodAdr Is Nothing Then
                                    sTmp = nodAdr.InnerText
                                    Do While Len(sTmp) > 0
                                        oTmpFree = bx.Freetexts.Add("")
                                        If Len(sTmp) > 40 Then
                                            oTmpFree.Text = Left(sTmp, 40)
                                            sTmp = Mid(sTmp, 41)
                                        Else
                                            oTmpFree.Text = Mid(sTmp, 1, (Len(sTmp)))
                                            sTmp = ""
                                        End If
                                    Loop
                                End If
                            End If
                        End If
                    Next nod
                End If
            End If
            ' With several invoices, the result is True whatever the last reader returned.
            If Me.Invoices.Count > 1 Then
                bTmp = True
            End If

            ' With a profile in use, the own account and own reference select the output file id
            ' through CheckAccountNo.
            If bProfileInUse Then
                iFilenameOut_ID = resource.CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
            End If

            ' Reached only when no exception occurred; the Catch always throws, so a failure never
            ' returns False.
            ReadCamt053 = bTmp

        Catch ex As Exception

            ' A message that already starts with BBBBB comes from a nested reader that has added
            ' its own context. It is rethrown with the same text so the message is wrapped only
            ' once.
            If Left(ex.Message, 5) = "BBBBB" Then
                Throw New Exception(ex.Message)
            End If

            ' Rebuilds the context text, reading the invoice amount through the MON_InvoiceAmount
            ' property. It then wraps the message under the BBBBB prefix, so callers further up
            ' pass it on untouched.
            sTmp = LRS(11047, Nothing, Nothing, Nothing) & sCargoREF
            sTmp = sTmp & vbCrLf & LRS(60086, Nothing, Nothing, Nothing) & ": " & sE_Name
            sTmp = sTmp & vbCrLf & LRS(40104, Nothing, Nothing, Nothing) & " " & ConvertFromAmountToString(MON_InvoiceAmount, " ", ",")
            sTmp = sTmp & vbCrLf & LRS(40005, Nothing, Nothing, Nothing) & " " & sREF_Bank1 ' 40005 Bank ref
            Throw New Exception("BBBBBFunction: ReadCamt053_Payment" & vbCrLf & ex.Message & vbCrLf & LRS(11044, sFileNameIn, sBatchCounter, sTmp))

        Finally

            ' Only local references are dropped here; no payment field is changed on either the
            ' success or the error path.
            If Not nodList Is Nothing Then
                'UPGRADE_NOTE: Object nodList may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
                nodList = Nothing
            End If
            If Not nod Is Nothing Then
                'UPGRADE_NOTE: Object nod may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
                nod = Nothing
            End If
            If Not nodDetails Is Nothing Then
                'UPGRADE_NOTE: Object nodDetails may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
                nodDetails = Nothing
            End If
            If Not nodAdr Is Nothing Then
                'UPGRADE_NOTE: Object nodAdr may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
                nodAdr = Nothing
            End If
            If Not nodAddressLines Is Nothing Then
                'UPGRADE_NOTE: Object nodAddressLines may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
                nodAddressLines = Nothing
            End If

        End Try


    End Function



End Class
