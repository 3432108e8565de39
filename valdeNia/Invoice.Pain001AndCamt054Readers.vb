' Reads remittance information from ISO 20022 pain.001 and camt.054 invoice nodes into this
' Invoice. Each reader selects child elements through the "ISO" prefix of the supplied
' XmlNamespaceManager and adds Freetext lines through oFreetexts.Add, mostly cutting text into
' 40-character pieces. ReadPain001_Structured also fills class fields: sInvoiceNo, sUnique_Id,
' sREF_Bank, sInvoiceDate, the nMON_ amounts and the bAmountSet flags. For DnBNOR_INPS,
' ReadCamt054 rebuilds oFreetexts around a single SCOR reference. Every reader wraps a failure
' once, in a message that starts with "BBBBB". Option Compare Text makes every = string test in
' the file case-insensitive, including the CREN/CINV, SCOR and BBBBB checks.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Invoice

    '***************************************************************
    ' Name: ReadPain001_Invoice
    ' Description: Special for PAIN.001
    ' Parameters:
    ' Returns: Boolean: True if succeeds
    Friend Function ReadPain001(ByRef nodInvoice As System.Xml.XmlNode, ByRef nsMgr As System.Xml.XmlNamespaceManager, ByRef sFileNameIn As String, ByVal sBatchCounter As String, ByVal sPaymentInfo As String) As Boolean
        Dim nodeList As System.Xml.XmlNodeList
        Dim nodeList2 As System.Xml.XmlNodeList
        Dim nodInvoicenumber As System.Xml.XmlNode
        Dim nodTemp As System.Xml.XmlNode
        Dim oFreetext As Freetext = Nothing
        Dim sTemp As String = ""
        Dim sName As String = ""
        Dim nAmount As Double = 0
        Dim bOK As Boolean = True

        Try
            Dim i As Integer
            Dim iContactsCounter As Integer

            nodeList = nodInvoice.SelectNodes("ISO:Ustrd", nsMgr)
            For Each nodInvoicenumber In nodeList
                sTemp = nodInvoicenumber.InnerText
                ' Cuts the text into 40-character lines. A 95-character Ustrd gives lines of 40,
                ' 40 and 15 characters. An empty Ustrd adds no line, because the loop test fails
                ' before any Add.
                Do While Len(sTemp) > 0
                    oFreetext = oFreetexts.Add("")
                    If Len(sTemp) > 40 Then
                        oFreetext.Text = Left$(sTemp, 40)
                        sTemp = Mid$(sTemp, 41)
                    Else
                        oFreetext.Text = Mid$(sTemp, 1, Len(sTemp))
                        sTemp = ""
                    End If
                Loop
            Next

            ReadPain001 = True

        Catch ex As Exception
            ReadPain001 = False
            ' A message that already starts with "BBBBB" was wrapped by a deeper reader, so it
            ' passes on unchanged. Other errors get the function name and the LRS(11044, ...) text
            ' built from the file name, batch counter and the last sTemp.
            If Left$(ex.Message, 5) = "BBBBB" Then
                Throw New Exception(ex.Message)
            Else
                Throw New Exception("BBBBBFunction: ReadPain001_Invoice" & vbCrLf & ex.Message & vbCrLf & LRS(11044, sFileNameIn, sBatchCounter, sTemp))
            End If
        Finally
            ' The finally block only clears the local references. It does not touch oFreetexts or
            ' any other class field.
            If Not nodeList Is Nothing Then
                nodeList = Nothing
            End If
            If Not nodeList2 Is Nothing Then
                nodeList2 = Nothing
            End If
            If Not nodInvoicenumber Is Nothing Then
                nodInvoicenumber = Nothing
            End If
            If Not nodTemp Is Nothing Then
                nodTemp = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Fills the invoice fields and the Freetext lines from structured remittance.
    ''' nodeListUnstructured supplies the Ustrd nodes to append after the reference and amount
    ''' lines, and sPayCode decides whether a CREN/CINV number is a unique id or an invoice number.
    ''' </summary>
    Friend Function ReadPain001_Structured(ByRef nodInvoice As System.Xml.XmlNode, ByRef nsMgr As System.Xml.XmlNamespaceManager, ByRef sFileNameIn As String, ByVal sBatchCounter As String, ByVal sPaymentInfo As String, ByRef nodeListUnstructured As System.Xml.XmlNodeList, ByRef sPayCode As String) As Boolean
        Dim nodeList As System.Xml.XmlNodeList
        Dim nodInvoicenumber As System.Xml.XmlNode
        Dim oFreetext As Freetext = Nothing
        Dim sTemp As String = ""
        Dim sTemp2 As String = ""
        Dim nInvoiceAmount As Double = 0
        Dim bOK As Boolean = True
        Dim sInvoiceAmount As String = ""

        Try
            nodeList = nodInvoice.SelectNodes("ISO:RfrdDocInf", nsMgr)
            ' Each RfrdDocInf entry overwrites the same fields, so when there are several entries
            ' the last matching one wins.
            For Each nodInvoicenumber In nodeList
                sTemp = bb_utils.GetInnerText(nodInvoicenumber, "ISO:Tp/ISO:CdOrPrtry/ISO:Cd", nsMgr)
                sTemp2 = bb_utils.GetInnerText(nodInvoicenumber, "ISO:Tp/ISO:CdOrPrtry/ISO:Prtry", nsMgr)

                ' A CREN or CINV code gives a document number. For an autogiro pay code that
                ' number goes to sUnique_Id; for any other pay code it goes to sInvoiceNo.
                If sTemp = "CREN" Or sTemp = "CINV" Then
                    If vb_Utils.IsAutogiro(sPayCode) Then
                        sUnique_Id = bb_utils.GetInnerText(nodInvoicenumber, "ISO:Nb", nsMgr)
                    Else
                        sInvoiceNo = bb_utils.GetInnerText(nodInvoicenumber, "ISO:Nb", nsMgr)
                    End If
                ElseIf sTemp2 = "AGJ" Then
                    'Handle "AGJ (Intern angivelse)." according to ExceptionHandling
                    sREF_Bank = bb_utils.GetInnerText(nodInvoicenumber, "ISO:Nb", nsMgr)
                ElseIf sTemp2 = "IT" Then
                    ' Used in XF, Microsoft dyramics Inneholder infor fra invoice. Optional, en til flere.
                    sREF_Bank = bb_utils.GetInnerText(nodInvoicenumber, "ISO:Nb", nsMgr)

                End If
                ' Runs on every entry, whatever its code. Hyphens are removed, so "2021-03-02" is
                ' stored as "20210302".
                sInvoiceDate = Replace(bb_utils.GetInnerText(nodInvoicenumber, "ISO:RltdDt", nsMgr), "-", "", , , vbTextCompare)

            Next

            ' 02.03.2021 - Added next code
            If Not vb_Utils.EmptyString(bb_utils.GetInnerText(nodInvoice, "ISO:CdtrRefInf/ISO:Ref", nsMgr)) Then
                ' A non-empty creditor reference replaces any invoice number taken from RfrdDocInf
                ' above.
                sInvoiceNo = bb_utils.GetInnerText(nodInvoice, "ISO:CdtrRefInf/ISO:Ref", nsMgr)

            End If

            ' Both flags start True and are cleared only when none of the three amount elements is
            ' present.
            bAmountSetInvoice = True
            bAmountSetTransferred = True
            sTemp = bb_utils.GetInnerText(nodInvoice, "ISO:RfrdDocAmt/ISO:RmtdAmt", nsMgr)
            If Not vb_Utils.EmptyString(sTemp) Then
                ' The amounts are tried in a fixed order: RmtdAmt first, then CdtNoteAmt, then
                ' DuePyblAmt. The first non-empty one is used.
                nInvoiceAmount = vb_Utils.ConvertToAmount(sTemp, "", ".", True, False)
            Else
                'XNET 17.06.2010
                'Exception for CreditTransfers from Sweden where the InvoiceAmount used to
                'be a CreditNote
                'OR CreditNote used in case of refund for DnBNOR
                sTemp = bb_utils.GetInnerText(nodInvoice, "ISO:RfrdDocAmt/ISO:CdtNoteAmt", nsMgr)
                If Not vb_Utils.EmptyString(sTemp) Then
                    ' A credit note amount is stored as negative, so "150.00" becomes -150. That
                    ' sign later selects the LRS(60215) label instead of LRS(60214).
                    nInvoiceAmount = CDbl(vb_Utils.ConvertToAmount(sTemp, "", ".", True, False)) * -1
                Else
                    sTemp = bb_utils.GetInnerText(nodInvoice, "ISO:RfrdDocAmt/ISO:DuePyblAmt", nsMgr)
                    If Not vb_Utils.EmptyString(sTemp) Then
                        'XNET 15.06.2011 ING-sweden uses this field for total Invoice Amount
                        nInvoiceAmount = vb_Utils.ConvertToAmount(sTemp, "", ".", True, False)

                    Else
                        ' With no amount found, the invoice amount is 0 and both flags are False.
                        ' The flags decide whether an amount line is written in the invoice-number
                        ' branch.
                        nInvoiceAmount = 0
                        bAmountSetInvoice = False
                        bAmountSetTransferred = False
                    End If
                End If


            End If
            ' The transferred amount starts out equal to the invoice amount.
            nMON_InvoiceAmount = nInvoiceAmount
            ' Set nMON_TransferredAmount, will be updated in oObject.Freetext
            nMON_TransferredAmount = nMON_InvoiceAmount

            ' Add InvoiceNumber
            ' OCR has Uniqe_Id with SCOR,  Add:02.03.2021 As for D365 Credit Note
            ' ------------------------
            sTemp = ""
            sTemp = bb_utils.GetInnerText(nodInvoice, "ISO:CdtrRefInf/ISO:Tp/ISO:CdOrPrtry/ISO:Cd", nsMgr)
            ' A SCOR creditor reference is also kept as sUnique_Id. The same non-empty Ref has
            ' already been copied into sInvoiceNo above, so a SCOR reference still takes the
            ' sInvoiceNo branch below.
            If sTemp = "SCOR" Then
                sUnique_Id = bb_utils.GetInnerText(nodInvoice, "ISO:CdtrRefInf/ISO:Ref", nsMgr)
            End If

            ' 14.11.2023 - Reformatted next part, do not know if sInvoiceNo is always = "" when sUnique_Id has ben filled up with KID
            If Len(sInvoiceNo) > 0 Then

                'Add InvoiceAmount and Invoiceno (+ Unstructured info) to structured info
                sInvoiceAmount = vb_Utils.PadLeft(vb_Utils.ConvertFromAmountToString(nMON_InvoiceAmount, ".", ","), 18, " ")
                ' First line: a sign-dependent label from LRS followed by the invoice number.
                oFreetext = oFreetexts.Add("")
                'Assume that sInvoiceNo max is 32 characters, using Left$
                If Len(sInvoiceNo) < 33 Then
                    ' A number of up to 32 characters fits on the label line. The amount line is
                    ' added only when an amount element was found.
                    If nMON_InvoiceAmount < 0 Then
                        oFreetext.Text = LRS(60215) & sInvoiceNo
                    Else
                        oFreetext.Text = LRS(60214) & sInvoiceNo
                    End If
                    If bAmountSetInvoice Then
                        oFreetext = oFreetexts.Add("")
                        ' Amount line format: the LRS(60060) text, a colon and two spaces, the
                        ' amount converted with " " and "," as arguments, then " / ".
                        oFreetext.Text = LRS(60060) & ":  " & vb_Utils.ConvertFromAmountToString(nMON_InvoiceAmount, " ", ",") & " / "

                    End If

                Else 'Len(sInvoiceNo) > 32
                    ' A longer number is split: 32 characters go on the label line and the rest
                    ' goes on one extra line, which is not cut again. A 40-character number gives
                    ' lines of 32 and 8 characters.
                    If nMON_InvoiceAmount < 0 Then
                        oFreetext.Text = LRS(60215) & Left$(sInvoiceNo, 32)
                    Else
                        oFreetext.Text = LRS(60214) & Left$(sInvoiceNo, 32)
                    End If
                    oFreetext = oFreetexts.Add("")
                    oFreetext.Text = Mid$(sInvoiceNo, 33)
                    If bAmountSetInvoice Then
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = LRS(60060) & ":  " & vb_Utils.ConvertFromAmountToString(nMON_InvoiceAmount, " ", ",") & " / "
                    End If

                End If

                'Check if there is any other unstructured info
                If nodeListUnstructured IsNot Nothing Then
                    If nodeListUnstructured.Count <> 0 Then

                        For Each nodInvoicenumber In nodeListUnstructured
                            ' Unstructured text is trimmed and then cut into 40-character lines,
                            ' the same way as in ReadPain001.
                            sTemp = Trim(nodInvoicenumber.InnerText)
                            Do While Len(sTemp) > 0
                                If Len(sTemp) > 40 Then
                                    oFreetext = oFreetexts.Add("")
                                    oFreetext.Text = Left$(sTemp, 40)
                                    sTemp = Mid$(sTemp, 41)
                                Else
                                    oFreetext = oFreetexts.Add("")
                                    oFreetext.Text = sTemp
                                    sTemp = ""
                                End If
                            Loop

                        Next
                    End If

                End If

            ElseIf Len(sUnique_Id) > 0 Then
                'Add InvoiceAmount and Unique_id (+ Unstructured info) to structured info
                sInvoiceAmount = vb_Utils.PadLeft(vb_Utils.ConvertFromAmountToString(nMON_InvoiceAmount, ".", ","), 18, " ")
                ' Unique-id branch: the reference gets a "KID: " prefix whatever the sign. Unlike
                ' the invoice-number branch, the amount line is always written here, even when no
                ' amount element was found.
                oFreetext = oFreetexts.Add("")
                'Assume that sUnique_Id max is 32 characters, using Left$
                If Len(sUnique_Id) < 33 Then
                    If nMON_InvoiceAmount < 0 Then
                        oFreetext.Text = "KID: " & sUnique_Id
                    Else
                        oFreetext.Text = "KID: " & sUnique_Id
                    End If
                    oFreetext = oFreetexts.Add("")
                    oFreetext.Text = LRS(60060) & ":  " & vb_Utils.ConvertFromAmountToString(nMON_InvoiceAmount, " ", ",") & " / "
                Else 'Len(sUnique_Id) > 32
                    If nMON_InvoiceAmount < 0 Then
                        ' A unique id longer than 32 characters is split into its first 32
                        ' characters and one line holding the remainder.
                        oFreetext.Text = "KID: " & Left$(sUnique_Id, 32)
                    Else
                        oFreetext.Text = "KID: " & Left$(sUnique_Id, 32)
                    End If
                    oFreetext = oFreetexts.Add("")
                    oFreetext.Text = Mid$(sUnique_Id, 33)
                    oFreetext = oFreetexts.Add("")
                    oFreetext.Text = LRS(60060) & ":  " & vb_Utils.ConvertFromAmountToString(nMON_InvoiceAmount, " ", ",") & " / "
                End If

                'Check if there is any other unstructured info
                If nodeListUnstructured IsNot Nothing Then
                    If nodeListUnstructured.Count <> 0 Then

                        For Each nodInvoicenumber In nodeListUnstructured
                            sTemp = Trim(nodInvoicenumber.InnerText)
                            Do While Len(sTemp) > 0
                                If Len(sTemp) > 40 Then
                                    oFreetext = oFreetexts.Add("")
                                    oFreetext.Text = Left$(sTemp, 40)
                                    sTemp = Mid$(sTemp, 41)
                                Else
                                    oFreetext = oFreetexts.Add("")
                                    oFreetext.Text = sTemp
                                    sTemp = ""
                                End If
                            Loop

                        Next
                    End If

                End If

            Else
                'No structured info, only possibly unstructured info.

                oFreetext = oFreetexts.Add("")
                ' Without any reference, the amount line comes first, even when the amount is 0
                ' with both flags False, and any unstructured text follows.
                oFreetext.Text = LRS(60060) & ":  " & vb_Utils.ConvertFromAmountToString(nMON_InvoiceAmount, " ", ",") & " / "
                If nodeListUnstructured IsNot Nothing Then
                    If nodeListUnstructured.Count <> 0 Then
                        For Each nodInvoicenumber In nodeListUnstructured
                            sTemp = Trim(nodInvoicenumber.InnerText)
                            Do While Len(sTemp) > 0
                                If Len(sTemp) > 40 Then
                                    oFreetext = oFreetexts.Add("")
                                    oFreetext.Text = Left$(sTemp, 40)
                                    sTemp = Mid$(sTemp, 41)
                                Else
                                    oFreetext = oFreetexts.Add("")
                                    oFreetext.Text = sTemp
                                    sTemp = ""
                                End If
                            Loop

                        Next
                    End If

                End If

            End If


            ' bOK is never changed, so a normal return is always True. Failures surface only as
            ' exceptions.
            Return bOK

        Catch ex As Exception
            If Left$(ex.Message, 5) = "BBBBB" Then
                Throw New Exception(ex.Message)
            Else
                Throw New Exception("BBBBBFunction: ReadPain001_InvoiceStructured" & vbCrLf & ex.Message & vbCrLf & LRS(11044, sFileNameIn, sBatchCounter, sTemp))
            End If
        Finally
            If Not nodeList Is Nothing Then
                nodeList = Nothing
            End If
            If Not nodInvoicenumber Is Nothing Then
                nodInvoicenumber = Nothing
            End If
        End Try

    End Function
    ' ============================================================================================================================
    Friend Function ReadPain001_D365_SemiStructured(ByRef nodInvoice As System.Xml.XmlNode, ByRef nsMgr As System.Xml.XmlNamespaceManager, ByRef sFileNameIn As String, ByVal sBatchCounter As String, ByVal sPaymentInfo As String, ByRef nodeListUnstructured As System.Xml.XmlNodeList, ByRef sPayCode As String) As Boolean
        Dim nodeList As System.Xml.XmlNodeList
        Dim nodInvoicenumber As System.Xml.XmlNode
        Dim oFreetext As Freetext = Nothing
        Dim sTemp As String = ""
        Dim bOK As Boolean = True
        Dim sInvoiceNo As String = ""
        Dim sInvoiceNoTmp As String = ""

        Try
            sInvoiceNoTmp = ""
            nodeList = nodInvoice.SelectNodes("ISO:RfrdDocInf", nsMgr)
            For Each nodInvoicenumber In nodeList
                sTemp = bb_utils.GetInnerText(nodInvoicenumber, "ISO:Tp/ISO:CdOrPrtry/ISO:Cd", nsMgr)
                ' Numbers are joined with commas in document order: two entries numbered 1001 and
                ' 1002 give "1001,1002".
                If sTemp = "CREN" Or sTemp = "CINV" Then
                    If vb_Utils.EmptyString(sInvoiceNoTmp) Then
                        sInvoiceNoTmp = bb_utils.GetInnerText(nodInvoicenumber, "ISO:Nb", nsMgr)
                    Else
                        sInvoiceNoTmp &= "," & bb_utils.GetInnerText(nodInvoicenumber, "ISO:Nb", nsMgr)
                    End If
                End If

            Next

            ' Both amount flags are set False here, and no amount field is assigned.
            bAmountSetInvoice = False
            bAmountSetTransferred = False

            ' Exactly one line is added on every call, even when no CREN/CINV entry was found and
            ' the text is empty.
            oFreetext = oFreetexts.Add("")
            ' 01.11.2021 set freetext with InvoiceNo from RfrdDocInf
            oFreetext.Text = sInvoiceNoTmp

            Return bOK

        Catch ex As Exception
            If Left$(ex.Message, 5) = "BBBBB" Then
                Throw New Exception(ex.Message)
            Else
                Throw New Exception("BBBBBFunction: ReadPain001_D365SemiStructured" & vbCrLf & ex.Message & vbCrLf & LRS(11044, sFileNameIn, sBatchCounter, sTemp))
            End If
        Finally
            If Not nodeList Is Nothing Then
                nodeList = Nothing
            End If
            If Not nodInvoicenumber Is Nothing Then
                nodInvoicenumber = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Turns camt.054 Ustrd text into Freetext lines. For DnBNOR_INPS it then pulls out a reference
    ''' that follows "SCOR" and gives it a line of its own.
    ''' </summary>
    Friend Function ReadCamt054(ByRef nodInvoice As System.Xml.XmlNode, ByRef nsMgr As System.Xml.XmlNamespaceManager, ByRef sFileNameIn As String, ByVal sBatchCounter As String, ByVal sPaymentInfo As String) As Boolean
        ' Returns InvoiceNumber as freetext
        Dim nodeList As System.Xml.XmlNodeList
        Dim nodeList2 As System.Xml.XmlNodeList
        Dim nodInvoicenumber As System.Xml.XmlNode
        Dim nodTemp As System.Xml.XmlNode
        Dim oFreetext As Freetext = Nothing
        Dim sTemp As String = ""
        Dim sPartOfSCORText As String = ""
        Dim nAmount As Double = 0
        Dim bOK As Boolean = True

        Try
            nodeList = nodInvoice.SelectNodes("ISO:Ustrd", nsMgr)
            For Each nodInvoicenumber In nodeList
                sTemp = nodInvoicenumber.InnerText
                Do While Len(sTemp) > 0
                    oFreetext = oFreetexts.Add("")
                    ' With the BRIRETRO_SPLITTE special, each Ustrd becomes one Freetext line of
                    ' any length, and Exit Do skips the 40-character split.
                    If oCargo.Special = "BRIRETRO_SPLITTE" Then
                        oFreetext.Text = sTemp
                        Exit Do
                    Else
                        If Len(sTemp) > 40 Then
                            oFreetext.Text = Left$(sTemp, 40)
                            sTemp = Mid$(sTemp, 41)
                        Else
                            oFreetext.Text = Mid$(sTemp, 1, Len(sTemp))
                            sTemp = ""
                        End If

                    End If
                Loop
            Next

            '2019.12.02
            'Fix: some clients has messages where SCOR and invoice no. comes in two seperate lines.
            '-----------------------------------------------------------------------------------------
            If oCargo.Bank = BabelFiles.Bank.DnBNOR_INPS Then
                sTemp = String.Empty
                ' Joins the trimmed text of every entry in Me.Freetexts with no separator. This
                ' lets a SCOR marker and its number that sit on separate lines be found together.
                For Each oFreetext In Me.Freetexts
                    sTemp = sTemp & oFreetext.Text.Trim
                Next

                Dim iStart As Integer = 0
                Dim iStartClear As Integer = 0
                Dim sPartOfString As Object
                Dim iNoOfNumbers As Integer = 0
                Dim iStringLength As Integer = sTemp.Length

                ' CurrentCulture IndexOf is case-sensitive, so only an upper-case "SCOR" starts
                ' the rebuild.
                iStart = sTemp.IndexOf("SCOR", iStart, StringComparison.CurrentCulture)

                'Check if SCOR exists
                If iStart >= 0 Then
                    'Second SCOR should not exists
                    If sTemp.IndexOf("SCOR", iStart + 5, StringComparison.CurrentCulture) = -1 Then
                        ' The rebuild runs only when exactly one SCOR is present. The reference is
                        ' taken to start one character after "SCOR", which skips a separator such
                        ' as a space.
                        iStart = iStart + 5
                        'Start with the first position after SCOR
                        Do While iStringLength > iStart + iNoOfNumbers
                            ' Counts the run of consecutive digits from that position. The run
                            ' stops at the first non-digit or at the end of the text.
                            sPartOfString = sTemp.Substring(iStart + iNoOfNumbers, 1)
                            If CBool(vb_Utils.vbIsNumeric(sPartOfString, "0123456789")) Then
                                iNoOfNumbers = iNoOfNumbers + 1
                            Else
                                Exit Do
                            End If
                        Loop
                        'Only leading "00" or "000"

                        'Clear old object
                        oFreetexts = Nothing
                        ' The lines already read are replaced by a new collection. It gets the
                        ' text before SCOR, then the digit run, then the rest. "SCOR" and the
                        ' character after it are dropped.
                        oFreetexts = New Freetexts

                        sPartOfSCORText = String.Empty
                        ' Example: "PaymentSCOR 0001234Rest" has SCOR at 7, so iStart is 12 and
                        ' the digit run has 7 characters. The lines become "Payment", the run
                        ' "0001234" passed to RemoveLeadingCharacters with "0", and "Rest".
                        sPartOfSCORText = sTemp.Substring(0, iStart - 5)
                        Do While Len(sPartOfSCORText) > 0

                            oFreetext = oFreetexts.Add("")

                            If Len(sPartOfSCORText) > 40 Then
                                oFreetext.Text = Left$(sPartOfSCORText, 40)
                                sPartOfSCORText = Mid$(sPartOfSCORText, 41)
                            Else
                                oFreetext.Text = Mid$(sPartOfSCORText, 1, sPartOfSCORText.Length)
                                sPartOfSCORText = ""
                            End If
                        Loop

                        oFreetext = oFreetexts.Add("")
                        ' The digit run gets a line of its own, cleared of leading "0" characters
                        ' by RemoveLeadingCharacters, whatever its length.
                        oFreetext.Text = vb_Utils.RemoveLeadingCharacters(sTemp.Substring(iStart, iNoOfNumbers), "0")
                        ' Whatever follows the digit run is cut into 40-character lines, the same
                        ' as the text before SCOR.
                        sPartOfSCORText = sTemp.Substring(iStart + iNoOfNumbers)
                        Do While Len(sPartOfSCORText) > 0

                            oFreetext = oFreetexts.Add("")

                            If Len(sPartOfSCORText) > 40 Then
                                oFreetext.Text = Left$(sPartOfSCORText, 40)
                                sPartOfSCORText = Mid$(sPartOfSCORText, 41)
                            Else
                                oFreetext.Text = Mid$(sPartOfSCORText, 1, sPartOfSCORText.Length)
                                sPartOfSCORText = ""
                            End If
                        Loop
                    End If

                End If


            End If


            ' The function returns True after both passes. A failure is reported only through the
            ' "BBBBB" exception.
            ReadCamt054 = True

        Catch ex As Exception
            ReadCamt054 = False
            If Left$(ex.Message, 5) = "BBBBB" Then
                Throw New Exception(ex.Message)
            Else
                Throw New Exception("BBBBBFunction: ReadCamt054_Invoice" & vbCrLf & ex.Message & vbCrLf & LRS(11044, sFileNameIn, sBatchCounter, sTemp))
            End If
        Finally
            If Not nodeList Is Nothing Then
                nodeList = Nothing
            End If
            If Not nodeList2 Is Nothing Then
                nodeList2 = Nothing
            End If
            If Not nodInvoicenumber Is Nothing Then
                nodInvoicenumber = Nothing
            End If
            If Not nodTemp Is Nothing Then
                nodTemp = Nothing
            End If
        End Try

    End Function

End Class 'Invoice
