' Four private readers of Payment turn one payment from different import formats into the class's
' payment fields plus Invoice and Freetext children: Factolink rows read from an Excel sheet, a
' comma-separated Belbefen BACS line, an eFaktura e2b XML node, and fixed-position KTL records.
' The three text readers start from the line already held in sImportLineBuffer, consume what
' belongs to this payment and return the line they stopped on, so the caller can continue from it.
' The XML reader works on a node handed in by the caller and returns True. All of them share class
' state such as oInvoices, oProfile, bProfileInUse and the currency fields, and Option Compare
' Text makes their string comparisons case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting

Imports System.Xml
Imports VB = Microsoft.VisualBasic

Partial Public Class Payment

#Region " Variable declarations "

    'XNET 10.06.2011 - new variables
    '--- Other variables

    ' Added 05.12.2019 - for Profile

#End Region


#Region " Private functions "
    ''' <summary>
    ''' Folds consecutive sheet rows into one payment. Rows with the same customer number (field 6)
    ''' stay in this payment, and rows that also share the invoice number (field 9) are summed into
    ''' the same invoice, each adding its own freetext line. The loop ends when the customer number
    ''' changes or when a gap of incomplete rows grows too long, and the row it stopped on is
    ''' returned.
    ''' </summary>
    Private Function ReadFactolink() As String
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext
        Dim oClient As valdeNia.Client
        Dim oaccount As valdeNia.Account
        Dim bCorrectLineRead As Boolean
        Dim i As Integer
        Dim bNewInvoice As Boolean
        Dim sCustNoThisTime As String
        Dim sInvoiceNoThisTime As String

        i = 0
        sCustNoThisTime = ""
        sInvoiceNoThisTime = ""
        bCorrectLineRead = False
        bCancel = False

        ' A payment may contain a number of records, where all records will be
        ' folded into a single payment with many invoices
        bNewInvoice = True
        Do
            ' Field 2 is the client; only the five listed clients map to an account, and any other
            ' client leaves sI_Account as it was.
            sI_Client = xDelim(sImportLineBuffer, ";", 2, "", "", "")
            Select Case sI_Client
                Case "78"
                    sI_Account = "2991"
                Case "1196"
                    sI_Account = "2989"
                Case "1197"
                    sI_Account = "2992"
                Case "1198"
                    sI_Account = "2993"
                Case "1211"
                    sI_Account = "2988"
            End Select

            sE_Name = xDelim(sImportLineBuffer, ";", 1, Chr(34), "", "")
            ' Field 12 is split by position: day from the first two characters, month from
            ' characters 4-5 and year from the last four. A shorter or non-numeric value makes the
            ' conversion fail.
            dDate_Payment = DateSerial(CInt(VB.Int(VB.Right(xDelim(sImportLineBuffer, ";", 12, Chr(34), "", ""), 4))), CInt(VB.Int(VB.Mid(xDelim(sImportLineBuffer, ";", 12, Chr(34), "", ""), 4, 2))), CInt(VB.Int(VB.Left(xDelim(sImportLineBuffer, ";", 12, Chr(34), "", ""), 2))))

            sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ";", 24, "", "", "")
            sMON_AccountCurrency = sMON_InvoiceCurrency
            sMON_TransferCurrency = sMON_InvoiceCurrency
            sPayType = "D"
            sPayCode = CStr(629)
            sFormatType = "Factolink" 'XNET - Added this
            If bProfileInUse Then
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
            ' A new invoice is created for the first row and whenever the invoice number changes;
            ' otherwise the amounts accumulate on the invoice created earlier.
            If bNewInvoice Then
                oInvoice = oInvoices.Add("")
                oInvoice.objXLSheet = oXLWSheet
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.CustomerNo = xDelim(sImportLineBuffer, ";", 6, Chr(34), "", "")
                sCustNoThisTime = oInvoice.CustomerNo
                oInvoice.InvoiceNo = xDelim(sImportLineBuffer, ";", 9, Chr(34), "", "")
            End If
            ' Field 7 is converted with space and dot as thousand separators and comma as decimal,
            ' then negated. For example, a converted value of -12345 adds 12345 to the invoice
            ' total and is shown in the freetext as 123.45.
            oInvoice.MON_InvoiceAmount = oInvoice.MON_InvoiceAmount + (CDbl(ConvertToAmount(xDelim(sImportLineBuffer, ";", 7, "", "", ""), " .", ",", True, False)) * -1)
            ' The transferred amount follows the running invoice total after each row.
            oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
            sInvoiceNoThisTime = xDelim(sImportLineBuffer, ";", 9, Chr(34), "", "")
            oFreetext = oInvoice.Freetexts.Add("")
            ' Each row gets its own freetext line with the invoice number and that row's amount,
            ' so an invoice built from three rows carries three lines.
            oFreetext.Text = oInvoice.InvoiceNo & " / " & Format(CDbl(ConvertToAmount(xDelim(sImportLineBuffer, ";", 7, "", "", ""), " .", ",", True, False)) * -1 / 100, "##,##0.00")
            oFreetext.Qualifier = 4

            bCorrectLineRead = True

            ' The next row is fetched before the checks below, so whatever ends the loop leaves
            ' that row in sImportLineBuffer to be returned.
            sImportLineBuffer = ReadRecords.ReadLineFromExcel(oXLWSheet, 30, 99999999)

            ' if number of lines between customer No and InvoiceNo is greather than 10;
            ' then we assume than more than 1 payment per file, and no more reading
            ' in this file !

            ' Check if new payment
            i = 0
            ' Rows missing field 2, 3 or 7 are skipped. Once a gap reaches 11 skipped rows, the
            ' buffer is emptied so the sheet end cannot loop forever.
            Do Until xDelim(sImportLineBuffer, ";", 2, "", "", "") <> vbNullString And xDelim(sImportLineBuffer, ";", 3, "", "", "") <> vbNullString And xDelim(sImportLineBuffer, ";", 7, "", "", "") <> vbNullString
                ' counter for avoid infinite loop
                i = i + 1
                sImportLineBuffer = ReadRecords.ReadLineFromExcel(oXLWSheet, 30, 99999999)

                ' i is set to 0 before each gap, so the limit of 10 counts only the rows skipped
                ' in the current gap.
                If i > 10 Then
                    sImportLineBuffer = ""
                    Exit Do

                End If


            Loop

            ' An overlong gap ends the payment, and the function returns an empty string.
            If i > 10 Then
                Exit Do
            End If
            ' If customerno or invoiceno has changed, invoice record is changed
            If sCustNoThisTime = xDelim(sImportLineBuffer, ";", 6, Chr(34), "", "") Then
                If sInvoiceNoThisTime = xDelim(sImportLineBuffer, ";", 9, Chr(34), "", "") Then
                    bNewInvoice = False
                Else
                    bNewInvoice = True

                End If
            Else
                ' A different customer number belongs to the next payment, so that row is left
                ' unused in the buffer.
                Exit Do
            End If
        Loop
        ' try to add InvoiceAmount from frozen array
        AddInvoiceAmountOnPayment()
        ReadFactolink = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Builds a one-invoice GBP payment from a single comma-separated line: name, freetext, sort
    ''' code, account number and amount are fields 1 to 5. It then reads the next line from oFile
    ''' and returns it. The payment date is always today's date, not a value from the file.
    ''' </summary>
    Private Function ReadBelbefen_BACS() As String
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext
        Dim oClient As valdeNia.Client
        Dim oaccount As valdeNia.Account
        Dim bCorrectLineRead As Boolean
        Dim bIsDirect As Boolean
        Dim bWriteAccountInfotext As Boolean
        Dim bNewInvoice As Boolean

        ' Any error is raised again with this function's name as its source, keeping the original
        ' number and description.
        On Error GoTo ERR_ReadBelbefen_BACS

        bCorrectLineRead = False
        bCancel = False
        bIsDirect = False
        bWriteAccountInfotext = False
        bNewInvoice = True

        sFormatType = "Belbefen_BACS"

        sImportLineBuffer = VB.Trim(sImportLineBuffer)

        sI_Account = oCargo.I_Account
        eBANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode

        sBANK_BranchNo = VB.Trim(xDelim(sImportLineBuffer, ",", 3, Chr(34), "", ""))
        ' The sort code is left-padded with zeros to six digits and the account number to eight,
        ' so 12345 becomes 012345.
        sBANK_BranchNo = PadLeft(sBANK_BranchNo, 6, "0")

        sE_Account = VB.Trim(xDelim(sImportLineBuffer, ",", 4, Chr(34), "", ""))
        sE_Account = PadLeft(sE_Account, 8, "0")

        ' The amount uses a dot as the decimal separator, with no thousand separator.
        nMON_InvoiceAmount = CDbl(ConvertToAmount(VB.Trim(VB.Trim(xDelim(sImportLineBuffer, ",", 5, Chr(34), "", ""))), "", ".", True, False))

        sE_Name = VB.Trim(xDelim(sImportLineBuffer, ",", 1, Chr(34), "", ""))

        dDate_Payment = DateSerial(Year(Date.Today), Month(Date.Today), VB.Day(Date.Today))

        sREF_Own = sE_Name
        sPayType = "M"
        sPayCode = "200"
        sMON_TransferCurrency = "GBP"
        sMON_InvoiceCurrency = "GBP"
        sMON_AccountCurrency = "GBP"
        ' Both exchange rates are set to 100, the same values the KTL reader uses for its
        ' single-currency EUR payments.
        nMON_AccountExchRate = 100
        nMON_LocalExchRate = 100

        oInvoice = oInvoices.Add("")
        oInvoice.objFile = oFile
        oInvoice.VB_Profile = oProfile
        oInvoice.ImportFormat = iImportFormat

        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
        oInvoice.REF_Own = sREF_Own

        oFreetext = oInvoice.Freetexts.Add("")
        oFreetext.Text = VB.Trim(xDelim(sImportLineBuffer, ",", 2, Chr(34), "", ""))
        ' An empty text field gets the fallback text Sage, so the invoice always carries a
        ' non-empty freetext.
        If EmptyString(oFreetext.Text) Then
            oFreetext.Text = "Sage"
        End If
        bCorrectLineRead = True


        If bNewInvoice Then
            If bProfileInUse Then
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If


        ' At end of file an empty buffer is returned instead of a further line.
        If Not oFile.AtEndOfStream Then
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        Else
            sImportLineBuffer = vbNullString
        End If


        ' Add the added invoice amount, if we have invoiceamount in frozen array
        AddInvoiceAmountOnPayment()

        ReadBelbefen_BACS = sImportLineBuffer

        Exit Function

ERR_ReadBelbefen_BACS:
        Err.Raise(Err.Number, "ReadBelbefen_BACS - Payment", Err.Description)

    End Function

    ''' <summary>
    ''' Maps one e2b invoice node to a payment with a single invoice. Every XPath query uses the ISO
    ''' prefix, which nsMgr must bind. The amount comes from the net total and the date from
    ''' InvoiceDate, and the KID becomes the invoice's Unique_Id.
    ''' </summary>
    Private Function ReadeFaktura_e2b(ByRef nodePayment As XmlNode, ByVal nsMgr As XmlNamespaceManager) As Boolean
        Dim bCorrectLineRead As Boolean
        Dim lCounter As Long = 0
        Dim oInvoice As valdeNia.Invoice
        Dim sTemp As String
        Dim sTemp2 As String
        Dim sTemp3 As String
        Dim oFreetext As Freetext
        Dim nodeRef As XmlNode
        Dim nodeRefs As XmlNodeList

        Try

            ' Set the objectvariables used in the classmodul Payment
            bCorrectLineRead = False

            sFormatType = "eFaktura_e2b"
            sPayType = "D"
            sPayCode = "629"

            ' InvoiceHeader
            ' ----------------------
            sI_Account = Replace(GetInnerText(nodePayment, "ISO:InvoiceHeader/ISO:Supplier/ISO:AccountInformation/ISO:AccountNumber", nsMgr), " ", "", 1, -1, CompareMethod.Text)
            ' NetAmount is read with a dot as the decimal separator.
            nMON_InvoiceAmount = CDbl(ConvertToAmount(GetInnerText(nodePayment, "ISO:InvoiceSummary/ISO:InvoiceTotals/ISO:NetAmount", nsMgr), "", ".", False, False))
            nMON_TransferredAmount = nMON_InvoiceAmount
            sMON_InvoiceCurrency = GetInnerText(nodePayment, "ISO:InvoiceHeader/ISO:Payment/ISO:Currency", nsMgr)
            sMON_TransferCurrency = sMON_InvoiceCurrency
            ' Dashes are removed, so a yyyy-mm-dd value reaches StringToDate as yyyymmdd.
            dDate_Payment = StringToDate(Replace(GetInnerText(nodePayment, "ISO:InvoiceHeader/ISO:InvoiceDate", nsMgr), "-", ""))
            sE_Name = GetInnerText(nodePayment, "ISO:InvoiceHeader/ISO:Buyer/ISO:Name", nsMgr)


            ' Generate Invoice object :
            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile
            oInvoice.Cargo = oCargo
            oInvoice.ImportFormat = iImportFormat
            oInvoice.StatusCode = sStatusCode
            oInvoice.Unique_Id = GetInnerText(nodePayment, "ISO:InvoiceHeader/ISO:Payment/ISO:KidNumber", nsMgr)

            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
            oInvoice.MON_TransferredAmount = nMON_TransferredAmount
            ' Loop the references to look for reg nummer and bilnr
            nodeRefs = nodePayment.SelectNodes(("ISO:InvoiceHeader/ISO:Ref"), nsMgr)
            ' Every Ref node is checked. Both Regnr and Bilnr write InvoiceNo, so when both are
            ' present the later one in document order wins, and empty texts never overwrite a
            ' value.
            For lCounter = 0 To nodeRefs.Count - 1
                nodeRef = nodeRefs.Item(lCounter)
                sTemp = GetInnerText(nodeRef, "ISO:Code", nsMgr)
                If Not EmptyString(sTemp) Then
                    ' --------------------------------------------------------------------------------------------
                    ' Regnr :
                    If GetInnerText(nodeRef, "ISO:Code", nsMgr) = "Regnr" Then
                        sTemp2 = GetInnerText(nodeRef, "ISO:Text", nsMgr)
                        If Not EmptyString(sTemp2) Then
                            oInvoice.InvoiceNo = GetInnerText(nodeRef, "ISO:Text", nsMgr)
                        End If
                    End If
                    ' --------------------------------------------------------------------------------------------
                    ' Bilnr :
                    If GetInnerText(nodeRef, "ISO:Code", nsMgr) = "Bilnr" Then
                        sTemp2 = GetInnerText(nodeRef, "ISO:Text", nsMgr)
                        If Not EmptyString(sTemp2) Then
                            oInvoice.InvoiceNo = GetInnerText(nodeRef, "ISO:Text", nsMgr)
                        End If
                    End If
                End If
            Next lCounter


            If bProfileInUse Then
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If

            bAmountSetInvoice = True
            nMON_TransferredAmount = nMON_InvoiceAmount
        Catch ex As Exception

            ' Because the node is passed ByRef, clearing it here also clears the caller's
            ' reference. The error is then wrapped in a PaymentException carrying this payment,
            ' the buffer and the imported filename.
            If Not nodePayment Is Nothing Then
                nodePayment = Nothing
            End If

            Throw New PaymentException(ex.Message, ex, Me, sImportLineBuffer, FilenameImported(""))

        End Try


        ' This line is reached only when no exception was thrown.
        ReadeFaktura_e2b = True
    End Function
    ''' <summary>
    ''' Handles one KTL record at fixed positions. A type 3 or 5 record becomes one EUR payment with
    ''' one invoice, after which the next record is read and returned. A type 9 trailer is returned
    ''' untouched. Any other type is reported as an import error and also returned unchanged.
    ''' </summary>
    Private Function ReadKTL() As String
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext
        Dim oClient As valdeNia.Client
        Dim oaccount As valdeNia.Account
        Dim bFileStartWritten As Boolean
        Dim i As Double, iArrayCounter As Double
        Dim s As String
        Dim bCorrectLineRead As Boolean
        Dim bIsDirect As Boolean
        Dim bWriteAccountInfotext As Boolean
        bCorrectLineRead = False
        bFileStartWritten = False
        bCancel = False
        bIsDirect = False
        bWriteAccountInfotext = False


        Do While True
            ' Sjekk ny betaling
            ' Set the objectvariables used in the classmodul Payment
            bCorrectLineRead = False
            bIsDirect = False
            bWriteAccountInfotext = False

            ' Payment
            If Left(sImportLineBuffer, 1) = "3" Or Left(sImportLineBuffer, 1) = "5" Then
                ' KTL:
                If bFileStartWritten Then
                    Exit Do
                Else
                    sFormatType = "KTL"
                    ' The account is characters 2-15. The date is yymmdd at characters 16-21, and
                    ' the year is built by prefixing the two digits with 20.
                    sI_Account = Mid(sImportLineBuffer, 2, 14)
                    dDate_Payment = DateSerial(CInt("20" & Mid(sImportLineBuffer, 16, 2)), CInt(Mid(sImportLineBuffer, 18, 2)), CInt(Mid(sImportLineBuffer, 20, 2)))
                    dDATE_Value = dDate_Payment
                    ' The 20-character bank reference at characters 28-47 also serves as the
                    ' end-to-end reference.
                    sREF_Bank1 = Mid(sImportLineBuffer, 28, 20)
                    sREF_EndToEnd = sREF_Bank1
                    ' 31.08.2009 some replacing of accents;
                    sE_Name = Mid(sImportLineBuffer, 64, 12)
                    sE_Name = ConvertCharactersForNordeaeGateway_FI(sE_Name)
                    ' The amount is the ten characters at positions 78-87, passed to CDbl without
                    ' scaling.
                    nMON_InvoiceAmount = CDbl(Mid(sImportLineBuffer, 78, 10))
                    nMON_TransferredAmount = nMON_InvoiceAmount

                    ' A 1 at position 88 marks the payment as cancelled.
                    If Mid(sImportLineBuffer, 88, 1) = "1" Then
                        bCancel = True
                    End If

                    ' Record type 5 gets pay code 515; type 3 gets 510.
                    If Left(sImportLineBuffer, 1) = "5" Then
                        sPayCode = "515"
                    Else
                        sPayCode = "510"
                    End If
                    sMON_TransferCurrency = "EUR"
                    sMON_InvoiceCurrency = "EUR"
                    sMON_AccountCurrency = "EUR"
                    nMON_AccountExchRate = 100
                    nMON_LocalExchRate = 100

                    bAmountSetTransferred = True
                    bAmountSetInvoice = True


                    oInvoice = oInvoices.Add("")
                    oInvoice.objFile = oFile
                    oInvoice.VB_Profile = oProfile
                    oInvoice.MON_InvoiceAmount = nMON_TransferredAmount
                    oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                    oInvoice.MON_AccountAmount = oInvoice.MON_InvoiceAmount
                    oInvoice.ImportFormat = iImportFormat
                    ' The invoice's Unique_Id comes from characters 44-63.
                    oInvoice.Unique_Id = Mid(sImportLineBuffer, 44, 20)


                    ' bCorrectLineRead stays False, so the loop exits after the read below; each
                    ' call consumes one payment record.
                    bFileStartWritten = True
                    bCorrectLineRead = False
                    bWriteAccountInfotext = True

                End If
            ElseIf Left(sImportLineBuffer, 1) = "9" Then
                'It is the trailer; skip it
                Exit Do
            Else
                ' An unknown record type is reported with code 10010-011, together with the input
                ' filename and the offending line.
                BabelError.BabelImportError(Me.iImportFormat, Me.oCargo.FilenameIn, sImportLineBuffer, "10010-011", "", "", "", 0)
            End If

            If bWriteAccountInfotext Then
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            ' At end of file nothing further is read, so the record just processed is what gets
            ' returned.
            If oFile.AtEndOfStream Then Exit Do

            If bFileStartWritten Then
                ' A new record is read only after a payment record was handled; after the trailer
                ' or an unknown type, the buffer is left as it is.
                sImportLineBuffer = ReadRecords.ReadKTLRecord(oFile)
            End If
            If bCorrectLineRead Then

            Else
                Exit Do
            End If

        Loop
        ReadKTL = sImportLineBuffer


    End Function

#End Region

End Class
