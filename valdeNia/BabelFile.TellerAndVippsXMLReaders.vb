Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.IO
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6


Partial Public Class BabelFile

    ' hold reference to profile-object from PelnoVik

#Region "Friend (only within PelnoVik) Properties and Methods"
    ''' <summary>
    ''' Reads a text file that is not from a bank into batches until the stream ends. Sender and
    ''' receiver are set to fixed values.
    ''' </summary>
    Private Function ReadOneTimeFormat() As Boolean
        Dim oBatch As valdeNia.Batch

        'TEMP - to read textfiles not from Bank
        'The textfile must start with the text:
        '      'Start Textfile 03.04.2017 ' 'AccountNO ' 'Number of decimals 2 ' 'End Textfile
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        bFileFromBank = True
        sIDENT_Sender = "00008080"
        sIDENT_Receiver = "51760930"
        ' The file id is "1", then the two-digit day of the month, then hour and minute. At 14:30
        ' on day 05 this gives "1051430". In VB6 format strings, MM directly after HH means
        ' minutes.
        sFile_ID = "1" & VB6.Format(Now(), "DD") & VB6.Format(Now(), "HHMM")
        'Remove leading characters from TEXTFILE
        Do While Left(sImportLineBuffer, 10) <> "03.04.2017" And Not oFile.AtEndOfStream '"Start Textfile"
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        Loop
        Do While True
            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            ' Import reads lines from oFile and returns the next unread line, which starts the
            ' next batch. A return of "ERROR", in any case, or the end of the stream stops the
            ' loop.
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            bFileFromBank = False

            If oFile.AtEndOfStream Or sImportLineBuffer = "ERROR" Then
                'No more lines to import
                Exit Do
            End If
        Loop

        'New 30.09.2015 - Add a sum to the BabelFile object
        AddInvoiceAmountOnBabelFile()

        ReadOneTimeFormat = True

    End Function
    ''' <summary>
    ''' Same batch loop as ReadOneTimeFormat, but without the start-marker search and without fixed
    ''' sender and receiver.
    ''' </summary>
    Private Function norlelinReadOneTimeFormat() As Boolean
        Dim oBatch As valdeNia.Batch

        'TEMP - to read textfiles not from Bank
        'The textfile must start with the text:
        '      'Start Textfile ' 'AccountNO ' 'Number of decimals 2 ' 'End Textfile
        '    'Important - don't forget the leading "'" (chr 39) in the Control-file
        'Read trough the first lines
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        ' The first line is discarded and the second is handed to the first batch.
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        bFileFromBank = False
        sFile_ID = "1" & VB6.Format(Now(), "DD") & VB6.Format(Now(), "HHMM")
        Do While True
            bFileFromBank = False
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            bFileFromBank = False

            If oFile.AtEndOfStream Or sImportLineBuffer = "ERROR" Then
                'No more lines to import
                Exit Do
            End If
        Loop

        'New 30.09.2015 - Add a sum to the BabelFile object
        AddInvoiceAmountOnBabelFile()

        norlelinReadOneTimeFormat = True

    End Function
    ''' <summary>
    ''' Picks the Teller settlement reader by which element sits two levels below the document.
    ''' 'merchant' is read here, 'Merchants' goes to ReadTellerXMLNew, and 'CardAcceptorDetailsInfo'
    ''' goes to ReadTellerXMLNew_2015. XPath name() compares case-sensitively and includes any
    ''' prefix, so 'merchant' and 'Merchants' never match each other, and a prefixed element matches
    ''' none of them. If none is found, no batches are added and the function returns False.
    ''' </summary>
    Private Function ReadTellerXML() As Boolean
        Dim oBatch As valdeNia.Batch

        'New 03.06.2011
        'ReadXML, and put to array for use in oPayment
        Dim oMyDOMDocument As New MSXML2.DOMDocument40
        Dim oOriginalPayments As MSXML2.IXMLDOMNodeList
        Dim oOriginalPayment As MSXML2.IXMLDOMNode
        Dim i As Integer
        Dim sMerchantErrorText As String
        Dim bNew As Boolean



        On Error GoTo ERR_READTELLERXML

        bNew = False
        With oMyDOMDocument
            .async = False
            .resolveExternals = False
            ' Load the XML file in the DOM document
            If Not .load(sFilenameIn) Then
                sMerchantErrorText = ""
                ' Line, position and URL are appended only when the parser gave a reason.
                If Not EmptyString((oMyDOMDocument.parseError.reason)) Then
                    sMerchantErrorText = oMyDOMDocument.parseError.reason
                    If Not EmptyString((oMyDOMDocument.parseError.Line)) Then
                        sMerchantErrorText = sMerchantErrorText & vbCrLf & "Line: " & oMyDOMDocument.parseError.Line
                    End If
                    If Not EmptyString((oMyDOMDocument.parseError.linepos)) Then
                        sMerchantErrorText = sMerchantErrorText & vbCrLf & "Pos: " & oMyDOMDocument.parseError.linepos
                    End If
                    If Not EmptyString((oMyDOMDocument.parseError.url)) Then
                        sMerchantErrorText = sMerchantErrorText & vbCrLf & "URL: " & oMyDOMDocument.parseError.url
                    End If
                End If
                ' Raising here jumps to ERR_READTELLERXML. The parse details reach the caller only
                ' through the re-raised description, and for EVDAREL not at all.
                Err.Raise(15088, "ReadTellerXML", LRS(15088, Nothing, Nothing, Nothing) & vbCrLf & sMerchantErrorText)
            End If

            'Do we have to use namespace to find the nodes
            oOriginalPayments = oMyDOMDocument.selectNodes("child::*/child::*[name()='merchant']")
            If Not oOriginalPayments Is Nothing Then
                If oOriginalPayments.length = 0 Then
                    bNew = True
                End If
            Else
                bNew = True
            End If

            If bNew Then
                'New format from Bankaxept 15.12.2015
                oOriginalPayments = .selectNodes("child::*/child::*[name()='Merchants']")

                If Not oOriginalPayments Is Nothing Then
                    If oOriginalPayments.length > 0 Then
                        ' ReadTellerXMLNew loads the file again itself and its result is passed
                        ' straight through. None of the totals below run on this path.
                        If ReadTellerXMLNew() Then
                            ReadTellerXML = True
                            Exit Function
                        Else
                            ReadTellerXML = False
                            Exit Function
                        End If
                    Else
                        ' 23.11.18
                        ' New format from Bankaxept 01.01.2019
                        oOriginalPayments = .selectNodes("child::*/child::*[name()='CardAcceptorDetailsInfo']")

                        If Not oOriginalPayments Is Nothing Then
                            If oOriginalPayments.length > 0 Then
                                If ReadTellerXMLNew_2015() Then
                                    ReadTellerXML = True
                                    Exit Function
                                Else
                                    ReadTellerXML = False
                                    Exit Function
                                End If
                            End If
                        End If

                    End If
                End If
            Else
                'OK - 29.11.2016 - New format is given

                'There is no difference, except that we skip the summing batch being created today by Teller
                ' Current XML format
                sStatusCode = "02"
                ' This branch is only reached with at least one node. The loop stops at the first
                ' batch whose import fails. Earlier batches stay added, and the function returns
                ' the result of the last import attempted.
                For i = 0 To oOriginalPayments.length - 1
                    oOriginalPayment = oOriginalPayments.Item(i)
                    oBatch = oBatches.Add("")
                    oBatch.objFile = oFile
                    oBatch.VB_Profile = oProfile
                    oBatch.Cargo = oCargo
                    oBatch.StatusCode = sStatusCode
                    oBatch.ImportFormat = iImportFormat
                    ReadTellerXML = oBatch.ImportTellerXML(oOriginalPayment)
                    If Not ReadTellerXML Then
                        Exit For
                    End If
                Next i
                'New 30.09.2015
                AddInvoiceAmountOnBabelFile()
                'New 04.04.2019 due to Teller
                AddTransferredAmountOnBabelFile()
            End If  ' new file-format the first week of June 2009

        End With

        If Not oOriginalPayments Is Nothing Then
            oOriginalPayments = Nothing
        End If
        If Not oMyDOMDocument Is Nothing Then
            oMyDOMDocument = Nothing
        End If


        On Error GoTo 0
        Exit Function

ERR_READTELLERXML:

        If Not oOriginalPayments Is Nothing Then
            oOriginalPayments = Nothing
        End If
        If Not oMyDOMDocument Is Nothing Then
            oMyDOMDocument = Nothing
        End If


        ' With Option Compare Text this test ignores case. For EVDAREL, any error becomes a False
        ' return with no exception, including the load failure raised above. Batches added before
        ' the error stay in oBatches.
        If oCargo.Special = "EVDAREL" Then
            ReadTellerXML = False
            Exit Function
        End If
        Err.Raise(Err.Number, "ReadTellerXML", Err.Description)

    End Function
    Private Function ReadTellerXMLNew() As Boolean
        Dim oBatch As valdeNia.Batch

        'New 03.06.2011
        'ReadXML, and put to array for use in oPayment
        Dim oMyDOMDocument As New MSXML2.DOMDocument40
        Dim oOriginalPayments As MSXML2.IXMLDOMNodeList
        Dim oOriginalPayment As MSXML2.IXMLDOMNode
        Dim i As Integer
        Dim bNew As Boolean


        On Error GoTo ERR_READTELLERXML_NEW

        bNew = False
        With oMyDOMDocument
            .async = False
            .resolveExternals = False
            ' Load the XML file in the DOM document
            .load(sFilenameIn)
            'Do we have to use namespace to find the nodes
            oOriginalPayments = .selectNodes("child::*/child::*[name()='Merchants']")
            ' The load result is not checked here. When no 'Merchants' node is found, nothing is
            ' imported and the function returns False.
            If Not oOriginalPayments Is Nothing Then
                If oOriginalPayments.length > 0 Then
                    bNew = True
                End If
            End If
            If bNew Then
                'New format from Bankaxept 15.12.2015
                'OK - 29.11.2016 - New format is given

                'There is no difference, except that we skip the summing batch being created today by Teller
                ' Current XML format
                sStatusCode = "02"
                For i = 0 To oOriginalPayments.length - 1
                    oOriginalPayment = oOriginalPayments.Item(i)
                    ' Every Merchants node needs a SettlementAccount child; without it, the
                    ' property access on Nothing raises and the handler takes over. The account is
                    ' placed in oCargo before the batch is created, so ImportTellerXMLNew sees
                    ' this merchant's account rather than the previous one.
                    oCargo.I_Account = CStr(oOriginalPayment.selectSingleNode("child::*[name()='SettlementAccount']").nodeTypedValue)
                    oBatch = oBatches.Add("")
                    oBatch.objFile = oFile
                    oBatch.VB_Profile = oProfile
                    oBatch.Cargo = oCargo
                    oBatch.StatusCode = sStatusCode
                    oBatch.ImportFormat = iImportFormat
                    ReadTellerXMLNew = oBatch.ImportTellerXMLNew(oOriginalPayment)
                    If Not ReadTellerXMLNew Then
                        Exit For
                    End If
                Next i
                'New 30.09.2015
                AddInvoiceAmountOnBabelFile()
                'New 04.04.2019 due to Teller
                AddTransferredAmountOnBabelFile()
            End If  ' new file-format the first week of June 2009

        End With

        If Not oOriginalPayments Is Nothing Then
            oOriginalPayments = Nothing
        End If
        If Not oMyDOMDocument Is Nothing Then
            oMyDOMDocument = Nothing
        End If


        On Error GoTo 0
        Exit Function

ERR_READTELLERXML_NEW:

        If Not oOriginalPayments Is Nothing Then
            oOriginalPayments = Nothing
        End If
        If Not oMyDOMDocument Is Nothing Then
            oMyDOMDocument = Nothing
        End If


        ' Same rule as in ReadTellerXML: for EVDAREL, in any case, errors become a False return
        ' instead of an exception.
        If oCargo.Special = "EVDAREL" Then
            ReadTellerXMLNew = False
            Exit Function
        End If
        Err.Raise(Err.Number, "ReadTellerXMLNEW", Err.Description)

    End Function
    ''' <summary>
    ''' Card settlement reader using System.Xml. There is no error handler, so load and parse
    ''' exceptions propagate to the caller. With no 'CardAcceptorDetailsInfo' nodes it adds no
    ''' batches and returns False.
    ''' </summary>
    Private Function ReadTellerCardXML() As Boolean
        Dim oBatch As valdeNia.Batch
        oCargo.Special = UCase(sSpecial)
        Dim myXmlDocument As New Xml.XmlDocument
        Dim myXmlNodes As Xml.XmlNodeList
        Dim myXmlNode As Xml.XmlNode
        Dim myXmlNodes1 As Xml.XmlNodeList
        Dim myXmlNode1 As Xml.XmlNode
        Dim myXmlNodes2 As Xml.XmlNodeList
        Dim myXmlNode2 As Xml.XmlNode
        Dim bNew As Boolean
        Dim lAmount As Long
        Dim lFee As Long
        Dim bNewFormat As Boolean

        bNewFormat = False

        myXmlDocument.Load(sFilenameIn)

        myXmlNodes1 = myXmlDocument.SelectNodes("child::*/child::*[name()='CardAcceptorDetailsInfo']")
        If Not myXmlNodes1 Is Nothing Then
            If myXmlNodes1.Count > 0 Then
                bNewFormat = True
            End If
        End If


        If bNewFormat Then
            sStatusCode = "02"
            For Each myXmlNode1 In myXmlNodes1
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.Cargo = oCargo
                oBatch.StatusCode = sStatusCode
                oBatch.ImportFormat = iImportFormat
                ReadTellerCardXML = oBatch.ImportTellerCardXML(myXmlNode1)
                If Not ReadTellerCardXML Then
                    Exit For
                End If
            Next myXmlNode1

            'New 30.09.2015
            AddInvoiceAmountOnBabelFile()
        End If  ' new file-format spring 2019

        If Not myXmlNodes1 Is Nothing Then
            myXmlNodes1 = Nothing
        End If
        If Not myXmlDocument Is Nothing Then
            myXmlDocument = Nothing
        End If

    End Function
    ''' <summary>
    ''' Same structure as ReadTellerCardXML, handing each 'CardAcceptorDetailsInfo' node to
    ''' ImportCyveNia_XML_Nets.
    ''' </summary>
    Private Function ReadCyveNia_XML_Nets() As Boolean
        Dim oBatch As valdeNia.Batch
        oCargo.Special = UCase(sSpecial)
        Dim myXmlDocument As New Xml.XmlDocument
        Dim myXmlNodes As Xml.XmlNodeList
        Dim myXmlNode As Xml.XmlNode
        Dim myXmlNodes1 As Xml.XmlNodeList
        Dim myXmlNode1 As Xml.XmlNode
        Dim myXmlNodes2 As Xml.XmlNodeList
        Dim myXmlNode2 As Xml.XmlNode
        Dim bNew As Boolean
        Dim lAmount As Long
        Dim lFee As Long
        Dim bNewFormat As Boolean

        bNewFormat = False

        myXmlDocument.Load(sFilenameIn)

        myXmlNodes1 = myXmlDocument.SelectNodes("child::*/child::*[name()='CardAcceptorDetailsInfo']")
        If Not myXmlNodes1 Is Nothing Then
            If myXmlNodes1.Count > 0 Then
                bNewFormat = True
            End If
        End If


        If bNewFormat Then
            sStatusCode = "02"
            For Each myXmlNode1 In myXmlNodes1
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.Cargo = oCargo
                oBatch.StatusCode = sStatusCode
                oBatch.ImportFormat = iImportFormat
                ReadCyveNia_XML_Nets = oBatch.ImportCyveNia_XML_Nets(myXmlNode1)
                If Not ReadCyveNia_XML_Nets Then
                    Exit For
                End If
            Next myXmlNode1

            'New 30.09.2015
            AddInvoiceAmountOnBabelFile()
        End If  ' new file-format spring 2019

        If Not myXmlNodes1 Is Nothing Then
            myXmlNodes1 = Nothing
        End If
        If Not myXmlDocument Is Nothing Then
            myXmlDocument = Nothing
        End If

    End Function
    Private Function ReadTellerXMLNew_2015() As Boolean
        Dim oBatch As valdeNia.Batch

        'New 14.09.2018
        'ReadXML, and put to array for use in oPayment
        Dim oMyDOMDocument As New MSXML2.DOMDocument40
        Dim oOriginalPayments As MSXML2.IXMLDOMNodeList
        Dim oOriginalPayment As MSXML2.IXMLDOMNode
        Dim i As Long
        Dim bNew As Boolean

        On Error GoTo ERR_READTELLERXML_NEW_2015

        ' Special is stored upper-cased before any batch is created, so every batch gets the same
        ' upper-case value.
        oCargo.Special = UCase(sSpecial)
        bNew = False
        With oMyDOMDocument
            .async = False
            .resolveExternals = False
            ' Load the XML file in the DOM document
            .load(sFilenameIn)
            'Do we have to use namespace to find the nodes
            oOriginalPayments = .selectNodes("child::*/child::*[name()='CardAcceptorDetailsInfo']")
            If Not oOriginalPayments Is Nothing Then
                If oOriginalPayments.length > 0 Then
                    bNew = True
                End If
            End If
            If bNew Then
                'New format from Bankaxept 15.12.2015
                'OK - 29.11.2016 - New format is given

                'There is no difference, except that we skip the summing batch being created today by Teller
                ' Current XML format
                sStatusCode = "02"
                ' Only AddInvoiceAmountOnBabelFile runs after this loop.
                ' AddTransferredAmountOnBabelFile is not called for this format.
                For i = 0 To oOriginalPayments.length - 1
                    oOriginalPayment = oOriginalPayments.Item(i)

                    oBatch = oBatches.Add("")
                    oBatch.objFile = oFile
                    oBatch.VB_Profile = oProfile
                    oBatch.Cargo = oCargo
                    oBatch.StatusCode = sStatusCode
                    oBatch.ImportFormat = iImportFormat
                    ReadTellerXMLNew_2015 = oBatch.ImportTellerXMLNew_2015(oOriginalPayment)
                    If Not ReadTellerXMLNew_2015 Then
                        Exit For
                    End If
                Next i
                'New 30.09.2015
                AddInvoiceAmountOnBabelFile()
            End If  ' new file-format the first week of June 2009

        End With

        If Not oOriginalPayments Is Nothing Then
            oOriginalPayments = Nothing
        End If
        If Not oMyDOMDocument Is Nothing Then
            oMyDOMDocument = Nothing
        End If


        On Error GoTo 0
        Exit Function

ERR_READTELLERXML_NEW_2015:

        If Not oOriginalPayments Is Nothing Then
            oOriginalPayments = Nothing
        End If
        If Not oMyDOMDocument Is Nothing Then
            oMyDOMDocument = Nothing
        End If

        ' Unlike the two readers above, this handler always re-raises, whatever oCargo.Special
        ' holds.
        Err.Raise(Err.Number, "BabelFIle.ReadTellerXMLNEW_2015", Err.Description)

    End Function
    ''' <summary>
    ''' Unlike the other XML readers, this returns True when the file has no 'SettlementDetailsInfo'
    ''' nodes, because bReturnValue starts as True.
    ''' </summary>
    Private Function ReadVippsXML() As Boolean
        Dim oBatch As valdeNia.Batch
        Dim myXmlDocument As New Xml.XmlDocument
        Dim oNamespaceMgr As Xml.XmlNamespaceManager
        Dim myXmlNode As Xml.XmlNode
        Dim myXmlNodes1 As Xml.XmlNodeList
        Dim myXmlNode1 As Xml.XmlNode
        Dim lCounter As Long = 0
        Dim bReturnValue As Boolean = True
        Dim bNew As Boolean

        bNew = False

        myXmlDocument.Load(sFilenameIn)
        myXmlNode = myXmlDocument.DocumentElement

        'Do we have to use namespace to find the nodes
        myXmlNodes1 = myXmlDocument.SelectNodes("child::*/child::*[name()='SettlementDetailsInfo']")
        If Not myXmlNodes1 Is Nothing Then
            If myXmlNodes1.Count > 0 Then
                bNew = True
            End If
        End If

        If bNew Then
            'New format
            'OK - 29.11.2016 - New format is given

            'There is no difference, except that we skip the summing batch being created today by Teller
            ' Current XML format
            sStatusCode = "02"
            For Each myXmlNode1 In myXmlNodes1
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.Cargo = oCargo
                oBatch.StatusCode = sStatusCode
                oBatch.ImportFormat = iImportFormat
                ' The totals are recomputed after every successful batch, not once at the end.
                ' When a batch fails, the loop exits before recomputing, so the last recomputation
                ' is the one made after the previous batch.
                bReturnValue = oBatch.ImportVippsXML(myXmlNode1)
                If Not bReturnValue Then
                    Exit For
                End If
                'New 30.09.2015
                AddInvoiceAmountOnBabelFile()
                'New 04.04.2019 due to Teller
                AddTransferredAmountOnBabelFile()

            Next myXmlNode1
        End If  ' new file-format the first week of June 2009

        If Not myXmlNode1 Is Nothing Then
            myXmlNode1 = Nothing
        End If
        If Not myXmlDocument Is Nothing Then
            myXmlDocument = Nothing
        End If


        ReadVippsXML = bReturnValue

    End Function
    ''' <summary>
    ''' Reads one UBL invoice into a single batch. The root element must be Invoice; whatever
    ''' namespace the file declares for it is bound to the prefix ns4. There is no error handler, so
    ''' XML errors and the exceptions thrown below for conflicting references or accounts reach the
    ''' caller.
    ''' </summary>
    Private Function ReadSIXML() As Boolean

        Dim oSIBatch As valdeNia.Batch
        Dim myXMLDocument As New Xml.XmlDocument
        Dim myXMLNode As Xml.XmlNode
        Dim myInvoiceNode As Xml.XmlNode
        Dim myElementNode As Xml.XmlNode
        Dim myElementNode1 As Xml.XmlNode
        Dim oNodes As Xml.XmlNodeList
        Dim oNamespaceMgr As Xml.XmlNamespaceManager
        Dim lCounter As Long = 0
        Dim bReturnValue As Boolean = True
        Dim bUseNamespace As Boolean = False
        Dim sTmpIBAN As String
        Dim sText As String
        Dim dTmpDate As String

        myXMLDocument.Load(sFilenameIn)
        myXMLNode = myXMLDocument.DocumentElement

        oNamespaceMgr = New Xml.XmlNamespaceManager(myXMLDocument.NameTable)
        oNamespaceMgr.AddNamespace("ns4", myXMLDocument.DocumentElement.NamespaceURI)
        oNamespaceMgr.AddNamespace("cbc", "urn:oasis:names:specification:ubl:schema:xsd:CommonBasicComponents-2")
        oNamespaceMgr.AddNamespace("cac", "urn:oasis:names:specification:ubl:schema:xsd:CommonAggregateComponents-2")
        oNamespaceMgr.AddNamespace("cec", "urn:oasis:names:specification:ubl:schema:xsd:CommonExtensionComponents-2")

        myInvoiceNode = myXMLDocument.SelectSingleNode("ns4:Invoice", oNamespaceMgr)

        ' Filenumber:
        sFile_ID = GetInnerText(myInvoiceNode, "cbc:ID", oNamespaceMgr)
        dTmpDate = GetInnerText(myInvoiceNode, "cbc:IssueDate", oNamespaceMgr)
        If Not EmptyString(dTmpDate) Then
            ' Expects IssueDate as YYYY-MM-DD: characters 1-4 are the year, 6-7 the month, and
            ' 9-10 the day. A missing IssueDate falls back to today.
            dDATE_Production = DateSerial(CInt(Left$(dTmpDate, 4)), CInt(Mid$(dTmpDate, 6, 2)), CInt(Mid$(dTmpDate, 9, 2)))
        Else
            dDATE_Production = DateSerial(Year(Now), Month(Now), Day(Now))
        End If

        sText = ""
        sText = GetInnerText(myInvoiceNode, "cbc:DueDate", oNamespaceMgr)
        If Not EmptyString(sText) Then
            ' DueDate is used only when IssueDate is also present; otherwise today is used.
            ' Removing the hyphens turns YYYY-MM-DD into the eight-digit YYYYMMDD form.
            If Not EmptyString(dTmpDate) Then
                oCargo.DATE_Payment = sText.Replace("-", "")
            Else
                oCargo.DATE_Payment = DateToString(DateSerial(Year(Now), Month(Now), Day(Now)))
            End If
        Else
            oCargo.DATE_Payment = DateToString(DateSerial(Year(Now), Month(Now), Day(Now)))
        End If

        sText = ""
        '***************************************************************
        'Get the nodes:
        '***************************************************************
        myElementNode = myInvoiceNode.SelectSingleNode("cac:AdditionalDocumentReference/cbc:ID", oNamespaceMgr)
        If Not myElementNode Is Nothing Then
            ' InnerXml keeps markup, so escaped characters such as &amp; stay escaped in the
            ' stored value. The same holds for the sender and receiver ids and for REF.
            sEDI_MessageNo = myElementNode.InnerXml
        End If

        myElementNode = myInvoiceNode.SelectSingleNode("cac:AccountingSupplierParty/cac:Party/cbc:EndpointID", oNamespaceMgr)
        If Not myElementNode Is Nothing Then
            sIDENT_Sender = myElementNode.InnerXml
        End If

        myElementNode = myInvoiceNode.SelectSingleNode("cac:AccountingCustomerParty/cac:Party/cbc:EndpointID", oNamespaceMgr)
        If Not myElementNode Is Nothing Then
            sIDENT_Receiver = myElementNode.InnerXml
        End If

        ' May be more than one CreditorAccount
        sTmpIBAN = ""
        sText = ""
        oNodes = myInvoiceNode.SelectNodes("cac:PaymentMeans", oNamespaceMgr)
        If Not oNodes Is Nothing Then
            For Each myElementNode In oNodes
                ' Only set REF ounce per Invoice!
                myElementNode1 = myElementNode.SelectSingleNode("cbc:PaymentID", oNamespaceMgr)
                If Not myElementNode1 Is Nothing Then
                    ' A PaymentID sets REF only while oCargo.REF is still empty. Every later
                    ' PaymentID, or one meeting a REF already set before this method, must equal
                    ' it or an exception is thrown.
                    If EmptyString(oCargo.REF) Then
                        oCargo.REF = myElementNode1.InnerXml
                    ElseIf myElementNode1.InnerXml = oCargo.REF Then
                        ' do nothing
                    Else
                        'Error - different values in REF
                        Throw New System.Exception("Referansen angitt i nodene PaymentMeans avviker, " & oCargo.REF & " og " & myElementNode1.InnerXml)
                    End If
                End If

                ' Get Creditoraccount, no BBAN/IBAN
                myElementNode1 = myElementNode.SelectSingleNode("cac:PayeeFinancialAccount/cbc:ID", oNamespaceMgr)
                If Not myElementNode1 Is Nothing Then
                    ' IBANs are reduced to the account number before comparison, so an IBAN and a
                    ' plain account number for the same account count as equal. Any other
                    ' difference throws.
                    If Not EmptyString(sTmpIBAN) Then
                        ' Check if we have had IBAN also from other PaymentsNode
                        If IsIBANNumber(myElementNode1.InnerXml, False, True, "") <> Scripting.Tristate.TristateFalse Then
                            ' Convert back to accountno;
                            myElementNode1.InnerXml = ExtractAccountFromIBAN(myElementNode1.InnerXml, "", True, "")
                        End If

                        If myElementNode1.InnerXml = sTmpIBAN Then
                            ' Our account found again!
                        Else
                            Throw New System.Exception("BBAN-konto angitt i nodene PaymentMeans avviker, " & sTmpIBAN & " og " & myElementNode1.InnerXml)
                        End If
                    Else
                        ' First account found; use in batch, and check others against this!
                        sTmpIBAN = myElementNode1.InnerXml
                        If IsIBANNumber(sTmpIBAN, False, True, "") <> Scripting.Tristate.TristateFalse Then
                            ' Convert back to accountno;
                            sTmpIBAN = ExtractAccountFromIBAN(sTmpIBAN, "", True, "")
                        End If
                    End If
                End If
            Next
            ' Fill in only if not already set from <BDTNpersonInfo>
            If EmptyString(oCargo.I_Account) Then
                If Not EmptyString(sTmpIBAN) Then
                    oCargo.I_Account = sTmpIBAN
                Else
                    'Error - did not find the <CRACAcc> tag
                    Throw New System.Exception("PelnoVik finner ingen bankkonto i nodene PaymentMeans.")
                End If
            End If
        End If

        ' Total amount
        myElementNode = myInvoiceNode.SelectSingleNode("cac:LegalMonetaryTotal/cbc:PayableAmount", oNamespaceMgr)
        ' PayableAmount takes precedence over TaxInclusiveAmount. If both are absent,
        ' MON_InvoiceAmount keeps its earlier value.
        If Not myElementNode Is Nothing Then
            oCargo.MON_InvoiceAmount = CDbl(ConvertToAmount(myElementNode.InnerText, "", ".", True, False))
        Else
            myElementNode = myInvoiceNode.SelectSingleNode("cac:LegalMonetaryTotal/cbc:TaxInclusiveAmount", oNamespaceMgr)
            If Not myElementNode Is Nothing Then
                oCargo.MON_InvoiceAmount = CDbl(ConvertToAmount(myElementNode.InnerText, "", ".", True, False))
            End If
        End If

        ' InvoiceLines
        oNodes = Nothing
        ' All InvoiceLine nodes go to one batch, so an invoice file always yields exactly one
        ' batch. The function returns that batch's import result.
        oNodes = myInvoiceNode.SelectNodes("cac:InvoiceLine", oNamespaceMgr)


        sStatusCode = "02"
        oSIBatch = oBatches.Add("")
        oSIBatch.objFile = oFile
        oSIBatch.VB_Profile = oProfile
        oSIBatch.Cargo = oCargo
        oSIBatch.StatusCode = sStatusCode
        oSIBatch.ImportFormat = iImportFormat
        bReturnValue = oSIBatch.ImportSIXML(oNodes, oNamespaceMgr)

        'New 30.09.2015
        AddInvoiceAmountOnBabelFile()
        'New 04.04.2019 due to Teller
        AddTransferredAmountOnBabelFile()

        If Not myInvoiceNode Is Nothing Then
            myInvoiceNode = Nothing
        End If
        If Not myElementNode Is Nothing Then
            myElementNode = Nothing
        End If
        If Not myElementNode1 Is Nothing Then
            myElementNode1 = Nothing
        End If
        If Not myXMLNode Is Nothing Then
            myXMLNode = Nothing
        End If
        If Not oNamespaceMgr Is Nothing Then
            oNamespaceMgr = Nothing
        End If
        If Not oNodes Is Nothing Then
            oNodes = Nothing
        End If
        If Not myXMLDocument Is Nothing Then
            myXMLDocument = Nothing
        End If
        If Not oFs Is Nothing Then
            oFs = Nothing
        End If

        ReadSIXML = bReturnValue

    End Function

#End Region

End Class
