' Reads one structured remittance group of an ISO 20022 CAMT.054 entry into this Invoice's fields:
' document references from RfrdDocInf, an amount from RfrdDocAmt and a creditor reference from
' CdtrRefInf. An invoice number, a KID-style reference in sUnique_Id, or neither then picks one of
' three branches that build Freetext lines in oFreetexts. These lines carry labels, the amount and
' the caller's unstructured remittance nodes, wrapped at 40 characters. oCargo's Bank, CountryName
' and Special settings change where references land and what text is added. With Option Compare
' Text, every string "=" test below ignores case.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Invoice

    '--------------------------------------------------
    '--------------------------------------------------

    Friend Function ReadCamt054_Structured(ByRef nodInvoice As System.Xml.XmlNode,
         ByRef nsMgr As System.Xml.XmlNamespaceManager,
         ByRef sFileNameIn As String,
         ByVal sBatchCounter As String,
         ByVal sPaymentInfo As String,
         ByRef nodeListUnstructured As System.Xml.XmlNodeList,
         Optional ByRef sPayCode As String = "",
         Optional ByRef bUseRefAsFreetext As Boolean = False,
         Optional ByRef bAddAmountToFreetext As Boolean = True) As Boolean

        Dim oFreetext As Freetext = Nothing
        Dim nodeThis As System.Xml.XmlNode
        Dim nodeReference As System.Xml.XmlNode
        Dim nodeListReference As System.Xml.XmlNodeList
        Dim sText As String = ""
        Dim sProprietary As String = ""
        Dim nAmount As Double = 0
        Dim bContinue As Boolean = True
        Dim sTmpPrefix As String = ""
        ' bGetExtraDetails and sConcatenatedText carry extra text from the parsing steps to the
        ' freetext steps. That text can be a DEBI number, a SCOR reference or a moved invoice
        ' number. Only the no-reference branch and the Miderel Corporate Access Sweden KID path
        ' write it out.
        Dim bGetExtraDetails As Boolean = False
        Dim bBetaling As Boolean
        Dim sConcatenatedText As String = ""

        Try

            ' The structure on CAMT.054 of ISO 20022 in Norway
            ' - is different from
            ' - CAMT.054 used in Miderel e-Gateway in Sweden
            ' Norwegian structure: Group with invoice reference(s):
            '    <RfrdDocInf> with one of more types,
            '    <RfrdDocAmt> and <CdtrRefInf>

            If oCargo.Bank = BabelFiles.Bank.Miderel_eGateway And oCargo.CountryName = BabelFiles.CountryName.Sweden Then
                ' bAddAmountToFreetext is ByRef, so turning it off for Miderel e-Gateway Sweden
                ' also changes the caller's variable; no amount line is written for these
                ' payments.
                bAddAmountToFreetext = False
            End If

            ' Both flags are reset here so each call starts with no carried text, whatever the
            ' declarations hold.
            bGetExtraDetails = False
            sConcatenatedText = ""

            ' Every RfrdDocInf group is visited in document order, and later groups overwrite
            ' fields set by earlier ones. With two CINV groups, the last Nb is the one kept in
            ' sInvoiceNo.
            nodeListReference = nodInvoice.SelectNodes("ISO:RfrdDocInf", nsMgr)
            For Each nodeReference In nodeListReference
                ' The standard code (Cd) and the proprietary code (Prtry) are read separately. The
                ' If chain tests Cd first, so a group whose Cd is CREN or CINV is never checked
                ' for a proprietary value.
                sText = GetInnerText(nodeReference, "ISO:Tp/ISO:CdOrPrtry/ISO:Cd", nsMgr)
                sProprietary = GetInnerText(nodeReference, "ISO:Tp/ISO:CdOrPrtry/ISO:Prtry", nsMgr)
                ' CREN (credit note) and CINV (commercial invoice) both give a document number.
                ' Its Nb goes to sUnique_Id for autogiro pay codes and to sInvoiceNo otherwise.
                If sText = "CREN" Or sText = "CINV" Then

                    ' Storing the autogiro number in sUnique_Id sends it down the KID branch below
                    ' instead of the invoice-number branch.
                    If IsAutogiro(sPayCode) Then
                        sUnique_Id = GetInnerText(nodeReference, "ISO:Nb", nsMgr)

                    Else
                        sInvoiceNo = GetInnerText(nodeReference, "ISO:Nb", nsMgr)
                        If oCargo.Bank = BabelFiles.Bank.Miderel_eGateway And oCargo.CountryName = BabelFiles.CountryName.Sweden Then
                            ' For Miderel e-Gateway Sweden the document number is moved to
                            ' sUnique_Id and sInvoiceNo is cleared, so the KID branch below is
                            ' taken instead of the invoice branch.
                            sUnique_Id = sInvoiceNo
                            sInvoiceNo = ""
                        End If
                        If oCargo.Special = "PRITATO_AB" Then
                            ' PRITATO_AB keeps only the digits and then the first 13 of them. For
                            ' example, "AB-123-456" becomes "123456".
                            sInvoiceNo = KeepNumericsOnly(sInvoiceNo)
                            sInvoiceNo = Left(sInvoiceNo, 13)
                        End If

                        ' An empty Nb falls back to all AddtlRmtInf texts. For RENNOREN only the
                        ' digits from those texts are kept.
                        If EmptyString(sInvoiceNo) Then
                            If oCargo.Special = "RENNOREN" Then

                                ' GetInnerTexts reads from nodInvoice, not from the reference
                                ' group, so every AddtlRmtInf of the whole remittance group is
                                ' used.
                                sInvoiceNo = KeepNumericsOnly(GetInnerTexts(nodInvoice, "ISO:AddtlRmtInf", nsMgr))
                            Else
                                sInvoiceNo = GetInnerTexts(nodInvoice, "ISO:AddtlRmtInf", nsMgr)
                            End If

                        End If
                    End If
                ElseIf sProprietary = "AGJ" Then
                    ' AGJ and IT groups both store Nb in sREF_Bank. No freetext line below is
                    ' built from sREF_Bank.
                    sREF_Bank = GetInnerText(nodeReference, "ISO:Nb", nsMgr)

                ElseIf sProprietary = "IT" Then

                    sREF_Bank = GetInnerText(nodeReference, "ISO:Nb", nsMgr)

                ElseIf sProprietary = "DEBI" Then
                    '         <RfrdDocInf>
                    '           <Tp>
                    '             <CdOrPrtry>
                    '               <Prtry>DEBI</Prtry>
                    '             </CdOrPrtry>
                    '           </Tp>
                    '           <Nb>9211182904</Nb>
                    '         </RfrdDocInf>
                    bGetExtraDetails = True
                    ' With the sample above, the carried text becomes "DEBI: 9211182904". It is
                    ' written only if the payment ends in the no-reference branch or the Miderel
                    ' Corporate Access Sweden KID branch.
                    sConcatenatedText = "DEBI: " & GetInnerText(nodeReference, "ISO:Nb", nsMgr)
                    ' sPayCode is ByRef, so the caller sees "601" for a DEBI reference, unless a
                    ' later step sets "510".
                    sPayCode = "601"

                End If
            Next nodeReference
            ' Both amount flags start as set and are cleared only when none of the three amount
            ' fields exists.
            bAmountSetInvoice = True
            bAmountSetTransferred = True

            ' Amount is given in the following fields:
            ' 1. ISO:RmtdAmt
            ' 2. ISO:CdtNoteAmt
            ' 3. ISO:DuePyblAmt
            ' 4. Not given
            sText = GetInnerText(nodInvoice, "ISO:RfrdDocAmt/ISO:RmtdAmt", nsMgr)
            If Not EmptyString(sText) Then
                nAmount = ConvertToAmount(sText, "", ".", True, True)
            Else
                ' A credit-note amount is stored as a negative number; for example, 250.00 becomes
                ' -250. A negative amount makes the invoice freetext below use the LRS(60215)
                ' label instead of LRS(60214).
                sText = GetInnerText(nodInvoice, "ISO:RfrdDocAmt/ISO:CdtNoteAmt", nsMgr)
                If Not EmptyString(sText) Then
                    ' NB pga av at det er en kreditnote, må nAmount * -1
                    nAmount = CDbl(ConvertToAmount(sText, "", ".", True, True)) * -1
                Else
                    sText = GetInnerText(nodInvoice, "ISO:RfrdDocAmt/ISO:DuePyblAmt", nsMgr)

                    If Not EmptyString(sText) Then
                        nAmount = ConvertToAmount(sText, "", ".", True, True)

                    Else
                        nAmount = 0
                        ' No amount given for this invoice
                        bAmountSetInvoice = False
                        bAmountSetTransferred = False
                    End If
                End If
            End If
            ' The transferred amount always equals the invoice amount here, including 0 when no
            ' amount was found.
            nMON_InvoiceAmount = nAmount
            nMON_TransferredAmount = nMON_InvoiceAmount

            sText = ""
            sText = GetInnerText(nodInvoice, "ISO:CdtrRefInf/ISO:Tp/ISO:CdOrPrtry/ISO:Cd", nsMgr)

            ' SCOR marks a structured creditor reference. Any other type code leaves the
            ' CdtrRefInf reference unused, except in the ZenmeTro Denmark step below.
            If sText = "SCOR" Then
                If bUseRefAsFreetext Then
                    bGetExtraDetails = True
                    ' With bUseRefAsFreetext, the SCOR reference is carried as extra text and does
                    ' not set sUnique_Id.
                    sConcatenatedText = GetInnerText(nodInvoice, "ISO:CdtrRefInf/ISO:Ref", nsMgr)
                Else
                    ' This replaces any sUnique_Id set earlier from an autogiro or Miderel
                    ' e-Gateway document number.
                    sUnique_Id = GetInnerText(nodInvoice, "ISO:CdtrRefInf/ISO:Ref", nsMgr)
                    ' Several groups with SCOR identifier in Miderel Corporate Access
                    If oCargo.Bank = BabelFiles.Bank.Miderel_CorporateAccess And oCargo.CountryName = BabelFiles.CountryName.Sweden Then
                        If Not EmptyString(sInvoiceNo) Then
                            bGetExtraDetails = True
                            ' For Miderel Corporate Access Sweden the invoice number is moved to
                            ' the extra text and cleared, so the SCOR reference drives matching
                            ' through the KID branch.
                            sConcatenatedText = sInvoiceNo
                            sInvoiceNo = ""
                        End If
                    End If

                End If
            End If

            ' For ZenmeTro Denmark OCR payments, sUnique_Id is read from CdtrRefInf/Ref whatever its
            ' type code is, replacing any earlier value.
            If bb_utils.IsZenmeTro(oCargo.Bank) And oCargo.CountryName = BabelFiles.CountryName.Denmark Then
                ' Only OCR pay codes take this step; other ZenmeTro Denmark payments keep the
                ' references found above.
                If IsOCR(sPayCode) Then
                    sUnique_Id = GetInnerText(nodInvoice, "ISO:CdtrRefInf/ISO:Ref", nsMgr)

                End If
            End If

            ' For SEB, the text "REF MISSING" in sInvoiceNo is cleared. The payment then goes to
            ' the KID or no-reference branch instead of showing that text as an invoice number.
            If bb_utils.IsSEB(oCargo.Bank) And sInvoiceNo = "REF MISSING" Then
                sInvoiceNo = ""
            End If

            ' An invoice number has priority. A reference in sUnique_Id is used only when
            ' sInvoiceNo is empty. When both are empty, the last branch builds text from the
            ' amount and the remittance texts.
            If Len(sInvoiceNo) > 0 Then

                sTmpPrefix = PadLeft(ConvertFromAmountToString(nMON_InvoiceAmount, ".", ","), 18, " ")
                ' The first Freetext is added before the length test, so both short and long cases
                ' write their label line into this same entry.
                oFreetext = oFreetexts.Add("")
                ' Put invoiceno in freetext
                If Len(sInvoiceNo) < 33 Then
                    If nMON_InvoiceAmount < 0 Then
                        oFreetext.Text = LRS(60215) & sInvoiceNo
                    Else
                        oFreetext.Text = LRS(60214) & sInvoiceNo
                    End If
                    If bAddAmountToFreetext Then
                        ' No amount line is written for a zero amount, so an invoice with no
                        ' amount field gets only its number line.
                        If Not IsEqualAmount(nMON_InvoiceAmount, 0) Then
                            oFreetext = oFreetexts.Add("")
                            ' Put Amount in freetext
                            oFreetext.Text = LRS(60060) & ":  " & ConvertFromAmountToString(nMON_InvoiceAmount, " ", ",") & " / "
                        End If
                    End If
                Else
                    ' For Miderel Corporate Access Sweden, a long number is split into
                    ' 40-character lines with no label. For example, 95 characters give lines of
                    ' 40, 40 and 15.
                    If oCargo.Bank = BabelFiles.Bank.Miderel_CorporateAccess And oCargo.CountryName = BabelFiles.CountryName.Sweden Then
                        sText = sInvoiceNo
                        Do While Len(sText) > 0
                            If Len(sText) > 40 Then
                                oFreetext = oFreetexts.Add("")
                                oFreetext.Text = sText
                                sText = Mid(sText, 41)
                            Else
                                oFreetext = oFreetexts.Add("")
                                oFreetext.Text = sText
                                sText = ""
                            End If
                        Loop
                    Else
                        ' For all other banks, only the first 32 characters are kept after the
                        ' label and the rest is dropped.
                        If nMON_InvoiceAmount < 0 Then
                            oFreetext.Text = LRS(60215) & Left(sInvoiceNo, 32)
                        Else
                            oFreetext.Text = LRS(60214) & Left(sInvoiceNo, 32)
                        End If
                    End If
                    If bAddAmountToFreetext Then
                        If Not IsEqualAmount(nMON_InvoiceAmount, 0) Then
                            oFreetext = oFreetexts.Add("")
                            ' Put Amount in freetext
                            oFreetext.Text = LRS(60060) & ":  " & ConvertFromAmountToString(nMON_InvoiceAmount, " ", ",") & " / "
                        End If
                    End If
                End If
                ' Each unstructured node is trimmed and split into 40-character lines. Mid(sText,
                ' 41) keeps everything from the 41st character on, so a 100-character text gives
                ' lines of 40, 40 and 20.
                If Not nodeListUnstructured Is Nothing Then
                    If nodeListUnstructured.Count <> 0 Then
                        For Each nodeThis In nodeListUnstructured
                            sText = Trim(nodeThis.InnerText)
                            Do While Len(sText) > 0
                                If Len(sText) > 40 Then
                                    oFreetext = oFreetexts.Add("")
                                    oFreetext.Text = sText
                                    sText = Mid(sText, 41)
                                Else
                                    oFreetext = oFreetexts.Add("")
                                    oFreetext.Text = sText
                                    sText = ""
                                End If
                            Loop
                        Next

                    End If
                End If

                ' For the RALNOFEN_CREMUL special, the invoice is marked as invoice-structured so
                ' later steps can tell it from a KID payment.
                If oCargo.Special = "RALNOFEN_CREMUL" Then

                    eTypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeInvoice
                End If
            ElseIf Len(sUnique_Id) > 0 Then
                ' For Norway, and for SEB in Denmark, a payment matched by reference gets pay code
                ' "510", which the caller sees through the ByRef sPayCode. This replaces a "601"
                ' set by DEBI.
                If oCargo.CountryName = BabelFiles.CountryName.Norway Then
                    sPayCode = CStr(510)
                End If
                If oCargo.CountryName = BabelFiles.CountryName.Denmark And bb_utils.IsSEB(oCargo.Bank) Then
                    sPayCode = CStr(510)
                End If

                sTmpPrefix = PadLeft(ConvertFromAmountToString(nMON_InvoiceAmount, ".", ","), 18, " ")

                oFreetext = oFreetexts.Add("")
                ' References up to 32 characters fit on one "KID: " line. The text is the same for
                ' negative and positive amounts.
                If Len(sUnique_Id) < 33 Then
                    If nMON_InvoiceAmount < 0 Then
                        oFreetext.Text = "KID: " & sUnique_Id
                    Else
                        oFreetext.Text = "KID: " & sUnique_Id
                    End If
                    If bAddAmountToFreetext Then
                        If Not IsEqualAmount(nMON_InvoiceAmount, 0) Then
                            oFreetext = oFreetexts.Add("")
                            ' Put Amount in freetext
                            oFreetext.Text = LRS(60060) & ":  " & ConvertFromAmountToString(nMON_InvoiceAmount, " ", ",") & " / "
                        End If
                    End If
                Else
                    ' A longer reference is split: "KID: " plus the first 32 characters, then a
                    ' second line from character 33 onward with no length limit. A 50-character
                    ' reference gives 32 and 18 characters.
                    If nMON_InvoiceAmount < 0 Then
                        oFreetext.Text = "KID: " & Left(sUnique_Id, 32)
                    Else
                        oFreetext.Text = "KID: " & Left(sUnique_Id, 32)
                    End If
                    oFreetext = oFreetexts.Add("")
                    ' Legger kun til del 2
                    oFreetext.Text = Mid(sUnique_Id, 33)
                    If bAddAmountToFreetext Then
                        If Not IsEqualAmount(nMON_InvoiceAmount, 0) Then
                            oFreetext = oFreetexts.Add("")
                            ' Put Amount in freetext
                            oFreetext.Text = LRS(60060) & ":  " & ConvertFromAmountToString(nMON_InvoiceAmount, " ", ",") & " / "
                        End If
                    End If
                End If
                ' Unstructured remittance text is appended after the KID and amount lines, in
                ' 40-character lines as in the invoice branch.
                If Not nodeListUnstructured Is Nothing Then
                    If nodeListUnstructured.Count <> 0 Then
                        For Each nodeThis In nodeListUnstructured
                            sText = Trim(nodeThis.InnerText)
                            Do While Len(sText) > 0
                                If Len(sText) > 40 Then
                                    oFreetext = oFreetexts.Add("")
                                    oFreetext.Text = sText
                                    sText = Mid(sText, 41)
                                Else
                                    oFreetext = oFreetexts.Add("")
                                    oFreetext.Text = sText
                                    sText = ""
                                End If
                            Loop
                        Next

                    End If
                End If

                If oCargo.Special = "RALNOFEN_CREMUL" Then

                    ' RALNOFEN_CREMUL payments matched here are marked KID-structured.
                    eTypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeKID
                End If

                ' For Miderel Corporate Access Sweden, the extra text is appended after the KID
                ' lines. This covers a moved invoice number or a SCOR reference.
                If oCargo.Bank = BabelFiles.Bank.Miderel_CorporateAccess And oCargo.CountryName = BabelFiles.CountryName.Sweden Then
                    ' The extra text is added only when a parsing step set the flag, either a
                    ' moved invoice number or a SCOR reference kept as freetext.
                    If bGetExtraDetails Then
                        If Not EmptyString(sConcatenatedText) Then
                            sText = sConcatenatedText
                            Do While Len(sText) > 0
                                If Len(sText) > 40 Then
                                    oFreetext = oFreetexts.Add("")
                                    oFreetext.Text = sText
                                    sText = Mid(sText, 41)
                                Else
                                    oFreetext = oFreetexts.Add("")
                                    oFreetext.Text = sText
                                    sText = ""
                                End If
                            Loop
                        End If
                    End If

                End If


            Else
                ' bBetaling stays True only when no unstructured nodes were given. In that case
                ' the single AddtlRmtInf text is used instead.
                bBetaling = True
                If bAddAmountToFreetext Then
                    If Not IsEqualAmount(nMON_InvoiceAmount, 0) Then
                        oFreetext = oFreetexts.Add("")
                        ' Put Amount in freetext
                        oFreetext.Text = LRS(60060) & ":  " & ConvertFromAmountToString(nMON_InvoiceAmount, " ", ",") & " / "
                    End If
                End If
                If Not nodeListUnstructured Is Nothing Then
                    If nodeListUnstructured.Count <> 0 Then

                        ' Free String
                        bBetaling = False

                        For Each nodeThis In nodeListUnstructured
                            sText = Trim(nodeThis.InnerText)
                            Do While Len(sText) > 0
                                If Len(sText) > 40 Then
                                    oFreetext = oFreetexts.Add("")
                                    oFreetext.Text = sText
                                    sText = Mid(sText, 41)
                                Else
                                    oFreetext = oFreetexts.Add("")
                                    oFreetext.Text = sText
                                    sText = ""
                                End If
                            Loop
                        Next

                    End If
                End If
                If bBetaling Then
                    ' GetInnerText reads one AddtlRmtInf here, unlike the GetInnerTexts call above
                    ' that collects all of them.
                    sText = GetInnerText(nodInvoice, "ISO:AddtlRmtInf", nsMgr)
                    Do While Len(sText) > 0
                        If Len(sText) > 40 Then
                            oFreetext = oFreetexts.Add("")
                            oFreetext.Text = sText
                            sText = Mid(sText, 41)
                        Else
                            oFreetext = oFreetexts.Add("")
                            oFreetext.Text = sText
                            sText = ""
                        End If
                    Loop
                End If
                ' Carried extra text, such as "DEBI: ..." or a SCOR reference, is written last,
                ' after the amount and remittance lines.
                If bGetExtraDetails Then
                    sText = sConcatenatedText
                    Do While Len(sText) > 0
                        If Len(sText) > 40 Then
                            oFreetext = oFreetexts.Add("")
                            oFreetext.Text = sText
                            sText = Mid(sText, 41)
                        Else
                            oFreetext = oFreetexts.Add("")
                            oFreetext.Text = sText
                            sText = ""
                        End If
                    Loop


                End If
            End If

            ' bContinue is never changed after it is set to True, so the function returns True or
            ' throws.
            ReadCamt054_Structured = bContinue

        Catch exCamt054 As Exception

            ' A message that already starts with "BBBBB" was wrapped by an inner call and is
            ' rethrown unchanged, so it is not wrapped twice.
            If Left(exCamt054.Message, 5) = "BBBBB" Then

                Throw New Exception(exCamt054.Message)
            Else
                ' Other errors are wrapped with the "BBBBB" marker, a function label, the original
                ' message and LRS(11044) text built from the file name, the batch counter and the
                ' last sText read.
                Throw New Exception("BBBBBFunction: ReadCamt054_InvoiceStructured" & vbCrLf & exCamt054.Message & vbCrLf & LRS(11044, sFileNameIn, sBatchCounter, sText))
            End If

        Finally

            ' The node list and node are cleared on every exit, both after a normal return and
            ' after a rethrown error.
            If Not nodeListReference Is Nothing Then
                nodeListReference = Nothing
            End If
            If Not nodeReference Is Nothing Then
                nodeReference = Nothing
            End If

        End Try

    End Function

End Class
