' Builds one XML import file for an accounting system from the matched payments in a set of
' BabelFiles, then saves it to the given path. A first pass counts final-matched invoices and sums
' file totals for the root ImportData attributes. A second pass walks each file, batch and payment
' that passes the account and client filter. For each, it reuses or adds a BalanceAccount per
' file-batch and creditor, a Transaction per payment and debtor, and SettleDraft lines for the
' invoices. Positive invoices are written before negative ones, because the credit-note pass
' consumes SettleDrafts already in the tree. The Payment_ID lookup attribute is stripped just
' before saving, and Option Compare Text makes the = and <> string comparisons here
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Xml
Imports valdeNia.BabelFiles
Imports System.IO
Imports VB = Microsoft.VisualBasic
Imports System.Text
Partial Module WriteSpecificERP

    ''' <summary>
    ''' Writes the XML for the payments selected by bMultiFiles, sI_Account and sClientNo into
    ''' sFILE_Name and returns True. Any exception, including the Err.Raise validation errors
    ''' inside, is wrapped in a PaymentException by the Catch block, so a failed run throws rather
    ''' than returning a different value. Payments it writes, and zero-amount payments it skips, get
    ''' Exported set to True on the Payment objects themselves.
    ''' </summary>
    Function WriteXML_Gardavex(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFILE_Name As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sAdditionalID As String, ByVal sClientNo As String, ByVal sSpecial As String) As Object
        Dim fs As New Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream

        Dim bOnlySpecial As Boolean
        Dim bContinue As Boolean
        Dim bFileAlreadyCreated As Boolean
        Dim bNewImportFile As Boolean
        Dim bUseNonMatchAccounts As Boolean
        Dim bFirstInvoiceOnBatch As Boolean
        Dim oPayment As Payment
        Dim oFreetext As Freetext
        Dim oprofile As Profile
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim iCompany_ID As Integer
        ' Holds the I_Account of the last batch whose profile lookup succeeded, so the lookup runs
        ' again only when the first payment of a batch has a different account.
        Dim sOldFilenameOut As String
        Dim plNoMatch As Double
        Dim iNoMatchPayLine As Integer

        Dim bExportoBabel As Boolean
        Dim bx As Boolean, b As Boolean
        Dim ay As Boolean
        Dim dAmount As Double
        Dim dMatchedAmount As Double
        Dim sClientNumber As String
        ' Receives the no-match customer number from GetNoMatchAccount during the profile lookup;
        ' unmatched invoices are written under this debtor number instead of their own CustomerNo.
        Dim sNoMatchAccount As String
        Dim bx1 As Boolean
        Dim bx2 As Boolean, bx3 As Boolean, bx4 As Boolean, bx5 As Boolean
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oInvoice As Invoice
        Dim oInvoice2 As Invoice
        Dim aCreditnotes(,) As String
        Dim bWritePayment As Boolean
        Dim sMessage As String
        Dim bOCRCreditnotes As Boolean
        Dim bSettleXMLOK As Boolean
        Dim sFreeText As String
        Dim sCostNo As String
        Dim dAmount1 As Double
        Dim sIndex As String

        Dim i As Integer
        Dim sEdi_Message As String
        Dim dAmount_Total As Double
        Dim lNumberOfTransactions As Long

        'Variables added for XML export
        Dim oDocument As New MSXML2.DOMDocument40
        Dim oPi As MSXML2.IXMLDOMProcessingInstruction
        Dim oSchemaCache As MSXML2.XMLSchemaCache40
        Dim oXMLDocSalesOrder As New MSXML2.DOMDocument40
        Dim oCustomerNode As MSXML2.IXMLDOMElement
        Dim oSuppliersNode As MSXML2.IXMLDOMElement
        Dim oImportDataNode As MSXML2.IXMLDOMElement
        Dim oImportData_BalanceAccountsNode As MSXML2.IXMLDOMElement
        Dim oImportData_BalanceAccounts_List As MSXML2.IXMLDOMElement
        Dim oCreditorNode As MSXML2.IXMLDOMElement
        Dim oBalanceAccount_Header As MSXML2.IXMLDOMElement
        Dim oBalanceAccount_Settles As MSXML2.IXMLDOMElement
        Dim oBalanceAccount_sub_settles As MSXML2.IXMLDOMElement
        Dim oPayersNodeAttr As MSXML2.IXMLDOMNode
        Dim oTransactionNode2 As MSXML2.IXMLDOMElement
        Dim oBalanceAccountNode As MSXML2.IXMLDOMNode
        Dim oTransaction_BalanceAccount_Header As MSXML2.IXMLDOMElement
        Dim oVouchersNodeList As MSXML2.IXMLDOMNodeList
        Dim nodeListSettle As MSXML2.IXMLDOMNodeList
        Dim oVouchersNode As MSXML2.IXMLDOMElement

        ' Running sum of the amounts written for the current payer in the current payment. It is
        ' reset when a new Transaction node is created and raised by deviation postings.
        Dim dAmount_Payer_Old As Double
        ' GL account, client name and client number taken from the profile account whose Account
        ' equals the batch's I_Account. They stay from the previous batch when the lookup is
        ' skipped.
        Dim sOwnref_Account As String
        Dim sPayers_Account As String
        Dim bNewPayer As Boolean
        Dim sPayersAccount As String
        Dim sPayersOwnRef As String
        Dim sClient_No As String
        Dim oTransactionNode As MSXML2.IXMLDOMNode
        Dim oNode As MSXML2.IXMLDOMNode
        Dim oTransactionNode_Settle As MSXML2.IXMLDOMNode
        Dim oInvoice3 As Invoice
        Dim dAmount_SettleDraft As Double
        Dim bProfileFound As Boolean
        Dim iPos As Integer
        Dim dTmpAmount As Double
        Dim oSettleDraftNode2 As MSXML2.IXMLDOMElement
        Dim oOtherInvoice As Invoice
        Dim dTempAmount As Double
        Dim oSettleDraftNode3 As MSXML2.IXMLDOMElement
        Dim oOtherSubNode As MSXML2.IXMLDOMNode
        Dim dNewAmount As Double
        ' Remaining credit-note amount, in the same units as MON_InvoiceAmount, still to be offset
        ' against existing SettleDrafts.
        Dim dFinalSetlement As Double
        ' Set when a whole SettleDraft is consumed by a credit note, so that node is removed
        ' rather than reduced.
        Dim bTestit As Boolean
        ' Number of "&" delimiters in Extra1. It is used as the upper bound when reading position
        ' and amount pairs from it.
        Dim lNoOfLines As Long
        Dim iIndex As Long


        Try

            ' Resets the state that is carried across files and batches. sOldFilenameOut starts as
            ' Nothing, so the first batch always runs the profile lookup.
            bNewImportFile = False
            bContinue = False
            bFirstInvoiceOnBatch = True
            sOldFilenameOut = Nothing
            bProfileFound = False
            sOwnref_Account = Nothing
            sPayersOwnRef = Nothing
            sPayers_Account = Nothing
            sEdi_Message = Nothing
            sFreeText = Nothing
            sCostNo = Nothing
            lNoOfLines = 0
            sPayersAccount = Nothing
            dAmount_Total = 0
            lNumberOfTransactions = 0

            ' Find total numer of invoices (transactions):
            For Each oBabelFile In oBabelFiles
                sEdi_Message = oBabelFile.EDI_MessageNo
                dAmount_Total = dAmount_Total + oBabelFile.MON_InvoiceAmount
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        For Each oInvoice In oPayment.Invoices
                            If oInvoice.MATCH_Final Then
                                lNumberOfTransactions = lNumberOfTransactions + 1
                            End If
                        Next oInvoice
                    Next oPayment
                Next oBatch
            Next oBabelFile

            ' The document is built in memory and never loaded, so these settings only govern how
            ' it is kept and serialised.
            oDocument.preserveWhiteSpace = True
            oDocument.async = False

            'Add the root element
            oImportDataNode = oDocument.createNode(MSXML2.tagDOMNodeType.NODE_ELEMENT, "ImportData", vbNullString)
            oImportDataNode.setAttribute("CreatedBy", "PelnoVik")
            ' When no EDI message number is present, the import id falls back to the current time
            ' in the same "yyyy-MM-ddTHH:mm:ss" shape used for ProductionDate.
            If EmptyString(sEdi_Message) Then
                oImportDataNode.setAttribute("ImportId", Format(Now, "yyyy-MM-dd") & "T" & Format(Now, "HH:mm:ss"))
            Else
                oImportDataNode.setAttribute("ImportId", sEdi_Message)
            End If

            ' Str puts a leading space before non-negative numbers, so Trim is needed to get a
            ' bare count such as "12".
            oImportDataNode.setAttribute("NumberOfTransactions", Trim(Str(lNumberOfTransactions)))
            oImportDataNode.setAttribute("ProductionDate", Format(Now, "yyyy-MM-dd") & "T" & Format(Now, "HH:mm:ss"))
            oImportDataNode.setAttribute("TotalAmount", ConvertFromAmountToString(dAmount_Total, vbNullString, "."))
            oImportDataNode.setAttribute("xmlns", "clr-namespace:Draranex.DomainModel.Domain;assembly=Draranex.DomainModel.Domain")
            oImportDataNode.setAttribute("xmlns:bof", "clr-namespace:Draranex.DomainModel.Domain.FileImport;assembly=Draranex.DomainModel.Domain")
            oImportDataNode.setAttribute("xmlns:bot", "clr-namespace:Draranex.DomainModel.Domain;assembly=Draranex.DomainModel.Domain")
            oImportDataNode.setAttribute("xmlns:scg", "clr-namespace:System.Collections.Generic;assembly=mscorlib")
            oImportDataNode.setAttribute("xmlns:x", "http://schemas.microsoft.com/winfx/2006/xaml")
            ' Making the element the documentElement attaches it to the tree. The local reference
            ' can then be released, since later code reaches the root through
            ' oDocument.documentElement.
            oDocument.documentElement = oImportDataNode

            oImportDataNode = Nothing

            ' The declaration is inserted before the first child, which is the root, so the saved
            ' file starts with the xml version and utf-8 encoding line.
            oPi = oDocument.createProcessingInstruction("xml", " version='1.0' encoding='utf-8'")
            oDocument.insertBefore(oPi, oDocument.childNodes.Item(0))

            'Create the ImportData.BalanceAccounts node
            oNode = oDocument.createNode(MSXML2.tagDOMNodeType.NODE_ELEMENT, "ImportData.BalanceAccounts", vbNullString)
            oDocument.documentElement.appendChild(oNode)

            oImportData_BalanceAccountsNode = oNode

            ' Create the list node
            oImportData_BalanceAccounts_List = oDocument.createElement("scg:List")
            oImportData_BalanceAccounts_List.setAttribute("x:TypeArguments", "bof:BalanceAccount")
            oImportData_BalanceAccounts_List.setAttribute("Capacity", "4")
            oImportData_BalanceAccountsNode.appendChild(oImportData_BalanceAccounts_List)

            For Each oBabelFile In oBabelFiles
                ' Pre-scan of the file: it stops at the first payment that passes the filter, so
                ' the file is skipped entirely when none of its payments are selected.
                bOnlySpecial = False

                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' With bMultiFiles off every payment qualifies. Otherwise the payment's
                        ' I_Account must equal sI_Account, unless sI_Account is empty. If the
                        ' payment carries a VB_ClientNo, that number must also equal sClientNo.
                        If bMultiFiles = False Then
                            bOnlySpecial = True
                        Else
                            ' 15.05.2019 - added criteria so that one could use multiple files for the same account
                            If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bOnlySpecial = True
                                    End If
                                Else
                                    bOnlySpecial = True
                                End If
                            End If
                        End If
                        ' Leaving the payment loop here also makes the outer test below break out
                        ' of the batch loop, so a single matching payment is enough.
                        If bOnlySpecial Then
                            Exit For ' 12.04.2019
                        End If
                    Next
                    If bOnlySpecial Then
                        Exit For ' 12.04.2019
                    End If
                Next oBatch

                If bOnlySpecial Then

                    ' Find Companyinformation;
                    For Each oBatch In oBabelFile.Batches
                        ' The same filter is applied again per batch, so batches with no selected
                        ' payment write nothing and skip the profile lookup.
                        bOnlySpecial = False

                        For Each oPayment In oBatch.Payments
                            If bMultiFiles = False Then
                                bOnlySpecial = True
                            Else
                                ' 15.05.2019 - added criteria so that one could use multiple files for the same account
                                If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bOnlySpecial = True
                                        End If
                                    Else
                                        bOnlySpecial = True
                                    End If
                                End If
                            End If
                            If bOnlySpecial Then
                                Exit For ' 12.04.2019
                            End If
                        Next
                        If bOnlySpecial Then
                            ' The lookup uses the batch's first payment. Comparing its account
                            ' with sOldFilenameOut avoids repeating the profile search for
                            ' consecutive batches on the same account.
                            If oBatch.Payments.Item(1).I_Account <> sOldFilenameOut Then
                                sNoMatchAccount = Nothing

                                ' oPayment here is the payment that stopped the filter loop above.
                                ' Its VB_ProfileInUse decides whether the profile holds the client
                                ' and account data.
                                If oPayment.VB_ProfileInUse Then
                                    bProfileFound = False
                                    For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                                        For Each oClient In oFilesetup.Clients
                                            For Each oaccount In oClient.Accounts
                                                ' The first account in the profile whose Account
                                                ' equals the batch's I_Account supplies the GL
                                                ' account, client name, client number and no-match
                                                ' account. The three Exit For checks then stop the
                                                ' remaining loops.
                                                If oBatch.Payments.Item(1).I_Account = oaccount.Account Then
                                                    sOwnref_Account = Trim$(oaccount.GLAccount)
                                                    sPayersOwnRef = Trim$(oClient.Name)
                                                    sPayers_Account = Trim$(oClient.ClientNo)
                                                    sOldFilenameOut = oBatch.Payments.Item(1).I_Account
                                                    sNoMatchAccount = GetNoMatchAccount(oBabelFile.VB_Profile.Company_ID, oClient.Client_ID, "", "", "", "", "", "", "", "", "", "")
                                                    bProfileFound = True
                                                    Exit For
                                                End If
                                            Next oaccount
                                            If bProfileFound Then Exit For
                                        Next oClient
                                        If bProfileFound Then Exit For
                                    Next oFilesetup
                                End If  'VB_ProfileInUse
                            End If
                            '---
                            For Each oPayment In oBatch.Payments
                                ' bx3 repeats the same selection for each payment, because earlier
                                ' checks only proved that at least one payment in the batch
                                ' qualifies.
                                bx3 = False
                                If bMultiFiles = False Then
                                    bx3 = True
                                Else
                                    ' 15.05.2019 - added criteria so that one could use multiple files for the same account
                                    If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bx3 = True
                                            End If
                                        Else
                                            bx3 = True
                                        End If
                                    End If
                                End If

                                If bx3 Then
                                    ' Payments with a zero amount are flagged as exported without
                                    ' producing any XML.
                                    If IsEqualAmount(oPayment.MON_InvoiceAmount, 0) Then
                                        bx3 = False
                                        oPayment.Exported = True
                                    End If
                                End If

                                If bx3 Then
                                End If

                                If bx3 Then
                                    sMessage = ""
                                    ' 05.10.2017 - Removed validation, parm2. When using OCR, there is often storage of chars < first digit
                                    aCreditnotes = ValidateCreditnotes(oPayment, sMessage, False, False, True, False, 0)
                                    If Not EmptyString(sMessage) Then
                                        Err.Raise(1462, "WriteXML_Gardavex", sMessage)
                                    End If

                                    ' Per-payment state: a new Transaction is expected for the
                                    ' first invoice written, and the description text is rebuilt
                                    ' from this payment's invoices.
                                    bNewPayer = True
                                    dAmount_Payer_Old = 0
                                    sFreeText = Nothing
                                    iNoMatchPayLine = 0
                                    ' Builds the description from the free texts of the
                                    ' MATCH_Original invoices. The line counter is not reset per
                                    ' invoice, so at most the first two lines of the whole payment
                                    ' are used, joined by a space.
                                    For Each oInvoice3 In oPayment.Invoices
                                        If oInvoice3.MATCH_Original Then
                                            For Each oFreetext In oInvoice3.Freetexts
                                                iNoMatchPayLine = iNoMatchPayLine + 1
                                                If iNoMatchPayLine = 1 Then
                                                    sFreeText = Trim$(oFreetext.Text)
                                                ElseIf iNoMatchPayLine = 2 Then
                                                    sFreeText = sFreeText & " " & Trim$(oFreetext.Text)
                                                Else
                                                    Exit For
                                                End If
                                            Next oFreetext
                                        End If
                                    Next oInvoice3
                                    ' The payer name is put in front. For example, name "A" with
                                    ' text lines "x", "y" and "z" gives "A - x y", and a name with
                                    ' no text gives "A - ".
                                    If Not EmptyString(oPayment.E_Name) Then
                                        sFreeText = Trim$(oPayment.E_Name) & " - " & sFreeText
                                    End If

                                    For Each oInvoice3 In oPayment.Invoices
                                        ' Customer-matched invoices whose MyField is "702" are
                                        ' rewritten as invoice matches with MATCH_ID "0". They
                                        ' then take the SettleDraft branch further down, with
                                        ' IsReminder False and SettledTransactionId "0".
                                        If oInvoice3.MATCH_Final And oInvoice3.MATCH_MatchType = MatchType.MatchedOnCustomer Then
                                            If Trim$(oInvoice3.MyField) = "702" Then
                                                oInvoice3.MATCH_MatchType = MatchType.MatchedOnInvoice
                                                oInvoice3.MyField = "702"
                                                oInvoice3.MATCH_ID = "0"
                                            End If
                                        End If
                                    Next oInvoice3
                                    If Not RunTime() Then
                                        ' TreatGardavexGLPostings is called with the payment
                                        ' before any of its invoices are written to the XML.
                                        ay = TreatGardavexGLPostings(oPayment, True)
                                    Else
                                        ay = TreatGardavexGLPostings(oPayment, True)
                                    End If

                                    For Each oInvoice3 In oPayment.Invoices
                                        ' must be possible both to import both with matching and unmatched/partly matched items in the same import;
                                        If oInvoice3.MATCH_Final And oInvoice3.MATCH_MatchType <> MatchType.MatchedOnGL And oInvoice3.MON_InvoiceAmount > 0 Then '20.02.2019

                                            ' An invoice without its own client number falls back
                                            ' to the client number found in the profile. That
                                            ' value becomes both the lookup key and the Creditor
                                            ' AccountingId.
                                            If EmptyString(oInvoice3.MATCH_ClientNo) Then
                                                oInvoice3.MATCH_ClientNo = sPayers_Account
                                            End If

                                            ' Find or create a BalanceAccount node in the XML;
                                            oBalanceAccountNode = Nothing
                                            sClient_No = ""
                                            ' The BalanceAccount key is "fileIndex-batchIndex"
                                            ' plus the creditor's AccountingId. This gives one
                                            ' BalanceAccount per batch and creditor client, shared
                                            ' by all payments of that batch.
                                            sClient_No = "BalanceAccount[@BalanceAccountId = '"
                                            sClient_No = sClient_No & Trim$(Str(oBabelFile.Index)) & "-" & Trim$(Str(oBatch.Index))
                                            sClient_No = sClient_No & "' and BalanceAccount.CreditorReference/Creditor[@AccountingId = '"
                                            sClient_No = sClient_No & oInvoice3.MATCH_ClientNo
                                            sClient_No = sClient_No & "']]"

                                            oBalanceAccountNode = oImportData_BalanceAccounts_List.selectSingleNode(sClient_No)
                                            If oBalanceAccountNode Is Nothing Then
                                                ' A new BalanceAccount starts with Amount "0.00" and
                                                ' takes its dates and reference from the batch's
                                                ' first payment. DATE_Payment and DATE_Value are
                                                ' sliced as YYYYMMDD into YYYY-MM-DD.
                                                oBalanceAccount_Header = oDocument.createElement("bof:BalanceAccount")
                                                oBalanceAccount_Header.setAttribute("Account", sOwnref_Account)
                                                oBalanceAccount_Header.setAttribute("Amount", "0.00")
                                                oBalanceAccount_Header.setAttribute("BookDate", Left$(oBatch.Payments.Item(1).DATE_Payment, 4) & "-" & Mid$(oBatch.Payments.Item(1).DATE_Payment, 5, 2) & "-" & Right$(oBatch.Payments.Item(1).DATE_Payment, 2))
                                                oBalanceAccount_Header.setAttribute("Reference", oBatch.REF_Bank)
                                                oBalanceAccount_Header.setAttribute("ValueDate", Left$(oBatch.Payments.Item(1).DATE_Value, 4) & "-" & Mid$(oBatch.Payments.Item(1).DATE_Value, 5, 2) & "-" & Right$(oBatch.Payments.Item(1).DATE_Value, 2))
                                                oBalanceAccount_Header.setAttribute("BalanceAccountId", Trim$(Str(oBabelFile.Index)) & "-" & Trim$(Str(oBatch.Index)))
                                                oImportData_BalanceAccounts_List.appendChild(oBalanceAccount_Header)

                                                ' The child layout built here
                                                ' (CreditorReference/Creditor and Transactions/List)
                                                ' is exactly what the XPath keys above and in the
                                                ' credit-note pass search for.
                                                oBalanceAccount_Settles = oDocument.createElement("bof:BalanceAccount.CreditorReference")
                                                oBalanceAccount_Header.appendChild(oBalanceAccount_Settles)

                                                oCreditorNode = oDocument.createElement("Creditor")
                                                If Not EmptyString(oInvoice3.MATCH_ClientNo) Then
                                                    oCreditorNode.setAttribute("AccountingId", oInvoice3.MATCH_ClientNo)
                                                Else
                                                    oCreditorNode.setAttribute("AccountingId", sPayers_Account)
                                                End If
                                                oBalanceAccount_Settles.appendChild(oCreditorNode)

                                                oBalanceAccount_Settles = oDocument.createElement("bof:BalanceAccount.Transactions")
                                                oBalanceAccount_Header.appendChild(oBalanceAccount_Settles)

                                                oBalanceAccount_sub_settles = oDocument.createElement("scg:List")
                                                oBalanceAccount_sub_settles.setAttribute("x:TypeArguments", "Transaction")
                                                oBalanceAccount_sub_settles.setAttribute("Capacity", "4")
                                                oBalanceAccount_Settles.appendChild(oBalanceAccount_sub_settles)

                                            Else
                                                ' Option Strict Off lets the found IXMLDOMNode be
                                                ' assigned to an IXMLDOMElement variable. The
                                                ' Transaction list is then taken from the existing
                                                ' node so new Transactions join it.
                                                oBalanceAccount_Header = oBalanceAccountNode
                                                oBalanceAccount_sub_settles = oBalanceAccountNode.selectSingleNode("BalanceAccount.Transactions/List")
                                            End If

                                            ' The cost text joins every free text with Qualifier
                                            ' 4. For OCR payments and pay code "611", the
                                            ' invoice's Unique_Id is added too. An uninitialised
                                            ' String compares equal to "" in Visual Basic, so the
                                            ' "KID:" prefix is used when no qualifier text was
                                            ' found.
                                            sCostNo = Nothing
                                            If oInvoice3.MON_InvoiceAmount <> 0 Then
                                                For Each oFreetext In oInvoice3.Freetexts
                                                    If oFreetext.Qualifier = 4 Then
                                                        sCostNo = sCostNo & Trim$(oFreetext.Text)
                                                    End If
                                                Next oFreetext

                                                If IsOCR(oPayment.PayCode) Or oPayment.PayCode = "611" Then
                                                    If Not EmptyString(oInvoice3.Unique_Id) Then
                                                        If sCostNo = "" Then
                                                            sCostNo = "KID:" & Trim$(oInvoice3.Unique_Id)
                                                        Else
                                                            sCostNo = sCostNo & " - " & Trim$(oInvoice3.Unique_Id)
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            ' 06.01.2020 - Do NOT change CustomerNo when Matched
                                            If oPayment.MATCH_Matched <> MatchStatus.Matched Then
                                                oInvoice3.CustomerNo = sNoMatchAccount
                                            End If

                                            ' Find or create a Transaction node in the XML;
                                            oTransactionNode = Nothing
                                            sClient_No = ""
                                            ' Transactions are keyed by the payment's Index and
                                            ' the debtor's CustomerNo inside the chosen
                                            ' BalanceAccount. An existing one must already contain
                                            ' Transaction.Settles, because SettleDrafts are
                                            ' appended there.
                                            sClient_No = "Transaction[@Payment_ID = '"
                                            sClient_No = sClient_No & Trim$(Str(oPayment.Index))
                                            sClient_No = sClient_No & "' and Transaction.Debtor/Debtor[@CustomerNumber = '"
                                            sClient_No = sClient_No & oInvoice3.CustomerNo
                                            sClient_No = sClient_No & "']]"

                                            oTransactionNode = oBalanceAccount_sub_settles.selectSingleNode(sClient_No)
                                            If oTransactionNode Is Nothing Then
                                                bNewPayer = True
                                                sPayersAccount = oInvoice3.CustomerNo
                                            Else
                                                oTransactionNode2 = Nothing
                                                oTransactionNode2 = oTransactionNode.selectSingleNode("Transaction.Settles")
                                                If oTransactionNode2 Is Nothing Then
                                                    Err.Raise(10894, "WriteXML_Gardavex", "Could not find the node Transaction.Settles." & vbCrLf & vbCrLf & "Payer: " & oPayment.E_Name & vbCrLf & "Amount: " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, " ", "."))
                                                End If
                                            End If

                                            ' A new Transaction starts with Amount "0.00" and
                                            ' keeps Payment_ID only as a lookup key.
                                            ' oTransactionNode and oTransactionNode2 are pointed
                                            ' at the new node so the amount and SettleDraft code
                                            ' below works the same for new and reused
                                            ' transactions.
                                            If bNewPayer Then
                                                bNewPayer = False
                                                dAmount_Payer_Old = 0
                                                oTransaction_BalanceAccount_Header = oDocument.createElement("Transaction")
                                                oTransaction_BalanceAccount_Header.setAttribute("BankReference", oPayment.REF_Bank1)

                                                oTransaction_BalanceAccount_Header.setAttribute("VoucherDate", Left$(oPayment.DATE_Payment, 4) & "-" & Mid$(oPayment.DATE_Payment, 5, 2) & "-" & Right$(oPayment.DATE_Payment, 2))
                                                If sCostNo = "" Then
                                                    oTransaction_BalanceAccount_Header.setAttribute("Description", sFreeText)
                                                Else
                                                    oTransaction_BalanceAccount_Header.setAttribute("Description", sCostNo & " - " & sFreeText)
                                                End If
                                                ' The payer's account is written only when it is 11
                                                ' characters long and its fifth character is not
                                                ' "9"; every other case writes an empty attribute.
                                                If Len(oPayment.E_Account) = 11 Then
                                                    If Mid$(oPayment.E_Account, 5, 1) <> "9" Then
                                                        oTransaction_BalanceAccount_Header.setAttribute("FromBankAccountNumber", oPayment.E_Account)
                                                    Else
                                                        oTransaction_BalanceAccount_Header.setAttribute("FromBankAccountNumber", vbNullString)
                                                    End If
                                                Else
                                                    oTransaction_BalanceAccount_Header.setAttribute("FromBankAccountNumber", vbNullString)
                                                End If
                                                ' A Kid value is written only for OCR payments with
                                                ' exactly one invoice; otherwise the attribute is
                                                ' empty.
                                                If IsOCR(oPayment.PayCode) Then
                                                    If oPayment.Invoices.Count = 1 Then
                                                        oTransaction_BalanceAccount_Header.setAttribute("Kid", oInvoice3.Unique_Id)
                                                    Else
                                                        oTransaction_BalanceAccount_Header.setAttribute("Kid", vbNullString)
                                                    End If
                                                Else
                                                    oTransaction_BalanceAccount_Header.setAttribute("Kid", vbNullString)
                                                End If
                                                oTransaction_BalanceAccount_Header.setAttribute("Amount", "0.00")
                                                oTransaction_BalanceAccount_Header.setAttribute("Payment_ID", Trim$(Str(oPayment.Index)))
                                                oBalanceAccount_sub_settles.appendChild(oTransaction_BalanceAccount_Header)

                                                oPayersNodeAttr = oDocument.createElement("Transaction.Debtor")
                                                oTransaction_BalanceAccount_Header.appendChild(oPayersNodeAttr)

                                                oBalanceAccount_Settles = oDocument.createElement("Debtor")
                                                oBalanceAccount_Settles.setAttribute("CustomerNumber", oInvoice3.CustomerNo)
                                                oPayersNodeAttr.appendChild(oBalanceAccount_Settles)

                                                oTransactionNode2 = oDocument.createElement("Transaction.Settles")
                                                oTransaction_BalanceAccount_Header.appendChild(oTransactionNode2)

                                                oTransactionNode = oTransaction_BalanceAccount_Header
                                                dAmount_Payer_Old = dAmount_Payer_Old + oInvoice3.MON_InvoiceAmount
                                            Else
                                                dAmount_Payer_Old = dAmount_Payer_Old + oInvoice3.MON_InvoiceAmount
                                            End If

                                            ' Invoice matches on a fully matched payment get a
                                            ' SettleDraft that counts toward the total. Its Amount
                                            ' is set only after the deviation postings below have
                                            ' been added to dAmount_SettleDraft.
                                            If oInvoice3.MATCH_MatchType = MatchType.MatchedOnInvoice And oPayment.MATCH_Matched = MatchStatus.Matched Then
                                                dAmount_SettleDraft = 0
                                                dAmount_SettleDraft = dAmount_SettleDraft + oInvoice3.MON_InvoiceAmount

                                                oSettleDraftNode3 = oDocument.createElement("bot:SettleDraft")
                                                oSettleDraftNode3.setAttribute("ExcludeFromTotalSum", "False")
                                                ' MyField "0" or "702" marks a plain invoice, and
                                                ' any other value marks a reminder. An empty MyField
                                                ' is written as RestAmountType "0".
                                                If Trim$(oInvoice3.MyField) = "0" Or Trim$(oInvoice3.MyField) = "702" Then
                                                    oSettleDraftNode3.setAttribute("IsReminder", "False")
                                                Else
                                                    oSettleDraftNode3.setAttribute("IsReminder", "True")
                                                End If
                                                oSettleDraftNode3.setAttribute("SettledTransactionId", Trim$(oInvoice3.MATCH_ID))
                                                If EmptyString(oInvoice3.MyField) Then
                                                    oSettleDraftNode3.setAttribute("RestAmountType", "0")
                                                Else
                                                    oSettleDraftNode3.setAttribute("RestAmountType", Trim$(oInvoice3.MyField))
                                                End If
                                                oTransactionNode2.appendChild(oSettleDraftNode3)
                                                ' Extra1 is read as pairs of fields split on "&": an
                                                ' invoice position within this payment and a
                                                ' deviation amount. The loop steps by two through
                                                ' the delimiter count.
                                                lNoOfLines = Len(oInvoice3.Extra1) - Len(Replace(oInvoice3.Extra1, "&", vbNullString))
                                                For iIndex = 1 To lNoOfLines Step 2
                                                    iPos = CInt(xDelim(oInvoice3.Extra1, "&", CShort(iIndex)))
                                                    dTmpAmount = CDbl(xDelim(oInvoice3.Extra1, "&", CShort(iIndex + 1)))

                                                    ' The referenced invoice must be a GL posting,
                                                    ' otherwise error 10893 is raised. For a pair giving
                                                    ' position 3 and amount -500, it writes an excluded
                                                    ' SettleDraft of 500 and lowers the main settle
                                                    ' amount and payer total by 500.
                                                    oOtherInvoice = oPayment.Invoices.Item(iPos)
                                                    If oOtherInvoice.MATCH_MatchType = MatchType.MatchedOnGL Then
                                                        oSettleDraftNode2 = oDocument.createElement("bot:SettleDraft")
                                                        oSettleDraftNode2.setAttribute("Amount", ConvertFromAmountToString(System.Math.Round(dTmpAmount * -1, 0), vbNullString, "."))
                                                        oSettleDraftNode2.setAttribute("ExcludeFromTotalSum", "True")
                                                        oSettleDraftNode2.setAttribute("IsReminder", "False")
                                                        oSettleDraftNode2.setAttribute("SettledTransactionId", Trim$(oInvoice3.MATCH_ID))
                                                        oSettleDraftNode2.setAttribute("RestAmountType", oOtherInvoice.MATCH_ID)
                                                        oTransactionNode2.appendChild(oSettleDraftNode2)
                                                        ' Make an adjustment
                                                        dAmount_SettleDraft = dAmount_SettleDraft + dTmpAmount
                                                        dAmount_Payer_Old = dAmount_Payer_Old + dTmpAmount
                                                    Else
                                                        Err.Raise(10893, "WriteXML_Gardavex", "The deviation amount stated is not linked to a valid posting.")
                                                    End If
                                                Next
                                                oSettleDraftNode3.setAttribute("Amount", ConvertFromAmountToString(System.Math.Round(dAmount_SettleDraft, 2), vbNullString, "."))

                                                ' Add amount to Transaction and Balanceaccount
                                                oTransactionNode.attributes.getNamedItem("Amount").nodeValue = ConvertFromAmountToString(System.Math.Round(System.Math.Round(Val(oTransactionNode.attributes.getNamedItem("Amount").nodeValue) * 100, 0) + System.Math.Round(dAmount_SettleDraft * -1, 0), 0), vbNullString, ".")
                                                oBalanceAccount_Header.attributes.getNamedItem("Amount").nodeValue = ConvertFromAmountToString(System.Math.Round(System.Math.Round(Val(oBalanceAccount_Header.attributes.getNamedItem("Amount").nodeValue) * 100, 0) + System.Math.Round(dAmount_SettleDraft, 0), 0), vbNullString, ".")
                                            ElseIf oInvoice3.MATCH_MatchType = MatchType.MatchedOnCustomer And oPayment.MATCH_Matched = MatchStatus.Matched Then
                                                ' Customer matches on a fully matched payment add no
                                                ' SettleDraft. They only move the Transaction total
                                                ' down and the BalanceAccount total up by the
                                                ' invoice amount.
                                                oTransactionNode.attributes.getNamedItem("Amount").nodeValue = ConvertFromAmountToString(Val(oTransactionNode.attributes.getNamedItem("Amount").nodeValue) * 100 + oInvoice3.MON_InvoiceAmount * -1, vbNullString, ".")
                                                oBalanceAccount_Header.attributes.getNamedItem("Amount").nodeValue = ConvertFromAmountToString(System.Math.Round(System.Math.Round(Val(oBalanceAccount_Header.attributes.getNamedItem("Amount").nodeValue) * 100, 0) + System.Math.Round(oInvoice3.MON_InvoiceAmount, 0), 0), vbNullString, ".")
                                            ElseIf oPayment.MATCH_Matched < 3 Then
                                                oTransactionNode.attributes.getNamedItem("Amount").nodeValue = ConvertFromAmountToString(System.Math.Round(System.Math.Round(Val(oTransactionNode.attributes.getNamedItem("Amount").nodeValue) * 100, 0) + System.Math.Round(oInvoice3.MON_InvoiceAmount * -1, 0), 0), vbNullString, ".")
                                                oBalanceAccount_Header.attributes.getNamedItem("Amount").nodeValue = ConvertFromAmountToString(System.Math.Round(System.Math.Round(Val(oBalanceAccount_Header.attributes.getNamedItem("Amount").nodeValue) * 100, 0) + System.Math.Round(oInvoice3.MON_InvoiceAmount, 0), 0), vbNullString, ".")
                                            End If

                                        End If
                                    Next 'InvoiceLoop
                                    ' NOW; deduct amounts if any NEGATIVE ("Creditnotes") amounts exist
                                    For Each oInvoice3 In oPayment.Invoices
                                        ' Second pass over the same invoices: each final, non-GL
                                        ' negative amount is a credit note, offset against
                                        ' SettleDrafts already written for this payment.
                                        If oInvoice3.MATCH_Final And oInvoice3.MATCH_MatchType <> MatchType.MatchedOnGL And oInvoice3.MON_InvoiceAmount < 0 Then '20.02.2019
                                            sCostNo = Nothing

                                            If oInvoice3.MON_InvoiceAmount <> 0 Then
                                                For Each oFreetext In oInvoice3.Freetexts
                                                    If oFreetext.Qualifier = 4 Then
                                                        sCostNo = sCostNo & Trim$(oFreetext.Text)
                                                    End If
                                                Next oFreetext
                                                If IsOCR(oPayment.PayCode) Or oPayment.PayCode = "611" Then
                                                    If Not EmptyString(oInvoice3.Unique_Id) Then
                                                        If sCostNo = "" Then
                                                            sCostNo = "KID:" & Trim$(oInvoice3.Unique_Id)
                                                        Else
                                                            sCostNo = sCostNo & " - " & Trim$(oInvoice3.Unique_Id)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                            ' The credit note is handled as a positive remainder.
                                            ' The loop runs until less than 0.01 is left, with
                                            ' each round using at most one existing SettleDraft.
                                            dFinalSetlement = oInvoice3.MON_InvoiceAmount * -1
                                            Do While dFinalSetlement > 0.01

                                                oBalanceAccountNode = Nothing
                                                sClient_No = ""
                                                ' The first search wants this batch's BalanceAccount
                                                ' for the invoice's own creditor. It must have a
                                                ' non-zero amount, a non-zero Transaction for this
                                                ' payment, and at least one SettleDraft that counts
                                                ' toward the total.
                                                sClient_No = "BalanceAccount[@BalanceAccountId = '"
                                                sClient_No = sClient_No & Trim$(Str(oBabelFile.Index)) & "-" & Trim$(Str(oBatch.Index))
                                                sClient_No = sClient_No & "' and @Amount != '0.00'"
                                                sClient_No = sClient_No & " and BalanceAccount.CreditorReference/Creditor[@AccountingId = '"
                                                sClient_No = sClient_No & oInvoice3.MATCH_ClientNo
                                                sClient_No = sClient_No & "']"
                                                sClient_No = sClient_No & " and BalanceAccount.Transactions/List/Transaction[@Payment_ID = '"
                                                sClient_No = sClient_No & Trim$(Str(oPayment.Index))
                                                sClient_No = sClient_No & "' and @Amount != '0.00'"
                                                sClient_No = sClient_No & "] and BalanceAccount.Transactions/List/Transaction/Transaction.Settles/SettleDraft[@ExcludeFromTotalSum = 'False']]" ' 22.01.2016

                                                oBalanceAccountNode = oImportData_BalanceAccounts_List.selectSingleNode(sClient_No)

                                                If oBalanceAccountNode Is Nothing Then
                                                    ' must find another node in order to be able to write everything
                                                    sClient_No = ""
                                                    sClient_No = "BalanceAccount[@BalanceAccountId = '"
                                                    sClient_No = sClient_No & Trim$(Str(oBabelFile.Index)) & "-" & Trim$(Str(oBatch.Index))
                                                    sClient_No = sClient_No & "' and @Amount != '0.00'"
                                                    sClient_No = sClient_No & " and BalanceAccount.CreditorReference/Creditor[@AccountingId != '"
                                                    sClient_No = sClient_No & oInvoice3.MATCH_ClientNo
                                                    sClient_No = sClient_No & "']"
                                                    sClient_No = sClient_No & " and BalanceAccount.Transactions/List/Transaction[@Payment_ID = '"
                                                    sClient_No = sClient_No & Trim$(Str(oPayment.Index))
                                                    sClient_No = sClient_No & "' and @Amount != '0.00'"
                                                    sClient_No = sClient_No & "] and BalanceAccount.Transactions/List/Transaction/Transaction.Settles/SettleDraft[@ExcludeFromTotalSum = 'False']]" ' 22.01.2016

                                                    oBalanceAccountNode = oImportData_BalanceAccounts_List.selectSingleNode(sClient_No)

                                                End If

                                                If oBalanceAccountNode Is Nothing Then
                                                    Err.Raise(10894, "WriteXML_Gardavex", "Could not find a valid BalanceAccount node when posting creditnotes." & vbCrLf & vbCrLf & "Payer: " & oPayment.E_Name & vbCrLf & "Amount: " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, " ", "."))
                                                Else
                                                    oBalanceAccount_Header = oBalanceAccountNode
                                                    oBalanceAccount_sub_settles = oBalanceAccountNode.selectSingleNode("BalanceAccount.Transactions/List")
                                                End If

                                                sClient_No = ""
                                                ' Inside the chosen BalanceAccount, a Transaction
                                                ' for this payment and debtor is preferred; any
                                                ' non-zero Transaction of the payment with a
                                                ' counting SettleDraft is the fallback.
                                                sClient_No = "Transaction[@Payment_ID = '"
                                                sClient_No = sClient_No & Trim$(Str(oPayment.Index))
                                                sClient_No = sClient_No & "' and @Amount != '0.00'"
                                                sClient_No = sClient_No & " and Transaction.Debtor/Debtor[@CustomerNumber = '"
                                                sClient_No = sClient_No & oInvoice3.CustomerNo
                                                sClient_No = sClient_No & "'] and Transaction.Settles/SettleDraft[@ExcludeFromTotalSum = 'False']]" ' 09052016

                                                oTransactionNode = oBalanceAccount_sub_settles.selectSingleNode(sClient_No)
                                                If oTransactionNode Is Nothing Then
                                                    sClient_No = ""
                                                    sClient_No = "Transaction[@Payment_ID = '"
                                                    sClient_No = sClient_No & Trim$(Str(oPayment.Index))
                                                    sClient_No = sClient_No & "' and @Amount != '0.00'"
                                                    sClient_No = sClient_No & " and Transaction.Settles/SettleDraft[@ExcludeFromTotalSum = 'False']]" ' 09052016
                                                    oTransactionNode = oBalanceAccount_sub_settles.selectSingleNode(sClient_No)
                                                    If oTransactionNode Is Nothing Then
                                                        Err.Raise(10894, "WriteXML_Gardavex", "Could not find a valid Transaction node when posting creditnotes." & vbCrLf & vbCrLf & "Payer: " & oPayment.E_Name & vbCrLf & "Amount: " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, " ", "."))
                                                    End If
                                                End If

                                                oTransactionNode2 = Nothing
                                                oTransactionNode2 = oTransactionNode.selectSingleNode("Transaction.Settles")
                                                If oTransactionNode2 Is Nothing Then
                                                    Err.Raise(10894, "WriteXML_Gardavex", "Could not find the node Transaction.Settles when writing creditnotes." & vbCrLf & vbCrLf & "Payer: " & oPayment.E_Name & vbCrLf & "Amount: " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, " ", "."))
                                                End If
                                                ' Only SettleDrafts with ExcludeFromTotalSum False
                                                ' can be consumed. Deviation and earlier credit-note
                                                ' drafts are marked True, so they are never reduced
                                                ' here.
                                                nodeListSettle = oTransactionNode2.selectNodes("SettleDraft[@ExcludeFromTotalSum = 'False']")
                                                bTestit = False
                                                ' Takes the first counting draft with a positive
                                                ' usable amount. A draft larger than the remainder
                                                ' is only reduced; one that fits is used up and
                                                ' marked for removal.
                                                For i = 0 To nodeListSettle.length - 1
                                                    oTransactionNode_Settle = nodeListSettle.Item(i)

                                                    dTempAmount = System.Math.Round(Val(oTransactionNode_Settle.attributes.getNamedItem("Amount").nodeValue) * 100, 0)
                                                    If dTempAmount > dFinalSetlement Then
                                                        dNewAmount = dFinalSetlement
                                                    Else
                                                        dNewAmount = dTempAmount
                                                        bTestit = True
                                                    End If
                                                    dFinalSetlement = dFinalSetlement - dNewAmount
                                                    If dNewAmount > 0 Then
                                                        Exit For
                                                    End If
                                                Next

                                                ' Remove or change this settledraft-node
                                                oSettleDraftNode3 = oDocument.createElement("bot:SettleDraft")
                                                oSettleDraftNode3.setAttribute("ExcludeFromTotalSum", "True")
                                                oSettleDraftNode3.setAttribute("IsReminder", "False")
                                                oSettleDraftNode3.setAttribute("CreditNotaSettleId", oTransactionNode_Settle.attributes.getNamedItem("SettledTransactionId").nodeValue)
                                                oSettleDraftNode3.setAttribute("SettledTransactionId", Trim$(oInvoice3.MATCH_ID))
                                                oSettleDraftNode3.setAttribute("RestAmountType", Trim$(oInvoice3.MyField))
                                                oTransactionNode2.appendChild(oSettleDraftNode3)
                                                oSettleDraftNode3.setAttribute("Amount", ConvertFromAmountToString(System.Math.Round(dNewAmount, 0), "", "."))
                                                ' i still points at the draft chosen above, so
                                                ' either that node is removed or its amount is
                                                ' reduced by dNewAmount. Example: a 30000 credit
                                                ' against drafts of 20000 and 50000 removes the
                                                ' first, then cuts the second to 40000 in the next
                                                ' round.
                                                If bTestit Then
                                                    oOtherSubNode = nodeListSettle.Item(i).parentNode.removeChild(nodeListSettle.Item(i))
                                                    oOtherSubNode = Nothing
                                                Else
                                                    oTransactionNode_Settle.attributes.getNamedItem("Amount").nodeValue = ConvertFromAmountToString(System.Math.Round(Val(oTransactionNode_Settle.attributes.getNamedItem("Amount").nodeValue) * 100, 0) + System.Math.Round(dNewAmount * -1, 0), vbNullString, ".")
                                                End If

                                                ' The Transaction total (negative) moves up by the
                                                ' offset amount and the BalanceAccount total moves
                                                ' down by it, reversing part of what the positive
                                                ' pass added.
                                                oTransactionNode.attributes.getNamedItem("Amount").nodeValue = ConvertFromAmountToString(System.Math.Round(Val(oTransactionNode.attributes.getNamedItem("Amount").nodeValue) * 100 + dNewAmount, 0), vbNullString, ".")

                                                oBalanceAccount_Header.attributes.getNamedItem("Amount").nodeValue = ConvertFromAmountToString(System.Math.Round(Val(oBalanceAccount_Header.attributes.getNamedItem("Amount").nodeValue) * 100 + dNewAmount * -1, 0), vbNullString, ".")

                                            Loop
                                        End If
                                    Next 'InvoiceLoop
                                    ' The payment is flagged as exported only after both the
                                    ' positive and the credit-note passes have finished without an
                                    ' error.
                                    oPayment.Exported = True
                                End If  ' if bx3 
                            Next 'PaymentLoop
                        End If
                    Next
                End If
            Next 'For Each oBabelFile In oBabelFiles
            ' Payment_ID was needed only to find Transactions while building, so it is removed
            ' from every Transaction before the document is written.
            oVouchersNodeList = Nothing
            oVouchersNodeList = oDocument.selectNodes("ImportData/ImportData.BalanceAccounts/List/BalanceAccount/BalanceAccount.Transactions/List/Transaction")

            For i = 0 To oVouchersNodeList.length - 1
                oVouchersNode = oVouchersNodeList.Item(i)
                oVouchersNode.removeAttribute("Payment_ID")
            Next

            ' At last; Save the file:
            oDocument.save(sFILE_Name)
            oPi = Nothing

        Catch ex As Exception

            ' The wrapping exception carries the function name, the original message, the payment
            ' being processed when the error occurred, and the output file name.
            Throw New Payment.PaymentException("Function: WriteXML_Gardavex" & vbCrLf & ex.Message, ex, oPayment, "", sFILE_Name)
        Finally
        End Try

        ' Reached only when no exception escaped, so the function returns True on every normal
        ' completion.
        WriteXML_Gardavex = True

    End Function
End Module
