' Turns bank-statement and card-settlement XML into Payment objects on this Batch. Each read
' method adds payments to oPayments and hands each source node to a matching Payment read method
' for the details. ReadCamt053 works on one ISO 20022 entry: it settles sign, dates and
' transaction codes once, then makes one payment per TxDtls, one per NtryDtls that lacks TxDtls,
' or a single payment when there are no NtryDtls at all. The two Teller readers walk merchant
' nodes through MSXML and end by calling AddInvoiceAmountOnBatch and AddTransferredAmountOnBatch.
' Batch fields such as oCargo, oFile, oProfile, iImportFormat and sStatusCode are copied onto
' every payment created.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class Batch


    ''' <summary>
    ''' Reads one entry node (nodBatch) whose Amt, CdtDbtInd, dates and BkTxCd are read once and
    ''' copied into every payment it creates. It returns the result of the last Payment.ReadCamt053
    ''' call, or True when no TxDtls were read. Any error leaves as a message starting with BBBBB.
    ''' </summary>
    Friend Function ReadCamt053(ByRef nodBatch As System.Xml.XmlNode, ByVal nsMgr As System.Xml.XmlNamespaceManager, ByVal sFileNameIn As String) As Boolean
        ' Read Batchlevel (Camt053)
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim nodelist As System.Xml.XmlNodeList
        Dim node As System.Xml.XmlNode
        Dim nodeList2 As System.Xml.XmlNodeList
        Dim nodeTx As System.Xml.XmlNode
        Dim nodeAdditionalInfo As System.Xml.XmlNode
        Dim sEntryRef As String
        Dim sTmpStatusCode As String = ""
        Dim sTmp As String
        Dim sTmpDate As String
        Dim sTmpDate2 As String
        Dim dTmpDate As Date
        Dim dTmpDate2 As Date
        Dim sPayCode As String
        Dim sPayType As String
        Dim nTmpAmount As Double
        Dim bContinue As Boolean = True
        Dim sTmpString As String
        Dim lngTmpReturnvalue As Integer

        Try
            '121217-Added-start
            sEntryRef = bb_utils.GetInnerText(nodBatch, "ISO:NtryRef", nsMgr)

            ' The currency comes from the Ccy attribute of Amt. A missing Amt element or Ccy
            ' attribute makes this line throw, and the error reaches the catch below.
            oCargo.MONCurrency = nodBatch.SelectSingleNode("ISO:Amt", nsMgr).Attributes.GetNamedItem("Ccy").Value

            'Amounts
            sTmp = bb_utils.GetInnerText(nodBatch, "ISO:Amt", nsMgr)
            ' ConvertToAmount is told that '.' is the decimal mark, and CDbl then throws on any
            ' result that is not numeric.
            nMON_InvoiceAmount = CDbl(vb_Utils.ConvertToAmount(sTmp, "", "."))

            'Find out if Credit
            sTmp = bb_utils.GetInnerText(nodBatch, "ISO:CdtDbtInd", nsMgr)
            ' Option Compare Text is on, so 'crdt' also matches; any value other than CRDT or DBIT
            ' rejects the entry.
            If sTmp = "CRDT" Then
                oCargo.Credit = True
            ElseIf sTmp = "DBIT" Then 'Debet
                oCargo.Credit = False
                'Debfix
                If Not iImportFormat = BabelFiles.FileType.ISO20022_Camt054_NL_ING Then
                    ' If Amt parses to 100, a DBIT entry stores -100 here, while the ING camt.054
                    ' NL format keeps +100. The sign chosen here flows into every payment and
                    ' invoice created below.
                    nMON_InvoiceAmount = nMON_InvoiceAmount * -1
                End If
            Else
                Throw New Exception(LRS(11049))
            End If
            ' Transferred and invoice amounts start out equal. Payments built from TxDtls fall
            ' back to them only when the transaction read sets no amount of its own.
            nMON_TransferredAmount = nMON_InvoiceAmount
            oCargo.MON_InvoiceAmount = nMON_InvoiceAmount

            sTmpDate = ""
            sTmpDate2 = ""
            ' Dates are taken as text and converted below. Left(4), Mid(6,2) and Mid(9,2) assume a
            ' YYYY-MM-DD layout, so anything after the tenth character, such as a time part, is
            ' ignored.
            sTmp = bb_utils.GetInnerText(nodBatch, "ISO:BookgDt/ISO:Dt", nsMgr)
            sTmpDate = sTmp
            sTmp = bb_utils.GetInnerText(nodBatch, "ISO:ValDt/ISO:Dt", nsMgr)
            sTmpDate2 = sTmp
            ' dTmpDate (booking date) later becomes DATE_Payment and dTmpDate2 (value date)
            ' becomes DATE_Value. When one date is missing it copies the other, and when both are
            ' missing both use today.
            If Not vb_Utils.EmptyString(sTmpDate) Then
                dTmpDate = DateSerial(CInt(Microsoft.VisualBasic.Left(sTmpDate, 4)), CInt(Mid(sTmpDate, 6, 2)), CInt(Mid(sTmpDate, 9, 2)))
                ' Find sDATE_Acknowledged
                If Not vb_Utils.EmptyString(sTmpDate2) Then
                    dTmpDate2 = DateSerial(CInt(Microsoft.VisualBasic.Left(sTmpDate2, 4)), CInt(Mid(sTmpDate2, 6, 2)), CInt(Mid(sTmpDate2, 9, 2)))
                Else
                    dTmpDate2 = dTmpDate
                End If
            Else
                If Not vb_Utils.EmptyString(sTmpDate2) Then
                    dTmpDate2 = DateSerial(CInt(Microsoft.VisualBasic.Left(sTmpDate2, 4)), CInt(Mid(sTmpDate2, 6, 2)), CInt(Mid(sTmpDate2, 9, 2)))
                    dTmpDate = dTmpDate2
                Else
                    dTmpDate2 = Date.Today
                    dTmpDate = dTmpDate2
                End If
            End If

            sREF_Bank = bb_utils.GetInnerText(nodBatch, "ISO:AcctSvcrRef", nsMgr)

            ' Find PayType and PayCode
            node = nodBatch.SelectSingleNode("ISO:BkTxCd/ISO:Domn", nsMgr)
            ' Domn supplies three codes (domain, family and sub-family), while Prtry supplies only
            ' one and the family and sub-family slots are cleared. sTmpDate and sTmpDate2 are
            ' reused here as holders for those codes; both dates were already converted above. An
            ' entry with neither node is rejected.
            If node Is Nothing Then
                node = nodBatch.SelectSingleNode("ISO:BkTxCd/ISO:Prtry", nsMgr)
                If node Is Nothing Then
                    Throw New System.Exception(LRS(11043))
                Else
                    sTmp = bb_utils.GetInnerText(node, "ISO:Cd", nsMgr)
                    sTmpDate = ""
                    sTmpDate2 = ""
                End If
            Else
                sTmp = bb_utils.GetInnerText(node, "ISO:Cd", nsMgr) ' <Domn><Cd>PMNT</Cd><Fmly><Cd>ICDT</Cd><SubFmlyCd>AUTT</SubFmlyCd>
                node = node.SelectSingleNode("ISO:Fmly", nsMgr)
                sTmpDate = bb_utils.GetInnerText(node, "ISO:Cd", nsMgr)
                sTmpDate2 = bb_utils.GetInnerText(node, "ISO:SubFmlyCd", nsMgr)
            End If

            'DIFF between ISO: 2004 and 2009 on Credit instruments,
            sPayCode = bb_utils.bbSetPayCode(sTmp, sPayType, "ISO20022", oCargo.Credit, sTmpDate, sTmpDate2, BabelFiles.CountryName.Unknown, "Camt.053", oCargo.Bank)
            ' Joined codes, e.g. "PMNT-ICDT-AUTT". This value is only stored on payments made for
            ' an NtryDtls without TxDtls, and only for the QUANERIA_AML special.
            sTmpStatusCode = sTmp & "-" & sTmpDate & "-" & sTmpDate2

            ' Fallback when bbSetPayCode derived no code, chosen only by direction: credits get
            ' 601 and debits get 150.
            If vb_Utils.EmptyString(sPayCode) Then
                ' Ex: no info for ACH
                If oCargo.Credit Then
                    sPayCode = "601"
                Else
                    sPayCode = "150" ' Customer Direct Debit
                End If
            End If

            ' Possible to add cost here
            node = nodBatch.SelectSingleNode("ISO:Chrgs", nsMgr)
            If Not node Is Nothing Then
                sTmp = bb_utils.GetInnerText(node, "ISO:Amt", nsMgr)
                nTmpAmount = CDbl(vb_Utils.ConvertToAmount(sTmp, "", ".")) ' decimalpoint always .
            End If

            'MON_InvoiceCurrency
            'IF NO TRANSACTIONDETAILS; CREATE AN OUTPUT ANYWAY
            nodelist = nodBatch.SelectNodes("ISO:NtryDtls", nsMgr)

            'Changed 13.09.2005 because of error for HSBC New York. ACHCredit-export
            ' Error because no Payments where created;
            If nodelist.Count = 0 Then
                ' With no NtryDtls at all, one payment is still made from entry-level data alone,
                ' with a single invoice carrying the full amounts, so the entry still produces
                ' output.
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile 'NOT IN USE ANYMORE 21.11 2013
                oPayment.VB_ProfileInUse = bProfileInUse 'NOT IN USE ANYMORE 21.11 2013
                oPayment.Cargo = oCargo
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode

                'FIX;Put in the right date for this special
                If oCargo.Special = "ALNETRO_UK" And oCargo.Bank = valdeNia.BabelFiles.Bank.CommerzBank_PT Then
                    oPayment.DATE_Value = VB6.Format(dTmpDate2, "YYYYMMDD")
                    oPayment.DATE_Payment = VB6.Format(dTmpDate, "YYYYMMDD")
                    If oPayment.DATE_Payment <> oPayment.DATE_Value Then
                        sPayCode = sPayCode 'DEBUG
                    End If
                Else
                    ' Both dates are stored as eight-digit YYYYMMDD text.
                    oPayment.DATE_Value = VB6.Format(dTmpDate2, "YYYYMMDD")
                    oPayment.DATE_Payment = VB6.Format(dTmpDate, "YYYYMMDD")
                End If

                'Set PayType and PayCode
                oPayment.PayType = sPayType
                oPayment.PayCode = sPayCode

                oPayment.I_Account = oCargo.I_Account
                oPayment.MON_InvoiceAmount = nMON_InvoiceAmount
                oPayment.MON_InvoiceCurrency = oCargo.MONCurrency
                oPayment.MON_AccountAmount = nMON_InvoiceAmount
                oPayment.MON_AccountCurrency = oCargo.MONCurrency
                oPayment.MON_TransferredAmount = nMON_TransferredAmount
                oPayment.MON_TransferCurrency = oCargo.MONCurrency
                oPayment.MON_OriginallyPaidCurrency = oCargo.MONCurrency

                ' 100% match until proven otherwise
                oInvoice = oPayment.Invoices.Add("")
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                oInvoice.MON_AccountAmount = nMON_InvoiceAmount

                ' The CheckAccountNo result selects this payment's output file id. CShort throws
                ' into the catch if that result falls outside -32768 to 32767.
                If bProfileInUse Then 'NOT IN USE ANYMORE 21.11 2013
                    'Whether to use clients i_account or not
                    lngTmpReturnvalue = CheckAccountNo(oCargo.I_Account, sREF_Own, oProfile, False)
                    oPayment.VB_FilenameOut_ID = CShort(lngTmpReturnvalue)
                End If

            Else

                ' One pass per NtryDtls. Each pass yields either one payment (when there are no
                ' TxDtls) or one payment per TxDtls.
                For Each node In nodelist
                    nodeList2 = node.SelectNodes("ISO:TxDtls", nsMgr)
                    If nodeList2.Count = 0 Then
                        ' Each NtryDtls without TxDtls gets its own payment carrying the full
                        ' entry amount, so two such NtryDtls in one entry give two payments of the
                        ' same amount.
                        oPayment = oPayments.Add("")
                        oPayment.objFile = oFile
                        oPayment.VB_Profile = oProfile 'NOT IN USE ANYMORE 21.11 2013
                        oPayment.VB_ProfileInUse = bProfileInUse 'NOT IN USE ANYMORE 21.11 2013
                        oPayment.Cargo = oCargo
                        oPayment.ImportFormat = iImportFormat
                        oPayment.StatusCode = sStatusCode

                        'FIX;Put in the right date for this special
                        If oCargo.Special = "ALNETRO_UK" And oCargo.Bank = valdeNia.BabelFiles.Bank.CommerzBank_PT Then
                            oPayment.DATE_Value = VB6.Format(dTmpDate2, "YYYYMMDD")
                            oPayment.DATE_Payment = VB6.Format(dTmpDate, "YYYYMMDD")
                            If oPayment.DATE_Payment <> oPayment.DATE_Value Then
                                sPayCode = sPayCode 'DEBUG
                            End If
                        Else
                            oPayment.DATE_Value = VB6.Format(dTmpDate2, "YYYYMMDD")
                            oPayment.DATE_Payment = VB6.Format(dTmpDate, "YYYYMMDD")
                        End If

                        'Set PayType and PayCode
                        oPayment.PayType = sPayType
                        oPayment.PayCode = sPayCode

                        oPayment.I_Account = oCargo.I_Account
                        oPayment.MON_InvoiceAmount = nMON_InvoiceAmount
                        oPayment.MON_InvoiceCurrency = oCargo.MONCurrency
                        oPayment.MON_AccountAmount = nMON_InvoiceAmount
                        oPayment.MON_AccountCurrency = oCargo.MONCurrency
                        oPayment.MON_TransferredAmount = nMON_TransferredAmount
                        oPayment.MON_TransferCurrency = oCargo.MONCurrency
                        oPayment.MON_OriginallyPaidCurrency = oCargo.MONCurrency

                        If oCargo.Special = "QUANERIA_AML" Then
                            oPayment.Visma_StatusCode = sTmpStatusCode
                        End If

                        ' 100% match until proven otherwise
                        oInvoice = oPayment.Invoices.Add("")
                        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                        oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                        oInvoice.MON_AccountAmount = nMON_InvoiceAmount

                        ' For ABN_Amro_NL, the entry's AddtlNtryInf text is cut into 40-character
                        ' pieces, and each piece becomes a Freetext on the invoice at index 1. For
                        ' example, 95 characters give pieces of 40, 40 and 15.
                        If oCargo.Bank = valdeNia.BabelFiles.Bank.ABN_Amro_NL Then
                            'Reading structured remittance info
                            nodelist = nodBatch.SelectNodes("ISO:AddtlNtryInf", nsMgr)
                            For Each nodeAdditionalInfo In nodelist
                                sTmpString = nodeAdditionalInfo.InnerText
                                oInvoice = oPayment.Invoices(1)
                                Do While sTmpString.Length > 0
                                    oFreetext = oInvoice.Freetexts.Add("")
                                    oFreetext.Text = Microsoft.VisualBasic.Left(sTmpString, 40)
                                    sTmpString = Mid(sTmpString, 41)
                                Loop
                            Next

                        ElseIf oCargo.Bank = valdeNia.BabelFiles.Bank.CommerzBank_PT Then
                            'ContractNo is in AddtlNtryInf; 
                            If vb_Utils.EmptyString(oPayment.E_Name) Then
                                ' For CommerzBank_PT, all AddtlNtryInf texts are joined with no
                                ' separator and stored as E_Name. This happens only when E_Name is
                                ' still empty and the joined text is not, so an existing name is
                                ' never overwritten.
                                nodelist = nodBatch.SelectNodes("ISO:AddtlNtryInf", nsMgr)
                                sTmpString = ""
                                For Each nodeAdditionalInfo In nodelist
                                    sTmpString = sTmpString & nodeAdditionalInfo.InnerText
                                Next
                                If Not vb_Utils.EmptyString(sTmpString) Then
                                    oPayment.E_Name = sTmpString
                                End If
                            End If
                        End If

                        If bProfileInUse Then 'NOT IN USE ANYMORE 21.11 2013
                            'Whether to use clients i_account or not
                            lngTmpReturnvalue = CheckAccountNo(oCargo.I_Account, sREF_Own, oProfile, False)
                            oPayment.VB_FilenameOut_ID = CShort(lngTmpReturnvalue)
                        End If

                    Else
                        ' One payment per TxDtls. Entry-level dates, PayType and PayCode are set
                        ' first, then Payment.ReadCamt053 reads the transaction node, with
                        ' sEntryRef passed along.
                        For Each nodeTx In nodeList2

                            oPayment = oPayments.Add("")
                            oPayment.objFile = oFile
                            oPayment.VB_Profile = oProfile 'NOT IN USE ANYMORE 21.11 2013
                            oPayment.VB_ProfileInUse = bProfileInUse 'NOT IN USE ANYMORE 21.11 2013
                            oPayment.Cargo = oCargo
                            oPayment.ImportFormat = iImportFormat
                            oPayment.StatusCode = sStatusCode

                            'FIX;Put in the right date for this special
                            If oCargo.Special = "ALNETRO_UK" And oCargo.Bank = valdeNia.BabelFiles.Bank.CommerzBank_PT Then
                                oPayment.DATE_Value = VB6.Format(dTmpDate2, "YYYYMMDD")
                                oPayment.DATE_Payment = VB6.Format(dTmpDate, "YYYYMMDD")
                                If oPayment.DATE_Payment <> oPayment.DATE_Value Then
                                    sPayCode = sPayCode 'DEBUG
                                End If
                            Else
                                oPayment.DATE_Value = VB6.Format(dTmpDate2, "YYYYMMDD")
                                oPayment.DATE_Payment = VB6.Format(dTmpDate, "YYYYMMDD")
                            End If

                            'Set PayType and PayCode
                            oPayment.PayType = sPayType
                            oPayment.PayCode = sPayCode

                            oPayment.I_Account = oCargo.I_Account
                            ' bContinue is overwritten on each transaction, so the function
                            ' returns only the last call's result.
                            bContinue = oPayment.ReadCamt053(nodeTx, nsMgr, sFileNameIn, sEntryRef)

                            ' When the transaction read set no invoice amount, the entry amount is
                            ' used instead. It is pushed down to the invoice only when there is
                            ' exactly one; with zero or several invoices, invoice amounts stay as
                            ' the transaction read left them.
                            If Not oPayment.AmountSetInvoice Then
                                oPayment.MON_InvoiceAmount = nMON_InvoiceAmount
                                oPayment.MON_InvoiceCurrency = oCargo.MONCurrency
                                oPayment.MON_AccountAmount = nMON_InvoiceAmount
                                oPayment.MON_AccountCurrency = oCargo.MONCurrency
                                If oPayment.Invoices.Count = 1 Then
                                    For Each oInvoice In oPayment.Invoices
                                        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                                        oInvoice.MON_AccountAmount = nMON_InvoiceAmount
                                    Next oInvoice
                                End If
                            End If

                            ' The same fallback applies to the transferred amount. It is tracked
                            ' by its own flag, so a transaction may set one amount and not the
                            ' other.
                            If Not oPayment.AmountSetTransferred Then
                                oPayment.MON_TransferredAmount = nMON_TransferredAmount
                                oPayment.MON_TransferCurrency = oCargo.MONCurrency
                                If oPayment.Invoices.Count = 1 Then
                                    For Each oInvoice In oPayment.Invoices
                                        oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                                    Next oInvoice
                                End If
                            End If


                            'HSBC_SG - SAME AS HSBC - ABN BEFORE
                            If oCargo.Bank = valdeNia.BabelFiles.Bank.HSBC_SG Then
                                'Reading structured remittance info
                                nodelist = nodBatch.SelectNodes("ISO:AddtlNtryInf", nsMgr)
                                ' For HSBC_SG the same 40-character split is used. The text is
                                ' entry-level, so every transaction payment of the entry gets the
                                ' same Freetexts. The split reads Invoices(1), so it depends on
                                ' the transaction read having left at least one invoice.
                                For Each nodeAdditionalInfo In nodelist
                                    sTmpString = nodeAdditionalInfo.InnerText
                                    oInvoice = oPayment.Invoices(1)
                                    Do While sTmpString.Length > 0
                                        oFreetext = oInvoice.Freetexts.Add("")
                                        oFreetext.Text = Microsoft.VisualBasic.Left(sTmpString, 40)
                                        sTmpString = Mid(sTmpString, 41)
                                    Loop
                                Next

                            ElseIf oCargo.Bank = valdeNia.BabelFiles.Bank.CommerzBank_PT Then
                                'ContractNo is in AddtlNtryInf; 
                                If vb_Utils.EmptyString(oPayment.E_Name) Then
                                    ' This is the same E_Name fill as for payments without TxDtls.
                                    ' It runs after the transaction read, so a name that read
                                    ' found is kept.
                                    nodelist = nodBatch.SelectNodes("ISO:AddtlNtryInf", nsMgr)
                                    sTmpString = ""
                                    For Each nodeAdditionalInfo In nodelist
                                        sTmpString = sTmpString & nodeAdditionalInfo.InnerText
                                    Next
                                    If Not vb_Utils.EmptyString(sTmpString) Then
                                        oPayment.E_Name = sTmpString
                                    End If
                                End If

                            End If

                        Next 'For Each nodeTx In nodeList2
                    End If

                Next 'node
            End If
            ' This is True when only entry-level payments were made, because bContinue starts True
            ' and only transaction reads change it.
            Return bContinue
        Catch ex As Exception
            ' A message already starting with BBBBB carries context from a deeper reader and
            ' passes through unchanged. Any other error gets the BBBBB marker, a function label
            ' and a text built from the file name, entry reference and invoice amount, so context
            ' is added only once however deep the failure occurred.
            If Microsoft.VisualBasic.Left(ex.Message, 5) = "BBBBB" Then
                Throw New System.Exception(ex.Message) ' Just pass on the message
            Else
                Throw New System.Exception("BBBBBFunction: ReadCamt054_Batch" & vbCrLf & ex.Message & vbCrLf & LRS(11044, sFileNameIn, CStr(sEntryRef), vb_Utils.ConvertFromAmountToString(MON_InvoiceAmount, " ", ",")))
            End If
        Finally
            nodelist = Nothing
            node = Nothing
            nodeList2 = Nothing
            nodeTx = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Creates one payment per node in nodeList and lets Payment.ReadKAR_kontovask_Nets_Payment
    ''' read it. The loop does not stop on False: an empty list returns True, and otherwise the last
    ''' payment's result is returned.
    ''' </summary>
    Friend Function ReadKAR_kontovask_Nets_Batch(ByRef nodeList As System.Xml.XmlNodeList, ByRef sFileNameIn As String, ByRef eTypeOfFile As valdeNia.BabelFiles.FileType) As Boolean
        Dim nodePayment As System.Xml.XmlNode
        Dim oPayment As Payment
        Dim bContinue As Boolean

        Try
            bContinue = True
            For Each nodePayment In nodeList
                oPayment = Me.Payments.Add("")
                oPayment.ImportFormat = eTypeOfFile
                oPayment.Cargo = oCargo
                ' When a profile is in use, the output file id comes from CheckAccountNo on a
                ' fixed account string rather than on a value from the file.
                If bProfileInUse Then
                    oPayment.VB_Profile = oProfile
                    oPayment.VB_FilenameOut_ID = CheckAccountNo("99999999999", "", oProfile, False)
                End If
                oPayment.VB_ProfileInUse = bProfileInUse
                bContinue = oPayment.ReadKAR_kontovask_Nets_Payment(nodePayment, sFileNameIn)
            Next nodePayment

            Return bContinue

        Catch ex As Exception
            If Not nodePayment Is Nothing Then
                nodePayment = Nothing
            End If
            ' Every error is rethrown with a function label placed before the original message.
            Throw New System.Exception("Function: WriteISO_20022NordeaeGateway" & vbCrLf & ex.Message)

        Finally
            If Not nodePayment Is Nothing Then
                nodePayment = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Reads one merchant node through MSXML and makes one payment per pos_detail whose brand child
    ''' equals 'Total Bunt'. It returns False when there is no such node or when a payment read
    ''' fails.
    ''' </summary>
    Private Function ReadTellerXML(ByRef nodMerchant As MSXML2.IXMLDOMNode) As Boolean
        Dim oC As Payment
        Dim bContinue As Boolean
        Dim nodlistTotal As MSXML2.IXMLDOMNodeList
        Dim nodlistDetail As MSXML2.IXMLDOMNodeList
        Dim nodTotal As MSXML2.IXMLDOMNode
        Dim iCount As Integer
        Dim sMerchantName As String
        Dim sMerchantNo As String
        Dim sTmp As String


        bContinue = False

        ' selectSingleNode returns Nothing for a missing element, so reading nodeTypedValue then
        ' throws. There is no handler in this method, so the error reaches the caller.
        sMerchantName = nodMerchant.selectSingleNode("child::*[name()='name']").nodeTypedValue
        sMerchantNo = nodMerchant.selectSingleNode("child::*[name()='merchant_no']").nodeTypedValue

        sTmp = nodMerchant.selectSingleNode("child::*[name()='letter_date']").nodeTypedValue
        ' letter_date is parsed by position as YYYY-MM-DD into the batch production date.
        dDATE_Production = DateSerial(CInt(Microsoft.VisualBasic.Left(sTmp, 4)), CInt(Mid(sTmp, 6, 2)), CInt(Mid(sTmp, 9, 2)))

        sI_EnterpriseNo = nodMerchant.selectSingleNode("child::*[name()='customer_no']").nodeTypedValue

        ' POS_Details with brand = TOTAL BUNT
        nodlistTotal = nodMerchant.selectNodes("child::*[name()='pos_detail'][brand='Total Bunt'] ")
        nodlistDetail = nodMerchant.selectNodes("child::*[name()='merchant_detail']")

        ' 15.11.02 - Added the next line. Forgot it before
        nNo_Of_Transactions = 0
        ' nNo_Of_Transactions is reset above and then summed over the totals. Val reads only the
        ' leading number, so an empty or non-numeric no_transactions adds 0.
        For iCount = 0 To nodlistTotal.length - 1
            nodTotal = nodlistTotal.item(iCount)
            oC = oPayments.Add("")
            oC.objFile = oFile
            oC.VB_Profile = oProfile
            oC.Cargo = oCargo
            oC.ImportFormat = iImportFormat
            oC.StatusCode = sStatusCode
            oC.I_Name = sMerchantName
            ' I_Adr1 joins the merchant number and the POS number with ' - ', so 123 and 4 give
            ' '123 - 4'.
            oC.I_Adr1 = sMerchantNo & " - " & nodTotal.selectSingleNode("child::*[name()='pos_no']").nodeTypedValue

            nNo_Of_Transactions = nNo_Of_Transactions + Val(nodTotal.selectSingleNode("child::*[name()='no_transactions']").nodeTypedValue)

            ' Start to read
            bContinue = oC.ImportTellerXML(nodMerchant, nodTotal)
            ' The first failed payment read stops the loop; payments already added stay in
            ' oPayments.
            If Not bContinue Then
                Exit For
            End If
        Next 'nodTotal
        ' These two calls run whether the loop finished, stopped early or never started.
        AddInvoiceAmountOnBatch()
        AddTransferredAmountOnBatch()

        Return bContinue

    End Function

    ''' <summary>
    ''' Reads one merchant node in the newer Teller layout. Merchant-level gross and net amounts,
    ''' the transaction count and the submission number go into batch fields, then
    ''' ImportTellerXMLNew reads one payment per Batches element.
    ''' </summary>
    Private Function ReadTellerXMLNew(ByRef nodMerchant As MSXML2.IXMLDOMNode) As Boolean
        Dim oC As Payment
        Dim bContinue As Boolean
        Dim nodlistTotal As MSXML2.IXMLDOMNodeList
        Dim nodTotal As MSXML2.IXMLDOMNode
        Dim iCount As Integer
        Dim sMerchantName As String
        Dim sMerchantNo As String
        Dim sTmpAmount As String

        bContinue = False

        sMerchantName = nodMerchant.selectSingleNode("child::*[name()='Name']").nodeTypedValue
        sMerchantNo = nodMerchant.attributes.getNamedItem("MerchantNo").nodeTypedValue

        sI_EnterpriseNo = nodMerchant.selectSingleNode("child::*[name()='OrganizationNo']").nodeTypedValue
        ' SubmissionNo is an attribute of Settlements and becomes the batch bank reference.
        sREF_Bank = nodMerchant.selectSingleNode("child::*[name()='Settlements']/@SubmissionNo").nodeTypedValue

        sTmpAmount = nodMerchant.selectSingleNode("child::*/child::*[name()='GrossAmount']").nodeTypedValue
        nMON_InvoiceAmount = Val(vb_Utils.ConvertToAmount(sTmpAmount))

        sTmpAmount = ""
        sTmpAmount = nodMerchant.selectSingleNode("child::*/child::*[name()='NetAmount']").nodeTypedValue
        ' Gross goes to the invoice amount and net to the transferred amount. Both are set before
        ' the batch-level amount calls at the end.
        nMON_TransferredAmount = Val(vb_Utils.ConvertToAmount(sTmpAmount))


        ' Val turns a missing-number or empty value into 0 rather than throwing.
        nNo_Of_Transactions = Val(nodMerchant.selectSingleNode("child::*/child::*[name()='NoTransactions']").nodeTypedValue)


        ' POS_Details with brand = TOTAL BUNT
        nodlistTotal = nodMerchant.selectNodes("child::*/child::*[name()='Batches']")

        For iCount = 0 To nodlistTotal.length - 1
            nodTotal = nodlistTotal.item(iCount)
            ' PointOfSale is written into oCargo before oCargo is given to the new payment, and
            ' each pass of the loop overwrites it.
            oCargo.I_Name = nodTotal.selectSingleNode("child::*[name()='PointOfSale']").nodeTypedValue
            oC = oPayments.Add("")
            oC.objFile = oFile
            oC.VB_Profile = oProfile
            oC.Cargo = oCargo
            oC.ImportFormat = iImportFormat
            oC.StatusCode = sStatusCode

            ' Address, zip code and city come from the merchant node, so every payment of this
            ' merchant gets the same values.
            oC.I_Adr1 = nodMerchant.selectSingleNode("child::*[name()='Address']").nodeTypedValue
            oC.I_Zip = nodMerchant.selectSingleNode("child::*[name()='ZipCode']").nodeTypedValue
            oC.I_City = nodMerchant.selectSingleNode("child::*[name()='PostalAddress']").nodeTypedValue

            ' Start to read
            bContinue = oC.ImportTellerXMLNew(nodTotal)
            If Not bContinue Then
                Exit For
            End If
            ' The date is set after each successful read, so after the loop dDATE_Production holds
            ' the payment date of the last payment read successfully.
            If Me.Payments.Count > 0 Then
                dDATE_Production = vb_Utils.StringToDate(oC.DATE_Payment)
            End If
        Next 'nodTotal
        ' Add amounts on Batch
        AddInvoiceAmountOnBatch()
        AddTransferredAmountOnBatch()

        Return bContinue

    End Function
End Class
