' Builds an ISO 20022 pain.002.001.03 customer payment status report from a collection of imported
' BabelFile objects and saves it to sFILE_Name. An XmlDocument holds the Document root and the
' CstmrPmtStsRpt frame, and one XmlWriter appended to that frame writes the group header once. It
' then writes, for each BabelFile, an original-group block and, for files whose status is not
' "01", batch and transaction rejection blocks. Namespace attributes go on the root only after the
' writer is closed, and the file is saved only if at least one BabelFile was visited. Every
' payment visited is flagged Exported, and any error is rethrown as a PaymentException.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Linq
Imports System
Imports System.IO
Imports System.Xml
Imports valdeNia.BabelFiles
Imports System.ServiceModel.Configuration

Partial Module WriteISO20022

    '-------------------------------------------------------------------------------------------------
    ' New PRFF function 10.09.2020
    '-------------------------------------------------------------------------------------------------
    Public Function WriteISO_Pain_002_001_03(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef sFILE_Name As String, ByRef iVB_Format_ID As Integer, ByRef sVB_I_Account As String, ByRef sVB_AdditionalID As String, ByRef sVB_CompanyNo As String, ByRef sVB_Branch As String, ByRef sVB_ClientNo As String, ByRef sSpecial As String, ByRef eBank As valdeNia.BabelFiles.Bank) As Boolean
        Dim ctrlLevel As BabelFiles.ControlLevel = BabelFiles.ControlLevel.NormalControl

        Dim xDoc As Xml.XmlDocument
        Dim xDec As Xml.XmlDeclaration
        Dim xSI As Xml.XmlAttribute
        Dim xDocEl As Xml.XmlElement
        Dim xFrameEl As Xml.XmlElement
        Dim xMndtRltdInf As Xml.XmlElement
        Dim xPrtry As Xml.XmlElement
        Dim sXMLNS As String
        Dim sXMLNameSpace As String
        Dim nEksportert As Double
        Dim bGrpHdrWritten As Boolean
        Dim sMessageID As String
        Dim sDato As String
        Dim nCounter As Integer
        Dim bBatchIsExported As Boolean
        Dim sBTformatsToUse As String = ""
        Dim sDDformatsToUse As String = ""
        Dim sPmtInfId As String = ""
        Dim sID As String = ""
        Dim bUseIDtype As Boolean = False
        Dim bVerifyControlSum As Boolean = False
        Dim sLocalAmountISOSymbol As String = ""
        Dim sAmount As String = ""
        Dim nAmount As Double = 0
        Dim bBankAccountWritten As Boolean = False
        Dim sAdditionalID As String = ""
        Dim sCompNo As String = ""
        Dim sStatusText As String = ""
        Dim bWriteDocument As Boolean = False
        Dim bBankDone As Boolean = False

        Try

            ctrlLevel = BabelFiles.ControlLevel.NoControl

            xDoc = New Xml.XmlDocument

            xDoc.PreserveWhitespace = True

            ' The declaration says UTF-8, which matches the StreamWriter used at the end, since
            ' its default encoding is UTF-8.
            xDec = xDoc.CreateXmlDeclaration("1.0", "UTF-8", "yes")


            'Reads the file version from valdeNia.dll
            'This is the version number for the entire solution, not just the current dll
            '15/04/2021 It looks like this hides partial version numbers
            Dim sVbBabelVersion As String = Replace(System.Diagnostics.FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\valdeNia.dll").ProductVersion, ".0.", ".", , , CompareMethod.Text)
            'Pain.002.001.03
            '<Document xmlns="urn:iso:std:iso:20022:tech:xsd:pain.002.001.03" xmlns:xsi="http://www.w3.org/2001/XMLSchema-instance" xsi:schemaLocation="urn:iso:std:iso:20022:tech:xsd:pain.002.001.03 pain.002.001.03.xsd">
            '   <CstmrPmtStsRpt>

            xDocEl = xDoc.CreateElement("Document")
            ' The root does not exist yet, so DocumentElement is Nothing and InsertBefore appends
            ' the declaration as the first child. Doing this before AppendChild of the root keeps
            ' the declaration ahead of the Document element in the output.
            xDoc.InsertBefore(xDec, xDoc.DocumentElement)
            xDoc.AppendChild(xDocEl)

            xFrameEl = xDoc.CreateElement("CstmrPmtStsRpt")
            xDocEl.AppendChild(xFrameEl)

            ' The writer streams nodes straight into CstmrPmtStsRpt. Every WriteStartElement below
            ' must be matched by a WriteEndElement in the same nesting, or the writer cannot close
            ' the fragment into the DOM.
            Using oWriter As System.Xml.XmlWriter = xFrameEl.CreateNavigator.AppendChild

                ' Each BabelFile adds its own OrgnlGrpInfAndSts and payment blocks, but the group
                ' header is written only while handling the first one, through bWriteDocument.
                For Each oBabel In oBabelFiles

                    ' Works out sCompNo, the customer identifier written in the second InitgPty
                    ' Othr. If no profile is in use, sCompNo keeps whatever an earlier BabelFile
                    ' set, or stays empty for the first.
                    If oBabel.VB_ProfileInUse Then
                        bGrpHdrWritten = False
                        For Each oFilesetup In oBabel.VB_Profile.FileSetups
                            ' Only the first client of a file setup is looked at. bGrpHdrWritten
                            ' stops the search once an identifier is found; if a setup has no
                            ' clients, the next setup's clients are tried.
                            If Not bGrpHdrWritten Then
                                For Each oClient In oFilesetup.Clients
                                    'Needed to attach AutoGiro ID to the CompanyNo itthis area, and not Client_ID as usual.
                                    sCompNo = oClient.CompNo
                                    ' Falls back from the client's CompNo to the file's
                                    ' IDENT_Receiver and throws if both are empty, so the header
                                    ' is never written without a customer identifier from one of
                                    ' these sources.
                                    If EmptyString(sCompNo) Then
                                        If EmptyString(oBabel.IDENT_Receiver) Then
                                            Throw New Exception("No ident for receiver is not stated in the setup nor in the imported file: %1.")
                                        Else
                                            sCompNo = oBabel.IDENT_Receiver
                                            bGrpHdrWritten = True
                                        End If
                                    Else
                                        bGrpHdrWritten = True
                                    End If
                                    Exit For
                                Next oClient
                            End If

                            ' A file setup whose ID equals iVB_Format_ID overrides sCompNo with
                            ' its trimmed CompanyNo when that is not empty. The loop stops there,
                            ' so later setups are never scanned.
                            If oFilesetup.FileSetup_ID = iVB_Format_ID Then
                                If EmptyString(oFilesetup.CompanyNo) Then
                                Else
                                    sCompNo = oFilesetup.CompanyNo.Trim
                                End If
                                Exit For
                            End If
                        Next oFilesetup
                    End If 'Profile is in use


                    ' bWriteDocument makes GrpHdr a one-time element, because the schema allows a
                    ' single group header even when several BabelFiles are written.
                    If Not bWriteDocument Then
                        oWriter.WriteStartElement("GrpHdr")

                        '<GrpHdr>
                        '    <!--MANDATORY-->
                        '    <!--
                        '  Unambiguous identification of the message.
                        '  -->
                        '    <MsgId>ING_credit_transfer_001</MsgId>
                        '    <CreDtTm>2005-06-16T08:00:00</CreDtTm>
                        '    <InitgPty>
                        '        <Id>
                        '            <OrgId>
                        '                <Othr>
                        '                    <Id>013</Id>
                        '                    <SchmeNm>
                        '                        <Cd>BANK</Cd>
                        '                    </SchmeNm>
                        '                </Othr>
                        '                <Othr>
                        '                    <Id>SigAcc13913</Id>
                        '                    <SchmeNm>
                        '                        <Cd>CUST</Cd>
                        '                    </SchmeNm>
                        '                </Othr>
                        '            </OrgId>
                        '        </Id>
                        '    </InitgPty>
                        '</GrpHdr>

                        'Dette burde skrives sånn:
                        'Create a unique messageID;
                        'Der må være minst blanktegn etc.

                        'Use MessageNo passed from 97.
                        sMessageID = ""
                        ' An empty EDI_MessageNo makes CreateMessageReference generate the ID;
                        ' otherwise the imported number is passed through
                        ' ValidateISO20022Characters first.
                        If EmptyString(oBabel.EDI_MessageNo) Then
                            sMessageID = CreateMessageReference(oBabel, nEksportert)
                        Else
                            sMessageID = ValidateISO20022Characters(oBabel.EDI_MessageNo, "EDI_MessageNo")
                        End If


                        'Max 35 tegn, og bruke alle siste tegnene

                        'MsgId
                        sID = Right(sMessageID, 35)
                        ' sID keeps the rightmost 35 characters of the message ID. For example, a
                        ' 40-character ID loses its first 5 characters and keeps its ending.
                        oWriter.WriteStartElement("MsgId")
                        oWriter.WriteString(sID)
                        oWriter.WriteEndElement() 'MsgId

                        'CreateDtTm
                        sID = ""

                        ' The creation timestamp is local time built as yyyy-MM-ddTHH:mm:ss, with
                        ' no fractional seconds and no zone offset.
                        Dim dNow As Date = Now
                        sID = Format(dNow, "yyyy-MM-dd")
                        sID = sID & "T"
                        sID = sID & Format(dNow, "HH") & ":" & Format(dNow, "mm") & ":" & Format(dNow, "ss")

                        oWriter.WriteStartElement("CreDtTm")
                        oWriter.WriteString(sID)
                        oWriter.WriteEndElement() 'CreDtTm

                        'InitgPty
                        oWriter.WriteStartElement("InitgPty")
                        oWriter.WriteStartElement("Id")
                        oWriter.WriteStartElement("OrgId")
                        oWriter.WriteStartElement("Othr")
                        oWriter.WriteStartElement("Id")

                        ' The first InitgPty Othr carries a fixed bank identifier with scheme code
                        ' BANK, chosen by eBank.
                        Select Case eBank

                            Case valdeNia.BabelFiles.Bank.Miderel_eGateway
                                oWriter.WriteString("NORDEAPROD")

                            Case Else
                                oWriter.WriteString("UNKNOWNBANK")
                                ' Only Miderel_eGateway is handled. Any other bank throws here and
                                ' jumps to the Catch before the export file is written, so no
                                ' report is produced for it.
                                Throw New Exception(LRS(15156, GetEnumBank(eBank), Nothing, Nothing))

                        End Select
                        oWriter.WriteEndElement() 'Id
                        oWriter.WriteStartElement("SchmeNm")
                        oWriter.WriteStartElement("Cd")
                        oWriter.WriteString("BANK")
                        oWriter.WriteEndElement() 'Cd
                        oWriter.WriteEndElement() 'SchmeNm
                        oWriter.WriteEndElement() 'Othr
                        ' The second Othr carries the customer identifier found above, with scheme
                        ' code CUST.
                        oWriter.WriteStartElement("Othr")
                        oWriter.WriteStartElement("Id")
                        'sCompNo brukes fra Miderel
                        oWriter.WriteString(sCompNo.Trim)
                        oWriter.WriteEndElement() 'Id
                        oWriter.WriteStartElement("SchmeNm")
                        oWriter.WriteStartElement("Cd")
                        oWriter.WriteString("CUST")
                        oWriter.WriteEndElement() 'Cd
                        oWriter.WriteEndElement() 'SchmeNm
                        oWriter.WriteEndElement() 'Othr
                        oWriter.WriteEndElement() 'OrgId
                        oWriter.WriteEndElement() 'Id
                        oWriter.WriteEndElement() 'InitgPty
                        oWriter.WriteEndElement() 'GrpHdr

                        ' Set only after GrpHdr has been fully closed, so later BabelFiles skip
                        ' straight to their own group blocks.
                        bWriteDocument = True

                    End If


                    'Original Payment Information and Status 2 11
                    'End-to-end identification assigned by the original initiating party,  ([1..n])
                    'forwarded throughout the transaction chain
                    '<OrgnlGrpInfAndSts>
                    '   <OrgnlMsgId>ING_credit_transfer_001</OrgnlMsgId>
                    '   <OrgnlMsgNmId>pain.001.001.03</OrgnlMsgNmId>
                    '   <GrpSts>ACTC</GrpSts>
                    '   <StsRsnInf>
                    '       <Rsn>
                    '           <Cd>AC03</Cd>
                    '       </Rsn>
                    '       <AddtlInf>Invalid account number</AddtlInf>
                    '   </StsRsnInf>
                    '</OrgnlGrpInfAndSts>
                    '<OrgnlPmtInfAndSts/>
                    '<TxInfAndSts/>


                    oWriter.WriteStartElement("OrgnlGrpInfAndSts")
                    oWriter.WriteStartElement("OrgnlMsgId")
                    ' The original message ID is the imported file's File_id. The original message
                    ' name is always pain.001.001.03, whatever format was imported.
                    oWriter.WriteString(oBabel.File_id)
                    oWriter.WriteEndElement() 'OrgnlMsgId
                    oWriter.WriteStartElement("OrgnlMsgNmId")
                    oWriter.WriteString("pain.001.001.03")
                    oWriter.WriteEndElement() 'OrgnlMsgNmId

                    'Miderel
                    'Prøv å fikse OrgnlCreDtTm fra UNBSegmentet
                    If Not EmptyString(oBabel.UNBSegmentet) Then
                        oWriter.WriteStartElement("OrgnlCreDtTm")
                        oWriter.WriteString(oBabel.UNBSegmentet.Trim)
                        oWriter.WriteEndElement() 'CreDtTm
                    Else
                        If eBank <> BabelFiles.Bank.Miderel_eGateway Then
                            oWriter.WriteStartElement("OrgnlCreDtTm")
                            sID = ""
                            Dim dNow As Date = Now
                            sID = Format(dNow, "yyyy-MM-dd")
                            sID = sID & "T"
                            sID = sID & Format(dNow, "HH") & ":" & Format(dNow, "mm") & ":" & Format(dNow, "ss")
                            oWriter.WriteString(sID)
                            oWriter.WriteEndElement() 'CreDtTm
                        End If
                    End If

                    ' The file-level StatusCode "01" counts as accepted. Any other value is
                    ' reported as rejected: as RJDT in GrpSts for other banks, or only through the
                    ' transaction blocks below for Miderel_eGateway.
                    Select Case eBank
                        Case BabelFiles.Bank.Miderel_eGateway
                            ' For Miderel GrpSts is written only for accepted files (status "01");
                            ' for any other status the group status is left out and the rejection
                            ' is carried per transaction.
                            If oBabel.StatusCode = "01" Then
                                oWriter.WriteStartElement("GrpSts")
                                oWriter.WriteString("ACTC")
                                oWriter.WriteEndElement() 'GrpSts
                            End If
                        Case Else
                            oWriter.WriteStartElement("GrpSts")
                            If oBabel.StatusCode = "01" Then
                                oWriter.WriteString("ACTC")
                            Else
                                oWriter.WriteString("RJDT")
                            End If
                            oWriter.WriteEndElement() 'GrpSts
                    End Select


                    'StsRsnInf 2 16
                    'Supplementary information, can be included here, or in the
                    'Transaction level of the message, Status Reason Information.
                    oWriter.WriteEndElement() 'OrgnlGrpInfAndSts

                    ' This is set for every BabelFile handled, so the report is saved whenever the
                    ' collection is not empty. With no BabelFiles, nothing is written and the
                    ' function still returns True.
                    bBatchIsExported = True
                    ' bBankDone records whether an OrgnlPmtInfAndSts element is open, so the close
                    ' after the payment loop matches exactly one open.
                    bBankDone = False

                    For Each oBatch In oBabel.Batches

                        ' For an accepted file, no batch or transaction detail is written. For a
                        ' rejected file, each batch opens its own OrgnlPmtInfAndSts, with the
                        ' trimmed batch REF_Own as OrgnlPmtInfId when present.
                        If oBabel.StatusCode = "01" Then
                        Else
                            oWriter.WriteStartElement("OrgnlPmtInfAndSts")
                            If Not EmptyString(oBatch.REF_Own) Then
                                oWriter.WriteStartElement("OrgnlPmtInfId")
                                oWriter.WriteString(oBatch.REF_Own.Trim)
                                oWriter.WriteEndElement() 'OrgnlMsgId
                            End If
                            bBankDone = True
                        End If

                        For Each oPayment In oBatch.Payments

                            ' Accepted payments are only flagged as exported. Each payment of a
                            ' rejected file gets a TxInfAndSts block with status RJCT.
                            If oBabel.StatusCode = "01" Then
                                oPayment.Exported = True
                            Else
                                ' Opens the batch block if none is open yet, so a TxInfAndSts is
                                ' never written straight under CstmrPmtStsRpt.
                                If Not bBankDone Then
                                    oWriter.WriteStartElement("OrgnlPmtInfAndSts")
                                    bBankDone = True
                                End If

                                oWriter.WriteStartElement("TxInfAndSts")
                                ' The instruction and end-to-end IDs are written only when not
                                ' empty, trimmed, in that order.
                                If Not EmptyString(oPayment.REF_Own) Then
                                    oWriter.WriteStartElement("OrgnlInstrId")
                                    oWriter.WriteString(oPayment.REF_Own.Trim)
                                    oWriter.WriteEndElement() 'OrgnlInstrId
                                End If
                                If Not EmptyString(oPayment.REF_EndToEnd) Then
                                    oWriter.WriteStartElement("OrgnlEndToEndId")
                                    oWriter.WriteString(oPayment.REF_EndToEnd.Trim)
                                    oWriter.WriteEndElement() 'OrgnlEndToEndId
                                End If

                                oWriter.WriteStartElement("TxSts")
                                oWriter.WriteString("RJCT")
                                oWriter.WriteEndElement() 'TxSts

                                oWriter.WriteStartElement("StsRsnInf")

                                oWriter.WriteStartElement("Rsn")
                                oWriter.WriteStartElement("Cd")
                                ' Payment status code "99" becomes the reason code NARR. Any other
                                ' code is copied as it stands, so an imported "AC03" is written as
                                ' AC03.
                                If oPayment.StatusCode = "99" Then
                                    oWriter.WriteString("NARR")
                                Else
                                    oWriter.WriteString(oPayment.StatusCode)
                                End If
                                oWriter.WriteEndElement() 'Cd
                                oWriter.WriteEndElement() 'Rsn

                                ' The payment's StatusText, trimmed, becomes the free-text
                                ' AddtlInf after the reason code; it is left out when empty.
                                If Not EmptyString(oPayment.StatusText) Then
                                    oWriter.WriteStartElement("AddtlInf")
                                    oWriter.WriteString(oPayment.StatusText.Trim)
                                    oWriter.WriteEndElement() 'AddtlInf
                                End If
                                oWriter.WriteEndElement() 'StsRsnInf

                                oWriter.WriteEndElement() 'TxInfAndSts
                                ' The flag is set only after the whole TxInfAndSts has been
                                ' written, so a payment whose block fails part-way is not marked
                                ' exported.
                                oPayment.Exported = True

                            End If

                        Next oPayment

                        ' Closes the batch block opened for a rejected file. For an accepted file
                        ' nothing was opened, and bBankDone is still False here.
                        If bBankDone Then
                            oWriter.WriteEndElement() 'OrgnlPmtInfAndSts
                        End If

                    Next oBatch

                Next oBabel

                ' Closing the writer commits the streamed nodes into the DOM. The namespaces and
                ' the save below must come after this point, or the saved XML would lack the
                ' report content.
                oWriter.Close()

            End Using


            If bBatchIsExported Then

                sXMLNS = "urn:iso:std:iso:20022:tech:xsd:pain.002.001.03"
                sXMLNameSpace = "http://www.w3.org/2001/XMLSchema-instance"

                ' The default namespace is added as a plain attribute only after all elements have
                ' been built without a namespace, so the saved text places every element in the
                ' pain.002.001.03 namespace.
                xDocEl.SetAttribute("xmlns", sXMLNS)

                ' Miderel gets only the default namespace; the xsi namespace and schemaLocation are
                ' added for other banks.
                If eBank <> BabelFiles.Bank.Miderel_eGateway Then
                    xDocEl.SetAttribute("xmlns:xsi", sXMLNameSpace)
                    ' schemaLocation is created in the XMLSchema-instance namespace declared on
                    ' the line above, and it pairs the pain.002 namespace with its XSD file name.
                    xDocEl.SetAttribute("schemaLocation", sXMLNameSpace, "urn:iso:std:iso:20022:tech:xsd:pain.002.001.03 pain.002.001.03.xsd")
                End If
                ' StreamWriter(path) overwrites any existing file at sFILE_Name and writes the
                ' whole document, declaration included, as one string.
                Using oExportfile As StreamWriter = New StreamWriter(sFILE_Name)
                    oExportfile.Write(xDoc.OuterXml)
                    oExportfile.Close()
                End Using

                xDoc = Nothing


            End If

        Catch ex As Exception

            ' Any failure, including the unsupported-bank exception and a missing receiver
            ' identifier, reaches the caller as a PaymentException. Its message is prefixed with
            ' the function name and it carries the export file name, so the function returns True
            ' only on success.
            Throw New Payment.PaymentException("Function: WriteISO_Pain_002_001_03" & vbCrLf & ex.Message, ex, oPayment, "", sFILE_Name)

        Finally

            ' The Finally block runs on both success and failure and drops the local references to
            ' the XML objects.
            If Not xMndtRltdInf Is Nothing Then
                xMndtRltdInf = Nothing
            End If
            If Not xPrtry Is Nothing Then
                xPrtry = Nothing
            End If
            If Not xDocEl Is Nothing Then
                xDocEl = Nothing
            End If
            If Not xFrameEl Is Nothing Then
                xFrameEl = Nothing
            End If
            If Not xDec Is Nothing Then
                xDec = Nothing
            End If
            If Not xDoc Is Nothing Then
                xDoc = Nothing
            End If

        End Try

        Return True

    End Function

End Module
