' Reads one card-terminal transaction node from an XML settlement file into the current Invoice,
' and handles four layouts: an older element set, a newer element set, and an
' attribute-plus-element layout read through either MSXML or System.Xml. Each reader fills the
' same invoice fields: own and bank reference, invoice amount, unique id, and, in the later
' layouts, transferred amount, purchase date and sometimes invoice number. It then appends one
' Freetext per non-empty detail so the references appear as readable text lines. The invoice
' amount must be parsed before its Freetext line is built, because that line is formatted from the
' parsed number. oCargo.Special selects customer-specific rules, and under Option Compare Text
' those string tests ignore case.
Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.BabelFiles
Imports valdeNia.DataAccess
Imports System.Xml

Partial Public Class Invoice

#Region "Local variable declarations"
    'The amount transferred on netsfile - if not "full coverage"
    'Temporary assignment before "Add to Payment"
#End Region

    ''' <summary>
    ''' Maps the older layout, where each detail is its own lower-case child element. Every lookup
    ''' dereferences selectSingleNode directly, so each element it names (your_ref, slip_no,
    ''' currency_amount, transaction_ref2, card_no and the rest) must be present or the call throws.
    ''' nMON_TransferredAmount is not set here. The function has no path that yields False, so
    ''' callers only see True or an exception.
    ''' </summary>
    Private Function ReadTellerXML(ByRef nodTrans_Detail As MSXML2.IXMLDOMNode) As Boolean
        Dim bReturnValue As Boolean = True
        Dim oFreeText As Freetext
        Dim sREceiver As String
        Dim sString As String = ""

        ' your_ref becomes the own reference and slip_no the bank reference. Option Strict Off
        ' lets the late-bound node values be assigned to these fields without explicit conversion.
        sREF_Own = nodTrans_Detail.selectSingleNode("child::*[name()='your_ref']").nodeTypedValue
        sREF_Bank = nodTrans_Detail.selectSingleNode("child::*[name()='slip_no']").nodeTypedValue
        ' The amount is parsed by ConvertToAmount with "." passed in its separator position. The
        ' result is reused for the Amount free text below, so this parse has to stay ahead of that
        ' block.
        nMON_InvoiceAmount = ConvertToAmount(CStr(nodTrans_Detail.selectSingleNode("child::*[name()='currency_amount']").nodeTypedValue), "", ".", True, False)
        ' transaction_ref2 is the unique id and is also written out again as its own free-text
        ' line further down.
        sUnique_Id = nodTrans_Detail.selectSingleNode("child::*[name()='transaction_ref2']").nodeTypedValue

        ' Kan skrive ut ekstra info fra TellerXML her
        sString = CStr(nodTrans_Detail.selectSingleNode("child::*[name()='card_no']").nodeTypedValue)
        If Not EmptyString(sString) Then
            ' Add("") creates an empty entry and its Text is set afterwards, so the free-text
            ' lines appear in the order of these blocks.
            oFreeText = oFreetexts.Add("")
            ' The card number is prefixed with the text LRS returns for this resource number
            ' rather than a fixed label.
            oFreeText.Text = LRS(11018, Nothing, Nothing, Nothing) & sString
        End If
        ' air_customer_ref
        sString = ""
        sString = CStr(nodTrans_Detail.selectSingleNode("child::*[name()='air_customer_ref']").nodeTypedValue)
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = "Air_customer_ref: " & sString
        End If
        ' authorisation_ref
        sString = ""
        sString = CStr(nodTrans_Detail.selectSingleNode("child::*[name()='authorisation_ref']").nodeTypedValue)
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = "Authorisation_ref: " & sString
        End If
        ' transaction_ref
        sString = ""
        sString = CStr(nodTrans_Detail.selectSingleNode("child::*[name()='transaction_ref']").nodeTypedValue)
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = "Transaction_ref: " & sString
        End If
        ' transaction_ref2
        sString = ""
        sString = CStr(nodTrans_Detail.selectSingleNode("child::*[name()='transaction_ref2']").nodeTypedValue)
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = "Transaction_ref2: " & sString
        End If
        ' Amount
        sString = ""
        ' The amount line is rebuilt from the parsed number, not copied from the XML, so it shows
        ' whatever ConvertFromAmountToString gives with "," passed in place of ".".
        sString = ConvertFromAmountToString(nMON_InvoiceAmount, "", ",")
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = "Amount: " & sString
        End If
        ' purchase_date
        sString = ""
        sString = CStr(nodTrans_Detail.selectSingleNode("child::*[name()='purchase_date']").nodeTypedValue)
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = "Purchase date: " & sString
        End If
        ' description
        sString = ""
        sString = CStr(nodTrans_Detail.selectSingleNode("child::*[name()='description']").nodeTypedValue)
        If Not EmptyString(sString) Then
            ' Splits the description into Freetext lines of at most 40 characters. For a
            ' 95-character text the loop writes characters 1–40, then 41–80, then the last 15, and
            ' exits. A text of exactly 40 characters gives a single line.
            Do While True
                oFreeText = oFreetexts.Add("")
                If Len(sString) > 40 Then
                    oFreeText.Text = Left$(sString, 40)
                    ' Mid$ from position 41 keeps what follows the chunk just written. Each pass
                    ' shortens the text by 40, so the loop always reaches the Else branch.
                    sString = Mid$(sString, 41)
                Else
                    oFreeText.Text = sString
                    Exit Do
                End If
            Loop
        End If

        ReadTellerXML = bReturnValue


    End Function
    ''' <summary>
    ''' Reads the newer layout with CamelCase element names. The gross amount becomes the invoice
    ''' amount and the net amount the transferred amount, so the two can differ. CustomerRef feeds
    ''' both the own reference and the unique id. TransRef2 and AuthorizationRef are checked for
    ''' Nothing; the other elements are read directly and must be present.
    ''' </summary>
    Private Function ReadTellerXMLNew(ByRef nodTransaction As MSXML2.IXMLDOMNode) As Boolean
        Dim bReturnValue As Boolean = True
        Dim oFreeText As Freetext
        Dim sREceiver As String
        Dim sString As String = ""
        Dim oElement As MSXML2.IXMLDOMNode

        sREF_Own = nodTransaction.selectSingleNode("child::*[name()='CustomerRef']").nodeTypedValue
        sREF_Bank = nodTransaction.selectSingleNode("child::*[name()='TellerRef']").nodeTypedValue
        ' For this special setting the invoice number is cut from the bank reference. Spaces are
        ' removed and six characters from position 6 are kept, so "AB CDE 123456 789" becomes
        ' "ABCDE123456789" and yields "123456". A short reference gives a shorter or empty result,
        ' because Mid$ past the end returns an empty string.
        If oCargo.Special = "FENDENO BUTIKKHANDEL" Then
            sInvoiceNo = Replace(sREF_Bank, " ", "")
            sInvoiceNo = Mid$(sInvoiceNo, 6, 6)
        End If

        ' GrossAmount and NetAmount are parsed the same way. Gross is what the Amount free text
        ' below displays.
        nMON_InvoiceAmount = ConvertToAmount(CStr(nodTransaction.selectSingleNode("child::*[name()='GrossAmount']").nodeTypedValue), "", ".", True, False)
        nMON_TransferredAmount = ConvertToAmount(CStr(nodTransaction.selectSingleNode("child::*[name()='NetAmount']").nodeTypedValue), "", ".", True, False)


        sUnique_Id = nodTransaction.selectSingleNode("child::*[name()='CustomerRef']").nodeTypedValue

        ' The department line is built from the cargo name and comes first, so it leads the free
        ' texts of every transaction read here.
        sString = "Avdeling: " & oCargo.I_Name
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = sString
        End If
        ' card_no / CardNo
        sString = nodTransaction.selectSingleNode("child::*[name()='CardNo']").nodeTypedValue
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = LRS(11018, Nothing, Nothing, Nothing) & sString
        End If

        ' TransRef
        sString = ""
        ' TransRef is required. It is read again at the end of the method when the invoice number
        ' is taken from it.
        sString = nodTransaction.selectSingleNode("child::*[name()='TransRef']").nodeTypedValue
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = "TransRef: " & sString
        End If
        ' TransRef2
        sString = ""
        ' Optional element: when TransRef2 is absent the block is skipped and no free text is
        ' added, instead of failing on a Nothing node.
        oElement = nodTransaction.selectSingleNode("child::*[name()='TransRef2']")
        If Not oElement Is Nothing Then
            sString = oElement.nodeTypedValue
            If Not EmptyString(sString) Then
                oFreeText = oFreetexts.Add("")
                oFreeText.Text = "TransRef2: " & sString
            End If
            ' oElement is reused for the next optional lookup, so it is cleared once its value has
            ' been taken.
            oElement = Nothing
        End If

        ' AuthorizationRef
        sString = ""
        oElement = nodTransaction.selectSingleNode("child::*[name()='AuthorizationRef']")
        If Not oElement Is Nothing Then
            sString = oElement.nodeTypedValue
            If Not EmptyString(sString) Then
                oFreeText = oFreetexts.Add("")
                oFreeText.Text = "AuthorizationRef: " & sString
            End If
            oElement = Nothing
        End If

        ' Amount
        sString = ""
        sString = ConvertFromAmountToString(nMON_InvoiceAmount, "", ",")
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = "Amount: " & sString
        End If
        ' purchase_date
        ' PurchaseDate
        sString = ""
        ' PurchaseDate is shown as text exactly as the XML holds it; no date parsing happens here.
        sString = nodTransaction.selectSingleNode("child::*[name()='PurchaseDate']").nodeTypedValue
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = "PurchaseDate: " & sString
        End If
        ' For this other special setting the invoice number is TransRef. All other settings leave
        ' sInvoiceNo as it was before the call.
        Select Case oCargo.Special
            Case "FENDENO NETTHANDEL"
                sInvoiceNo = nodTransaction.selectSingleNode("child::*[name()='TransRef']").nodeTypedValue
            Case Else
                'Do nothing here

        End Select


        ReadTellerXMLNew = bReturnValue

    End Function
    ''' <summary>
    ''' Reads the attribute-plus-element layout through System.Xml. The own reference comes from the
    ''' TransactionNum attribute, which must exist because .Value is taken straight from
    ''' GetNamedItem. Elements are read through bb_utils.GetInnerText. The transferred amount is set
    ''' equal to the invoice amount, so this layout keeps no gross/net difference.
    ''' </summary>
    Private Function ReadTellerCardXML(ByVal nodTransaction As XmlNode) As Boolean
        Dim bReturnValue As Boolean = True
        Dim oFreeText As Freetext
        Dim sString As String

        sREF_Own = nodTransaction.Attributes.GetNamedItem("TransactionNum").Value
        sREF_Bank = bb_utils.GetInnerText(nodTransaction, "child::*[name()='TransactionRefNum2']", Nothing)
        ' Was fixed 31.10.2019. Hopefully has no impact on other clients
        ' Ref. Lotus Note 08.11.2019
        nMON_InvoiceAmount = ConvertToAmount(bb_utils.GetInnerText(nodTransaction, "child::*[name()='TransactionOriginalAmount']", Nothing), "", ".", True, False)
        ' 27.01.2021
        nMON_TransferredAmount = nMON_InvoiceAmount

        '31.10.2019
        If oCargo.Special = "GARTEVO" Then
            ' Under this special setting the unique id is TransactionRefNum2, the same value as
            ' sREF_Bank. Every other setting uses TransactionRefNum1.
            sUnique_Id = bb_utils.GetInnerText(nodTransaction, "child::*[name()='TransactionRefNum2']", Nothing)
        Else
            sUnique_Id = bb_utils.GetInnerText(nodTransaction, "child::*[name()='TransactionRefNum1']", Nothing)
        End If
        ' sExtra1 holds the purchase date as unparsed text. The same value is also added as a
        ' free-text line below.
        sExtra1 = bb_utils.GetInnerText(nodTransaction, "child::*[name()='PurchaseDate']", Nothing)

        ' CardNumMasked
        sString = Nothing
        ' The masked card number gets the same LRS prefix as the card number in the older readers.
        sString = bb_utils.GetInnerText(nodTransaction, "child::*[name()='CardNumMasked']", Nothing)
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = LRS(11018, Nothing, Nothing, Nothing) & sString
        End If
        ' TransactionRefNum1
        sString = Nothing
        sString = bb_utils.GetInnerText(nodTransaction, "child::*[name()='TransactionRefNum1']", Nothing)
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = "TransRef: " & sString
        End If
        ' TransactionRefNum2
        sString = Nothing
        sString = bb_utils.GetInnerText(nodTransaction, "child::*[name()='TransactionRefNum2']", Nothing)
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = "TransRef2: " & sString
        End If
        ' AuthorizationRefNum
        sString = Nothing
        sString = bb_utils.GetInnerText(nodTransaction, "child::*[name()='AuthorizationRefNum']", Nothing)
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = "AuthorizationRef: " & sString
        End If

        ' Amount
        sString = Nothing
        ' Built from the parsed invoice amount, so the free text and nMON_InvoiceAmount always
        ' agree.
        sString = ConvertFromAmountToString(nMON_InvoiceAmount, "", ",")
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            ' Here the amount label comes from LRS and is followed by a space, unlike the fixed
            ' "Amount: " label of the older readers.
            oFreeText.Text = LRS(40021) & " " & sString
        End If
        ' PurchaseDate
        sString = Nothing
        sString = bb_utils.GetInnerText(nodTransaction, "child::*[name()='PurchaseDate']", Nothing)
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = "PurchaseDate: " & sString
        End If

        ' CardScheme
        sString = Nothing
        ' CardScheme is shown under the label CardType.
        sString = bb_utils.GetInnerText(nodTransaction, "child::*[name()='CardScheme']", Nothing)
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = "CardType: " & sString
        End If

        Select Case oCargo.Special
            Case "FENDENO NETTHANDEL"
                ' Same override as in ReadTellerXMLNew, but taken from TransactionRefNum1, which
                ' also feeds sUnique_Id outside the other special setting.
                sInvoiceNo = bb_utils.GetInnerText(nodTransaction, "child::*[name()='TransactionRefNum1']", Nothing)
            Case Else
                'Do nothing here

        End Select


        ReadTellerCardXML = bReturnValue

    End Function
    ''' <summary>
    ''' Performs the same steps, in the same order and with the same special settings, as
    ''' ReadTellerCardXML on a System.Xml node. A change made to one of the two is not picked up by
    ''' the other.
    ''' </summary>
    Private Function ReadCyveNia_XML_Nets(ByVal nodTransaction As XmlNode) As Boolean
        Dim bReturnValue As Boolean = True
        Dim oFreeText As Freetext
        Dim sString As String

        sREF_Own = nodTransaction.Attributes.GetNamedItem("TransactionNum").Value
        sREF_Bank = bb_utils.GetInnerText(nodTransaction, "child::*[name()='TransactionRefNum2']", Nothing)
        ' Was fixed 31.10.2019. Hopefully has no impact on other clients
        ' Ref. Lotus Note 08.11.2019
        nMON_InvoiceAmount = ConvertToAmount(bb_utils.GetInnerText(nodTransaction, "child::*[name()='TransactionOriginalAmount']", Nothing), "", ".", True, False)
        ' 27.01.2021
        nMON_TransferredAmount = nMON_InvoiceAmount

        '31.10.2019
        If oCargo.Special = "GARTEVO" Then
            sUnique_Id = bb_utils.GetInnerText(nodTransaction, "child::*[name()='TransactionRefNum2']", Nothing)
        Else
            sUnique_Id = bb_utils.GetInnerText(nodTransaction, "child::*[name()='TransactionRefNum1']", Nothing)
        End If
        sExtra1 = bb_utils.GetInnerText(nodTransaction, "child::*[name()='PurchaseDate']", Nothing)

        ' CardNumMasked
        sString = Nothing
        sString = bb_utils.GetInnerText(nodTransaction, "child::*[name()='CardNumMasked']", Nothing)
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = LRS(11018, Nothing, Nothing, Nothing) & sString
        End If
        ' TransactionRefNum1
        sString = Nothing
        sString = bb_utils.GetInnerText(nodTransaction, "child::*[name()='TransactionRefNum1']", Nothing)
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = "TransRef: " & sString
        End If
        ' TransactionRefNum2
        sString = Nothing
        sString = bb_utils.GetInnerText(nodTransaction, "child::*[name()='TransactionRefNum2']", Nothing)
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = "TransRef2: " & sString
        End If
        ' AuthorizationRefNum
        sString = Nothing
        sString = bb_utils.GetInnerText(nodTransaction, "child::*[name()='AuthorizationRefNum']", Nothing)
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = "AuthorizationRef: " & sString
        End If

        ' Amount
        sString = Nothing
        sString = ConvertFromAmountToString(nMON_InvoiceAmount, "", ",")
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = LRS(40021) & " " & sString
        End If
        ' PurchaseDate
        sString = Nothing
        sString = bb_utils.GetInnerText(nodTransaction, "child::*[name()='PurchaseDate']", Nothing)
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = "PurchaseDate: " & sString
        End If

        ' CardScheme
        sString = Nothing
        sString = bb_utils.GetInnerText(nodTransaction, "child::*[name()='CardScheme']", Nothing)
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = "CardType: " & sString
        End If

        Select Case oCargo.Special
            Case "FENDENO NETTHANDEL"
                sInvoiceNo = bb_utils.GetInnerText(nodTransaction, "child::*[name()='TransactionRefNum1']", Nothing)
            Case Else
                'Do nothing here

        End Select


        ReadCyveNia_XML_Nets = bReturnValue

    End Function
    ''' <summary>
    ''' MSXML counterpart of ReadTellerCardXML, with more Nothing checks and one more special
    ''' setting. Any runtime error jumps to the handler at the end, which raises it again with this
    ''' method named as source. On normal completion the result is always True.
    ''' </summary>
    Private Function ReadTellerXMLNew_2015(ByVal nodTransaction As MSXML2.IXMLDOMNode) As Boolean
        Dim bReturnValue As Boolean = True
        Dim oFreeText As Freetext
        Dim sString As String
        Dim sExtrainfo As String
        Dim oElement As MSXML2.IXMLDOMNode

        On Error GoTo ERR_ReadTellerXMLNEW_2015
        ' The TransactionNum attribute is required. If it is missing, the error goes to the
        ' handler below.
        sREF_Own = nodTransaction.attributes.getNamedItem("TransactionNum").nodeTypedValue

        ' Happens with MORE TRANSACTIONS WITHOUT TRANSRef in the file together with NETS
        oElement = nodTransaction.selectSingleNode("child::*[name()='TransactionRefNum2']")
        ' When TransactionRefNum2 is absent, sREF_Bank keeps whatever value it held before this
        ' call.
        If Not oElement Is Nothing Then
            sREF_Bank = oElement.nodeTypedValue
        End If

        nMON_InvoiceAmount = ConvertToAmount(nodTransaction.selectSingleNode("child::*[name()='TransactionOriginalAmount']").nodeTypedValue, "", ".", True, False)
        ' 27.01.2021
        nMON_TransferredAmount = nMON_InvoiceAmount

        ' Picks the ids in one of three ways. The first setting takes RefNum2 as unique id when it
        ' exists, the second goes through the length test below, and all other settings take
        ' RefNum1 directly.
        If oCargo.Special = "GARTEVO" Then
            ' All payments in norwegian currency, but first transaction in original currency
            oElement = nodTransaction.selectSingleNode("child::*[name()='TransactionRefNum2']")
            If Not oElement Is Nothing Then
                sUnique_Id = oElement.nodeTypedValue
            End If
        ElseIf oCargo.Special = "SERGELNORGE" Then
            ' 06.04.2015 added special for SERGELNORGE. OBS! This expects totally one cargo for NETS-files
            oElement = nodTransaction.selectSingleNode("child::*[name()='TransactionRefNum2']")
            If Not oElement Is Nothing Then
                sExtrainfo = oElement.nodeTypedValue
            Else
                sExtrainfo = ""
            End If
            ' A non-empty RefNum2 of exactly 16 characters becomes the unique id. Any other
            ' length, say 10, leaves sUnique_Id as it was and takes the invoice number from
            ' RefNum1 instead. An empty or missing RefNum2 also falls back to RefNum1, and a
            ' missing RefNum1 gives an empty invoice number.
            If Not EmptyString(sExtrainfo) Then
                ' The extrainfo starts with Avd.nr + Date, ex. 6001200525
                ' Alternatively A Tekst
                If sExtrainfo.Length = 16 Then
                    sUnique_Id = sExtrainfo
                Else
                    oElement = nodTransaction.selectSingleNode("child::*[name()='TransactionRefNum1']")
                    If Not oElement Is Nothing Then
                        sInvoiceNo = oElement.nodeTypedValue
                    Else
                        sInvoiceNo = ""
                    End If
                End If
            Else
                ' Nothing in refnum 2, must use refnum1
                oElement = nodTransaction.selectSingleNode("child::*[name()='TransactionRefNum1']")
                If Not oElement Is Nothing Then
                    sInvoiceNo = oElement.nodeTypedValue
                Else
                    sInvoiceNo = ""
                End If

            End If

        Else
            ' For all remaining settings RefNum1 is required here.
            sUnique_Id = nodTransaction.selectSingleNode("child::*[name()='TransactionRefNum1']").nodeTypedValue
        End If

        ' PurchaseDate and the elements read directly below must be present in every setting, or
        ' the handler is reached.
        sExtra1 = nodTransaction.selectSingleNode("child::*[name()='PurchaseDate']").nodeTypedValue
        ' Kan skrive ut ekstra info fra TellerXML her
        ' 27.01.2009
        ' Changed some of the texts from TRANSREF to something more user-friendly
        ' 16.01.2008 - Changed the orders based on email 16.01.2008

        ' CardNumMasked
        sString = Nothing
        sString = nodTransaction.selectSingleNode("child::*[name()='CardNumMasked']").nodeTypedValue
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = LRS(11018, Nothing, Nothing, Nothing) & sString
        End If
        ' TransactionRefNum1
        sString = Nothing
        ' RefNum1 is dereferenced directly here, so it must exist in every setting, even where the
        ' branch above allowed for its absence.
        sString = nodTransaction.selectSingleNode("child::*[name()='TransactionRefNum1']").nodeTypedValue
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = "TransRef: " & sString
        End If
        ' TransactionRefNum2
        sString = Nothing
        oElement = nodTransaction.selectSingleNode("child::*[name()='TransactionRefNum2']")
        If Not oElement Is Nothing Then
            sString = oElement.nodeTypedValue
            If Not EmptyString(sString) Then
                oFreeText = oFreetexts.Add("")
                oFreeText.Text = "TransRef2: " & sString
            End If
        End If

        ' AuthorizationRefNum
        oElement = nodTransaction.selectSingleNode("child::*[name()='AuthorizationRefNum']")
        ' AuthorizationRefNum is optional. When absent, no free-text line is added.
        If Not oElement Is Nothing Then
            sString = Nothing
            sString = oElement.nodeTypedValue
            If Not EmptyString(sString) Then
                oFreeText = oFreetexts.Add("")
                oFreeText.Text = "AuthorizationRef: " & sString
            End If
        End If

        ' Amount
        sString = Nothing
        sString = ConvertFromAmountToString(nMON_InvoiceAmount, "", ",")
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = LRS(40021) & " " & sString
        End If
        ' PurchaseDate
        sString = Nothing
        sString = nodTransaction.selectSingleNode("child::*[name()='PurchaseDate']").nodeTypedValue
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = "PurchaseDate: " & sString
        End If
        ' CardScheme
        sString = Nothing
        sString = nodTransaction.selectSingleNode("child::*[name()='CardScheme']").nodeTypedValue
        If Not EmptyString(sString) Then
            oFreeText = oFreetexts.Add("")
            oFreeText.Text = "CardType: " & sString
        End If

        Select Case oCargo.Special
            Case "FENDENO NETTHANDEL"
                ' This runs after the id branch, so for this setting it replaces any invoice
                ' number chosen above.
                sInvoiceNo = nodTransaction.selectSingleNode("child::*[name()='TransactionRefNum1']").nodeTypedValue
            Case Else
                'Do nothing here

        End Select

        ReadTellerXMLNew_2015 = bReturnValue

        On Error GoTo 0
        Exit Function

ERR_ReadTellerXMLNEW_2015:

        ' nodTransaction is passed ByVal, so clearing it drops only this method's own reference;
        ' the caller's node is unaffected.
        If Not nodTransaction Is Nothing Then
            nodTransaction = Nothing
        End If

        ' The original error number and description are raised again with this method as source,
        ' so the caller sees the failure as an exception rather than a False result.
        Err.Raise(Err.Number, "Invoice.ReadTellerXMLNEW_2015", Err.Description)

    End Function


End Class
