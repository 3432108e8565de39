' Two readers that fill this Payment's fields from one XML record and add Invoice objects to its
' oInvoices collection. ReadSIXML takes a .NET XmlNode whose cbc/cac prefixes resolve through the
' given namespace manager. It sets amounts, names, dates and a pay code from the node, then adds
' one invoice whose number is cut from the reference text. ReadValrobexJDE_Basware_XML takes MSXML
' nodes and follows either a supplier (SU) or a general-ledger (GL) path, chosen by
' oCargo.PayType. Both share oFile, oProfile and oCargo with the invoices they create, and both
' end by calling CheckAccountNo when bProfileInUse is set, storing its result in iFilenameOut_ID.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Public Class Payment

    'Added (14.10.2009)

    ' added 21.10.2016

    ' Variables for XML - SELVIVEX
    ''' <summary>
    ''' Reads one payment node from the debt-collection settlement XML into this payment and creates
    ''' one invoice for it.
    ''' </summary>
    Private Function ReadSIXML(nodPayment As System.Xml.XmlNode, nsMgr As Xml.XmlNamespaceManager) As Boolean

        Dim oInvoice As Invoice
        Dim bx As Boolean

        Dim sLine As String
        Dim sReferenceText As String
        Dim sTempInvoiceNo As String
        Dim iPosOfReferenceText As Integer


        Dim nodX As System.Xml.XmlNode
        Dim nodXL As System.Xml.XmlNodeList
        Dim nodValue As System.Xml.XmlNode

        Dim oFreetext As Freetext
        Dim oFreetexts As Freetexts

        bx = False
        ReadSIXML = bx
        ' Keeps the source node on the payment in nodInfo for later use.
        nodInfo = nodPayment

        ' REF_Bank1
        sREF_Bank1 = GetInnerText(nodPayment, "cbc:ID", nsMgr)

        ' MON_TransferredAmount
        sLine = GetInnerText(nodPayment, "cbc:LineExtensionAmount", nsMgr)
        ' ConvertToAmount turns the LineExtensionAmount text into the invoice amount, and that one
        ' value then seeds every other amount field below.
        nMON_InvoiceAmount = ConvertToAmount(sLine, "", ".", True, False)
        ' SelectSingleNode returns Nothing when the element is absent, and GetNamedItem does the
        ' same for a missing currencyID, so either case raises a NullReferenceException here.
        sMON_InvoiceCurrency = nodPayment.SelectSingleNode("cbc:LineExtensionAmount", nsMgr).Attributes.GetNamedItem("currencyID").Value
        ' This layout has one amount and one currency, so transferred, account and originally paid
        ' amounts and currencies all copy the invoice values.
        nMON_TransferredAmount = nMON_InvoiceAmount    '21.10.2016
        nMON_AccountAmount = nMON_InvoiceAmount
        nMON_OriginallyPaidAmount = nMON_InvoiceAmount
        sMON_TransferCurrency = sMON_InvoiceCurrency '21.10.2016
        sMON_AccountCurrency = sMON_InvoiceCurrency
        sMON_OriginallyPaidCurrency = sMON_TransferCurrency

        ' E_Name / E_OrgNo
        sE_Name = GetInnerText(nodPayment, "cac:Item/cbc:Description", nsMgr)
        ' A description that starts with 11 digits holds the org number first: "12345678901 Name
        ' Here" gives OrgNo "12345678901" and name "Name Here". The text must be longer than 11,
        ' so a bare 11-digit value stays in sE_Name.
        If sE_Name IsNot Nothing Then
            If sE_Name.Length > 11 Then
                If vbIsNumeric(sE_Name.Substring(0, 11), "1234567890") = True Then
                    sE_OrgNo = sE_Name.Substring(0, 11)
                    sE_Name = sE_Name.Substring(11).Trim
                Else
                    ' Name does not start with OrgNo !!
                End If
            Else
            End If
        Else
        End If

        ' I_CustomerNo
        sLine = GetInnerText(nodPayment, "cac:Item/cac:SellersItemIdentification/cbc:ID", nsMgr)

        ' Each AdditionalItemProperty is a Name/Value pair. The loop dispatches on the Name node
        ' and reaches its Value through ParentNode. sLine now holds the seller item ID and keeps
        ' it until it becomes the invoice's CustomerNo.
        nodXL = nodPayment.SelectNodes("cac:Item/cac:AdditionalItemProperty/cbc:Name", nsMgr)
        ' The payment date comes from the cargo, not the XML. The value date defaults to it and is
        ' replaced only by a valid "BEHANDLET DATO" property.
        dDate_Payment = StringToDate(oCargo.DATE_Payment)
        dDATE_Value = dDate_Payment
        ' Cleared so that a payment with no "DERES REF" property gets no freetext and no invoice
        ' number.
        sReferenceText = ""
        For Each nodX In nodXL

            ' Option Compare Text already makes Select Case on strings case-insensitive, so
            ' ToUpper does not change which case matches.
            Select Case nodX.InnerText.ToUpper

                Case "AVGJØRELSE AV"
                    nodValue = nodX.ParentNode.SelectSingleNode("cbc:Value", nsMgr)
                    If Not nodValue Is Nothing Then
                        If Not EmptyString(nodValue.InnerText) Then
                            If nodValue.InnerText.Length = 10 Then
                                ' A 10-character value shaped dd.mm.yyyy is rearranged to yyyymmdd
                                ' for StringToDate. The characters at positions 2 and 5 are not
                                ' checked, and any other length leaves dDATE_Initiated unchanged.
                                dDATE_Initiated = StringToDate(nodValue.InnerText.Substring(6, 4) & nodValue.InnerText.Substring(3, 2) & nodValue.InnerText.Substring(0, 2))
                            End If
                        End If
                    End If

                Case "BEHANDLER"
                    nodValue = nodX.ParentNode.SelectSingleNode("cbc:Value", nsMgr)
                    If Not nodValue Is Nothing Then
                        If Not EmptyString(nodValue.InnerText) Then
                            ' The handler's text is stored in sI_Adr1; an empty value leaves the
                            ' field as it was.
                            sI_Adr1 = nodValue.InnerText
                        End If
                    End If


                Case "BEHANDLET"
                    ' The default is set as soon as the property appears, so an empty value, or
                    ' one of three characters or fewer, leaves "071".
                    sPayCode = "071" 'Set a default value
                    nodValue = nodX.ParentNode.SelectSingleNode("cbc:Value", nsMgr)
                    If Not nodValue Is Nothing Then
                        If Not EmptyString(nodValue.InnerText) Then
                            If nodValue.InnerText.Length > 3 Then
                                If vbIsNumeric(nodValue.InnerText.Substring(0, 3), "0123456789") Then
                                    ' Only the first three characters count. The listed codes
                                    ' collapse to "071", "302" becomes "301", and any other
                                    ' numeric prefix passes through. For example, "150 text" gives
                                    ' "150". A non-numeric prefix falls back to "071".
                                    Select Case nodValue.InnerText.Substring(0, 3)
                                        Case "071"
                                            sPayCode = "071"
                                        Case "072"
                                            sPayCode = "071"
                                        Case "080"
                                            sPayCode = "071"
                                        Case "090"
                                            sPayCode = "071"
                                        Case "101"
                                            sPayCode = "071"
                                        Case "102"
                                            sPayCode = "071"
                                        Case "104"
                                            sPayCode = "071"
                                        Case "131"
                                            sPayCode = "071"
                                        Case "132"
                                            sPayCode = "071"
                                        Case "302"
                                            sPayCode = "301"
                                        Case "601"
                                            sPayCode = "071"
                                        Case Else
                                            sPayCode = nodValue.InnerText.Substring(0, 3)
                                    End Select
                                Else
                                    sPayCode = "071"
                                End If
                            End If
                        End If
                    End If


                Case "BEHANDLET DATO"
                    nodValue = nodX.ParentNode.SelectSingleNode("cbc:Value", nsMgr)
                    If Not nodValue Is Nothing Then
                        If Not EmptyString(nodValue.InnerText) Then

                            If nodValue.InnerText.Length = 10 Then
                                ' The value has the same dd.mm.yyyy layout as above and overrides
                                ' the default value date set before the loop.
                                dDATE_Value = StringToDate(nodValue.InnerText.Substring(6, 4) & nodValue.InnerText.Substring(3, 2) & nodValue.InnerText.Substring(0, 2))
                            End If
                        End If
                    End If

                Case "DERES REF"
                    nodValue = nodX.ParentNode.SelectSingleNode("cbc:Value", nsMgr)
                    If Not nodValue Is Nothing Then
                        ' The reference is stored raw, even when empty; it is split into
                        ' invoice-number parts after the loop.
                        sReferenceText = nodValue.InnerText
                    End If


                Case "SAKSØKERS NAVN"
                    nodValue = nodX.ParentNode.SelectSingleNode("cbc:Value", nsMgr)
                    If Not nodValue Is Nothing Then
                        ' Unlike the description above, an 11-digit prefix on the plaintiff's name
                        ' goes to sE_Account, and the trimmed rest stays as the name.
                        sI_Name = nodValue.InnerText

                        If Not sI_Name Is Nothing Then
                            If sI_Name.Length > 11 Then
                                If vbIsNumeric(sI_Name.Substring(0, 11), "1234567890") = True Then
                                    sE_Account = sI_Name.Substring(0, 11)
                                    sI_Name = sI_Name.Substring(11).Trim
                                End If
                            End If
                        End If

                    End If

                Case Else
                    ' Any other property name changes nothing.
                    sI_Name = sI_Name

            End Select

        Next nodX

        ' Every payment in this layout is treated as domestic and booked to the fixed account
        ' "GARNOTO" before the export-account lookup.
        sPayType = "D"  ' Domestic
        I_Account = "GARNOTO"

        'Create one invoice object
        oInvoice = oInvoices.Add("")
        ' The invoice shares the payment's file, profile and cargo references, so later code
        ' reaching them through the invoice sees the same objects.
        oInvoice.objFile = oFile
        oInvoice.VB_Profile = oProfile
        oInvoice.Cargo = oCargo
        '20.04.2018
        oInvoice.ImportFormat = iImportFormat
        oInvoice.StatusCode = sStatusCode

        oInvoice.CustomerNo = sLine

        ' MyField2 keeps the whole reference, because sReferenceText is cut down below.
        oInvoice.MyField2 = sReferenceText

        ' With no reference, the invoice gets no freetext and its InvoiceNo is never set here.
        If Not EmptyString(sReferenceText) Then

            sTempInvoiceNo = ""

            ' Make one or more freetext lines
            oFreetexts = oInvoice.Freetexts
            ' A single freetext line carries the full, unsplit reference.
            oFreetext = oFreetexts.Add("")
            oFreetext.Text = sReferenceText

            ' Starting at 1 makes each length guard below require at least 3 characters before any
            ' split happens.
            iPosOfReferenceText = 1

            ' Separators are tried in the order '-', '/', ',' and space, and only the first kind
            ' found is used, split at its last occurrence. For example, "A/B-C" splits on '-' into
            ' "A/B" and "C", and "123-" leaves an empty invoice number.
            If sReferenceText.Contains("-") Then
                If sReferenceText.Length > iPosOfReferenceText + 1 Then
                    iPosOfReferenceText = sReferenceText.LastIndexOf("-")
                    sTempInvoiceNo = sReferenceText.Substring(0, iPosOfReferenceText).Trim
                    sReferenceText = sReferenceText.Substring(iPosOfReferenceText + 1).Trim
                End If
            ElseIf sReferenceText.Contains("/") Then
                If sReferenceText.Length > iPosOfReferenceText + 1 Then
                    iPosOfReferenceText = sReferenceText.LastIndexOf("/")
                    sTempInvoiceNo = sReferenceText.Substring(0, iPosOfReferenceText).Trim
                    sReferenceText = sReferenceText.Substring(iPosOfReferenceText + 1).Trim
                End If
            ElseIf sReferenceText.Contains(",") Then
                If sReferenceText.Length > iPosOfReferenceText + 1 Then
                    iPosOfReferenceText = sReferenceText.LastIndexOf(",")
                    sTempInvoiceNo = sReferenceText.Substring(0, iPosOfReferenceText).Trim
                    sReferenceText = sReferenceText.Substring(iPosOfReferenceText + 1).Trim
                End If
            ElseIf sReferenceText.Contains(" ") Then
                If sReferenceText.Length > iPosOfReferenceText + 1 Then
                    iPosOfReferenceText = sReferenceText.LastIndexOf(" ")
                    sTempInvoiceNo = sReferenceText.Substring(0, iPosOfReferenceText).Trim
                    sReferenceText = sReferenceText.Substring(iPosOfReferenceText + 1).Trim
                End If
            Else
                ' Only one reference/invoice on the payment
                sReferenceText = sReferenceText

            End If
            ' The invoice number is the part after the last separator, or the whole reference when
            ' there is no separator or the text is too short to split.
            oInvoice.InvoiceNo = sReferenceText
            oInvoice.MyField = sTempInvoiceNo 'Not used, but may be handy for debug

            If sTempInvoiceNo = "952226010" Or sTempInvoiceNo = "" Or sTempInvoiceNo = "948063603" Then
                ' do nothing
            Else
                sTempInvoiceNo = sTempInvoiceNo
            End If

        Else
            ' do nothing
        End If

        ' Added (14.10.2009)
        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
        ' The invoice carries the same amount as both invoice and transferred amount.
        oInvoice.MON_TransferredAmount = nMON_TransferredAmount

        ' Check to which accountno at bank we should export
        If bProfileInUse = True Then
            ' sREF_Own is not set in this function, so CheckAccountNo gets whatever value the
            ' payment already holds, together with the fixed account "GARNOTO".
            iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
        End If

    End Function

    ''' <summary>
    ''' Fills the payment from one MSXML invoice node, plus, on the GL path, one row node, and adds
    ''' one invoice. The XPath form child::*[name()='X'] matches children by qualified name, so
    ''' namespace URIs are ignored. Any failure, including an unsupported PayType, leaves as a
    ''' PaymentException.
    ''' </summary>
    Private Function ReadValrobexJDE_Basware_XML(ByVal nodInvoice As MSXML2.IXMLDOMNode, ByVal nodRow As MSXML2.IXMLDOMNode) As Boolean
        Dim oInvoice As Invoice
        Dim bx As Boolean
        Dim nodX As MSXML2.IXMLDOMNode
        Dim sTmp As String
        Dim lSversjon As Long
        Dim nSum As Double

        Try

            bx = False
            ReadValrobexJDE_Basware_XML = bx

            ' The Do loop runs its body exactly once because of the Exit Do at the end.
            Do
                ' The invoice is added before PayType is checked, so an unsupported record type
                ' still leaves a new invoice in oInvoices when the exception is thrown.
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile

                If oCargo.PayType = "SU" Then
                    ' Only supplier payments accepted for this type.
                    sPayType = "SU"

                    ' E_Account
                    nodX = nodInvoice.selectSingleNode("child::*[name()='SUPPLIER']")
                    If Not nodX Is Nothing Then
                        ' If the CODE attribute is missing, getNamedItem returns Nothing and
                        ' reading nodeTypedValue throws; the catch block turns that into a
                        ' PaymentException.
                        sE_Account = nodX.attributes.getNamedItem("CODE").nodeTypedValue
                    End If
                    nodX = nodInvoice.selectSingleNode("child::*[name()='COMPANY']")
                    If Not nodX Is Nothing Then
                        sI_Client = nodX.attributes.getNamedItem("CODE").nodeTypedValue
                    End If
                    ' Date_Payment
                    nodX = nodInvoice.selectSingleNode("child::*[name()='POSTINGDATE']")
                    If Not nodX Is Nothing Then
                        ' YEAR, MONTH and DAY are joined without padding, so yyyymmdd only results
                        ' when the XML already holds two-digit month and day values. A missing
                        ' part throws.
                        sTmp = nodX.selectSingleNode("child::*[name()='YEAR']").nodeTypedValue & nodX.selectSingleNode("child::*[name()='MONTH']").nodeTypedValue & nodX.selectSingleNode("child::*[name()='DAY']").nodeTypedValue
                        dDate_Payment = StringToDate(sTmp)
                    End If
                    ' ERA_Date
                    nodX = nodInvoice.selectSingleNode("child::*[name()='INVOICEDATE']")
                    If Not nodX Is Nothing Then
                        sTmp = nodX.selectSingleNode("child::*[name()='YEAR']").nodeTypedValue & nodX.selectSingleNode("child::*[name()='MONTH']").nodeTypedValue & nodX.selectSingleNode("child::*[name()='DAY']").nodeTypedValue
                        dERA_Date = StringToDate(sTmp)
                    End If
                    ' Invoicenr
                    nodX = nodInvoice.selectSingleNode("child::*[name()='INVOICENUM']")
                    If Not nodX Is Nothing Then
                        oInvoice.InvoiceNo = nodInvoice.selectSingleNode("child::*[name()='INVOICENUM']").nodeTypedValue
                    End If
                    ' MON_InvoiceAmount
                    nodX = nodInvoice.selectSingleNode("child::*[name()='INVOICESUM']")
                    If Not nodX Is Nothing Then
                        ' in øre, no decimals
                        nMON_InvoiceAmount = Val(nodInvoice.selectSingleNode("child::*[name()='INVOICESUM']").nodeTypedValue) * 100
                    End If
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                    oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                    ' REF_Own
                    nodX = nodInvoice.selectSingleNode("child::*[name()='ROWS']")
                    ' Only the first ROW under ROWS is read for the reconciliation reference, and
                    ' a missing ROWS or ROW makes the next line throw.
                    nodX = nodX.selectSingleNode("child::*[name()='ROW']")
                    If Not nodX.selectSingleNode("child::*[name()='AVSTEMMING']") Is Nothing Then
                        sREF_Own = nodX.selectSingleNode("child::*[name()='AVSTEMMING']").nodeTypedValue
                    End If
                    'MON_InvoiceCurrency
                    nodX = nodInvoice.selectSingleNode("child::*[name()='CURRENCY']")
                    If Not nodX Is Nothing Then
                        sMON_InvoiceCurrency = nodX.attributes.getNamedItem("CODE").nodeTypedValue
                    End If
                    ' The currency field keeps any earlier value when CURRENCY is absent; NOK is
                    ' used only when it is still empty.
                    If sMON_InvoiceCurrency = "" Then
                        sMON_InvoiceCurrency = "NOK"
                    End If
                    ' VoucherNum
                    nodX = nodInvoice.selectSingleNode("child::*[name()='VOUCHERNUM']")
                    If Not nodX Is Nothing Then
                        sVoucherNo = nodInvoice.selectSingleNode("child::*[name()='VOUCHERNUM']").nodeTypedValue
                    End If
                    'Date_Value
                    nodX = nodInvoice.selectSingleNode("child::*[name()='DUEDATE']")
                    If Not nodX Is Nothing Then
                        sTmp = nodX.selectSingleNode("child::*[name()='YEAR']").nodeTypedValue & nodX.selectSingleNode("child::*[name()='MONTH']").nodeTypedValue & nodX.selectSingleNode("child::*[name()='DAY']").nodeTypedValue
                        dDATE_Value = StringToDate(sTmp)
                    End If
                    ' REF_EndToEnd
                    nodX = nodInvoice.selectSingleNode("child::*[name()='REFERENCENUMBER']")
                    If Not nodX Is Nothing Then
                        sREF_EndToEnd = nodInvoice.selectSingleNode("child::*[name()='REFERENCENUMBER']").nodeTypedValue
                    End If
                ElseIf oCargo.PayType = "GL" Then
                    ' Only GL payments
                    sPayType = "GL"
                    ' I_CustomerCode
                    nodX = nodInvoice.selectSingleNode("child::*[name()='COMPANY']")
                    If Not nodX Is Nothing Then
                        sI_Client = nodX.attributes.getNamedItem("CODE").nodeTypedValue
                    End If
                    ' Invoicenr
                    nodX = nodInvoice.selectSingleNode("child::*[name()='INVOICENUM']")
                    If Not nodX Is Nothing Then
                        oInvoice.InvoiceNo = nodInvoice.selectSingleNode("child::*[name()='INVOICENUM']").nodeTypedValue
                    End If
                    ' Row-level fields are read only when a row with content is given. Inside this
                    ' block ACCOUNT, GROSSVALUE, COSTCENTRE and COMMENT must exist or a call on
                    ' Nothing throws; the other row elements are optional.
                    If Not nodRow Is Nothing AndAlso Not nodRow.firstChild Is Nothing Then
                        ' E_Account
                        sE_Account = nodRow.selectSingleNode("child::*[name()='ACCOUNT']").nodeTypedValue
                        If Not nodRow.selectSingleNode("child::*[name()='UNDERKONTO']") Is Nothing Then
                            If nodRow.selectSingleNode("child::*[name()='UNDERKONTO']").nodeTypedValue <> "" Then
                                ' A non-empty sub-account is appended after '+', so "4000" and
                                ' "12" give "4000+12".
                                sE_Account = sE_Account + "+" & nodRow.selectSingleNode("child::*[name()='UNDERKONTO']").nodeTypedValue
                            End If
                        End If

                        ' MON_InvoiceAmount
                        ' in øre, no decimals
                        nMON_InvoiceAmount = Val(nodRow.selectSingleNode("child::*[name()='GROSSVALUE']").nodeTypedValue) * 100
                        ' The GL amount comes from the row's GROSSVALUE, not from the invoice
                        ' node, and is copied to both invoice amounts.
                        nMON_TransferredAmount = nMON_InvoiceAmount    ' 03.12.2013
                        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                        oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                        ' E_AccountSuffix (Underregnskap)
                        If Not nodRow.selectSingleNode("child::*[name()='UNDERREGNSKAP']") Is Nothing Then
                            sE_AccountSuffix = nodRow.selectSingleNode("child::*[name()='UNDERREGNSKAP']").nodeTypedValue
                        End If
                        ' E_AccountPrefix (Costcentre)
                        sE_AccountPrefix = nodRow.selectSingleNode("child::*[name()='COSTCENTRE']").nodeTypedValue


                        ' REF_OWN
                        If Not nodRow.selectSingleNode("child::*[name()='AVSTEMMING']") Is Nothing Then
                            sREF_Own = nodRow.selectSingleNode("child::*[name()='AVSTEMMING']").nodeTypedValue
                        End If
                        ' REF_EndToEnd
                        sREF_EndToEnd = nodRow.selectSingleNode("child::*[name()='COMMENT']").nodeTypedValue
                    End If
                    ' VoucherNum
                    nodX = nodInvoice.selectSingleNode("child::*[name()='VOUCHERNUM']")
                    If Not nodX Is Nothing Then
                        sVoucherNo = nodInvoice.selectSingleNode("child::*[name()='VOUCHERNUM']").nodeTypedValue
                    End If
                    'VoucherType
                    If Not nodRow.selectSingleNode("child::*[name()='URTYPE']") Is Nothing Then
                        sVoucherType = nodRow.selectSingleNode("child::*[name()='URTYPE']").nodeTypedValue
                    End If
                    ' Project (E_OrgNo)
                    If Not nodRow.selectSingleNode("child::*[name()='PROJECT']") Is Nothing Then
                        sE_OrgNo = nodRow.selectSingleNode("child::*[name()='PROJECT']").nodeTypedValue
                    End If
                    ' An 8-character account gets '+' after its fifth character, so "12345678"
                    ' becomes "12345+678". An account already joined with a sub-account rarely has
                    ' length 8 and is left as it is.
                    If Len(Trim(sE_Account)) = 8 Then
                        sE_Account = Left(sE_Account, 5) & "+" & Mid(sE_Account, 6, 3)
                    End If
                    ' The cost centre, or the company code when there is none, is put in front.
                    ' COSTCENTRE "100" with account "12345+678" gives "100+12345+678".
                    If EmptyString(sE_AccountPrefix) Then
                        sE_Account = sI_Client & "+" & sE_Account
                    Else
                        sE_Account = sE_AccountPrefix & "+" & sE_Account
                    End If
                    ' With no AVSTEMMING value, the invoice number becomes the reconciliation
                    ' reference passed to CheckAccountNo.
                    If EmptyString(sREF_Own) Then
                        sREF_Own = oInvoice.InvoiceNo
                    End If
                    ' Left truncates the end-to-end reference to at most 30 characters and leaves
                    ' shorter text unchanged.
                    sREF_EndToEnd = Left(sREF_EndToEnd, 30)
                Else
                    ' Wrong recordtype, not accepted
                    Throw New System.Exception("Function: ReadValrobexJDE_Basware_Payment" & vbCrLf & "Feil recordtype")
                End If

                ' Check on which accountno we should export
                sI_Account = "1"
                ' Both branches reach this lookup with the constant account "1" and the reference
                ' set above.
                If bProfileInUse = True Then
                    iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
                End If
                Exit Do
            Loop

        Catch ex As Exception
            If Not nodInvoice Is Nothing Then
                nodInvoice = Nothing
            End If

            ' Every failure, including the record-type exception thrown in this method, is wrapped
            ' with this payment and the imported filename so the caller gets one exception type.
            Throw New PaymentException(ex.Message, ex, Me, "", FilenameImported(""))

        End Try

    End Function

End Class
