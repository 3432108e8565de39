' Reads settlement batches from card and mobile payment statement XML into this Payment, setting
' its references, currencies, amounts and dates, then adding one Invoice per transaction node and
' passing that node to the Invoice's own import method. The first two readers take MSXML2 nodes
' and the third takes System.Xml nodes. Each reader fills the Payment fields before adding
' invoices, and every new invoice is given this Payment's file, profile, cargo, import format and
' status. Where the batch carries a total, the summed invoice amounts must equal it. Any failure
' is rethrown as PaymentException. Option Compare Text makes the oCargo.Special string tests
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Public Class Payment
    '---- Common properties for several filetypes & substructures

    'This should probably be an Enum - see BatchStatusCode and PaymentStatusCode
    'Codes from Bankgirosentralen
    'D = domino
    'U = Utland
    'X = eXpress
    'BC = BankChecks
    'IP = IntnlPayment

    ' 14.02.16 added

    '02.12.2010 - Show on Detail- and collectline if profile tells us to

    ' 04.10.2017 added new field dDATE_Initiated
    ' to be able to send Initiation date to BabelExport
    ' if we have an import-format that shows Date Initiated
    ' before Date Booked.

    Private Function ReadTellerXMLNew_2015(ByVal nodBatch As MSXML2.IXMLDOMNode) As Boolean
        ' XNET 14.01.2016
        ' Used for Payments read from Customer Statement Report (XML) as sent from Teller AS

        Dim nodTransactionNIY As MSXML2.IXMLDOMNode
        Dim nodListBatch As MSXML2.IXMLDOMNodeList
        Dim lBatch As Long
        Dim iCount As Integer
        Dim oInvoice As Invoice

        '07.05.2019 - Added next three variables
        Dim sTemp As String
        Dim bTemp As Boolean
        Dim cTemp As Object

        '19.04.2021 added next block
        Dim sTemp2 As String

        Dim nCalculatedInvoiceSum As Double

        ' The result starts as False and is overwritten by each invoice import, so it ends as the
        ' result of the last invoice read; with no TransactionLevel children it stays False.
        ReadTellerXMLNew_2015 = False

        Try

            '07.05.2019 - Changed the way we handle conversion (ConvertToAmount)
            sREF_Own = nodBatch.attributes.getNamedItem("CardAcceptorNum").nodeTypedValue
            sREF_Bank1 = nodBatch.attributes.getNamedItem("BatchNum").nodeTypedValue
            sE_Name = "Teller AS"

            ' ActualSettlementAmount is the batch total. It becomes both the invoice amount and
            ' the transferred amount, and the summed invoices must match it below.
            sTemp = nodBatch.selectSingleNode("child::*[name()='ActualSettlementAmount']").nodeTypedValue
            cTemp = "."
            bTemp = True
            nMON_InvoiceAmount = ConvertToAmount(sTemp, "", cTemp, bTemp, False)
            ' Writes sTemp back into the ActualSettlementAmount node, so later readers of this
            ' node see whatever sTemp holds after the ConvertToAmount call.
            nodBatch.selectSingleNode("child::*[name()='ActualSettlementAmount']").nodeTypedValue = sTemp

            sMON_InvoiceCurrency = nodBatch.selectSingleNode("child::*[name()='SettlementCurrencyCode']").nodeTypedValue

            nMON_TransferredAmount = nMON_InvoiceAmount
            sMON_TransferCurrency = nodBatch.selectSingleNode("child::*[name()='SettlementCurrencyCode']").nodeTypedValue

            sMON_OriginallyPaidCurrency = sMON_TransferCurrency

            ' BatchDate is parsed by position: year in characters 1-4, month in 6-7 and day in
            ' 9-10, so a yyyy-mm-dd value works whatever the separators are. Option Strict Off
            ' lets these substrings convert to numbers implicitly.
            sTemp2 = nodBatch.selectSingleNode("@BatchDate").nodeTypedValue
            dDate_Payment = DateSerial(Left(sTemp2, 4), Mid(sTemp2, 6, 2), Mid(sTemp2, 9, 2))
            ' Here the payment date and the value date are both the batch date.
            dDATE_Value = DateSerial(Left(sTemp2, 4), Mid(sTemp2, 6, 2), Mid(sTemp2, 9, 2))

            sPayType = "D"
            sPayCode = "601"

            ' Each TransactionLevel child becomes one Invoice, in document order.
            nodListBatch = nodBatch.selectNodes("child::*[name()='TransactionLevel']")
            For lBatch = 0 To nodListBatch.length - 1
                nodTransactionNIY = nodListBatch.Item(CInt(lBatch))

                ' These values are set before ImportTellerXMLNew_2015 is called, so the invoice
                ' already has them while it parses its node.
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.Cargo = oCargo
                oInvoice.ImportFormat = iImportFormat
                oInvoice.StatusCode = sStatusCode
                oInvoice.MON_Currency = sMON_InvoiceCurrency

                ReadTellerXMLNew_2015 = oInvoice.ImportTellerXMLNew_2015(nodTransactionNIY)

                ' The first invoice that fails to import stops the loop. The False result is then
                ' returned unless the sum check below raises first.
                If Not ReadTellerXMLNew_2015 Then
                    Exit For
                End If

            Next lBatch

            '*** This check could be unnecessary if done as last check on File-level
            'Testing sum of CreditPayments on Payment-level
            nCalculatedInvoiceSum = 0
            iCount = 0
            For Each oInvoice In Me.Invoices
                ' Sums MON_InvoiceAmount over every invoice in Me.Invoices. For example,
                ' transactions of 100.00 and 250.50 give 350.50, which must equal
                ' ActualSettlementAmount exactly because the Doubles are compared with <>.
                nCalculatedInvoiceSum = nCalculatedInvoiceSum + oInvoice.MON_InvoiceAmount
            Next oInvoice
            If nCalculatedInvoiceSum <> nMON_InvoiceAmount Then
                ' The LRS 11019 text gets both amounts formatted with a comma decimal, then %3 is
                ' replaced by the payee name and %4 by the input file name. It is raised inside
                ' the Try, so it reaches the caller as PaymentException.
                Err.Raise(11019, "ReadTellerXML", Replace(Replace(LRS(11019, ConvertFromAmountToString(nMON_InvoiceAmount, ".", ","), ConvertFromAmountToString(nCalculatedInvoiceSum, ".", ","), Nothing), "%3", sE_Name), "%4", oCargo.FilenameIn))
            End If

            If bProfileInUse Then
                ' The output file id is looked up only when a profile is in use, using I_Account
                ' and the CardAcceptorNum held in sREF_Own.
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If

        Catch ex As Exception
            If Not nodBatch Is Nothing Then
                ' Assigning Nothing clears only this method's ByVal copy of the reference. The
                ' caller's node is unaffected.
                nodBatch = Nothing
            End If

            ' Every error, including the sum mismatch, leaves as PaymentException carrying the
            ' original exception, this Payment, sImportLineBuffer and the imported file name.
            Throw New PaymentException(ex.Message, ex, Me, sImportLineBuffer, FilenameImported(""))

        End Try

    End Function
    ''' <summary>
    ''' Reads one transaction per call. The batch node supplies the references and currency, the
    ''' transaction node passed in becomes the single invoice, and the Payment amounts are then
    ''' taken from the invoices, because there is no batch total to check against.
    ''' </summary>
    Private Function ReadTellerXMLNew_2015_DetailedImport(ByVal nodBatch As MSXML2.IXMLDOMNode, ByVal nodTransaction As MSXML2.IXMLDOMNode) As Boolean
        ' XNET 17.10.2017
        ' Used for Payments read from Teller_Detailed (XML)

        Dim sDateOrTime As String
        Dim lBatch As Long
        Dim iCount As Integer
        Dim oInvoice As Invoice
        Dim nCalculatedInvoiceSum As Double


        ReadTellerXMLNew_2015_DetailedImport = False

        Try
            ' XNET 13.04.2021 added all of block
            sREF_Own = nodBatch.attributes.getNamedItem("CardAcceptorNum").nodeTypedValue
            sREF_Bank1 = nodBatch.attributes.getNamedItem("BatchNum").nodeTypedValue
            ' XNET 13.04.2021 end of block
            If oCargo.Special = "SERGELNORGE" Then
                ' The same Special test also selects the purchase-date handling and the pay code
                ' below.
                sE_Name = "Kortbetaling"
            Else
                sE_Name = "Teller AS"
            End If

            sMON_InvoiceCurrency = nodBatch.selectSingleNode("child::*[name()='SettlementCurrencyCode']").nodeTypedValue

            sMON_TransferCurrency = nodBatch.selectSingleNode("child::*[name()='SettlementCurrencyCode']").nodeTypedValue

            sMON_OriginallyPaidCurrency = sMON_TransferCurrency

            If oCargo.Special = "SERGELNORGE" Then
                'Use DATE_Initiated as DateOfExcecution
                sDateOrTime = nodTransaction.selectSingleNode("child::*[name()='PurchaseDate']").nodeTypedValue
                ' In this branch only dDATE_Initiated is set, from the transaction's PurchaseDate
                ' read by the same year/month/day positions. dDate_Payment and dDATE_Value are not
                ' assigned here.
                If Not EmptyString(sDateOrTime) Then
                    dDATE_Initiated = DateSerial(Left(sDateOrTime, 4), Mid(sDateOrTime, 6, 2), Mid(sDateOrTime, 9, 2))
                Else
                    ' An empty PurchaseDate falls back to whatever dDATE_Value already holds on
                    ' this Payment.
                    dDATE_Initiated = dDATE_Value
                End If

            Else
                ' Otherwise the batch date is used for both the payment date and the value date,
                ' parsed as in ReadTellerXMLNew_2015.
                sDateOrTime = nodBatch.selectSingleNode("@BatchDate").nodeTypedValue
                dDate_Payment = DateSerial(Left(sDateOrTime, 4), Mid(sDateOrTime, 6, 2), Mid(sDateOrTime, 9, 2))
                dDATE_Value = DateSerial(Left(sDateOrTime, 4), Mid(sDateOrTime, 6, 2), Mid(sDateOrTime, 9, 2))
            End If

            sPayType = "D"
            If oCargo.Special = "SERGELNORGE" Then
                sPayCode = "629"
            Else
                sPayCode = "601"
            End If

            ' Exactly one invoice is added per call, and it is fed the transaction node passed in.
            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile
            oInvoice.Cargo = oCargo
            oInvoice.ImportFormat = iImportFormat
            oInvoice.StatusCode = sStatusCode
            oInvoice.MON_Currency = sMON_InvoiceCurrency

            ReadTellerXMLNew_2015_DetailedImport = oInvoice.ImportTellerXMLNew_2015(nodTransaction)

            nCalculatedInvoiceSum = 0
            iCount = 0
            For Each oInvoice In Me.Invoices
                nCalculatedInvoiceSum = nCalculatedInvoiceSum + oInvoice.MON_InvoiceAmount
            Next oInvoice
            ' The totals come from summing all of Me.Invoices, not from the batch. For example, a
            ' single invoice of 499.00 gives 499.00 for both the invoice amount and the
            ' transferred amount.
            nMON_InvoiceAmount = nCalculatedInvoiceSum
            nMON_TransferredAmount = nMON_InvoiceAmount

            If bProfileInUse Then
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If

        Catch ex As Exception
            If Not nodBatch Is Nothing Then
                nodBatch = Nothing
            End If


            Throw New PaymentException(ex.Message, ex, Me, sImportLineBuffer, FilenameImported(""))
        End Try

    End Function
    ''' <summary>
    ''' There are three layouts, chosen by oCargo.Special: VALROBEX_VIPPS (one transaction passed
    ''' in), SELBETRA_VIPPS, and the default (batch-level totals).
    ''' </summary>
    Private Function ReadVippsXML(ByVal nodBatch As System.Xml.XmlNode, ByVal nodTransactionFromBatch As System.Xml.XmlNode) As Boolean
        ' XNET 10.05.2019
        ' Used for Payments read from Customer Statement Report (XML) as sent from Vipps

        ' XNET 18.08.2021
        ' Now read from Customerfile in CAMT-format

        Dim nodListNIY As System.Xml.XmlNodeList
        Dim nodTransactionNIY As System.Xml.XmlNode
        Dim sDateOrTime As String
        Dim lTransaction As Long
        Dim oInvoice As Invoice
        ' XNET 19.08.2021 added next
        Dim nodX As System.Xml.XmlNode

        Dim nCalculatedInvoiceSum As Double

        ' The result is False until an invoice import sets it. It is returned as the last
        ' invoice's result.
        ReadVippsXML = False
        Try
            ' SettlementID serves as both the own reference and the first bank reference. It is
            ' also copied to oCargo.REF, where other code holding the cargo can read it.
            sREF_Own = GetInnerText(nodBatch, "child::*[name()='SettlementID']", Nothing)

            oCargo.REF = sREF_Own

            sREF_Bank1 = GetInnerText(nodBatch, "child::*[name()='SettlementID']", Nothing)

            sE_Name = "Vipps"

            ' This layout takes its amounts from the single transaction node passed in: net goes
            ' to the transferred amount, gross to the invoice amount and fee to charges, all in
            ' the batch's SettlementCurrencyCode.
            If oCargo.Special = "VALROBEX_VIPPS" Then
                nMON_TransferredAmount = ConvertToAmount(GetInnerText(nodTransactionFromBatch, "child::*[name()='TransactionNetAmount']", Nothing), "", ".", True, False)
                sMON_TransferCurrency = GetInnerText(nodBatch, "child::*[name()='SettlementCurrencyCode']", Nothing)

                nMON_InvoiceAmount = ConvertToAmount(GetInnerText(nodTransactionFromBatch, "child::*[name()='TransactionGrossAmount']", Nothing), "", ".", True, False)
                sMON_InvoiceCurrency = GetInnerText(nodBatch, "child::*[name()='SettlementCurrencyCode']", Nothing)
                sMON_OriginallyPaidCurrency = sMON_TransferCurrency

                nMON_ChargesAmount = ConvertToAmount(GetInnerText(nodTransactionFromBatch, "child::*[name()='TransactionFeeAmount']", Nothing), "", ".", True, False)
                sMON_ChargesCurrency = GetInnerText(nodBatch, "child::*[name()='SettlementCurrencyCode']", Nothing)
            Else
                ' The batch-level layouts map the settlement totals in opposite ways. With gross
                ' 1000.00, fee 25.00 and net 975.00, the default gives invoice 1000.00 and
                ' transferred 975.00, while SELBETRA_VIPPS gives invoice 975.00 and transferred
                ' 1000.00.
                If oCargo.Special = "SELBETRA_VIPPS" Then
                    nMON_InvoiceAmount = ConvertToAmount(GetInnerText(nodBatch, "child::*[name()='NetSettlementAmount']", Nothing), "", ".", True, False)
                    sMON_InvoiceCurrency = GetInnerText(nodBatch, "child::*[name()='SettlementCurrencyCode']", Nothing)

                    nMON_TransferredAmount = ConvertToAmount(GetInnerText(nodBatch, "child::*[name()='GrossSettlementAmount']", Nothing), "", ".", True, False)
                    sMON_TransferCurrency = GetInnerText(nodBatch, "child::*[name()='SettlementCurrencyCode']", Nothing)
                Else
                    nMON_TransferredAmount = ConvertToAmount(GetInnerText(nodBatch, "child::*[name()='NetSettlementAmount']", Nothing), "", ".", True, False)
                    sMON_TransferCurrency = GetInnerText(nodBatch, "child::*[name()='SettlementCurrencyCode']", Nothing)

                    nMON_InvoiceAmount = ConvertToAmount(GetInnerText(nodBatch, "child::*[name()='GrossSettlementAmount']", Nothing), "", ".", True, False)
                    sMON_InvoiceCurrency = GetInnerText(nodBatch, "child::*[name()='SettlementCurrencyCode']", Nothing)
                End If
                sMON_OriginallyPaidCurrency = sMON_TransferCurrency

                ' For both batch-level layouts the charges come from FeeSettlementAmount.
                nMON_ChargesAmount = ConvertToAmount(GetInnerText(nodBatch, "child::*[name()='FeeSettlementAmount']", Nothing), "", ".", True, False)
                sMON_ChargesCurrency = GetInnerText(nodBatch, "child::*[name()='SettlementCurrencyCode']", Nothing)

            End If

            ' nodTransactionFromBatch is used only in this branch. The other layouts ignore it and
            ' walk the batch's TransactionInfo children instead.
            If oCargo.Special = "VALROBEX_VIPPS" Then
                'Have TransactionInfo at batchlevel only
                nodX = nodTransactionFromBatch
                ' TransactionTime is read after TransactionDate, so when both exist the time value
                ' wins. Only its leading year, month and day positions are parsed, so a value in
                ' yyyy-mm-ddThh:mm:ss form keeps just the date.
                If Not nodX.SelectSingleNode("child::*[name()='TransactionDate']") Is Nothing Then
                    sDateOrTime = GetInnerText(nodX, "child::*[name()='TransactionDate']", Nothing)
                End If
                If Not nodX.SelectSingleNode("child::*[name()='TransactionTime']") Is Nothing Then
                    sDateOrTime = GetInnerText(nodX, "child::*[name()='TransactionTime']", Nothing)
                End If


                dDate_Payment = DateSerial(Left(sDateOrTime, 4), Mid(sDateOrTime, 6, 2), Mid(sDateOrTime, 9, 2))
                ' A non-empty oCargo.DATE_Payment overrides the value date. Otherwise the value
                ' date equals the transaction date.
                If Not EmptyString(oCargo.DATE_Payment) Then
                    dDATE_Value = StringToDate(oCargo.DATE_Payment)
                Else
                    dDATE_Value = dDate_Payment
                End If

                sPayType = "D"
                sPayCode = "801"

                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.Cargo = oCargo
                oInvoice.ImportFormat = iImportFormat
                oInvoice.StatusCode = sStatusCode

                ' The method result is this single invoice's import result.
                ReadVippsXML = oInvoice.ImportVippsXML(nodX)
            Else
                ' Each TransactionInfo child becomes an invoice, and the date fields are rewritten
                ' for each one, so after the loop the Payment holds the last transaction's dates.
                nodListNIY = nodBatch.SelectNodes("child::*[name()='TransactionInfo']")
                For Each nodTransactionNIY In nodListNIY
                    nodX = nodTransactionNIY
                    If Not nodX.SelectSingleNode("child::*[name()='TransactionDate']") Is Nothing Then
                        sDateOrTime = GetInnerText(nodX, "child::*[name()='TransactionDate']", Nothing)
                    End If
                    If Not nodX.SelectSingleNode("child::*[name()='TransactionTime']") Is Nothing Then
                        sDateOrTime = GetInnerText(nodX, "child::*[name()='TransactionTime']", Nothing)
                    End If


                    dDate_Payment = DateSerial(Left(sDateOrTime, 4), Mid(sDateOrTime, 6, 2), Mid(sDateOrTime, 9, 2))
                    If Not EmptyString(oCargo.DATE_Payment) Then
                        dDATE_Value = StringToDate(oCargo.DATE_Payment)
                    Else
                        dDATE_Value = dDate_Payment
                    End If

                    sPayType = "D"
                    sPayCode = "801"

                    oInvoice = oInvoices.Add("")
                    oInvoice.objFile = oFile
                    oInvoice.VB_Profile = oProfile
                    oInvoice.Cargo = oCargo
                    oInvoice.ImportFormat = iImportFormat
                    oInvoice.StatusCode = sStatusCode

                    ReadVippsXML = oInvoice.ImportVippsXML(nodX)

                    ' The first invoice that fails to import stops the loop, but the sum check
                    ' below still runs.
                    If Not ReadVippsXML Then
                        Exit For
                    End If

                Next
            End If
            ' VALROBEX_VIPPS skips the sum check, since its totals come from the same single
            ' transaction.
            If oCargo.Special = "VALROBEX_VIPPS" Then
            Else
                'Testing sum of CreditPayments on Payment-level
                nCalculatedInvoiceSum = 0
                ' The check skipped above compares against nMON_InvoiceAmount, which holds the
                ' gross total in the default layout and the net total under SELBETRA_VIPPS.
                For Each oInvoice In Me.Invoices
                    nCalculatedInvoiceSum += oInvoice.MON_InvoiceAmount
                Next oInvoice
                If nCalculatedInvoiceSum <> nMON_InvoiceAmount Then
                    ' This is thrown inside the Try, so the caller receives it wrapped in
                    ' PaymentException with this text as the message.
                    Throw New System.Exception("ReadVippsXML - " & Replace(Replace(LRS(11019, ConvertFromAmountToString(nMON_InvoiceAmount, ".", ","), ConvertFromAmountToString(nCalculatedInvoiceSum, ".", ","), Nothing), "%3", sE_Name), "%4", oCargo.FilenameIn))
                End If
            End If


            ' The output file id is looked up only when a profile is in use, using I_Account and
            ' the SettlementID held in sREF_Own.
            If bProfileInUse Then
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If

            Return ReadVippsXML

        Catch ex As Exception
            If nodBatch IsNot Nothing Then
                nodBatch = Nothing
            End If
            ' Unlike the other two readers, this passes an empty line buffer to PaymentException.
            Throw New PaymentException(ex.Message, ex, Me, "", FilenameImported(""))
        Finally

        End Try

    End Function
End Class
