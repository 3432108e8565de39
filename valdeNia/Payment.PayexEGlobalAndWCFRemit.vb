' Fills one Payment from four kinds of input (an XML element searched as text, an MSXML element
' whose STATEMENT children each become an invoice, a WCF transfer object, and a fixed-width line
' held in sImportLineBuffer) and attaches Invoice objects to oInvoices. Each reader, apart from
' the add-only WCF path, writes the payment's own fields first and then adds an invoice linked to
' oFile and oProfile; the XML and WCF readers also pass on oCargo, the import format and the
' status code. When bProfileInUse is set, CheckAccountNo chooses iFilenameOut_ID from the payer
' account and own reference. All readers but the text-searched XML one end with
' AddInvoiceAmountOnPayment, and the two line readers return the next record read from oFile for
' the caller to continue with. Errors in the three XML and WCF readers are rethrown as
' PaymentException carrying the line buffer and the imported file name.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Scripting

Partial Public Class Payment

    'Columns from Payment into the fields
    'Columns from Payment into E_Name - E_Statebank
    'Columns from Payment into the fields ClientObject 1 to 10

    Private Function ReadPayex_XML(ByRef nodePayment As System.Xml.XmlNode, ByVal nsMgr As System.Xml.XmlNamespaceManager) As Boolean
        ' Read a Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bAccountNoFound As Boolean
        Dim sPayDate As String
        Dim sDummy As String

        ' Values are found by searching the element's OuterXml text for each attribute name, not
        ' through the XML API. Each value starts one character past the name to skip the opening
        ' quote, so attributes must be written as name="value" with nothing around the equals
        ' sign.
        Try
            ' Set defaultvalues for all payments 
            bAccountNoFound = False
            sFormatType = "Payex_XML"

            ' Cargo-info
            sPayType = "D"
            ' Pay type, pay code and payer account are fixed values for this format rather than
            ' read from the element.
            sPayCode = "629"
            sI_Account = "00000000019"

            'Payment_Date (yyyy-mm-dd)
            sDummy = nodePayment.OuterXml
            ' Takes exactly ten characters after the quote, expected as yyyy-mm-dd. The next line
            ' builds the date from characters 1-4, 6-7 and 9-10, so the dashes are skipped by
            ' position, not parsed.
            sPayDate = sDummy.Substring(sDummy.IndexOf("DateCreated=") + 13, 10)
            If sPayDate <> "" Then
                dDate_Payment = DateSerial(CInt(VB.Left(sPayDate, 4)), CInt(Mid(sPayDate, 6, 2)), CInt(Mid(sPayDate, 9, 2)))
            Else
                dDate_Payment = DateSerial(VB.Year(Now), VB.Month(Now), VB.Day(Now))
            End If
            ' The value date is parsed separately from the same ten characters by StringToDate.
            dDATE_Value = StringToDate(sPayDate)

            ' Ref own. Use Value from cargo both here and in Invoice
            sREF_Bank1 = oCargo.Temp
            ' The first bank reference comes from the cargo; the second is the six characters
            ' after the batch number attribute's opening quote.
            sREF_Bank2 = sDummy.Substring(sDummy.IndexOf("PayexBatchNo=") + 14, 6)

            'Bankers name?
            sE_Name = "Payex"

            ' The amount is read from a 15-character window after the quote and cut at the closing
            ' quote: Amount="1234.50" gives a window starting 1234.50" and then 1234.50, which
            ' ConvertToAmount converts. sPayDate is reused here as a scratch string.
            sPayDate = sDummy.Substring(sDummy.IndexOf("Amount=") + 8, 15)
            sPayDate = sPayDate.Substring(0, sPayDate.IndexOf(""""))
            nMON_InvoiceAmount = ConvertToAmount(sPayDate, "", ".", True, False)
            ' Invoice and transferred amounts are equal, and both currencies come from the cargo.
            nMON_TransferredAmount = nMON_InvoiceAmount
            sMON_InvoiceCurrency = oCargo.MONCurrency
            sMON_TransferCurrency = oCargo.MONCurrency

            ' Add invoice object
            oInvoice = oInvoices.Add("")
            ' The new invoice gets the payment's file, profile, cargo, import format and status
            ' code before any value is put into it; the same block recurs in the eGlobal and WCF
            ' readers.
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile
            oInvoice.Cargo = oCargo
            oInvoice.ImportFormat = iImportFormat
            oInvoice.StatusCode = sStatusCode
            ' Invoice_No
            sPayDate = sDummy.Substring(sDummy.IndexOf("OrderId=") + 9, 15)
            ' OrderId uses the same window-and-quote cut with 15 characters. An id of 15 or more
            ' characters leaves no quote in the window, IndexOf returns -1, Substring throws and
            ' the Catch turns that into a PaymentException.
            sPayDate = sPayDate.Substring(0, sPayDate.IndexOf(""""))
            oInvoice.InvoiceNo = sPayDate

            ' Netto Beløp
            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
            oInvoice.MON_TransferredAmount = nMON_TransferredAmount
            oInvoice.MON_Currency = sMON_InvoiceCurrency

            'Extract freetext from description
            sPayDate = sDummy.Substring(sDummy.IndexOf("Description=") + 13, 50)
            ' The description window is 50 characters, so a description of 50 or more characters
            ' throws the same way; only its first 12 characters are used below.
            sPayDate = sPayDate.Substring(0, sPayDate.IndexOf(""""))
            oFreetext = oInvoice.Freetexts.Add("")
            With oFreetext
                ' The freetext joins the invoice number, the amount divided by 100 and formatted
                ' with group separators and two decimals, and the first 12 description characters.
                ' For an amount of 123456 the middle part is 1,234.56, passed to PadLeft with
                ' width 10.
                .Text = oInvoice.InvoiceNo & "  -  " & PadLeft(Format(oInvoice.MON_InvoiceAmount / 100, "#,##0.00"), 10, " ") & " - " & Left(sPayDate, 12)
            End With

            ' if we use PelnoVik profile check Account number
            If bProfileInUse = True Then
                ' The value returned by CheckAccountNo is stored as this payment's
                ' iFilenameOut_ID.
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False) 'Changed 06.10.2009
            End If

            ' Set PelnoVik - properties
            bAmountSetInvoice = True

            nMON_TransferredAmount = nMON_InvoiceAmount

            ReadPayex_XML = True

        Catch ex As Exception

            ' nodePayment is ByRef, so clearing it here also clears the caller's variable before
            ' the error is rethrown with this payment, the current line buffer and the imported
            ' file name.
            If Not nodePayment Is Nothing Then
                nodePayment = Nothing
            End If

            Throw New PaymentException(ex.Message, ex, Me, Me.sImportLineBuffer, FilenameImported(""))

        End Try

    End Function
    ''' <summary>
    ''' Returns the reverse-payment flag reported by Invoice.ImporteGlobal for the last STATEMENT
    ''' child processed. Payment-level elements are read from nodPayment, while the first STATEMENT
    ''' alone supplies charges, priority and the transaction id.
    ''' </summary>
    Private Function ReadeGlobal(ByVal nodPayment As MSXML2.IXMLDOMNode) As Boolean
        ' Read payments with clientcode "eGlobal"
        Dim oInvoice As Invoice
        Dim nodListInvoice As MSXML2.IXMLDOMNodeList
        Dim nodInvoice As MSXML2.IXMLDOMNode
        Dim nodChildList As MSXML2.IXMLDOMNodeList
        Dim lInvoiceCounter As Long
        Dim sPayDate As String
        Dim sTmp As String
        Dim lPos As Integer
        Dim bReversePayment As Boolean

        Try

            ' Get statements
            nodChildList = nodPayment.selectNodes("child::*[name()='STATEMENT']")
            ' Err.Raise inside the Try throws, so a payment with no STATEMENT children reaches the
            ' Catch and leaves as a PaymentException.
            If nodChildList.length = 0 Then
                ' No statement; no invoices
                Err.Raise(11111, "ReadeGlobal", "No statement/Specification is found for this payment")
            End If

            ' Find out if Payment or checks.
            sPayType = oCargo.PayType

            bReversePayment = False

            sFormatType = "eGlobal"

            ' Only pay type I, taken from the cargo, reads currency, charge codes, priority and
            ' receiver bank details from the file; any other pay type gets currency NOK.
            If sPayType = "I" Then

                ' Use Currency and debit-info at Payment-level
                sMON_InvoiceCurrency = nodPayment.selectSingleNode("child::*[name()='CCYCODE']").nodeTypedValue

                ' Option Compare Text makes these comparisons case-insensitive. BEN in any case
                ' clears ChargeMeDomestic and any other value sets it, while only OUR sets
                ' ChargeMeAbroad.
                If nodChildList.item(0).selectSingleNode("child::*[name()='EXPENSESDOMESTIC']").nodeTypedValue = "BEN" Then
                    bMON_ChargeMeDomestic = False
                Else
                    bMON_ChargeMeDomestic = True
                End If

                If nodChildList.item(0).selectSingleNode("child::*[name()='EXPENSESFOREIGN']").nodeTypedValue = "OUR" Then
                    bMON_ChargeMeAbroad = True
                Else
                    bMON_ChargeMeAbroad = False
                End If

                ' Check if payment is priority
                If nodChildList.item(0).selectSingleNode("child::*[name()='PRIORITY']").nodeTypedValue = 2 Then
                    ' PRIORITY is compared with the number 2 through late binding, allowed because
                    ' Option Strict is off; any other value clears bPriority.
                    bPriority = True
                Else
                    bPriority = False
                End If

            Else
                sMON_InvoiceCurrency = "NOK"
            End If
            ' Account in payers bank (norwegian)
            sI_Account = Replace(Replace(nodPayment.selectSingleNode("child::*[name()='BANAACCSENDER']").nodeTypedValue, ".", vbNullString), " ", vbNullString)
            ' If IBAN, extract the account
            If IsIBANNumber(sI_Account, False, True, "") Then
                ' Dots and spaces are removed before the IBAN test. When the value is an IBAN,
                ' ExtractAccountFromIBAN replaces it with the account it holds.
                sI_Account = ExtractAccountFromIBAN(sI_Account, "", True, "")
            End If

            ' Payment date
            sPayDate = nodPayment.selectSingleNode("child::*[name()='PAYDATE']").nodeTypedValue
            ' An empty PAYDATE falls back to today. A non-empty one is read as YYMMDD with "20"
            ' put before the year, so years are always taken as 2000-2099.
            If sPayDate <> vbNullString Then
                ' Format YYMMDD
                dDate_Payment = DateSerial(CInt("20" & VB.Left(sPayDate, 2)), CInt(Mid(sPayDate, 3, 2)), CInt(VB.Right(sPayDate, 2)))
            Else
                dDate_Payment = DateSerial(VB.Year(Now), VB.Month(Now), VB.Day(Now))
            End If
            ' Account in receivers bank
            sE_Account = Replace(nodPayment.selectSingleNode("child::*[name()='BANACCRECEIVERBBAN']").nodeTypedValue, " ", "")

            If sPayType = "I" Then
                ' Bankcode may have a 2 character prefix telling the kind of code: SC for UK national sort code, FW for US fedwire,
                ' BL for German Bankleitzahl, CH for US CHIPS, ME for MEPS.
                nodListInvoice = nodPayment.selectNodes("child::*[name()='RECIEVERSWIFT']")
                ' Optional elements are checked with selectNodes before selectSingleNode, so a
                ' missing one leaves its field unchanged. Elements read without this check
                ' (CCYCODE, the charge and priority elements, BANAACCSENDER, PAYDATE,
                ' BANACCRECEIVERBBAN, RECIEVERNAME, RECIEVERCOUNTRY) fail on Nothing when absent
                ' and end in PaymentException. Names are matched exactly as spelled.
                If nodListInvoice.length > 0 Then
                    sBANK_SWIFTCode = nodPayment.selectSingleNode("child::*[name()='RECIEVERSWIFT']").nodeTypedValue
                End If

                nodListInvoice = nodPayment.selectNodes("child::*[name()='RECIEVERBANKCODE']")
                If nodListInvoice.length > 0 Then
                    sTmp = nodPayment.selectSingleNode("child::*[name()='RECIEVERBANKCODE']").nodeTypedValue
                Else
                    sTmp = vbNullString
                End If
                ' Codes of three or more characters are checked for a two-letter prefix, which Mid
                ' from position 3 strips. For example, SC followed by a sort code keeps only the
                ' code and marks the branch type as SortCode.
                If Len(sTmp) > 2 Then
                    Select Case VB.Left(sTmp, 2)
                        Case "SC"
                            ' United Kingdom sort code
                            sBANK_BranchNo = Mid(sTmp, 3)
                            eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                        Case "FW"
                            ' US Fedwire
                            sBANK_BranchNo = Mid(sTmp, 3)
                            eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
                        Case "BL"
                            ' Bankleitzahl (Germany)
                            sBANK_BranchNo = Mid(sTmp, 3)
                            eBANK_BranchType = BabelFiles.BankBranchType.Bankleitzahl
                        Case "CH"
                            ' CHIPS (US) Clearing House Interbank Payment System Universal bank identifier
                            sBANK_BranchNo = Mid(sTmp, 3)
                            eBANK_BranchType = BabelFiles.BankBranchType.Chips
                        Case "ME"
                            ' MEPS
                            sBANK_BranchNo = Mid(sTmp, 3)
                            eBANK_BranchType = BabelFiles.BankBranchType.MEPS
                        ' Without a known prefix, the whole code is kept and the branch type
                        ' follows characters 5-6 of the BIC. For any other country, or when no BIC
                        ' was read and Mid returns an empty string, the type becomes SWIFT and
                        ' sBANK_BranchNo is left unset.
                        Case Else
                            ' If no prefix, use the countrycode in the BIC (position 5-6) to decide the kind of bankcode
                            Select Case Mid(sBANK_SWIFTCode, 5, 2)
                                Case "GB"
                                    sBANK_BranchNo = sTmp
                                    eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                                Case "US"
                                    sBANK_BranchNo = sTmp
                                    eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
                                Case "DE"
                                    sBANK_BranchNo = sTmp
                                    eBANK_BranchType = BabelFiles.BankBranchType.Bankleitzahl
                                Case Else
                                    eBANK_BranchType = BabelFiles.BankBranchType.SWIFT
                            End Select
                    End Select
                Else
                    ' A bank code of two characters or fewer is ignored, and the type becomes
                    ' SWIFT only when a BIC was read.
                    If Not EmptyString(sBANK_SWIFTCode) Then
                        eBANK_BranchType = BabelFiles.BankBranchType.SWIFT
                    End If
                End If
            End If

            sE_Name = nodPayment.selectSingleNode("child::*[name()='RECIEVERNAME']").nodeTypedValue
            nodListInvoice = nodPayment.selectNodes("child::*[name()='RECIEVERADDRESS1']")
            If nodListInvoice.length > 0 Then
                sE_Adr1 = nodPayment.selectSingleNode("child::*[name()='RECIEVERADDRESS1']").nodeTypedValue
            End If
            nodListInvoice = nodPayment.selectNodes("child::*[name()='RECIEVERADDRESS2']")
            If nodListInvoice.length > 0 Then
                sE_Adr2 = nodPayment.selectSingleNode("child::*[name()='RECIEVERADDRESS2']").nodeTypedValue
            End If
            nodListInvoice = nodPayment.selectNodes("child::*[name()='RECIEVERADDRESS3']")
            If nodListInvoice.length > 0 Then
                sE_Adr3 = nodPayment.selectSingleNode("child::*[name()='RECIEVERADDRESS3']").nodeTypedValue
            End If
            If sPayType = "I" Then
                sE_CountryCode = nodPayment.selectSingleNode("child::*[name()='RECIEVERCOUNTRY']").nodeTypedValue
                nodListInvoice = nodPayment.selectNodes("child::*[name()='RECIEVERBANKNAME']")
                If nodListInvoice.length > 0 Then
                    sBANK_Name = nodPayment.selectSingleNode("child::*[name()='RECIEVERBANKNAME']").nodeTypedValue
                End If
                nodListInvoice = nodPayment.selectNodes("child::*[name()='RECIEVERBANKADDRESS1']")
                If nodListInvoice.length > 0 Then
                    sBANK_Adr1 = nodPayment.selectSingleNode("child::*[name()='RECIEVERBANKADDRESS1']").nodeTypedValue
                End If
                nodListInvoice = nodPayment.selectNodes("child::*[name()='RECIEVERBANKADDRESS2']")
                If nodListInvoice.length > 0 Then
                    sBANK_Adr2 = nodPayment.selectSingleNode("child::*[name()='RECIEVERBANKADDRESS2']").nodeTypedValue
                End If
                nodListInvoice = nodPayment.selectNodes("child::*[name()='RECIEVERBANKADDRESS3']")
                If nodListInvoice.length > 0 Then
                    sBANK_Adr3 = nodPayment.selectSingleNode("child::*[name()='RECIEVERBANKADDRESS3']").nodeTypedValue
                End If
                nodListInvoice = nodPayment.selectNodes("child::*[name()='RECIEVERBANKCOUNTRY']")
                If nodListInvoice.length > 0 Then
                    sBANK_CountryCode = nodPayment.selectSingleNode("child::*[name()='RECIEVERBANKCOUNTRY']").nodeTypedValue
                End If
                nodListInvoice = nodPayment.selectNodes("child::*[name()='RECIEVERCORRESPONDENCE']")
                If nodListInvoice.length > 0 Then
                    sBANK_SWIFTCodeCorrBank = nodPayment.selectSingleNode("child::*[name()='RECIEVERCORRESPONDENCE']").nodeTypedValue
                End If
            End If
            nodListInvoice = nodChildList.item(0).selectNodes("child::*[name()='OURTRANSACTIONID']")
            If nodListInvoice.length > 0 Then
                ' Split transactionid into own reference and cargo reference
                sTmp = nodChildList.item(0).selectSingleNode("child::*[name()='OURTRANSACTIONID']").nodeTypedValue
                ' The transaction id is split at its second underscore. For A_B_C the positions
                ' are 2 and 4, so sREF_Own gets A_B and the cargo reference gets C. With fewer
                ' than two underscores lPos ends at 0, Left receives -1 and throws.
                lPos = InStr(1, sTmp, "_")
                lPos = InStr(lPos + 1, sTmp, "_")
                sREF_Own = VB.Left(sTmp, lPos - 1)
                oCargo.REF = Mid(sTmp, lPos + 1)

            End If

            ' Each STATEMENT child becomes one invoice filled by Invoice.ImporteGlobal.
            ' bReversePayment is overwritten for every invoice, so the last one decides the return
            ' value.
            For lInvoiceCounter = 0 To nodChildList.length - 1
                nodInvoice = nodChildList.item(lInvoiceCounter)

                'Add invoice object
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.Cargo = oCargo
                oInvoice.ImportFormat = iImportFormat
                oInvoice.StatusCode = sStatusCode
                bReversePayment = oInvoice.ImporteGlobal(nodInvoice)

                ' Each invoice resets the pay code from its Unique_Id, giving 150 when it is empty
                ' and 301 otherwise. Once PayCode reads 150, the remaining invoices leave it
                ' alone.
                If PayCode <> "150" Then
                    If EmptyString(oInvoice.Unique_Id) Then
                        sPayCode = "150" 'Cash/Check
                    Else
                        sPayCode = "301" 'Credit
                    End If
                End If

            Next 'nodInvoice

            If bProfileInUse = True Then
                ' if we use PelnoVik profile check Account number
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False) 'Changed 06.10.2009
            End If
            ' If amount not set for the payment, make a summ on the invoices
            Call AddInvoiceAmountOnPayment()

            ReadeGlobal = bReversePayment

        Catch ex As Exception

            If Not nodPayment Is Nothing Then
                nodPayment = Nothing
            End If

            Throw New PaymentException(ex.Message, ex, Me, Me.sImportLineBuffer, FilenameImported(""))
    
        End Try

    End Function

    ''' <summary>
    ''' With bJustAddInvoice True, only one more invoice is read from the DTO into a payment that is
    ''' already filled. Otherwise the payment fields are first filled from the DTO and the cargo,
    ''' and then the first invoice is added. Returns True on every path that does not throw,
    ''' whatever the invoice reader reports.
    ''' </summary>
    Friend Function ReadConnect_WCFRemit(ByVal wcfPayment As Gardavex.BabelTransactionDto, ByVal bJustAddInvoice As Boolean) As Boolean
        Dim oInvoice As Invoice
        Dim bReversePayment As Boolean = False

        Try
            'If we only will add the invoice add invoice and exit
            If bJustAddInvoice = True Then
                'Add invoice object
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.Cargo = oCargo
                oInvoice.ImportFormat = iImportFormat
                oInvoice.StatusCode = sStatusCode
                bReversePayment = oInvoice.ReadConnect_WCFRemit(wcfPayment)

                ' If amount not set for the payment, make a summ on the invoices
                Call AddInvoiceAmountOnPayment()

            Else
                sFormatType = "Gardavex_WCF_Remit"

                sI_Account = oCargo.I_Account
                sE_Account = wcfPayment.RemitBankAccountNumber
                sE_Name = wcfPayment.BBRET_NAME
                sE_Adr1 = wcfPayment.Adress
                ' In VB, vbNullString compares equal to both Nothing and an empty string, so these
                ' checks turn a Nothing address, zip code or city into String.Empty and leave
                ' other values unchanged.
                If sE_Adr1 = vbNullString Then
                    sE_Adr1 = String.Empty
                End If
                sE_Adr2 = wcfPayment.Adress2
                If sE_Adr2 = vbNullString Then
                    sE_Adr2 = String.Empty
                End If
                sE_Zip = wcfPayment.BBRET_ZIPCODE
                If sE_Zip = vbNullString Then
                    sE_Zip = String.Empty
                End If
                sE_City = wcfPayment.ZipAddressPlace
                If sE_City = vbNullString Then
                    sE_City = String.Empty
                End If
                ' The payment date is today with the time dropped, built from the formatted year,
                ' month and day.
                dDate_Payment = DateSerial(CInt(Format(Now, "yyyy")), CInt(Format(Now, "MM")), CInt(Format(Now, "dd")))
                sREF_Own = wcfPayment.Trans_OpId
                ' D is only a placeholder; the pay code is set again after the invoice has been
                ' read.
                sPayCode = "D"

                ' Add invoice object
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.Cargo = oCargo
                oInvoice.ImportFormat = iImportFormat
                oInvoice.StatusCode = sStatusCode

                bReversePayment = oInvoice.ReadConnect_WCFRemit(wcfPayment)

                ' added 30.10.2017
                If sE_Account = vbNullString Then
                    ' A missing receiver account gives pay code 160 and an empty-string account.
                    ' Otherwise the new invoice's Unique_Id, checked after ReadConnect_WCFRemit
                    ' has run on it, picks 150 when it is empty and 301 when it is present.
                    sE_Account = String.Empty
                    sPayCode = "160"
                Else
                    If EmptyString(oInvoice.Unique_Id) Then
                        sPayCode = "150"
                    Else
                        sPayCode = "301"
                    End If
                End If

                If bProfileInUse = True Then
                    ' if we use PelnoVik profile check Account number
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If

                ' If amount not set for the payment, make a summ on the invoices
                Call AddInvoiceAmountOnPayment()
            End If

        Catch ex As Exception
            Throw New PaymentException(ex.Message, ex, Me, Me.sImportLineBuffer, FilenameImported(""))

        End Try
        Return True

    End Function
    ''' <summary>
    ''' Turns the fixed-width record in sImportLineBuffer into one payment with one invoice, then
    ''' reads the next record from oFile and returns it to the caller. The loop body runs once,
    ''' ending at Exit Do.
    ''' </summary>
    Private Function ReadABA_Australia() As String
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bAccountNoFound As Boolean
        Dim bPaymentComplete As Boolean
        Dim bReadNewLine As Boolean
        Dim bReturnValue As Boolean = False
        Dim sTmpLineBuffer As String
        Dim sName As String
        Dim sDummy As String
        '
        Dim bAccountWithSameNameFound As Boolean

        Do While True

            ' Set defaultvalues for all payments
            bAccountNoFound = False
            bPaymentComplete = False

            If bReturnValue = False Then

                ' Payment_Date from cargo, else today
                If EmptyString(oCargo.DATE_Payment) Then
                    ' Without a cargo date the payment date is today; otherwise StringToDate
                    ' parses the cargo's date string.
                    dDate_Payment = DateSerial(VB.Year(Date.Today), VB.Month(Date.Today), VB.Day(Date.Today))
                Else
                    dDate_Payment = StringToDate(oCargo.DATE_Payment)
                End If


                sFormatType = "ABA_Australia"
                ' Columns are 1-based: 2-8 hold the BSB, with its dash removed so that 123-456
                ' becomes 123456; 9-17 hold the receiver account, 21-30 the amount, 31-62 the
                ' name, 63-80 the reference and 88-96 the payer account.
                sBANK_BranchNo = Replace(Mid(sImportLineBuffer, 2, 7), "-", "") 'Trenger ikke formatering
                eBANK_BranchType = BabelFiles.BankBranchType.BSB

                sMON_TransferCurrency = "AUD"  'Always this Currency for ABA
                sMON_InvoiceCurrency = "AUD"
                ' CDbl reads the ten amount characters as a whole number with no decimal point
                ' added. A blank or non-numeric field throws, and this reader has no Catch.
                nMON_InvoiceAmount = CDbl(Mid(sImportLineBuffer, 21, 10))

                sE_Name = Trim(Mid(sImportLineBuffer, 31, 32))
                sE_Account = Trim(Mid(sImportLineBuffer, 9, 9))
                sI_Account = Trim(Mid(sImportLineBuffer, 88, 9))

                sPayCode = "150"
                sPayType = "D"

                ' The own reference keeps only the first 12 characters of the trimmed reference,
                ' while the freetext below takes all of it.
                sREF_Own = Left(Trim(Mid(sImportLineBuffer, 63, 18)), 12)

                sE_CountryCode = "AU"
                sBANK_CountryCode = "AU"
                '
                bAccountNoFound = True
                bReadNewLine = True
                bPaymentComplete = True

                If bAccountWithSameNameFound Then
                    sImportLineBuffer = "ERROR"
                    Exit Do
                End If

            Else
                ' restore values if we just have filled up an Invoice-object, and want a new
                ' Payment-object
                If sImportLineBuffer = vbNullString Then
                    Exit Do
                End If
                bPaymentComplete = True
            End If

            If bAccountNoFound Then
                If bProfileInUse Then
                    ' if we use PelnoVik profile check Account number
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bPaymentComplete Then
                ' New 09.02.06
                oInvoice = oInvoices.Add("")
                ' The invoice takes the whole payment amount and the own reference, so each record
                ' yields one matching invoice.
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.REF_Own = sREF_Own
                '
                ' Ta bare med 1 tekst av gangen - plukkes fra Cargo eller feltene i importfilen
                oFreetext = oInvoice.Freetexts.Add("")
                ' Let freetext-level override former freetextlevels
                sDummy = Trim$(Mid(sImportLineBuffer, 63, 18))
                ' A blank reference falls back to the cargo's free text, so every invoice here
                ' gets exactly one freetext line.
                If EmptyString(sDummy) Then
                    oFreetext.Text = oCargo.FreeText
                Else
                    oFreetext.Text = sDummy
                End If
                bReturnValue = True
            End If

            If bReadNewLine Then
                ' The next record replaces sImportLineBuffer only after this record's fields,
                ' freetext included, have been taken from it.
                sImportLineBuffer = ReadABA_AustraliaRecord(oFile)
            End If

            Exit Do

        Loop

        ' Set last invoiceamount
        AddInvoiceAmountOnPayment()
        '
        ReadABA_Australia = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Fills one salary payment from the fixed-width record in sImportLineBuffer in the same
    ''' one-pass pattern as the ABA reader, then returns the next record read from oFile.
    ''' </summary>
    Private Function ReadSolrotixCanadaSalary() As String
        Dim oInvoice As Invoice
        Dim bAccountNoFound As Boolean
        Dim bPaymentComplete As Boolean
        Dim bReadNewLine As Boolean
        Dim bReturnValue As Boolean = False
        Dim sTmpLineBuffer As String
        Dim sName As String
        Dim sDummy As String
        '
        Dim bAccountWithSameNameFound As Boolean

        Do While True

            ' Set defaultvalues for all payments
            bAccountNoFound = False
            bPaymentComplete = False

            ' The date adds the day of year in columns 91-93 to the first of January of the year
            ' in columns 87-90, whose date StringToDate builds from the year followed by 0101. One
            ' is then subtracted through the OLE date value, so day 001 gives the first of January
            ' and day 032 gives the first of February.
            If bReturnValue = False Then

                ' Payment_Date: year in position 87-90 and day of year in position 91-93
                dDate_Payment = Date.FromOADate(DateAdd(DateInterval.Day, Val(Mid(sImportLineBuffer, 91, 3)), StringToDate(Mid(sImportLineBuffer, 87, 4) & "0101")).ToOADate - 1)


                ' Columns 43-51 hold a nine-character routing number stored as a Fedwire branch;
                ' 52-70 hold the receiver account, 71-80 the amount (read by CDbl as a whole
                ' number), 8-16 the payer account (kept untrimmed) and 22-40 the reference (cut to
                ' 12 characters).
                sFormatType = "SolrotixCanadaSalary"
                'Trenger ikke konvertering.
                sBANK_BranchNo = Mid(sImportLineBuffer, 43, 9) 'sRoutingNumber)
                eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
                ' Currency from cargo
                sMON_TransferCurrency = oCargo.MONCurrency
                sMON_InvoiceCurrency = oCargo.MONCurrency
                nMON_InvoiceAmount = CDbl(Mid(sImportLineBuffer, 71, 10))

                ' Name in position 94-123
                sE_Name = Trim(Mid(sImportLineBuffer, 94, 30))
                sE_Account = Trim(Mid(sImportLineBuffer, 52, 19))
                sI_Account = Mid(sImportLineBuffer, 8, 9)

                sPayCode = "203"
                sPayType = "S"

                sREF_Own = Left(Trim(Mid(sImportLineBuffer, 22, 19)), 12)

                sE_CountryCode = "CA"
                sBANK_CountryCode = "CA"
                'Must be set, since we have BIC and ABA.
                sBANK_AccountCountryCode = "CA"
                '
                bAccountNoFound = True
                bReadNewLine = True
                bPaymentComplete = True

                If bAccountWithSameNameFound Then
                    sImportLineBuffer = "ERROR"
                    Exit Do
                End If

            Else
                ' restore values if we just have filled up an Invoice-object, and want a new
                ' Payment-object
                If sImportLineBuffer = vbNullString Then
                    Exit Do
                End If
                bPaymentComplete = True
            End If

            If bAccountNoFound Then
                If bProfileInUse Then
                    ' if we use PelnoVik profile check Account number
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bPaymentComplete Then
                ' New 09.02.06
                oInvoice = oInvoices.Add("")
                ' Unlike the ABA reader, no freetext is added; the invoice carries only the amount
                ' and the own reference.
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.REF_Own = sREF_Own
                bReturnValue = True
            End If

            If bReadNewLine Then
                ' As in the ABA reader, the next record is read only after all fields of this one
                ' are stored, and it becomes the return value.
                sImportLineBuffer = ReadSolrotixCanadaSalaryRecord(oFile)
            End If

            Exit Do

        Loop

        ' Set last invoiceamount
        AddInvoiceAmountOnPayment()
        '
        ReadSolrotixCanadaSalary = sImportLineBuffer

    End Function
   
End Class
