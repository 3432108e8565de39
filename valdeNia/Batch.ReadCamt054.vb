' Reads one ISO 20022 camt.054 entry (Ntry) into the current batch. Each NtryDtls/TxDtls pair
' becomes a Payment whose details are read by Payment.ReadCamt054; when no TxDtls exist, a single
' payment with one invoice is built from the entry amount instead. Entry-level values are worked
' out first and shared by every payment: currency, booking and value dates, bank reference, and
' the pay type and pay code derived from the bank transaction code, with bank-specific branches
' keyed on oCargo.Bank and oCargo.Temp. State travels through class fields (sREF_Bank, sBUSString,
' oPayments, the batch amount totals) and the shared oCargo object, which each payment also
' receives. After the payments exist, the batch totals are added up, and then a few bank- and
' Special-specific passes adjust references, freetexts and amounts.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Xml
Imports Microsoft.VisualBasic.Compatibility
Imports valdeNia.BabelFiles

Partial Public Class Batch

    '-------------------------------------------------------------------------------------------------
    ' Name: ReadCamt054
    ' Created : 02.02.2011
    ' Modified : 03.11.2020 - Added tagpaths for ISO-xml with default tag
    ' Description: Reads one batch
    ' Parameters: nodBatch - pointer to node level we are to read from.
    '-------------------------------------------------------------------------------------------------
    Friend Function ReadCamt054(ByRef nodBatch As System.Xml.XmlNode, ByVal nsMgr As XmlNamespaceManager, ByVal sFileNameIn As String) As Boolean
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext
        Dim nodeList As XmlNodeList
        Dim nodChild As XmlNode
        Dim nodeList2 As XmlNodeList
        Dim nodChild2 As XmlNode = Nothing
        Dim nodAmtDtls As XmlNode

        Dim sTemp As String
        Dim sAmount As String
        Dim sCCY As String
        Dim sCdtDbt As String
        Dim sBankTxCode1 As String
        Dim sBankTxCode2 As String
        Dim sPayCode As String
        ' Holds the charge amount from Chrgs when present; the fallback payment at the end uses it
        ' unless the entry Amt gives a value, and it stays 0 when neither exists.
        Dim nAmount As Double
        Dim dDate_Payment As Date
        Dim dDate_Value As Date
        ' Result of the last Payment.ReadCamt054 call, which is what the function returns; it
        ' stays True when no TxDtls are read.
        Dim bContinue As Boolean = True
        Dim sREF As String
        Dim bChangeToFreetext As Boolean
        Dim iCounter As Integer

        Try

            'Reference
            sREF = GetInnerText(nodBatch, "ISO:NtryRef", nsMgr)
            'GetCurrency
            sCCY = GetInnerText(nodBatch, "ISO:Amt/ISO:Ccy", nsMgr)
            ' In ISO 20022 the currency is normally an attribute of Amt rather than a Ccy child
            ' element, so an empty result here is the common case and the attribute is read
            ' instead; if Amt itself is missing, oCargo.MONCurrency keeps its earlier value.
            If EmptyString(sCCY) Then
                nodAmtDtls = nodBatch.SelectSingleNode("ISO:Amt", nsMgr)
                If nodAmtDtls IsNot Nothing Then
                    sCCY = ""
                    sCCY = nodAmtDtls.Attributes.GetNamedItem("Ccy").Value
                    oCargo.MONCurrency = sCCY
                    nodAmtDtls = Nothing
                End If
            Else
                ' A Ccy child element was found, but oCargo.MONCurrency is still taken from the
                ' Ccy attribute of Amt, not from that element's text.
                oCargo.MONCurrency = nodBatch.SelectSingleNode("ISO:Amt", nsMgr).Attributes.GetNamedItem("Ccy").Value
            End If

            'Dates
            'Bookdate should be used for paydate
            sCCY = ""
            ' sCCY is reused as a scratch string for the dates, which are cut by position from
            ' YYYY-MM-DD: characters 1-4 are the year, 6-7 the month and 9-10 the day, and any
            ' time part after them is ignored.
            sCCY = GetInnerText(nodBatch, "ISO:BookgDt/ISO:Dt", nsMgr)
            If Not EmptyString(sCCY) Then
                dDate_Payment = DateSerial(CInt(Left(sCCY, 4)), CInt(Mid(sCCY, 6, 2)), CInt(Mid(sCCY, 9, 2)))
            End If
            sCCY = ""
            ' Same parsing for the value date; a missing element leaves the Date at Date.MinValue,
            ' which the fallback below tests for.
            sCCY = GetInnerText(nodBatch, "ISO:ValDt/ISO:Dt", nsMgr)
            If Not EmptyString(sCCY) Then
                dDate_Value = DateSerial(CInt(Left(sCCY, 4)), CInt(Mid(sCCY, 6, 2)), CInt(Mid(sCCY, 9, 2)))
            End If

            ' For the bank tested here, a value date given as free text in AddtlNtryInf overrides
            ' both dates read from BookgDt and ValDt.
            If oCargo.Bank = Bank.SocieteGenerale_France Then
                sTemp = ""
                sTemp = GetInnerText(nodBatch, "ISO:AddtlNtryInf", nsMgr)
                If Not EmptyString(sTemp) Then
                    sTemp = sTemp.Trim
                    ' The length check guarantees the six-character /DTCP/ prefix plus a
                    ' ten-character YYYY-MM-DD date starting at index 6, so the Substring calls
                    ' cannot run past the end.
                    If sTemp.Length >= 16 Then
                        If sTemp.Substring(0, 6) = "/DTCP/" Then
                            If ValidateDate(sTemp.Substring(6, 10), "YYYY-MM-DD", False, "", System.DateTime.FromOADate(0), System.DateTime.FromOADate(0)) Then
                                ' sAmount is borrowed as scratch: the dashes are cut out, taking
                                ' the year from index 6, the month from 11 and the day from 14,
                                ' which gives eight YYYYMMDD digits for StringToDate.
                                sAmount = sTemp.Substring(6, 4) & sTemp.Substring(11, 2) & sTemp.Substring(14, 2)
                                dDate_Value = StringToDate(sAmount)
                                ' set payment date=value date
                                dDate_Payment = dDate_Value
                            End If
                        End If
                    End If
                End If
            End If

            ' Missing dates are filled from each other: a lone payment date is copied to the value
            ' date and a lone value date to the payment date; with neither, the batch-level
            ' oCargo.DATE_Payment string is used for both, or the current time when that is empty
            ' too.
            If dDate_Payment = Date.MinValue Then
                If dDate_Value = Date.MinValue Then
                    If EmptyString(oCargo.DATE_Payment) Then
                        dDate_Value = Now
                        dDate_Payment = Now
                    Else
                        dDate_Value = StringToDate(oCargo.DATE_Payment)
                        dDate_Payment = dDate_Value
                    End If
                Else
                    dDate_Payment = dDate_Value
                End If
            Else
                If dDate_Value = Date.MinValue Then
                    dDate_Value = dDate_Payment
                End If
            End If

            ' Could have multiple Ntrys, each representing one batch
            sTemp = GetInnerText(nodBatch, "ISO:AcctSvcrRef", nsMgr)
            ' AcctSvcrRef, when present, becomes the bank reference held in the class field
            ' sREF_Bank and used for the payments; an empty element keeps the previous value.
            If Not EmptyString(sTemp) Then
                sREF_Bank = sTemp
            End If


            '---------------BANK-Differences
            If IsZenmeTro(oCargo.Bank) Or IsDanskeBank(oCargo.Bank) Then
                ' sBUSString and oCargo.Temp are cleared only for ZenmeTro and Danske Bank. The NETS
                ' and DBA tests below read oCargo.Temp, which is set from the Issr element.
                sBUSString = ""
                oCargo.Temp = ""

                ' The issuer read from Prtry/Issr into oCargo.Temp later selects the code source
                ' and the pay-code format; when Prtry is absent, oCargo.Temp stays empty and the
                ' issuer-specific branches below are not taken.
                nodChild = nodBatch.SelectSingleNode("ISO:BkTxCd/ISO:Prtry", nsMgr)
                If nodChild IsNot Nothing Then
                    ' Some ISO:Id values have the format "INT-1100-0003" and some just "KRK-0011"
                    ' We need to read the original tag "Issr"
                    oCargo.Temp = GetInnerText(nodChild, "ISO:Issr", nsMgr)

                    ' Only the Cd shapes accepted here keep oCargo.Temp; every rejected shape
                    ' empties both oCargo.Temp and sBankTxCode1, so the general Domn/Prtry path
                    ' further down is used instead.
                    If IsDanskeBank(oCargo.Bank) Then
                        ' Get BBSCode for domain = NO in the Cd-element
                        sBankTxCode1 = GetInnerText(nodChild, "ISO:Cd", nsMgr)
                        If Not EmptyString(sBankTxCode1) Then
                            ' More than four characters are needed before Substring(2, 3) can read
                            ' the three characters after NO.
                            If sBankTxCode1.Length > 4 Then
                                If sBankTxCode1.Substring(0, 2) = "NO" Then
                                    ' Accepted form is NO, three digits, then optionally a
                                    ' reference from index 6. Example: Cd "NO230 REF12345" gives
                                    ' code "230", and because it is longer than 10 characters,
                                    ' sREF_Bank becomes "REF12345".
                                    If vbIsNumeric(sBankTxCode1.Substring(2, 3), "0123456789") Then
                                        If sBankTxCode1.Length > 10 Then
                                            sREF_Bank = sBankTxCode1.Substring(6).Trim
                                        End If
                                        sBankTxCode1 = sBankTxCode1.Substring(2, 3)
                                    Else
                                        oCargo.Temp = ""
                                        sBankTxCode1 = ""
                                    End If
                                Else
                                    ' This is the only non-NO value kept; it is stored in upper
                                    ' case and later forces pay code 720 with pay type D.
                                    If sBankTxCode1.ToUpper = "KONTOTØMMING" Then
                                        sBankTxCode1 = sBankTxCode1.ToUpper
                                    Else
                                        oCargo.Temp = ""
                                        sBankTxCode1 = ""
                                    End If
                                End If
                            Else
                                oCargo.Temp = ""
                                sBankTxCode1 = ""
                            End If
                        Else
                            oCargo.Temp = ""
                            sBankTxCode1 = ""
                        End If
                    End If

                End If
            End If
            ' Holds the Domn code, family code and sub-family code joined with dashes, e.g.
            ' PMNT-RCDT-AUTT; it stays empty when only a proprietary code is found, and it is
            ' copied to Visma_StatusCode for three Special values.
            Dim sTransCodeCoded As String

            ' Code sources: ZenmeTro with issuer NETS uses the proprietary Cd. Danske with issuer DBA
            ' uses the code taken from Prtry above. Otherwise the Domn codes are used if present,
            ' else the proprietary Cd.
            nodChild = nodBatch.SelectSingleNode("ISO:BkTxCd/ISO:Domn", nsMgr)
            sTransCodeCoded = ""
            If IsZenmeTro(oCargo.Bank) And oCargo.Temp = "NETS" Then
                nodChild = nodBatch.SelectSingleNode("ISO:BkTxCd/ISO:Prtry", nsMgr)
                If Not nodChild Is Nothing Then
                    sTemp = GetInnerText(nodChild, "ISO:Cd", nsMgr)
                End If
            ElseIf IsDanskeBank(oCargo.Bank) And oCargo.Temp = "DBA" Then
                ' nodChild is still the Domn node selected just above, so the coded string comes
                ' from Domn while sTemp takes the three-digit code extracted from Prtry/Cd.
                sTransCodeCoded = GetInnerText(nodChild, "ISO:Cd", nsMgr) & "-" & GetInnerText(nodChild, "ISO:Fmly/ISO:Cd", nsMgr) & "-" & GetInnerText(nodChild, "ISO:Fmly/ISO:SubFmlyCd", nsMgr)
                sTemp = sBankTxCode1
            Else
                If Not nodChild Is Nothing Then
                    sTemp = GetInnerText(nodChild, "ISO:Cd", nsMgr)

                    ' nodChild is moved down to Fmly, so the next two reads give the family and
                    ' sub-family codes.
                    nodChild = nodChild.SelectSingleNode("ISO:Fmly", nsMgr)
                    sBankTxCode1 = GetInnerText(nodChild, "ISO:Cd", nsMgr)
                    sBankTxCode2 = GetInnerText(nodChild, "ISO:SubFmlyCd", nsMgr)
                    sTransCodeCoded = sTemp & "-" & sBankTxCode1 & "-" & sBankTxCode2

                Else
                    ' With no Domn element, the proprietary Cd is used and sTransCodeCoded stays
                    ' empty.
                    nodChild = nodBatch.SelectSingleNode("ISO:BkTxCd/ISO:Prtry", nsMgr)
                    If Not nodChild Is Nothing Then
                        sTemp = GetInnerText(nodChild, "ISO:Cd", nsMgr)
                    End If
                End If
            End If

            ' sBUSString is filled only in these two issuer branches, and it later makes each
            ' payment's PayCode be reset to the batch pay code after the payment is read. These
            ' branches pass CREMUL as the format to bbSetPayCode, while all other cases pass
            ' ISO20022.
            If IsZenmeTro(oCargo.Bank) And oCargo.Temp = "NETS" Then
                sBUSString = sTemp
                sPayCode = bbSetPayCode(sTemp, sCdtDbt, "CREMUL", oCargo.Credit, sBankTxCode1, sBankTxCode2, oCargo.CountryName, "", oCargo.Bank)
            ElseIf IsDanskeBank(oCargo.Bank) And oCargo.Temp = "DBA" Then
                sBUSString = sTemp
                ' KONTOTØMMING bypasses bbSetPayCode and gets fixed values.
                If sBankTxCode1 = "KONTOTØMMING" Then
                    sPayCode = "720"
                    sCdtDbt = "D"
                Else
                    sPayCode = bbSetPayCode(sTemp, sCdtDbt, "CREMUL", oCargo.Credit, sBankTxCode1, sBankTxCode2, oCargo.CountryName, "", oCargo.Bank)
                End If
            Else
                sPayCode = bbSetPayCode(sTemp, sCdtDbt, "ISO20022", oCargo.Credit, sBankTxCode1, sBankTxCode2, oCargo.CountryName, "", oCargo.Bank)
            End If

            ' SEPA credittransfer with structured remittance is treated as a credit advice
            If oCargo.Credit Then
                ' Example: Domn code PMNT, family RCDT and sub-family AUTT on a debit, with a
                ' structured RmtInf under any TxDtls of the entry, gets pay code 629 in place of
                ' what bbSetPayCode returned.
                If sTemp = "PMNT" And sCdtDbt = "D" AndAlso sBankTxCode1 = "RCDT" AndAlso sBankTxCode2 = "AUTT" Then
                    nodChild = nodBatch.SelectSingleNode("ISO:NtryDtls/ISO:TxDtls/ISO:RmtInf/ISO:Strd", nsMgr)
                    If Not nodChild Is Nothing Then
                        sPayCode = "629"
                    End If
                End If
            End If

            ' Defaults when nothing set a code: pay code 601 here and, below, pay type D.
            If EmptyString(sPayCode) Then
                sPayCode = "601"
            End If


            If EmptyString(sCdtDbt) Then
                sCdtDbt = "D"
            End If


            'Read chargeamount, under Chrgs
            nodChild = nodBatch.SelectSingleNode("ISO:Chrgs", nsMgr)
            ' Charges are read into nAmount, which only the no-payment fallback further down uses.
            If Not nodChild Is Nothing Then
                sAmount = GetInnerText(nodChild, "ISO:Amt", nsMgr)
                nAmount = ConvertToAmount(sAmount, "", ".", True, True)
            End If


            'IF NO NtryDtls
            '   ONE Invoice on one payment with ONE InvoiceAmount
            'Else
            '   Batch (Ntry) can have many payments (one for each NtryDtls - TxDtls)

            nodeList = nodBatch.SelectNodes("ISO:NtryDtls", nsMgr)
            ' With no NtryDtls nothing is added here, and the Payments.Count = 0 block below
            ' builds one payment from the entry.
            If nodeList.Count = 0 Then
                'This should already be catched in the calling section
            Else
                For Each nodChild In nodeList

                    ' A PmtInfId in Btch sets oCargo.REF, and it seeds sREF_Bank only if no
                    ' AcctSvcrRef or NO-code reference filled it earlier; oCargo.REF is then
                    ' replaced by sREF_Bank for each payment below.
                    sTemp = GetInnerText(nodChild, "ISO:Btch/ISO:PmtInfId", nsMgr)
                    If Not EmptyString(sTemp) Then
                        oCargo.REF = sTemp
                        If EmptyString(sREF_Bank) Then
                            sREF_Bank = sTemp
                        End If

                    End If
                    nodeList2 = nodChild.SelectNodes("ISO:TxDtls", nsMgr)
                    For Each nodChild2 In nodeList2
                        ' Each TxDtls becomes one payment carrying the entry-level dates, pay type
                        ' and pay code, with the dates stored as YYYYMMDD strings.
                        oPayment = oPayments.Add("")
                        oPayment.objFile = oFile
                        If bProfileInUse Then
                            oPayment.VB_Profile = oProfile
                        End If
                        oPayment.VB_ProfileInUse = bProfileInUse
                        oPayment.Cargo = oCargo
                        oPayment.ImportFormat = iImportFormat
                        oPayment.StatusCode = sStatusCode
                        oPayment.DATE_Value = VB6.Format(dDate_Value, "YYYYMMDD")
                        oPayment.DATE_Payment = VB6.Format(dDate_Payment, "YYYYMMDD")
                        oPayment.PayType = sCdtDbt
                        oPayment.PayCode = sPayCode

                        ' A PG or BG prefix on the batch account sets the account type and is then
                        ' stripped, so PG1234567 gives account 1234567; under Option Compare Text
                        ' the prefix test also matches lower case.
                        If Left(oCargo.I_Account, 2) = "PG" Then
                            oPayment.I_AccountType = AccountType.SE_PlusGiro
                            oPayment.I_Account = Mid(oCargo.I_Account, 3)
                        ElseIf Left(oCargo.I_Account, 2) = "BG" Then
                            oPayment.I_AccountType = AccountType.SE_Bankgiro
                            oPayment.I_Account = Mid(oCargo.I_Account, 3)
                        Else
                            oPayment.I_Account = oCargo.I_Account
                        End If
                        'Special case
                        If IsZenmeTro(oCargo.Bank) Then
                            If oCargo.Temp = "NETS" Then
                                oPayment.I_AccountType = AccountType.NO_Nets
                            End If
                        End If
                        oCargo.REF = sREF_Bank
                        If oCargo.Special = "QUANERIA" Or oCargo.Special = "WELRARIO_EQ" Or oCargo.Special = "NORDEAFINANCE_MELNOVEL" Then
                            oPayment.Visma_StatusCode = sTransCodeCoded
                        End If

                        ' This sets the amount in case there is ONLY ONE NtryDtls with ONE TxDtls.
                        If nodeList.Count = 1 And nodeList2.Count = 1 Then
                            ' Only a lone NtryDtls with a lone TxDtls that has no AmtDtls takes
                            ' the entry Amt, because in that case the entry total is the
                            ' transaction amount.
                            nodAmtDtls = nodChild2.SelectSingleNode("ISO:AmtDtls", nsMgr)
                            If nodAmtDtls Is Nothing Then
                                'No AmtDtls on TxDtls-level, use the amount from the entry
                                sAmount = "0"
                                sAmount = GetInnerText(nodBatch, "ISO:Amt", nsMgr)
                                oPayment.MON_InvoiceAmount = ConvertToAmount(sAmount, "", ".", True, True)
                                oPayment.MON_TransferredAmount = oPayment.MON_InvoiceAmount
                                oPayment.MON_InvoiceCurrency = oCargo.MONCurrency
                                oPayment.MON_TransferCurrency = oCargo.MONCurrency
                            End If
                        End If

                        'Read everything else
                        bContinue = oPayment.ReadCamt054(nodChild2, nsMgr, sFileNameIn, sREF)


                        'This must be after oPayment.ReadCamt054
                        If Not EmptyString(sBUSString) Then
                            If Format(Date.Today, "yyyyMMdd").Substring(0, 8) = "20220125" Then
                                MsgBox("Hva pokker?")
                            End If


                            ' Writing sPayCode again after the payment read replaces any pay code
                            ' set during that read, but only for the issuer branches that filled
                            ' sBUSString.
                            oPayment.PayCode = sPayCode
                        End If

                    Next nodChild2
                Next nodChild
                'Transfer important data, if empty to payment-level
                If Payments.Count = 1 Then
                    ' With exactly one payment, oPayment is still that payment from the loop; the
                    ' entry bank reference fills REF_Bank1 only when the transaction left it
                    ' empty.
                    If EmptyString(oPayment.REF_Bank1) Then
                        oPayment.REF_Bank1 = sREF_Bank
                    End If
                End If


                If oCargo.Credit Then
                    ' The batch totals are added up only after every payment exists; both branches
                    ' make the same two calls.
                    AddInvoiceAmountOnBatch()
                    AddTransferredAmountOnBatch()
                Else
                    AddInvoiceAmountOnBatch()
                    AddTransferredAmountOnBatch()
                End If

                If Payments.Count = 1 Then
                    ' The only payment has only ONE invoice:
                    If oPayments.Item(1).Invoices.Count = 1 Then
                        ' When the only payment has one invoice, AddtlNtryInf is stored as
                        ' qualifier-1 freetexts in 40-character pieces, so 95 characters give
                        ' pieces of 40, 40 and 15.
                        sTemp = GetInnerText(nodBatch, "ISO:AddtlNtryInf", nsMgr)
                        If Not EmptyString(sTemp) Then
                            oInvoice = oPayments.Item(1).Invoices.Item(1) ' - Supplementary Info
                            Do While Len(sTemp) > 0
                                oFreetext = oInvoice.Freetexts.Add("")
                                oFreetext.Qualifier = "1"
                                If Len(sTemp) > 40 Then
                                    oFreetext.Text = Left(sTemp, 40)
                                    sTemp = Right(sTemp, Len(sTemp) - 40)
                                Else
                                    oFreetext.Text = Mid(sTemp, 1, Len(sTemp))
                                    sTemp = ""
                                End If
                            Loop
                            oInvoice = Nothing
                        End If
                    End If
                End If
            End If

            'No payments created, use the entry itself as one payment
            If Payments.Count = 0 Then
                ' Also reached when NtryDtls exist but hold no TxDtls. One payment and one invoice
                ' are built from the entry, with every amount field set to the same value.
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                If bProfileInUse Then
                    oPayment.VB_Profile = oProfile
                End If
                oPayment.VB_ProfileInUse = bProfileInUse
                oPayment.Cargo = oCargo
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                oPayment.DATE_Value = VB6.Format(dDate_Value, "YYYYMMDD")
                oPayment.DATE_Payment = VB6.Format(dDate_Payment, "YYYYMMDD")
                oPayment.PayType = sCdtDbt
                oPayment.PayCode = sPayCode
                If Left(oCargo.I_Account, 2) = "PG" Then
                    oPayment.I_AccountType = AccountType.SE_PlusGiro
                    oPayment.I_Account = Mid(oCargo.I_Account, 3)
                ElseIf Left(oCargo.I_Account, 2) = "BG" Then
                    oPayment.I_AccountType = AccountType.SE_Bankgiro
                    oPayment.I_Account = Mid(oCargo.I_Account, 3)
                Else
                    oPayment.I_Account = oCargo.I_Account
                End If
                sTemp = GetInnerText(nodBatch, "ISO:Amt", nsMgr)
                If Not EmptyString(sTemp) Then
                    ' If Amt is empty, nAmount keeps the charge amount read from Chrgs, or 0 when
                    ' there were none.
                    nAmount = ConvertToAmount(sTemp, "", ".", True, True)
                End If
                oPayment.MON_InvoiceAmount = nAmount
                oPayment.MON_InvoiceCurrency = oCargo.MONCurrency

                oPayment.MON_TransferredAmount = nAmount
                oPayment.MON_TransferCurrency = oCargo.MONCurrency
                oPayment.MON_AccountAmount = nAmount
                oPayment.MON_AccountCurrency = oCargo.MONCurrency
                oPayment.MON_OriginallyPaidAmount = nAmount
                oPayment.MON_OriginallyPaidCurrency = oCargo.MONCurrency

                oPayment.REF_Bank1 = sREF_Bank

                If oCargo.Special = "QUANERIA" Or oCargo.Special = "WELRARIO_EQ" Or oCargo.Special = "NORDEAFINANCE_MELNOVEL" Then
                    oPayment.Visma_StatusCode = sTransCodeCoded
                End If
                If bProfileInUse Then
                    ' The output file id is derived from the batch account through CheckAccountNo
                    ' with the active profile.
                    oPayment.VB_FilenameOut_ID = CheckAccountNo(oCargo.I_Account, "", oProfile, False)
                End If

                ' ---------- Invoice ---------------
                oInvoice = oPayment.Invoices.Add("")
                If bProfileInUse Then
                    oInvoice.VB_Profile = oProfile
                End If
                oInvoice.Cargo = oCargo
                oInvoice.ImportFormat = iImportFormat
                oInvoice.StatusCode = sStatusCode
                oInvoice.MON_InvoiceAmount = nAmount
                oInvoice.MON_TransferredAmount = nAmount
                ' The totals are added here as well, because this payment is created after the
                ' totals above were summed.
                AddInvoiceAmountOnBatch()
                AddTransferredAmountOnBatch()

                If Format(Date.Today, "yyyyMMdd").Substring(0, 8) = "20220125" Then
                    MsgBox("Her skal vi ikke være")
                End If


            End If

            ' For this Special value on credit files from the bank tested here, references that
            ' are not only digits, dashes, spaces or semicolons are moved to freetext.
            ' bChangeToFreetext is reassigned for each payment, so the last payment in oPayments
            ' decides whether the move happens for all of them.
            If oCargo.Special = "WELRARIO_EQQ" And oCargo.Credit And oCargo.Bank = Bank.DanskeBank_SE Then
                bChangeToFreetext = False
                For Each oPayment In oPayments
                    If IsOCR(oPayment.PayCode) Or oPayment.PayCode = "629" Then
                        For Each oInvoice In oPayment.Invoices
                            ' One invoice with a non-numeric Unique_Id is enough to flag its
                            ' payment.
                            If Not vbIsNumeric(oInvoice.Unique_Id, "0123456789- ;") Then
                                bChangeToFreetext = True
                                Exit For
                            End If
                        Next oInvoice
                        If oCargo.Special = "WELRARIO_EQ" Or Not RunTime() Then
                            bChangeToFreetext = True
                        End If
                    Else
                        bChangeToFreetext = False
                    End If
                Next oPayment
                If bChangeToFreetext Then
                    ' Move the references to freetext
                    For Each oPayment In oPayments
                        For Each oInvoice In oPayment.Invoices
                            If Not EmptyString(oInvoice.Unique_Id) Then
                                ' A single existing freetext is discarded before the reference is
                                ' written; when there are two or more, they are kept and the
                                ' reference pieces are appended after them.
                                If oInvoice.Freetexts.Count = 1 Then
                                    For iCounter = oInvoice.Freetexts.Count To 1 Step -1
                                        oInvoice.Freetexts.Remove(iCounter)
                                    Next iCounter
                                End If
                                sTemp = oInvoice.Unique_Id.Trim
                                ' Unique_Id is split into 40-character freetexts, with a space
                                ' appended to the last piece, so a 50-character reference gives 40
                                ' characters and then 10 plus the space. Unique_Id is then cleared
                                ' and the payment falls back to pay code 601.
                                Do While Not EmptyString(sTemp)
                                    If sTemp.Length > 40 Then
                                        oFreetext = oInvoice.Freetexts.Add("")
                                        oFreetext.Text = sTemp.Substring(0, 40)
                                        oFreetext.Qualifier = 1
                                        sTemp = sTemp.Substring(40)
                                    Else
                                        oFreetext = oInvoice.Freetexts.Add("")
                                        oFreetext.Text = sTemp & " "
                                        oFreetext.Qualifier = 1
                                        sTemp = ""
                                    End If
                                Loop
                                oInvoice.Unique_Id = ""
                            End If
                        Next oInvoice
                        oPayment.PayCode = "601"
                    Next oPayment
                End If
            End If

            If oCargo.Bank = Bank.Sparebank1 Then
                If Payments.Count = 1 Then
                    If Payments.Item(1).Invoices.Count = 1 Then
                        ' For the bank tested here, a single payment with one invoice whose
                        ' transferred amount differs from the batch total is reset to the batch
                        ' invoice total, and its earlier invoice amount is kept in
                        ' MON_OriginallyPaidAmount.
                        If Not IsEqualAmount(nMON_TransferredAmount, Payments.Item(1).MON_TransferredAmount) Then
                            If oCargo.MONCurrency = "NOK" And Payments.Item(1).MON_InvoiceCurrency = "NOK" Then
                                ' When both currencies are NOK, the reset happens only if the
                                ' payment exceeds the batch by less than 12000 in the stored
                                ' amount units; a payment below the batch total always passes this
                                ' test.
                                If Payments.Item(1).MON_TransferredAmount - nMON_TransferredAmount < 12000 Then
                                    Payments.Item(1).MON_OriginallyPaidAmount = Payments.Item(1).MON_InvoiceAmount
                                    Payments.Item(1).MON_AccountAmount = nMON_InvoiceAmount
                                    Payments.Item(1).MON_InvoiceAmount = nMON_InvoiceAmount
                                    Payments.Item(1).MON_TransferredAmount = nMON_InvoiceAmount
                                End If
                            Else
                                ' When either currency is not NOK, the payment's currencies are
                                ' also switched to the batch currency.
                                Payments.Item(1).MON_OriginallyPaidAmount = Payments.Item(1).MON_InvoiceAmount
                                Payments.Item(1).MON_OriginallyPaidCurrency = Payments.Item(1).MON_InvoiceCurrency
                                Payments.Item(1).MON_AccountAmount = nMON_InvoiceAmount
                                Payments.Item(1).MON_AccountCurrency = oCargo.MONCurrency
                                Payments.Item(1).MON_InvoiceAmount = nMON_InvoiceAmount
                                Payments.Item(1).MON_InvoiceCurrency = oCargo.MONCurrency
                                Payments.Item(1).MON_TransferredAmount = nMON_InvoiceAmount
                                Payments.Item(1).MON_TransferCurrency = oCargo.MONCurrency
                            End If
                            ' The invoice copies the payment amounts whether or not the NOK reset
                            ' took place.
                            Payments.Item(1).Invoices.Item(1).MON_InvoiceAmount = Payments.Item(1).MON_InvoiceAmount
                            Payments.Item(1).Invoices.Item(1).MON_TransferredAmount = Payments.Item(1).MON_TransferredAmount
                        End If
                    End If
                End If
            End If

            Return bContinue


        Catch ex As Exception

            ' Messages already starting with BBBBB were wrapped by a deeper call and are passed on
            ' unchanged, so the function name and file details are added only once.
            If Left(ex.Message, 5) = "BBBBB" Then
                Throw New System.Exception(ex.Message)
            Else
                ' The new message adds the function name, the inner message, and text from LRS
                ' built from the file name, the entry reference and the batch MON_InvoiceAmount as
                ' formatted by ConvertFromAmountToString.
                Throw New System.Exception("BBBBBFunction: ReadCamt054_Batch" & vbCrLf & ex.Message & vbCrLf & LRS(11044, sFileNameIn, sREF, ConvertFromAmountToString(MON_InvoiceAmount, " ", ",")))
            End If
        Finally

            ' The Finally block only drops the XML node references; payments already added stay in
            ' the batch even when an error is thrown.
            If nodeList IsNot Nothing Then
                nodeList = Nothing
            End If
            If nodChild IsNot Nothing Then
                nodChild = Nothing
            End If
            If nodeList2 IsNot Nothing Then
                nodeList2 = Nothing
            End If
            If nodChild2 IsNot Nothing Then
                nodChild2 = Nothing
            End If
        End Try



    End Function
End Class
