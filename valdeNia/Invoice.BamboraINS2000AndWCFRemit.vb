' Reads the invoice level of several import formats (fixed-width bank records, XML payment nodes,
' delimited CSV lines, a remittance transfer object and segmented SAP records) into the shared
' invoice fields: own reference, amounts, unique id and Freetext lines. The line-based readers
' share sImportLineBuffer and oFile with the caller. The caller must already have placed the
' invoice's first record in the buffer. They keep reading until a record for another level appears
' and return that unconsumed line, so the caller can go on from it. Option Compare Text makes
' every string comparison here case-insensitive, including the Select Case on record codes and the
' oCargo.Special checks.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Invoice

    ' One Freetext object for each group of text

    Private Function ReadABNAmroBTL91() As String
        Dim oFreetext As Freetext
        Dim bWithInvoice As Boolean

        ' The first pass works on the record the caller left in the buffer, and no new record is
        ' read until a "21" or "24" record has been handled.
        bWithInvoice = False
        Do While True
            ' The record type is taken from the first two characters of the line.
            Select Case Mid(sImportLineBuffer, 1, 2)

                ' A "31" record is left unconsumed in the buffer and returned, so the caller can
                ' process it.
                Case "31"
                    ' No invoice matching
                    Exit Do
                Case "21", "24"
                    oFreetext = oFreetexts.Add("")
                    ' Each text record holds four 35-character fields at positions 7, 42, 77 and
                    ' 112. The first is always stored even when blank, while the other three are
                    ' stored only when not empty.
                    oFreetext.Text = Mid(sImportLineBuffer, 7, 35)
                    If Not EmptyString((Mid(sImportLineBuffer, 42, 35))) Then
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = Mid(sImportLineBuffer, 42, 35)
                    End If
                    If Not EmptyString((Mid(sImportLineBuffer, 77, 35))) Then
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = Mid(sImportLineBuffer, 77, 35)
                    End If
                    If Not EmptyString((Mid(sImportLineBuffer, 112, 35))) Then
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = Mid(sImportLineBuffer, 112, 35)
                    End If

                    bWithInvoice = True
                Case Else
                    '99 - ImportFormat is not supported by SpecialInvoice
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-008", "", "", "", 0)
            End Select

            ' At end of stream the loop leaves without reading, so the returned buffer is the last
            ' line already handled.
            If oFile.AtEndOfStream Then Exit Do

            If bWithInvoice Then
                sImportLineBuffer = ReadRecords.ReadABNAmroBTL91Record(oFile)
            End If
        Loop

        ' The caller receives the next unprocessed record, or the last line read at end of file.
        ReadABNAmroBTL91 = sImportLineBuffer

    End Function
    Private Function ReadINS2000(ByRef nodPaymentDetails As System.Xml.XmlNode) As Boolean
        Dim bContinue As Boolean
        Dim oFreetext As Freetext
        Dim sTmp As String
        Dim nLength As Double
        Dim nodeList As System.Xml.XmlNodeList

        bContinue = True

        ' Own reference is TRANSACTIONID and OURREF joined by "-", for example "123" and "A7" give
        ' "123-A7". Both elements must exist, because SelectSingleNode returns Nothing for a
        ' missing node and the InnerText access then throws.
        sREF_Own = nodPaymentDetails.SelectSingleNode("child::*[name()='TRANSACTIONID']").InnerText
        sREF_Own = sREF_Own & "-" & nodPaymentDetails.SelectSingleNode("child::*[name()='OURREF']").InnerText
        ' Val always reads "." as the decimal point and stops at the first character it cannot
        ' parse. The result is scaled to hundredths, so "125.50" gives 12550.
        nMON_InvoiceAmount = Val(nodPaymentDetails.SelectSingleNode("child::*[name()='AMOUNT']").InnerText) * 100

        ' Additional information
        ' --------------------------
        nodeList = nodPaymentDetails.SelectNodes("child::*[name()='TEXTMESSAGE']")
        ' When there are several TEXTMESSAGE elements, only the first one is used.
        If nodeList.Count > 0 Then

            sTmp = nodPaymentDetails.SelectSingleNode("child::*[name()='TEXTMESSAGE']").InnerText

            ' A leading "*" marks the message as a unique id rather than free text, so "*12345"
            ' sets sUnique_Id to "12345" and adds no Freetext.
            If Left(sTmp, 1) = "*" Then
                sUnique_Id = Mid(sTmp, 2)
            Else
                nLength = Len(sTmp)
                ' The message is cut into 40-character lines, at most four of them. The fourth
                ' line takes everything from position 121 on, so 150 characters give lines of 40,
                ' 40, 40 and 30, and 80 characters give two lines of 40.
                Select Case nLength
                    Case 0
                        ' Do nothing

                    Case Is < 41
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = sTmp
                    Case Is < 81
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = Left(sTmp, 40)
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = Mid(sTmp, 41)
                        ' Is between 40 and 80
                    Case Is < 121
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = Left(sTmp, 40)
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = Mid(sTmp, 41, 40)
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = Mid(sTmp, 81) '121-40=81
                    Case Else
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = Left(sTmp, 40)
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = Mid(sTmp, 41, 40)
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = Mid(sTmp, 81, 40)
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = Mid(sTmp, 121)
                End Select
            End If
        End If

        ' This bank code and text are set for every invoice read by this method, whatever the node
        ' contains.
        sSTATEBANK_Code = "29"
        sSTATEBANK_Text = "Forsikring"

        ReadINS2000 = bContinue
    End Function
    Private Function ReadBambora_XML(ByRef nodPaymentDetails As System.Xml.XmlNode) As Boolean
        ' Any runtime error jumps to gotError, which re-raises it with this method named as the
        ' source.
        On Error GoTo gotError

        Dim bContinue As Boolean
        Dim oFreetext As Freetext
        Dim sAdditionalText As String
        Dim sTmp As String

        bContinue = True

        sTmp = ""

        '22.01.2018 - New way of reading amounts

        sTmp = GetInnerText(nodPaymentDetails, "TransactionAmountPresented", Nothing)
        ' When TransactionAmountPresented is empty, the reader falls back to
        ' EstimatedSettlementValue, and if both are empty the amount becomes 0.
        If sTmp = "" Then
            sTmp = GetInnerText(nodPaymentDetails, "EstimatedSettlementValue", Nothing)
        End If
        If sTmp = "" Then
            nMON_InvoiceAmount = 0
        Else
            ' The value from Val is stored as given, with no scaling by 100, unlike the INS2000
            ' and eGlobal readers.
            nMON_InvoiceAmount = Val(sTmp)
        End If

        nMON_TransferredAmount = nMON_InvoiceAmount

        ' The free text is the reference, a space and the formatted amount. Because of the space
        ' its length is never 0, so the empty case below is never taken.
        sAdditionalText = GetInnerText(nodPaymentDetails, "AdditionalReferenceNumber", Nothing) & " " & ConvertFromAmountToString(nMON_InvoiceAmount, ".", ",")
        sUnique_Id = GetInnerText(nodPaymentDetails, "AdditionalReferenceNumber", Nothing)

        ' 23.02.2018
        If oCargo.Special = "GARNOTO_K90" Or oCargo.Special = "GARNOTO_K90NY" Then
            ' For these special profiles the reference also serves as match id and invoice number.
            sMATCH_ID = sUnique_Id
            sInvoiceNo = sUnique_Id
        End If

        If oCargo.Special = "GARTEVO" Then
            sInvoiceNo = sUnique_Id
        End If

        Select Case Len(sAdditionalText)
            Case 0
                ' Do nothing

            Case Is < 41
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = sAdditionalText
            Case Is < 81
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = Left(sAdditionalText, 40)
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = Mid(sAdditionalText, 41)
                ' Is between 40 and 80
            Case Is < 121
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = Left(sAdditionalText, 40)
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = Mid(sAdditionalText, 41, 40)
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = Mid(sAdditionalText, 81) '121-40=81
            Case Else
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = Left(sAdditionalText, 40)
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = Mid(sAdditionalText, 41, 40)
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = Mid(sAdditionalText, 81, 40)
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = Mid(sAdditionalText, 121)
        End Select

        ReadBambora_XML = bContinue
        On Error GoTo 0
        Exit Function

gotError:

        ' Because the node is passed ByRef, the caller's variable is set to Nothing before the
        ' error is re-raised.
        If Not nodPaymentDetails Is Nothing Then
            nodPaymentDetails = Nothing

        End If

        Err.Raise(Err.Number, "ReadBambora_XML - Payment", Err.Description)

    End Function
    Private Function ReadBambora_CSV() As String
        Dim oFreetext As Freetext
        Dim sAdditionalText As String
        Dim sTmp As String
        Dim sDelim As String
        Dim sQualifier As String

        ' The default layout uses ";" with no qualifier.
        sQualifier = ""
        ' The default format uses ";" with no qualifier. GARTEVO uses "," with double-quoted
        ' fields.
        sDelim = ";"
        If oCargo.Special = "GARTEVO" Then
            sDelim = ","
            sQualifier = """"
        End If
        ' The String result is only ever set here, and under Option Strict Off True becomes the
        ' text "True".
        ReadBambora_CSV = True

        sTmp = ""
        ' Field 7 decides which column holds the amount, for example a line whose field 7 is
        ' "63543474" takes its amount from field 30.
        sTmp = xDelim(sImportLineBuffer, sDelim, 7, sQualifier, "", "")
        Select Case sTmp
            Case "63543425", "63543458", "63543466"
                sTmp = xDelim(sImportLineBuffer, sDelim, 23, sQualifier, "", "")
            Case "63543474", "63543490", "63543417"
                sTmp = xDelim(sImportLineBuffer, sDelim, 30, sQualifier, "", "")

            Case Else
                ' Codes not listed read field 26 and fall back to field 23 when that field is
                ' empty.
                sTmp = xDelim(sImportLineBuffer, sDelim, 26, sQualifier, "", "")
                If sTmp = "" Then
                    sTmp = xDelim(sImportLineBuffer, sDelim, 23, sQualifier, "", "")
                End If
        End Select

        ' An empty amount field gives an invoice amount of 0, and the transferred amount always
        ' copies the invoice amount.
        If Not sTmp = vbNullString Then
            nMON_InvoiceAmount = ConvertToAmount(sTmp, "", ".", True, False)
        Else
            nMON_InvoiceAmount = 0
        End If
        nMON_TransferredAmount = nMON_InvoiceAmount

        ' Field 17 becomes both the unique id and the first part of the free text, which is built
        ' the same way as in the Bambora XML reader.
        sTmp = xDelim(sImportLineBuffer, sDelim, 17, sQualifier, "", "")
        sAdditionalText = sTmp & " " & ConvertFromAmountToString(nMON_InvoiceAmount, ".", ",")
        sUnique_Id = sTmp

        If oCargo.Special = "GARTEVO" Then
            sInvoiceNo = sUnique_Id
        End If

        ' The same 40-character split as the XML readers is used, with at most four lines and no
        ' cap on the last one.
        Select Case Len(sAdditionalText)
            Case 0
                ' Do nothing

            Case Is < 41
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = sAdditionalText
            Case Is < 81
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = Left(sAdditionalText, 40)
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = Mid(sAdditionalText, 41)
                ' Is between 40 and 80
            Case Is < 121
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = Left(sAdditionalText, 40)
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = Mid(sAdditionalText, 41, 40)
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = Mid(sAdditionalText, 81) '121-40=81
            Case Else
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = Left(sAdditionalText, 40)
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = Mid(sAdditionalText, 41, 40)
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = Mid(sAdditionalText, 81, 40)
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = Mid(sAdditionalText, 121)
        End Select

    End Function
    ''' <summary>
    ''' Works on an MSXML2 COM node, so it uses nodeTypedValue and length rather than the System.Xml
    ''' members used by the other XML readers.
    ''' </summary>
    Private Function ReadeGlobal(ByVal nodPaymentDetails As MSXML2.IXMLDOMNode) As Boolean
        Dim oFreetext As Freetext
        Dim bContinue As Boolean
        Dim sAdditionalText As String
        Dim nLength As Double
        Dim nodeList As MSXML2.IXMLDOMNodeList


        bContinue = True

        ' Own reference starts from the cargo reference, and the first STATEMENTNO is appended
        ' after "&", for example "R1" and "55" give "R1&55".
        sREF_Own = oCargo.REF
        nodeList = nodPaymentDetails.selectNodes("child::*[name()='STATEMENTNO']")
        If nodeList.length > 0 Then
            sREF_Own = sREF_Own & "&" & nodPaymentDetails.selectSingleNode("child::*[name()='STATEMENTNO']").nodeTypedValue
        End If

        ' A missing NETPRE makes selectSingleNode return Nothing, and the member access then
        ' fails. The amount is scaled to hundredths, so "99.9" gives 9990.
        nMON_InvoiceAmount = Val(nodPaymentDetails.selectSingleNode("child::*[name()='NETPRE']").nodeTypedValue) * 100
        ' KIDREF
        nodeList = nodPaymentDetails.selectNodes("child::*[name()='KIDREF']")
        ' KIDREF is taken only when there is exactly one. With none or several, sUnique_Id keeps
        ' whatever value it already had.
        If nodeList.length = 1 Then
            sUnique_Id = nodPaymentDetails.selectSingleNode("child::*[name()='KIDREF']").nodeTypedValue
        End If

        ' Additional information
        ' --------------------------
        If EmptyString(sUnique_Id) Then
            ' Because of the check just above, MESSAGE is stored only when no unique id is set, so
            ' a KID and free text are never both filled here.
            nodeList = nodPaymentDetails.selectNodes("child::*[name()='MESSAGE']")
            If nodeList.length > 0 Then
                sAdditionalText = nodPaymentDetails.selectSingleNode("child::*[name()='MESSAGE']").nodeTypedValue

                nLength = Len(sAdditionalText)
                ' The message is split into at most four 40-character lines, and the last one
                ' holds the whole remainder.
                Select Case nLength
                    Case 0
                        ' Do nothing

                    Case Is < 41
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = sAdditionalText
                    Case Is < 81
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = Left$(sAdditionalText, 40)
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = Mid$(sAdditionalText, 41)
                        ' Is between 40 and 80
                    Case Is < 121
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = Left$(sAdditionalText, 40)
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = Mid$(sAdditionalText, 41, 40)
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = Mid$(sAdditionalText, 81) '121-40=81
                    Case Else
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = Left$(sAdditionalText, 40)
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = Mid$(sAdditionalText, 41, 40)
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = Mid$(sAdditionalText, 81, 40)
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = Mid$(sAdditionalText, 121)
                End Select
            End If
        End If

        ReadeGlobal = bContinue

    End Function
    Friend Function ReadConnect_WCFRemit(ByVal wcfPayment As Gardavex.BabelTransactionDto) As Boolean
        Dim oFreetext As Freetext
        Dim sAdditionalText As String = ""
        Dim bImportUseRemittanceText As Boolean = False
        On Error GoTo gotError

        sREF_Own = wcfPayment.Trans_OpId
        ' The remittance amount is negated and scaled to hundredths, so RemitAmount -12.5 gives
        ' 1250.
        nMON_InvoiceAmount = wcfPayment.RemitAmount * -100


        ' Additional information
        ' --------------------------
        sAdditionalText = wcfPayment.RemitText

        ' Unlike the other readers, this loop has no line limit. It keeps cutting 40-character
        ' pieces, so 95 characters give lines of 40, 40 and 15.
        Do While Len(sAdditionalText) > 0
            If Len(sAdditionalText) > 0 Then
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = Left(sAdditionalText, 40)
            End If

            sAdditionalText = Mid(sAdditionalText, 41)
        Loop

        ReadConnect_WCFRemit = True
        Exit Function

gotError:
        ' Re-raises any error with this method named as the source, so the caller sees where the
        ' failure happened.
        Err.Raise(Err.Number, "ReadConnect_WCFRemit - Invoice", Err.Description)

    End Function
    Private Function ReadSAP_PAYEXT_PEXR2002() As String
        Dim oFreetext As Freetext
        Dim bMatchInvoice As Boolean

        ' bMatchInvoice is False only for the record the caller left in the buffer. An E2IDPU1
        ' seen then starts this invoice, while a later one belongs to the next invoice.
        bMatchInvoice = False
        Do While True
            Dim bContinue As Boolean = True
            ' The segment name is the first 10 characters of the line, trimmed.
            Select Case Trim$(Mid$(sImportLineBuffer, 1, 10))

                Case "EDI_DC40" ' " EDI_DC40"
                    ' A control record ends the invoice and stays in the buffer for the caller.
                    bContinue = False
                    bMatchInvoice = False
                    Exit Do

                Case "E2IDB02002" '" E2IDB02002" BGM+590
                    ' Do nothing

                Case "E2IDPU1" ' " E2IDPU1"
                    If bMatchInvoice Then
                        Exit Do
                    Else
                        bContinue = True
                    End If
                Case "E2IDKU3002", "E2IDKU5"  ' " E2IDKU5"
                    ' Transaction Reference number DOK

                Case "E2IDPU5", "E2IDPU5001"  '" E2IDPU5001" ' BUS+RECEIVER+92614
                    ' Qualifiers "004" and "016" carry the amount in the 18 characters from
                    ' position 67.
                    If Mid$(sImportLineBuffer, 64, 3) = "004" Or Mid$(sImportLineBuffer, 64, 3) = "016" Then

                        ' With a ".", the dot is removed and the digits are read as hundredths, so
                        ' "125.50" gives 12550 but "125.5" gives 1255. Without a dot the value is
                        ' read as whole units, so "125" gives 12500.
                        If InStr(Mid$(sImportLineBuffer, 67, 18), ".", CompareMethod.Text) > 0 Then
                            nMON_InvoiceAmount = Val(Replace(Mid$(sImportLineBuffer, 67, 18), ".", "", , , CompareMethod.Text))
                        Else
                            nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 67, 18)) * 100
                        End If
                        ' Qualifier "016" makes the amount negative.
                        If Mid$(sImportLineBuffer, 64, 3) = "016" Then
                            nMON_InvoiceAmount = nMON_InvoiceAmount * -1
                        End If
                        nMON_TransferredAmount = nMON_InvoiceAmount
                    End If

                    bContinue = True

                Case "E2EDKA1003" '" E2EDKA1003"

                Case "E2EDP02001"

                    ' Qualifiers "009" and "028" each add one 35-character Freetext line.
                    If Mid$(sImportLineBuffer, 64, 3) = "009" Or Mid$(sImportLineBuffer, 64, 3) = "028" Then
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = Mid$(sImportLineBuffer, 67, 35)
                    End If

                    ' Qualifier "010" sets the own reference to the 35 characters from position
                    ' 67.
                    If Mid$(sImportLineBuffer, 64, 3) = "010" Then
                        sREF_Own = Mid$(sImportLineBuffer, 67, 35)
                    End If

                    bContinue = True

                Case Else
                    ' Do nothing
            End Select

            ' At end of stream nothing more is read, and the last handled line is returned.
            If oFile.AtEndOfStream Then
                Exit Do
            End If

            ' Every segment except the control record, which has already left the loop, leads to
            ' reading the next record. From then on bMatchInvoice is True.
            If bContinue Then
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                bMatchInvoice = True
            End If
        Loop

        ' Returns the segment that stopped the loop, so the caller can process it next.
        ReadSAP_PAYEXT_PEXR2002 = sImportLineBuffer

    End Function

End Class
