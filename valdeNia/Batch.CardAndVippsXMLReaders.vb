' Reads card-acquiring and Vipps settlement XML into the current Batch. Each reader takes one
' header node, copies settlement-level values (branch, enterprise number, production date, bank
' reference and amounts) into Batch fields, then walks the detail nodes and adds one Payment per
' node to oPayments. Each new Payment gets the batch's shared oFile, oProfile, oCargo, import
' format and status code before its own Import method parses the detail node. In the teller and
' card readers, settlement fees are scaled by 100, negated and placed on the first payment only.
' oCargo.Special selects variants, and every reader except the SI one stops at the first payment
' whose import returns False.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Xml
Imports valdeNia.BabelFiles
Imports valdeNia.DataAccess
Imports valdeNia.Union

Partial Public Class Batch

    ''' <summary>
    ''' Parses one card acceptor node: header values go to Batch fields, then each BatchInfo child
    ''' becomes a Payment filled by Payment.ImportTellerCardXML. Returns the last import result, so
    ''' it is False when there are no BatchInfo nodes or when an import fails. Payments added before
    ''' the failure, and the failing one itself, stay in oPayments.
    ''' </summary>
    Private Function ReadTellerCardXML(ByVal nodCardAcceptor As XmlNode) As Boolean

        Dim oPayment As valdeNia.Payment
        Dim bReturnValue As Boolean
        Dim nodFromSystems As XmlNodeList
        Dim nodFromSystem, nodResults As XmlNode
        Dim sTmp As String
        Dim sName As String
        Dim sSettlementDate As String
        Dim nMon_ServiceCharge As Double
        Dim sCardAcceptorNum As String
        Dim i As Long


        bReturnValue = False

        sName = GetInnerText(nodCardAcceptor, "child::*[name()='Name1']")
        ' Both SettlementCardAcceptorNum and AcquirerId attributes are required: GetNamedItem
        ' returns Nothing for a missing attribute, and reading .Value then throws. sI_Branch keeps
        ' the card acceptor number for the BUTIKKDRIFT_TELLER account override below.
        sCardAcceptorNum = nodCardAcceptor.Attributes.GetNamedItem("SettlementCardAcceptorNum").Value
        sI_Branch = sCardAcceptorNum
        sI_EnterpriseNo = nodCardAcceptor.Attributes.GetNamedItem("AcquirerId").Value

        ' Item(0) takes the first PaymentsInfo child. If there is none it is Nothing, and every
        ' later lookup depends on it, so the node must be present.
        nodResults = nodCardAcceptor.SelectNodes("child::*[name()='PaymentsInfo']").Item(0)

        sSettlementDate = GetInnerText(nodResults, "child::*[name()='ActualSettlementDate']")
        ' The date is read by position, so it must start yyyy-MM-dd: characters 1-4 give the year,
        ' 6-7 the month and 9-10 the day. With an empty value, dDATE_Production keeps whatever it
        ' held before.
        If Not EmptyString((sSettlementDate)) Then
            dDATE_Production = DateSerial(CInt(Left(sSettlementDate, 4)), CInt(Mid(sSettlementDate, 6, 2)), CInt(Mid(sSettlementDate, 9, 2)))
        End If

        ' PaymentReferenceNum is preferred as the bank reference; BatchRefNum is used only when it
        ' is empty.
        sREF_Bank = GetInnerText(nodResults, "child::*[name()='PaymentReferenceNum']")
        If EmptyString((sREF_Bank)) Then
            sREF_Bank = GetInnerText(nodResults, "child::*[name()='BatchRefNum']")
        End If

        sTmp = GetInnerText(nodResults, "child::*[name()='GrossTransactionAmount']")
        ' The gross amount becomes the batch invoice amount and the expected net settlement
        ' becomes the transferred amount. Both are passed to ConvertToAmount with "." as the third
        ' argument, matching the point-decimal amounts in the XML.
        nMON_InvoiceAmount = ConvertToAmount(sTmp, , ".")
        sTmp = Nothing

        sTmp = GetInnerText(nodResults, "child::*[name()='ExpectedNetSettlementAmount']")
        nMON_TransferredAmount = ConvertToAmount(sTmp, , ".")

        sTmp = GetInnerText(nodResults, "child::*[name()='ServiceChargeAmount']")
        If Not EmptyString((sTmp)) Then
            nMon_ServiceCharge = XmlConvert.ToDouble(sTmp) * 100
        End If
        sTmp = GetInnerText(nodResults, "child::*[name()='OtherFeesAmount']")
        If Not EmptyString((sTmp)) Then
            nMon_ServiceCharge += XmlConvert.ToDouble(sTmp) * 100
        End If

        nodFromSystems = nodResults.SelectNodes("child::*[name()='BatchInfo']")

        For Each nodFromSystem In nodFromSystems
            oPayment = oPayments.Add
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.Cargo = oCargo
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            oPayment.I_Name = sName 'Name on settlementaccount
            oPayment.I_Adr1 = GetInnerText(nodCardAcceptor, "child::*[name()='MainAddress']")
            oPayment.I_Zip = GetInnerText(nodCardAcceptor, "child::*[name()='MainAddressZipCode']")
            oPayment.I_City = GetInnerText(nodCardAcceptor, "child::*[name()='MainAddressCity']")
            oPayment.I_Account = GetInnerText(nodResults, "child::*[name()='SettlementAccountNum']")
            If oCargo.Special = "BUTIKKDRIFT_TELLER" Then
                'Override Account and let off on CardAcceptorNumber
                oPayment.I_Account = sI_Branch
            End If

            ' The summed fees go onto the first payment only, with the sign flipped, so 1550
            ' becomes -1550. Zeroing the total after that pass means later payments get no charge.
            If i = 0 Then
                If Not nMon_ServiceCharge = 0 Then
                    '******* IMPORTANT ********
                    'Servicefees has opposate sign.
                    oPayment.MON_ChargesAmount = nMon_ServiceCharge * -1
                End If
                nMon_ServiceCharge = 0
            End If

            ' A False result ends the loop, and any later BatchInfo nodes are left unread.
            bReturnValue = oPayment.ImportTellerCardXML(nodFromSystem)
            If bReturnValue = False Then
                Exit For
            End If
        Next nodFromSystem
        ReadTellerCardXML = bReturnValue

    End Function
    ''' <summary>
    ''' Follows the same steps as ReadTellerCardXML in the same order, except that each BatchInfo is
    ''' handed to Payment.ImportCyveNia_XML_Nets. Any change to header parsing or fee handling has
    ''' to be made in both methods.
    ''' </summary>
    Private Function ReadCyveNia_XML_Nets(ByVal nodCardAcceptor As XmlNode) As Boolean

        Dim oPayment As valdeNia.Payment
        Dim bReturnValue As Boolean
        Dim nodFromSystems As XmlNodeList
        Dim nodFromSystem, nodResults As XmlNode
        Dim sTmp As String
        Dim sName As String
        Dim sSettlementDate As String
        Dim nMon_ServiceCharge As Double
        Dim sCardAcceptorNum As String
        Dim i As Long


        bReturnValue = False

        sName = GetInnerText(nodCardAcceptor, "child::*[name()='Name1']")
        sCardAcceptorNum = nodCardAcceptor.Attributes.GetNamedItem("SettlementCardAcceptorNum").Value
        sI_Branch = sCardAcceptorNum
        sI_EnterpriseNo = nodCardAcceptor.Attributes.GetNamedItem("AcquirerId").Value

        nodResults = nodCardAcceptor.SelectNodes("child::*[name()='PaymentsInfo']").Item(0)

        sSettlementDate = GetInnerText(nodResults, "child::*[name()='ActualSettlementDate']")
        If Not EmptyString((sSettlementDate)) Then
            dDATE_Production = DateSerial(CInt(Left(sSettlementDate, 4)), CInt(Mid(sSettlementDate, 6, 2)), CInt(Mid(sSettlementDate, 9, 2)))
        End If

        sREF_Bank = GetInnerText(nodResults, "child::*[name()='PaymentReferenceNum']")
        If EmptyString((sREF_Bank)) Then
            sREF_Bank = GetInnerText(nodResults, "child::*[name()='BatchRefNum']")
        End If

        sTmp = GetInnerText(nodResults, "child::*[name()='GrossTransactionAmount']")
        nMON_InvoiceAmount = ConvertToAmount(sTmp, , ".")
        sTmp = Nothing

        sTmp = GetInnerText(nodResults, "child::*[name()='ExpectedNetSettlementAmount']")
        nMON_TransferredAmount = ConvertToAmount(sTmp, , ".")

        sTmp = GetInnerText(nodResults, "child::*[name()='ServiceChargeAmount']")
        If Not EmptyString((sTmp)) Then
            nMon_ServiceCharge = XmlConvert.ToDouble(sTmp) * 100
        End If
        sTmp = GetInnerText(nodResults, "child::*[name()='OtherFeesAmount']")
        If Not EmptyString((sTmp)) Then
            nMon_ServiceCharge += XmlConvert.ToDouble(sTmp) * 100
        End If

        nodFromSystems = nodResults.SelectNodes("child::*[name()='BatchInfo']")

        For Each nodFromSystem In nodFromSystems
            oPayment = oPayments.Add
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.Cargo = oCargo
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            oPayment.I_Name = sName 'Name on settlementaccount
            oPayment.I_Adr1 = GetInnerText(nodCardAcceptor, "child::*[name()='MainAddress']")
            oPayment.I_Zip = GetInnerText(nodCardAcceptor, "child::*[name()='MainAddressZipCode']")
            oPayment.I_City = GetInnerText(nodCardAcceptor, "child::*[name()='MainAddressCity']")
            oPayment.I_Account = GetInnerText(nodResults, "child::*[name()='SettlementAccountNum']")
            If oCargo.Special = "BUTIKKDRIFT_TELLER" Then
                'Override Account and let off on CardAcceptorNumber
                oPayment.I_Account = sI_Branch
            End If

            If i = 0 Then
                If Not nMon_ServiceCharge = 0 Then
                    '******* IMPORTANT ********
                    'Servicefees has opposate sign.
                    oPayment.MON_ChargesAmount = nMon_ServiceCharge * -1
                End If
                nMon_ServiceCharge = 0
            End If

            bReturnValue = oPayment.ImportCyveNia_XML_Nets(nodFromSystem)
            If bReturnValue = False Then
                Exit For
            End If
        Next nodFromSystem
        ReadCyveNia_XML_Nets = bReturnValue

    End Function

    ''' <summary>
    ''' Reads the 2015 teller layout through the MSXML2 COM DOM rather than System.Xml, with the
    ''' same flow: header to Batch, then BatchInfo to Payment. Any error, including a required node
    ''' being missing so that selectSingleNode returns Nothing and .nodeTypedValue fails, jumps to
    ''' the handler. It is then raised again to the caller rather than returned as False.
    ''' </summary>
    Private Function ReadTellerXMLNew_2015(ByVal nodCardAcceptor As MSXML2.IXMLDOMNode) As Boolean
        Dim nodResults As MSXML2.IXMLDOMNode
        Dim nodInfo As MSXML2.IXMLDOMNodeList
        Dim nodSingleTrans As MSXML2.IXMLDOMNode
        Dim nodTransactions As MSXML2.IXMLDOMNodeList
        Dim nodTransaction As MSXML2.IXMLDOMNode
        Dim bReturnValue As Boolean
        Dim sTmp, sCardAcceptorNum, sName, sDate As String
        Dim i, y As Long
        Dim oPayment As valdeNia.Payment
        Dim nodtmp As MSXML2.IXMLDOMNode
        ' Holds the summed settlement fees in hundredths; it is cleared once the first payment has
        ' received them.
        Dim nMon_chargeCalc As Double = 0

        On Error GoTo ERR_READTELLERXMLNew_2015

        bReturnValue = False

        sName = nodCardAcceptor.selectSingleNode("child::*[name()='Name1']").nodeTypedValue
        sCardAcceptorNum = nodCardAcceptor.attributes.getNamedItem("SettlementCardAcceptorNum").nodeTypedValue
        sI_Branch = sCardAcceptorNum
        sI_EnterpriseNo = nodCardAcceptor.attributes.getNamedItem("AcquirerId").nodeTypedValue
        nodResults = nodCardAcceptor.selectNodes("child::*[name()='PaymentsInfo']").Item(0)

        nodtmp = nodResults.selectSingleNode("child::*[name()='ActualSettlementDate']")
        If Not nodtmp Is Nothing Then
            sDate = nodtmp.nodeTypedValue
            ' A value of just "T00:00:00" has no date part, so ExpectedSettlementDate is tried
            ' next, and if that is also "T00:00:00" the current time is used. If either node is
            ' missing, dDATE_Production is left unchanged.
            If sDate = "T00:00:00" Then
                'Search for ExpectedSettlementDate. Use that one if present
                nodtmp = nodResults.selectSingleNode("child::*[name()='ExpectedSettlementDate']")
                If Not nodtmp Is Nothing Then
                    sDate = nodtmp.nodeTypedValue
                    If sDate = "T00:00:00" Then
                        dDATE_Production = Now
                    Else
                        dDATE_Production = DateSerial(CInt(Left(sDate, 4)), CInt(Mid(sDate, 6, 2)), CInt(Mid(sDate, 9, 2)))

                    End If
                End If
            Else
                dDATE_Production = DateSerial(CInt(Left(sDate, 4)), CInt(Mid(sDate, 6, 2)), CInt(Mid(sDate, 9, 2)))

            End If
        End If


        nodtmp = nodResults.selectSingleNode("child::*[name()='PaymentReferenceNum']")
        If Not nodtmp Is Nothing Then
            sREF_Bank = nodtmp.nodeTypedValue
        End If
        ' sREF_Bank is a Batch field that is not cleared here. The BatchRefNum fallback therefore
        ' runs only when PaymentReferenceNum was missing or empty and no earlier non-empty value
        ' remains.
        If EmptyString(sREF_Bank) Then
            nodtmp = nodResults.selectSingleNode("child::*[name()='BatchRefNum']")
            If Not nodtmp Is Nothing Then
                sREF_Bank = nodtmp.nodeTypedValue
            End If
        End If

        ' Unlike the fee nodes, these two amount nodes are mandatory; a missing one raises an
        ' error into the handler.
        sTmp = nodResults.selectSingleNode("child::*[name()='GrossTransactionAmount']").nodeTypedValue
        nMON_InvoiceAmount = ConvertToAmount(sTmp, , ".")
        sTmp = Nothing

        sTmp = nodResults.selectSingleNode("child::*[name()='ExpectedNetSettlementAmount']").nodeTypedValue
        nMON_TransferredAmount = ConvertToAmount(sTmp, , ".")

        'ServiceCharge
        nodtmp = nodResults.selectSingleNode("child::*[name()='ServiceChargeAmount']")
        If Not nodtmp Is Nothing Then
            nMon_chargeCalc = XmlConvert.ToDouble(nodtmp.nodeTypedValue) * 100
        End If
        nodtmp = nodResults.selectSingleNode("child::*[name()='OtherFeesAmount']")
        If Not nodtmp Is Nothing Then
            nMon_chargeCalc += XmlConvert.ToDouble(nodtmp.nodeTypedValue) * 100
        End If

        nodTransactions = nodResults.selectNodes("child::*[name()='BatchInfo']")

        ' SERGELNORGE creates one payment per TransactionLevel node inside each BatchInfo and
        ' passes both nodes to the detailed import. Other profiles get one payment per BatchInfo.
        ' The BUTIKKDRIFT_TELLER account override exists only in the second branch.
        If oCargo.Special = "SERGELNORGE" Then

            For i = 0 To nodTransactions.length - 1
                nodSingleTrans = nodTransactions.item(i)
                nodInfo = nodSingleTrans.selectNodes("child::*[name()='TransactionLevel']")
                For y = 0 To nodInfo.length - 1
                    nodTransaction = nodInfo.item(y)
                    oPayment = oPayments.Add()
                    oPayment.objFile = oFile
                    oPayment.VB_Profile = oProfile
                    oPayment.Cargo = oCargo
                    oPayment.ImportFormat = iImportFormat
                    oPayment.StatusCode = sStatusCode
                    oPayment.I_Name = sName 'Name on settlementaccount
                    oPayment.I_Adr1 = nodCardAcceptor.selectSingleNode("child::*[name()='MainAddress']").nodeTypedValue
                    oPayment.I_Zip = nodCardAcceptor.selectSingleNode("child::*[name()='MainAddressZipCode']").nodeTypedValue
                    oPayment.I_City = nodCardAcceptor.selectSingleNode("child::*[name()='MainAddressCity']").nodeTypedValue
                    oPayment.I_Account = nodResults.selectSingleNode("child::*[name()='SettlementAccountNum']").nodeTypedValue

                    ' ActualSettlementDate is read again for each payment, and its date characters
                    ' are joined into yyyyMMdd. A bare "T00:00:00" instead falls back to the
                    ' dDATE_Production computed above.
                    sTmp = nodResults.selectSingleNode("child::*[name()='ActualSettlementDate']").nodeTypedValue
                    If sTmp = "T00:00:00" Then
                        oPayment.DATE_Payment = DateToString(dDATE_Production)
                    Else
                        oPayment.DATE_Payment = Left(sTmp, 4) & Mid(sTmp, 6, 2) & Mid(sTmp, 9, 2)
                    End If
                    ' DATE_Value keeps the settlement date. DATE_Payment is then replaced by
                    ' GetBankday's result for that date with "NO" and 1, so the two values can
                    ' differ.
                    oPayment.DATE_Value = oPayment.DATE_Payment
                    oPayment.DATE_Payment = DateToString(GetBankday(StringToDate(oPayment.DATE_Payment), "NO", 1))

                    ' i is the BatchInfo index here, so only the first transaction of the first
                    ' BatchInfo receives the fees, with their sign flipped.
                    If i = 0 Then
                        If Not nMon_chargeCalc = 0 Then
                            oPayment.MON_ChargesAmount = nMon_chargeCalc * -1
                        End If
                        nMon_chargeCalc = 0
                    End If

                    bReturnValue = oPayment.ImportTellerXMLNew_2015_DetailedImport(nodSingleTrans, nodTransaction)
                    If bReturnValue = False Then
                        ' Exit For leaves only the inner loop; the outer loop is left just
                        ' after it.
                        Exit For
                    End If
                Next
                ' A BatchInfo with no TransactionLevel children never runs the inner loop and
                ' leaves bReturnValue unchanged, possibly still at its initial False. The length
                ' check stops such a node from ending the outer loop.
                If bReturnValue = False And nodInfo.length > 0 Then
                    Exit For
                End If
            Next i

        Else

            For i = 0 To nodTransactions.length - 1
                nodSingleTrans = nodTransactions.item(i)

                oPayment = oPayments.Add()
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.Cargo = oCargo
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                oPayment.I_Name = sName 'Name on settlementaccount
                oPayment.I_Adr1 = nodCardAcceptor.selectSingleNode("child::*[name()='MainAddress']").nodeTypedValue
                oPayment.I_Zip = nodCardAcceptor.selectSingleNode("child::*[name()='MainAddressZipCode']").nodeTypedValue
                oPayment.I_City = nodCardAcceptor.selectSingleNode("child::*[name()='MainAddressCity']").nodeTypedValue

                oPayment.I_Account = nodResults.selectSingleNode("child::*[name()='SettlementAccountNum']").nodeTypedValue
                If oCargo.Special = "BUTIKKDRIFT_TELLER" Then
                    'Override Account and let off on CardAcceptorNumber
                    oPayment.I_Account = sI_Branch
                End If
                ' As in the card readers, the fees go negated onto the first payment only and are
                ' then zeroed.
                If i = 0 Then
                    If Not nMon_chargeCalc = 0 Then
                        oPayment.MON_ChargesAmount = nMon_chargeCalc * -1
                    End If
                    nMon_chargeCalc = 0
                End If

                bReturnValue = oPayment.ImportTellerXMLNew_2015(nodSingleTrans)
                If bReturnValue = False Then
                    Exit For
                End If
            Next i

        End If

        ReadTellerXMLNew_2015 = bReturnValue

        On Error GoTo 0
        Exit Function

' The handler drops this method's reference to the node and re-raises with the original number and
' description, naming this method as the source.
ERR_READTELLERXMLNew_2015:

        If Not nodCardAcceptor Is Nothing Then
            nodCardAcceptor = Nothing
        End If

        Err.Raise(Err.Number, "Batch.ReadTellerXMLNEW_2015", Err.Description)

    End Function

    ''' <summary>
    ''' Reads one Vipps settlement report: organisation data and report totals go to Batch fields,
    ''' then each SettlementInfo becomes a Payment filled by Payment.ImportVippsXML. For
    ''' VALROBEX_VIPPS, each TransactionInfo inside a settlement becomes a Payment instead.
    ''' Afterwards it calls AddInvoiceAmountOnBatch and AddTransferredAmountOnBatch, and these run
    ''' even when an import failed.
    ''' </summary>
    Private Function ReadVippsXML(ByVal SettlementDetailsInfo As XmlNode) As Boolean
        'V3.3
        Dim oPayment As Payment
        Dim bReturnValue As Boolean
        Dim nodPayments, nodTransactions As XmlNodeList
        Dim nodSingleSettlement, nodSettlementsInfo, nodResults, nodSingleTransaction As XmlNode
        Dim sTmp As String = ""
        Dim sTmpTransferred As String = ""
        Dim sOrganizationName As String
        Dim sSaleUnitName As String
        Dim sSettlementDate As String
        Dim i As Long
        bReturnValue = False

        sOrganizationName = GetInnerText(SettlementDetailsInfo, "child::*[name()='OrganizationName']")
        sSaleUnitName = GetInnerText(SettlementDetailsInfo, "child::*[name()='SaleUnitName']")

        sI_EnterpriseNo = GetInnerText(SettlementDetailsInfo, "child::*[name()='OrganizationNumber']")

        nodResults = SettlementDetailsInfo.SelectSingleNode("child::*[name()='PaymentsInfo']")

        sREF_Bank = GetInnerText(nodResults, "child::*[name()='ReportReferenceNum']")

        ' Each total is read only when its node exists; otherwise the Batch field keeps its prior
        ' value. TotalSettledNetAmount goes to nMON_InvoiceAmount, TotalSettledGrossAmount to
        ' nMON_TransferredAmount and TotalSettledRefundAmount to nMON_BalanceOUT, with Val turning
        ' ConvertToAmount's result into a number.
        nodSettlementsInfo = nodResults.SelectSingleNode("child::*[name()='TotalSettledNetAmount']")
        If Not nodSettlementsInfo Is Nothing Then
            sTmp = GetInnerText(nodResults, "child::*[name()='TotalSettledNetAmount']")
            nMON_InvoiceAmount = Val(ConvertToAmount(sTmp, , "."))
        End If
        sTmp = Nothing

        nodSettlementsInfo = nodResults.SelectSingleNode("child::*[name()='TotalSettledGrossAmount']")
        If Not nodSettlementsInfo Is Nothing Then
            sTmp = GetInnerText(nodResults, "child::*[name()='TotalSettledGrossAmount']")
            nMON_TransferredAmount = Val(ConvertToAmount(sTmp, , "."))
        End If

        nodSettlementsInfo = nodResults.SelectSingleNode("child::*[name()='TotalSettledRefundAmount']")
        If Not nodSettlementsInfo Is Nothing Then
            sTmpTransferred = GetInnerText(nodResults, "child::*[name()='TotalSettledRefundAmount']")
            nMON_BalanceOUT = Val(ConvertToAmount(sTmpTransferred, , "."))
        End If
        nodSettlementsInfo = nodResults.SelectSingleNode("child::*[name()='NumOfSettlements']")
        If Not nodSettlementsInfo Is Nothing Then
            ' Val reads leading digits and yields 0 for non-numeric text, so a malformed count
            ' becomes 0 rather than raising an error.
            nNo_Of_Transactions = Val(GetInnerText(nodResults, "child::*[name()='NumOfSettlements']"))
        End If

        nodPayments = nodResults.SelectNodes("child::*[name()='SettlementInfo']") 'For each Settlement

        For Each nodSingleSettlement In nodPayments
            ' oCargo is shared by every payment, so its DATE_Payment is reset to the default for
            ' each settlement. It is then overwritten with that settlement's date, as yyyyMMdd,
            ' before the settlement's payments are imported.
            oCargo.DATE_Payment = "19900101"
            nodSettlementsInfo = nodSingleSettlement.SelectSingleNode("child::*[name()='SettlementDate']")
            If Not nodSettlementsInfo Is Nothing Then
                sSettlementDate = GetInnerText(nodSingleSettlement, "child::*[name()='SettlementDate']")
                dDATE_Production = DateSerial(CInt(Left(sSettlementDate, 4)), CInt(Mid(sSettlementDate, 6, 2)), CInt(Mid(sSettlementDate, 9, 2)))
                oCargo.DATE_Payment = DateToString(dDATE_Production)
            End If

            ' With VALROBEX_VIPPS, each import receives both the settlement node and one
            ' transaction node. Otherwise one payment covers the whole settlement.
            If oCargo.Special = "VALROBEX_VIPPS" Then
                nodTransactions = nodSingleSettlement.SelectNodes("child::*[name()='TransactionInfo']")
                For Each nodSingleTransaction In nodTransactions
                    oPayment = oPayments.Add()
                    oPayment.objFile = oFile
                    oPayment.VB_Profile = oProfile
                    oPayment.Cargo = oCargo
                    oPayment.ImportFormat = iImportFormat
                    oPayment.StatusCode = sStatusCode
                    oPayment.I_Name = sOrganizationName 'Name on settlementaccount
                    oPayment.I_Adr1 = GetInnerText(SettlementDetailsInfo, "child::*[name()='MainAddress']")
                    oPayment.I_Zip = GetInnerText(SettlementDetailsInfo, "child::*[name()='MainAddressZipCode']")
                    oPayment.I_City = GetInnerText(SettlementDetailsInfo, "child::*[name()='MainAddressCity']")
                    oPayment.I_Account = GetInnerText(nodResults, "child::*[name()='SettlementAccountNum']")
                    bReturnValue = oPayment.ImportVippsXML(nodSingleSettlement, nodSingleTransaction)
                    If bReturnValue = False Then
                        Exit For
                    End If
                Next nodSingleTransaction
                ' Same guard as in the teller reader: a settlement with no TransactionInfo leaves
                ' bReturnValue as it was, and Count > 0 stops that case from ending the settlement
                ' loop.
                If bReturnValue = False And nodTransactions.Count > 0 Then
                    Exit For
                End If
            Else
                oPayment = oPayments.Add()
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.Cargo = oCargo
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                oPayment.I_Name = sOrganizationName 'Name on settlementaccount
                oPayment.I_Adr1 = GetInnerText(SettlementDetailsInfo, "child::*[name()='MainAddress']")
                oPayment.I_Zip = GetInnerText(SettlementDetailsInfo, "child::*[name()='MainAddressZipCode']")
                oPayment.I_City = GetInnerText(SettlementDetailsInfo, "child::*[name()='MainAddressCity']")
                oPayment.I_Account = GetInnerText(nodResults, "child::*[name()='SettlementAccountNum']")
                bReturnValue = oPayment.ImportVippsXML(nodSingleSettlement)
                If bReturnValue = False Then
                    Exit For
                End If
            End If
            ' If no SettlementDate has moved dDATE_Production past the 1990 cutoff, it is taken
            ' from the DATE_Payment of the most recently created payment, provided Me.Payments is
            ' not empty.
            If dDATE_Production <= DateSerial(1990, 1, 1) Then
                If Me.Payments.Count > 0 Then
                    dDATE_Production = StringToDate(oPayment.DATE_Payment)
                End If
            End If
        Next nodSingleSettlement
        ' Returns the last import's result, so a report with no SettlementInfo nodes gives False.
        ReadVippsXML = bReturnValue
        AddInvoiceAmountOnBatch()
        AddTransferredAmountOnBatch()
        If Not nodPayments Is Nothing Then
            nodPayments = Nothing
        End If
    End Function

    ''' <summary>
    ''' Adds one Payment per node of nodPaymentList and lets Payment.ImportSIXML parse each node
    ''' with the given namespace manager, then updates the batch totals. No header values are read
    ''' here.
    ''' </summary>
    Private Function ReadSIXML(ByVal nodPaymentList As XmlNodeList, ByVal nsMgr As XmlNamespaceManager) As Boolean

        Dim oPayment As valdeNia.Payment
        Dim bReturnValue As Boolean
        Dim nodFromSystem As XmlNode
        Dim sTmp As String = ""
        Dim sTmpTransferred As String = ""


        bReturnValue = False

        For Each nodFromSystem In nodPaymentList

            oPayment = oPayments.Add()
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.Cargo = oCargo
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode

            ' A False result does not stop the loop, and each pass overwrites bReturnValue, so the
            ' function returns only the last payment's result. An empty list returns False.
            bReturnValue = oPayment.ImportSIXML(nodFromSystem, nsMgr)

        Next nodFromSystem

        ReadSIXML = bReturnValue
        AddInvoiceAmountOnBatch()
        AddTransferredAmountOnBatch()
    End Function

End Class
