' Reads an EDIFACT interchange, already loaded as XML in oXMLDoc, into the file's batch, payment
' and invoice collections. Values are picked by property path through vbEDI_utils.GetPropValue and
' oEDIMapping. Interchange-level values such as sender, receiver, message number and status code
' are read first into the class's fields. CONTRL acknowledgements get one batch per UCM group, or
' a single batch when there is none, each with one payment and one invoice. Other formats get one
' batch per LIN, each filled by Batch.ImportEDI, and the amount totals are added after all batches
' exist.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Windows.Forms


Partial Public Class BabelFile
	
    Private Function ReadCREMULFile() As Boolean
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        ' Holds only the result of the last ImportEDI call; the CONTRL path and a file with no LIN
        ' leave it at its default False, and that is what the function returns.
        Dim Readed As Boolean
        Dim oXMLNodeList As MSXML2.IXMLDOMNodeList ' >>= MSXML4
        Dim oXMLNodeListLines As MSXML2.IXMLDOMNodeList ' >>= MSXML4
        Dim oXMLNode As MSXML2.IXMLDOMNode
        Dim oXMLNodeParent As MSXML2.IXMLDOMNode
        Dim oXMLElement As MSXML2.IXMLDOMElement
        Dim sDATEString As String
        ' Total from the SEQNO element's Number attribute, used as the denominator of the progress
        ' figure.
        Dim lSEQNONumber As Double
        ' Running count of payments imported so far, across all batches, for the progress figure.
        Dim dNumberOffset As Double
        Dim oCells As MSXML2.IXMLDOMNodeList
        Dim oCellNode As MSXML2.IXMLDOMNode 'selectSingleNode("//UNB")
        Dim oCellNodeParent As MSXML2.IXMLDOMNode
        Dim sResult As String
        Dim sDocType As String
        Dim sTemp As String
        Dim bReadLine As Boolean
        Dim sBackTo As String
        Dim sBackFrom As String
        Dim iGROUPCountSegment As Integer
        Dim iGROUPCountInSegment As Integer
        Dim index As Integer
		Dim bFirstGROUP As Boolean = True

        ' Counts LIN nodes whose value is 1 in VISMA_FOKUS PAYMUL/DEBMUL files; this number
        ' selects the UNH whose T0062 matches it.
        Dim iSCQCounterWithinGroup123 As Integer
        ' Reset to zero on each new LIN group and not read afterwards.
        Dim iSCQCounterWithinGroup321 As Integer

        iGROUPCountSegment = 0
        iGROUPCountInSegment = 0
        iSCQCounterWithinGroup321 = 0
        iSCQCounterWithinGroup123 = 0

        Dim iUNHCounter As Integer = 0
        Dim iLINCounter As Integer = 0

        ' XOKNET CHANGES
        oCargo.Bank = eBank

        ' Formats not listed leave sStatusCode as it was; for CONTRL it is overwritten from the
        ' file below.
        Select Case iImportFormat   ' XNET 04.11.2015 - Changed to test on iImportFormat and added DK
            Case BabelFiles.FileType.Bank_DK_BankReport
                sStatusCode = "02"
            Case BabelFiles.FileType.A03
                sStatusCode = "00"
            Case BabelFiles.FileType.Pain_00200103
                sStatusCode = "01"
            Case BabelFiles.FileType.TBIO, BabelFiles.FileType.CustomerCreditReport, BabelFiles.FileType.CustomerReport
                sStatusCode = "02"
            Case BabelFiles.FileType.CustomerStatusreport
                'Do nothing
            Case Else
                'Do nothing
        End Select

        ' The document must contain a UNB and a UNG/GROUP/UNH path; if either is missing,
        ' selectSingleNode returns Nothing and reading parentNode throws.
        oCellNode = oXMLDoc.selectSingleNode("//UNB").parentNode
        oXMLNodeParent = oXMLDoc.selectSingleNode("//UNB/UNG/GROUP/UNH").parentNode
        sDocType = bb_utils.GetEnumFileType(iImportFormat) '16.11.2020


        ' Sender, receiver and UNB text are read relative to the UNB's parent for every format;
        ' later values come from the message group instead.
        sIDENT_Sender = vbEDI_utils.GetPropValue("babelfile/ident_sender", oCellNode, oEDIMapping, 0)
        sIDENT_Receiver = vbEDI_utils.GetPropValue("babelfile/ident_receiver", oCellNode, oEDIMapping, 0)
        sUNBSegmentet = vbEDI_utils.GetPropValue("babelfile/unb_segment", oCellNode, oEDIMapping, 0) ' XNET 20.11.2013
        If iImportFormat = BabelFiles.FileType.CONTRL Then
            sEDI_MessageNo = vbEDI_utils.GetPropValue("babelfile/edi_messageno", oXMLNodeParent, oEDIMapping, 0)
            sFile_ID = sEDI_MessageNo
            sBackTo = vbEDI_utils.GetPropValue("babelfile/ident_originalreceiver", oXMLNodeParent, oEDIMapping, 0)

            sBackFrom = vbEDI_utils.GetPropValue("babelfile/ident_originalsender", oXMLNodeParent, oEDIMapping, 0)
            sStatusCode = vbEDI_utils.GetPropValue("babelfile/statuscode", oXMLNodeParent, oEDIMapping, 0)
            ' Status 4 is replaced by the second status value when the file carries one, otherwise
            ' 4 stays.
            If sStatusCode = "4" Then
                sTemp = ""
                sTemp = vbEDI_utils.GetPropValue("babelfile/statuscode2", oXMLNodeParent, oEDIMapping, 0)
                If Not vb_Utils.EmptyString(sTemp) Then
                    sStatusCode = sTemp
                End If
            End If

            oXMLNodeList = oXMLDoc.selectNodes("//UNB/UNG/GROUP/GROUP/UCM")
            ' Without any UCM, one batch is still created so that the status code has a batch and
            ' payment to travel on.
            If oXMLNodeList.length = 0 Then
                '  If no CREMENT, then no CREMUL
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.Cargo = oCargo
                oBatch.ImportFormat = CShort(iImportFormat)
                oBatch.StatusCode = sStatusCode
                oPayment = oBatch.Payments.Add("")
                oPayment.Cargo = oCargo
                oPayment.StatusCode = oBatch.StatusCode
                oInvoice = oPayment.Invoices.Add("")
                '06.07.2016 oInvoice moved outside the If condition
                If bProfileInUse Then

                    '27.11.2020 moved inside the condition
                    oPayment.VB_Profile = oProfile
                    ' The account number literal is passed through CheckAccountNo to set the
                    ' payment's output file ID from the profile.
                    oPayment.VB_FilenameOut_ID = resource.CheckAccountNo("99999999999", "", oProfile, False)

                    oInvoice.VB_Profile = oProfile
                End If

                ' Copies the raw UNH and UCI total texts onto the single batch for VISMA_FOKUS.
                If oCargo.Special = "VISMA_FOKUS" Then
                    oCells = oXMLDoc.selectNodes("//UNB/UNG/GROUP/UNH")
                    nNo_Of_Transactions = oCells.length
                    For index = 0 To oCells.length - 1
                        oXMLNode = oCells.get_item(index)

                        ' Child nodes are walked by count with nextSibling; the walk stops at the
                        ' first TGUNHTOTAL child.
                        iGROUPCountSegment = oXMLNode.childNodes.length
                        oXMLNode = oXMLNode.firstChild
                        For iGROUPCountInSegment = 0 To iGROUPCountSegment - 1

                            If oXMLNode.baseName = "TGUNHTOTAL" Then
                                oBatch.UNHString = oXMLNode.nodeTypedValue
                                Exit For
                            End If
                            oXMLNode = oXMLNode.nextSibling

                        Next iGROUPCountInSegment

                        ' Only the first UNH with a non-empty total string is used; later UNH
                        ' nodes are skipped.
                        If Not vb_Utils.EmptyString(oBatch.UNHString) Then
                            Exit For
                        End If
                    Next
                    oCells = oXMLDoc.selectNodes("//UNB/UNG/GROUP/UCI")
                    For index = 0 To oCells.length - 1 'AllUCI are in 1 Segment!
                        oXMLNode = oCells.get_item(index)

                        iGROUPCountSegment = oXMLNode.childNodes.length
                        oXMLNode = oXMLNode.firstChild
                        For iGROUPCountInSegment = 0 To iGROUPCountSegment - 1

                            ' Same sibling walk as for UNH, stopping at the TGUCITOTAL child.
                            If oXMLNode.baseName = "TGUCITOTAL" Then
                                oBatch.UCIString = oXMLNode.nodeTypedValue
                                Exit For
                            End If
                            oXMLNode = oXMLNode.nextSibling

                        Next iGROUPCountInSegment

                        If Not vb_Utils.EmptyString(oBatch.UCIString) Then
                            Exit For
                        End If
                    Next
                    If Not oXMLNode Is Nothing Then
                        oXMLNode = Nothing
                    End If

                End If


            Else
                'Has at least 1 CREMENT
                For index = 0 To oXMLNodeList.length - 1
                    ' Each UCM gets its own batch, and the batch's reference and status are read
                    ' from the UCM's enclosing group.
                    oCellNodeParent = oXMLNodeList.get_item(index).parentNode
                    oBatch = oBatches.Add("")
                    oBatch.objFile = oFile
                    oBatch.VB_Profile = oProfile
                    oBatch.Cargo = oCargo
                    oBatch.ImportFormat = CShort(iImportFormat)
                    oBatch.REF_Own = vbEDI_utils.GetPropValue("batch/ref_own", oCellNodeParent, oEDIMapping, 0)
                    sTemp = ""
                    sTemp = vbEDI_utils.GetPropValue("batch/statuscode", oCellNodeParent, oEDIMapping, 0)
                    oBatch.StatusCode = sTemp
                    ' As at interchange level, status 4 is overridden only when a non-empty second
                    ' status value exists.
                    If oBatch.StatusCode = "4" Then
                        sTemp = ""
                        sTemp = vbEDI_utils.GetPropValue("batch/statuscode2", oCellNodeParent, oEDIMapping, 0)
                        If Not vb_Utils.EmptyString(sTemp) Then
                            oBatch.StatusCode = sTemp
                        End If
                    End If
                    oPayment = oBatch.Payments.Add("")

                    oPayment.Cargo = oCargo
                    oPayment.StatusCode = oBatch.StatusCode

                    ' Each batch holds exactly one payment with one invoice on this path.
                    oInvoice = oPayment.Invoices.Add("")
                    If bProfileInUse Then
                        oPayment.VB_Profile = oProfile

                        '27.11.2020 moved inside the condition
                        oPayment.VB_FilenameOut_ID = resource.CheckAccountNo("99999999999", "", oProfile, False)

                        oInvoice.VB_Profile = oProfile
                    End If


                Next
            End If
            oXMLNodeParent = Nothing
            oXMLNodeList = Nothing
        Else

            sUNHSegmentet = vbEDI_utils.GetPropValue("babelfile/unh_segment", oXMLNodeParent, oEDIMapping, 0) ' XNET 20.11.2013
            sDATEString = vbEDI_utils.GetPropValue("babelfile/date_production", oXMLNodeParent, oEDIMapping, 0)
            ' The first eight characters are taken as year (four), month (two) and day (two); a
            ' shorter or non-numeric string makes CInt throw.
            dDATE_Production = DateSerial(CInt(Mid(sDATEString, 1, 4)), CInt(Mid(sDATEString, 5, 2)), CInt(Mid(sDATEString, 7, 2)))
            Select Case eBank
                Case BabelFiles.Bank.Miderel_NO
                    ' The production date text is prefixed to the message number and the result is
                    ' cut to 35 characters.
                    sEDI_MessageNo = Left(sDATEString & vbEDI_utils.GetPropValue("babelfile/edi_messageno", oXMLNodeParent, oEDIMapping, 0), 35)

                Case BabelFiles.Bank.BBS '17.07.2018
                    ' For BANSTA and DEBMUL the number is read from the message group, for other
                    ' BBS formats from the UNB level.
                    If iImportFormat = BabelFiles.FileType.BANSTA Or iImportFormat = BabelFiles.FileType.DEBMUL Then
                        sEDI_MessageNo = vbEDI_utils.GetPropValue("babelfile/edi_messageno", oXMLNodeParent, oEDIMapping, 0)
                    Else
                        sEDI_MessageNo = vbEDI_utils.GetPropValue("babelfile/edi_messageno", oCellNode, oEDIMapping, 0)
                    End If
                Case BabelFiles.Bank.No_Telepay_Unik
                    ' sTemp is not assigned earlier on this path, so the value before the cap is
                    ' the interchange reference followed by the message number.
                    sTemp = sTemp & vbEDI_utils.GetPropValue("babelfile/interchangereference", oCellNode, oEDIMapping, 0)
                    sEDI_MessageNo = Left(sTemp & vbEDI_utils.GetPropValue("babelfile/edi_messageno", oXMLNodeParent, oEDIMapping, 0), 35)
                Case BabelFiles.Bank.No_Nets_Copy
                    sTemp = vbEDI_utils.GetPropValue("babelfile/useraccount", oCellNode, oEDIMapping, 0)
                    sTemp = sTemp & vbEDI_utils.GetPropValue("babelfile/interchangereference", oCellNode, oEDIMapping, 0)
                    sEDI_MessageNo = sTemp & vbEDI_utils.GetPropValue("babelfile/edi_messageno", oXMLNodeParent, oEDIMapping, 0)
                ' The user account, interchange reference and message number are joined with no
                ' 35-character cap, unlike Miderel.
                Case BabelFiles.Bank.ZenmeTro, BabelFiles.Bank.No_Nets_Avtalegiro
                    sTemp = vbEDI_utils.GetPropValue("babelfile/useraccount", oCellNode, oEDIMapping, 0)
                    sTemp = sTemp & vbEDI_utils.GetPropValue("babelfile/interchangereference", oCellNode, oEDIMapping, 0)
                    sEDI_MessageNo = sTemp & vbEDI_utils.GetPropValue("babelfile/edi_messageno", oXMLNodeParent, oEDIMapping, 0)
                Case Else
                    ' The literal is 16 characters, so comparing it with a 16-character prefix
                    ' matches any sSpecial that starts with that text, ignoring case under Option
                    ' Compare Text.
                    If Left(sSpecial, 16) = "VALROBEX_PAIN001" Then
                        'Doesn't exist a message reference for each transactions in PAIN.001
                        sEDI_MessageNo = sTemp & vbEDI_utils.GetPropValue("babelfile/interchangereference", oCellNode, oEDIMapping, 0)
                    Else
                        sEDI_MessageNo = vbEDI_utils.GetPropValue("babelfile/edi_messageno", oXMLNodeParent, oEDIMapping, 0)
                    End If
            End Select


            sFile_ID = sEDI_MessageNo
            oXMLNodeParent = Nothing
            oXMLNodeListLines = oXMLDoc.selectNodes("//UNB/UNG/GROUP/GROUP/LIN")
            oXMLElement = oXMLDoc.selectSingleNode("//EDIFACT/SEQNO")
            ' Val yields 0 for a missing or non-numeric attribute.
            lSEQNONumber = Val(oXMLElement.getAttribute("Number"))
            oXMLElement = Nothing
            dNumberOffset = 0
            ' One batch per LIN node; each batch's content comes from ImportEDI on the LIN's
            ' parent group.
            For index = 0 To oXMLNodeListLines.length - 1

                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.Cargo = oCargo
                oBatch.ImportFormat = CShort(iImportFormat)
                oBatch.StatusCode = sStatusCode ' XNET 3/9-2015 sResult
                ' For BANSTA - replace date with newly created message
                If iImportFormat = BabelFiles.FileType.BANSTA Then
                    ' Only BANSTA batches get the production date set here; other formats leave it
                    ' to ImportEDI.
                    oBatch.DATE_Production = vb_Utils.DateToString(dDATE_Production)
                End If

                If oCargo.Special = "VISMA_FOKUS" Then

                    If iImportFormat = BabelFiles.FileType.PAYMUL Or iImportFormat = BabelFiles.FileType.DEBMUL Then
                        ' A LIN whose value is 1 starts a new group; for LIN values 1, 2, 1 the
                        ' counter reads 1, 1, 2.
                        If oXMLNodeListLines.get_item(index).nodeTypedValue = 1 Then 'This is a good way to determine a new batch.
                            iSCQCounterWithinGroup123 += 1 'Set counter to next batch in this group (123..)
                            iSCQCounterWithinGroup321 = 0 'Set counter to zero enclosing batches within this group (321..)
                        Else 'Enclosingbatches
                        End If

                        ' Get number of Transactions
                        If nNo_Of_Transactions = 0 Then
                            'Only done once, because of nNo_Of_Transactions = 0
                            oCells = oXMLDoc.selectNodes("/EDIFACT/UNB/UNG/GROUP/UNH")
                            nNo_Of_Transactions = oCells.length
                            oCells = Nothing
                        End If

                        ' Str puts a leading space before positive numbers, which Trim removes;
                        ' counter 2 gives the filter T0062 = '2'.
                        sTemp = "/EDIFACT/UNB/UNG/GROUP/UNH/TG010[T0062 = '" & Trim(Str(iSCQCounterWithinGroup123)) & "']"
                        'UNH-T0062
                        oXMLNode = oXMLDoc.selectSingleNode(sTemp).parentNode


                        oBatch.UNHString = oXMLNode.nodeTypedValue
                        ' Expects BGM right after UNH; if it is not there, BGMString is left unset
                        ' but the walk still moves on.
                        oXMLNode = oXMLNode.nextSibling

                        If oXMLNode.nodeName = "BGM" Then
                            oBatch.BGMString = oXMLNode.nodeTypedValue
                        End If

                        ' Two further siblings are skipped to reach the group that holds the
                        ' agreement details.
                        oXMLNode = oXMLNode.nextSibling
                        oXMLNode = oXMLNode.nextSibling
                        If oXMLNode.nodeName = "GROUP" Then
                            ' NADString is built as user number, "+", EDI reference, ":",
                            ' agreement, each read from that group.
                            sTemp = vbEDI_utils.GetPropValue("babelfile/vf_brugerno", oXMLNode, oEDIMapping, 0) & "+" & vbEDI_utils.GetPropValue("babelfile/vf_ediref", oXMLNode, oEDIMapping, 0) & ":" & vbEDI_utils.GetPropValue("babelfile/vf_avtale", oXMLNode, oEDIMapping, 0)
                            oBatch.NADString = sTemp
                        End If
                    End If

                End If
                Readed = oBatch.ImportEDI(oXMLNodeListLines.get_item(index).parentNode, oEDIMapping, iFileSetup_ID)
                ' Item(index + 1) is the batch added in this pass only when oBatches was empty
                ' before the loop, as the collection is 1-based.
                dNumberOffset = dNumberOffset + oBatches.Item(index + 1).Payments.Count

                ' Maps import progress to the 50–100 range; with 30 of 120 payments done, 30 / 120
                ' * 100 / 2 + 50 = 62.5.
                RaiseEvent ProgressUpdated(dNumberOffset / lSEQNONumber * 100 / 2 + 50)
            Next


            oXMLNodeListLines = Nothing
            ' Run once, after every batch has been imported by ImportEDI; their Boolean results go
            ' to bReadLine and do not affect the return value.
            bReadLine = AddInvoiceAmountOnBabelFile()
            bReadLine = AddTransferredAmountOnBabelFile()

        End If
        ReadCREMULFile = Readed
    End Function
End Class
