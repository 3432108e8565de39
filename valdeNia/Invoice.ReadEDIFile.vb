Option Compare Text
Option Strict Off
Option Explicit On


Partial Public Class Invoice

#Region "Private variables to hold property values"
    '    'The private variables/values isLoaded to get 'set/get' values.

#End Region

#Region "Public properties (set/get)"
    '    'The public properties isLoaded to 'set/get' values (properties).

#End Region

    '-------------------------------------------------------------
    ' Every property that are set in a class module is added in
    ' the Load-sub.
    ' The purpose is to make it possible to send a Invoice so far,
    ' and in the other end, making a copy to continue adding
    ' values, WITHOUT affecting the original variable
#Region "Loading Invoice object"

    ''' <summary>
    ''' Reads one PRC block into this invoice: amount, document type, invoice number or KID, and
    ''' free text. sTypeOfPayment is read for most banks but overwritten for DnBNOR_INPS. oPRC may
    ''' be replaced by its group 21 node. The function always returns True.
    ''' </summary>
    Private Function ReadEDIFile(ByRef oPRC As MSXML2.IXMLDOMNode, ByRef oEDIMapping As MSXML2.IXMLDOMElement, ByRef sTypeOfPayment As String) As Boolean

        Dim ftx As valdeNia.Freetext
        Dim oNode As MSXML2.IXMLDOMNode
        Dim oConditionNodes As MSXML2.IXMLDOMNodeList = Nothing
        Dim nIndex As Integer
        Dim bValidType As Boolean
        Dim s As String
        Dim sStore As String
        Dim Remittanceamount As Double
        Dim nPadPos As Short
        Dim sType As String = ""
        Dim nMaxCharsPerLine As Short
        Dim sTmp As String
        Dim bAmountOk As Boolean

        ' The split code below also uses the literals 40, 30 and 70. Changing this value alone
        ' only changes the length checks and the cargo lines.
        nMaxCharsPerLine = 40
        ' The code starts in the 40-character-only layout. It switches to 2 when a text has a
        ' second field.
        nPadPos = 1
        bValidType = False

        Select Case iImportFormat
            Case valdeNia.BabelFiles.FileType.CREMUL ' 501, EDIFACT CREMUL

                Select Case oCargo.Bank
                    Case valdeNia.BabelFiles.Bank.DnBNOR_INPS
                        sTypeOfPayment = "UNSTRUCTURED"
                        Dim oPRC21 As MSXML2.IXMLDOMNode

                        ' Must sett these twice. If CREMUL with prepayment, it is invoicedata in
                        ' group 21. Invoicedata in PRC-block applies to (possible) payment
                        sStore = GetPropValue("invoice/mon_signinvoiceamount", oPRC, oEDIMapping, 0)
                        ' With no document code in the PRC block, a prepayment may carry it in
                        ' group 21. The switch to group 21 only happens if a code is found there.
                        If vb_Utils.EmptyString(sStore) Then
                            ' invoiceinfo not set in PRC-block, try GROUP 21
                            ' Maybe we have a prepayment!
                            oPRC21 = oPRC.selectSingleNode("GROUP[@group = ' 21']")
                            If Not oPRC21 Is Nothing Then
                                sStore = GetPropValue("invoice/mon_signinvoiceamount", oPRC21, oEDIMapping, 0)
                                If Not vb_Utils.EmptyString(sStore) Then
                                    ' Reset to check in the new oPRC.
                                    oPRC21 = Nothing
                                    ' oPRC is ByRef, so the caller's node is replaced by group 21
                                    ' as well. Every later read in this call, and the FTX lookups,
                                    ' then work on group 21.
                                    oPRC = oPRC.selectSingleNode("GROUP[@group = ' 21']")
                                Else
                                    oPRC21 = Nothing
                                End If
                            End If
                        End If

                        Remittanceamount = Val(Replace(GetPropValue("invoice/mon_invoiceamount", oPRC, oEDIMapping, 0), ".", ","))

                        ' 27.05.2019 This code fixed some issues with correction notes
                        Dim bTreatAsInvoice As Boolean = False
                        Select Case sStore
                            Case "380"
                                eTypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeInvoice
                                sInvoiceNo = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)
                                bTreatAsInvoice = True

                            Case "381"
                                ' Creditnote
                                eTypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeInvoice
                                ' A credit note stores the amount negated, so 250 becomes -250.
                                ' The same applies to every "381" and "998" branch.
                                Remittanceamount = Remittanceamount * -1
                                sInvoiceNo = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)
                                bTreatAsInvoice = True

                            Case "998"
                                ' Debetnote
                                eTypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeKID
                                Remittanceamount = Remittanceamount * -1
                                sUnique_Id = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)
                                bTreatAsInvoice = True

                            Case "999"
                                ' KID
                                eTypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeKID
                                sUnique_Id = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)
                                bTreatAsInvoice = True

                            Case "YW3" ' KID Avtalegiro - firmabetaling
                                eTypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeKID
                                sUnique_Id = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)
                                bTreatAsInvoice = True

                            Case Else
                                'Continue as "normal" Cremul - see seperate code below!
                                sUnique_Id = sUnique_Id

                        End Select

                        ' Structured codes take the FTX directly under the PRC. If there is none,
                        ' they take the FTX under its parent. Other codes take group 20 FTX.
                        If bTreatAsInvoice = True Then
                            oConditionNodes = oPRC.selectNodes("FTX")
                            If oConditionNodes.length = 0 Then
                                oConditionNodes = oPRC.parentNode.selectNodes("FTX")
                            End If
                        Else
                            ' For codes not listed above, the amount is read again without the "."
                            ' to "," replace.
                            Remittanceamount = Val(GetPropValue("invoice/mon_invoiceamount", oPRC, oEDIMapping, 0))
                            sUnique_Id = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)
                            oConditionNodes = oPRC.selectNodes("GROUP[@group = ' 20']/FTX")
                        End If

                    ' The result depends on sTypeOfPayment from the caller. "STRUCTURED" and
                    ' "UNSTRUCTURED" have their own branches, and any other value follows the
                    ' unstructured group 20 path.
                    Case valdeNia.BabelFiles.Bank.Miderel_eGateway, _
                        valdeNia.BabelFiles.Bank.Danske_Bank_dk, _
                        valdeNia.BabelFiles.Bank.Svenska_Valvoro, _
                        valdeNia.BabelFiles.Bank.ZenmeTro, _
                        valdeNia.BabelFiles.Bank.Miderel_NO, _
                        valdeNia.BabelFiles.Bank.SEB_NO, _
                        valdeNia.BabelFiles.Bank.Danske_Bank_NO, _
                        valdeNia.BabelFiles.Bank.BBS, _
                        valdeNia.BabelFiles.Bank.Fellesdata
                        ' New 07.11.2018 - Cremul from ZenmeTroNor Sweden = structured!
                        ' New 07.11.2018 - Cremul from Svenska Valvoro is also handled as structured
                        ' New 03.10.2019 - Cremul from SEB Norway, like ZenmeTro Sweden

                        If sTypeOfPayment = "STRUCTURED" Then

                            ' As for DnBNOR:
                            ' Tell if we have structured EBES-message
                            ' If then, we get only one payment;
                            ' sInvoiceNo, eTypeOfStructuredInfo, sUnique_ID, sStructureInfo
                            sStore = GetPropValue("invoice/mon_signinvoiceamount", oPRC, oEDIMapping, 0)
                            Remittanceamount = Val(Replace(GetPropValue("invoice/mon_invoiceamount", oPRC, oEDIMapping, 0), ".", ","))

                            Select Case sStore
                                Case "380"
                                    eTypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeInvoice
                                    sInvoiceNo = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)
                                    ' VB compares Nothing and "" as equal, so this test is also
                                    ' true for an empty string. The assignment only changes a
                                    ' Nothing value to "".
                                    If sInvoiceNo = vbNullString Then
                                        ' Have to set to "" to convince next test that correction is not ""
                                        sInvoiceNo = ""
                                    End If
                                Case "381"
                                    ' Creditnote
                                    eTypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeInvoice
                                    Remittanceamount = Remittanceamount * -1
                                    sInvoiceNo = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)
                                    If sInvoiceNo = vbNullString Then
                                        ' Have to set to "" to convince next test that correction is not ""
                                        sInvoiceNo = ""
                                    End If
                                Case "998"
                                    ' Debetnote
                                    eTypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeKID
                                    Remittanceamount = Remittanceamount * -1
                                    sUnique_Id = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)
                                    If sUnique_Id = vbNullString Then
                                        ' Have to set to "" to convince next test that correction is not ""
                                        sUnique_Id = ""
                                    End If
                                Case "999"
                                    ' KID
                                    eTypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeKID
                                    sUnique_Id = Trim(GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0))
                                    If sUnique_Id = vbNullString Then
                                        ' Have to set to "" to convince next test that correction is not ""
                                        sUnique_Id = ""
                                    End If
                                Case "YW3" ' KID Avtalegiro - firmabetaling
                                    eTypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeKID
                                    sUnique_Id = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)
                                    If sUnique_Id = vbNullString Then
                                        ' Have to set to "" to convince next test that correction is not ""
                                        sUnique_Id = ""
                                    End If
                                Case Else
                                    'Continue as "normal" Cremul - see seperate code below!
                                    sUnique_Id = sUnique_Id

                            End Select

                            ' Every structured code, including unknown ones, takes the free text
                            ' from FTX directly under the PRC.
                            oConditionNodes = oPRC.selectNodes("FTX")

                        ElseIf sTypeOfPayment = "UNSTRUCTURED" Then
                            ' Find amount
                            Remittanceamount = Val(GetPropValue("invoice/mon_invoiceamount", oPRC, oEDIMapping, 0))
                            ' Find freetext
                            oConditionNodes = oPRC.selectNodes("GROUP/FTX")
                            sUnique_Id = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)
                            If sUnique_Id = vbNullString Then
                                ' Have to set to "" to convince next test that correction is not ""
                                sUnique_Id = ""
                            End If

                        Else
                            ' Take the Cremul unstructured way
                            Remittanceamount = Val(GetPropValue("invoice/mon_invoiceamount", oPRC, oEDIMapping, 0))
                            sUnique_Id = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)
                            If sUnique_Id = vbNullString Then
                                ' If not found KID in RFF, a KID from FTX will be used instead
                                ' Have to set to "" to convince next test that correction is not ""
                                sUnique_Id = ""
                            End If
                            oConditionNodes = oPRC.selectNodes("GROUP[@group = ' 20']/FTX")

                        End If

                    ' "YW3" is not listed for this bank, so it falls to Case Else and is handled
                    ' as a free-text payment.
                    Case valdeNia.BabelFiles.Bank.DnBNOR_SE  ' DnBNOR Cremul from Sweden

                        ' 07.11.2018 - This bank delivers cremul that we import as structured, but typeofpayment are unknow at this point, so:
                        ' We must receive all string-info AND the amount in this case, BUT
                        ' we have not been told if this creditnote is an invoice, KID or a correction note!
                        ' We have here a message for payments in SEK in only ONE account.
                        ' If 510 = FI, paycode from the invoice is same as for the header, paycode = 510 = WIRE payments
                        ' If 629 = KP, paycode from the invoice can be 510 = WIRE (Cash/checks can not be paid by CREMUL)

                        ' Must sett these twice. If CREMUL with prepayment, it is invoicedata in
                        ' group 21. Invoicedata in PRC-block applies to (possible) payment
                        sStore = GetPropValue("invoice/mon_signinvoiceamount", oPRC, oEDIMapping, 0)
                        Remittanceamount = Val(GetPropValue("invoice/mon_invoiceamount", oPRC, oEDIMapping, 0))

                        Select Case sStore
                            Case "380"

                                ' For PayCode "510" a KID comes only from RFF and an invoice
                                ' number only from FTX. A non-empty unique_id therefore decides
                                ' between the two.
                                If oCargo.PayCode = "510" Then
                                    ' Credittransfers from FI
                                    ' Invoiceno found in FTX only, KID found in RFF only.
                                    sUnique_Id = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)
                                    If sUnique_Id = vbNullString Then
                                        ' Have to set to "" to convince next test that correction is not ""
                                        sUnique_Id = ""
                                    End If
                                    If Not vb_Utils.EmptyString(sUnique_Id) Then
                                        ' IC = a KID/reference
                                        sStore = "999"
                                        eTypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeKID
                                    Else
                                        ' IB = an invoice
                                        oConditionNodes = oPRC.selectNodes("FTX")

                                    End If
                                Else
                                    ' The file will be used to credit bankaccounts from KP!!!
                                    oConditionNodes = oPRC.selectNodes("FTX")
                                    eTypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeInvoice
                                    sInvoiceNo = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)
                                    If sInvoiceNo = vbNullString Then
                                        ' Have to set to "" to convince next test that correction is not ""
                                        sInvoiceNo = ""
                                    End If

                                End If

                            Case "381"
                                ' Creditnote
                                Remittanceamount = Remittanceamount * -1
                                ' Here we have to find out if this is a KID or an Invoice.
                                If oCargo.PayCode = "510" Then
                                    ' We have a KID or a Correctionnote from FI
                                    sUnique_Id = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)
                                    If sUnique_Id = vbNullString Then
                                        ' Have to set to "" to convince next test that correction is not ""
                                        sUnique_Id = ""
                                    End If
                                    If Not vb_Utils.EmptyString(sUnique_Id) Then
                                        ' This is a KID
                                        sStore = "998"
                                        eTypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeKID
                                    Else
                                        ' No KID, so find info in the FTX
                                        oConditionNodes = oPRC.selectNodes("FTX")

                                    End If
                                Else
                                    ' The file will be used to debit bankaccounts from KP!!!
                                    oConditionNodes = oPRC.selectNodes("FTX")
                                    eTypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeInvoice
                                    sInvoiceNo = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)
                                    If sInvoiceNo = vbNullString Then
                                        ' Have to set to "" to convince next test that correction is not ""
                                        sInvoiceNo = ""
                                    End If

                                End If

                            Case "998"
                                ' Debetnote
                                ' We treat this as a KID
                                Remittanceamount = Remittanceamount * -1
                                eTypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeKID
                                sUnique_Id = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)
                                If sUnique_Id = vbNullString Then
                                    ' Have to set to "" to convince next test that correction is not ""
                                    sUnique_Id = ""
                                End If
                            Case "999"
                                ' KID
                                eTypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeKID
                                sUnique_Id = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)
                                If sUnique_Id = vbNullString Then
                                    ' Have to set to "" to convince next test that correction is not ""
                                    sUnique_Id = ""
                                End If
                            Case Else
                                ' Added 05.10.2019
                                ' In this case there have not been reported either invoice or kid (or different codes) in FTX/RFF
                                ' Find the freetext, to be matched at a later stage in vbbabel (after the code here).
                                oConditionNodes = oPRC.selectNodes("GROUP[@group = ' 20']/FTX")
                                ' The lookup tries group 20 FTX first, then FTX two groups down,
                                ' then FTX in any direct subgroup.
                                If oConditionNodes.length = 0 Then
                                    oConditionNodes = oPRC.selectNodes("GROUP/GROUP/FTX")
                                    If oConditionNodes.length = 0 Then
                                        oConditionNodes = oPRC.selectNodes("GROUP/FTX")
                                        bAmountOk = True
                                    End If
                                End If

                                sUnique_Id = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)
                                If sUnique_Id = vbNullString Then
                                    ' Have to set to "" to convince next test that correction is not ""
                                    sUnique_Id = ""
                                End If


                        End Select

                    ' No FTX nodes or document code are set here. Only the amount and any cargo
                    ' text end up on the invoice.
                    Case Else
                        ' Normal DnBNOR-import, Danske Bank (DK)
                        ' Find the amount
                        Remittanceamount = Val(GetPropValue("invoice/mon_invoiceamount", oPRC, oEDIMapping, 0))
                End Select

                ' Added 25.05.2014
                If Len(sInvoiceNo) > 40 Then
                    sInvoiceNo = Left(sInvoiceNo, 40)
                End If

            ' In the Finnish codes "998", "999" and "YW3", no FTX nodes are selected, so only
            ' cargo text is added.
            Case valdeNia.BabelFiles.FileType.Finland ' 502, Finnish Cremul

                Remittanceamount = Val(GetPropValue("invoice/mon_invoiceamount", oPRC, oEDIMapping, 0))
                sStore = GetPropValue("invoice/mon_signinvoiceamount", oPRC, oEDIMapping, 0)

                Select Case sStore
                    Case "380"
                        ' Invoice (Lasku)
                        oConditionNodes = oPRC.selectNodes("FTX")

                        eTypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeInvoice
                        sInvoiceNo = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)

                    Case "381"
                        ' Creditnote
                        oConditionNodes = oPRC.selectNodes("FTX")

                        Remittanceamount = Remittanceamount * -1
                        eTypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeInvoice
                        sInvoiceNo = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)

                    Case "998"
                        ' Debetnote
                        Remittanceamount = Remittanceamount * -1
                        eTypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeKID
                        sUnique_Id = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)

                    Case "999"
                        ' KID
                        eTypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeKID
                        sUnique_Id = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)

                    Case "YW3" ' KID Avtalegiro - firmabetaling
                        eTypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeKID
                        sUnique_Id = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)

                    Case Else
                        ' Test if Payment
                        oConditionNodes = oPRC.selectNodes("GROUP[@group = ' 16']/FTX")
                        If oConditionNodes.length = 0 Then
                            oConditionNodes = oPRC.selectNodes("GROUP/GROUP/FTX")
                        End If
                        sUnique_Id = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)
                End Select
        End Select

        ' A zero amount, which Val also returns for empty or non-numeric text, leaves
        ' nMON_InvoiceAmount and bAmountSetInvoice unchanged.
        If Remittanceamount <> 0 Then
            nMON_InvoiceAmount = Remittanceamount
            bAmountSetInvoice = True
        End If

        ' sStore here is the document code after any rewrite above, and it may have been read from
        ' group 21. Finnish files never reach this block, so they get no "Faktnr"/KID lines.
        If iImportFormat = valdeNia.BabelFiles.FileType.CREMUL Then
            Select Case sStore
                Case "380"
                    ' Invoice
                    sType = ""
                    ' For DnBNOR_INPS the FTX selection made above is kept, so its fallback to the
                    ' parent node's FTX still applies.
                    If oCargo.Bank <> valdeNia.BabelFiles.Bank.DnBNOR_INPS Then
                        oConditionNodes = oPRC.selectNodes("FTX")
                    End If
                    ' Find out if this is a invoice or a creditnote (KID is also an invoice for RalnoFen INPS)
                    sInvoiceNo = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)
                    sTmp = ConvertFromAmountToString(nMON_InvoiceAmount, ".", ",")
                    ' The amount is right-aligned in 18 characters so the amount lines line up.
                    sTmp = PadLeft(sTmp, 18, " ")
                    If Len(sInvoiceNo) > 0 Then
                        ftx = oFreetexts.Add("")
                        ' "Faktnr: " is 8 characters, so a number of up to 32 characters fills one
                        ' 40-character line. Longer numbers continue on their own line from
                        ' position 33. For example, a 45-character number gives 32 + 13.
                        If Len(sInvoiceNo) < 33 Then
                            ftx.Text = "Faktnr: " & sInvoiceNo
                            ftx = oFreetexts.Add("")
                            ftx.Text = LRS(60060, Nothing, Nothing, Nothing) & ":  " & sTmp & " / "
                        Else
                            ftx.Text = "Faktnr: " & Left$(sInvoiceNo, 32)
                            ftx = oFreetexts.Add("")
                            ftx.Text = Mid$(sInvoiceNo, 33) ' last half after 33 (Valid for references from DNBNOR)
                            ftx = oFreetexts.Add("")
                            ftx.Text = LRS(60060, Nothing, Nothing, Nothing) & ":  " & sTmp & " / "
                        End If
                    Else
                        ftx = oFreetexts.Add("")
                        ftx.Text = LRS(60060, Nothing, Nothing, Nothing) & ":  " & sTmp & " / "
                    End If

                    ' Reference
                    sStore = GetPropValue("invoice/rff_invoiceref", oPRC, oEDIMapping, 0)
                    If Not vb_Utils.EmptyString(sStore) Then
                        sType = GetPropValue("invoice/rff_invoicerefqualifier", oPRC, oEDIMapping, 0) 'AAK = -, AEL = -, CO = -, CT = -, IT = -, IV = -
                        Select Case sType
                            Case "AAK"
                                ftx = oFreetexts.Add("")
                                ftx.Text = LRS(60153, Nothing, Nothing, Nothing) & sStore 'Bidding =
                            Case "AEL"
                                ftx = oFreetexts.Add("")
                                ftx.Text = LRS(60154, Nothing, Nothing, Nothing) & sStore 'Contract part =
                            Case "CO"
                                ftx = oFreetexts.Add("")
                                ftx.Text = LRS(60155, Nothing, Nothing, Nothing) & sStore 'Contract =
                            Case "CT"
                                ftx = oFreetexts.Add("")
                                ftx.Text = LRS(60156, Nothing, Nothing, Nothing) & sStore 'Tender id =
                            Case "IT"
                                ftx = oFreetexts.Add("")
                                ftx.Text = LRS(60157, Nothing, Nothing, Nothing) & sStore 'Internal Vendor Number =
                            Case "IV"
                                ftx = oFreetexts.Add("")
                                ftx.Text = LRS(60158, Nothing, Nothing, Nothing) & sStore 'Invoice details line
                        End Select

                    End If

                Case "381"
                    ' Creditnote
                    sType = ""
                    sInvoiceNo = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)
                    sTmp = ConvertFromAmountToString(nMON_InvoiceAmount, ".", ",")
                    sTmp = PadLeft(sTmp, 18, " ")
                    If Len(sInvoiceNo) > 0 Then
                        ftx = oFreetexts.Add("")
                        If Len(sInvoiceNo) < 33 Then
                            ftx.Text = "Faktnr: " & sInvoiceNo
                            ftx = oFreetexts.Add("")
                            ftx.Text = LRS(60060, Nothing, Nothing, Nothing) & ":  " & sTmp & " / "

                        Else
                            ftx.Text = "Faktnr: " & Left$(sInvoiceNo, 32)
                            ftx = oFreetexts.Add("")
                            ftx.Text = Mid$(sInvoiceNo, 33) 'last half after 33 (Valid for references from DNBNOR)
                            ftx = oFreetexts.Add("")
                            ftx.Text = LRS(60060, Nothing, Nothing, Nothing) & ":  " & sTmp & " / "
                        End If
                    Else
                        ftx = oFreetexts.Add("")
                        ftx.Text = LRS(60060, Nothing, Nothing, Nothing) & ":  " & sTmp & " / "

                    End If
                    sStore = GetPropValue("invoice/rff_invoiceref", oPRC, oEDIMapping, 0)
                    If Not vb_Utils.EmptyString(sStore) Then
                        sType = GetPropValue("invoice/rff_invoicerefqualifier", oPRC, oEDIMapping, 0) 'AAK = -, AEL = -, CO = -, CT = -, IT = -, IV = -
                        Select Case sType
                            Case "AAK"
                                ftx = oFreetexts.Add("")
                                ftx.Text = LRS(60153, Nothing, Nothing, Nothing) & sStore 'Bidding =
                            Case "AEL"
                                ftx = oFreetexts.Add("")
                                ftx.Text = LRS(60154, Nothing, Nothing, Nothing) & sStore 'Contract part =
                            Case "CO"
                                ftx = oFreetexts.Add("")
                                ftx.Text = LRS(60155, Nothing, Nothing, Nothing) & sStore 'Contract =
                            Case "CT"
                                ftx = oFreetexts.Add("")
                                ftx.Text = LRS(60156, Nothing, Nothing, Nothing) & sStore 'Tender id =
                            Case "IT"
                                ftx = oFreetexts.Add("")
                                ftx.Text = LRS(60157, Nothing, Nothing, Nothing) & sStore 'Internal Vendor Number =
                            Case "IV"
                                ftx = oFreetexts.Add("")
                                ftx.Text = LRS(60158, Nothing, Nothing, Nothing) & sStore 'Invoice details line
                        End Select

                    End If

                ' Lines are only written for PayCode "629". Any other pay code adds no KID or
                ' amount line here.
                Case "998", "999", "YW3"
                    ' Debetnote
                    ' KID
                    ' KID Avtalegiro - firmabetaling
                    If oCargo.PayCode = "629" Then
                        sUnique_Id = GetPropValue("invoice/unique_id", oPRC, oEDIMapping, 0)
                        sTmp = ConvertFromAmountToString(nMON_InvoiceAmount, ".", ",")
                        sTmp = PadLeft(sTmp, 18, " ")
                        If Not vb_Utils.EmptyString(sUnique_Id) Then
                            ftx = oFreetexts.Add("")
                            ftx.Text = "KID: " & sUnique_Id
                        End If
                        ftx = oFreetexts.Add("")
                        ftx.Text = LRS(60060, Nothing, Nothing, Nothing) & ":  " & sTmp & " / "
                    End If

                ' Payments get no header lines. Their text comes only from the FTX loop below.
                Case Else
                    ' We have a payment

            End Select
        End If

        ' Tilleggsinformasjon
        If Not oConditionNodes Is Nothing Then
            For nIndex = 0 To oConditionNodes.length - 1
                oNode = oConditionNodes.item(nIndex)
                If Not oNode Is Nothing Then
                    ' The text is read through the FTX node's parent, not through the FTX node
                    ' itself.
                    s = GetPropValue("freetext/text", oNode.parentNode, oEDIMapping, 0)

                    'Test if a text line consists of up to 40 and the next 30 positions should also be free

                    'If we find text in field 2 (Feltnummer 2) we know we have a text line that
                    '  has to be split into 2 lines of max 40 characters
                    If Trim$(Mid$(s, 41, 30)) <> "" And nPadPos <> 3 Then
                        nPadPos = 2
                    End If

                    If nPadPos = 1 Then
                        ' Each pass adds one line until the text is used up. An empty text adds no
                        ' line.
                        Do While Len(s) > 0

                            ftx = oFreetexts.Add("")

                            If Len(s) > nMaxCharsPerLine Then
                                'Add the next 40 characters to the line.
                                ftx.Text = Left$(s, 40)
                                ' This checks the remaining text, so the second field can turn up
                                ' after the first 70-character chunk has been handled.
                                If Trim$(Mid$(s, 41, 30)) <> "" Then
                                    nPadPos = 2
                                    'Add positions 41-70 of this chunk as their own line
                                    ftx = oFreetexts.Add("")
                                    ftx.Text = Mid$(s, 41, 30)

                                    ' Lines already collected are kept. The rest of the current
                                    ' segment, after this 70-character chunk, continues in the
                                    ' 40/30 layout.
                                    s = Mid$(s, 71)

                                    Exit Do
                                Else
                                    s = Right$(s, Len(s) - 70)
                                End If
                            Else
                                'The last line to add
                                ftx.Text = Mid$(s, 1, Len(s))
                                s = ""
                            End If
                        Loop
                    End If

                    ' The layout alternates 40 and 30 characters. For example, 100 characters give
                    ' lines of 40 (1-40), 30 (41-70) and 30 (71-100).
                    If nPadPos = 2 Then
                        Do While Len(s) > 0
                            ftx = oFreetexts.Add("")
                            If Len(s) > 40 Then
                                ftx.Text = Left$(s, 40)
                                s = Right$(s, Len(s) - 40)
                                ftx = oFreetexts.Add("")
                                ftx.Text = Left$(s, 30)
                                s = Mid$(s, 31)
                            Else
                                ftx.Text = Mid$(s, 1, Len(s))
                                s = ""
                            End If
                        Loop
                    End If
                End If
                ' For these two cases only the first FTX node is used. The test sits outside the
                ' Nothing check, so the loop also stops when that first node is Nothing.
                If sTypeOfPayment = "UNSTRUCTURED20" Then
                    Exit For
                End If
                If oCargo.Special = "VISMA_FOKUS" Then
                    Exit For
                End If
            Next nIndex
        End If

        ' sCargoFTX is a field, and this loop empties it. The cargo text is therefore added only
        ' once, to the first invoice that reaches this point. It comes after the invoice text, has
        ' qualifier 2 and is split into 40-character lines. For example, 90 characters give 40, 40
        ' and 10.
        If Len(sCargoFTX) > 0 Then
            Do While Len(sCargoFTX) > 0
                ftx = oFreetexts.Add("")
                ftx.Qualifier = 2 'Cargo
                If Len(sCargoFTX) > nMaxCharsPerLine Then
                    'Add the next 40 characters to the line.
                    ftx.Text = Left$(sCargoFTX, nMaxCharsPerLine)
                    sCargoFTX = Right$(sCargoFTX, Len(sCargoFTX) - nMaxCharsPerLine)
                Else
                    'The last line to add
                    ftx.Text = Mid$(sCargoFTX, 1, Len(sCargoFTX))
                    sCargoFTX = ""
                End If
            Loop
        End If

        ReadEDIFile = True

    End Function

#End Region '#Region "Loading Invoice object"

End Class
