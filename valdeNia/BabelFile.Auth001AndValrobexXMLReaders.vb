' Imports several inbound file formats into this BabelFile's batch hierarchy: an ISO 20022
' auth.001 information request, Basware and Xledger XML exports, and line-based Excel, DTAUS,
' ShipNet and CitiDirect files. Each reader loads or reads from sFilenameIn or oFile, fills the
' file-level header fields, and creates batches through oBatches.Add, copying oFile, oProfile,
' iImportFormat and sStatusCode onto each batch. Most readers hand the payload to a Batch import
' method and then roll totals up with AddInvoiceAmountOnBabelFile, sometimes also
' AddTransferredAmountOnBabelFile. Option Compare Text makes every string equality below
' case-insensitive, including the tests for "SOSE", "ERROR", "GK" and "THE_END".
Option Compare Text

Partial Public Class BabelFile

    'Used to handle multiple linebuffers - old VB6 replacement - Optimizing / Multilining

    Private Function ReadAuth001() As Boolean
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim oMyDom As System.Xml.XmlDocument
        Dim oNode As System.Xml.XmlNode
        Dim oNodeRoot As System.Xml.XmlNode
        Dim oNodeTrans As System.Xml.XmlNode
        Dim oNodes As System.Xml.XmlNode
        Dim oSubNode As System.Xml.XmlNode
        Dim oNodeList As System.Xml.XmlNodeList
        Dim oNSManager As System.Xml.XmlNamespaceManager
        Dim sCreDate As String
        Dim sMySQL As String
        Dim nPos As Long
        Dim bReturnValue As Boolean
        Dim bResetBreaks As Boolean

        nPos = 0
        bReturnValue = True
        bResetBreaks = False

        'Setting up the NameSpace for use on the XML-file
        oMyDom = New System.Xml.XmlDocument
        ' Load throws if the file is missing or is not well-formed XML, and this function has no
        ' Try block, so that exception reaches the caller unwrapped.
        oMyDom.Load(sFilenameIn)
        ' Keeps the parsed document on a class field, so it stays reachable after the local oMyDom
        ' is set to Nothing at the end.
        oGenericXML = oMyDom

        oNodeRoot = oMyDom.DocumentElement
        oNSManager = New System.Xml.XmlNamespaceManager(oMyDom.NameTable)
        ' XPath 1.0 needs a prefix for namespaced elements, so n1 is bound to whatever namespace
        ' the root element uses, and the root matches whatever its namespace is.
        oNSManager.AddNamespace("n1", oMyDom.DocumentElement.NamespaceURI)
        oNSManager.AddNamespace("n2", "urn:iso:std:iso:20022:tech:xsd:head.001.001.02")
        oNSManager.AddNamespace("n3", "urn:iso:std:iso:20022:tech:xsd:auth.001.001.01")

        ' Selects the business application header under the root Message element. The header
        ' fields below are read relative to this node.
        oNode = oMyDom.SelectSingleNode("n1:Message/n2:AppHdr", oNSManager)

        'Importing the header-part of the file
        sVersion = GetInnerText(oNode, "n2:Fr/n2:OrgId/n2:Nm", oNSManager)
        ' The From organisation name goes to sVersion, its contact name to the sender, the contact
        ' job title to sERPSystem, and the business message identifier to the receiver.
        sIDENT_Sender = GetInnerText(oNode, "n2:Fr/n2:OrgId/n2:CtctDtls/n2:Nm", oNSManager)
        sERPSystem = GetInnerText(oNode, "n2:Fr/n2:OrgId/n2:CtctDtls/n2:JobTitl", oNSManager)
        sIDENT_Receiver = GetInnerText(oNode, "n2:BizMsgIdr", oNSManager)

        sCreDate = GetInnerText(oNode, "n2:CreDt", oNSManager)
        ' The raw creation timestamp string is also kept as the EDI message number.
        sEDI_MessageNo = sCreDate
        If Not EmptyString(sCreDate) Then
            ' Takes characters 1-4, 6-7 and 9-10 of an ISO-style "YYYY-MM-DD..." value, giving
            ' "YYYYMMDD" for StringToDate.
            dDATE_Production = StringToDate(Left$(sCreDate, 4) & Mid$(sCreDate, 6, 2) & Mid$(sCreDate, 9, 2))
        Else
            ' With no creation date, today is used. DateSerial drops the time-of-day part of Now.
            dDATE_Production = DateSerial(Year(Now), Month(Now), Microsoft.VisualBasic.DateAndTime.Day(Now))
        End If

        'Payment_Requests
        oNode = oMyDom.SelectSingleNode("n1:Message/n3:Document/n3:InfReqOpng", oNSManager)

        ' The investigation ID becomes the file ID. It is reused below as the invoice number and
        ' the match ID.
        sFile_ID = GetInnerText(oNode, "n3:InvstgtnId", oNSManager)
        sStatusCode = "00"
        ' The whole auth.001 request maps to exactly one batch holding one payment with one
        ' invoice.
        oBatch = oBatches.Add()
        oBatch.objFile = oFile 'Refererer til det opprinnelige filobjektet
        oBatch.VB_Profile = oProfile
        oBatch.Cargo = oCargo
        oBatch.StatusCode = sStatusCode
        oBatch.ImportFormat = iImportFormat

        oPayment = oBatch.Payments.Add()
        oPayment.objFile = oFile 'Refererer til det opprinnelige filobjektet
        ' Payments and invoices get the profile only when bProfileInUse, while the batch above
        ' always gets it.
        If bProfileInUse Then
            oPayment.VB_Profile = oProfile
        End If
        oPayment.VB_ProfileInUse = bProfileInUse
        oPayment.Cargo = oCargo
        oPayment.ImportFormat = iImportFormat
        oPayment.StatusCode = sStatusCode

        'The date is set to the production date because
        '  the date is not provided in the auth.001 file, but must have a value
        oPayment.DATE_Payment = DateToString(dDATE_Production)
        oPayment.PayType = "D"
        ' Reads InvstgtnId from the XML again rather than reusing sFile_ID. The value is the same.
        oPayment.MATCH_InvoiceMatchID = GetInnerText(oNode, "n3:InvstgtnId", oNSManager)

        'See comments in the format-file
        oPayment.MON_InvoiceCurrency = "SEK"
        oPayment.MON_TransferCurrency = "SEK"

        ' The single invoice carries the request identifiers: InvstgtnId as InvoiceNo and the
        ' legal mandate paragraph as REF_Bank.
        oInvoice = oPayment.Invoices.Add()
        If bProfileInUse Then
            oInvoice.VB_Profile = oProfile
        End If
        oInvoice.Cargo = oCargo
        oInvoice.ImportFormat = iImportFormat
        oInvoice.StatusCode = sStatusCode

        oInvoice.InvoiceNo = sFile_ID
        oInvoice.REF_Bank = GetInnerText(oNode, "n3:LglMndtBsis/n3:Prgrph", oNSManager)

        'Compensating for a max 40 pos freetext with 140 pos specification
        sMySQL = GetInnerText(oNode, "n3:LglMndtBsis/n3:Dsclmr", oNSManager)
        ' Tabs are removed and CR+LF pairs become single spaces. A lone LF or CR is left as it is.
        sMySQL = sMySQL.Replace(vbTab, "")
        sMySQL = sMySQL.Replace(vbCrLf, " ")
        ' Splits the disclaimer into 40-character freetext lines. For example, a 95-character text
        ' gives chunks of 40, 40 and 15.
        Do While True
            oFreetext = oInvoice.Freetexts.Add()
            oFreetext.Text = Left$(sMySQL, 40)
            sMySQL = Mid$(sMySQL, 41)
            ' The test runs after the Add, so an empty disclaimer still produces one Freetext with
            ' empty text.
            If Len(sMySQL) = 0 Then
                Exit Do
            End If
        Loop

        sMySQL = GetInnerText(oNode, "n3:InvstgtnPrd/n3:DtTm/n3:FrDtTm", oNSManager)
        ' The investigation period's from and to timestamps become the batch balance dates in
        ' YYYYMMDD form, using the same slicing as the creation date. There is no empty check, so
        ' a missing value yields an empty string.
        oBatch.DATE_BalanceIN = Left$(sMySQL, 4) & Mid$(sMySQL, 6, 2) & Mid$(sMySQL, 9, 2)
        sMySQL = GetInnerText(oNode, "n3:InvstgtnPrd/n3:DtTm/n3:ToDtTm", oNSManager)
        oBatch.DATE_BalanceOUT = Left$(sMySQL, 4) & Mid$(sMySQL, 6, 2) & Mid$(sMySQL, 9, 2)

        ' The search criteria block is optional. Without it, no account, customer data or output
        ' file ID is set on the payment.
        oNodeTrans = oNode.SelectSingleNode("n3:SchCrit", oNSManager)
        If Not oNodeTrans Is Nothing Then
            oNodes = oNodeTrans.SelectSingleNode("n3:Acct", oNSManager)
            If Not oNodes Is Nothing Then
                ' The IBAN is preferred. The Othr/Id account identifier is used only when the IBAN
                ' is empty.
                oPayment.E_Account = GetInnerText(oNodes, "n3:Id/n3:Id/n3:IBAN", oNSManager) 'Internasjonelt
                If EmptyString(oPayment.E_Account) Then
                    oPayment.E_Account = GetInnerText(oNodes, "n3:Id/n3:Id/n3:Othr/n3:Id", oNSManager) 'Nasjonalt
                End If
                ' These three values can be overwritten further down by the CstmrId/AuthrtyReq
                ' values when a PrvtId block is present.
                oPayment.PayCode = GetInnerText(oNodes, "n3:InvstgtdPties/n3:Cd", oNSManager)
                oPayment.VoucherType = GetInnerText(oNodes, "n3:AuthrtyReqTp/n3:MsgNmId", oNSManager)
                oPayment.VoucherNo = GetInnerText(oNodes, "n3:AuthrtyReqTp/n3:MsgNm", oNSManager)
            End If
            oNodes = oNodeTrans.SelectSingleNode("n3:CstmrId", oNSManager)
            If Not oNodes Is Nothing Then
                oPayment.E_Name = GetInnerText(oNodes, "n3:Pty/n3:Nm", oNSManager)
                oNodes = oNodes.SelectSingleNode("n3:Pty/n3:Id/n3:PrvtId", oNSManager)
                If Not oNodes Is Nothing Then
                    ' Birth data is optional. The birth date becomes DATE_Initiated in YYYYMMDD
                    ' form, and the birth city and country go into the address and country code
                    ' fields.
                    oSubNode = oNodes.SelectSingleNode("n3:DtAndPlcOfBirth", oNSManager)
                    If Not oSubNode Is Nothing Then
                        sMySQL = GetInnerText(oSubNode, "n3:BirthDt", oNSManager)
                        If Not EmptyString(sMySQL) Then
                            sMySQL = Left$(sMySQL, 4) & Mid$(sMySQL, 6, 2) & Mid$(sMySQL, 9, 2)
                            oPayment.DATE_Initiated = sMySQL
                        End If
                        oPayment.E_Adr1 = GetInnerText(oSubNode, "n3:CityOfBirth", oNSManager)
                        oPayment.E_CountryCode = GetInnerText(oSubNode, "n3:CtryOfBirth", oNSManager)
                    End If
                    oSubNode = oNodes.SelectSingleNode("n3:Othr", oNSManager)
                    If Not oSubNode Is Nothing Then
                        oPayment.E_AccountType = GetInnerText(oSubNode, "n3:SchmeNm/n3:Cd", oNSManager)
                        ' The scheme code decides where the identifier goes: "SOSE" in any letter
                        ' case fills the social security number, and any other code, including an
                        ' empty one, fills the organisation number.
                        If oPayment.E_AccountType = "SOSE" Then
                            oPayment.e_Social_Security_Number = GetInnerText(oSubNode, "n3:Id", oNSManager)
                        Else
                            oPayment.e_OrgNo = GetInnerText(oSubNode, "n3:Id", oNSManager)
                        End If
                    End If
                    ' Reached only when PrvtId exists. The authority request values replace the
                    ' VoucherType, VoucherNo and PayCode taken from Acct.
                    oNodes = oNodeTrans.SelectSingleNode("n3:CstmrId/n3:AuthrtyReq", oNSManager)
                    oPayment.VoucherType = GetInnerText(oNodes, "n3:Tp/n3:MsgNmId", oNSManager)
                    oPayment.VoucherNo = GetInnerText(oNodes, "n3:Tp/n3:MsgNm", oNSManager)
                    oPayment.PayCode = GetInnerText(oNodes, "n3:InvstgtdRoles/n3:Cd", oNSManager)
                End If
            End If
            ' No debit account is read from the file in this method, so an empty I_Account is
            ' given this fixed value before the output file ID is looked up.
            If (oPayment.I_Account = "") Then
                oPayment.I_Account = "123456789"
            End If
            ' The output file ID is derived from the debit account through CheckAccountNo and the
            ' profile.
            oPayment.VB_FilenameOut_ID = CheckAccountNo(oPayment.I_Account, "", oProfile, False)
        End If

        ' Releases the local node and document references. oGenericXML still holds the document.
        If Not oNode Is Nothing Then oNode = Nothing
        If Not oNodeTrans Is Nothing Then oNodeTrans = Nothing
        If Not oNodes Is Nothing Then oNodes = Nothing
        If Not oNodeRoot Is Nothing Then oNodeRoot = Nothing
        If Not oNSManager Is Nothing Then oNSManager = Nothing
        If Not oNodeList Is Nothing Then oNodeList = Nothing
        If Not oMyDom Is Nothing Then oMyDom = Nothing
        ' bReturnValue is never changed after its initial True, so failures surface only as
        ' exceptions.
        ReadAuth001 = bReturnValue

    End Function

    Private Function ReadValrobexJDE_Basware_XML() As Boolean
        Dim oBatch As Batch
        ' Uses the MSXML 4.0 COM DOM instead of System.Xml.
        Dim oMyDom As MSXML2.DOMDocument40 = New MSXML2.DOMDocument40
        Dim oNode As MSXML2.IXMLDOMNode = Nothing
        Dim nPos As Long
        Dim bReturnValue As Boolean

        nPos = 0
        bReturnValue = True
        Try
            Dim loadSuccess As Boolean = False
            ' Synchronous load means load returns only after parsing ends, so its result can be
            ' checked at once. External entities and DTDs are not resolved.
            oMyDom.async = False
            oMyDom.resolveExternals = False
            ' MSXML reports a failed load through the return value and parseError instead of
            ' throwing, so the reason is raised here by hand and is then wrapped by the Catch.
            loadSuccess = oMyDom.load(sFilenameIn)
            If Not loadSuccess Then
                Throw New Exception(oMyDom.parseError.reason)
            End If
            ' Matches the root element by qualified name INV. A default namespace does not stop
            ' the match, but a prefixed root such as x:INV would not match.
            oNode = oMyDom.selectSingleNode("child:: *[name()='INV']")


            ' If the root is not INV, no batch is created and the function returns True with
            ' nothing imported.
            If oNode IsNot Nothing Then
                sStatusCode = "00"
                oBatch = oBatches.Add()
                oBatch.objFile = oFile 'Refererer til det opprinnelige filobjektet
                oBatch.VB_Profile = oProfile
                oBatch.Cargo = oCargo
                oBatch.StatusCode = sStatusCode
                oBatch.ImportFormat = iImportFormat
                ' The whole INV element is parsed by the batch. Its result becomes this function's
                ' return value.
                bReturnValue = oBatch.ImportValrobexJDE_Basware_XML(oNode)
                ' Totals are rolled up only after the batch has finished importing its payments.
                AddInvoiceAmountOnBabelFile()
                AddTransferredAmountOnBabelFile()
            End If

            If Not oNode Is Nothing Then oNode = Nothing
            If Not oMyDom Is Nothing Then oMyDom = Nothing

            ReadValrobexJDE_Basware_XML = bReturnValue
        Catch ex As Exception
            If oNode IsNot Nothing Then
                oNode = Nothing
            End If

            If oMyDom IsNot Nothing Then
                oMyDom = Nothing
            End If

            ' Adds the function name and the input file name to the message. The original
            ' exception is not attached as an inner exception, so its type and stack trace are
            ' lost.
            Throw New Exception("Function: ReadValrobexJDE_Basware_XML" & vbCrLf & ex.Message &
                                vbCrLf & vbCrLf & "Filnavn: " & vbCrLf & sFilenameIn)
        End Try


    End Function
    Private Function ReadValrobexJDE_Basware_GL02_XML() As Boolean
        Dim oBatch As Batch
        Dim oMyDom As System.Xml.XmlDocument = New System.Xml.XmlDocument
        Dim oNode As System.Xml.XmlNode = Nothing
        Dim nPos As Long
        Dim bReturnValue As Boolean

        nPos = 0
        bReturnValue = True
        Try
            Dim loadSuccess As Boolean = False
            ' System.Xml's Load throws on malformed input, so no parse-error check is needed here,
            ' unlike the MSXML reader.
            oMyDom.Load(sFilenameIn)
            ' Selects the root only when it is named INV. Otherwise the function returns True
            ' without adding a batch.
            oNode = oMyDom.SelectSingleNode("child::*[name()='INV']")

            If oNode IsNot Nothing Then
                sStatusCode = "00"
                oBatch = oBatches.Add()
                oBatch.objFile = oFile 'Refererer til det opprinnelige filobjektet
                oBatch.VB_Profile = oProfile
                oBatch.Cargo = oCargo
                oBatch.StatusCode = sStatusCode
                oBatch.ImportFormat = iImportFormat
                ' Same flow as the MSXML reader, but the GL02 variant of the batch parser receives
                ' the System.Xml node.
                bReturnValue = oBatch.ImportValrobexJDE_Basware_GL02_XML(oNode)
                AddInvoiceAmountOnBabelFile()
                AddTransferredAmountOnBabelFile()
            End If

            If Not oNode Is Nothing Then oNode = Nothing
            If Not oMyDom Is Nothing Then oMyDom = Nothing

            ReadValrobexJDE_Basware_GL02_XML = bReturnValue
        Catch ex As Exception

            If Not oNode Is Nothing Then
                oNode = Nothing
            End If

            If Not oMyDom Is Nothing Then
                oMyDom = Nothing
            End If

            Throw New Exception("Function: ReadValrobexJDE_Basware_GL02_XML" & vbCrLf & ex.Message &
                                vbCrLf & vbCrLf & "Filnavn: " & vbCrLf & sFilenameIn)
        End Try


    End Function
    Private Function ReadValrobexJDE_Xledger_Accounts_XML() As Boolean
        Dim oBatch As Batch
        Dim oMyDom As System.Xml.XmlDocument = New System.Xml.XmlDocument
        Dim oNode As System.Xml.XmlNode = Nothing
        Dim oNodes As System.Xml.XmlNodeList = Nothing
        Dim nPos As Long
        Dim bReturnValue As Boolean

        nPos = 0
        bReturnValue = True
        Try
            Dim loadSuccess As Boolean = False
            oMyDom.Load(sFilenameIn)
            ' Expects an ObjectValues root. If the root has another name, oNode is Nothing, the
            ' next call throws, and the Catch wraps that error.
            oNode = oMyDom.SelectSingleNode("child::*[name()='ObjectValues']")
            ' SelectNodes returns an empty list rather than Nothing when no ObjectValue child
            ' exists, so the batch below is created even for an empty export.
            oNodes = oNode.SelectNodes("child::*[name()='ObjectValue']")

            If Not oNodes Is Nothing Then
                sStatusCode = "00"
                oBatch = oBatches.Add()
                oBatch.objFile = oFile 'Refererer til det opprinnelige filobjektet
                oBatch.VB_Profile = oProfile
                oBatch.Cargo = oCargo
                oBatch.StatusCode = sStatusCode
                oBatch.ImportFormat = iImportFormat
                ' The batch receives the full list of ObjectValue elements and imports them
                ' itself.
                bReturnValue = oBatch.ImportValrobexJDE_Xledger_Accounts_XML(oNodes)
                AddInvoiceAmountOnBabelFile()
                AddTransferredAmountOnBabelFile()
            End If

            If Not oNode Is Nothing Then oNode = Nothing
            If Not oMyDom Is Nothing Then oMyDom = Nothing

            ReadValrobexJDE_Xledger_Accounts_XML = bReturnValue
        Catch ex As Exception

            If Not oNodes Is Nothing Then
                oNodes = Nothing
            End If

            If Not oMyDom Is Nothing Then
                oMyDom = Nothing
            End If

            ' Wraps the error with this function's name and the file name, as the other XML
            ' readers do.
            Throw New Exception("Function: ReadValrobexJDE_Xledger_Accounts_XML" & vbCrLf & ex.Message &
                                vbCrLf & vbCrLf & "Filnavn: " & vbCrLf & sFilenameIn)
        End Try


    End Function
    Private Function ReadValrobexJDE_Xledger_Costcenters_XML() As Boolean
        Dim oBatch As Batch
        Dim oMyDom As System.Xml.XmlDocument = New System.Xml.XmlDocument
        Dim oNode As System.Xml.XmlNode = Nothing
        Dim oNodes As System.Xml.XmlNodeList = Nothing
        Dim nPos As Long
        Dim bReturnValue As Boolean

        nPos = 0
        bReturnValue = True
        Try
            Dim loadSuccess As Boolean = False
            oMyDom.Load(sFilenameIn)
            ' Same ObjectValues/ObjectValue layout as the accounts reader. Only the batch import
            ' method differs.
            oNode = oMyDom.SelectSingleNode("child::*[name()='ObjectValues']")
            oNodes = oNode.SelectNodes("child::*[name()='ObjectValue']")

            If Not oNodes Is Nothing Then
                sStatusCode = "00"
                oBatch = oBatches.Add()
                oBatch.objFile = oFile 'Refererer til det opprinnelige filobjektet
                oBatch.VB_Profile = oProfile
                oBatch.Cargo = oCargo
                oBatch.StatusCode = sStatusCode
                oBatch.ImportFormat = iImportFormat
                ' The cost-centre list is parsed by the batch's own import method.
                bReturnValue = oBatch.ImportValrobexJDE_Xledger_Costcenters_XML(oNodes)
                AddInvoiceAmountOnBabelFile()
                AddTransferredAmountOnBabelFile()
            End If

            If Not oNode Is Nothing Then oNode = Nothing
            If Not oMyDom Is Nothing Then oMyDom = Nothing

            ReadValrobexJDE_Xledger_Costcenters_XML = bReturnValue
        Catch ex As Exception

            If Not oNodes Is Nothing Then
                oNodes = Nothing
            End If

            If Not oMyDom Is Nothing Then
                oMyDom = Nothing
            End If

            Throw New Exception("Function: ReadValrobexJDE_Xledger_Costcenters_XML" & vbCrLf & ex.Message &
                                vbCrLf & vbCrLf & "Filnavn: " & vbCrLf & sFilenameIn)
        End Try


    End Function
    Private Function ReadValrobexJDE_Xledger_Underregnskap_XML() As Boolean
        Dim oBatch As Batch
        Dim oMyDom As System.Xml.XmlDocument = New System.Xml.XmlDocument
        Dim oNode As System.Xml.XmlNode = Nothing
        Dim oNodes As System.Xml.XmlNodeList = Nothing
        Dim nPos As Long
        Dim bReturnValue As Boolean

        nPos = 0
        bReturnValue = True
        Try
            Dim loadSuccess As Boolean = False
            oMyDom.Load(sFilenameIn)
            ' Same ObjectValues/ObjectValue layout again, handed to the Underregnskap batch
            ' parser.
            oNode = oMyDom.SelectSingleNode("child::*[name()='ObjectValues']")
            oNodes = oNode.SelectNodes("child::*[name()='ObjectValue']")

            If Not oNodes Is Nothing Then
                sStatusCode = "00"
                oBatch = oBatches.Add()
                oBatch.objFile = oFile 'Refererer til det opprinnelige filobjektet
                oBatch.VB_Profile = oProfile
                oBatch.Cargo = oCargo
                oBatch.StatusCode = sStatusCode
                oBatch.ImportFormat = iImportFormat
                bReturnValue = oBatch.ImportValrobexJDE_Xledger_Underregnskap_XML(oNodes)
                AddInvoiceAmountOnBabelFile()
                AddTransferredAmountOnBabelFile()
            End If

            If Not oNode Is Nothing Then oNode = Nothing
            If Not oMyDom Is Nothing Then oMyDom = Nothing

            ReadValrobexJDE_Xledger_Underregnskap_XML = bReturnValue
        Catch ex As Exception

            If Not oNode Is Nothing Then
                oNode = Nothing
            End If

            If Not oMyDom Is Nothing Then
                oMyDom = Nothing
            End If

            Throw New Exception("Function: ReadValrobexJDE_Xledger_Underregnskap_XML" & vbCrLf & ex.Message &
                                vbCrLf & vbCrLf & "Filnavn: " & vbCrLf & sFilenameIn)
        End Try


    End Function
    Private Function ReadValrobexJDE_Xledger_Suppliers_XML() As Boolean
        Dim oBatch As Batch
        Dim oMyDom As System.Xml.XmlDocument = New System.Xml.XmlDocument
        Dim oNode As System.Xml.XmlNode = Nothing
        Dim oNodes As System.Xml.XmlNodeList = Nothing
        Dim nPos As Long
        Dim bReturnValue As Boolean

        nPos = 0
        bReturnValue = True
        Try
            Dim loadSuccess As Boolean = False
            oMyDom.Load(sFilenameIn)
            ' The root must be named Suppliers. The list holds its direct children that are also
            ' named Suppliers.
            oNode = oMyDom.SelectSingleNode("child::*[name()='Suppliers']")
            oNodes = oNode.SelectNodes("child::*[name()='Suppliers']")

            ' Unlike the other Xledger readers, the guard tests the root node and not the node
            ' list.
            If Not oNode Is Nothing Then
                sStatusCode = "00"
                oBatch = oBatches.Add()
                oBatch.objFile = oFile 'Refererer til det opprinnelige filobjektet
                oBatch.VB_Profile = oProfile
                oBatch.Cargo = oCargo
                oBatch.StatusCode = sStatusCode
                oBatch.ImportFormat = iImportFormat
                bReturnValue = oBatch.ImportValrobexJDE_Xledger_Suppliers_XML(oNodes)
                AddInvoiceAmountOnBabelFile()
                AddTransferredAmountOnBabelFile()
            End If

            If Not oNode Is Nothing Then oNode = Nothing
            If Not oMyDom Is Nothing Then oMyDom = Nothing

            ReadValrobexJDE_Xledger_Suppliers_XML = bReturnValue
        Catch ex As Exception

            If Not oNode Is Nothing Then
                oNode = Nothing
            End If

            If Not oMyDom Is Nothing Then
                oMyDom = Nothing
            End If

            Throw New Exception("Function: ReadValrobexJDE_Xledger_Suppliers_XML" & vbCrLf & ex.Message &
                                vbCrLf & vbCrLf & "Filnavn: " & vbCrLf & sFilenameIn)
        End Try


    End Function
    ''' <summary>
    ''' Reads semicolon-separated Excel records, creating one batch per pass until the stream ends
    ''' or a batch reports "ERROR".
    ''' </summary>
    Private Function ReadZenmeTro_TBIW_Standard() As Boolean
        Dim oBatch As Batch
        Dim bx As Boolean
        Dim bResetBreaks As Boolean

        ' The first record is read here. Each later record comes back from Batch.Import as the
        ' next line it did not consume.
        sImportLineBuffer = ReadRecords.ReadExcelRecord(oFile)

        ' A first row starting with "Payment" is treated as a header row and skipped.
        If Left$(sImportLineBuffer, 7) = "Payment" Then
            sImportLineBuffer = ReadRecords.ReadExcelRecord(oFile)
        End If

        ''--Identify fileformat
        bFileFromBank = False
        ' The sender is the second ";"-separated field of the first data row.
        sIDENT_Sender = xDelim(sImportLineBuffer, ";", 2, "", "", "")

        Do While True
            bResetBreaks = False
            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add()
            oBatch.objFile = oFile 'Refererer til det opprinnelige filobjektet
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            ' The batch consumes records starting from the current buffer and returns the line
            ' that ends its batch, which starts the next pass.
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bResetBreaks = False


            ' "ERROR" is the batch's failure signal. The loop also stops at the end of the stream,
            ' even if the last returned line has not been handled.
            If oFile.AtEndOfStream Or sImportLineBuffer = "ERROR" Then
                Exit Do
            End If
        Loop
        ' Only invoice totals are added here. Transferred totals are not.
        bx = AddInvoiceAmountOnBabelFile()
    End Function
    ''' <summary>
    ''' Same loop as ReadZenmeTro_TBIW_Standard, but with no header row skip and no sender taken from the
    ''' file.
    ''' </summary>
    Private Function ReadDnBNOR_UK_TBI_Standard() As Boolean
        Dim oBatch As Batch
        Dim bx As Boolean
        Dim bResetBreaks As Boolean

        ' The first record is used as data straight away, and bIDENT_Sender is not set from the
        ' file.
        sImportLineBuffer = ReadRecords.ReadExcelRecord(oFile)
        bFileFromBank = False

        Do While True
            bResetBreaks = False
            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add()
            oBatch.objFile = oFile 'Refererer til det opprinnelige filobjektet
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            ' Each pass adds a batch that imports from the current line and returns the line where
            ' the next batch starts.
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bResetBreaks = False


            ' The loop stops on the end of the stream or on the "ERROR" result from Batch.Import.
            If oFile.AtEndOfStream Or sImportLineBuffer = "ERROR" Then
                Exit Do
            End If
        Loop
        bx = AddInvoiceAmountOnBabelFile()
    End Function
    Private Function ReadDTAUS() As Boolean
        Dim oBatch As Batch
        Dim bx As Boolean

        ' The buffer starts empty. Afterwards, the line returned by Batch.Import is passed back
        ' into the record reader.
        sImportLineBuffer = ""
        Do While True
            sImportLineBuffer = ReadRecords.ReadDTAUSRecord(oFile, sImportLineBuffer)
            ' A blank or whitespace-only record ends the file.
            If Len(Trim$(sImportLineBuffer)) = 0 Then
                Exit Do
            End If
            '0128A for å angi profil
            If Left(sImportLineBuffer, 5) <> "0128A" Then
                ' Each batch must start with a record whose first five characters are "0128A".
                ' Other records are reported through BabelImportError.
                BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10020-020", "", "", "", 0)
            End If
            ''Profiling on GK
            If Mid(sImportLineBuffer, 6, 2) = "GK" Then
                ' Characters 6-7 must be "GK" for the status to be set to "00". Any other value is
                ' reported with those two characters.
                sStatusCode = "00"
            Else
                BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10032-020", Mid(sImportLineBuffer, 6, 2), "", "", 0)
            End If
            ' Fixed positions: the receiver is 8 characters from position 8, and the sender is 27
            ' characters from position 24.
            sIDENT_Receiver = Mid(sImportLineBuffer, 8, 8)
            sIDENT_Sender = Mid(sImportLineBuffer, 24, 27)
            ' Characters 51-56 hold the date as DDMMYY and are placed in the 2000s. For example,
            ' "DDMMYY" gives year 20YY, month MM and day DD. CInt throws if these characters are
            ' not numeric.
            dDATE_Production = DateSerial(CInt("20" & Mid(sImportLineBuffer, 55, 2)), CInt(Mid(sImportLineBuffer, 53, 2)), CInt(Mid(sImportLineBuffer, 51, 2)))
            ' The file ID is the 10 characters starting at position 71.
            sFile_ID = Mid(sImportLineBuffer, 71, 10)
            'New batch
            oBatch = oBatches.Add()
            ' Each header record starts a new batch, which stores the production date from that
            ' header.
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            oBatch.DATE_Production = DateToString(dDATE_Production)

            ' The batch reads its records and returns the next line, which the loop passes back
            ' into ReadDTAUSRecord.
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
        Loop

        ' Invoice totals are added in both branches. Transferred totals are added only when
        ' sStatusCode is not "00" and StatusCode is not "01".
        If sStatusCode = "00" Or StatusCode = "01" Then
            bx = AddInvoiceAmountOnBabelFile()
        Else
            bx = AddInvoiceAmountOnBabelFile()
            bx = AddTransferredAmountOnBabelFile()
        End If
    End Function
    Private Function ReadShipNet() As Boolean
        Dim oBatch As Batch
        Dim bx As Boolean

        ' ShipNet input is handled as one record and at most one batch.
        sImportLineBuffer = ReadRecords.ReadShipNetRecord(oFile)

        ' A record of 100 characters or fewer creates no batch, and sStatusCode keeps whatever
        ' value it had before.
        If Len(sImportLineBuffer) > 100 Then
            sStatusCode = "00"
            ' The sender is the first ";"-separated field.
            sIDENT_Sender = xDelim(sImportLineBuffer, ";", 1, "", "", "")
            oBatch = oBatches.Add()
            oBatch.objFile = oFile 'Refererer til det opprinnelige filobjektet
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
        End If

        ' Same totals rule as in DTAUS: invoice totals always, and transferred totals only outside
        ' the "00" and "01" status cases.
        If sStatusCode = "00" Or StatusCode = "01" Then
            bx = AddInvoiceAmountOnBabelFile()
        Else
            bx = AddInvoiceAmountOnBabelFile()
            bx = AddTransferredAmountOnBabelFile()
        End If
    End Function
    Private Function ReadCitiDirectUSFlatFile() As Boolean
        Dim oBatch As Batch
        Dim bx As Boolean

        ' The record reader returns "THE_END" when it has no record to give.
        sImportLineBuffer = ReadRecords.ReadCitiDirectUSFlatFileRecord(oFile)

        ' An immediate "THE_END" is reported as an import error. A batch is still created below
        ' with that buffer.
        If sImportLineBuffer = "THE_END" Then

            BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10036-022", "", "", "", 0)

        End If

        ' The whole CitiDirect file goes into a single batch.
        sStatusCode = "00"
        oBatch = oBatches.Add()
        oBatch.objFile = oFile 'Refererer til det opprinnelige filobjektet
        oBatch.VB_Profile = oProfile
        oBatch.ImportFormat = iImportFormat
        oBatch.StatusCode = sStatusCode
        sImportLineBuffer = oBatch.Import(sImportLineBuffer)


        ' The same status-based totals rule as the other line readers.
        If sStatusCode = "00" Or StatusCode = "01" Then
            bx = AddInvoiceAmountOnBabelFile()
        Else
            bx = AddInvoiceAmountOnBabelFile()
            bx = AddTransferredAmountOnBabelFile()
        End If
        ' Always returns True. Failures show up only through exceptions or import errors.
        ReadCitiDirectUSFlatFile = True

    End Function


End Class
