' Exports payments as one XML document, in a general variant or a Philippine variant chosen by
' bThisIsPhilippines. The function walks files, batches, payments and invoices, filtering by
' account and client when bMultiFiles is set. For each accepted payment it appends one ACCOUNT
' element with PAYMENT children built from the invoices, and marks the payment Exported. It then
' saves the document, and for the general variant reloads the saved file against an xsd placed
' beside the executable. Option Compare Text makes every string = and > test here compare as text
' without regard to case, including status codes, account numbers and date strings.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.Text
Imports VB = Microsoft.VisualBasic
Imports System.IO

Partial Module WriteSpecificERP

    ''' <summary>
    ''' Builds one XML document from every file, batch and payment that passes the account and
    ''' client filter, and saves it to sFilenameOut. The root is GJENESISEXPORT for the Philippine
    ''' variant and INS2000EXPORT otherwise. Each written payment becomes one ACCOUNT element under
    ''' the root, with PAYMENT children for its invoices. sI_Account is ByRef and can be overwritten
    ''' further down, so the caller sees the last matched account. The result is True unless
    ''' an exception is thrown or the schema check fails.
    ''' </summary>
    Public Function WriteINS2000_Old(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByRef bThisIsPhilippines As Boolean) As Boolean

        ' Obsolete 16.04.2024

        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream

        Dim sSpecial As String
        Dim bWriteOK As Boolean
        Dim bWriteThisTransaction As Boolean
        Dim sGLAccount As String
        Dim sAccountNo As String
        Dim sNOSTRO As String
        Dim oClient As valdeNia.Client
        Dim oaccount As valdeNia.Account
        Dim oPayment As valdeNia.Payment
        Dim oBatch As valdeNia.Batch
        Dim oBabel As valdeNia.BabelFile
        Dim nETAmount As Double
        Dim sLine As String
        Dim iCounter As Integer
        Dim iClientCounter As Integer
        Dim oInvoice As valdeNia.Invoice
        Dim sExtraDetails As String
        Dim oFreetext As valdeNia.Freetext
        Dim oFilesetup As valdeNia.FileSetup
        Dim bx As Boolean
        Dim bv As Boolean
        Dim bw As Boolean
        Dim iNoOfTransactions As Integer
        Dim nTotalAmount As Double

        'NEW 20170105 (Needed to create XML-file) BEGIN
        Dim oMyDom As New MSXML2.DOMDocument40Class
        Dim oPI As MSXML2.IXMLDOMProcessingInstruction
        Dim oNodeRoot As MSXML2.IXMLDOMElement
        Dim oNodeAccount As MSXML2.IXMLDOMElement 'Contains Account/acccounts to debit
        Dim oNodeTransaction As MSXML2.IXMLDOMElement
        Dim oNodeInvoice As MSXML2.IXMLDOMElement
        Dim oNodeFileDetails As MSXML2.IXMLDOMElement
        Dim bToBalance As Boolean
        Dim bRejectedFile As Boolean
        Dim dOldMON_TransferCurrency As String
        Dim nSeqNoTotal As Integer

        ' Stays True unless the runtime path finds no xsd; in that case the saved file is kept
        ' without schema validation.
        Dim bValidated As Boolean = True 'XNET 07.01.2013
        Dim oMyDOMSchema As New MSXML2.DOMDocument40Class 'XNET 07.01.2013
        Dim oMySchemacache As MSXML2.XMLSchemaCache40 'XNET 07.01.21013
        'NEW 20170105 (Needed to create XML-file) SLUTT
        Dim bOK As Boolean
        Dim bExportoBabel As Boolean
        Dim bShowPayment As Boolean
        Dim iAcc As Short
        ' Collects only payments whose Exported flag this call switches from False to True. Only
        ' these are reset if schema validation fails, so payments already exported before the call
        ' keep their flag.
        Dim oWrittenPayments As New System.Collections.Generic.List(Of valdeNia.Payment)

        Try


            'NEW 20170105 (Needed to create XML-file) BEGIN

            bExportoBabel = False
            bToBalance = False
            bw = False
            bWriteOK = True
            sNOSTRO = "" '08.02.2022
            bv = False
            bRejectedFile = False

            ' For the Philippine variant, first find out whether anything in the whole input has a
            ' status other than "00", "01" or "02". The result decides FILETYPE and the rejection
            ' elements for every payment, so it must be known before any node is built.
            If bThisIsPhilippines Then
                For Each oBabel In oBabelFiles
                    ' Each Exit For leaves only the innermost loop, so after a hit the outer loops
                    ' keep running, but the flag is never reset. The outcome is True exactly when
                    ' some file, batch, payment or invoice carries an outside status.
                    If Not oBabel.StatusCode = "00" And Not oBabel.StatusCode = "01" And Not oBabel.StatusCode = "02" Then
                        bRejectedFile = True
                        Exit For
                    Else

                        For Each oBatch In oBabel.Batches
                            If Not oBatch.StatusCode = "00" And Not oBatch.StatusCode = "01" And Not oBatch.StatusCode = "02" Then
                                bRejectedFile = True
                                Exit For
                            Else

                                ' Ends the batch loop on the batch after the one whose payments or
                                ' invoices set the flag.
                                If bRejectedFile Then Exit For

                                For Each oPayment In oBatch.Payments
                                    If Not oPayment.StatusCode = "00" And Not oPayment.StatusCode = "01" And Not oPayment.StatusCode = "02" Then
                                        bRejectedFile = True
                                        Exit For
                                    Else
                                        For Each oInvoice In oPayment.Invoices
                                            If Not oInvoice.StatusCode = "00" And Not oInvoice.StatusCode = "01" And Not oInvoice.StatusCode = "02" Then
                                                bRejectedFile = True
                                                Exit For
                                            End If
                                        Next oInvoice
                                    End If
                                Next oPayment
                            End If
                        Next oBatch
                    End If
                Next oBabel
            End If

            With oMyDom
                .preserveWhiteSpace = True
                ' Synchronous mode matters only for loading; the reload further down sets it again
                ' on the new document.
                .async = False

                '- encoding="UTF-8" => TOO BAD
                If bThisIsPhilippines Then
                    ' Only the root element name differs between the two variants; all child
                    ' element names are shared.
                    oNodeFileDetails = .createNode(MSXML2.tagDOMNodeType.NODE_ELEMENT, "GJENESISEXPORT", "")
                Else
                    oNodeFileDetails = .createNode(MSXML2.tagDOMNodeType.NODE_ELEMENT, "INS2000EXPORT", "")
                End If

                ' The root is attached and the local reference dropped; later code reaches the
                ' root only through documentElement.
                .documentElement = oNodeFileDetails
                oNodeFileDetails = Nothing
                oPI = .createProcessingInstruction("xml", " version='1.0' encoding='UTF-8'")
                ' The processing instruction goes in front of the root, which makes the root child
                ' index 1 of the document. That is the index tested before saving.
                .insertBefore(oPI, .childNodes.Item(0))
                For Each oBabel In oBabelFiles
                    'XNET 04.09.2013 Must see both account-don fields
                    bShowPayment = False
                    For Each oBatch In oBabel.Batches
                        For Each oPayment In oBatch.Payments
                            If Not bMultiFiles Then
                                bShowPayment = True
                            Else
                                'Changes made 13.02.2017 are to get export right.
                                'Changes made 14.02.2017 covers same test, but are more readable
                                ' Occurs if we have more than one I_Account (not IngVsBec yet)
                                If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        ' Must also have correct ClientNo
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bShowPayment = True
                                        End If
                                    Else
                                        bShowPayment = True
                                    End If
                                End If
                            End If
                            If bShowPayment Then Exit For
                        Next oPayment
                        If bShowPayment Then Exit For
                    Next oBatch

                    If bShowPayment Then

                        ' Runs on this file's batches with last argument 2 before any node is
                        ' built, and again with 1 after the batches are written. The country codes
                        ' written therefore come from the state the first call leaves.
                        bOK = TransformCountryCodes(oBabel.Batches, True, True, 2)

                        iClientCounter = 0
                        For Each oBatch In oBabel.Batches
                            'XNET 04.09.2013 - adding AND paymentsexported
                            bShowPayment = False
                            For Each oPayment In oBatch.Payments
                                If Not bMultiFiles Then
                                    bShowPayment = True
                                    Exit For
                                Else
                                    'Changes made 13.02.2017 are to get export right.
                                    'Changes made 14.02.2017 covers same test, but are more readable
                                    ' Occurs if we have more than one I_Account (not IngVsBec yet)
                                    If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            ' Must also have correct ClientNo
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bShowPayment = True
                                                Exit For
                                            End If
                                        Else
                                            bShowPayment = True
                                            Exit For
                                        End If
                                    End If
                                End If

                            Next oPayment

                            If bShowPayment Then

                                ' The third pass decides for each payment whether it is written.
                                For Each oPayment In oBatch.Payments

                                    'XNET 09.07.2014
                                    bWriteThisTransaction = False

                                    If Not bMultiFiles Then
                                        bWriteThisTransaction = True
                                    Else
                                        'Changes made 13.02.2017 are to get export right.
                                        'Changes made 14.02.2017 covers same test, but are more readable
                                        ' Occurs if we have more than one I_Account (not IngVsBec yet)
                                        If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                ' Must also have correct ClientNo
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bWriteThisTransaction = True
                                                End If
                                            Else
                                                bWriteThisTransaction = True
                                            End If
                                        End If
                                    End If

                                    ' Cancelled payments are never written but are marked Exported
                                    ' here, even when they failed the filter. They are not added
                                    ' to oWrittenPayments, so a later schema failure leaves them
                                    ' marked.
                                    If oPayment.Cancel Then
                                        bWriteThisTransaction = False
                                        oPayment.Exported = True
                                    End If

                                    If bWriteThisTransaction Then

                                        'NEW 20170101 BEGIN
                                        oNodeTransaction = .createElement("ACCOUNT")
                                        CType(.documentElement, MSXML2.IXMLDOMNode).appendChild(oNodeTransaction)
                                        oNodeAccount = oNodeTransaction

                                        ' The profile lookup runs only when the account differs
                                        ' from sAccountNo, the account last found in the profile.
                                        ' When no profile account matches, sAccountNo stays
                                        ' unchanged and the lookup repeats for the next payment
                                        ' with that account.
                                        If oPayment.I_Account <> sAccountNo Then
                                            If oPayment.VB_ProfileInUse Then
                                                ' From here on, the filter compares later payments
                                                ' in this call with this payment's account rather
                                                ' than the value passed in. The caller also receives
                                                ' this value through ByRef.
                                                sI_Account = oPayment.I_Account
                                                bx = False

                                                ' Searches the profile's file setups, their clients
                                                ' and their accounts for the payment's account. bx
                                                ' carries a hit out of the three nested loops, each
                                                ' of which exits once it is True.
                                                For Each oFilesetup In oBabel.VB_Profile.FileSetups
                                                    For Each oClient In oFilesetup.Clients
                                                        For Each oaccount In oClient.Accounts
                                                            If sI_Account = oaccount.Account Then 'XNET 12.07.2013

                                                                sGLAccount = VB.Trim(oaccount.GLAccount)
                                                                sAccountNo = oPayment.I_Account
                                                                bx = True
                                                                Exit For

                                                            End If
                                                        Next oaccount
                                                        If bx = True Then
                                                            Exit For
                                                        End If
                                                    Next oClient
                                                    If bx Then
                                                        Exit For
                                                    End If
                                                Next oFilesetup
                                            End If
                                        End If

                                        ' filetype: "R" betyr retur/gjennvist, "E" betyr eksekvert
                                        oNodeTransaction = .createElement("FILETYPE")
                                        If bThisIsPhilippines And bRejectedFile Then
                                            oNodeTransaction.nodeTypedValue = "I"  ' I indikerer filimport
                                        ElseIf oPayment.StatusCode = "00" Then
                                            oNodeTransaction.nodeTypedValue = "E"
                                        Else
                                            oNodeTransaction.nodeTypedValue = "R"
                                        End If
                                        oNodeAccount.appendChild(oNodeTransaction)

                                        oNodeTransaction = .createElement("BANACCSENDER")
                                        ' The sender account is always written. The elements that
                                        ' follow appear only when EmptyString finds a value, so
                                        ' absent fields leave no empty element.
                                        oNodeTransaction.nodeTypedValue = oPayment.I_Account
                                        oNodeAccount.appendChild(oNodeTransaction)

                                        If Not EmptyString(oPayment.MON_InvoiceCurrency) Then
                                            oNodeTransaction = .createElement("CCYCODE")
                                            oNodeTransaction.nodeTypedValue = oPayment.MON_InvoiceCurrency
                                            oNodeAccount.appendChild(oNodeTransaction)
                                        End If

                                        If Not EmptyString(oPayment.E_Account) Then
                                            oNodeTransaction = .createElement("BANACCRECEIVER")
                                            oNodeTransaction.nodeTypedValue = oPayment.E_Account
                                            oNodeAccount.appendChild(oNodeTransaction)
                                        End If

                                        If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                            oNodeTransaction = .createElement("RECEIVERSWIFT")
                                            oNodeTransaction.nodeTypedValue = oPayment.BANK_SWIFTCode
                                            oNodeAccount.appendChild(oNodeTransaction)
                                        End If

                                        If Not EmptyString(oPayment.E_Name) Then
                                            oNodeTransaction = .createElement("RECEIVERNAME")
                                            oNodeTransaction.nodeTypedValue = oPayment.E_Name
                                            oNodeAccount.appendChild(oNodeTransaction)
                                        End If

                                        If Not EmptyString(oPayment.E_Adr1) Then
                                            oNodeTransaction = .createElement("RECEIVERADDRESS1")
                                            oNodeTransaction.nodeTypedValue = oPayment.E_Adr1
                                            oNodeAccount.appendChild(oNodeTransaction)
                                        End If

                                        If Not EmptyString(oPayment.E_Adr2) Then
                                            oNodeTransaction = .createElement("RECEIVERADDRESS2")
                                            oNodeTransaction.nodeTypedValue = oPayment.E_Adr2
                                            oNodeAccount.appendChild(oNodeTransaction)
                                        End If

                                        ' Zip and city are joined with one space when either is
                                        ' present, and they take precedence over E_Adr3. For
                                        ' example, zip "1234" with no city gives "1234 " with a
                                        ' trailing space.
                                        If Not EmptyString(oPayment.E_Zip) Or Not EmptyString(oPayment.E_City) Then

                                            oNodeTransaction = .createElement("RECEIVERADDRESS3")
                                            oNodeTransaction.nodeTypedValue = oPayment.E_Zip & " " & oPayment.E_City
                                            oNodeAccount.appendChild(oNodeTransaction)
                                        ElseIf Not EmptyString(oPayment.E_Adr3) Then
                                            oNodeTransaction = .createElement("RECEIVERADDRESS3")
                                            oNodeTransaction.nodeTypedValue = oPayment.E_Adr3
                                            oNodeAccount.appendChild(oNodeTransaction)
                                        End If

                                        If Not EmptyString(oPayment.E_CountryCode) Then
                                            oNodeTransaction = .createElement("RECEIVERCOUNTRY")
                                            oNodeTransaction.nodeTypedValue = oPayment.E_CountryCode
                                            oNodeAccount.appendChild(oNodeTransaction)
                                        End If

                                        If Not EmptyString(oPayment.BANK_Name) Then
                                            oNodeTransaction = .createElement("RECEIVERBANKNAME")
                                            oNodeTransaction.nodeTypedValue = oPayment.BANK_Name
                                            oNodeAccount.appendChild(oNodeTransaction)
                                        End If

                                        If Not EmptyString(oPayment.BANK_Adr1) Then
                                            oNodeTransaction = .createElement("RECEIVERBANKADDRESS1")
                                            oNodeTransaction.nodeTypedValue = oPayment.BANK_Adr1
                                            oNodeAccount.appendChild(oNodeTransaction)
                                        End If

                                        If Not EmptyString(oPayment.BANK_Adr2) Then
                                            oNodeTransaction = .createElement("RECEIVERBANKADDRESS2")
                                            oNodeTransaction.nodeTypedValue = oPayment.BANK_Adr2
                                            oNodeAccount.appendChild(oNodeTransaction)
                                        End If

                                        If Not EmptyString(oPayment.BANK_Adr3) Then
                                            oNodeTransaction = .createElement("RECEIVERBANKADDRESS3")
                                            oNodeTransaction.nodeTypedValue = oPayment.BANK_Adr3
                                            oNodeAccount.appendChild(oNodeTransaction)
                                        End If

                                        If Not EmptyString(oPayment.BANK_CountryCode) Then
                                            oNodeTransaction = .createElement("RECEIVERBANKCOUNTRY")
                                            oNodeTransaction.nodeTypedValue = oPayment.BANK_CountryCode
                                            oNodeAccount.appendChild(oNodeTransaction)
                                        End If

                                        If Not EmptyString(oPayment.BANK_SWIFTCodeCorrBank) Then
                                            oNodeTransaction = .createElement("RECEIVERCORRESPONDENCE")
                                            oNodeTransaction.nodeTypedValue = oPayment.BANK_SWIFTCodeCorrBank
                                            oNodeAccount.appendChild(oNodeTransaction)
                                        End If

                                        If Not EmptyString(oPayment.BANK_BranchNo) Then
                                            oNodeTransaction = .createElement("RECEIVERBANKCODE")
                                            oNodeTransaction.nodeTypedValue = oPayment.BANK_BranchNo
                                            oNodeAccount.appendChild(oNodeTransaction)
                                        End If

                                        ' Dates are yyyyMMdd text compared as text with
                                        ' "19900101", so only later eight-digit values are
                                        ' written. Left 4, Mid from 5 for 2 and Right 2 insert
                                        ' dashes to produce yyyy-MM-dd.
                                        If oPayment.DATE_Payment > "19900101" Then
                                            oNodeTransaction = .createElement("PAYDATE")
                                            oNodeTransaction.nodeTypedValue = Left(oPayment.DATE_Payment, 4) & "-" & Mid(oPayment.DATE_Payment, 5, 2) & "-" & Right(oPayment.DATE_Payment, 2)
                                            oNodeAccount.appendChild(oNodeTransaction)
                                        End If

                                        If oPayment.DATE_Value > "19900101" Then
                                            oNodeTransaction = .createElement("VALUEDATE")
                                            oNodeTransaction.nodeTypedValue = Left(oPayment.DATE_Value, 4) & "-" & Mid(oPayment.DATE_Value, 5, 2) & "-" & Right(oPayment.DATE_Value, 2)
                                            oNodeAccount.appendChild(oNodeTransaction)
                                        End If
                                        'Special for Philippines
                                        If bThisIsPhilippines And bRejectedFile Then
                                            oNodeTransaction = .createElement("REJECTIONCODE")
                                            oNodeTransaction.nodeTypedValue = oPayment.StatusCode
                                            oNodeAccount.appendChild(oNodeTransaction)
                                            oNodeTransaction = .createElement("REJECTIONREASON")
                                            oNodeTransaction.nodeTypedValue = oPayment.StatusText
                                            oNodeAccount.appendChild(oNodeTransaction)
                                        End If

                                        'Create one TRANSACTION-node for every invoice within the payment
                                        sExtraDetails = ""
                                        nETAmount = 0
                                        iCounter = 1
                                        'Special
                                        If bThisIsPhilippines Then
                                            ' Totals all invoice amounts and builds, for each
                                            ' invoice, "Amount: " plus the converted amount plus
                                            ' the trimmed freetext at index 1, with parts joined
                                            ' by "; ". Example: amounts 100 and 50 give a total of
                                            ' 150 and a message of two Amount parts separated by
                                            ' "; ".
                                            For Each oInvoice In oPayment.Invoices
                                                nETAmount = nETAmount + oInvoice.MON_InvoiceAmount
                                                If iCounter > 1 Then
                                                    sExtraDetails = sExtraDetails & "; "
                                                End If
                                                sExtraDetails = sExtraDetails & "Amount: " & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ".")
                                                If oInvoice.Freetexts.Count > 0 Then
                                                    sExtraDetails = sExtraDetails & " " & oInvoice.Freetexts.Item(1).Text.Trim
                                                End If
                                                iCounter = iCounter + 1
                                            Next oInvoice
                                            ' Every comma in the combined text becomes a period,
                                            ' including commas inside the freetext.
                                            sExtraDetails = Replace(sExtraDetails, ",", ".")
                                        End If
                                        For Each oInvoice In oPayment.Invoices

                                            ' Writes one PAYMENT element per invoice under the
                                            ' payment's ACCOUNT element; the Philippine variant
                                            ' stops after the first invoice.
                                            oNodeTransaction = .createElement("PAYMENT")
                                            CType(oNodeAccount, MSXML2.IXMLDOMNode).appendChild(oNodeTransaction)
                                            oNodeInvoice = oNodeTransaction

                                            oNodeTransaction = .createElement("TRANSACTIONID")
                                            'XNET - 16.11.2011 - Nytt avsnitt
                                            If bThisIsPhilippines Then
                                                oNodeTransaction.nodeTypedValue = ""
                                            Else
                                                ' TRANSACTIONID and OURREF both come from REF_Own
                                                ' passed to xDelim with "-", using index 1 here and
                                                ' index 2 for OURREF.
                                                oNodeTransaction.nodeTypedValue = xDelim(oInvoice.REF_Own, "-", 1, "", "", "")
                                            End If
                                            CType(oNodeInvoice, MSXML2.IXMLDOMNode).appendChild(oNodeTransaction)

                                            oNodeTransaction = .createElement("AMOUNT")
                                            'XNET - 16.11.2011 - Nytt avsnitt
                                            If bThisIsPhilippines Then
                                                ' In the Philippine variant AMOUNT is the total of
                                                ' all invoices. Because only one PAYMENT element is
                                                ' written, that total appears once.
                                                oNodeTransaction.nodeTypedValue = ConvertFromAmountToString(nETAmount, "", ".")
                                            Else
                                                oNodeTransaction.nodeTypedValue = ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ".")
                                            End If
                                            CType(oNodeInvoice, MSXML2.IXMLDOMNode).appendChild(oNodeTransaction)

                                            'XNET - 16.11.2011 - Nytt avsnitt
                                            If Not bThisIsPhilippines Then
                                                ' Concatenates all freetexts of this invoice with no
                                                ' separator, starting empty for each invoice.
                                                sExtraDetails = ""
                                                For Each oFreetext In oInvoice.Freetexts
                                                    sExtraDetails = sExtraDetails & oFreetext.Text
                                                Next oFreetext
                                            End If

                                            ' MESSAGE is omitted when nothing was collected. In
                                            ' the Philippine variant it holds the combined text
                                            ' for all invoices.
                                            If Not EmptyString(sExtraDetails) Then
                                                oNodeTransaction = .createElement("MESSAGE")
                                                oNodeTransaction.nodeTypedValue = sExtraDetails
                                                CType(oNodeInvoice, MSXML2.IXMLDOMNode).appendChild(oNodeTransaction)
                                            End If

                                            oNodeTransaction = .createElement("PRIORITY")
                                            ' PRIORITY is 1 or 0 from the payment's flag. The two
                                            ' expense elements are OUR when the matching ChargeMe
                                            ' flag is True and BEN otherwise.
                                            If oPayment.Priority Then
                                                oNodeTransaction.nodeTypedValue = "1"
                                            Else
                                                oNodeTransaction.nodeTypedValue = "0"
                                            End If
                                            CType(oNodeInvoice, MSXML2.IXMLDOMNode).appendChild(oNodeTransaction)

                                            oNodeTransaction = .createElement("EXPENSESDOMESTIC")
                                            If oPayment.MON_ChargeMeDomestic Then
                                                oNodeTransaction.nodeTypedValue = "OUR"
                                            Else
                                                oNodeTransaction.nodeTypedValue = "BEN"
                                            End If
                                            oNodeInvoice.appendChild(oNodeTransaction)

                                            oNodeTransaction = .createElement("EXPENSESFOREIGN")
                                            If oPayment.MON_ChargeMeAbroad Then
                                                oNodeTransaction.nodeTypedValue = "OUR"
                                            Else
                                                oNodeTransaction.nodeTypedValue = "BEN"
                                            End If
                                            oNodeInvoice.appendChild(oNodeTransaction)

                                            ' Writes at most one BANKREF: REF_Bank1 when present,
                                            ' otherwise REF_Bank2.
                                            If Not EmptyString(oPayment.REF_Bank1) Then
                                                oNodeTransaction = .createElement("BANKREF")
                                                oNodeTransaction.nodeTypedValue = oPayment.REF_Bank1
                                                oNodeInvoice.appendChild(oNodeTransaction)
                                            ElseIf Not EmptyString(oPayment.REF_Bank2) Then
                                                oNodeTransaction = .createElement("BANKREF")
                                                oNodeTransaction.nodeTypedValue = oPayment.REF_Bank2
                                                oNodeInvoice.appendChild(oNodeTransaction)
                                            End If

                                            ' CCYRATE is written only when IsEqualAmount finds the
                                            ' rate not equal to zero. The raw value is used,
                                            ' unlike the amounts, which pass through
                                            ' ConvertFromAmountToString with "." as separator.
                                            If Not IsEqualAmount(oPayment.MON_AccountExchRate, 0) Then
                                                oNodeTransaction = .createElement("CCYRATE")
                                                oNodeTransaction.nodeTypedValue = oPayment.MON_AccountExchRate
                                                oNodeInvoice.appendChild(oNodeTransaction)
                                            End If

                                            ' AMTLOCAL follows the same zero rule as CCYRATE.
                                            If Not IsEqualAmount(oInvoice.MON_AccountAmount, 0) Then
                                                oNodeTransaction = .createElement("AMTLOCAL")
                                                oNodeTransaction.nodeTypedValue = ConvertFromAmountToString(oInvoice.MON_AccountAmount, "", ".")
                                                oNodeInvoice.appendChild(oNodeTransaction)
                                            End If

                                            oNodeTransaction = .createElement("OURREF")
                                            If bThisIsPhilippines Then
                                                ' The Philippine OURREF is the whole trimmed
                                                ' REF_Own, not a part of it.
                                                oNodeTransaction.nodeTypedValue = oInvoice.REF_Own.Trim()
                                            Else
                                                oNodeTransaction.nodeTypedValue = Trim(xDelim(oInvoice.REF_Own, "-", 2, "", "", ""))
                                            End If
                                            oNodeInvoice.appendChild(oNodeTransaction)

                                            'Only one INVOICE
                                            If bThisIsPhilippines Then
                                                Exit For
                                            End If

                                        Next oInvoice

                                        ' Added before the flag is set, so the list holds only
                                        ' payments switched by this call.
                                        If Not oPayment.Exported Then oWrittenPayments.Add(oPayment)
                                        oPayment.Exported = True

                                    End If


                                Next oPayment
                            End If 'If bShowPayment Then

                        Next oBatch
                        bOK = TransformCountryCodes(oBabel.Batches, True, True, 1)

                    End If
                Next oBabel

            End With

            'NEW 20170305
            ' The operation is done in two steps; writing the file to disk, then reading the file from disk
            ' to be able to validate it.

            If oMyDom.childNodes.Item(1).hasChildNodes Then

                ' The document is saved before validation because validation works by reloading
                ' the saved file from disk.
                oMyDom.save(sFilenameOut)

                ' The MSXML2.DOMDocument object is destroyed and reconstructed
                oMyDom = Nothing
                ' A fresh document lets the schema cache be attached before Load. async False
                ' makes Load finish before parseError is read.
                oMyDom = New MSXML2.DOMDocument40Class
                oMyDom.async = False


                ' Philippine files are saved without schema validation.
                If Not bThisIsPhilippines Then
                    'With the file writen to disk, it now reads back and uses inbuilt schema validation
                    'so that all detailed rules specified in the xsd file are checked.
                    oFs = New Scripting.FileSystemObject
                    oMySchemacache = New MSXML2.XMLSchemaCache40Class

                    ' When RunTime() is False, a missing xsd throws, which ends in the Catch block
                    ' as a PaymentException. When it is True, a missing xsd only turns validation
                    ' off.
                    If Not RunTime() Then
                        ' development path
                        If oFs.FileExists(My.Application.Info.DirectoryPath & "\ins2000export.xsd") Then
                            oMySchemacache.Add("http://www.w3.org/2001/XMLSchema", My.Application.Info.DirectoryPath & "\ins2000export.xsd")
                        Else
                            Throw New System.Exception("WriteINS2000" & vbCrLf & "Kan ikke finne filen skjemafilen for INS2000, " & vbCrLf & My.Application.Info.DirectoryPath & "\ins2000export.xsd")
                        End If
                    Else
                        ' Runtime-path
                        If Not oFs.FileExists(My.Application.Info.DirectoryPath & "\ins2000export.xsd") Then
                            ' Hack - export to buypass
                            bValidated = False
                        Else
                            oMySchemacache.Add("http://www.w3.org/2001/XMLSchema", My.Application.Info.DirectoryPath & "\ins2000export.xsd")
                        End If
                    End If

                    If bValidated = True Then

                        ' With schemas set, Load validates while parsing. A nonzero errorCode then
                        ' means either malformed XML or a broken schema rule.
                        oMyDom.schemas = oMySchemacache
                        oMyDom.Load(sFilenameOut)
                        If (oMyDom.parseError.errorCode <> 0) Then
                            ' it will write out the error description as well as the reason for the error.

                            MsgBox(oMyDom.parseError.errorCode & " " & oMyDom.parseError.reason)
                            ' When validation fails the message is shown and the saved file is
                            ' deleted. No exception is raised; the payments written here are marked
                            ' as not exported again and the function returns False.
                            oFs.DeleteFile(sFilenameOut)
                            bExportoBabel = False
                            For Each oPayment In oWrittenPayments
                                oPayment.Exported = False
                            Next oPayment
                            ' Returning inside Try still runs the Finally block.
                            Return False

                        Else
                            bExportoBabel = True
                        End If
                    Else
                        bExportoBabel = True
                    End If

                End If

            End If

            'NEW 20170305 SLUTT

            oPI = Nothing

            If bv Then
                oBabelFiles.VB_Profile.FileSetups(1).SeqNoTotal = nSeqNoTotal
                oBabelFiles.VB_Profile.Status = 2
                oBabelFiles.VB_Profile.FileSetups(1).Status = 1

            End If

        Catch ex As Exception


            If bThisIsPhilippines Then
                ' Any exception, including a missing development xsd, is rethrown as a
                ' PaymentException whose label depends on the variant. It carries the inner
                ' exception, the current oPayment (the last payment iterated, or Nothing if the
                ' failure came first), sNOSTRO and the file name.
                Throw New Payment.PaymentException("Function: WriteGARVETRA_Philippines" & vbCrLf & ex.Message, ex, oPayment, sNOSTRO, sFilenameOut)
            Else
                Throw New Payment.PaymentException("Function: WriteINS2000" & vbCrLf & ex.Message, ex, oPayment, sNOSTRO, sFilenameOut)
            End If

        Finally

            ' Releases the FileSystemObject reference on every exit, including the early False
            ' return.
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Also reached when nothing was written and no file was saved.
        Return True

    End Function


End Module
