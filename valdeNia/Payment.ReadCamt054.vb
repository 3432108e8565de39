Option Compare Text
Option Strict Off
Option Explicit On

Imports vbLog.modLog
Imports System.Linq
Imports System.Xml
Imports valdeNia.BabelFiles
Imports valdeNia.BabelFileFormat

Partial Public Class Payment

    ''' <summary>
    ''' nsMgr must map the "ISO" prefix used by every XPath below. sFileNameIn and sBatchCounter are
    ''' only passed on to the invoice readers and to the error text. None of the ByRef arguments is
    ''' reassigned. The function returns the result of the last invoice reader it called, True when
    ''' no reader ran, and True whenever more than one invoice ends up on the payment. On failure it
    ''' throws rather than returning False.
    ''' </summary>
    Friend Function ReadCamt054(ByRef nodPayment As System.Xml.XmlNode, ByRef nsMgr As System.Xml.XmlNamespaceManager, ByRef sFileNameIn As String, ByVal sBatchCounter As String) As Boolean

        Dim nod As System.Xml.XmlNode = Nothing
        Dim nodComprImpl As System.Xml.XmlNode = Nothing
        Dim nodComprImpl_2 As System.Xml.XmlNode = Nothing
        Dim nodAddress As System.Xml.XmlNode = Nothing
        Dim sProprietaryText As String
        Dim nodExchRate As System.Xml.XmlNode = Nothing
        Dim nodPstlAdr As System.Xml.XmlNodeList = Nothing
        Dim nodRmtInf As System.Xml.XmlNodeList = Nothing
        Dim nodStrd As System.Xml.XmlNodeList = Nothing
        Dim nodUstrd As System.Xml.XmlNodeList = Nothing
        Dim nodStrd_2 As System.Xml.XmlNode = Nothing
        Dim sText As String
        Dim sValue As String = ""
        Dim sValue_2 As String = ""
        Dim dAmount As Double = 0
        Dim sCurr As String = ""
        Dim sMessageID As String
        Dim bx As Boolean
        Dim y, z As DateTime
        Dim bReturnValue As Boolean = True
        Dim x As Integer, x_2 As Integer
        Dim bAddressLineOK As Boolean = False
        Dim oInvoice As valdeNia.Invoice
        Dim oNewInvoice As valdeNia.Invoice
        Dim lCount As Long
        Dim dInvoiceAmount As Double
        Dim oFreetext As Freetext, oNewFreetext As Freetext
        Dim bMultiFreeText As Boolean
        ' A scratch table of address lines, reused for the counterparty and the own-side name
        ' loops and cleared before each fill. Keys run "Adr1", "Adr2" and so on in document order,
        ' and the enumeration below depends on that insertion order to pick the first, second and
        ' third lines.
        Dim dictNameInfo As New Generic.Dictionary(Of String, String)
        Dim pair As KeyValuePair(Of String, String)
        Dim bTextNonStructured As Boolean, bOK As Boolean
        Dim sGLText As String = ""
        Dim bMissingAmtDtls As Boolean = False
        ' Stays True except in the credit-file DBIT case for the two banks tested first. In that
        ' case the credit view is kept, but the amounts are read through the debit-style branch.
        Dim bStandardDebit As Boolean = True
        ' Set only for a structured payment that carries pay code 672 and pay type "I" at one
        ' bank. It is passed to the structured invoice reader and also sends the payment down the
        ' structured path.
        Dim bIsAutogiro As Boolean = False

        Try

            ' bLocalCredit is set again from the cargo on every call, so a DBIT override made for
            ' an earlier entry cannot carry over to this one.
            bLocalCredit = oCargo.Credit

            'Debit/credit indicator
            bStandardDebit = True
            ' A DBIT proprietary type in a credit file marks the entry as a debit. For banks other
            ' than IsZenmeTro/IsDanskeBank the whole entry is then read in the debit view (bLocalCredit
            ' False). For those two banks the credit view is kept, but bStandardDebit False sends
            ' the amounts through the debit-style branch.
            sValue = GetInnerText(nodPayment, "ISO:AmtDtls/ISO:PrtryAmt/ISO:Tp", nsMgr)
            ' Because of Option Compare Text, "dbit" in any letter case triggers the same
            ' override.
            If oCargo.Credit Then
                If sValue = "DBIT" Then
                    If Not bb_utils.IsZenmeTro(oCargo.Bank) And Not bb_utils.IsDanskeBank(oCargo.Bank) Then
                        bLocalCredit = False
                    Else
                        bStandardDebit = False
                    End If
                End If
            End If

            ' Credit view: the XML debtor is the counterparty. The references are collected in a
            ' fixed priority, and each source fills the first empty slot among sREF_Bank1,
            ' sREF_Bank2 and sREF_Own.
            If oCargo.Credit = True And bLocalCredit = True Then
                'This is payment reversal on Norwegian account

                'References
                nod = nodPayment.SelectSingleNode("ISO:Refs", nsMgr)
                If Not nod Is Nothing Then

                    'MessageID
                    sMessageID = GetInnerText(nod, "ISO:MsgId", nsMgr)
                    sREF_MessageID = sMessageID
                    sREF_Bank1 = GetInnerText(nod, "ISO:AcctSvcrRef", nsMgr)

                    ' For pay type "I" the slots fill in order. Example: AcctSvcrRef "A", InstrId
                    ' "B" and TxId "C" give Bank1 "A", Bank2 "B" and Own "C". PmtInfId is
                    ' consulted only when Own is still empty afterwards. If AcctSvcrRef is empty,
                    ' InstrId takes Bank1 and TxId takes Bank2.
                    If sPayType = "I" Then
                        sValue = ""
                        sValue = GetInnerText(nod, "ISO:InstrId", nsMgr)
                        If EmptyString(sREF_Bank1) Then
                            sREF_Bank1 = sValue
                        Else
                            sREF_Bank2 = sValue
                        End If
                        sValue = ""
                        sValue = GetInnerText(nod, "ISO:TxId", nsMgr)
                        If EmptyString(sREF_Bank1) Then
                            sREF_Bank1 = sValue
                        ElseIf EmptyString(sREF_Bank2) Then
                            sREF_Bank2 = sValue
                        Else
                            sREF_Own = sValue
                        End If
                        If EmptyString(sREF_Own) Then
                            sREF_Own = GetInnerText(nod, "ISO:PmtInfId", nsMgr)
                        End If

                        sREF_EndToEnd = GetInnerText(nod, "ISO:EndToEndId", nsMgr)

                        If sREF_EndToEnd = "NONREF" Then 'Used by Blom bank in Norway
                            sREF_EndToEnd = ""
                        End If
                    Else

                        ' For other pay types the own reference falls back from InstrId to
                        ' PmtInfId to the cargo reference, and TxId always becomes the second bank
                        ' reference.
                        sREF_Own = GetInnerText(nod, "ISO:InstrId", nsMgr)
                        If EmptyString(sREF_Own) Then
                            sREF_Own = GetInnerText(nod, "ISO:PmtInfId", nsMgr)
                        End If

                        If EmptyString(sREF_Own) Then
                            sREF_Own = oCargo.REF
                        End If

                        sREF_EndToEnd = GetInnerText(nod, "ISO:EndToEndId", nsMgr)
                        If sREF_EndToEnd = "NONREF" Then 'Used by Blom bank in Norway
                            sREF_EndToEnd = ""
                        End If

                        'TxId
                        sREF_Bank2 = GetInnerText(nod, "ISO:TxId", nsMgr)


                    End If

                    'Chequenumber
                    sValue = GetInnerText(nod, "ISO:ChqNb", nsMgr)

                    ' A cheque number always becomes the primary bank reference. Any earlier Bank1
                    ' moves into Bank2 and replaces what Bank2 held. Example: Bank1 "A", Bank2 "T"
                    ' and cheque "9" give Bank1 "9" and Bank2 "A", so "T" is lost.
                    If Not EmptyString(sValue) Then
                        If Not EmptyString(sREF_Bank1) Then
                            sREF_Bank2 = sREF_Bank1
                        End If
                        sREF_Bank1 = sValue
                    End If

                    sValue = GetInnerText(nod, "ISO:Prtry/ISO:Ref", nsMgr)

                    ' Both Case arms do the same thing, so the proprietary type does not change
                    ' where the reference goes. It lands in the first empty slot of Bank1 or Bank2
                    ' and is dropped if both are already filled.
                    If Not EmptyString(sValue) Then
                        sProprietaryText = GetInnerText(nod, "ISO:Prtry/ISO:Tp", nsMgr)

                        Select Case sProprietaryText
                            Case "ACD" 'French support
                                'First available
                                If EmptyString(sREF_Bank1) Then
                                    sREF_Bank1 = sValue
                                ElseIf EmptyString(sREF_Bank2) Then
                                    sREF_Bank2 = sValue
                                End If
                            Case Else
                                'First available
                                If EmptyString(sREF_Bank1) Then
                                    sREF_Bank1 = sValue
                                ElseIf EmptyString(sREF_Bank2) Then
                                    sREF_Bank2 = sValue
                                End If
                        End Select
                    End If

                    ' For the bank matched here, an empty Bank1 is filled from PmtInfId, or from
                    ' InstrId when PmtInfId is empty too. InstrId also goes into Bank2 when
                    ' PmtInfId did fill Bank1 and Bank2 is still empty.
                    If EmptyString(sREF_Bank1) And bb_utils.IsDanskeBank(oCargo.Bank) Then
                        ' Danske Bank
                        sREF_Bank1 = GetInnerText(nod, "ISO:PmtInfId", nsMgr)
                        If EmptyString(sREF_Bank1) Then
                            sREF_Bank1 = GetInnerText(nod, "ISO:InstrId", nsMgr)
                        Else
                            If EmptyString(sREF_Bank2) Then
                                sREF_Bank2 = GetInnerText(nod, "ISO:InstrId", nsMgr)
                            End If
                        End If

                    End If

                Else 'End Of Refs
                    ' Without a Refs node the only reference available is the cargo's, and it is
                    ' used only when Bank1 has nothing yet.
                    If EmptyString(sREF_Bank1) Then

                        'First available
                        If Not EmptyString(oCargo.REF) Then
                            sREF_Bank1 = oCargo.REF
                        End If
                    End If

                End If 'Not nod Is Nothing

                ' The clearing-system reference is the last source tried for the primary bank
                ' reference.
                If EmptyString(sREF_Bank1) Then
                    sREF_Bank1 = GetInnerText(nod, "ISO:ClrSysRef", nsMgr)
                End If

            Else 'End if Credit on Norwegian Account

                ' Debit view (debit file, or a DBIT entry at other banks): the XML creditor is the
                ' counterparty. AcctSvcrRef, InstrId/PmtInfId, EndToEndId and TxId go straight
                ' into their own slots, without the cascading used in the credit view.
                nod = nodPayment.SelectSingleNode("ISO:Refs", nsMgr)
                If Not nod Is Nothing Then

                    'References
                    'MessageID
                    sMessageID = GetInnerText(nod, "ISO:MsgId", nsMgr)
                    sREF_MessageID = sMessageID

                    'Bank reference
                    sREF_Bank1 = GetInnerText(nod, "ISO:AcctSvcrRef", nsMgr)

                    sREF_Own = GetInnerText(nod, "ISO:InstrId", nsMgr)
                    If EmptyString(sREF_Own) Then
                        sREF_Own = GetInnerText(nod, "ISO:PmtInfId", nsMgr)
                    End If

                    sREF_EndToEnd = GetInnerText(nod, "ISO:EndToEndId", nsMgr)
                    If sREF_EndToEnd = "NONREF" Then 'Used by Blom bank in Norway
                        sREF_EndToEnd = ""
                    End If

                    sREF_Bank2 = GetInnerText(nod, "ISO:TxId", nsMgr)


                    'Chequenumber
                    sValue = GetInnerText(nod, "ISO:ChqNb", nsMgr)

                    If Not EmptyString(sValue) Then
                        If Not EmptyString(sREF_Bank1) Then
                            sREF_Bank2 = sREF_Bank1
                        End If
                        sREF_Bank1 = sValue
                    End If
                    ' The cargo reference is used only when both bank slots are empty. Because
                    ' this runs before the proprietary reference is read, a non-empty cargo
                    ' reference pushes that proprietary reference into Bank2.
                    If EmptyString(sREF_Bank1) And EmptyString(sREF_Bank2) Then
                        sREF_Bank1 = oCargo.REF
                    End If
                    sValue = GetInnerText(nod, "ISO:Prtry/ISO:Ref", nsMgr)

                    If Not EmptyString(sValue) Then
                        sProprietaryText = GetInnerText(nod, "ISO:Prtry/ISO:Tp", nsMgr)

                        Select Case sProprietaryText
                            Case "ACD" 'French support
                                'First available
                                If EmptyString(sREF_Bank1) Then
                                    sREF_Bank1 = sValue
                                ElseIf EmptyString(sREF_Bank2) Then
                                    sREF_Bank2 = sValue
                                End If
                            Case Else
                                'First available
                                If EmptyString(sREF_Bank1) Then
                                    sREF_Bank1 = sValue
                                ElseIf EmptyString(sREF_Bank2) Then
                                    sREF_Bank2 = sValue
                                End If
                        End Select
                    End If
                    ' PmtInfId is the last fallback for the second bank reference, and it can
                    ' repeat the value already used for sREF_Own.
                    If EmptyString(sREF_Bank2) Then
                        sREF_Bank2 = GetInnerText(nod, "ISO:PmtInfId", nsMgr)
                    End If

                End If

            End If
            ' With no AmtDtls node the amount blocks are skipped entirely, including the
            ' zero-amount fallbacks further down. Invoice and transferred amounts then keep
            ' whatever the payment held before this call.
            nod = nodPayment.SelectSingleNode("ISO:AmtDtls", nsMgr)

            If nod Is Nothing Then
                bMissingAmtDtls = True
            Else
                bMissingAmtDtls = False
                ' This branch covers debit files, the debit view after a DBIT override, and the
                ' DBIT entries at the two banks that kept the credit view. Here the booked
                ' transaction amount is treated as the account amount and the other amounts are
                ' derived from it. Plain credit entries take the Else branch, where TxAmt is the
                ' invoice amount.
                If oCargo.Credit = False Or bLocalCredit = False Or bStandardDebit = False Then
                    'Amount
                    sValue = GetInnerText(nod, "ISO:TxAmt/ISO:Amt", nsMgr)
                    If Not EmptyString(sValue) Then
                        dAmount = CDbl(ConvertToAmount(sValue, "", ".", True, True))
                        sCurr = ""
                        sCurr = nod.SelectSingleNode("ISO:TxAmt/ISO:Amt", nsMgr).Attributes.GetNamedItem("Ccy").Value
                        nMON_AccountAmount = dAmount
                        sMON_AccountCurrency = sCurr
                    End If
                    'ExchangeRate
                    nodExchRate = nod.SelectSingleNode("ISO:TxAmt/ISO:CcyXchg", nsMgr)
                    ' Val parses the rate with "." as the decimal point whatever the culture and
                    ' stops at the first character it cannot read, so "9.85" gives 9.85. A missing
                    ' rate means 1. When a contract id is present, the same rate is also stored as
                    ' the forward-contract rate. sCurr is reused here to hold the contract id, not
                    ' a currency.
                    If Not nodExchRate Is Nothing Then
                        sValue = GetInnerText(nodExchRate, "ISO:XchgRate", nsMgr)
                        sCurr = GetInnerText(nodExchRate, "ISO:CtrctId", nsMgr)
                        If Not EmptyString(sValue) Then
                            nMON_AccountExchRate = Val(sValue)
                        Else
                            nMON_AccountExchRate = 1
                        End If
                        If Not EmptyString(sCurr) Then
                            sFRW_ForwardContractNo = sCurr
                            If Not EmptyString(sValue) Then
                                nFRW_ForwardContractRate = Val(sValue)
                            End If
                        End If
                    End If
                    nodExchRate = Nothing
                    sValue = GetInnerText(nod, "ISO:InstdAmt/ISO:Amt", nsMgr)
                    ' The instructed amount is used only while the originally paid amount is still
                    ' 0. In that case it becomes originally paid, invoice and transferred amount
                    ' together. In every other case, including an InstdAmt that arrives when
                    ' originally paid is already non-zero, all three are copied from the account
                    ' amount.
                    If Not EmptyString(sValue) And nMON_OriginallyPaidAmount = 0 Then
                        dAmount = CDbl(ConvertToAmount(sValue, "", ".", True, True))
                        sCurr = ""
                        sCurr = nod.SelectSingleNode("ISO:InstdAmt/ISO:Amt", nsMgr).Attributes.GetNamedItem("Ccy").Value
                        nMON_OriginallyPaidAmount = dAmount
                        sMON_OriginallyPaidCurrency = sCurr
                        nMON_InvoiceAmount = dAmount
                        sMON_InvoiceCurrency = sCurr
                        nMON_TransferredAmount = dAmount
                        sMON_TransferCurrency = sCurr
                        bAmountSetInvoice = True
                        bAmountSetTransferred = True

                    Else
                        nMON_OriginallyPaidAmount = nMON_AccountAmount
                        sMON_OriginallyPaidCurrency = sMON_AccountCurrency
                        nMON_InvoiceAmount = nMON_AccountAmount
                        sMON_InvoiceCurrency = sMON_AccountCurrency
                        nMON_TransferredAmount = nMON_AccountAmount
                        sMON_TransferCurrency = sMON_AccountCurrency
                    End If
                    ' An exchange rate under InstdAmt replaces the one from TxAmt. Here a missing
                    ' XchgRate text gives 0, not the 1 used in the TxAmt block.
                    nodExchRate = nod.SelectSingleNode("ISO:InstdAmt/ISO:CcyXchg", nsMgr)
                    If Not nodExchRate Is Nothing Then
                        sValue = GetInnerText(nodExchRate, "ISO:XchgRate", nsMgr)
                        If Not EmptyString(sValue) Then
                            nMON_AccountExchRate = Val(sValue)
                        Else
                            nMON_AccountExchRate = 0
                        End If
                    End If
                    ' The counter-value amount is only a fallback for the account amount when
                    ' TxAmt gave none.
                    If nMON_AccountAmount = 0 Then
                        sValue = GetInnerText(nod, "ISO:CntrValAmt/ISO:Amt", nsMgr)
                        If Not EmptyString(sValue) Then
                            dAmount = CDbl(ConvertToAmount(sValue, "", ".", True, True))
                            sCurr = ""
                            sCurr = nod.SelectSingleNode("ISO:CntrValAmt/ISO:Amt", nsMgr).Attributes.GetNamedItem("Ccy").Value
                            nMON_AccountAmount = dAmount
                            sMON_AccountCurrency = sCurr
                        End If
                    End If
                    ' nodExchRate is reused to hold the proprietary amount type node. IBS changes
                    ' the originally paid and transferred amounts but leaves the invoice amount
                    ' alone. Types other than IBS and DBIT, and an empty type, change nothing.
                    nodExchRate = nod.SelectSingleNode("ISO:PrtryAmt/ISO:Tp", nsMgr)
                    If Not nodExchRate Is Nothing Then
                        Select Case nodExchRate.InnerText
                            Case "IBS"
                                sValue = GetInnerText(nod, "ISO:PrtryAmt/ISO:Amt", nsMgr)
                                If Not EmptyString(sValue) Then
                                    dAmount = CDbl(ConvertToAmount(sValue, "", ".", True, True))
                                    sCurr = ""
                                    sCurr = nod.SelectSingleNode("ISO:PrtryAmt/ISO:Amt", nsMgr).Attributes.GetNamedItem("Ccy").Value
                                    nMON_OriginallyPaidAmount = dAmount
                                    sMON_OriginallyPaidCurrency = sCurr
                                    nMON_TransferredAmount = dAmount
                                    sMON_TransferCurrency = sCurr
                                End If
                            Case "DBIT"
                                ' In a credit file a DBIT amount is stored negated in all three
                                ' amounts. Example: PrtryAmt 250.00 gives -250.00 as originally
                                ' paid, transferred and invoice amount.
                                If oCargo.Credit Then 'Creditinvoice in Credit-file
                                    sValue = GetInnerText(nod, "ISO:PrtryAmt/ISO:Amt", nsMgr)
                                    If Not EmptyString(sValue) Then
                                        dAmount = CDbl(ConvertToAmount(sValue, "", ".", True, True))
                                        sCurr = ""
                                        sCurr = nod.SelectSingleNode("ISO:PrtryAmt/ISO:Amt", nsMgr).Attributes.GetNamedItem("Ccy").Value
                                        nMON_OriginallyPaidAmount = dAmount * -1
                                        sMON_OriginallyPaidCurrency = sCurr
                                        nMON_TransferredAmount = dAmount * -1
                                        sMON_TransferCurrency = sCurr
                                        nMON_InvoiceAmount = dAmount * -1
                                        sMON_InvoiceCurrency = sCurr
                                    End If
                                End If
                            Case ""
                        End Select
                        ' This runs only when a PrtryAmt type node exists. An account amount that
                        ' is still empty then takes the transferred amount and its currency.
                        If nMON_AccountAmount = 0 And EmptyString(sMON_AccountCurrency) Then
                            nMON_AccountAmount = nMON_TransferredAmount
                            sMON_AccountCurrency = sMON_TransferCurrency
                        End If

                    End If


                    ' charges -treated lower in routine fra v 2.x

                    'Chargebearer - this must be unique for all paymenttypes !!!!!!!!!!!!!
                    'Chrgs/Br
                    '          Code Name                             Definition
                    '           CRED Borne by Creditor                All transaction charges
                    '                                                 must be borne by the creditor.
                    '           DEBT Borne by Debtor                  All transaction charges
                    '                                                 must be borne by the debtor.
                    '           SHAR Shared                           In a credit transfer context, means that transaction
                    '                                                 charges on the sender's side are to be borne by the
                    '                                                 debtor, transaction charges on the receiver's side are
                    '                                                 to be borne by the creditor.
                    '                                                 In a direct debit context, means that transaction
                    '                                                 charges on the sender's side are to be borne by the
                    '                                                 creditor, transaction charges on the receiver's side are
                    '                                                 to be borne by the debtor.
                    '           SLEV Following Service Level          Charges are to be applied following the rules agreed
                    '                                                 in the service level and/or scheme.
                    sValue = GetInnerText(nodPayment, "ISO:Chrgs/ISO:Br", nsMgr)
                    ' In this branch the bearer code is applied at once. SLEV and unknown or
                    ' missing codes get the same flags as SHAR. The Chrgs block below reads the
                    ' same element again but only reacts to CRED, DEBT and SHAR, so for the other
                    ' codes these flags stay.
                    Select Case sValue
                        Case "CRED"
                            bMON_ChargeMeDomestic = False
                            bMON_ChargeMeAbroad = False
                        Case "DEBT"
                            bMON_ChargeMeDomestic = True
                            bMON_ChargeMeAbroad = True
                        Case "SHAR", "SLEV"
                            bMON_ChargeMeDomestic = True
                            bMON_ChargeMeAbroad = False
                        Case Else
                            bMON_ChargeMeDomestic = True
                            bMON_ChargeMeAbroad = False
                    End Select
                Else 'End if bLocalCredit
                    If nod Is Nothing Then
                        nMON_InvoiceAmount = 0
                        nMON_TransferredAmount = 0
                    Else
                        ' Amount / Curr
                        sValue = GetInnerText(nod, "ISO:TxAmt/ISO:Amt", nsMgr)

                        If Not EmptyString(sValue) Then
                            dAmount = CDbl(ConvertToAmount(sValue, "", ".", True, True))
                            sCurr = ""
                            sCurr = nod.SelectSingleNode("ISO:TxAmt/ISO:Amt", nsMgr).Attributes.GetNamedItem("Ccy").Value
                            nMON_InvoiceAmount = dAmount
                            sMON_InvoiceCurrency = sCurr
                            nMON_TransferredAmount = dAmount
                            sMON_TransferCurrency = sCurr
                            bAmountSetInvoice = True
                            bAmountSetTransferred = True
                        Else
                            sValue = GetInnerText(nod, "ISO:PrtryAmt/ISO:Amt", nsMgr)
                            If Not EmptyString(sValue) Then
                                dAmount = CDbl(ConvertToAmount(sValue, "", ".", True, True))
                                sCurr = ""
                                sCurr = nod.SelectSingleNode("ISO:PrtryAmt/ISO:Amt", nsMgr).Attributes.GetNamedItem("Ccy").Value
                                nMON_InvoiceAmount = dAmount
                                sMON_InvoiceCurrency = sCurr
                                nMON_TransferredAmount = dAmount
                                sMON_TransferCurrency = sCurr
                                bAmountSetInvoice = True
                                bAmountSetTransferred = True
                            End If
                        End If

                        ' ExchRate
                        nodExchRate = nod.SelectSingleNode("ISO:TxAmt/ISO:CcyXchg", nsMgr)
                        If nodExchRate Is Nothing Then
                            nodExchRate = nod.SelectSingleNode("ISO:PrtryAmt/ISO:CcyXchg", nsMgr)
                        End If
                        If Not nodExchRate Is Nothing Then
                            sValue = GetInnerText(nodExchRate, "ISO:XchgRate", nsMgr)
                            sCurr = GetInnerText(nodExchRate, "ISO:CtrctId", nsMgr)
                            If EmptyString(sCurr) Then
                                If Not EmptyString(sValue) Then
                                    nMON_AccountExchRate = Val(sValue)
                                End If
                            Else
                                If Not EmptyString(sValue) Then
                                    sFRW_ForwardContractNo = sCurr
                                    nFRW_ForwardContractRate = Val(sValue)
                                End If
                            End If
                        End If
                        nodExchRate = Nothing

                        ' Get Countervalueamount;
                        'CntrValAmt is delivered if currency conversion has been done
                        sValue = GetInnerText(nod, "ISO:CntrValAmt/ISO:Amt", nsMgr)
                        If Not EmptyString(sValue) Then
                            dAmount = CDbl(ConvertToAmount(sValue, "", ".", True, True))
                            sCurr = ""
                            sCurr = nod.SelectSingleNode("ISO:CntrValAmt/ISO:Amt", nsMgr).Attributes.GetNamedItem("Ccy").Value
                            nMON_AccountAmount = dAmount
                            sMON_AccountCurrency = sCurr
                            ' For this bank a counter value within 2 of the transferred amount is
                            ' treated as equal to it. Example: transferred 1000.00 and counter
                            ' value 1001.50 differ by 1.50, so the account amount becomes 1000.00.
                            ' A counter value of 1003.00 would be kept.
                            If oCargo.Bank = BabelFiles.Bank.Miderel_eGateway Then
                                'Changes due to Miderel Online Payments,
                                'Miderel delivers the amount in dkk used to pay the invoice if payment currency is NOK and inv in DKK
                                ' This leaves us with no account difference in such cases!!!
                                ' we'll correct this by setting account amount equal to payed amount if error is less than 2
                                If Math.Abs(nMON_TransferredAmount - nMON_AccountAmount) < 2 Then
                                    nMON_AccountAmount = nMON_TransferredAmount
                                End If
                            End If
                        End If

                        ' PrtryAmt
                        nodExchRate = nod.SelectSingleNode("ISO:PrtryAmt/ISO:Tp", nsMgr)
                        If Not nodExchRate Is Nothing Then
                            Select Case nodExchRate.InnerText
                                Case "IBS"
                                    sValue = GetInnerText(nod, "ISO:PrtryAmt/ISO:Amt", nsMgr)
                                    If Not EmptyString(sValue) Then
                                        dAmount = CDbl(ConvertToAmount(sValue, "", ".", True, True))
                                        sCurr = ""
                                        sCurr = nod.SelectSingleNode("ISO:PrtryAmt/ISO:Amt", nsMgr).Attributes.GetNamedItem("Ccy").Value
                                        ' For this bank, an IBS proprietary amount becomes the
                                        ' invoice and transferred amount, and the earlier invoice
                                        ' amount moves to originally paid. Example: TxAmt 500 and
                                        ' IBS 480 give originally paid 500 and invoice/transferred
                                        ' 480. Other banks only take IBS as the originally paid
                                        ' amount.
                                        If oCargo.Bank = BabelFiles.Bank.DnBNOR_INPS Then
                                            nMON_OriginallyPaidAmount = nMON_InvoiceAmount
                                            sMON_OriginallyPaidCurrency = sMON_InvoiceCurrency
                                            nMON_InvoiceAmount = dAmount
                                            sMON_InvoiceCurrency = sCurr
                                            nMON_TransferredAmount = nMON_InvoiceAmount
                                            sMON_TransferCurrency = sMON_InvoiceCurrency
                                        Else
                                            nMON_OriginallyPaidAmount = dAmount
                                            sMON_OriginallyPaidCurrency = sCurr
                                        End If
                                    End If
                                Case ""
                            End Select
                        End If 'Not Nothing
                        ' InstdAmt
                        sValue = GetInnerText(nod, "ISO:InstdAmt/ISO:Amt", nsMgr)
                        If Not EmptyString(sValue) Then
                            sCurr = ""
                            sCurr = nod.SelectSingleNode("ISO:InstdAmt/ISO:Amt", nsMgr).Attributes.GetNamedItem("Ccy").Value
                            ' An instructed amount in the invoice currency replaces originally
                            ' paid only if it is larger. Example: 100 NOK against 80 NOK becomes
                            ' 100, but 70 NOK is ignored. In any other currency it always replaces
                            ' originally paid, together with its currency.
                            If sCurr = sMON_InvoiceCurrency Then
                                If CDbl(ConvertToAmount(sValue, "", ".", True, True)) > nMON_OriginallyPaidAmount Then
                                    dAmount = CDbl(ConvertToAmount(sValue, "", ".", True, True))
                                    nMON_OriginallyPaidAmount = dAmount
                                    sMON_OriginallyPaidCurrency = sCurr
                                End If
                            Else
                                dAmount = CDbl(ConvertToAmount(sValue, "", ".", True, True))
                                nMON_OriginallyPaidAmount = dAmount
                                sMON_OriginallyPaidCurrency = sCurr
                            End If
                        End If
                    End If

                    'For paymenttypes where sum only are stated in TXS-row
                    ' - where credit account only is specified and amount is in curr of account ;
                    If IsEqualAmount(nMON_OriginallyPaidAmount, 0) Then
                        nMON_OriginallyPaidAmount = nMON_TransferredAmount
                        sMON_OriginallyPaidCurrency = sMON_TransferCurrency
                    End If
                    If IsEqualAmount(nMON_InvoiceAmount, 0) Then
                        If IsEqualAmount(nMON_TransferredAmount, 0) Then
                            nMON_InvoiceAmount = nMON_OriginallyPaidAmount
                            sMON_InvoiceCurrency = sMON_OriginallyPaidCurrency
                            nMON_TransferredAmount = nMON_OriginallyPaidAmount
                            sMON_TransferCurrency = sMON_OriginallyPaidCurrency
                        Else
                            nMON_InvoiceAmount = nMON_TransferredAmount
                            sMON_InvoiceCurrency = sMON_TransferCurrency
                        End If
                    End If
                    If IsEqualAmount(nMON_AccountAmount, 0) Then
                        nMON_AccountAmount = nMON_TransferredAmount
                        sMON_AccountCurrency = sMON_TransferCurrency
                    End If

                End If 'else part of if bLocalcredit

            End If
            'Charges
            nod = nodPayment.SelectSingleNode("ISO:Chrgs", nsMgr)
            ' Charges are read for every direction. The amount and its currency go into the charge
            ' fields. The bearer code only changes the charge flags for CRED, DEBT and SHAR, so
            ' other codes keep whatever the amount block set.
            If Not nod Is Nothing Then
                sValue = GetInnerText(nod, "ISO:Br", nsMgr)
                sValue_2 = GetInnerText(nod, "ISO:Amt", nsMgr)
                If Not EmptyString(sValue_2) Then
                    dAmount = CDbl(ConvertToAmount(sValue_2, "", ".", True, True))
                    nMON_ChargesAmount = dAmount
                    sMON_ChargesCurrency = nod.SelectSingleNode("ISO:Amt", nsMgr).Attributes.GetNamedItem("Ccy").Value
                End If

                'Chargebearer - this must be unique for all paymenttypes !!!!!!!!!!!!!
                'Chrgs/Br
                '          Code Name                             Definition
                '           CRED Borne by Creditor                All transaction charges
                '                                                 must be borne by the creditor.
                '           DEBT Borne by Debtor                  All transaction charges
                '                                                 must be borne by the debtor.
                '           SHAR Shared                           In a credit transfer context, means that transaction
                '                                                 charges on the sender's side are to be borne by the
                '                                                 debtor, transaction charges on the receiver's side are
                '                                                 to be borne by the creditor.
                '                                                 In a direct debit context, means that transaction
                '                                                 charges on the sender's side are to be borne by the
                '                                                 creditor, transaction charges on the receiver's side are
                '                                                 to be borne by the debtor.
                '           SLEV Following Service Level          Charges are to be applied following the rules agreed
                '                                                 in the service level and/or scheme.
                Select Case sValue
                    Case "CRED"
                        bMON_ChargeMeDomestic = False
                        bMON_ChargeMeAbroad = False
                    Case "DEBT"
                        bMON_ChargeMeDomestic = True
                        bMON_ChargeMeAbroad = True
                    Case "SHAR"
                        bMON_ChargeMeDomestic = True
                        bMON_ChargeMeAbroad = False
                End Select

            Else
                ' Without a Chrgs node, this bank puts charges into free text that must start with
                ' "Charges: " (9 characters). It is followed by a three-letter currency at offset
                ' 9 and a 7-character amount field at offset 12. Example: "Charges: nok  125.00
                ' ..." gives currency "NOK" and amount text "125.00".
                If oCargo.Bank = BabelFiles.Bank.Danske_Bank_NO Then
                    sValue = GetInnerText(nodPayment, "ISO:AddtlTxInf", nsMgr)
                    If Not EmptyString(sValue) Then
                        ' A length above 20 guarantees that both fixed-offset substrings (offset 9
                        ' for 3 characters, offset 12 for 7) lie inside the string.
                        If sValue.Length > 20 Then
                            If sValue.Substring(0, 9) = "Charges: " Then
                                sCurr = sValue.Substring(9, 3)
                                bOK = True
                                ' All three currency characters must be letters, otherwise nothing
                                ' is stored.
                                For x = 0 To sCurr.Length - 1
                                    If Not Char.IsLetter(sCurr.Chars(x)) Then
                                        bOK = False
                                    End If
                                Next x
                                If bOK = True Then
                                    sCurr = sCurr.ToUpper
                                    ' Now, read the amount
                                    sText = sValue.Substring(12, 7)
                                    sText = sText.Trim
                                    ' The trimmed amount text must pass vbIsNumeric with digits
                                    ' and "." allowed, be longer than 3 characters, and have its
                                    ' "." exactly third from the end. The dot is then removed, so
                                    ' "125.00" becomes "12500", and "12.5" or "125" are rejected.
                                    If vbIsNumeric(sText, "0123456789.") Then
                                        If Not EmptyString(sText) Then
                                            If sText.Length > 3 Then
                                                If sText.Substring(sText.Length - 3, 1) = "." Then
                                                    sText = sText.Replace(".", "")
                                                Else
                                                    bOK = False
                                                End If
                                            Else
                                                bOK = False
                                            End If
                                        Else
                                            bOK = False
                                        End If
                                    Else
                                        bOK = False
                                    End If
                                End If
                                If bOK = True Then
                                    ' Under Option Strict Off the digit string converts implicitly
                                    ' to the numeric charge amount, so "12500" is stored as 12500.
                                    nMON_ChargesAmount = sText
                                    sMON_ChargesCurrency = sCurr
                                End If
                            End If
                        End If
                    End If


                End If
            End If

            'Account information
            If oCargo.Credit = True And bLocalCredit = True Then
                nod = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:DbtrAcct", nsMgr)
            Else
                nod = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:CdtrAcct", nsMgr)
            End If
            If Not nod Is Nothing Then
                'IBAN
                sValue = GetInnerText(nod, "ISO:Id/ISO:IBAN", nsMgr)

                If EmptyString(sValue) Then
                    'Other (normal accountnumber)
                    sValue_2 = GetInnerText(nod, "ISO:Id/ISO:Othr/ISO:Id", nsMgr)

                    'Different accounttypes
                    sText = GetInnerText(nod, "ISO:Id/ISO:Othr/ISO:SchmeNm/ISO:Prtry", nsMgr)
                    If EmptyString(sText) Then
                        sText = GetInnerText(nod, "ISO:Id/ISO:Othr/ISO:SchmeNm/ISO:Cd", nsMgr)
                    End If
                End If

                ' An IBAN leaves eE_AccountType unchanged. For an Othr id, BGNR and PGNR select
                ' the giro types, "OCR PBS" keeps the current type, and any other or empty scheme
                ' means a bank account.
                If Not EmptyString(sValue) Then
                    ' sAccount is always IBAN-account
                    sE_Account = sValue
                Else
                    If Not EmptyString(sValue_2) Then
                        sE_Account = sValue_2
                        Select Case sText
                            Case "BGNR"
                                eE_AccountType = AccountType.SE_Bankgiro
                            Case "PGNR"
                                eE_AccountType = AccountType.SE_PlusGiro
                            Case "OCR PBS"
                            Case Else
                                eE_AccountType = AccountType.SE_Bankaccount
                        End Select
                    End If
                End If
            End If 'Not nod Is Nothing

            'Get BeneficiaryName and address
            'Ustructured and structured
            If oCargo.Credit = True And bLocalCredit = True Then
                ' The counterparty party node is Dbtr in the credit view and Cdtr otherwise. When
                ' that node is missing, the ultimate party stands in for it. When it exists, the
                ' ultimate party is kept in nodComprImpl_2 for the second pass.
                nod = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:Dbtr", nsMgr)
            Else
                nod = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:Cdtr", nsMgr)
            End If

            If nod Is Nothing Then
                'Overstyres hvis UltmtDbtr finnes.
                If oCargo.Credit = True And bLocalCredit = True Then
                    nod = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:UltmtDbtr", nsMgr)
                Else
                    nod = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:UltmtCdtr", nsMgr)
                End If
            Else
                'Store supplierdata in case we don't find ultimate
                nodComprImpl_2 = Nothing
                If oCargo.Credit = True And bLocalCredit = True Then
                    nodComprImpl_2 = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:UltmtDbtr", nsMgr)
                Else
                    nodComprImpl_2 = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:UltmtCdtr", nsMgr)
                End If
            End If

            ' Pass 1 fills the sE_* fields from the party node, and pass 2 fills the sUltimateE_*
            ' fields from the ultimate node kept earlier. When the party node was missing,
            ' nodComprImpl_2 is still Nothing from its declaration, so pass 2 does nothing and the
            ' ultimate data sits in the sE_* fields instead.
            For x_2 = 1 To 2

                If x_2 = 2 Then
                    nod = nodComprImpl_2
                    bOK = True 'Only do it for ultimate
                Else
                    bOK = False
                End If

                If Not nod Is Nothing Then
                    'Get E_Name, structered or unstructured - both are stored in sE_Name

                    sValue = GetInnerText(nod, "ISO:Nm", nsMgr)

                    ' Names are capped at 70 characters. Example: an 85-character name keeps
                    ' characters 1-70, and the rest is not stored.
                    If sValue.Length > 70 Then
                        If bOK Then
                            sUltimateE_Name = sValue.Substring(0, 70)
                        Else
                            sE_Name = sValue.Substring(0, 70)
                        End If
                        sValue = sValue.Substring(70)
                    Else
                        If bOK Then
                            sUltimateE_Name = sValue
                        Else
                            sE_Name = sValue
                        End If
                    End If

                    'Address
                    'Unstructured (AdressLine(s))
                    nodComprImpl = nod.SelectSingleNode("ISO:PstlAdr", nsMgr)
                    If Not nodComprImpl Is Nothing Then

                        nodPstlAdr = nodComprImpl.SelectNodes("ISO:AdrLine", nsMgr)

                        bAddressLineOK = False

                        ' bAddressLineOK is True when the address has no AdrLine elements. That
                        ' sends it to the structured StrtNm branch, while False means unstructured
                        ' lines are present.
                        If Not nodPstlAdr Is Nothing Then
                            If nodPstlAdr.Count = 0 Then
                                bAddressLineOK = True
                            End If
                        End If

                        If bAddressLineOK = False Then
                            x = 0
                            dictNameInfo.Clear()
                            'OK, loop through the elements to store them
                            For Each nodAddress In nodPstlAdr
                                x = x + 1
                                dictNameInfo.Add("Adr" & x.ToString, nodAddress.InnerText)
                            Next nodAddress

                            ' When the name is still empty, the first address line serves as the
                            ' name. A first line longer than 70 characters has its overflow
                            ' appended to Adr2 with a space, while a line that fits is blanked so
                            ' it is not used again as an address. In pass 2 this tests sE_Name,
                            ' not the ultimate name.
                            If EmptyString(sE_Name) = True Then
                                'Fill in account holder name
                                sValue = dictNameInfo("Adr1")
                                If sValue.Length > 70 Then
                                    If bOK Then
                                        sUltimateE_Name = sValue.Substring(0, 70)
                                    Else
                                        sE_Name = sValue.Substring(0, 70)
                                    End If
                                    dictNameInfo("Adr2") = dictNameInfo("Adr2") & " " & sValue.Substring(70)
                                Else
                                    If bOK Then
                                        sUltimateE_Name = sValue
                                    Else
                                        sE_Name = sValue
                                    End If
                                    dictNameInfo("Adr1") = ""
                                End If
                            End If

                            'Fill in address
                            bx = False
                            'Find first addressline
                            For Each pair In dictNameInfo
                                If pair.Value.Length > 0 Then
                                    bx = True
                                    sValue = pair.Value
                                    If sValue.Length > 70 Then
                                        If bOK Then
                                            sUltimateE_Adr1 = sValue.Substring(0, 70)
                                        Else
                                            sE_Adr1 = sValue.Substring(0, 70)
                                        End If
                                        dictNameInfo(pair.Key) = sValue.Substring(70)
                                    Else
                                        If bOK Then
                                            sUltimateE_Adr1 = sValue
                                        Else
                                            sE_Adr1 = sValue
                                        End If
                                        dictNameInfo(pair.Key) = ""
                                    End If
                                    Exit For
                                End If
                            Next pair
                            ' Find second addressline
                            If bx = True Then
                                bx = False
                                For Each pair In dictNameInfo
                                    If pair.Value.Length > 0 Then
                                        bx = True
                                        sValue = pair.Value
                                        If sValue.Length > 70 Then
                                            If bOK Then
                                                sUltimateE_Adr2 = sValue.Substring(0, 70)
                                            Else
                                                sE_Adr2 = sValue.Substring(0, 70)
                                            End If
                                            dictNameInfo(pair.Key) = sValue.Substring(70)
                                        Else
                                            If bOK Then
                                                sUltimateE_Adr2 = sValue
                                            Else
                                                sE_Adr2 = sValue
                                            End If
                                            dictNameInfo(pair.Key) = ""
                                        End If
                                        Exit For
                                    End If
                                Next pair
                            End If
                            ' Find third addressline
                            If bx = True Then
                                bx = False
                                For Each pair In dictNameInfo
                                    If pair.Value.Length > 0 Then
                                        bx = True
                                        sValue = pair.Value
                                        If sValue.Length > 70 Then
                                            If bOK Then
                                                sUltimateE_Adr3 = sValue.Substring(0, 70)
                                            Else
                                                sE_Adr3 = sValue.Substring(0, 70)
                                            End If
                                            dictNameInfo(pair.Key) = sValue.Substring(70)
                                        Else
                                            If bOK Then
                                                sUltimateE_Adr3 = sValue
                                            Else
                                                sE_Adr3 = sValue
                                            End If
                                            dictNameInfo(pair.Key) = ""
                                        End If
                                        Exit For
                                    End If
                                Next pair
                            End If
                        Else
                            ' With structured addresses only the street name is used. Its first 35
                            ' characters go to Adr1 and the rest, from character 36 on (Mid$ is
                            ' 1-based), to Adr2. Example: a 40-character street gives 35
                            ' characters and 5 characters.
                            sValue = GetInnerText(nodComprImpl, "ISO:StrtNm", nsMgr)
                            If Not EmptyString(sValue) Then
                                If bOK Then
                                    sUltimateE_Adr1 = Left$(sValue, 35)
                                    If Len(sValue) > 35 Then
                                        sUltimateE_Adr2 = Mid$(sValue, 36)
                                    End If
                                Else
                                    sE_Adr1 = Left$(sValue, 35)
                                    If Len(sValue) > 35 Then
                                        sE_Adr2 = Mid$(sValue, 36)
                                    End If
                                End If
                            End If
                        End If
                        ' Postcode, town and country are read from PstlAdr in both the line-based
                        ' and the structured case.
                        If bOK Then
                            sUltimateE_Zip = GetInnerText(nodComprImpl, "ISO:PstCd", nsMgr)
                            sUltimateE_City = GetInnerText(nodComprImpl, "ISO:TwnNm", nsMgr)
                            sUltimateE_CountryCode = GetInnerText(nodComprImpl, "ISO:Ctry", nsMgr)
                        Else
                            sE_Zip = GetInnerText(nodComprImpl, "ISO:PstCd", nsMgr)
                            sE_City = GetInnerText(nodComprImpl, "ISO:TwnNm", nsMgr)
                            sE_CountryCode = GetInnerText(nodComprImpl, "ISO:Ctry", nsMgr)
                        End If
                    End If

                    'Get org-no - structured only
                    nodComprImpl = nod.SelectSingleNode("ISO:Nm/ISO:Id", nsMgr)

                    ' The organisation number is taken only in pass 1, for the main party. A value
                    ' under Nm/Id is read first. An Id/OrgId/Othr/Id directly under the party then
                    ' overrides it, because it is read afterwards.
                    If bOK = False Then
                        If Not nodComprImpl Is Nothing Then
                            ' GetInnerText on OrgId returns the combined text of all its children,
                            ' so the narrower Othr/Id path is only tried when OrgId is empty or
                            ' absent.
                            sValue = GetInnerText(nodComprImpl, "ISO:OrgId", nsMgr)
                            If Not EmptyString(sValue) Then
                                sE_OrgNo = sValue
                            Else
                                sValue = GetInnerText(nodComprImpl, "ISO:OrgId/ISO:Othr/ISO:Id", nsMgr)
                                If Not EmptyString(sValue) Then
                                    sE_OrgNo = sValue
                                End If
                            End If
                        End If

                        nodComprImpl = nod.SelectSingleNode("ISO:Id", nsMgr)
                        If Not nodComprImpl Is Nothing Then
                            sValue = GetInnerText(nodComprImpl, "ISO:OrgId/ISO:Othr/ISO:Id", nsMgr)
                            If Not EmptyString(sValue) Then
                                sE_OrgNo = sValue
                            End If
                        End If
                    End If
                End If


            Next x_2

            ' For the first bank checked here, an own account that is already set stays as it is
            ' and the XML debtor account is not read. The second test does the same for one cargo
            ' special value when the existing own account is an IBAN and the bank matches.
            If Not EmptyString(sI_Account) And oCargo.Bank = BabelFiles.Bank.Miderel_eGateway Then
                'Miderel: Closedpayments, we don't reaad specified debtor, only acct on payments
            Else
                If (Not EmptyString(sI_Account) And oCargo.Special = "ODIN") And IsIBANNumber(sI_Account, False, False, "") And oCargo.Bank = BabelFiles.Bank.Valvoro Then
                    'Valvoro: Closedpayments, we don't reaad specified debtor, only acct on payments
                Else

                    ' The own account is CdtrAcct in the credit view and DbtrAcct otherwise,
                    ' mirroring the counterparty account above. Only the Prtry scheme name is read
                    ' here, with no Cd fallback. Only BGNR and PGNR change eI_AccountType.
                    If oCargo.Credit = True And bLocalCredit = True Then
                        nod = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:CdtrAcct", nsMgr)
                    Else
                        nod = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:DbtrAcct", nsMgr)
                    End If
                    If Not nod Is Nothing Then
                        'IBAN
                        sValue = GetInnerText(nod, "ISO:Id/ISO:IBAN", nsMgr)
                        If EmptyString(sValue) Then
                            'Other (normal accountnumber)
                            sValue_2 = GetInnerText(nod, "ISO:Id/ISO:Othr/ISO:Id", nsMgr)

                            'Different accounttypes
                            sText = GetInnerText(nod, "ISO:Id/ISO:Othr/ISO:SchmeNm/ISO:Prtry", nsMgr)

                        End If
                        ' The account goes to sI_Account in both branches, also for entries read
                        ' in the debit view.
                        If oCargo.Credit = False Then
                            If Not EmptyString(sValue) Then
                                ' sAccount is always IBAN-account
                                sI_Account = sValue
                            Else
                                If Not EmptyString(sValue_2) Then
                                    sI_Account = sValue_2
                                End If
                            End If
                            Select Case sText
                                Case "BGNR"
                                    eI_AccountType = AccountType.SE_Bankgiro
                                Case "PGNR"
                                    eI_AccountType = AccountType.SE_PlusGiro
                            End Select
                        Else
                            If Not EmptyString(sValue) Then
                                ' sAccount is always IBAN-account
                                sI_Account = sValue
                            Else
                                If Not EmptyString(sValue_2) Then
                                    sI_Account = sValue_2
                                End If
                            End If
                            Select Case sText
                                Case "BGNR"
                                    eI_AccountType = AccountType.SE_Bankgiro
                                Case "PGNR"
                                    eI_AccountType = AccountType.SE_PlusGiro
                            End Select
                        End If
                    End If 'Not nod Is Nothing
                End If
            End If

            'Get name and address
            If oCargo.Credit = True And bLocalCredit = True Then
                ' Alternativ 1
                nod = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:Cdtr", nsMgr)
            Else
                ' Alternativ 2
                nod = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:Dbtr", nsMgr)
            End If
            If nod Is Nothing Then
                If oCargo.Credit = True And bLocalCredit = True Then
                    nod = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:UltmtCdtr", nsMgr)
                Else
                    nod = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:UltmtDbtr", nsMgr)
                End If
            Else
                'Store supplierdata in case we don't find ultimate
                nodComprImpl_2 = Nothing
                If oCargo.Credit = True And bLocalCredit = True Then
                    nodComprImpl_2 = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:UltmtCdtr", nsMgr)
                Else
                    nodComprImpl_2 = nodPayment.SelectSingleNode("ISO:RltdPties/ISO:UltmtDbtr", nsMgr)
                End If
            End If

            ' Same two-pass scheme as for the counterparty, writing the sI_* fields and then the
            ' sUltimateI_* fields. Differences: the name is trimmed, PstlAdr is looked for under
            ' Nm first, the structured branch is taken when the AdrLine count is 0, and no
            ' organisation number is stored.
            For x_2 = 1 To 2

                If x_2 = 2 Then
                    nod = nodComprImpl_2
                    bOK = True 'Only do it for ultimate
                Else
                    bOK = False
                End If

                If Not nod Is Nothing Then
                    'Get I_Name, structered or unstructured - both are stored in sI_Name
                    sValue = GetInnerText(nod, "ISO:Nm", nsMgr).Trim
                    If sValue.Length > 70 Then
                        If bOK Then
                            sUltimateI_Name = sValue.Substring(0, 70)
                        Else
                            sI_Name = sValue.Substring(0, 70)
                        End If
                        sValue = sValue.Substring(70)
                    Else
                        If bOK Then
                            sUltimateI_Name = sValue
                        Else
                            sI_Name = sValue
                        End If
                    End If
                    'Address, structureted and unstructured

                    nodComprImpl = nod.SelectSingleNode("ISO:Nm/ISO:PstlAdr", nsMgr)
                    If nodComprImpl Is Nothing Then
                        nodComprImpl = nod.SelectSingleNode("ISO:PstlAdr", nsMgr)
                    End If
                    If Not nodComprImpl Is Nothing Then

                        nodPstlAdr = nodComprImpl.SelectNodes("ISO:AdrLine", nsMgr)
                        If Not nodPstlAdr Is Nothing Then
                            x = nodPstlAdr.Count
                        Else
                            x = 0
                        End If

                        If x > 0 Then
                            x = 0
                            dictNameInfo.Clear()
                            'OK, loop through the elements to store them
                            For Each nodAddress In nodPstlAdr
                                x = x + 1
                                dictNameInfo.Add("Adr" & x.ToString, nodAddress.InnerText)
                            Next nodAddress

                            If EmptyString(sI_Name) = True Then
                                'Fill in account holder name
                                sValue = dictNameInfo("Adr1")
                                If sValue.Length > 70 Then
                                    If bOK Then
                                        sUltimateI_Name = sValue.Substring(0, 70)
                                    Else
                                        sI_Name = sValue.Substring(0, 70)
                                    End If
                                    dictNameInfo("Adr2") = dictNameInfo("Adr2") & " " & sValue.Substring(70)
                                Else
                                    If bOK Then
                                        sUltimateI_Name = sValue
                                    Else
                                        sI_Name = sValue
                                    End If
                                    dictNameInfo("Adr1") = ""
                                End If
                            End If

                            'Fill in address
                            bx = False
                            'Find first addressline
                            For Each pair In dictNameInfo
                                If pair.Value.Length > 0 Then
                                    bx = True
                                    sValue = pair.Value
                                    If sValue.Length > 70 Then
                                        If bOK Then
                                            sUltimateI_Adr1 = sValue.Substring(0, 70)
                                        Else
                                            sI_Adr1 = sValue.Substring(0, 70)
                                        End If
                                        dictNameInfo(pair.Key) = sValue.Substring(70)
                                    Else
                                        If bOK Then
                                            sUltimateI_Adr1 = sValue
                                        Else
                                            sI_Adr1 = sValue
                                        End If
                                        dictNameInfo(pair.Key) = ""
                                    End If
                                    Exit For
                                End If
                            Next pair
                            ' Find second addressline
                            If bx = True Then
                                bx = False
                                For Each pair In dictNameInfo
                                    If pair.Value.Length > 0 Then
                                        bx = True
                                        sValue = pair.Value
                                        If sValue.Length > 70 Then
                                            If bOK Then
                                                sUltimateI_Adr2 = sValue.Substring(0, 70)
                                            Else
                                                sI_Adr2 = sValue.Substring(0, 70)
                                            End If
                                            dictNameInfo(pair.Key) = sValue.Substring(70)
                                        Else
                                            If bOK Then
                                                sUltimateI_Adr2 = sValue
                                            Else
                                                sI_Adr2 = sValue
                                            End If
                                            dictNameInfo(pair.Key) = ""
                                        End If
                                        Exit For
                                    End If
                                Next pair
                            End If
                            ' Find third addressline
                            If bx = True Then
                                bx = False
                                For Each pair In dictNameInfo
                                    If pair.Value.Length > 0 Then
                                        bx = True
                                        sValue = pair.Value
                                        If sValue.Length > 70 Then
                                            If bOK Then
                                                sUltimateI_Adr3 = sValue.Substring(0, 70)
                                            Else
                                                sI_Adr3 = sValue.Substring(0, 70)
                                            End If
                                            dictNameInfo(pair.Key) = sValue.Substring(70)
                                        Else
                                            If bOK Then
                                                sUltimateI_Adr3 = sValue
                                            Else
                                                sI_Adr3 = sValue
                                            End If
                                            dictNameInfo(pair.Key) = ""
                                        End If
                                        Exit For
                                    End If
                                Next pair
                            End If
                        Else
                            sValue = GetInnerText(nodComprImpl, "ISO:StrtNm", nsMgr)
                            If Not EmptyString(sValue) Then
                                If bOK Then
                                    sUltimateI_Adr1 = Left$(sValue, 35)
                                    If Len(sValue) > 35 Then
                                        sUltimateI_Adr2 = Mid$(sValue, 36)
                                    End If
                                Else
                                    sI_Adr1 = Left$(sValue, 35)
                                    If Len(sValue) > 35 Then
                                        sI_Adr2 = Mid$(sValue, 36)
                                    End If
                                End If
                            End If
                        End If

                        If bOK Then
                            sUltimateI_Zip = GetInnerText(nodComprImpl, "ISO:PstCd", nsMgr)
                            sUltimateI_City = GetInnerText(nodComprImpl, "ISO:TwnNm", nsMgr)
                            sUltimateI_CountryCode = GetInnerText(nodComprImpl, "ISO:Ctry", nsMgr)
                        Else
                            sI_Zip = GetInnerText(nodComprImpl, "ISO:PstCd", nsMgr)
                            sI_City = GetInnerText(nodComprImpl, "ISO:TwnNm", nsMgr)
                            sI_CountryCode = GetInnerText(nodComprImpl, "ISO:Ctry", nsMgr)
                        End If
                    End If
                    'We have already treated ISO:Id as Other/Identification (org-no)
                    nodComprImpl = nod.SelectSingleNode("ISO:Nm/ISO:Id", nsMgr)

                End If

            Next x_2

            'Get BANK details
            If oCargo.Credit = True And bLocalCredit = True Then
                'DebtorBank
                nod = nodPayment.SelectSingleNode("ISO:RltdAgts/ISO:DbtrAgt/ISO:FinInstnId", nsMgr)
            Else
                ' CreditorAgent
                nod = nodPayment.SelectSingleNode("ISO:RltdAgts/ISO:CdtrAgt/ISO:FinInstnId", nsMgr)
            End If

            ' Counterparty bank: DbtrAgt in the credit view, CdtrAgt otherwise. A BIC marks the
            ' branch type as SWIFT. The name and address slots are filled only where still empty,
            ' so values already on the payment are kept.
            If Not nod Is Nothing Then
                Me.sBANK_SWIFTCode = GetInnerText(nod, "ISO:BIC", nsMgr)

                If Not EmptyString(sBANK_SWIFTCode) Then
                    eBANK_BranchType = BankBranchType.SWIFT
                End If

                ' The bank name is cut to 35 characters. Its remainder is discarded when sValue is
                ' cleared before the address lines are read.
                sValue = GetInnerText(nod, "ISO:Nm", nsMgr)
                If Not EmptyString(sValue) Then
                    sBANK_Name = Left$(sValue, 35)
                    sValue = Mid$(sValue, 36)
                End If
                sValue = String.Empty
                'Address lines
                nodPstlAdr = nod.SelectNodes("ISO:PstlAdr/ISO:AdrLine", nsMgr)
                ' Address lines are concatenated into one running buffer. Each time the buffer is
                ' non-empty, 35 characters go to the first empty slot among name and Adr1-Adr3,
                ' and the rest carries over. Example: with a name set, a 50-character line gives
                ' Adr1 of 35 and carries 15, which the step after the loop puts into Adr2.
                For Each nodAddress In nodPstlAdr
                    sValue = sValue & nodAddress.InnerText
                    If Not EmptyString(sValue) Then
                        If EmptyString(sBANK_Name) Then
                            sBANK_Name = Left$(sValue, 35)
                            sValue = Mid$(sValue, 36)
                        ElseIf EmptyString(sBANK_Adr1) Then
                            sBANK_Adr1 = Left$(sValue, 35)
                            sValue = Mid$(sValue, 36)
                        ElseIf EmptyString(sBANK_Adr2) Then
                            sBANK_Adr2 = Left$(sValue, 35)
                            sValue = Mid$(sValue, 36)
                        ElseIf EmptyString(sBANK_Adr3) Then
                            sBANK_Adr3 = Left$(sValue, 35)
                            sValue = Mid$(sValue, 36)
                        End If
                    End If
                Next nodAddress
                If Not EmptyString(sValue) Then
                    If EmptyString(sBANK_Name) Then
                        sBANK_Name = Left$(sValue, 35)
                        sValue = Mid$(sValue, 36)
                    ElseIf EmptyString(sBANK_Adr1) Then
                        sBANK_Adr1 = Left$(sValue, 35)
                        sValue = Mid$(sValue, 36)
                    ElseIf EmptyString(sBANK_Adr2) Then
                        sBANK_Adr2 = Left$(sValue, 35)
                        sValue = Mid$(sValue, 36)
                    ElseIf EmptyString(sBANK_Adr3) Then
                        sBANK_Adr3 = Left$(sValue, 35)
                        sValue = Mid$(sValue, 36)
                    End If
                End If

                sValue = GetInnerText(nod, "ISO:PstlAdr/ISO:Ctry", nsMgr)
                ' A country is stored only when it is exactly two characters long, the ISO
                ' country-code length.
                If Len(sValue) = 2 Then
                    sBANK_CountryCode = sValue
                End If

            End If

            ' For the own side's bank only the BIC is stored, taken from the agent opposite the
            ' counterparty's.
            If oCargo.Credit = True And bLocalCredit = True Then
                'CreditorAgent
                nod = nodPayment.SelectSingleNode("ISO:RltdAgts/ISO:CdtrAgt/ISO:FinInstnId", nsMgr)
            Else
                'DebtorAgent
                nod = nodPayment.SelectSingleNode("ISO:RltdAgts/ISO:DbtrAgt/ISO:FinInstnId", nsMgr)
            End If
            If Not nod Is Nothing Then
                Me.sBANK_I_SWIFTCode = GetInnerText(nod, "ISO:BIC", nsMgr)
            End If
            ' The intermediary agent gives the correspondent-bank BIC and also sets the branch
            ' type to SWIFT. Its name and address are packed into three 35-character slots by the
            ' same buffer scheme used for the counterparty bank.
            nod = nodPayment.SelectSingleNode("ISO:RltdAgts/ISO:IntrmyAgt1/ISO:FinInstnId", nsMgr)
            If Not nod Is Nothing Then
                Me.sBANK_SWIFTCodeCorrBank = GetInnerText(nod, "ISO:BIC", nsMgr)

                If Not EmptyString(sBANK_SWIFTCodeCorrBank) Then
                    eBANK_BranchType = BankBranchType.SWIFT
                End If

                'Corrbank
                '-------------
                'Name

                sValue = GetInnerText(nod, "ISO:BIC/ISO:Nm", nsMgr)
                If Not EmptyString(sValue) Then
                    sBANK_NameAddressCorrBank1 = Left$(sValue, 35)
                    sValue = Mid$(sValue, 36)
                End If

                sValue = String.Empty
                'Address
                nodPstlAdr = nod.SelectNodes("ISO:BIC/ISO:PstlAdr/ISO:AdrLine", nsMgr)
                For Each nodAddress In nodPstlAdr
                    sValue = sValue & nodAddress.InnerText
                    If Not EmptyString(sValue) Then
                        If EmptyString(sBANK_NameAddressCorrBank1) Then
                            sBANK_NameAddressCorrBank1 = Left$(sValue, 35)
                            sValue = Mid$(sValue, 36)
                        ElseIf EmptyString(sBANK_NameAddressCorrBank2) Then
                            sBANK_NameAddressCorrBank2 = Left$(sValue, 35)
                            sValue = Mid$(sValue, 36)
                        ElseIf EmptyString(sBANK_NameAddressCorrBank3) Then
                            sBANK_NameAddressCorrBank3 = Left$(sValue, 35)
                            sValue = Mid$(sValue, 36)
                        End If
                    End If
                Next nodAddress
                If Not EmptyString(sValue) Then
                    If EmptyString(sBANK_NameAddressCorrBank1) Then
                        sBANK_NameAddressCorrBank1 = Left$(sValue, 35)
                        sValue = Mid$(sValue, 36)
                    ElseIf EmptyString(sBANK_NameAddressCorrBank2) Then
                        sBANK_NameAddressCorrBank2 = Left$(sValue, 35)
                        sValue = Mid$(sValue, 36)
                    ElseIf EmptyString(sBANK_NameAddressCorrBank3) Then
                        sBANK_NameAddressCorrBank3 = Left$(sValue, 35)
                        sValue = Mid$(sValue, 36)
                    End If
                End If

                sValue = GetInnerText(nod, "ISO:BIC/ISO:PstlAdr/ISO:Ctry", nsMgr)
                If Len(sValue) = 2 Then
                    sBANK_CountryCodeCorrBank = sValue
                End If

            End If

            '17 Shall transaction be done on own account
            'Purpose/Cd

            sValue = GetInnerText(nodPayment, "ISO:Purp/ISO:Cd", nsMgr)
            ' Only INTC sets the own-account flag. Other purpose codes leave it as it was.
            If sValue = "INTC" Then
                bToOwnAccount = True
            End If

            bTextNonStructured = False
            'Get statement
            ' Create payment text for credit
            If oCargo.Credit = True And bLocalCredit = True Then
                Me.sText_I_Statement = Trim$(GetInnerText(nodPayment, "ISO:Purp/ISO:Prtry", nsMgr))
                If IsDanskeBank(oCargo.Bank) Or IsZenmeTro(oCargo.Bank) Or oCargo.Bank = BabelFiles.Bank.Miderel_CorporateAccess Then
                    '0019/ is never found in Danske Bank .no
                    '0019 can be found in utility payments in .no for Danske Bank and ZenmeTro

                    If sText_I_Statement.Length > 4 Then
                        If sText_I_Statement.Substring(0, 5) = "0019/" Then
                            sText_I_Statement = sText_I_Statement.Substring(5)
                        End If
                        If IsDanskeBank(oCargo.Bank) Or IsZenmeTro(oCargo.Bank) Or oCargo.Bank = BabelFiles.Bank.Miderel_CorporateAccess Then
                            'ZenmeTroNor Kreditter samme struktur;
                            bTextNonStructured = True
                        End If
                    ElseIf sText_I_Statement.Length > 3 Then
                        If sText_I_Statement.Substring(0, 4) = "0019" Then
                            sText_I_Statement = ""
                        End If
                    End If

                    ' For this bank the statement text also fills an empty counterparty name. The
                    ' debit view below does the same with the counterparty statement, which is not
                    ' trimmed.
                    If IsZenmeTro(oCargo.Bank) Then
                        'Only one name in B-post
                        If EmptyString(sE_Name) And Not EmptyString(sText_I_Statement) Then
                            sE_Name = sText_I_Statement
                        End If
                    End If

                End If
            Else
                Me.sText_E_Statement = GetInnerText(nodPayment, "ISO:Purp/ISO:Prtry", nsMgr)

                If IsZenmeTro(oCargo.Bank) Then
                    'Only one name in B-post
                    If EmptyString(sE_Name) And Not EmptyString(sText_E_Statement) Then
                        sE_Name = sText_E_Statement
                    End If
                End If
            End If

            'Payment date
            If oCargo.Credit = True Then
                ' Only for this bank in credit files: the initiated date is built from characters
                ' 1-4, 6-7 and 9-10 of TxDtTm, which fits an ISO "YYYY-MM-DD..." value. A missing
                ' or empty element falls back to the payment date.
                If IsZenmeTro(oCargo.Bank) Then
                    nod = nodPayment.SelectSingleNode("ISO:RltdDts/ISO:TxDtTm", nsMgr)
                    If Not nod Is Nothing Then
                        sValue = ""
                        sValue = GetInnerText(nodPayment, "ISO:RltdDts/ISO:TxDtTm", nsMgr)
                        If Not EmptyString(sValue) Then
                            dDATE_Initiated = DateSerial(CInt(Left$(sValue, 4)), CInt(Mid$(sValue, 6, 2)), CInt(Mid$(sValue, 9, 2)))
                        Else
                            dDATE_Initiated = dDate_Payment
                        End If
                    Else
                        dDATE_Initiated = dDate_Payment
                    End If
                End If
            End If

            nodRmtInf = nodPayment.SelectNodes("ISO:RmtInf", nsMgr)
            ' With no remittance information one invoice is created that carries the payment
            ' amounts directly. For the banks listed, an empty, OCR, autogiro or FIK pay code is
            ' changed to 601. For one cargo special value, a missing counterparty account gives
            ' 603 instead.
            If nodRmtInf.Count = 0 Then

                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                If VB_ProfileInUse Then oInvoice.VB_Profile = oProfile
                oInvoice.Cargo = oCargo
                oInvoice.ImportFormat = iImportFormat
                oInvoice.StatusCode = sStatusCode
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_TransferredAmount

                If oCargo.Bank = BabelFiles.Bank.Sparebank1 Or oCargo.Bank = BabelFiles.Bank.SEB_NO Or IsMiderel(oCargo.Bank) Then
                    If EmptyString(sPayCode) Or IsOCR(sPayCode) Or IsAutogiro(sPayCode) Or IsFIK(sPayCode) Then
                        'What is it, B or C-posting
                        If oCargo.Special = "RENLABEX_FACTORING" Then
                            If EmptyString(sE_Account) Then
                                'Leverandørreskontro
                                sPayCode = "603"
                            Else
                                'Kundereskontro
                                sPayCode = "601"
                            End If
                        Else
                            sPayCode = "601"
                        End If
                    End If
                End If


            Else
                'The stream sometimes contains both ustructured and struktured:
                'We define as structured, when to use as default
                nodComprImpl_2 = nodPayment.SelectSingleNode("ISO:RmtInf/ISO:Strd", nsMgr)
                If Not nodComprImpl_2 Is Nothing Then
                    If IsOCR(sPayCode) Then
                        ' Must be at the top of this TestIf-rutine! Watch out!
                    ElseIf IsAutogiro(sPayCode) Then
                    ElseIf IsZenmeTro(oCargo.Bank) And sPayCode = "672" And sPayType = "I" Then
                        'It is a structured paymnet based on Autogiro
                        bIsAutogiro = True
                    Else
                        sPayCode = "629" 'Structured payment
                    End If
                Else
                    nodComprImpl_2 = nodPayment.SelectSingleNode("ISO:RmtInf/ISO:Ustrd", nsMgr)
                    If oCargo.Credit = True And bLocalCredit = True Then
                        If Not nodComprImpl_2 Is Nothing Then
                            'What is it, B or C-posting
                            If EmptyString(sPayCode) Or IsOCR(sPayCode) Or IsAutogiro(sPayCode) Or IsFIK(sPayCode) Then
                                sPayCode = "601" 'Unstructured payment, customerpayment incoming
                            End If
                        End If
                    End If 'oCargoTMP.Credit = True Then
                End If
                ' Structured path: every Strd element of every RmtInf becomes its own invoice,
                ' read by Invoice.ReadCamt054_Structured. The Ustrd nodes of the same RmtInf are
                ' passed along with it.
                If sPayCode = "629" Or IsOCR(sPayCode) Or IsAutogiro(sPayCode) Or bIsAutogiro Then
                    'Structured payment
                    '--------------------------

                    For Each nod In nodRmtInf

                        'Store xml for detail-import
                        '-------------------------------
                        nodStrd = nod.SelectNodes("ISO:Strd", nsMgr)
                        nodUstrd = nod.SelectNodes("ISO:Ustrd", nsMgr)

                        'Check if it is several invoices on each payment
                        For Each nodStrd_2 In nodStrd

                            oInvoice = oInvoices.Add("")
                            oInvoice.objFile = oFile
                            If bProfileInUse Then oInvoice.VB_Profile = oProfile
                            oInvoice.Cargo = oCargo
                            oInvoice.ImportFormat = iImportFormat
                            oInvoice.StatusCode = sStatusCode

                            ' sGLText is built from LRS texts plus the message id, counterparty
                            ' name, invoice amount and primary bank reference. It is handed to the
                            ' invoice reader for its error messages. When no Refs node was read,
                            ' sMessageID is Nothing, which concatenates as an empty string.
                            sGLText = LRS(11047, Nothing, Nothing, Nothing) & sMessageID

                            sGLText = sGLText & vbCrLf & LRS(60086, Nothing, Nothing, Nothing) & ": " & sE_Name
                            sGLText = sGLText & vbCrLf & LRS(40104, Nothing, Nothing, Nothing) & " " & ConvertFromAmountToString(MON_InvoiceAmount, " ", ",")
                            sGLText = sGLText & vbCrLf & LRS(40005, Nothing, Nothing, Nothing) & " " & sREF_Bank1

                            ' Several Strd in one RmtInf mark multi free text, except for DRANONEX
                            ' specials.
                            If nodStrd.Count > 1 Then
                                bMultiFreeText = True
                            Else
                                bMultiFreeText = False
                            End If
                            If Left$(oCargo.Special, 8) = "DRANONEX" Then
                                bMultiFreeText = False
                            End If

                            bReturnValue = oInvoice.ReadCamt054_Structured(nodStrd_2, nsMgr, sFileNameIn, sBatchCounter, sGLText, nodUstrd, sPayCode, bIsAutogiro, bMultiFreeText)

                        Next nodStrd_2
                    Next nod

                    ' If no structured invoice was created but unstructured text exists, one
                    ' invoice is read from the last RmtInf visited by the loop. It takes the
                    ' payment amounts when it has none. The pay code is forced to 601 because no
                    ' structured invoice exists.
                    If Me.Invoices.Count = 0 And nodUstrd.Count > 0 Then
                        ' Hvis vi ikke fant strukturerte data, men det finnes ustrukturerte data, da
                        oInvoice = oInvoices.Add("")
                        oInvoice.objFile = oFile
                        If bProfileInUse Then oInvoice.VB_Profile = oProfile
                        oInvoice.Cargo = oCargo
                        oInvoice.ImportFormat = iImportFormat
                        oInvoice.StatusCode = sStatusCode

                        sGLText = LRS(11047, Nothing, Nothing, Nothing) & sMessageID
                        sGLText = sGLText & vbCrLf & LRS(60086, Nothing, Nothing, Nothing) & ": " & sE_Name
                        sGLText = sGLText & vbCrLf & LRS(40104, Nothing, Nothing, Nothing) & " " & ConvertFromAmountToString(MON_InvoiceAmount, " ", ",")
                        sGLText = sGLText & vbCrLf & LRS(40005, Nothing, Nothing, Nothing) & " " & sREF_Bank1

                        bReturnValue = oInvoice.ReadCamt054(nod, nsMgr, sFileNameIn, sBatchCounter, sGLText)
                        If Me.Invoices.Count = 1 And oInvoice.MON_InvoiceAmount = 0 Then
                            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                            oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                        End If

                        ' We have no structured invoice, so we MUST change paycode !!!
                        sPayCode = "601"
                    End If

                    'Control if all amounts of the invoices are stated

                    dInvoiceAmount = 0
                    ' For OCR payments, an invoice with an invoice number but no Unique_Id turns
                    ' the code into 629, and the loop continues. An invoice with neither turns it
                    ' into 601 and ends the loop. The invoice amounts are summed only when
                    ' RunTime() is False, for the check further down.
                    If IsOCR(sPayCode) Then
                        ' Can only be one missing in this version
                        For Each oInvoice In Me.Invoices
                            If EmptyString(oInvoice.Unique_Id) And Not EmptyString(oInvoice.InvoiceNo) Then
                                ' We don't know which on has a missing amount, so al amounts must be stated.
                                sPayCode = "629"
                            ElseIf EmptyString(oInvoice.Unique_Id) And EmptyString(oInvoice.InvoiceNo) Then
                                sPayCode = "601"
                                Exit For
                            End If
                            If Not RunTime() Then
                                dInvoiceAmount = dInvoiceAmount + oInvoice.MON_InvoiceAmount
                            End If
                        Next oInvoice
                    End If

                    ' oInvoice is the last invoice touched by the loops above. A single invoice
                    ' with a zero, unset amount takes the payment amounts. If there are several
                    ' invoices and the first one has a zero, unset amount, they are all merged
                    ' into one new invoice.
                    If Not oInvoice Is Nothing Then
                        If Me.Invoices.Count = 1 And oInvoice.MON_InvoiceAmount = 0 And oInvoice.AmountSetInvoice = False Then
                            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                            oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                        ElseIf Me.Invoices.Count > 1 And Me.Invoices(1).MON_InvoiceAmount = 0 And Me.Invoices(1).AmountSetInvoice = False Then
                            'Changes to avoid error ad distrib invoice amounts among several invoices inconnection with missing amounts.
                            'We have missing amounts on some invoices, but we do neither know which nor how many
                            ' It is dangerous to give negative amounts to such payments, like the same amount to all transactions.
                            ' It is better to register all maount on the first invoice, and the rest will be added manually.
                            ' We split the invoies, hoepfully all of them have missing amount, as we only are able to treat such failures !!!
                            Dim gloCount As Long
                            gloCount = oInvoices.Count
                            ' Removing all rows and putting in invoice and freetext on the first invoice;
                            oNewInvoice = oInvoices.Add("")
                            oNewInvoice.objFile = oFile
                            oNewInvoice.VB_Profile = oProfile
                            oNewInvoice.ImportFormat = iImportFormat
                            oNewInvoice.REF_Bank = sREF_Bank2
                            oNewInvoice.REF_Bank = sREF_Bank1
                            oNewInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                            oNewInvoice.MON_TransferredAmount = nMON_TransferredAmount
                            For lCount = 1 To gloCount
                                oInvoice = Me.Invoices(lCount)
                                For Each oNewFreetext In oInvoice.Freetexts
                                    oFreetext = oNewInvoice.Freetexts.Add("")
                                    oFreetext.Text = oNewFreetext.Text
                                Next
                            Next
                            ' Removing from the highest position down keeps the lower positions
                            ' valid while the loop runs, and it stops before the new invoice,
                            ' which is always last.
                            For lCount = Me.Invoices.Count - 1 To 1 Step -1
                                Me.Invoices.Remove(lCount)
                            Next
                            lCount = 0
                            For Each oInvoice In Me.Invoices
                                lCount = lCount + 1
                                oInvoice.Index = lCount
                            Next
                        End If
                    End If

                    ' For this bank with OCR codes, when the invoice sum differs from the payment
                    ' amount, the first invoice gets the whole payment amount and every later one
                    ' gets 0. Example: payment 1000 with invoices 400 and 500 (sum 900) becomes
                    ' 1000 and 0, and the code changes to 601.
                    If RunTime() = False Then
                        'Check that sum of invoices equals amount
                        If IsZenmeTro(oCargo.Bank) And IsOCR(sPayCode) Then
                            If nMON_InvoiceAmount <> dInvoiceAmount Then
                                dInvoiceAmount = nMON_InvoiceAmount
                                For Each oInvoice In oInvoices
                                    oInvoice.MON_InvoiceAmount = dInvoiceAmount
                                    dInvoiceAmount = 0
                                Next
                                sPayCode = "601" 'ZenmeTro is changing all payments to 601 in MT940 even if some dont have references
                                ' So must turn of control based on OCR
                            End If
                        End If
                    End If
                    ' For this cargo special value, an OCR payment whose first invoice has no
                    ' Unique_Id becomes 629 or 601, depending on whether the last invoice has an
                    ' invoice number. A 629 without an invoice number is always reduced to 601.
                    If oCargo.Special = "ZENRITEC_SWEDEN_INCOMING" Then
                        If IsOCR(sPayCode) And EmptyString(oInvoices(1).Unique_Id) Then
                            If Not EmptyString(oInvoice.InvoiceNo) Then 'Otherwise it is already set to 601 further up in this Sub
                                sPayCode = "629"
                            Else
                                sPayCode = "601"
                            End If
                        End If
                        If sPayCode = "629" And EmptyString(oInvoice.InvoiceNo) Then
                            sPayCode = "601"
                        End If
                    End If

                Else
                    'Unstructured payments

                    For Each nod In nodRmtInf
                        'For each RmtInf Generate an invoice record
                        '------------------------------------------
                        oInvoice = oInvoices.Add("")
                        oInvoice.objFile = oFile
                        If bProfileInUse Then oInvoice.VB_Profile = oProfile
                        oInvoice.Cargo = oCargo
                        oInvoice.ImportFormat = iImportFormat
                        oInvoice.StatusCode = sStatusCode


                        sGLText = LRS(11047, Nothing, Nothing, Nothing) & sMessageID
                        sGLText = sGLText & vbCrLf & LRS(60086, Nothing, Nothing, Nothing) & ": " & sE_Name
                        sGLText = sGLText & vbCrLf & LRS(40104, Nothing, Nothing, Nothing) & " " & ConvertFromAmountToString(MON_InvoiceAmount, " ", ",")
                        sGLText = sGLText & vbCrLf & LRS(40005, Nothing, Nothing, Nothing) & " " & sREF_Bank1

                        bReturnValue = oInvoice.ReadCamt054(nod, nsMgr, sFileNameIn, sBatchCounter, sGLText)
                        If Me.Invoices.Count = 1 And oInvoice.MON_InvoiceAmount = 0 Then
                            ' Sometimes none of the amounts are delivered, so neither TxAmt nor CntVal
                            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                            oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                        End If
                    Next nod

                End If 'If sPayCode = "629" Then
            End If 'If nodRmtInf.Count = 0 Then

            ' A single invoice gets the statement text as a free-text line when the statement was
            ' marked unstructured above.
            If Me.Invoices.Count = 1 Then
                If bTextNonStructured Then
                    oFreetext = Me.Invoices(1).Freetexts.Add("")
                    oFreetext.Text = sText_I_Statement
                End If
            End If
            ' For this bank a single invoice also receives the statement text. When the
            ' unstructured-text case applied as well, the same text is added twice.
            If oCargo.Bank = BabelFiles.Bank.SocieteGenerale_France Then
                If Me.Invoices.Count = 1 Then
                    '3 Paymenttext for single payments on credit trf
                    oFreetext = Me.Invoices(1).Freetexts.Add("")
                    oFreetext.Text = sText_I_Statement
                End If
            End If

            ' With several invoices the result is True regardless of what the individual invoice
            ' readers returned.
            If Me.Invoices.Count > 1 Then
                bReturnValue = True
            End If


            ' When a profile is in use, the output-file id comes from CheckAccountNo, using the
            ' own account and own reference.
            If bProfileInUse Then
                'Check if the account is from another account
                Me.iFilenameOut_ID = resource.CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
            End If

            ' Both conditions hold only for debit files, because bLocalCredit is never set to True
            ' here. There the payment's own reference is copied to every invoice that has none.
            If oCargo.Credit = False And bLocalCredit = False Then
                For Each oInvoice In Me.Invoices
                    If EmptyString(oInvoice.REF_Own) Then
                        oInvoice.REF_Own = sREF_Own
                    End If
                Next
            End If

            Return bReturnValue
        Catch ex As System.Exception

            ' A message that already starts with "BBBBB" comes from a lower routine that has
            ' already wrapped it. It is rethrown with the same text, so the context is not added
            ' twice.
            If Left(ex.Message, 5) = "BBBBB" Then
                'Error is raised from a subroutine or function
                Throw New Exception(ex.Message)
            Else
                ' sGLText is rebuilt here because the failure can occur before it was ever
                ' assigned. It supplies the payment context for the LRS message built from file
                ' name and batch counter.
                sGLText = LRS(11047, Nothing, Nothing, Nothing) & sMessageID
                sGLText = sGLText & vbCrLf & LRS(60086, Nothing, Nothing, Nothing) & ": " & sE_Name
                sGLText = sGLText & vbCrLf & LRS(40104, Nothing, Nothing, Nothing) & " " & ConvertFromAmountToString(MON_InvoiceAmount, " ", ",")
                sGLText = sGLText & vbCrLf & LRS(40005, Nothing, Nothing, Nothing) & " " & sREF_Bank1

                ' The "BBBBB" prefix lets every caller up the chain recognise the message as
                ' already wrapped. The function name and the original message follow it.
                Throw New System.Exception("BBBBBFunction: ReadCamt054_Payment" & vbCrLf & ex.Message & vbCrLf & LRS(11044, sFileNameIn, sBatchCounter, sGLText))

            End If

        Finally

            'We use nod in this routine
            If Not nodRmtInf Is Nothing Then
                ' Setting these locals to Nothing only drops the references held here. The XML
                ' nodes themselves stay in their document.
                nodRmtInf = Nothing
            End If
            If Not nodExchRate Is Nothing Then
                nodExchRate = Nothing
            End If
            If Not nod Is Nothing Then
                nod = Nothing
            End If
            If Not nodComprImpl Is Nothing Then
                nodComprImpl = Nothing
            End If
            If Not nodPstlAdr Is Nothing Then
                nodPstlAdr = Nothing
            End If

        End Try

    End Function

End Class
