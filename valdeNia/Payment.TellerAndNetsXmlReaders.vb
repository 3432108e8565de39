Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Xml


Partial Public Class Payment

#Region "Local variables to hold properties"
    ' Local variables to hold properties

    ' 09.04.2018 - There is need to hold the original amount paid if it is different from the invoice amount

#End Region

#Region "All ReadXXX Import-functions, reads from XML-file imported"

    ''' <summary>
    ''' Copies account, customer id, reference, reason code and additional text from one node onto
    ''' this payment. It creates no invoices and returns True whenever no exception is raised.
    ''' </summary>
    Friend Function ReadKAR_kontovask_Nets_Payment(ByRef node As System.Xml.XmlNode, ByRef sFileNameIn As String) As Boolean

        Dim bReturnValue As Boolean = True
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim sString As String = String.Empty

        Try

            sE_Account = GetInnerText(node, "OrgnlPtyAndAcctId/Acct/Id", Nothing) 'Business id
            sE_OrgNo = GetInnerText(node, "OrgnlPtyAndAcctId/CustomerId/Id", Nothing) 'Business id

            ' The updated account id is kept as the bank reference.
            sREF_Bank1 = GetInnerText(node, "UpdtdPtyAndAcctId/Acct/Id", Nothing) 'our_ref
            sStatusCode = GetInnerText(node, "Rsn/Prtry", Nothing) 'Reason for transaction
            sString = GetInnerText(node, "AddtlInf", Nothing) 'Reason for transaction
            sText_E_Statement = sString

            Return bReturnValue

        Catch ex As Exception

            ' Rethrown as a plain Exception holding only the prefixed message text, not as a
            ' PaymentException.
            Throw New Exception("Function: WriteISO_20022NordeaeGateway" & vbCrLf & ex.Message)

        Finally

        End Try
    End Function

    ''' <summary>
    ''' Reads one position detail and builds invoices from all trans_detail nodes under the merchant
    ''' that share its two references.
    ''' </summary>
    Private Function ReadTellerXML(ByRef nodMerchant As MSXML2.IXMLDOMNode, ByRef nodPos_Detail As MSXML2.IXMLDOMNode) As Boolean
        Dim oInvoice As Invoice
        Dim bReturnValue As Boolean
        Dim nodes As MSXML2.IXMLDOMNodeList
        Dim node As MSXML2.IXMLDOMNode
        Dim sTmp As String
        Dim i As Integer
        Dim nAmountAsDouble As Double
        Dim sTargetCurrency As String
        Dim nTargetFactor As Double
        Dim nAmount As String
        Dim sAmount As String
        Dim sDec As String
        Dim bUseDecimal As Boolean
        Dim nLength As Integer
        Dim totalAmount As Double

        Try

            bReturnValue = False

            ' selectSingleNode returns Nothing for a missing element, so reading nodeTypedValue on
            ' it throws and the whole payment fails. Every field read here is therefore required.
            sREF_Own = nodPos_Detail.selectSingleNode("child::*[name()='your_ref']").nodeTypedValue
            sREF_Bank1 = nodPos_Detail.selectSingleNode("child::*[name()='our_ref']").nodeTypedValue 'Bank reference

            nMON_InvoiceAmount = ConvertToAmount(nodPos_Detail.selectSingleNode("child::*[name()='currency_gross_amount']").nodeTypedValue, "", ".", True, False)
            sMON_InvoiceCurrency = nodPos_Detail.selectSingleNode("child::*[name()='currency_gross_amount']/@currency").nodeTypedValue
            nMON_TransferredAmount = ConvertToAmount(nodPos_Detail.selectSingleNode("child::*[name()='currency_net_amount']").nodeTypedValue, "", ".", True, False)
            sMON_TransferCurrency = nodPos_Detail.selectSingleNode("child::*[name()='currency_net_amount']/@currency").nodeTypedValue
            nMON_ChargesAmount = ConvertToAmount(nodPos_Detail.selectSingleNode("child::*[name()='currency_charges']").nodeTypedValue, "", ".", True, False)
            sMON_ChargesCurrency = nodPos_Detail.selectSingleNode("child::*[name()='currency_charges']/@currency").nodeTypedValue

            sTmp = nodPos_Detail.selectSingleNode("child::*[name()='delivery_date']").nodeTypedValue
            ' The date string must hold the year at characters 1-4, the month at 6-7 and the day
            ' at 9-10, as in yyyy-mm-dd. The separators are not checked. A shorter or non-numeric
            ' string makes CInt throw. Payment date and value date both come from the same field.
            dDate_Payment = DateSerial(CInt(Left(sTmp, 4)), CInt(Mid(sTmp, 6, 2)), CInt(Mid(sTmp, 9, 2)))
            dDATE_Value = DateSerial(CInt(Left(sTmp, 4)), CInt(Mid(sTmp, 6, 2)), CInt(Mid(sTmp, 9, 2)))

            sPayType = "D"
            sPayCode = "601"

            '<trans_detail msg_id="2148850384" type="54" sign="-" move="01" currency_gross_amount="20424.05" currency_gross_amount_curr="" currency_net_amount="20024.05" currency_net_amount_curr="" currency_charges="400.00" currency_charges_curr="" creditor_costs="" creditor_costs_curr="" base_amount="100.00" base_amount_curr="EUR" diff1="" diff1_sign="" diff1_good="" diff1_curr="" diff2="" diff2_sign="" diff2_good="" diff2_curr="" reminder_fee="" reminder_fee_curr="" delivery_date="2013-06-28" correction_code="" correction_text="" action_type="C">
            '<invoice_no>140454</invoice_no>
            '<your_ref>140977_13471802_DKK_20130628</your_ref>
            '<our_ref>2148850384</our_ref>

            nodes = nodMerchant.selectNodes("child::*[name()='trans_detail'][our_ref='" & sREF_Bank1 & "' and your_ref='" & sREF_Own & "']")

            ' The query matches every trans_detail under the merchant whose our_ref and your_ref
            ' both equal the references just read, and one invoice is added per match. If none
            ' match, no invoice is added, the method returns False, and the totals check compares
            ' zero with the gross amount.
            For i = 0 To nodes.length - 1

                node = nodes.Item(i)

                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.Cargo = oCargo
                oInvoice.ImportFormat = iImportFormat
                oInvoice.StatusCode = sStatusCode

                'UPGRADE_WARNING: Couldn't resolve default property of object node. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                bReturnValue = oInvoice.ImportTellerXML(node)
                ' Stopping at the first failed import keeps the invoices already added. The totals
                ' check still runs on them, and the method returns False if it passes.
                If bReturnValue = False Then
                    Exit For
                End If

            Next i ' next posting

            ' Runs after all invoices exist and before the totals check. Only this reader calls
            ' it.
            AddTransferedAmountOnInvoice()

            'Check the total amount of payment - may consist of more than one REF_Bank1
            'If diff in total, raise an error => Raise an error => unable to identify invoices, misspelled account or other strange things
            'UPGRADE_WARNING: Couldn't resolve default property of object oInvoice.MON_InvoiceAmount. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            totalAmount = 0
            ' This sums every invoice in Me.Invoices, not only the ones added in the loop above,
            ' so invoices already on this payment count toward the total.
            For Each oInvoice In Me.Invoices
                totalAmount = totalAmount + oInvoice.MON_InvoiceAmount
            Next oInvoice
            ' The sum of invoice amounts must equal the gross amount, not the net transferred
            ' amount. In the sample detail above, gross 20424.05 is net 20024.05 plus charges
            ' 400.00, so the invoices must total 20424.05. Any other total throws.
            If totalAmount <> nMON_InvoiceAmount Then
                Throw New Exception("ReadTellerXML - " & Replace(Replace(LRS(11019, ConvertFromAmountToString(nMON_InvoiceAmount, ".", ","), ConvertFromAmountToString(totalAmount, ".", ","), Nothing), "%3", sE_Name), "%4", oCargo.FilenameIn))
            End If

        Catch ex As Exception

            ' Every failure, including a totals mismatch or a missing node, leaves as a
            ' PaymentException carrying this payment, the line buffer and the imported file name.
            Throw New Payment.PaymentException(ex.Message, ex, Me, sImportLineBuffer, FilenameImported(""))

        End Try

        ' Returns the result of the last invoice import, or False when no invoice was imported.
        Return bReturnValue

    End Function
    ''' <summary>
    ''' Reads one settlement batch. Each Transactions child becomes one invoice, and the pay code
    ''' depends on whether all invoices carry invoice numbers.
    ''' </summary>
    Private Function ReadTellerXMLNew(ByRef nodBatch As MSXML2.IXMLDOMNode) As Boolean
        Dim oInvoice As Invoice
        Dim bReturnValue As Boolean
        Dim nodes As MSXML2.IXMLDOMNodeList
        Dim node As MSXML2.IXMLDOMNode
        Dim sTmp As String
        Dim i As Integer
        Dim nAmountAsDouble As Double
        Dim sTargetCurrency As String
        Dim nTargetFactor As Double
        Dim nAmount As String
        Dim sAmount As String
        Dim sDec As String
        Dim bUseDecimal As Boolean
        Dim nLength As Integer
        Dim totalAmount As Double

        Try

            bReturnValue = False

            ' The receiving account and name come from the cargo, not the file. The account is
            ' needed later to choose the output file.
            sI_Account = oCargo.I_Account
            sI_Name = oCargo.I_Name

            ' Batch data;
            ' -------------------------
            sREF_Own = nodBatch.selectSingleNode("@ReceivalNo").nodeTypedValue
            sREF_Bank1 = nodBatch.selectSingleNode("child::*[name()='BatchRef']").nodeTypedValue 'Bank reference
            sREF_Bank2 = nodBatch.selectSingleNode("@BatchNo").nodeTypedValue 'Bank reference

            ' A fixed name stands in for the payer because the file has none. It also fills %3 in
            ' the mismatch message.
            sE_Name = "Teller AS" ' Not available in XML-file - Use our Company in stead...

            ' Gross, net and charges amounts all take their currency from the SettlementCurrency
            ' element, so the three currencies are always equal.
            nMON_InvoiceAmount = ConvertToAmount(nodBatch.selectSingleNode("child::*[name()='GrossAmount']").nodeTypedValue, "", ".", True, False)
            sMON_InvoiceCurrency = nodBatch.selectSingleNode("child::*[name()='SettlementCurrency']").nodeTypedValue
            nMON_TransferredAmount = ConvertToAmount(nodBatch.selectSingleNode("child::*[name()='NetAmount']").nodeTypedValue, "", ".", True, False)
            sMON_TransferCurrency = nodBatch.selectSingleNode("child::*[name()='SettlementCurrency']").nodeTypedValue

            ' 09.04.2018
            ' We are missing the originally paid amount, charges etc
            sMON_OriginallyPaidCurrency = sMON_InvoiceCurrency 'This is the original currency paid
            nMON_ChargesAmount = ConvertToAmount(nodBatch.selectSingleNode("child::*[name()='ServiceCharge']").nodeTypedValue, "", ".", True, False)
            sMON_ChargesCurrency = nodBatch.selectSingleNode("child::*[name()='SettlementCurrency']").nodeTypedValue

            ' Other fields;
            sTmp = nodBatch.selectSingleNode("child::*[name()='PurchaseDateFrom']").nodeTypedValue
            dDate_Payment = DateSerial(CInt(Left(sTmp, 4)), CInt(Mid(sTmp, 6, 2)), CInt(Mid(sTmp, 9, 2)))
            dDATE_Value = DateSerial(CInt(Left(sTmp, 4)), CInt(Mid(sTmp, 6, 2)), CInt(Mid(sTmp, 9, 2)))

            ' 601 is the starting pay code. It may change to 629 after the invoices are read.
            sPayType = "D"
            sPayCode = "601"

            ' Transactions;
            ' -------------------------
            nodes = nodBatch.selectNodes("child::*[name()='Transactions']")

            For i = 0 To nodes.length - 1

                node = nodes.Item(i)

                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.Cargo = oCargo
                oInvoice.ImportFormat = iImportFormat
                oInvoice.StatusCode = sStatusCode

                'UPGRADE_WARNING: Couldn't resolve default property of object node. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                bReturnValue = oInvoice.ImportTellerXMLNew(node)
                If bReturnValue = False Then
                    Exit For
                End If

            Next i ' next posting

            'Check the total amount of payment - may consist of more than one REF_Bank1
            'If diff in total, raise an error => Raise an error => unable to identify invoices, misspelled account or other strange things
            'UPGRADE_WARNING: Couldn't resolve default property of object oInvoice.MON_InvoiceAmount. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            totalAmount = 0
            ' Starts as structured and turns unstructured as soon as one invoice has an empty
            ' InvoiceNo. With no invoices it stays True.
            bStructured = True
            For Each oInvoice In Me.Invoices
                totalAmount = totalAmount + oInvoice.MON_InvoiceAmount
                ' Missing invoicno in at least one invoice => Unstructured
                If EmptyString(oInvoice.InvoiceNo) Then bStructured = False
            Next oInvoice
            ' Pay code 629 replaces the default 601 only when every invoice carries an invoice
            ' number.
            If bStructured Then
                sPayCode = "629"
            End If
            If totalAmount <> nMON_InvoiceAmount Then
                Throw New Exception("ReadTellerXML - " & Replace(Replace(LRS(11019, ConvertFromAmountToString(nMON_InvoiceAmount, ".", ","), ConvertFromAmountToString(totalAmount, ".", ","), Nothing), "%3", sE_Name), "%4", oCargo.FilenameIn))
            End If

            ' The account lookup runs after the totals check, so a mismatched batch never reaches
            ' it. With no profile or an empty account, iFilenameOut_ID keeps its previous value.
            If bProfileInUse And sI_Account <> "" Then
                iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
            End If


        Catch ex As Exception

            Throw New Payment.PaymentException(ex.Message, ex, Me, sImportLineBuffer, FilenameImported(""))

        End Try

        Return bReturnValue

    End Function
    ''' <summary>
    ''' Reads one card settlement batch through System.Xml rather than MSXML. Each TransactionLevel
    ''' child becomes one invoice.
    ''' </summary>
    Private Function ReadTellerCardXML(ByVal nodBatch As System.Xml.XmlNode) As Boolean
        Dim oInvoice As Invoice
        Dim bReturnValue As Boolean
        'UPGRADE_WARNING: Dim has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DDEF2F66033"'
        Dim nodes As System.Xml.XmlNodeList
        Dim node As Xml.XmlNode
        Dim sTmp As String
        Dim i As Integer = 0
        Dim nAmountAsDouble As Double
        Dim sTargetCurrency As String
        Dim nTargetFactor As Double
        Dim nAmount As String
        Dim sAmount As String
        Dim sDec As String
        Dim bUseDecimal As Boolean
        Dim nLength As Integer
        Dim totalAmount As Double

        Try

            bReturnValue = False

            ' Batch data;
            ' -------------------------
            sREF_Own = nodBatch.Attributes.GetNamedItem("CardAcceptorNum").Value
            ' GetNamedItem returns Nothing when the attribute is absent, so reading .Value throws.
            ' Both CardAcceptorNum and BatchNum are required.
            sREF_Bank1 = nodBatch.Attributes.GetNamedItem("BatchNum").Value 'Bank reference
            sE_Name = "Teller AS" ' Not available in XML-file - Use our Company in stead...

            ' Totalamount is not in node - only posting - BUT the card batch is always one invoice - thus amount per posting = totalamt per pmt
            nMON_InvoiceAmount = ConvertToAmount(GetInnerText(nodBatch, "child::*[name()='ActualSettlementAmount']", Nothing), "", ".", True, False)
            sMON_InvoiceCurrency = GetInnerText(nodBatch, "child::*[name()='SettlementCurrencyCode']", Nothing)
            ' The card file has no net amount, so the transferred amount equals the settlement
            ' amount. No charges are read, so nMON_ChargesAmount keeps whatever value it had.
            nMON_TransferredAmount = nMON_InvoiceAmount 'NOT included
            sMON_TransferCurrency = GetInnerText(nodBatch, "child::*[name()='SettlementCurrencyCode']", Nothing)

            ' 09.04.2018
            ' We are missing the originally paid amount, charges etc
            sMON_OriginallyPaidCurrency = sMON_TransferCurrency 'This is the original currency paid
            ' 08.02.2021.
            ' Missing charges

            sTmp = GetInnerText(nodBatch, "@BatchDate", Nothing)
            dDate_Payment = DateSerial(CInt(Left(sTmp, 4)), CInt(Mid(sTmp, 6, 2)), CInt(Mid(sTmp, 9, 2)))
            dDATE_Value = DateSerial(CInt(Left(sTmp, 4)), CInt(Mid(sTmp, 6, 2)), CInt(Mid(sTmp, 9, 2)))

            sPayType = "D"
            sPayCode = "601"

            ' Transactions;
            ' -------------------------
            nodes = nodBatch.SelectNodes("child::*[name()='TransactionLevel']")

            ' One invoice per TransactionLevel child. With none, the method returns False and the
            ' totals check compares zero with the settlement amount.
            For Each node In nodes

                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.Cargo = oCargo
                oInvoice.ImportFormat = iImportFormat
                oInvoice.StatusCode = sStatusCode
                ' Each invoice gets the batch settlement currency before its own import runs.
                oInvoice.MON_Currency = sMON_InvoiceCurrency

                'UPGRADE_WARNING: Couldn't resolve default property of object node. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                bReturnValue = oInvoice.ImportTellerCardXML(node)
                If bReturnValue = False Then
                    Exit For
                End If

            Next 'node

            'Check the total amount of payment - may consist of more than one REF_Bank1
            'If diff in total, raise an error => Raise an error => unable to identify invoices, misspelled account or other strange things
            'UPGRADE_WARNING: Couldn't resolve default property of object oInvoice.MON_InvoiceAmount. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            totalAmount = 0
            i = 0
            For Each oInvoice In Me.Invoices
                totalAmount = totalAmount + oInvoice.MON_InvoiceAmount
            Next oInvoice
            ' The same exact-match rule applies here: the invoice amounts must add up to the
            ' settlement amount read above.
            If totalAmount <> nMON_InvoiceAmount Then
                Throw New Exception(Replace(Replace(LRS(11019, ConvertFromAmountToString(nMON_InvoiceAmount, ".", ","), ConvertFromAmountToString(totalAmount, ".", ","), Nothing), "%3", sE_Name), "%4", oCargo.FilenameIn))
            End If

            ' Unlike the batch reader, this lookup uses Me.I_Account and does not skip an empty
            ' account.
            If bProfileInUse Then
                ' Using Profile;
                ' -----------------------------
                ' Check AmountSetting;
                iFilenameOut_ID = CheckAccountNo(Me.I_Account, sREF_Own, oProfile, False)
            End If

            ' Return to calling function;
            Return bReturnValue

        Catch ex As Exception

            'UPGRADE_NOTE: Object nodBatch may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            If Not nodBatch Is Nothing Then nodBatch = Nothing
            Throw New Payment.PaymentException(ex.Message, ex, Me, sImportLineBuffer, FilenameImported(""))

        Finally


        End Try

    End Function
    ''' <summary>
    ''' Same steps and node names as ReadTellerCardXML, including the fixed payer name and
    ''' ImportTellerCardXML per transaction. A change to one reader usually belongs in both.
    ''' </summary>
    Private Function ReadCyveNia_XML_Nets(ByVal nodBatch As System.Xml.XmlNode) As Boolean
        Dim oInvoice As Invoice
        Dim bReturnValue As Boolean
        'UPGRADE_WARNING: Dim has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DDEF2F66033"'
        Dim nodes As System.Xml.XmlNodeList
        Dim node As Xml.XmlNode
        Dim sTmp As String
        Dim i As Integer = 0
        Dim nAmountAsDouble As Double
        Dim sTargetCurrency As String
        Dim nTargetFactor As Double
        Dim nAmount As String
        Dim sAmount As String
        Dim sDec As String
        Dim bUseDecimal As Boolean
        Dim nLength As Integer
        Dim totalAmount As Double

        Try

            bReturnValue = False

            ' Batch data;
            ' -------------------------
            sREF_Own = nodBatch.Attributes.GetNamedItem("CardAcceptorNum").Value
            sREF_Bank1 = nodBatch.Attributes.GetNamedItem("BatchNum").Value 'Bank reference
            sE_Name = "Teller AS" ' Not available in XML-file - Use our Company in stead...

            ' Totalamount is not in node - only posting - BUT the card batch is always one invoice - thus amount per posting = totalamt per pmt
            nMON_InvoiceAmount = ConvertToAmount(GetInnerText(nodBatch, "child::*[name()='ActualSettlementAmount']", Nothing), "", ".", True, False)
            sMON_InvoiceCurrency = GetInnerText(nodBatch, "child::*[name()='SettlementCurrencyCode']", Nothing)
            nMON_TransferredAmount = nMON_InvoiceAmount 'NOT included
            sMON_TransferCurrency = GetInnerText(nodBatch, "child::*[name()='SettlementCurrencyCode']", Nothing)

            ' 09.04.2018
            ' We are missing the originally paid amount, charges etc
            sMON_OriginallyPaidCurrency = sMON_TransferCurrency 'This is the original currency paid
            ' 08.02.2021.
            ' Missing charges

            sTmp = GetInnerText(nodBatch, "@BatchDate", Nothing)
            dDate_Payment = DateSerial(CInt(Left(sTmp, 4)), CInt(Mid(sTmp, 6, 2)), CInt(Mid(sTmp, 9, 2)))
            dDATE_Value = DateSerial(CInt(Left(sTmp, 4)), CInt(Mid(sTmp, 6, 2)), CInt(Mid(sTmp, 9, 2)))

            sPayType = "D"
            sPayCode = "601"

            ' Transactions;
            ' -------------------------
            nodes = nodBatch.SelectNodes("child::*[name()='TransactionLevel']")

            For Each node In nodes

                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.Cargo = oCargo
                oInvoice.ImportFormat = iImportFormat
                oInvoice.StatusCode = sStatusCode
                oInvoice.MON_Currency = sMON_InvoiceCurrency

                'UPGRADE_WARNING: Couldn't resolve default property of object node. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                bReturnValue = oInvoice.ImportTellerCardXML(node)
                If bReturnValue = False Then
                    Exit For
                End If

            Next 'node

            'Check the total amount of payment - may consist of more than one REF_Bank1
            'If diff in total, raise an error => Raise an error => unable to identify invoices, misspelled account or other strange things
            'UPGRADE_WARNING: Couldn't resolve default property of object oInvoice.MON_InvoiceAmount. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            totalAmount = 0
            i = 0
            For Each oInvoice In Me.Invoices
                totalAmount = totalAmount + oInvoice.MON_InvoiceAmount
            Next oInvoice
            If totalAmount <> nMON_InvoiceAmount Then
                Throw New Exception(Replace(Replace(LRS(11019, ConvertFromAmountToString(nMON_InvoiceAmount, ".", ","), ConvertFromAmountToString(totalAmount, ".", ","), Nothing), "%3", sE_Name), "%4", oCargo.FilenameIn))
            End If

            If bProfileInUse Then
                ' Using Profile;
                ' -----------------------------
                ' Check AmountSetting;
                iFilenameOut_ID = CheckAccountNo(Me.I_Account, sREF_Own, oProfile, False)
            End If

            ' Return to calling function;
            Return bReturnValue

        Catch ex As Exception

            'UPGRADE_NOTE: Object nodBatch may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
            If Not nodBatch Is Nothing Then nodBatch = Nothing
            Throw New Payment.PaymentException(ex.Message, ex, Me, sImportLineBuffer, FilenameImported(""))

        Finally


        End Try

    End Function

#End Region

End Class
