' Turns parsed input into Payment objects in this batch's oPayments collection for several
' sources: Adyen, Payex and e2b eFaktura XML nodes, eGlobal MSXML nodes, an array of Gardavex WCF
' transaction DTOs, and line-based ABA, Solrotix Canada salary and Autogiro files. Each reader
' creates a Payment through oPayments.Add, passes it shared batch state such as oProfile,
' iImportFormat and sStatusCode, and lets that Payment's own import method fill it from one node,
' DTO or record. The line-based readers share sImportLineBuffer with Payment.Import, which takes
' the current record and hands back the line to examine next; each of these readers returns that
' buffer to its caller. On its normal path every reader ends by calling AddInvoiceAmountOnBatch so
' the batch totals include the payments just added. Option Compare Text makes every string
' comparison here case-insensitive, including the prefix tests in the error handlers.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Runtime.CompilerServices

Partial Public Class Batch
    
    'A batch object
    'Holds an array of (Payment objects
    
    '*******************************************************************************************
    '*******************************************************************************************
    '*******************************************************************************************
    
    Private Function ReadAdyen_XML(ByVal nodeBatch As Xml.XmlNode) As Boolean
        ' Reads each "row" child of nodeBatch into its own Payment, stops at the first row whose
        ' ImportAdyen_XML returns False, and returns that last result. When oCargo.Special is
        ' EVRITOR_ADYEN, it then moves the four fee amounts off the imported payments into new
        ' negative per-currency fee payments before totalling the batch.
        Dim oAdyenPayment As Payment
        Dim bCheck As Boolean
        Dim x As Long
        Dim oNodeList As Xml.XmlNodeList
        Dim oNode As Xml.XmlNode
        Dim sNodeText As String = ""

        On Error GoTo ERR_ReadAdyen_XML

        ' Add all payment objects to the batch collecton.
        ' Let the payment objects populate themselves with
        ' data as this function adds them.

        bCheck = False


        'Moved here from XMLImport
        sFormatType = "Adyen_XML"

        ' XPath "row" with no namespace manager matches only direct children named row that are in
        ' no namespace.
        oNodeList = nodeBatch.SelectNodes("row")

        ' x runs from 0 to Count - 1, so an empty list skips the loop and the function returns
        ' False.
        For x = 0 To oNodeList.Count - 1 ' = For Each child node
            oNode = oNodeList.Item(x)

            'Create a new payment object in the Batch payments collection
            'This payment object will hold the invoices
            oAdyenPayment = oPayments.Add("")
            oAdyenPayment.objFile = oFile
            oAdyenPayment.VB_Profile = oProfile
            oAdyenPayment.Cargo = oCargo
            oAdyenPayment.ImportFormat = iImportFormat
            oAdyenPayment.StatusCode = sStatusCode

            ' The Payment reads its own fields from the row node; a False result ends the loop,
            ' and the payments added so far stay in the collection.
            bCheck = oAdyenPayment.ImportAdyen_XML(oNode)
            If bCheck = False Then
                'We have an error
                Exit For
            End If
        Next x


        '06 Handling of Adyen_XML
        If oCargo.Special = "EVRITOR_ADYEN" Then

            'Loop through all payments, and summarise MarkUp,interchange,scheemeApprovs and commission
            '  each currency into separate payments
            Dim oInvoice As Invoice
            Dim oFreetext As Freetext
            Dim nTotalMarkUp As Double = 0
            Dim nTotalInterchange As Double = 0
            Dim nTotalScheemeFees As Double = 0
            Dim nTotalCommision As Double = 0
            Dim bUseVisaAccount As Boolean = False
            Dim sCurrency As String = ""
            Dim sTransDate As String = ""
            Dim sBatchNo As String = ""
            Dim sPayee As String = ""

            ' When the profile's company name equals either listed name, the generated fee
            ' invoices get the first MATCH_ID below instead of the second.
            If VB_Profile.CompanyName = "EvriTor US" Or VB_Profile.CompanyName = "ECom USA" Then
                bUseVisaAccount = True
            End If

            ' Only these six currency codes are summed; fees on a payment in any other currency
            ' stay on that payment.
            For i = 1 To 6
                ' The totals restart for each currency, so one currency's fees never flow into
                ' another currency's fee payment.
                nTotalMarkUp = 0
                nTotalInterchange = 0
                nTotalScheemeFees = 0
                nTotalCommision = 0

                Select Case i
                    Case 1
                        sCurrency = "NOK"
                    Case 2
                        sCurrency = "SEK"
                    Case 3
                        sCurrency = "DKK"
                    Case 4
                        sCurrency = "EUR"
                    Case 5
                        sCurrency = "USD"
                    Case 6
                        sCurrency = "GBP"
                End Select

                ' The fee payments are added only after this enumeration ends, so the collection
                ' is not modified while it is being iterated. In later passes those added payments
                ' carry an earlier currency and never match again.
                For Each oAdyenPayment In oPayments
                    If oAdyenPayment.MON_InvoiceCurrency = sCurrency Then
                        ' sBatchNo, sPayee and sTransDate end up holding the values of the last
                        ' matching payment in collection order, and every fee payment for this
                        ' currency reuses them.
                        sBatchNo = oAdyenPayment.ExtraD3
                        sPayee = oAdyenPayment.I_Name

                        nTotalMarkUp = nTotalMarkUp + oAdyenPayment.MON_LocalAmount
                        nTotalInterchange = nTotalInterchange + oAdyenPayment.MON_EuroAmount
                        nTotalScheemeFees = nTotalScheemeFees + oAdyenPayment.MON_ChargesAmount
                        nTotalCommision = nTotalCommision + oAdyenPayment.MON_AccountAmount
                        sTransDate = oAdyenPayment.DATE_Payment

                        ' Each amount is zeroed once it has been added to its total, so the same
                        ' fee is not carried both on the imported payment and on the new fee
                        ' payment.
                        oAdyenPayment.MON_LocalAmount = 0
                        oAdyenPayment.MON_EuroAmount = 0
                        oAdyenPayment.MON_ChargesAmount = 0
                        oAdyenPayment.MON_AccountAmount = 0
                    End If
                Next

                ' A fee payment is created only for a positive total; a zero or net negative total
                ' creates none, and the source amounts that were zeroed are not restored.
                If nTotalMarkUp > 0 Then
                    oAdyenPayment = oPayments.Add("")
                    oAdyenPayment.VB_Profile = oProfile
                    oAdyenPayment.ImportFormat = iImportFormat
                    oAdyenPayment.StatusCode = "02"
                    oAdyenPayment.E_Name = "Adyen Markup"
                    oAdyenPayment.I_Account = "ADYEN"
                    ' The positive total is stored negated; for example, a markup total of 12345
                    ' gives -12345 as both invoice and transferred amount on the payment and on
                    ' its single invoice.
                    oAdyenPayment.MON_InvoiceAmount = nTotalMarkUp * -1
                    oAdyenPayment.MON_TransferredAmount = nTotalMarkUp * -1
                    oAdyenPayment.MON_InvoiceCurrency = sCurrency
                    oAdyenPayment.MON_TransferCurrency = sCurrency
                    oAdyenPayment.PayType = "D"
                    oAdyenPayment.PayCode = "150"
                    oAdyenPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched
                    oAdyenPayment.DATE_Payment = sTransDate
                    oAdyenPayment.DATE_Value = sTransDate
                    ' Each generated fee payment gets StatusCode "02", VB_FilenameOut_ID 3 and one
                    ' final, GL-matched invoice. It is not given objFile or Cargo, unlike the
                    ' imported payments.
                    oAdyenPayment.VB_FilenameOut_ID = 3
                    oInvoice = oAdyenPayment.Invoices.Add("")
                    oInvoice.MON_InvoiceAmount = nTotalMarkUp * -1
                    oInvoice.MON_TransferredAmount = nTotalMarkUp * -1
                    If bUseVisaAccount = True Then
                        oInvoice.MATCH_ID = "80401"
                    Else
                        oInvoice.MATCH_ID = "7781"
                    End If
                    oInvoice.MATCH_Final = True
                    oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL
                    oInvoice.MATCH_Matched = True
                    oInvoice.MATCH_Original = True
                    oInvoice.Dim10 = "Markup"

                    oFreetext = oInvoice.Freetexts.Add("")
                    ' The text divides by 100 and drops the sign. For example, -12345 in NOK for
                    ' payee P and batch number 7 reads "Markup P B7   123.45 NOK".
                    oFreetext.Text = "Markup " & sPayee & " B" & sBatchNo & _
                        "   " & Format(System.Math.Abs(oAdyenPayment.MON_InvoiceAmount / 100), "##,##0.00") & " " & oAdyenPayment.MON_InvoiceCurrency

                End If
                ' Built the same way as the markup payment, from the summed MON_EuroAmount values.
                If nTotalInterchange > 0 Then
                    oAdyenPayment = oPayments.Add("")
                    oAdyenPayment.VB_Profile = oProfile
                    oAdyenPayment.ImportFormat = iImportFormat
                    oAdyenPayment.StatusCode = "02"
                    oAdyenPayment.E_Name = "Adyen Interchange"
                    oAdyenPayment.I_Account = "ADYEN"
                    oAdyenPayment.MON_InvoiceAmount = nTotalInterchange * -1
                    oAdyenPayment.MON_TransferredAmount = nTotalInterchange * -1
                    oAdyenPayment.MON_InvoiceCurrency = sCurrency
                    oAdyenPayment.MON_TransferCurrency = sCurrency
                    oAdyenPayment.PayType = "D"
                    oAdyenPayment.PayCode = "150"
                    oAdyenPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched
                    oAdyenPayment.DATE_Payment = sTransDate
                    oAdyenPayment.DATE_Value = sTransDate
                    oAdyenPayment.VB_FilenameOut_ID = 3
                    oInvoice = oAdyenPayment.Invoices.Add("")
                    oInvoice.MON_InvoiceAmount = nTotalInterchange * -1
                    oInvoice.MON_TransferredAmount = nTotalInterchange * -1
                    If bUseVisaAccount = True Then
                        oInvoice.MATCH_ID = "80401"
                    Else
                        oInvoice.MATCH_ID = "7781"
                    End If

                    oInvoice.MATCH_Final = True
                    oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL
                    oInvoice.MATCH_Matched = True
                    oInvoice.MATCH_Original = True

                    oFreetext = oInvoice.Freetexts.Add("")
                    oFreetext.Text = "Interchange " & sPayee & " B" & sBatchNo & _
                        "   " & Format(System.Math.Abs(oAdyenPayment.MON_InvoiceAmount / 100), "##,##0.00") & " " & oAdyenPayment.MON_InvoiceCurrency

                End If

                ' Built the same way as the markup payment, from the summed MON_ChargesAmount
                ' values.
                If nTotalScheemeFees > 0 Then
                    oAdyenPayment = oPayments.Add("")
                    oAdyenPayment.VB_Profile = oProfile
                    oAdyenPayment.ImportFormat = iImportFormat
                    oAdyenPayment.StatusCode = "02"
                    oAdyenPayment.E_Name = "Adyen ScheemeFees"
                    oAdyenPayment.I_Account = "ADYEN"
                    oAdyenPayment.MON_InvoiceAmount = nTotalScheemeFees * -1
                    oAdyenPayment.MON_TransferredAmount = nTotalScheemeFees * -1
                    oAdyenPayment.MON_InvoiceCurrency = sCurrency
                    oAdyenPayment.MON_TransferCurrency = sCurrency
                    oAdyenPayment.PayType = "D"
                    oAdyenPayment.PayCode = "150"
                    oAdyenPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched
                    oAdyenPayment.DATE_Payment = sTransDate
                    oAdyenPayment.DATE_Value = sTransDate
                    oAdyenPayment.VB_FilenameOut_ID = 3
                    oInvoice = oAdyenPayment.Invoices.Add("")
                    oInvoice.MON_InvoiceAmount = nTotalScheemeFees * -1
                    oInvoice.MON_TransferredAmount = nTotalScheemeFees * -1
                    If bUseVisaAccount = True Then
                        oInvoice.MATCH_ID = "80401"
                    Else
                        oInvoice.MATCH_ID = "7781"
                    End If

                    oInvoice.MATCH_Final = True
                    oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL
                    oInvoice.MATCH_Matched = True
                    oInvoice.MATCH_Original = True
                    oInvoice.Dim10 = "ScheemeFees"

                    oFreetext = oInvoice.Freetexts.Add("")
                    oFreetext.Text = "ScheemeFees " & sPayee & " B" & sBatchNo & _
                        "   " & Format(System.Math.Abs(oAdyenPayment.MON_InvoiceAmount / 100), "##,##0.00") & " " & oAdyenPayment.MON_InvoiceCurrency
                End If

                ' Built the same way as the markup payment, from the summed MON_AccountAmount
                ' values.
                If nTotalCommision > 0 Then
                    oAdyenPayment = oPayments.Add("")
                    oAdyenPayment.VB_Profile = oProfile
                    oAdyenPayment.ImportFormat = iImportFormat
                    oAdyenPayment.StatusCode = "02"
                    oAdyenPayment.E_Name = "Adyen Commission"
                    oAdyenPayment.I_Account = "ADYEN"
                    oAdyenPayment.MON_InvoiceAmount = nTotalCommision * -1
                    oAdyenPayment.MON_TransferredAmount = nTotalCommision * -1
                    oAdyenPayment.MON_InvoiceCurrency = sCurrency
                    oAdyenPayment.MON_TransferCurrency = sCurrency
                    oAdyenPayment.PayType = "D"
                    oAdyenPayment.PayCode = "150"
                    oAdyenPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched
                    oAdyenPayment.DATE_Payment = sTransDate
                    oAdyenPayment.DATE_Value = sTransDate
                    oAdyenPayment.VB_FilenameOut_ID = 3
                    oInvoice = oAdyenPayment.Invoices.Add("")
                    oInvoice.MON_InvoiceAmount = nTotalCommision * -1
                    oInvoice.MON_TransferredAmount = nTotalCommision * -1
                    If bUseVisaAccount = True Then
                        oInvoice.MATCH_ID = "80401"
                    Else
                        oInvoice.MATCH_ID = "7781"
                    End If

                    oInvoice.MATCH_Final = True
                    oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL
                    oInvoice.MATCH_Matched = True
                    oInvoice.MATCH_Original = True
                    oInvoice.Dim10 = "Commission"

                    oFreetext = oInvoice.Freetexts.Add("")
                    oFreetext.Text = "Comission " & sPayee & " B" & sBatchNo & _
                        "   " & Format(System.Math.Abs(oAdyenPayment.MON_InvoiceAmount / 100), "##,##0.00") & " " & oAdyenPayment.MON_InvoiceCurrency
                End If
            Next i

        End If
        ' This runs after the fee payments exist, so they are part of whatever it totals.
        AddInvoiceAmountOnBatch()
        ' The transferred total is copied from the invoice total rather than summed separately.
        nMON_TransferredAmount = nMON_InvoiceAmount
        ' Returns the last ImportAdyen_XML result; the fee step does not change it.
        ReadAdyen_XML = bCheck

        On Error GoTo 0
        Exit Function

ERR_ReadAdyen_XML:
        ' The local references are cleared before re-raising. nodeBatch is passed ByVal, so
        ' setting it to Nothing does not affect the caller's node.
        If Not oNodeList Is Nothing Then
            oNodeList = Nothing
        End If

        If Not oNode Is Nothing Then
            oNode = Nothing
        End If

        If Not nodeBatch Is Nothing Then
            nodeBatch = Nothing
        End If

        ' An error whose description already begins with ReadAdyen keeps its own Source. Any other
        ' error gets Source "ReadAdyen_XML - Batch". A description of 7 characters or fewer skips
        ' the prefix test.
        If Err.Description.Length > 7 Then

            If Left(Err.Description, 9) = "ReadAdyen" Then
                Err.Raise(Err.Number, Err.Source, Err.Description)
            Else
                Err.Raise(Err.Number, "ReadAdyen_XML - Batch", Err.Description)
            End If
        Else
            Err.Raise(Err.Number, "ReadAdyen_XML - Batch", Err.Description)
        End If

    End Function

    ''' <summary>
    ''' Follows the Adyen flow without the fee step: each ISO:TRAN child of nodeBatch becomes one
    ''' Payment filled by ImportPayex_XML, and the loop stops at the first False.
    ''' </summary>
    Private Function ReadPayex_XML(ByVal nodeBatch As Xml.XmlNode, ByVal nsMgr As Xml.XmlNamespaceManager) As Boolean
        Dim oPayexPayment As Payment
        Dim bCheck As Boolean
        Dim x As Long
        Dim oNodeList As Xml.XmlNodeList
        Dim oNode As Xml.XmlNode
        Dim sNodeText As String = ""

        On Error GoTo ERR_ReadPayex_XML

        ' Add all payment objects to the batch collecton.
        ' Let the payment objects populate themselves with
        ' data as this function adds them.

        bCheck = False

        'Moved here from XMLImport
        sFormatType = "Payex_XML"

        ' The ISO prefix must be defined in nsMgr; with an undefined prefix SelectNodes throws,
        ' and the handler below re-raises that error.
        oNodeList = nodeBatch.SelectNodes("ISO:TRAN", nsMgr)

        For x = 0 To oNodeList.Count - 1 ' = For Each child node
            oNode = oNodeList.Item(x)

            'Create a new payment object in the Batch payments collection
            'This payment object will hold the invoices
            oPayexPayment = oPayments.Add("")
            oPayexPayment.objFile = oFile
            oPayexPayment.VB_Profile = oProfile
            oPayexPayment.Cargo = oCargo
            oPayexPayment.ImportFormat = iImportFormat
            oPayexPayment.StatusCode = sStatusCode

            ' nsMgr is passed on so the Payment can resolve the same prefixes in its own queries
            ' of the node.
            bCheck = oPayexPayment.ImportPayex_XML(oNode, nsMgr)
            If bCheck = False Then
                'We have an error
                Exit For
            End If
        Next x


        ' As in the Adyen reader, the transferred total is set equal to the invoice total once the
        ' payments are summed.
        AddInvoiceAmountOnBatch()
        nMON_TransferredAmount = nMON_InvoiceAmount
        ReadPayex_XML = bCheck

        On Error GoTo 0
        Exit Function

ERR_ReadPayex_XML:
        If Not oNodeList Is Nothing Then
            oNodeList = Nothing
        End If

        If Not oNode Is Nothing Then
            oNode = Nothing
        End If

        If Not nodeBatch Is Nothing Then
            nodeBatch = Nothing
        End If

        ' The same prefix rule as the Adyen handler, tested against ReadPayex.
        If Err.Description.Length > 7 Then

            If Left(Err.Description, 9) = "ReadPayex" Then
                Err.Raise(Err.Number, Err.Source, Err.Description)
            Else
                Err.Raise(Err.Number, "ReadPayex_XML - Batch", Err.Description)
            End If
        Else
            Err.Raise(Err.Number, "ReadPayex_XML - Batch", Err.Description)
        End If

    End Function

    ''' <summary>
    ''' Creates one Payment per ISO:Invoice child, filled by ImporteFaktura_e2b. It stops at the
    ''' first False result and returns that result, or False when there are no invoices.
    ''' </summary>
    Private Function ReadeFaktura_e2b(ByVal nodeBatch As Xml.XmlNode, ByVal nsMgr As Xml.XmlNamespaceManager) As Boolean
        On Error GoTo ERR_ReadeFaktura_e2b
        Dim oClient As Payment
        Dim bCheck As Boolean = False

        'Moved here from XMLImport
        sFormatType = "eFaktura_e2b"

        Dim x As Long
        ' This query runs after On Error is set, so if it fails the handler runs with oNodes still
        ' Nothing.
        Dim oNodes As Xml.XmlNodeList = nodeBatch.SelectNodes("ISO:Invoice", nsMgr)
        Dim oNode As Xml.XmlNode

        For x = 0 To oNodes.Count - 1
            oNode = oNodes.Item(x)

            'Create a new payment object in the Batch payments collection
            'This payment object will hold the invoices
            oClient = oPayments.Add("")
            oClient.objFile = oFile
            oClient.VB_Profile = oProfile
            oClient.Cargo = oCargo
            oClient.ImportFormat = iImportFormat
            oClient.StatusCode = sStatusCode

            bCheck = oClient.ImporteFaktura_e2b(oNode, nsMgr)
            If bCheck = False Then
                'We have an error
                Exit For
            End If
        Next x

        'Add invoicesum:
        AddInvoiceAmountOnBatch()

        ' As in the other XML readers, the transferred total mirrors the invoice total.
        nMON_TransferredAmount = nMON_InvoiceAmount

        ReadeFaktura_e2b = bCheck

        On Error GoTo 0
        Exit Function

ERR_ReadeFaktura_e2b:
        If Not oNodes Is Nothing Then
            oNodes = Nothing
        End If

        If Not oNode Is Nothing Then
            oNode = Nothing
        End If

        If Not nodeBatch Is Nothing Then
            nodeBatch = Nothing
        End If

        ' Here the first 12 characters are compared, because the prefix ReadeFaktura is 12
        ' characters long.
        If Err.Description.Length > 7 Then

            If Left(Err.Description, 12) = "ReadeFaktura" Then
                Err.Raise(Err.Number, Err.Source, Err.Description)
            Else
                Err.Raise(Err.Number, "ReadeFaktura_e2b - Batch", Err.Description)
            End If
        Else
            Err.Raise(Err.Number, "ReadeFaktura_e2b - Batch", Err.Description)
        End If


    End Function

    ''' <summary>
    ''' Uses the MSXML2 COM DOM rather than System.Xml, so the list is indexed through length and
    ''' item. It creates one Payment per ACCOUNT child, filled by ImporteGlobal, and stops at the
    ''' first False.
    ''' </summary>
    Private Function ReadeGlobal(ByVal nodBatch As MSXML2.IXMLDOMNode) As Boolean
        On Error GoTo ERR_ReadeGlobal
        Dim oClient As Payment
        Dim bx As Boolean = False

        Dim xx As Long

        Dim nodPayments As MSXML2.IXMLDOMNodeList
        nodPayments = nodBatch.selectNodes("ACCOUNT")

        sFormatType = "eGlobal"

        Dim nodPayment As MSXML2.IXMLDOMNode

        For xx = 0 To nodPayments.length - 1
            nodPayment = nodPayments.item(xx)

            'Create a new payment object in the Batch payments collection
            'This payment object will hold the invoices
            oClient = oPayments.Add("")
            oClient.objFile = oFile
            oClient.VB_Profile = oProfile
            oClient.Cargo = oCargo
            oClient.ImportFormat = iImportFormat
            oClient.StatusCode = sStatusCode

            bx = oClient.ImporteGlobal(nodPayment)
            If bx = False Then
                'We have an error
                Exit For
            End If
        Next xx
        AddInvoiceAmountOnBatch()


        ReadeGlobal = bx

        On Error GoTo 0
        Exit Function

ERR_ReadeGlobal:
        ' Every error is re-raised with Source "ReadeGlobal - Batch", without the prefix test the
        ' other XML readers apply.
        Err.Raise(Err.Number, "ReadeGlobal - Batch", Err.Description)

    End Function
    ''' <summary>
    ''' Each BabelTransactionDto becomes a Payment, except under GARDAVEX_WCR_REMIT_INKASSO, where
    ''' consecutive DTOs that share a GroupPaymentId are read into one Payment.
    ''' </summary>
    Friend Function ReadConnect_WCFRemit(ByVal wcfPaymentList() As valdeNia.Gardavex.BabelTransactionDto) As Boolean
        Dim oClient As Payment = Nothing
        Dim wcfPayment As valdeNia.Gardavex.BabelTransactionDto
        Dim bCheck As Boolean = False
        ' -1 marks that no group has been opened yet, so the first DTO with any other
        ' GroupPaymentId opens a payment.
        Dim lGroupPaymentId As Integer = -1
        On Error GoTo ERR_ReadConnect_WCFRemit

        sFormatType = "Gardavex_WCF_Remit"

        If oCargo.Special = "GARDAVEX_WCR_REMIT_INKASSO" Then
            'Need to teste that invoices on each payment belongs to same creditor not add payment !!!
            For Each wcfPayment In wcfPaymentList

                ' Only adjacent DTOs are merged. For example, ids 5, 5, 7, 5 give three payments:
                ' the first is fed with False and then True, and the last 5 starts a fresh
                ' payment.
                If lGroupPaymentId <> wcfPayment.GroupPaymentId Then
                    lGroupPaymentId = wcfPayment.GroupPaymentId
                    oClient = oPayments.Add("")
                    oClient.VB_Profile = oProfile
                    oClient.Cargo = oCargo
                    oClient.ImportFormat = iImportFormat
                    oClient.StatusCode = sStatusCode
                    bCheck = oClient.ReadConnect_WCFRemit(wcfPayment, False)
                    If bCheck = False Then
                        'We have an error
                        Exit For
                    End If
                Else
                    ' True tells the Payment that this DTO adds to the payment opened by an
                    ' earlier DTO instead of starting one.
                    bCheck = oClient.ReadConnect_WCFRemit(wcfPayment, True)
                    If bCheck = False Then
                        'We have an error
                        Exit For
                    End If
                End If
            Next
        Else

            ' Outside the grouping mode, each DTO always gets its own Payment and is passed False.
            For Each wcfPayment In wcfPaymentList

                'Create a new payment object in the Batch payments collection
                'This payment object will hold the invoices
                oClient = oPayments.Add("")
                oClient.VB_Profile = oProfile
                oClient.Cargo = oCargo
                oClient.ImportFormat = iImportFormat
                oClient.StatusCode = sStatusCode

                bCheck = oClient.ReadConnect_WCFRemit(wcfPayment, False)
                If bCheck = False Then
                    'We have an error
                    Exit For
                End If

            Next


        End If


        'Add invoicesum:
        AddInvoiceAmountOnBatch()

        ' Returns True once the loops end; bCheck only decides when a loop stops early.
        ReadConnect_WCFRemit = True

        Exit Function

ERR_ReadConnect_WCFRemit:
        ' Errors are re-raised with Source "ReadConnect_WCFRemit".
        Err.Raise(Err.Number, "ReadConnect_WCFRemit", Err.Description)

    End Function
    ''' <summary>
    ''' Consumes ABA records from sImportLineBuffer and oFile until a type 7 record, end of stream,
    ''' an "ERROR" buffer or an unexpected record type. It returns the buffer, which then holds the
    ''' line that ended the batch.
    ''' </summary>
    Private Function ReadABA_Australia() As String
        Dim oClient As Payment
        Dim bFirstTime As Boolean
        Dim bContinue As Boolean
        Dim bCheck As Boolean = False

        Do While True
            bFirstTime = False
            ' "ERROR" left in the buffer by an earlier read ends the batch at once.
            If sImportLineBuffer = "ERROR" Then
                Exit Do
            ElseIf Left(sImportLineBuffer, 1) = "1" Then
                bFirstTime = False
                ' A type 1 record with "13" at positions 19-20 is not imported: the next record is
                ' read into the buffer and examined on the next pass.
                If Mid$(sImportLineBuffer, 19, 2) = "13" Then
                    'Checks if the record is a prepaid record
                    'This records marks the start of the next batch
                    bContinue = False
                    bFirstTime = True
                Else
                    bContinue = True
                End If
            ElseIf Left(sImportLineBuffer, 1) = "7" Then
                'File balance record
                bFirstTime = False
                ' The type 7 record is not consumed; it stays in the buffer for the caller.
                Exit Do
            Else
                'We will probably never come to this part of the code.
                BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-006", "", "", "", 0)
                Exit Do
            End If
            ' The end-of-stream test comes before the import, so a record still in the buffer when
            ' the stream is exhausted is returned unimported.
            If oFile.AtEndOfStream Then
                Exit Do
            End If
            If bFirstTime Then
                sImportLineBuffer = ReadRecords.ReadABA_AustraliaRecord(oFile)
            End If
            If bContinue Then
                oClient = oPayments.Add("")
                oClient.objFile = oFile
                oClient.VB_Profile = oProfile
                oClient.ImportFormat = iImportFormat
                oClient.StatusCode = sStatusCode
                ' Payment.Import starts from the current record and returns the line the loop
                ' examines next, which is what advances this loop.
                sImportLineBuffer = oClient.Import(sImportLineBuffer)
                bCheck = True
            End If
        Loop

        'Add invoicesum:
        AddInvoiceAmountOnBatch()

        ReadABA_Australia = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Reads every record into its own Payment until a line with ZTRL at positions 7-10, end of
    ''' stream, or an "ERROR" buffer, and returns the buffer holding that stopping line.
    ''' </summary>
    Private Function ReadSolrotixCanadaSalary() As String
        Dim oClient As Payment
        Dim bFirstTime As Boolean
        Dim bContinue As Boolean
        Dim bCheck As Boolean = False

        Do While True
            bFirstTime = False
            If sImportLineBuffer = "ERROR" Then
                Exit Do
            ElseIf Mid(sImportLineBuffer, 7, 4) = "ZTRL" Then
                bFirstTime = False
                Exit Do
            Else
                bFirstTime = False
                bContinue = True
            End If
            ' As in the ABA reader, end of stream is tested before the import, so the buffered
            ' record is then returned unimported.
            If oFile.AtEndOfStream Then
                Exit Do
            End If
            If bFirstTime Then
                sImportLineBuffer = ReadRecords.ReadSolrotixCanadaSalaryRecord(oFile)
            End If
            If bContinue Then
                oClient = oPayments.Add("")
                oClient.objFile = oFile
                oClient.VB_Profile = oProfile
                oClient.ImportFormat = iImportFormat
                oClient.StatusCode = sStatusCode
                ' The returned line becomes the record that the next pass classifies.
                sImportLineBuffer = oClient.Import(sImportLineBuffer)
                bCheck = True
            End If
        Loop

        'Add invoicesum:
        AddInvoiceAmountOnBatch()

        ReadSolrotixCanadaSalary = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Reads Autogiro records by the two-character type at the start of each line. Types 01 and 15
    ''' are stepped over, types 32 and 82 each start a Payment, and type 09 ends the batch. It
    ''' returns the buffer holding the line that stopped the loop.
    ''' </summary>
    Private Function ReadAutogiro_Bankgirot() As String
        Dim sReceiver As String
        Dim oClient As Payment
        Dim oInvoice As Invoice
        Dim bFirstTime As Boolean
        Dim bContinue As Boolean
        Dim bCheck As Boolean = False

        sFormatType = "Autogiro_Bankgirot"

        ' This is set on the batch before the loop, so each Payment below receives "02" through
        ' StatusCode.
        sStatusCode = "02"

        Do While True
            bFirstTime = False
            bContinue = False
            ' Both flags are reset before this test, so only the matched type decides whether the
            ' record is skipped or imported.
            Select Case Mid(sImportLineBuffer, 1, 2)
                Case "01" 'kundpost start
                    bFirstTime = True
                    bContinue = False
                Case "15" 'svarspost start
                    bFirstTime = True
                    bContinue = False
                Case "32", "82" ' autogiro/antalsposter
                    bFirstTime = False
                    bContinue = True
                Case "09" ' summapost/avstämningssumma
                    Exit Do
                Case Else
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-010", "", "", "", 0)
            End Select

            If oFile.AtEndOfStream Then
                Exit Do
            End If
            If bFirstTime Then
                ' Skipped record types are replaced by the next record without creating a payment.
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            End If
            If bContinue Then
                oClient = oPayments.Add("")
                oClient.objFile = oFile
                oClient.VB_Profile = oProfile
                oClient.I_Account = Trim$(sReceiver)
                oClient.ImportFormat = iImportFormat
                oClient.StatusCode = sStatusCode
                ' The Payment starts from the type 32 or 82 record and returns the line to
                ' classify next.
                sImportLineBuffer = oClient.Import(sImportLineBuffer)
                bCheck = True
            End If
        Loop

        ' Both batch totals are cleared before the two summing calls below.
        nMON_InvoiceAmount = 0
        nMON_TransferredAmount = 0

        'Add invoicesum:
        AddInvoiceAmountOnBatch()
        ' Unlike the other readers, this one also sums the transferred amounts instead of copying
        ' the invoice total.
        AddTransferredAmountOnBatch()
        ' Marks both totals as set by this reader.
        bAmountSetInvoice = True
        bAmountSetTransferred = True

        ReadAutogiro_Bankgirot = sImportLineBuffer

    End Function

End Class
