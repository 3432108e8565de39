' Reads one transaction node from an XML settlement report of a card payment provider, fills this
' Payment's fields and adds one Invoice to oInvoices. Two node layouts are handled: child "field"
' elements named by a "title" attribute, or child elements named after each column. Both layouts
' fill the same amount, currency, date and reference fields. The transaction type then decides
' whether the invoice is pre-matched to a general-ledger ID with a type code and freetext, or left
' as an ordinary payment keyed on the merchant reference. Afterwards the amounts go onto the
' invoice, the payer name is shortened to a code, and an account check runs. oProfile, oInvoices,
' oFile and oCargo must already be set by the caller.
Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.BabelFiles

Partial Public Class Payment
    ''' <summary>
    ''' Parses nodePayment into the Payment's own fields, adds one invoice and returns True.
    ''' Failures are not reported by returning False; any exception is rethrown as PaymentException.
    ''' </summary>
    Private Function ReadAdyen_XML(ByRef nodePayment As System.Xml.XmlNode) As Boolean
        Dim oInvoice As Invoice
        ' lCounter, l, oFreetext and node are declared here so that both layout branches can share
        ' them.
        Dim lCounter As Long = 0
        Dim oFreetext As Freetext
        Dim rXPathQuery As String = ""
        Dim nodeList As System.Xml.XmlNodeList
        Dim node As System.Xml.XmlNode = Nothing
        Dim l As Long
        Dim sTemp As String = ""
        Dim sTemp2 As String = ""
        Dim sTemp3 As String = ""
        ' When True, the general-ledger IDs come from the second set of codes below instead of the
        ' default set.
        Dim bCorrectEntity As Boolean = False

        ' Every step up to the amount copy and account check is inside the Try, so an XML node
        ' that is missing or has an unexpected shape ends up in the single Catch.
        Try

            ' Or here is the non-short-circuit VB operator. With Option Compare Text the match
            ' ignores case, so the profile company name must equal one of the two literals apart
            ' from case.
            If oProfile.CompanyName = "EvriTor US" Or oProfile.CompanyName = "ECom USA" Then
                bCorrectEntity = True
            End If

            ' Type
            sFormatType = "Adyen_XML"
            sPayType = "D"
            sPayCode = "629"
            sI_Account = "ADYEN"  'Might be an option to have it by parameter, but statement do not seem to have a unique value we can use.

            ' rXPathQuery holds the whole serialized node as text. It is used only for substring
            ' tests that decide the layout and which child elements exist.
            rXPathQuery = nodePayment.OuterXml


            ' String.IndexOf is case-sensitive, so only lowercase "field" and "title" select the
            ' titled-field layout. Any other node goes to the named-element branch below.
            If rXPathQuery.IndexOf("field") > -1 And rXPathQuery.IndexOf("title") > -1 Then
                ' MOdified style used in Sweet
                ' Now, try to find value for each node
                nodeList = nodePayment.SelectNodes("field") ' Store the elements in one node
                ' Fields are handled in document order, so when the same title appears twice, the
                ' later value overwrites the earlier one.
                For l = 0 To nodeList.Count - 1
                    node = nodeList.Item(l)
                    rXPathQuery = node.OuterXml
                    ' A field without a "title" attribute makes GetNamedItem return Nothing, and
                    ' reading .Value then throws. That ends in the Catch. Option Compare Text
                    ' makes the Case labels match regardless of case.
                    Select Case node.Attributes.GetNamedItem("title").Value

                        Case "Merchant Account"                            '= BankAccount
                            I_Name = node.InnerText

                        Case "Psp Reference"
                            sREF_Own = node.InnerText

                        ' The merchant reference is kept only in a local variable. It later
                        ' becomes the invoice number or part of the freetext, and it is limited to
                        ' 35 characters; for example, a 40-character reference keeps its first 35.
                        Case "Merchant Reference"
                            sTemp = node.InnerText
                            If Len(sTemp) > 35 Then
                                sTemp = sTemp.Substring(0, 35)
                            End If

                        Case "Payment Method"
                            sREF_Bank1 = node.InnerText

                        ' The date text is read as a year-first string. Characters 1-4, 6-7 and
                        ' 9-10 of "YYYY-MM-DD..." are joined to "YYYYMMDD" before StringToDate. An
                        ' empty value falls back to today's date.
                        Case "Creation Date"
                            sTemp2 = node.InnerText
                            If sTemp2 <> "" Then
                                dDate_Payment = StringToDate(Left(sTemp2, 4) & Mid(sTemp2, 6, 2) & Mid(sTemp2, 9, 2))
                            Else
                                dDate_Payment = StringToDate(Year(Now).ToString & Month(Now).ToString & Day(Now).ToString)
                            End If
                            ' The value date always equals the payment date for this format.
                            dDate_Value = dDate_Payment

                        Case "Gross Currency"
                            sMON_InvoiceCurrency = node.InnerText
                            sMON_TransferCurrency = sMON_InvoiceCurrency

                        ' Net currency is used only if no gross currency has been read yet. If the
                        ' net field comes first, a later Gross Currency field still overwrites it.
                        Case "Net Currency"
                            If sMON_InvoiceCurrency = "" Then
                                sMON_InvoiceCurrency = node.InnerText
                                sMON_TransferCurrency = sMON_InvoiceCurrency
                            End If

                        ' Debits are stored negated and credits positive, both in the same field.
                        ' If a row carries both, the one that comes later in the node wins.
                        Case "Gross Debit (GC)"
                            If Not EmptyString(node.InnerText) Then
                                nMON_InvoiceAmount = ConvertToAmount(node.InnerText, "", ".", True, False) * -1
                            End If

                        Case "Gross Credit (GC)"
                            If Not EmptyString(node.InnerText) Then
                                nMON_InvoiceAmount = ConvertToAmount(node.InnerText, "", ".", True, False)
                            End If

                        Case "Net Debit (NC)"
                            If Not EmptyString(node.InnerText) Then
                                nMON_TransferredAmount = ConvertToAmount(node.InnerText, "", ".", True, False) * -1
                            End If

                        Case "Net Credit (NC)"
                            If Not EmptyString(node.InnerText) Then
                                nMON_TransferredAmount = ConvertToAmount(node.InnerText, "", ".", True, False)
                            End If

                        ' The scheme-fee, markup, interchange and commission values each go into a
                        ' separate amount field of the payment. Of these, only nMON_ChargesAmount
                        ' is read again in this method, in the ordinary-payment freetext.
                        Case "Scheme Fees (NC)"
                            If Not EmptyString(node.InnerText) Then
                                nMON_ChargesAmount = ConvertToAmount(node.InnerText, "", ".", True, False)
                            End If

                        Case "Markup (NC)"
                            If Not EmptyString(node.InnerText) Then
                                nMON_LocalAmount = ConvertToAmount(node.InnerText, "", ".", True, False)
                            End If

                        Case "Interchange (NC)"
                            If Not EmptyString(node.InnerText) Then
                                nMON_EuroAmount = ConvertToAmount(node.InnerText, "", ".", True, False)
                            End If

                        Case "Commission (NC)"
                            If Not EmptyString(node.InnerText) Then
                                ' Difficult to know which column this may go into
                                ' Use MON_AmountAccount
                                nMON_AccountAmount = ConvertToAmount(node.InnerText, "", ".", True, False)
                            End If

                        ' Option Strict Off lets the numeric result of ConvertToAmount be assigned
                        ' to the string field sExtraD3 by implicit conversion.
                        Case "BatchNumber"
                            If Not EmptyString(node.InnerText) Then
                                sExtraD3 = ConvertToAmount(node.InnerText, "", ".", True, False)
                            End If

                        ' Spaces are removed so that a type such as "Payment Cost" compares equal
                        ' to "PaymentCost". Option Compare Text also lets "Balance Transfer" match
                        ' "Balancetransfer".
                        Case "Type"
                            sTemp3 = node.InnerText
                            sTemp3 = Replace(sTemp3, " ", "")
                    End Select
                Next

                ' create verifikat
                oInvoice = oInvoices.Add("")
                ' The invoice takes its file, profile, cargo, import format and status code from
                ' this payment. The named-element branch repeats the same setup.
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.Cargo = oCargo
                oInvoice.ImportFormat = iImportFormat
                oInvoice.StatusCode = sStatusCode
                If sTemp3 = "Fee" Or sTemp3 = "PaymentCost" Then
                    ' Both amounts are made equal for fee rows. The gross amount is used when it
                    ' is non-zero; otherwise the net amount is copied into it. For example, gross
                    ' 0 and net -150 give -150 for both.
                    If nMON_InvoiceAmount <> 0 Then
                        nMON_TransferredAmount = nMON_InvoiceAmount
                    Else
                        nMON_InvoiceAmount = nMON_TransferredAmount
                    End If
                    'Fees, both mark up and merchant fee
                    eMATCH_Matched = MatchStatus.Matched
                    ' The same fee row maps to a different general-ledger ID depending on the
                    ' company found in the profile.
                    If bCorrectEntity Then
                        oInvoice.MATCH_ID = "80401"
                    Else
                        oInvoice.MATCH_ID = "7781"  'Transaction fees
                    End If
                    ' The invoice is marked as a final, original match on a general-ledger
                    ' account, so it carries a ready posting rather than waiting for matching.
                    oInvoice.MATCH_Final = True
                    oInvoice.MATCH_MatchType = MatchType.MatchedOnGL
                    oInvoice.MATCH_Matched = True
                    oInvoice.MATCH_Original = True

                    oFreetext = oInvoice.Freetexts.Add("")
                    ' Amounts are divided by 100 before formatting, so they are held in
                    ' hundredths. For example, -150 formats as "-1.50", is passed to PadLeft with
                    ' width 12 and a space, and then the payment method is appended.
                    oFreetext.Text = "Transaction fees " + oInvoice.MATCH_ID + " - " + PadLeft(Format(nMON_InvoiceAmount / 100, "#,##0.00"), 12, " ") & sREF_Bank1


                ElseIf sTemp3 = "DepositCorrection" Or sTemp3 = "MerchantPayout" Or sTemp3 = "Balancetransfer" Or sTemp3 = "ReserveAdjustment" Or sTemp3 = "InvoiceDeduction" _
                    Or sTemp3 = "Chargeback" Or sTemp3 = "ChargebackReversed" Or sTemp3 = "SecondChargeback" Then

                    ' The same gross-or-net rule as for fees makes the invoice and transferred
                    ' amounts equal for every adjustment type.
                    If nMON_InvoiceAmount <> 0 Then
                        nMON_TransferredAmount = nMON_InvoiceAmount
                    Else
                        nMON_InvoiceAmount = nMON_TransferredAmount
                    End If
                    eMATCH_Matched = MatchStatus.Matched

                    ' For the special company set, the ID depends on both the merchant name and
                    ' the type. If the merchant name contains neither checked name, no MATCH_ID is
                    ' assigned in this block.
                    If bCorrectEntity Then
                        ' Modify for each type to give needed Freetext
                        If InStr(sI_Name.ToUpper, "ZENROTEC", CompareMethod.Text) > 0 Then

                            If sTemp3 = "Balancetransfer" Then
                                oInvoice.MATCH_ID = "25350"  'Balance Transfer
                            ElseIf sTemp3 = "ReserveAdjustment" Then
                                oInvoice.MATCH_ID = "15251"  'RESERVE TER MANUELL POST. TERMIN_SALDO
                            ElseIf sTemp3 = "DepositCorrection" Then
                                oInvoice.MATCH_ID = "25351" 'DEP.CORRECTION TERMIN_SALDO
                            ElseIf sTemp3 = "InvoiceDeduction" Then
                                oInvoice.MATCH_ID = "80401" 'Interchange
                            ElseIf sTemp3 = "MerchantPayout" Then
                                oInvoice.MATCH_ID = "11400" 'POST.STRIPE / ZENROTEC TRAEAVERKSDATA
                            ElseIf sTemp3 = "Chargeback" Or sTemp3 = "ChargebackReversed" Or sTemp3 = "SecondChargeback" Then
                                oInvoice.MATCH_ID = "67200" 'CHARGEBACKS IMPORTERT TERMINALSALG_SALDO
                            Else
                                oInvoice.MATCH_ID = "25351" ' DEP.CORRECTION TERMIN_SALDO
                            End If
                        ElseIf InStr(sI_Name.ToUpper, "SWEET", CompareMethod.Text) > 0 Then
                            If sTemp3 = "Balancetransfer" Then
                                oInvoice.MATCH_ID = "25352"  'Balance Transfer
                            ElseIf sTemp3 = "ReserveAdjustment" Then
                                oInvoice.MATCH_ID = "15253"  'RESERVE TER MANUELL POST. TERMIN_SALDO
                            ElseIf sTemp3 = "DepositCorrection" Then
                                oInvoice.MATCH_ID = "25353" 'DEP.CORRECTION TERMIN_SALDO
                            ElseIf sTemp3 = "MerchantPayout" Then
                                oInvoice.MATCH_ID = "11400" 'POST.STRIPE / ZENROTEC TRAEAVERKSDATA
                            Else
                                oInvoice.MATCH_ID = "25353" ' DEP.CORRECTION TERMIN_SALDO
                            End If
                        End If
                    Else
                        ' The default company set has one ID per type group. Any type that is not
                        ' listed, such as MerchantPayout, falls to the last branch.
                        If sTemp3 = "Balancetransfer" Then
                            oInvoice.MATCH_ID = "2951"
                        ElseIf sTemp3 = "ReserveAdjustment" Then
                            oInvoice.MATCH_ID = "1591"
                        ElseIf sTemp3 = "DepositCorrection" Then
                            oInvoice.MATCH_ID = "2950"
                        ElseIf sTemp3 = "InvoiceDeduction" Then
                            oInvoice.MATCH_ID = "7791"
                        ElseIf sTemp3 = "Chargeback" Or sTemp3 = "ChargebackReversed" Or sTemp3 = "SecondChargeback" Then
                            oInvoice.MATCH_ID = "7782"
                        Else
                            oInvoice.MATCH_ID = "2950" 'Deposit Correction
                        End If
                    End If

                    oInvoice.MATCH_Final = True
                    oInvoice.MATCH_MatchType = MatchType.MatchedOnGL
                    oInvoice.MATCH_Matched = True
                    oInvoice.MATCH_Original = True
                    oFreetext = oInvoice.Freetexts.Add("")
                    ' Each type gets a short code in Extra1 and a freetext that starts with its
                    ' label. For example, a DepositCorrection row gets Extra1 "DC".
                    If sTemp3 = "DepositCorrection" Then
                        oFreetext.Text = "Deposit Correction " & oInvoice.MATCH_ID & "  -  " & PadLeft(Format(nMON_InvoiceAmount / 100, "#,##0.00"), 12, " ") & sREF_Bank1
                        oInvoice.Extra1 = "DC"
                    ElseIf sTemp3 = "Balancetransfer" Then
                        oFreetext.Text = "Balance Transfer " & oInvoice.MATCH_ID & "  -  " & PadLeft(Format(nMON_InvoiceAmount / 100, "#,##0.00"), 12, " ") & sREF_Bank1
                        oInvoice.Extra1 = "BT"
                    ElseIf sTemp3 = "ReserveAdjustment" Then
                        oFreetext.Text = "Reserve Adjustment " & oInvoice.MATCH_ID & "  -  " & PadLeft(Format(nMON_InvoiceAmount / 100, "#,##0.00"), 12, " ") & sREF_Bank1
                        oInvoice.Extra1 = "RA"
                    ElseIf sTemp3 = "InvoiceDeduction" Then
                        oFreetext.Text = "InvoiceDeduction " & oInvoice.MATCH_ID & "  -  " & PadLeft(Format(nMON_InvoiceAmount / 100, "#,##0.00"), 12, " ") & sREF_Bank1
                        oInvoice.Extra1 = "ID"
                    ElseIf sTemp3 = "MerchantPayout" Then
                        oFreetext.Text = "Merchant payout " & oInvoice.MATCH_ID & "  -  " & PadLeft(Format(nMON_InvoiceAmount / 100, "#,##0.00"), 12, " ") & sREF_Bank1
                        oInvoice.Extra1 = "MP"
                    ElseIf sTemp3 = "Chargeback" Then
                        ' Only the chargeback text starts with the merchant reference and trims
                        ' the padded amount, so its layout differs from the other types.
                        oFreetext.Text = sTemp & "  - Chargeback  - " & oInvoice.MATCH_ID & " / " & Trim(PadLeft(Format(nMON_InvoiceAmount / 100, "#,##0.00"), 12, " ")) & " - " & sREF_Bank1
                        oInvoice.Extra1 = "CB"
                    ElseIf sTemp3 = "SecondChargeback" Then
                        oFreetext.Text = "SecondChargeback " & oInvoice.MATCH_ID & "  -  " & PadLeft(Format(nMON_InvoiceAmount / 100, "#,##0.00"), 12, " ") & sREF_Bank1
                        oInvoice.Extra1 = "SCB"
                    ElseIf sTemp3 = "ChargebackReversed" Then
                        oFreetext.Text = "ChargebackReversed " & oInvoice.MATCH_ID & "  -  " & PadLeft(Format(nMON_InvoiceAmount / 100, "#,##0.00"), 12, " ") & sREF_Bank1
                        oInvoice.Extra1 = "CBR"
                    End If
                Else
                    ' Any other type is treated as an ordinary payment. The truncated merchant
                    ' reference becomes both the invoice number and the unique ID, and it may be
                    ' empty when no such field was present.
                    oInvoice.InvoiceNo = sTemp
                    oInvoice.Unique_Id = sTemp
                    oFreetext = oInvoice.Freetexts.Add("")
                    ' The freetext shows the reference, the padded amount, a localized label from
                    ' LRS, the charges amount in hundredths and the payment method.
                    oFreetext.Text = sTemp & "  -  " & PadLeft(Format(nMON_InvoiceAmount / 100, "#,##0.00"), 12, " ") & "  " & LRS(40043, Nothing, Nothing, Nothing) & " " & Format(nMON_ChargesAmount / 100, "#,##0.00") & " - " & sREF_Bank1

                End If

            Else
                ' Try original style

                ' 01.03.2018 NB!! This part are propebably not correct, enter more than on freetext
                If rXPathQuery.IndexOf("MerchantAccount") > -1 Then
                    '= BankAccount
                    sI_Name = nodePayment.SelectSingleNode("MerchantAccount").InnerText
                End If
                If rXPathQuery.IndexOf("PspReference") > -1 Then
                    sREF_Own = nodePayment.SelectSingleNode("PspReference").InnerText
                End If
                If rXPathQuery.IndexOf("MerchantReference") > -1 Then
                    ' The reference is not taken when the node's XML contains the text
                    ' "Modification Merchant Reference", so sTemp keeps its previous value.
                    If rXPathQuery.IndexOf("Modification Merchant Reference") = -1 Then
                        sTemp = nodePayment.SelectSingleNode("MerchantReference").InnerText
                        If Len(sTemp) > 35 Then
                            sTemp = sTemp.Substring(0, 35)
                        End If

                    End If
                Else
                    If Not node Is Nothing Then
                        sTemp = node.InnerText
                    End If
                End If
                If rXPathQuery.IndexOf("PaymentMethod") > -1 Then
                    sREF_Bank1 = nodePayment.SelectSingleNode("PaymentMethod").InnerText
                End If
                If rXPathQuery.IndexOf("CreationDate") > -1 Then
                    sTemp2 = nodePayment.SelectSingleNode("CreationDate").InnerText
                    If sTemp2 <> "" Then
                        dDate_Payment = StringToDate(Left(sTemp2, 4) & Mid(sTemp2, 6, 2) & Mid(sTemp2, 9, 2))
                    Else
                        dDate_Payment = StringToDate(Year(Now).ToString & Month(Now).ToString & Day(Now).ToString)
                    End If
                    dDate_Value = dDate_Payment
                End If
                ' The raw type text goes into sE_AccountPrefix. Below, it becomes Dim10 and
                ' chooses the Extra1 code for the adjustment types.
                If rXPathQuery.IndexOf("Type") > -1 Then
                    sE_AccountPrefix = nodePayment.SelectSingleNode("Type").InnerText
                End If
                If rXPathQuery.IndexOf("GrossCurrency") > -1 Then
                    sMON_InvoiceCurrency = nodePayment.SelectSingleNode("GrossCurrency").InnerText
                    sMON_TransferCurrency = sMON_InvoiceCurrency
                End If
                ' As in the titled layout, debits are negated and a credit that is read later
                ' replaces a debit.
                If rXPathQuery.IndexOf("GrossDebitGC") > -1 Then
                    If Not EmptyString(nodePayment.SelectSingleNode("GrossDebitGC").InnerText) Then
                        nMON_InvoiceAmount = ConvertToAmount(nodePayment.SelectSingleNode("GrossDebitGC").InnerText, "", ".", True, False) * -1
                    End If
                End If
                If rXPathQuery.IndexOf("GrossCreditGC") > -1 Then
                    If Not EmptyString(nodePayment.SelectSingleNode("GrossCreditGC").InnerText) Then
                        nMON_InvoiceAmount = ConvertToAmount(nodePayment.SelectSingleNode("GrossCreditGC").InnerText, "", ".", True, False)
                    End If
                End If
                If rXPathQuery.IndexOf("NetDebitNC") > -1 Then
                    If Not EmptyString(nodePayment.SelectSingleNode("NetDebitNC").InnerText) Then
                        nMON_TransferredAmount = ConvertToAmount(nodePayment.SelectSingleNode("NetDebitNC").InnerText, "", ".", True, False) * -1
                    End If
                End If
                If rXPathQuery.IndexOf("NetCreditNC") > -1 Then
                    If Not EmptyString(nodePayment.SelectSingleNode("NetCreditNC").InnerText) Then
                        nMON_TransferredAmount = ConvertToAmount(nodePayment.SelectSingleNode("NetCreditNC").InnerText, "", ".", True, False)
                    End If
                End If
                If rXPathQuery.IndexOf("SchemeFeesNC") > -1 Then
                    If Not EmptyString(nodePayment.SelectSingleNode("SchemeFeesNC").InnerText) Then
                        nMON_ChargesAmount = ConvertToAmount(nodePayment.SelectSingleNode("SchemeFeesNC").InnerText, "", ".", True, False)
                    End If
                End If
                If rXPathQuery.IndexOf("MarkupNC") > -1 Then
                    If Not EmptyString(nodePayment.SelectSingleNode("MarkupNC").InnerText) Then
                        nMON_LocalAmount = ConvertToAmount(nodePayment.SelectSingleNode("MarkupNC").InnerText, "", ".", True, False)
                    End If
                End If
                If rXPathQuery.IndexOf("InterchangeNC") > -1 Then
                    If Not EmptyString(nodePayment.SelectSingleNode("InterchangeNC").InnerText) Then
                        nMON_EuroAmount = ConvertToAmount(nodePayment.SelectSingleNode("InterchangeNC").InnerText, "", ".", True, False)
                    End If
                End If
                If rXPathQuery.IndexOf("CommissionNC") > -1 Then
                    If Not EmptyString(nodePayment.SelectSingleNode("CommissionNC").InnerText) Then
                        ' Difficult to know which column this may go into
                        ' Use MON_AmountAccount
                        nMON_AccountAmount = ConvertToAmount(nodePayment.SelectSingleNode("CommissionNC").InnerText, "", ".", True, False)
                    End If
                End If
                ' Here the batch number is stored as raw text in sExtraD3. The adjustment branch
                ' below also copies it into sExtraD1 for the freetext.
                If rXPathQuery.IndexOf("BatchNumber") > -1 Then
                    If Not EmptyString(nodePayment.SelectSingleNode("BatchNumber").InnerText) Then
                        sExtraD3 = nodePayment.SelectSingleNode("BatchNumber").InnerText
                    End If
                End If

                ' The invoice is created before the type is known. Each branch below only adds
                ' matching data, a freetext and codes to this one invoice.
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.Cargo = oCargo
                oInvoice.ImportFormat = iImportFormat
                oInvoice.StatusCode = sStatusCode
                oInvoice.Dim10 = sE_AccountPrefix 'For code "5" these rows will be filtered away in M_Client

                'Check for the different FinTypes ,type

                If nodePayment.OuterXml.IndexOf("Transaction Fees") > -1 Then
                    If rXPathQuery.IndexOf("NetDebitNC") > -1 Then
                        If Not EmptyString(nodePayment.SelectSingleNode("NetDebitNC").InnerText) Then
                            '06.03.2019 - Removed .Substring(1) since it seem that the result changed
                            nMON_InvoiceAmount = ConvertToAmount(nodePayment.SelectSingleNode("NetDebitNC").InnerText, "", ".", True, False) * -1
                            ' For fees, the net amount replaces the gross value read above, so
                            ' invoice and transferred amounts are both the net figure.
                            nMON_TransferredAmount = nMON_InvoiceAmount
                        End If
                    End If
                    If rXPathQuery.IndexOf("NetCreditNC") > -1 Then
                        If Not EmptyString(nodePayment.SelectSingleNode("NetCreditNC").InnerText) Then
                            nMON_InvoiceAmount = ConvertToAmount(nodePayment.SelectSingleNode("NetCreditNC").InnerText, "", ".", True, False)
                            nMON_TransferredAmount = nMON_InvoiceAmount
                        End If
                    End If
                    If rXPathQuery.IndexOf("NetCurrency") > -1 Then
                        sMON_InvoiceCurrency = nodePayment.SelectSingleNode("NetCurrency").InnerText
                        sMON_TransferCurrency = sMON_InvoiceCurrency
                    End If

                    'Fees, both mark up and merchant fee
                    eMATCH_Matched = MatchStatus.Matched
                    If bCorrectEntity Then
                        oInvoice.MATCH_ID = "80401"
                    Else
                        oInvoice.MATCH_ID = "7781"  'Transaction fees
                    End If
                    oInvoice.MATCH_Final = True
                    oInvoice.MATCH_MatchType = MatchType.MatchedOnGL
                    oInvoice.MATCH_Matched = True
                    oInvoice.MATCH_Original = True

                    oFreetext = oInvoice.Freetexts.Add("")
                    oFreetext.Text = "Transaction fees " + oInvoice.MATCH_ID + " - " + PadLeft(Format(nMON_InvoiceAmount / 100, "#,##0.00"), 12, " ") & sREF_Bank1

                    ' Set Dim10
                    oInvoice.Dim10 = sE_AccountPrefix

                ElseIf nodePayment.SelectSingleNode("GrossDebitGC").InnerText = "1.50" And nodePayment.SelectSingleNode("NetCurrency").InnerText = "EUR" _
                    Or nodePayment.SelectSingleNode("GrossDebitGC").InnerText = "15.00" And nodePayment.SelectSingleNode("NetCurrency").InnerText = "NOK" Then
                    ' must "hardcode" for EUR fees
                    nMON_InvoiceAmount = ConvertToAmount(nodePayment.SelectSingleNode("GrossDebitGC").InnerText, "", ".", True, False) * -1
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    ' For these fixed fee rows, the currency is taken from NetCurrency regardless
                    ' of any gross currency read earlier.
                    sMON_InvoiceCurrency = nodePayment.SelectSingleNode("NetCurrency").InnerText
                    sMON_TransferCurrency = sMON_InvoiceCurrency


                    'Fees, both mark up and merchant fee
                    eMATCH_Matched = MatchStatus.Matched
                    If bCorrectEntity Then
                        oInvoice.MATCH_ID = "80401"
                    Else
                        oInvoice.MATCH_ID = "7781"  'Transaction fees
                    End If
                    oInvoice.MATCH_Final = True
                    oInvoice.MATCH_MatchType = MatchType.MatchedOnGL
                    oInvoice.MATCH_Matched = True
                    oInvoice.MATCH_Original = True

                    oFreetext = oInvoice.Freetexts.Add("")
                    oFreetext.Text = "Transaction fees 7781  -  " & PadLeft(Format(nMON_InvoiceAmount / 100, "#,##0.00"), 12, " ") & sREF_Bank1

                    ' Set Dim10
                    oInvoice.Dim10 = sE_AccountPrefix

                ElseIf nodePayment.OuterXml.IndexOf("Balancetransfer") > -1 Then
                    ' BalanceTransfer

                    If rXPathQuery.IndexOf("NetDebitNC") > -1 Then
                        If Not EmptyString(nodePayment.SelectSingleNode("NetDebitNC").InnerText) Then
                            '06.03.2019 - Removed .Substring(1) since it seem that the result changed
                            nMON_InvoiceAmount = ConvertToAmount(nodePayment.SelectSingleNode("NetDebitNC").InnerText, "", ".", True, False) * -1
                            nMON_TransferredAmount = nMON_InvoiceAmount
                        End If
                    End If
                    If rXPathQuery.IndexOf("NetCreditNC") > -1 Then
                        If Not EmptyString(nodePayment.SelectSingleNode("NetCreditNC").InnerText) Then
                            nMON_InvoiceAmount = ConvertToAmount(nodePayment.SelectSingleNode("NetCreditNC").InnerText, "", ".", True, False)
                            nMON_TransferredAmount = nMON_InvoiceAmount
                        End If
                    End If
                    If rXPathQuery.IndexOf("NetCurrency") > -1 Then
                        sMON_InvoiceCurrency = nodePayment.SelectSingleNode("NetCurrency").InnerText
                        sMON_TransferCurrency = sMON_InvoiceCurrency
                    End If

                    ' A balance transfer is pre-matched like a fee, but with its own ID for each
                    ' company set.
                    eMATCH_Matched = MatchStatus.Matched
                    If bCorrectEntity Then
                        oInvoice.MATCH_ID = "25350" '(terminalsaldo til bankkonto)Balance Transfer
                    Else
                        oInvoice.MATCH_ID = "2950"
                    End If
                    oInvoice.MATCH_Final = True
                    oInvoice.MATCH_MatchType = MatchType.MatchedOnGL
                    oInvoice.MATCH_Matched = True
                    oInvoice.MATCH_Original = True

                    oFreetext = oInvoice.Freetexts.Add("")
                    oFreetext.Text = "BT -  " & PadLeft(Format(nMON_InvoiceAmount / 100, "#,##0.00"), 12, " ") & sREF_Bank1

                    ' This assignment replaces the text set on the previous line, so the final
                    ' freetext has the form code, Dim9, "B" plus sExtraD1, amount, currency.
                    oFreetext.Text = oInvoice.Extra1 & " " & oInvoice.Dim9 & " B" & sExtraD1 & PadLeft(Format(nMON_InvoiceAmount / 100, "#,##0.00"), 12, " ") & " " & sMON_InvoiceCurrency

                    ' Set Dim9 and Dim10
                    If InStr(sI_Name.ToUpper, "ZENROTEC", CompareMethod.Text) > 0 Then
                        oInvoice.Dim9 = "KT"
                    ElseIf InStr(sI_Name.ToUpper, "SWEET", CompareMethod.Text) > 0 Then
                        oInvoice.Dim9 = "SP"
                    ElseIf InStr(sI_Name.ToUpper, "LORROZO", CompareMethod.Text) > 0 Then
                        oInvoice.Dim9 = "BD"
                    ElseIf InStr(sI_Name.ToUpper, "BRABERIX", CompareMethod.Text) > 0 Then
                        oInvoice.Dim9 = "JO"
                    ElseIf InStr(sI_Name.ToUpper, "BULA", CompareMethod.Text) > 0 Then
                        oInvoice.Dim9 = "BL"
                    End If

                    oInvoice.Dim10 = sE_AccountPrefix

                    ' Extra1 for this branch is set last, after the freetext has been built.
                    oInvoice.Extra1 = "BT"

                ElseIf nodePayment.OuterXml.IndexOf("DepositCorrection") > -1 Or nodePayment.OuterXml.IndexOf("ReserveAdjustment") > -1 Or nodePayment.OuterXml.IndexOf("InvoiceDeduction") > -1 _
                    Or nodePayment.OuterXml.IndexOf("MatchedStatement") > -1 Then

                    If sE_AccountPrefix = "DepositCorrection" Then
                        oInvoice.Extra1 = "DC"
                    ElseIf sE_AccountPrefix = "ReserveAdjustment" Then
                        oInvoice.Extra1 = "RA"
                    ElseIf sE_AccountPrefix = "InvoiceDeduction" Then
                        oInvoice.Extra1 = "ID"
                    ElseIf sE_AccountPrefix = "MerchantPayout" Then
                        oInvoice.Extra1 = "MP"
                    ElseIf sE_AccountPrefix = "Chargeback" Then
                        oInvoice.Extra1 = "CB"
                    ElseIf sE_AccountPrefix = "ChargebackReversed" Then
                        oInvoice.Extra1 = "CBR"
                    ElseIf sE_AccountPrefix = "SecondChargeback" Then
                        oInvoice.Extra1 = "SCB"
                    ElseIf sE_AccountPrefix = "MatchedStatement" Then
                        oInvoice.Extra1 = "MS"
                    End If


                    If rXPathQuery.IndexOf("NetDebitNC") > -1 Then
                        If Not EmptyString(nodePayment.SelectSingleNode("NetDebitNC").InnerText) Then
                            '06.03.2019 - Removed .Substring(1) since it seem that the result changed
                            nMON_InvoiceAmount = ConvertToAmount(nodePayment.SelectSingleNode("NetDebitNC").InnerText, "", ".", True, False) * -1
                            nMON_TransferredAmount = nMON_InvoiceAmount
                        End If
                    End If
                    If rXPathQuery.IndexOf("NetCreditNC") > -1 Then
                        If Not EmptyString(nodePayment.SelectSingleNode("NetCreditNC").InnerText) Then
                            nMON_InvoiceAmount = ConvertToAmount(nodePayment.SelectSingleNode("NetCreditNC").InnerText, "", ".", True, False)
                            nMON_TransferredAmount = nMON_InvoiceAmount
                        End If
                    End If
                    If rXPathQuery.IndexOf("NetCurrency") > -1 Then
                        sMON_InvoiceCurrency = nodePayment.SelectSingleNode("NetCurrency").InnerText
                        sMON_TransferCurrency = sMON_InvoiceCurrency
                    End If
                    ' The batch number is stored in sExtraD1 without an emptiness check. It
                    ' follows the "B" marker in this branch's freetext.
                    If rXPathQuery.IndexOf("BatchNumber") > -1 Then
                        sExtraD1 = nodePayment.SelectSingleNode("BatchNumber").InnerText
                    End If
                    eMATCH_Matched = MatchStatus.Matched
                    ' The ID choice mirrors the titled-layout table above. It tests sTemp3, which
                    ' this layout never assigns.
                    If bCorrectEntity Then
                        ' Modify for each type to give needed Freetext
                        If InStr(sI_Name.ToUpper, "ZENROTEC", CompareMethod.Text) > 0 Then
                            If sTemp3 = "Balancetransfer" Then
                                oInvoice.MATCH_ID = "25350"  'Balance Transfer
                            ElseIf sTemp3 = "ReserveAdjustment" Then
                                oInvoice.MATCH_ID = "15251"  'RESERVE TER MANUELL POST. TERMIN_SALDO
                            ElseIf sTemp3 = "DepositCorrection" Then
                                oInvoice.MATCH_ID = "25351" 'DEP.CORRECTION TERMIN_SALDO
                            ElseIf sTemp3 = "InvoiceDeduction" Then
                                oInvoice.MATCH_ID = "80401" 'Interchange
                            ElseIf sTemp3 = "MerchantPayout" Then
                                oInvoice.MATCH_ID = "11400" 'POST.STRIPE / ZENROTEC TRAEAVERKSDATA
                            ElseIf sTemp3 = "Chargeback" Or sTemp3 = "ChargebackReversed" Or sTemp3 = "SecondChargeback" Then
                                oInvoice.MATCH_ID = "67200" 'CHARGEBACKS IMPORTERT TERMINALSALG_SALDO
                            Else
                                oInvoice.MATCH_ID = "25351" ' DEP.CORRECTION TERMIN_SALDO
                            End If
                        ElseIf InStr(sI_Name.ToUpper, "SWEET", CompareMethod.Text) > 0 Then
                            If sTemp3 = "Balancetransfer" Then
                                oInvoice.MATCH_ID = "25352"  'Balance Transfer
                            ElseIf sTemp3 = "ReserveAdjustment" Then
                                oInvoice.MATCH_ID = "15253"  'RESERVE TER MANUELL POST. TERMIN_SALDO
                            ElseIf sTemp3 = "DepositCorrection" Then
                                oInvoice.MATCH_ID = "25353" 'DEP.CORRECTION TERMIN_SALDO
                            Else
                                oInvoice.MATCH_ID = "25353" ' DEP.CORRECTION TERMIN_SALDO
                            End If
                        End If
                    Else
                        If sTemp3 = "Balancetransfer" Then
                            oInvoice.MATCH_ID = "2951"
                        ElseIf sTemp3 = "ReserveAdjustment" Then
                            oInvoice.MATCH_ID = "1591"
                        ElseIf sTemp3 = "DepositCorrection" Then
                            oInvoice.MATCH_ID = "2950"
                        ElseIf sTemp3 = "InvoiceDeduction" Then
                            oInvoice.MATCH_ID = "7791"
                        ElseIf sTemp3 = "Chargeback" Or sTemp3 = "ChargebackReversed" Or sTemp3 = "SecondChargeback" Then
                            oInvoice.MATCH_ID = "7782"
                        Else
                            oInvoice.MATCH_ID = "2950" 'Deposit Correction
                        End If
                    End If

                    oInvoice.MATCH_Final = True
                    oInvoice.MATCH_MatchType = MatchType.MatchedOnGL
                    oInvoice.MATCH_Matched = True
                    oInvoice.MATCH_Original = True
                    oFreetext = oInvoice.Freetexts.Add("")

                    ' Dim9 is set before the freetext is built, so it and Extra1 appear in the
                    ' text. For example, Extra1 "DC", batch "12" and amount -150 in EUR give "DC",
                    ' Dim9, "B12", seven spaces, "-1.50 EUR".
                    If InStr(sI_Name.ToUpper, "ZENROTEC", CompareMethod.Text) > 0 Then
                        oInvoice.Dim9 = "KT"
                    ElseIf InStr(sI_Name.ToUpper, "SWEET", CompareMethod.Text) > 0 Then
                        oInvoice.Dim9 = "SP"
                    ElseIf InStr(sI_Name.ToUpper, "LORROZO", CompareMethod.Text) > 0 Then
                        oInvoice.Dim9 = "BD"
                    ElseIf InStr(sI_Name.ToUpper, "BRABERIX", CompareMethod.Text) > 0 Then
                        oInvoice.Dim9 = "JO"
                    ElseIf InStr(sI_Name.ToUpper, "BULA", CompareMethod.Text) > 0 Then
                        oInvoice.Dim9 = "BL"
                    End If


                    oFreetext.Text = oInvoice.Extra1 & " " & oInvoice.Dim9 & " B" & sExtraD1 & PadLeft(Format(nMON_InvoiceAmount / 100, "#,##0.00"), 12, " ") & " " & sMON_InvoiceCurrency
                    ' Set Dim10
                    oInvoice.Dim10 = sE_AccountPrefix

                ElseIf nodePayment.OuterXml.IndexOf("MerchantPayout") > -1 Then

                    ' Merchant payouts in this layout only receive the Extra1 code. They get no
                    ' match data and no freetext.
                    oInvoice.Extra1 = "MP"

                Else
                    ' Any other type is handled as in the titled layout: the merchant reference
                    ' keys the invoice and the freetext shows the charges.
                    oInvoice.InvoiceNo = sTemp
                    oInvoice.Unique_Id = sTemp
                    oFreetext = oInvoice.Freetexts.Add("")
                    oFreetext.Text = sTemp & "  -  " & PadLeft(Format(nMON_InvoiceAmount / 100, "#,##0.00"), 12, " ") & "  " & LRS(40043, Nothing, Nothing, Nothing) & " " & Format(nMON_ChargesAmount / 100, "#,##0.00") & " - " & sREF_Bank1

                End If

            End If

            ' This runs after either layout, so the invoice always receives the payment's final
            ' amounts and currency, including the values mirrored for fee and adjustment rows.
            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
            oInvoice.MON_TransferredAmount = nMON_TransferredAmount
            oInvoice.MON_Currency = sMON_InvoiceCurrency

            'Payer name
            sI_Name = sI_Name.ToUpper
            If InStr(sI_Name, "BRABERIX", CompareMethod.Text) > 0 Then
                sI_Name = "JO"
            ElseIf InStr(sI_Name, "LANVITRO", CompareMethod.Text) > 0 Then
                sI_Name = "BD"
            ElseIf InStr(sI_Name, "SWEET", CompareMethod.Text) > 0 Then
                sI_Name = "SP"
            ElseIf InStr(sI_Name, "ZENROTEC", CompareMethod.Text) > 0 Then
                sI_Name = "KT"
            ElseIf InStr(sI_Name, "BULA", CompareMethod.Text) > 0 Then
                sI_Name = "BL"
            End If

            ' sE_Name joins a fixed prefix with the short code or the full upper-cased name.
            sE_Name = "Adyen " & sI_Name
            ' The account check runs only when a profile is in use. It uses the fixed account text
            ' and the PSP reference, and its result sets iFilenameOut_ID.
            If bProfileInUse Then
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If

            ' This flag is set only after the invoice has received its amounts.
            bAmountSetInvoice = True


        Catch ex As System.Exception

            ' nodePayment is passed ByRef, so setting it to Nothing also clears the caller's
            ' variable.
            If Not nodePayment Is Nothing Then
                nodePayment = Nothing
            End If

            ' The new exception keeps the original message and inner exception, and it adds this
            ' payment, the current import line buffer and the imported file name.
            Throw New valdeNia.Payment.PaymentException(ex.Message, ex, Me, sImportLineBuffer, FilenameImported(""))

        End Try

        ' This line is reached only when no exception occurred, so a caller sees either True or a
        ' PaymentException.
        Return True

    End Function
End Class
