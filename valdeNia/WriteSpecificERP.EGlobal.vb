' Builds one XML document rooted at eglobalEXPORT from the payments in a BabelFiles collection,
' saves it to sFilenameOut and then reloads the saved file against a schema to validate it. The
' function walks files, batches, payments and invoices in that order. It applies the same
' selection test at each level, so files and batches with no selected payment add nothing.
' Selected payments are grouped under DOMESTIC or INTERNATIONAL elements; each payment becomes an
' ACCOUNT element and each of its invoices a STATEMENT element. Option Compare Text makes the
' string comparisons below ignore case, including those on accounts, client numbers and dates.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Module WriteSpecificERP

    ''' <summary>
    ''' Returns True when no file is written or the written file passes validation, and False when
    ''' validation fails and the file is deleted. When bMultiFiles is False every payment is
    ''' selected. Otherwise a payment is selected when its I_Account equals sI_Account (or
    ''' sI_Account is empty), and its VB_ClientNo is either empty or equal to sClientNo. Any
    ''' exception is rethrown wrapped in a PaymentException.
    ''' </summary>
    Public Function WriteeGlobal(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sClientNo As String) As Boolean
        ' In this function the FileSystemObject is used only to delete an output file that fails
        ' schema validation.
        Dim oFs As Scripting.FileSystemObject = New Scripting.FileSystemObjectClass
        Dim oFile As Scripting.TextStream
        Dim nNOKAmount As Double
        Dim nForeignAmount As Double
        Dim nMon_ExchgRate As Double
        Dim bFileStartWritten, bBatchStartWritten As Boolean
        Dim bExportoBabel As Boolean
        ' Selection flags for three levels: bx marks that a file holds at least one selected
        ' payment, by marks the same for a batch, and bz marks the current payment.
        Dim bx As Boolean, by As Boolean, bz As Boolean
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim cY As valdeNia.Invoice
        Dim Cmessage As String
        Dim cFreeText As valdeNia.Freetext
        Dim dFilesetup As valdeNia.FileSetup
        Dim dClient As valdeNia.Client
        Dim dAccount As valdeNia.Account
        Dim bThisAccount As Boolean
        Dim sGLAccount As String
        Dim nCounter As Double
        Dim bSEQNOTotalIsUpdated As Boolean
        Dim bReturnValue As Boolean
        Dim nSumTransferedAmount As Double
        '-------------------------------------------------------------

        ' XML-dokument
        Dim oMyDom As MSXML2.DOMDocument40 = New MSXML2.DOMDocument40Class
        ' Holds the xml declaration, which is placed in front of the root element so that the root
        ' ends up as the document's second child node.
        Dim oNodeExportRoot As MSXML2.IXMLDOMProcessingInstruction

        Dim xmlFil As MSXML2.XMLSchemaCache40
        Dim oMyDomNew As MSXML2.DOMDocument40 = New MSXML2.DOMDocument40Class
        Dim oNodeRoot As MSXML2.IXMLDOMElement
        Dim oNodeDomesticInternational As MSXML2.IXMLDOMElement
        Dim oDomesticInternational As MSXML2.IXMLDOMElement
        Dim oNodeAccount As MSXML2.IXMLDOMElement
        Dim oNodeStatement As MSXML2.IXMLDOMElement
        Dim oStatement As MSXML2.IXMLDOMElement
        Dim oNode As MSXML2.IXMLDOMElement
        Dim nTotalNumberOfTransactions As Long
        ' Holds the type of the group element most recently opened: "I", "D", or empty before the
        ' first payment. It decides when a new DOMESTIC or INTERNATIONAL element is needed.
        Dim sLastInternationDomestic As String
        ' Caches the last I_Account looked up in the profile, so the profile search repeats only
        ' when the account changes between payments.
        Dim sAccountProcessed As String


        Try

            bReturnValue = True
            bFileStartWritten = False
            bBatchStartWritten = False
            bExportoBabel = True
            ' Starting from Nothing makes the first payment's account differ from the cache, so
            ' the first payment's lookup always runs.
            sAccountProcessed = Nothing
            bSEQNOTotalIsUpdated = False
            sLastInternationDomestic = ""

            ' Keeps the text values exactly as assigned, whitespace included, instead of letting
            ' the parser normalise them.
            oMyDom.preserveWhiteSpace = True
            oMyDom.async = False


            '2 Add processing instruction.
            oNode = oMyDom.createNode(MSXML2.tagDOMNodeType.NODE_ELEMENT, "eglobalEXPORT", vbNullString)
            ' The root must exist before the declaration is inserted, because insertBefore uses
            ' childNodes.item(0) as its anchor.
            oMyDom.documentElement = oNode
            oNode = Nothing
            oNodeExportRoot = oMyDom.createProcessingInstruction("xml", " version='1.0' encoding='UTF-8'")
            ' After this insert, item(0) is the declaration and item(1) is eglobalEXPORT. The
            ' check before saving relies on that order.
            oMyDom.insertBefore(oNodeExportRoot, oMyDom.childNodes.item(0))

            ' First pass over each file: only decide whether anything in it is selected. Breaking
            ' out at the first hit avoids scanning the rest.
            For Each oBabelFile In oBabelFiles
                bx = False
                ' 1. set bx=true if any payments are to be exported from ANY Batch in this BabelFile object
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Without multi-file splitting, the first payment seen is enough, so any
                        ' file with at least one payment is exported.
                        If Not bMultiFiles Then
                            ' Finnes Ingen MultiFiles, da eksporteres vel alt ?!
                            bx = True
                        Else
                            ' Skal sjekke + sette TRUE/FALSE pÅ hver Payment
                            '=================================================
                            If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                ' A payment with no client number is accepted for any sClientNo. A
                                ' payment with a client number must match sClientNo exactly, apart
                                ' from case.
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bx = True
                                    End If
                                Else
                                    bx = True
                                End If
                            End If
                        End If

                        If bx Then
                            Exit For
                        End If

                    Next oPayment
                    If bx Then
                        Exit For
                    End If
                Next oBatch

                ' Second pass: for each batch, repeat the test to find whether the batch has a
                ' selected payment before writing any of its payments.
                If bx Then
                    ' Then loop through all Batches and export !

                    For Each oBatch In oBabelFile.Batches
                        by = False
                        ' 2. Set by=true if any payments are to be exported from THIS Batch
                        For Each oPayment In oBatch.Payments
                            If Not bMultiFiles Then
                                ' Finnes Ingen MultiFiles, da eksporteres vel alt ?!
                                by = True
                                Exit For
                            Else
                                ' Skal sjekke + sette TRUE/FALSE pÅ hver Payment
                                '=================================================
                                If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            by = True
                                            Exit For
                                        End If
                                    Else
                                        by = True
                                        Exit For
                                    End If
                                End If
                            End If
                        Next oPayment

                        ' Third pass: test every payment of the batch individually, because a
                        ' selected batch can still hold unselected payments.
                        If by Then
                            For Each oPayment In oBatch.Payments
                                bz = False
                                If Not bMultiFiles Then
                                    ' Finnes Ingen MultiFiles, da eksporteres vel alt ?!
                                    bz = True
                                Else
                                    ' Skal sjekke + sette TRUE/FALSE pÅ hver Payment
                                    '=================================================
                                    If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bz = True
                                            End If
                                        Else
                                            bz = True
                                        End If
                                    End If
                                End If

                                If bz Then
                                    ' Write Group start tag
                                    '----------------------
                                    If oPayment.PayType = "I" Then
                                        If sLastInternationDomestic <> "I" Then
                                            oNode = oMyDom.createElement("INTERNATIONAL")
                                            oMyDom.documentElement.appendChild(oNode)
                                            oNodeDomesticInternational = oNode
                                            sLastInternationDomestic = "I"

                                        End If
                                    Else
                                        If sLastInternationDomestic <> "D" Then
                                            oNode = oMyDom.createElement("DOMESTIC")
                                            oMyDom.documentElement.appendChild(oNode)
                                            oNodeDomesticInternational = oNode
                                            sLastInternationDomestic = "D"

                                        End If
                                    End If


                                    ' Every selected payment gets its own ACCOUNT element under
                                    ' the current group, even when consecutive payments share the
                                    ' same sender account.
                                    oNode = oMyDom.createElement("ACCOUNT")
                                    oNodeDomesticInternational.appendChild(oNode)
                                    oNodeAccount = oNode

                                    ' The nested search over file setups, clients and accounts
                                    ' stops at the first profile account equal to I_Account. It
                                    ' uses bThisAccount to break out of all three loops.
                                    If oPayment.I_Account <> sAccountProcessed Then

                                        'DETTE HAR IKKE NOE VERDI I DENNE EKSPORTEN
                                        If oPayment.VB_ProfileInUse Then
                                            bThisAccount = False
                                            For Each dFilesetup In oBabelFile.VB_Profile.FileSetups
                                                For Each dClient In dFilesetup.Clients
                                                    For Each dAccount In dClient.Accounts

                                                        If oPayment.I_Account = dAccount.Account Then
                                                            sGLAccount = Trim(dAccount.GLAccount)
                                                            sAccountProcessed = oPayment.I_Account
                                                            bThisAccount = True
                                                            Exit For
                                                        End If
                                                    Next
                                                    If bThisAccount Then
                                                        Exit For
                                                    End If
                                                Next
                                                If bThisAccount Then
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                    End If

                                    ' The sender account is always written. The receiver and bank
                                    ' elements that follow are each added only when their source
                                    ' field is not empty, so absent data produces no element
                                    ' rather than an empty one.
                                    oNode = oMyDom.createElement("BANACCSENDER")
                                    oNode.nodeTypedValue = (oPayment.I_Account)
                                    oNodeAccount.appendChild(oNode)

                                    'CURRENCY
                                    If Not EmptyString(oPayment.MON_InvoiceCurrency) Then
                                        oNode = oMyDom.createElement("CCYCODE")
                                        oNode.nodeTypedValue = (oPayment.MON_InvoiceCurrency)
                                        oNodeAccount.appendChild(oNode)
                                    End If


                                    'BENACC
                                    If Not EmptyString(oPayment.E_Account) Then
                                        oNode = oMyDom.createElement("BANACCRECEIVERBBAN")
                                        oNode.nodeTypedValue = (oPayment.E_Account)
                                        oNodeAccount.appendChild(oNode)
                                    End If

                                    'SWIFTKODE
                                    If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                        oNode = oMyDom.createElement("RECEIVERSWIFT")
                                        oNode.nodeTypedValue = (oPayment.BANK_SWIFTCode)
                                        oNodeAccount.appendChild(oNode)
                                    End If


                                    'E_NAME
                                    If Not EmptyString(oPayment.E_Name) Then
                                        oNode = oMyDom.createElement("RECEIVERNAME")
                                        oNode.nodeTypedValue = (oPayment.E_Name)
                                        oNodeAccount.appendChild(oNode)
                                    End If

                                    'ADRESS 1
                                    If Not EmptyString(oPayment.E_Adr1) Then
                                        oNode = oMyDom.createElement("RECEIVERADDRESS1")
                                        oNode.nodeTypedValue = (oPayment.E_Adr1)
                                        oNodeAccount.appendChild(oNode)
                                    End If

                                    'ADRESS 2
                                    If Not EmptyString(oPayment.E_Adr2) Then
                                        oNode = oMyDom.createElement("RECEIVERADDRESS2")
                                        oNode.nodeTypedValue = (oPayment.E_Adr2)
                                        oNodeAccount.appendChild(oNode)
                                    End If

                                    'ADRESS 3
                                    If Not EmptyString(oPayment.E_Zip) Or Not EmptyString(oPayment.E_City) Then
                                        oNode = oMyDom.createElement("RECEIVERADDRESS3")
                                        oNode.nodeTypedValue = (oPayment.E_Zip) & " " & (oPayment.E_City)

                                        oNodeAccount.appendChild(oNode)
                                    Else
                                        If Not EmptyString(oPayment.E_Adr3) Then
                                            oNode = oMyDom.createElement("RECEIVERADDRESS3")
                                            oNode.nodeTypedValue = (oPayment.E_Adr3)
                                            oNodeAccount.appendChild(oNode)
                                        End If
                                    End If

                                    'LAND
                                    If Not EmptyString(oPayment.E_CountryCode) Then
                                        oNode = oMyDom.createElement("RECEIVERCOUNTRY")
                                        oNode.nodeTypedValue = (oPayment.E_CountryCode)
                                        oNodeAccount.appendChild(oNode)
                                    End If

                                    'BANK_NAVN
                                    If Not EmptyString(oPayment.BANK_Name) Then
                                        oNode = oMyDom.createElement("RECEIVERBANKNAME")
                                        oNode.nodeTypedValue = (oPayment.BANK_Name)
                                        oNodeAccount.appendChild(oNode)
                                    End If

                                    'BANK_ADR1
                                    If Not EmptyString(oPayment.BANK_Adr1) Then
                                        oNode = oMyDom.createElement("RECEIVERBANKADDRESS1")
                                        oNode.nodeTypedValue = (oPayment.BANK_Adr1)
                                        oNodeAccount.appendChild(oNode)
                                    End If

                                    'BANK_ADR2
                                    If Not EmptyString(oPayment.BANK_Adr2) Then
                                        oNode = oMyDom.createElement("RECEIVERBANKADDRESS2")
                                        oNode.nodeTypedValue = (oPayment.BANK_Adr2)
                                        oNodeAccount.appendChild(oNode)
                                    End If

                                    'BANK_ADR3
                                    If Not EmptyString(oPayment.BANK_Adr3) Then
                                        oNode = oMyDom.createElement("RECEIVERBANKADDRESS3")
                                        oNode.nodeTypedValue = (oPayment.BANK_Adr3)
                                        oNodeAccount.appendChild(oNode)
                                    End If

                                    'BANK_LAND
                                    If Not EmptyString(oPayment.BANK_CountryCode) Then
                                        oNode = oMyDom.createElement("RECEIVERBANKCOUNTRY")
                                        oNode.nodeTypedValue = (oPayment.BANK_CountryCode)
                                        oNodeAccount.appendChild(oNode)
                                    End If

                                    'BANK KORR.
                                    If Not EmptyString(oPayment.BANK_SWIFTCodeCorrBank) Then
                                        oNode = oMyDom.createElement("RECEIVERCORRESPONDENCE")
                                        oNode.nodeTypedValue = (oPayment.BANK_SWIFTCodeCorrBank)
                                        oNodeAccount.appendChild(oNode)
                                    End If

                                    'BANKLEDGERNO
                                    If Not EmptyString(oPayment.BANK_BranchNo) Then
                                        oNode = oMyDom.createElement("RECEIVERBANKCODE")
                                        oNode.nodeTypedValue = (oPayment.BANK_BranchNo)
                                        oNodeAccount.appendChild(oNode)
                                    End If


                                    'DATE_PAYMENT
                                    If oPayment.DATE_Payment > "19900101" Then
                                        oNode = oMyDom.createElement("PAYDATE")
                                        oNode.nodeTypedValue = Mid(oPayment.DATE_Payment, 3, 2) & Mid(oPayment.DATE_Payment, 5, 2) & Right((oPayment.DATE_Payment), 2)
                                        oNodeAccount.appendChild(oNode)
                                    End If

                                    'DATE_Value
                                    If oPayment.DATE_Value > "19900101" Then
                                        oNode = oMyDom.createElement("VALUEDATE")
                                        oNode.nodeTypedValue = Mid(oPayment.DATE_Value, 3, 2) & Mid(oPayment.DATE_Value, 5, 2) & Right((oPayment.DATE_Value), 2)
                                        oNodeAccount.appendChild(oNode)
                                    End If

                                    ' One STATEMENT per invoice. A payment with no invoices still
                                    ' gets its ACCOUNT element, but with no STATEMENT under it.
                                    For Each cY In oPayment.Invoices
                                        oNode = oMyDom.createElement("STATEMENT")
                                        oNodeAccount.appendChild(oNode)
                                        oNodeStatement = oNode

                                        'REFERANSE
                                        oNode = oMyDom.createElement("OURTRANSACTIONID")
                                        ' The trimmed references are written back onto the payment
                                        ' and invoice objects, so callers see the trimmed values
                                        ' afterwards.
                                        oPayment.REF_Own = Trim(oPayment.REF_Own)
                                        cY.REF_Own = Trim(cY.REF_Own)
                                        ' The invoice reference is split at its first "&". The
                                        ' part before it is joined to the payment reference here,
                                        ' and the part after it becomes STATEMENTNO. For example,
                                        ' payment reference "P1" and invoice reference "AB&7" give
                                        ' "P1_AB" here and "7" below.
                                        oNode.nodeTypedValue = oPayment.REF_Own & "_" & Left(cY.REF_Own, InStr(1, cY.REF_Own, "&") - 1)
                                        oNodeStatement.appendChild(oNode)

                                        'BELOP
                                        oNode = oMyDom.createElement("NETPRE")
                                        oNode.nodeTypedValue = ConvertFromAmountToString(cY.MON_InvoiceAmount, vbNullString, ".")
                                        oNodeStatement.appendChild(oNode)

                                        'MESSAGE
                                        Cmessage = vbNullString
                                        ' All freetext lines are joined with no separator. MESSAGE
                                        ' is written only when the joined text is non-empty.
                                        For Each cFreeText In cY.Freetexts
                                            Cmessage = Cmessage & cFreeText.Text
                                        Next


                                        If Not EmptyString(Cmessage) Then
                                            oNode = oMyDom.createElement("MESSAGE")
                                            oNode.nodeTypedValue = (Cmessage)
                                            oNodeStatement.appendChild(oNode)
                                        End If

                                        'KIDREF
                                        If Not EmptyString(cY.Unique_Id) Then
                                            oNode = oMyDom.createElement("KIDREF")
                                            oNode.nodeTypedValue = (Trim(cY.Unique_Id))
                                            oNodeStatement.appendChild(oNode)
                                        End If

                                        'PRIORITY
                                        oNode = oMyDom.createElement("PRIORITY")
                                        ' A payment flagged as priority is written as "2"; any
                                        ' other payment as "1". This is repeated on every
                                        ' statement of the payment.
                                        If oPayment.Priority Then
                                            oNode.nodeTypedValue = "2"
                                        Else
                                            oNode.nodeTypedValue = "1"
                                        End If
                                        oNodeStatement.appendChild(oNode)

                                        'EXPENCESDOMESTIC
                                        oNode = oMyDom.createElement("EXPENSESDOMESTIC")
                                        ' Each charge flag maps True to "OUR" and False to "BEN",
                                        ' written separately for domestic and foreign charges.
                                        If oPayment.MON_ChargeMeDomestic Then
                                            oNode.nodeTypedValue = "OUR"
                                        Else
                                            oNode.nodeTypedValue = "BEN"
                                        End If
                                        oNodeStatement.appendChild(oNode)

                                        'EXPENCESFOREIGN
                                        oNode = oMyDom.createElement("EXPENSESFOREIGN")
                                        If oPayment.MON_ChargeMeAbroad Then
                                            oNode.nodeTypedValue = "OUR"
                                        Else
                                            oNode.nodeTypedValue = "BEN"
                                        End If
                                        oNodeStatement.appendChild(oNode)

                                        'BANKREF
                                        If Not oPayment.StatusCode = "02" Then
                                            oNode = oMyDom.createElement("BANKREF")
                                            oNode.nodeTypedValue = (oPayment.StatusCode)
                                            oNodeStatement.appendChild(oNode)
                                        Else
                                            oNode = oMyDom.createElement("BANKREF")
                                            oNode.nodeTypedValue = (cY.StatusCode)
                                            oNodeStatement.appendChild(oNode)
                                        End If

                                        'CCYRATE
                                        If Not IsEqualAmount(oPayment.MON_AccountExchRate, 0) Then
                                            oNode = oMyDom.createElement("CCYRATE")
                                            oNode.nodeTypedValue = (oPayment.MON_AccountExchRate)
                                            oNodeStatement.appendChild(oNode)
                                        End If

                                        'AmtLocal (convert if necessary)
                                        If Not IsEqualAmount(cY.MON_AccountAmount, 0) Then
                                            oNode = oMyDom.createElement("AMTLOCAL")
                                            oNode.nodeTypedValue = (ConvertFromAmountToString(cY.MON_AccountAmount, vbNullString, "."))
                                            oNodeStatement.appendChild(oNode)
                                        Else
                                            If oPayment.PayType <> "I" Then
                                                oNode = oMyDom.createElement("AMTLOCAL")
                                                oNode.nodeTypedValue = (ConvertFromAmountToString(cY.MON_InvoiceAmount, vbNullString, "."))
                                                oNodeStatement.appendChild(oNode)
                                            End If
                                        End If

                                        'Statemend NO
                                        oNode = oMyDom.createElement("STATEMENTNO")
                                        oNode.nodeTypedValue = Mid(cY.REF_Own, InStr(1, cY.REF_Own, "&") + 1)
                                        oNodeStatement.appendChild(oNode)


                                    Next cY

                                    ' The payment is marked only after all its invoices have been
                                    ' written, so an exception part way through leaves it
                                    ' unmarked.
                                    oPayment.Exported = True

                                End If
                            Next oPayment
                        End If
                    Next oBatch
                End If
            Next oBabelFile

            ' item(1) is the root element (see the declaration insert above). Nothing is saved
            ' when no payment was selected, and the function then returns True with no file
            ' written.
            If oMyDom.childNodes.item(1).hasChildNodes Then
                oMyDom.save(sFilenameOut)

                ' Validate XML export file
                oMyDom = Nothing
                ' The saved file is reloaded into a fresh document, so validation checks what was
                ' actually written rather than the in-memory tree.
                oMyDom = New MSXML2.DOMDocument40Class
                ' Synchronous loading ensures parseError is final when it is read just after load.
                oMyDom.async = False

                xmlFil = New MSXML2.XMLSchemaCache40Class
                ' Registers the schema file from the application's directory in a schema cache.
                ' Assigning the cache to schemas makes load validate the document against it.
                xmlFil.add("http://www.w3.org/2001/XMLSchema", My.Application.Info.DirectoryPath & "\ins2000export.xsd")
                oMyDom.schemas = xmlFil
                oMyDom.load(sFilenameOut)
                ' A non-zero error code counts as True under Option Strict Off. The message is
                ' shown, the invalid file is deleted and False is returned.
                If oMyDom.parseError.errorCode Then
                    MsgBox(oMyDom.parseError.errorCode & " " & oMyDom.parseError.reason)
                    oFs.DeleteFile(sFilenameOut)
                    bReturnValue = False
                Else
                    bReturnValue = True
                End If
            End If
            oNodeExportRoot = Nothing


            If bSEQNOTotalIsUpdated Then
                ' update nSeqNoTotal for Exported (status >=2) payments
                oBabelFiles.VB_Profile.FileSetups(1).SeqNoTotal = nTotalNumberOfTransactions

                ' Mark all files as not-transferred
                oBabelFiles.VB_Profile.Status = 2
                oBabelFiles.VB_Profile.FileSetups(1).Status = 1

            End If


            Return bReturnValue

        Catch ex As Exception

            ' The wrapped exception carries the function name, the original message, the payment
            ' being handled when the failure happened (Nothing if no payment had been reached) and
            ' the output file name.
            Throw New Payment.PaymentException("Function: WriteeGlobal" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

        End Try
    End Function


End Module
