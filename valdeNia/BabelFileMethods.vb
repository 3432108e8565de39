Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Linq
Imports System.Collections.Generic
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.ServiceModel
Imports valdeNia.BabelFiles

Partial Public Class BabelFile

#Region "Import"
    '====================================================================================


    Private Function ReadBambora_CSV() As String
        'Bambora_CSV - Norge
        ' komma-separert, med ; foran hver verdi

        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim bOK As Boolean
        Dim bMATCHOK As Boolean
        Dim lCounter As Long
        Dim sLine As String
        Dim oImportedLine As ImportedLine
        Dim nInvoiceAmount As Double
        Dim nTransferredAmount As Double
        Dim nTjenestefee As Double
        Dim sTxtnr As String
        Dim oClient As Client
        Dim oFileSetup As FileSetup
        Dim oaccount As Account

        If Format(Date.Today, "yyyyMMdd").Substring(0, 8) = "20250106" And Not vb_Utils.RunTime() Then
            oCargo.Special = "GARTEVO"
        End If


        ' The first two lines are title lines and are discarded. The second read leaves the
        ' first data line in the buffer for the batch import.
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False) 'Leser tittelLinje/Tekst linje
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False) 'Leser tittelLinje/Tekst linje


        bFileFromBank = True
        sStatusCode = "02"
        bAmountSetInvoice = False

        Do While True

            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.Cargo = oCargo
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode

            ' Batch.Import returns the next unread line, which starts the next batch. An empty
            ' buffer means end of file and ends the loop.
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            'check on EOF is done in the classes that reads from file... 
            bOK = False
            If vb_Utils.EmptyString(sImportLineBuffer) Then
                Exit Do
            End If
        Loop


        ' Totals come from invoice amounts, and the transferred total is set equal to them.
        bOK = AddInvoiceAmountOnBabelFile()
        ' All ; match negative
        nMON_TransferredAmount = nMON_InvoiceAmount

        ' Returns the line buffer, which is empty once the loop has ended.
        ReadBambora_CSV = sImportLineBuffer

    End Function

    '----- Method added 09.07.2009
    Private Function ReadKlarna_XML()
        'See description of methods for reading Visma net XML for how this method works
        Dim oXMLDocument As System.Xml.XmlDocument
        Dim oNode As System.Xml.XmlNode
        Dim oSettlementNode As System.Xml.XmlNode
        Dim oBatchNodes As System.Xml.XmlNodeList
        Dim oBatchNode As System.Xml.XmlNode
        Dim oBatch As Batch
        Dim bOK As Boolean

        On Error GoTo ReadKlarna_XML_Error

        oXMLDocument = New System.Xml.XmlDocument()
        'Load the XML-file
        oXMLDocument.Load(sFilenameIn)

        'Read the date
        oSettlementNode = oXMLDocument.SelectSingleNode("/settlement/header")
        ' The payment date is kept in the cargo with hyphens removed, so YYYY-MM-DD becomes
        ' YYYYMMDD.
        oCargo.Temp = Replace(bb_utils.GetInnerText(oSettlementNode, "payment_date", Nothing), "-", "")

        'Find the transactions-nodes for this file
        oBatchNodes = oXMLDocument.SelectNodes("/settlement/transactions")
        ' Without transactions nodes no batch is added, but the totals are still computed
        ' below as zero.
        If oBatchNodes.Count > 0 Then
            'Status to OK for the file
            sStatusCode = "02"

            For Each oBatchNode In oBatchNodes

                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.Cargo = oCargo
                oBatch.StatusCode = sStatusCode
                oBatch.ImportFormat = iImportFormat

                bOK = oBatch.ImportKlarna_XML(oBatchNode)
            Next oBatchNode
        End If

        'Add information about total invoice amount from totals to each cargo
        bOK = AddTransferredAmountOnBabelFile()

        ' All Klarna match negative
        nMON_InvoiceAmount = nMON_TransferredAmount

        oXMLDocument = Nothing
        oNode = Nothing
        oSettlementNode = Nothing
        oBatchNodes = Nothing
        oBatchNode = Nothing
        oBatch = Nothing

        On Error GoTo 0
        Exit Function

ReadKlarna_XML_Error:

        oXMLDocument = Nothing
        oNode = Nothing
        oSettlementNode = Nothing
        oBatchNodes = Nothing
        oBatchNode = Nothing
        oBatch = Nothing

        If Err.Description.Length > 9 Then
            If Err.Description.Substring(0, 10) = "ReadKlarna" Then ' Changed to substring due to "Object Index out of bound" error.
                Err.Raise(Err.Number, Err.Source, Err.Description)
            Else
                ' Errors are raised again with this method named as the source, so the caller
                ' can tell which reader failed.
                Err.Raise(Err.Number, "ReadKlarna_XML - BabelFile", Err.Description)
            End If
        Else
            Err.Raise(Err.Number, "ReadKlarna_XML - BabelFile", Err.Description)
        End If

    End Function

    '----- Method added 30.03.2020
    Private Function ReadAdyen_XML()
        'See description of methods for reading Visma net XML for how this method works
        Dim oXMLDocument As System.Xml.XmlDocument
        Dim oNode As System.Xml.XmlNode
        Dim oBatchNodes As System.Xml.XmlNodeList
        Dim oBatchNode As System.Xml.XmlNode
        Dim oBatch As Batch
        Dim bOK As Boolean

        On Error GoTo ReadAdyen_XML_Error

        oXMLDocument = New System.Xml.XmlDocument()
        'Load the XML-file
        oXMLDocument.Load(sFilenameIn)

        'Find the nodes for this file
        oBatchNodes = oXMLDocument.SelectNodes("/report/dataset")
        ' Each dataset node becomes one batch with status "02". The invoice total is then
        ' copied to the transferred total.
        If oBatchNodes.Count > 0 Then
            'Status to OK for the file
            sStatusCode = "02"

            For Each oBatchNode In oBatchNodes

                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.Cargo = oCargo
                oBatch.StatusCode = sStatusCode
                oBatch.ImportFormat = iImportFormat

                bOK = oBatch.ImportAdyen_XML(oBatchNode)
            Next oBatchNode
        End If

        bOK = AddInvoiceAmountOnBabelFile()

        nMON_TransferredAmount = nMON_InvoiceAmount

        oXMLDocument = Nothing
        oNode = Nothing
        oBatchNodes = Nothing
        oBatchNode = Nothing
        oBatch = Nothing

        On Error GoTo 0
        Exit Function

ReadAdyen_XML_Error:

        oXMLDocument = Nothing
        oNode = Nothing
        oBatchNodes = Nothing
        oBatchNode = Nothing
        oBatch = Nothing

        If Err.Description.Length > 9 Then
            If Err.Description.Substring(0, 10) = "ReadAdyen_XML" Then ' Changed to substring due to "Object Index out of bound" error.
                Err.Raise(Err.Number, Err.Source, Err.Description)
            Else
                Err.Raise(Err.Number, "ReadAdyen_XML - BabelFile", Err.Description)
            End If
        Else
            Err.Raise(Err.Number, "ReadAdyen_XML - BabelFile", Err.Description)
        End If

    End Function


    Private Function ReadPayex_XML()
        'See description of methods for reading Visma net XML for how this method works
        Dim oXMLDocument As System.Xml.XmlDocument
        Dim oNode As System.Xml.XmlNode
        Dim oSettlementNode As System.Xml.XmlNode
        Dim oBatchNodes As System.Xml.XmlNodeList
        Dim oBatchNode As System.Xml.XmlNode
        Dim oBatch As Batch
        Dim bOK As Boolean

        Dim sText As String

        On Error GoTo ReadPayex_XML_Error

        oXMLDocument = New System.Xml.XmlDocument()
        'Load the XML-file
        oXMLDocument.Load(sFilenameIn)

        Dim oNsmgr As XmlNamespaceManager

        oNsmgr = New XmlNamespaceManager(oXMLDocument.NameTable)
        ' Maps the prefix ISO to the document's default namespace, because XPath without a
        ' prefix does not match elements in a default namespace.
        oNsmgr.AddNamespace("ISO", oXMLDocument.DocumentElement.NamespaceURI)

        'Read the MerchantNo
        oSettlementNode = oXMLDocument.SelectSingleNode("/ISO:SALES", oNsmgr)
        sText = oSettlementNode.OuterXml
        ' "AccountingNo=" is 13 characters, so +14 also skips the opening quote and takes 11
        ' characters. For example, AccountingNo="12345678901" yields 12345678901.
        oCargo.Temp = sText.Substring(sText.IndexOf("AccountingNo=") + 14, 11)

        'Find the nodes for this file
        oBatchNodes = oXMLDocument.SelectNodes("/ISO:SALES/ISO:CURRENCY", oNsmgr)
        'Ledger setting for currency is used
        oCargo.MONCurrency = bb_utils.GetInnerText(oSettlementNode, "ISO:Name", oNsmgr)
        If oBatchNodes.Count > 0 Then
            'Status to OK for the file
            sStatusCode = "02"

            For Each oBatchNode In oBatchNodes

                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.Cargo = oCargo
                oBatch.StatusCode = sStatusCode
                oBatch.ImportFormat = iImportFormat

                bOK = oBatch.ImportPayex_XML(oBatchNode, oNsmgr)
            Next oBatchNode
        End If

        'Add information about total invoice amount from totals to each cargo
        bOK = AddTransferredAmountOnBabelFile()

        ' All Payex negative
        nMON_InvoiceAmount = nMON_TransferredAmount

        oXMLDocument = Nothing
        oNode = Nothing
        oSettlementNode = Nothing
        oBatchNodes = Nothing
        oBatchNode = Nothing
        oBatch = Nothing

        On Error GoTo 0
        Exit Function

ReadPayex_XML_Error:

        oXMLDocument = Nothing
        oNode = Nothing
        oSettlementNode = Nothing
        oBatchNodes = Nothing
        oBatchNode = Nothing
        oBatch = Nothing

        If Err.Description.Length > 9 Then
            If Err.Description.Substring(0, 10) = "ReadPayex" Then ' Changed to substring due to "Object Index out of bound" error.
                Err.Raise(Err.Number, Err.Source, Err.Description)
            Else
                Err.Raise(Err.Number, "ReadPayex_XML - BabelFile", Err.Description)
            End If
        Else
            Err.Raise(Err.Number, "ReadPayex_XML - BabelFile", Err.Description)
        End If

    End Function

    '----- Method added 10.03.2016
    Private Function ReadeFaktura_e2b()
        Dim oXMLDocument As System.Xml.XmlDocument
        Dim oNode As System.Xml.XmlNode
        Dim oNodes As System.Xml.XmlNodeList
        Dim oBuildingBlockNode As System.Xml.XmlNode
        Dim oBatch As Batch
        Dim bOK As Boolean

        Dim sText As String

        On Error GoTo ReadeFaktura_e2b_Error

        oXMLDocument = New System.Xml.XmlDocument()
        'Load the XML-file
        oXMLDocument.Load(sFilenameIn)

        Dim oNsmgr As XmlNamespaceManager

        oNsmgr = New XmlNamespaceManager(oXMLDocument.NameTable)
        ' Need to add prefix - 20171024
        oNsmgr.AddNamespace("ISO", oXMLDocument.DocumentElement.NamespaceURI)
        'Find the nodes for this file
        oBuildingBlockNode = oXMLDocument.SelectSingleNode("/ISO:Interchange", oNsmgr)

        ' Only 1 batch for eFaktura-filer;
        oBatch = oBatches.Add("")
        oBatch.objFile = oFile
        oBatch.VB_Profile = oProfile
        oBatch.Cargo = oCargo
        ' sStatusCode is not set in this method, so the batch takes whatever value the field
        ' currently holds.
        oBatch.StatusCode = sStatusCode
        oBatch.ImportFormat = iImportFormat
        bOK = oBatch.ImporteFaktura_e2b(oBuildingBlockNode, oNsmgr)


        'Add information about total invoice amount from totals to each cargo
        bOK = AddTransferredAmountOnBabelFile()

        nMON_InvoiceAmount = nMON_TransferredAmount

        oXMLDocument = Nothing
        oNode = Nothing
        oNodes = Nothing
        oBuildingBlockNode = Nothing
        oBatch = Nothing

        On Error GoTo 0
        Exit Function

ReadeFaktura_e2b_Error:

        oXMLDocument = Nothing
        oNode = Nothing
        oNodes = Nothing
        oBuildingBlockNode = Nothing
        oBatch = Nothing

        If Err.Description.Length > 9 Then
            If Err.Description.Substring(0, 10) = "ReadeFaktura_e2b" Then ' Changed to substring due to "Object Index out of bound" error.
                Err.Raise(Err.Number, Err.Source, Err.Description)
            Else
                Err.Raise(Err.Number, "ReadeFaktura_e2b - BabelFile", Err.Description)
            End If
        Else
            Err.Raise(Err.Number, "ReadeFaktura_e2b - BabelFile", Err.Description)
        End If

    End Function

    '----- Method added 02.03.2006
    Private Function ReadeGlobal()
        'Due to an error by the bank this method is necessary

        Dim oXMLDocument As MSXML2.DOMDocument40
        Dim oNode As MSXML2.IXMLDOMNode
        Dim oNodes As MSXML2.IXMLDOMNodeList
        Dim oBuildingBlockNode As MSXML2.IXMLDOMNode
        Dim oSchemaCache As MSXML2.XMLSchemaCache40

        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim lCounter As Long
        Dim bOK As Boolean

        Dim bNOKAccountExists As Boolean
        Dim bIBANExists As Boolean

        oXMLDocument = New MSXML2.DOMDocument40Class()

        On Error GoTo ReadeGlobal_Error

        'Don't do validation while loading
        oXMLDocument.async = False
        oSchemaCache = New MSXML2.XMLSchemaCache40Class()
        'Load the XML-file
        oXMLDocument.load(sFilenameIn)
        sStatusCode = "00"

        'Find the nodes for this file
        oNodes = oXMLDocument.selectSingleNode("eglobalEXPORT").childNodes
        If oNodes.length > 0 Then
            Dim i As Long
            For i = 0 To oNodes.length - 1
                'Status to OK for the file
                oBuildingBlockNode = oNodes.Item(i)
                If oBuildingBlockNode.nodeName = "INTERNATIONAL" Then
                    oCargo.PayType = "I"
                Else
                    oCargo.PayType = "D"
                End If

                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.Cargo = oCargo
                oBatch.StatusCode = sStatusCode
                oBatch.ImportFormat = iImportFormat
                bOK = oBatch.ImporteGlobal(oBuildingBlockNode)
                ' The first block that fails to import stops the loop, and later blocks are
                ' not imported.
                If Not bOK Then
                    Exit For
                End If
            Next i
        End If

        'Add information about total invoice amount from totals to each cargo
        bOK = AddTransferredAmountOnBabelFile()

        ' Both totals are summed separately here, unlike the other readers, which copy one
        ' total into the other.
        bOK = AddInvoiceAmountOnBabelFile()

        For Each oBatch In Me.Batches
            For Each oPayment In oBatch.Payments

                'detect type of file; INTL or DOMES
                If oPayment.PayType = "I" Then
                    ' INTL.
                    ' If not both addr3 AND addr1, then;
                    ' Rules :
                    ' 1. If addr1 empty, put in addr1.
                    ' 2. If addr2 empty, put in addr2.
                    bNOKAccountExists = False
                    bIBANExists = False
                    If Not EmptyString(oPayment.E_Adr1) Then
                        bNOKAccountExists = True
                    End If
                    If Not EmptyString(oPayment.E_Adr2) Then
                        If bNOKAccountExists Then
                            bIBANExists = True
                        Else
                            oPayment.E_Adr1 = oPayment.E_Adr2
                            oPayment.E_Adr2 = vbNullString
                            bNOKAccountExists = True
                        End If
                    End If
                    If Not EmptyString(oPayment.E_Adr3) Then
                        If bNOKAccountExists Then
                            ' With all three address lines filled, nothing is moved.
                            If bIBANExists Then
                            Else
                                oPayment.E_Adr2 = oPayment.E_Adr3
                                oPayment.E_Adr3 = vbNullString
                            End If
                        Else
                            oPayment.E_Adr1 = oPayment.E_Adr3
                            oPayment.E_Adr3 = vbNullString
                            bNOKAccountExists = True
                        End If
                    End If

                Else
                    ' DOMES
                    ' If currency = NOK, then
                    ' Ignore Deb Acct if IBAN
                    ' if addr3 is filled; must identify the words
                    ' ZIP CITY
                    ' 5; sometimes NO-1234
                    ' 9; NO-1234 OSLO
                    ' 10; 1212 USAKER OSLO
                    ' 12; instead of hypen, a space may be used
                    '
                    ' Only do the above if currency = NOK; all other currencies are
                    ' only set to type = DOMES, no changes in any other field
                    If oPayment.MON_InvoiceCurrency = "NOK" Then
                        ' For NOK, PayType becomes "D" even when the payment came from the
                        ' INTERNATIONAL block.
                        oPayment.PayType = "D"
                        ' Remove account for IBAN payments
                        ' added 02.01.2007
                        If IsIBANNumber(oPayment.E_Account, False, True, "") <> Scripting.Tristate.TristateFalse Then
                            bOK = vb_Utils.ExtractInfoFromIBAN(oPayment, True, "")
                        End If
                        Dim startvalue, j, iPos, iPos2 As Integer
                        If Not EmptyString(oPayment.E_Adr3) Then
                            Dim Testvalue As String = oPayment.E_Adr3
                            ' A hyphen is looked for only in the first 9 characters. With
                            ' "NO-1234 OSLO", the hyphen is at 3, the zip is Trim(Mid(4,5)) =
                            ' "1234", and the city starts at 3+6 = 9, giving "OSLO".
                            startvalue = InStr(1, Left(Testvalue, 9), "-")
                            If startvalue > 0 Then
                                If IsNumeric(Trim(Mid(Testvalue, startvalue + 1, 5))) Then
                                    oPayment.E_Zip = Trim(Mid(Testvalue, startvalue + 1, 5))
                                End If
                                ' startvalue moves past the zip even when the 5 characters are
                                ' not numeric, so the city is still taken.
                                startvalue = startvalue + 6
                            Else
                                ' Without a hyphen, a zip is taken only when the first 4
                                ' characters are numeric. "1212 USAKER OSLO" gives zip 1212
                                ' and city "USAKER OSLO". Otherwise startvalue stays 0 and
                                ' Adr3 is left unchanged.
                                If IsNumeric(Left(Testvalue, 4)) Then
                                    oPayment.E_Zip = Left(Testvalue, 4)
                                    startvalue = 5
                                End If
                            End If
                            If startvalue > 0 Then
                                ' With " , " in the text, the city is the part before it,
                                ' untrimmed, and Adr3 keeps only the part after it. "1234 OSLO
                                ' , C/O" gives city " OSLO" and Adr3 "C/O".
                                iPos2 = InStr(startvalue, Testvalue, " , ")
                                If iPos2 > 0 Then
                                    oPayment.E_City = Mid(Testvalue, startvalue, iPos2 - startvalue)
                                    oPayment.E_Adr3 = Mid(Testvalue, iPos2 + 3)
                                Else
                                    oPayment.E_City = Trim(Mid(Testvalue, startvalue))
                                End If
                            End If
                        Else
                            oPayment.E_Zip = "0000" 'No info in field, set to 0000
                        End If
                    Else
                        'It is not NOK; set to International
                        oPayment.PayType = "I"
                    End If
                End If


            Next oPayment
        Next oBatch

        oXMLDocument = Nothing
        oNode = Nothing
        oNodes = Nothing
        oBuildingBlockNode = Nothing
        oSchemaCache = Nothing

        On Error GoTo 0
        Exit Function

ReadeGlobal_Error:
        ' Any error during load or import is raised again with this method as the source.
        ' Batches already added stay in the collection.
        Err.Raise(Err.Number, "ReadeGlobal - BabelFile", Err.Description)

    End Function
    Private Function ReadConnect_WCFRemit()

        ' The client takes its binding from configuration. Its address and credentials are
        ' replaced below from the ERP database information.
        Dim oWCF_PelnoVikService As valdeNia.Gardavex.PelnoVikServiceClient = New valdeNia.Gardavex.PelnoVikServiceClient '// Web Service Consumer service
        Dim aTransaksjonListe() As valdeNia.Gardavex.BabelTransactionDto = Nothing
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim bOK As Boolean
        Dim lClientNo As Integer
        Dim oClient As Client
        Dim oFileSetup As FileSetup
        ' Must keep track of all REF_Own - invoice.REF_Own
        ' may not be the same as Gardavex's Id for the invoice
        Dim aInvoiceIDArray() As Integer
        ' Starts at -1 so that the first increment addresses index 0 of the array.
        Dim iPtrInvoiceIDArray As Integer = -1

        Dim sClientNoText As String
        Dim sClientNoValue As String

        Dim sProString As String = ""
        Dim sInputString As String = ""
        Dim sFilename As String = ""
        Dim sWCF(,,) As String
        Dim iList As Long
        Dim sLicenseKey As String = ""

        ' Get clientno from Profileinfo
        For Each oFileSetup In oProfile.FileSetups
            If oFileSetup.FileSetup_ID = Me.iFileSetup_ID Then
                ' First; each FileSetup may have only ONE Client in
                ' this setting. Otherwise; which one to use???
                ' Therefore; cannot allow more than one
                If oFileSetup.Clients.Count = 0 Then
                    Err.Raise(11011, "ReadConnect_WCFRemit", LRS(11011, Nothing, Nothing, Nothing) & LRS(11012, Nothing, Nothing, Nothing)) ' Oppsettet ditt må ha en klient definert.
                Else
                    If oFileSetup.Clients.Count > 1 Then
                        ' 28.10.2016 - Changed to be more user friendly;
                        ' Show Creditornumbers, names, and take value
                        ' Changed 22.01.2023 for InputBox to show the list of clients
                        sClientNoText = ""
                        For Each oClient In oFileSetup.Clients
                            If EmptyString(sClientNoText) Then
                                sClientNoText = oClient.ClientNo & " - " & oClient.Name
                            Else
                                sClientNoText = sClientNoText & vbCrLf & oClient.ClientNo & " - " & oClient.Name
                            End If
                        Next
                        sClientNoValue = Trim(InputBox("Vennligst legg inn kreditornummer for firmaet du ønsker å remittere." & vbCrLf & vbCrLf & sClientNoText, "Velg kreditor", ""))
                        If Len(sClientNoValue) = 0 Then
                            MsgBox("Du har ikke valgt noen kreditor, ingen betalinger eksporteres", , "Prosess avbrutt")
                            ' Leaving here skips the service call entirely, so no batch is
                            ' created and nothing is reported back as read.
                            oWCF_PelnoVikService.Abort()
                            GoTo Wcf_ReadRemittbank_Exit
                        End If

                        ' Val reads only leading digits, so input such as "123 - Name" gives
                        ' client number 123, and text that does not start with a digit gives
                        ' 0.
                        lClientNo = Val(sClientNoValue)
                    Else
                        For Each oClient In oFileSetup.Clients
                            lClientNo = Val(oClient.ClientNo)
                        Next
                    End If
                    ' Only the first FileSetup whose ID matches is used. If none matches,
                    ' lClientNo stays 0 when the service is called.
                    Exit For
                End If
            End If
        Next oFileSetup

        ' Columns used: 4 holds the file name to match, 0 the endpoint address, 1 the user
        ' name and 2 the license key sent as password.
        sWCF = bb_utils.GetERPDBInfo(1, 3, -1)
        sFilename = UCase(Trim(sFilenameIn))

        ' A file name given as "DSN=name" is matched by the part after the prefix, so
        ' "dsn=remit" is looked up as "REMIT".
        If Left(sFilename, 4) = "DSN=" Then
            sFilename = UCase(Trim(Mid(sFilename, 5)))
        End If

        ' The loop does not stop at a match, so if several rows name the same file, the last
        ' one supplies the endpoint, user name and license key. If no row matches, all three
        ' stay empty.
        For iList = 0 To sWCF.GetUpperBound(0)

            If UCase(sWCF(iList, 4, 0)) = sFilename Then
                sProString = sWCF(iList, 0, 0)
                sInputString = sWCF(iList, 1, 0)
                sLicenseKey = sWCF(iList, 2, 0)
            End If

        Next iList

        'Try to increase size to avoid error with to big answer
        If TypeOf oWCF_PelnoVikService.Endpoint.Binding Is BasicHttpBinding Then
            Dim binding As BasicHttpBinding = oWCF_PelnoVikService.Endpoint.Binding
            binding.MaxReceivedMessageSize = Int32.MaxValue
            binding.MaxBufferPoolSize = Int32.MaxValue
            binding.MaxBufferSize = Int32.MaxValue
            binding.ReaderQuotas.MaxStringContentLength = Int32.MaxValue
            binding.ReaderQuotas.MaxDepth = Int32.MaxValue
            binding.ReaderQuotas.MaxArrayLength = Int32.MaxValue
            binding.ReaderQuotas.MaxBytesPerRead = Int32.MaxValue
            binding.ReaderQuotas.MaxNameTableCharCount = Int32.MaxValue
            binding.SendTimeout = New TimeSpan(3, 0, 0, 0, 0) '3 days
            binding.ReceiveTimeout = New TimeSpan(3, 0, 0, 0, 0) '3 days
        End If

        ' The service is called with UserName credentials taken from the matched row.
        oWCF_PelnoVikService.ClientCredentials.UserName.UserName = sInputString
        oWCF_PelnoVikService.ClientCredentials.UserName.Password = sLicenseKey

        ' Hack to increase number of items
        For Each operation As System.ServiceModel.Description.OperationDescription In _
                oWCF_PelnoVikService.Endpoint.Contract.Operations
            Dim dataContractSerializerOperationBehavior As System.ServiceModel.Description.DataContractSerializerOperationBehavior = _
                operation.Behaviors.Find(Of System.ServiceModel.Description.DataContractSerializerOperationBehavior)()
            If dataContractSerializerOperationBehavior Is Nothing Then
                dataContractSerializerOperationBehavior = New System.ServiceModel.Description.DataContractSerializerOperationBehavior(operation)
                operation.Behaviors.Add(dataContractSerializerOperationBehavior)
            End If
            dataContractSerializerOperationBehavior.MaxItemsInObjectGraph = Int32.MaxValue
        Next

        ' The address, credentials and binding quotas are all set before the first service
        ' call, because the client builds its channel from the endpoint at that call and later
        ' changes to the endpoint are not used.
        oWCF_PelnoVikService.Endpoint.Address = New EndpointAddress(sProString)

        ' Call the Web services
        If sSpecial = "GARDAVEX_WCR_REMIT_INKASSO" Then
            ' GetTransactionsToRemit with True in the second parameter
            ' REMIT INKASSO
            aTransaksjonListe = oWCF_PelnoVikService.GetTransactionsToRemit(lClientNo, True)
            ' Cargo.Special is set only for the INKASSO mode, which the batch import can then
            ' act on.
            oCargo.Special = sSpecial
        Else
            aTransaksjonListe = oWCF_PelnoVikService.GetTransactionsToRemit(lClientNo, False)
        End If

        If aTransaksjonListe.Length > 0 Then

            ' The creditor's bank account is fetched only when there are transactions, and it
            ' is stored in the cargo shared by the batch.
            oCargo.I_Account = oWCF_PelnoVikService.GetCreditorBankAccountNumber(lClientNo)
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.Cargo = oCargo
            oBatch.StatusCode = sStatusCode
            oBatch.ImportFormat = iImportFormat

            bOK = oBatch.ReadConnect_WCFRemit(aTransaksjonListe)
            '13.03.2018 - Changed to buld array, and send to WCR to set the file downloadt
            If bOK Then
                ' Need to keep track of all payments and invoices, then create an array for Gardavex
                For Each oBatch In Me.Batches
                    For Each oPayment In oBatch.Payments
                        For Each oInvoice In oPayment.Invoices
                            ' The array grows by one element per invoice through ReDim
                            ' Preserve, so three invoices give indexes 0 to 2.
                            iPtrInvoiceIDArray = iPtrInvoiceIDArray + 1
                            ReDim Preserve aInvoiceIDArray(iPtrInvoiceIDArray)
                            aInvoiceIDArray(iPtrInvoiceIDArray) = oInvoice.REF_Own
                        Next
                    Next
                Next

                ' export array to Gardavex
                If sSpecial = "GARDAVEX_WCR_REMIT_INKASSO" Then
                    ' True in second parameter
                    oWCF_PelnoVikService.SetTransactionStatusSuccessfullyReadToPelnoVik(aInvoiceIDArray, True)
                Else
                    ' The second argument must match the one used in GetTransactionsToRemit,
                    ' so that the transactions marked as read are the same kind that were
                    ' fetched.
                    oWCF_PelnoVikService.SetTransactionStatusSuccessfullyReadToPelnoVik(aInvoiceIDArray, False)
                End If

            End If

            'Add information about total invoice amount from totals to each cargo
            AddInvoiceAmountOnBabelFile()

        Else
            ' changed 06.01.2023
            MsgBox("Det ble ikke funnet noen betalinger å eksportere for kreditor " & lClientNo.ToString) 'there's a problem with the client name Norwegian characters í.e. øæå
        End If

        oWCF_PelnoVikService.Close()
        oWCF_PelnoVikService = Nothing

Wcf_ReadRemittbank_Exit:

    End Function

#End Region

End Class
