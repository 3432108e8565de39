' Builds one UTF-8 XML bank file from a collection of imported payment files, saves it, then
' reloads it against an XSD and deletes it if validation fails. The tree is a BankFile root
' holding one bankfile element per input file with at least one selected payment, a bankbatch per
' selected batch, a bankpayment per selected payment and a specification per invoice. Count and
' sum elements are added empty before their children and are filled in once the inner loops have
' totalled them. A running payment sequence number is read from the profile of the first exported
' file, stamped on each payment and written back to the collection's profile at the end. Option
' Compare Text makes every string comparison below case-insensitive, including the account, client
' number and date checks.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting
Imports System.Xml
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module WriteSpecificERP
	
	''' <summary>
	''' Returns True when it finishes, including when no payment was selected and so no file was
	''' written. When bMultiFiles is False every payment is exported. Otherwise a payment is
	''' selected only if its I_Account matches sI_Account, or sI_Account is empty. A payment with a
	''' client number must also match sClientNo, while a payment with no client number passes. Any
	''' failure, including a failed schema validation, is rethrown as a PaymentException.
	''' </summary>
	Public Function WriteMellaRio_XML(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String) As Boolean
		' For å lage én XML-fil
		' *******************************************
		
		Dim oDomdoc As New MSXML2.DOMDocument40
		' Holds the xml declaration, which is placed in front of the root so that the root ends up
		' at childNodes index 1.
		Dim oPI As MSXML2.IXMLDOMProcessingInstruction
		' Holds the schema used only in the validation pass after the file has been saved.
		Dim oSchemaCache As MSXML2.XMLSchemaCache40
		Dim oDomdoc2 As New MSXML2.DOMDocument40 'XML
		' oNewNode is a scratch variable reused for every leaf element. oNewNode1 to oNewNode4
		' keep the current bankfile, bankbatch, bankpayment and specification parents.
		Dim oNewNode As MSXML2.IXMLDOMElement, oNewNode1 As MSXML2.IXMLDOMElement
		Dim oNewNode2 As MSXML2.IXMLDOMElement, oNewNode3 As MSXML2.IXMLDOMElement
		Dim oNewNode4 As MSXML2.IXMLDOMElement
		' oXNode is used only to fill in the placeholder count and sum elements after their loops
		' finish.
		Dim oElementsToSave As MSXML2.IXMLDOMNode, oXNode As MSXML2.IXMLDOMElement
		Dim fs As Scripting.FileSystemObject
		Dim bFileStart As Boolean, bBatchStart As Boolean, bContent As Boolean
		Dim bFirstRecord As Boolean
		' Set from the account lookup and keeps its last value when no matching account is found.
		Dim sGLAccount As String
		' Sum of invoice amounts for the current bankbatch only. It is reset for each batch.
		Dim dBatchSum As Double
		Dim sErrorString As String
		Dim oBabelFile As BabelFile
		Dim oBatch As Batch
		Dim oPayment As Payment
		Dim oInvoice As Invoice
		Dim oFreetext As Freetext
		Dim oFileSetup As FileSetup
		Dim oClient As Client
		Dim oaccount As Account
        ' Sum of invoice amounts across all batches of the current bankfile. It is reset for each
        ' exported input file.
        Dim dTotalAmount As Double
        Dim iBatchCounter As Double
        Dim iPaymentCounter As Double
        Dim iSpecCounter As Double
        ' Payments in the current bankfile, built by adding each batch's iPaymentCounter once that
        ' batch is done.
        Dim iTransactionCounter As Double
        Dim bExportoBabel As Boolean
		Dim bExportThisBatch As Boolean
		Dim bExportThisPayment As Boolean
		' Next bankpayment_id. It is seeded once per call and keeps counting across all bankfiles,
		' so ids never restart within one output file.
		Dim iSeqNoTotal As Integer
        ' Ensures the sequence is seeded from the first exported file only, and signals at the end
        ' that the profile must be updated.
        Dim bUpdateSeqNoTotal As Boolean
        ' Caches the last I_Account found in the profile, so consecutive payments on the same
        ' account skip the nested lookup. It is shared across batches and files.
        Dim sOldI_Account As String
        Dim bAccountFound As Boolean
        Dim sMessage As String

        Try

            bFileStart = False
            bBatchStart = False
            bContent = False
            bFirstRecord = True
            sOldI_Account = ""
            bUpdateSeqNoTotal = False

            'Setting XML-file `s properties
            oDomdoc.preserveWhiteSpace = True
            ' The document is built synchronously in memory.
            oDomdoc.async = False

            'Create the root node
            oNewNode = oDomdoc.createNode(MSXML2.tagDOMNodeType.NODE_ELEMENT, "BankFile", "")
            oNewNode.setAttribute("xmlns:welvafen", "http://tempuri.org/Bankfile_WelvaFen.xsd")
            oDomdoc.documentElement = oNewNode
            oNewNode = Nothing
            ' Inserting before childNodes.Item(0), the root, puts the declaration first. The later
            ' content check therefore reads index 1.
            oPI = oDomdoc.createProcessingInstruction("xml", " version='1.0' encoding='utf-8'")
            oDomdoc.insertBefore(oPI, oDomdoc.childNodes.Item(0))

            'Let´s start MY part
            'Add nodes from source schema

            iSpecCounter = 0
            iBatchCounter = 0
            iPaymentCounter = 0
            dTotalAmount = 0
            dBatchSum = 0

            For Each oBabelFile In oBabelFiles

                ' The pre-scan below uses the same selection rule as the batch and payment loops.
                ' It stops at the first selected payment, so an input file with nothing to export
                ' adds no bankfile element at all.
                bExportoBabel = False 'Added 15.04.05, Don´t export if no payments are to be exported

                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If Not bMultiFiles Then
                            bExportoBabel = True
                        Else
                            ' The Or makes an empty sI_Account match every account. Option Compare
                            ' Text makes the match ignore case.
                            If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        'returns true if both are empty, or equal
                                        bExportoBabel = True
                                    End If
                                Else
                                    bExportoBabel = True
                                End If
                            End If
                        End If
                        ' Two Exit For steps are needed to leave both the payment loop and the
                        ' batch loop once one hit is found.
                        If bExportoBabel Then Exit For
                    Next oPayment
                    If bExportoBabel Then Exit For
                Next oBatch

                If bExportoBabel Then

                    If Not bUpdateSeqNoTotal Then 
                        ' The starting sequence comes from FileSetups.Item(1) of the first
                        ' exported file's profile. Later files keep counting from where the
                        ' previous one stopped, without re-reading.
                        iSeqNoTotal = oBabelFile.VB_Profile.FileSetups.Item(1).SeqNoTotal
                        bUpdateSeqNoTotal = True 
                    End If

                    ' This element is attached to the root before it is filled, so the
                    ' selectSingleNode calls further down operate on live nodes.
                    oElementsToSave = oDomdoc.createNode(MSXML2.tagDOMNodeType.NODE_ELEMENT, "bankfile", "")
                    oDomdoc.documentElement.appendChild(oElementsToSave)
                    oNewNode1 = CType(oElementsToSave, MSXML2.IXMLDOMElement)

                    iBatchCounter = 0
                    iPaymentCounter = 0
                    iTransactionCounter = 0
                    dTotalAmount = 0
                    dBatchSum = 0

                    ' iSpecCounter only counts exported input files. Nothing in this function
                    ' reads it.
                    iSpecCounter = iSpecCounter + 1

                    oNewNode = oDomdoc.createElement("bankfile_id")
                    ' CREMUL input is identified by its EDI message number, and every other format
                    ' by File_id.
                    If oBabelFile.ImportFormat = BabelFiles.FileType.CREMUL Then
                        oNewNode.nodeTypedValue = Trim$(oBabelFile.EDI_MessageNo)
                    Else
                        oNewNode.nodeTypedValue = Trim$(oBabelFile.File_id)
                    End If
                    oNewNode1.appendChild((oNewNode))

                    oNewNode = oDomdoc.createElement("filename")
                    oNewNode.nodeTypedValue = oBabelFile.FilenameIn
                    oNewNode1.appendChild((oNewNode))

                    oNewNode = oDomdoc.createElement("added")
                    ' The timestamp is local time, formatted as date, "T", time, then a fixed
                    ' seven-digit fraction and a constant +01:00 offset. The same pattern is
                    ' repeated for batches and payments.
                    oNewNode.nodeTypedValue = VB6.Format(Now, "YYYY-MM-DD") & "T" & VB6.Format(Now, "HH:MM:SS") & ".0000000+01:00"
                    oNewNode1.appendChild((oNewNode))


                    oNewNode = oDomdoc.createElement("addedby")
                    oNewNode.nodeTypedValue = "PelnoVik"
                    oNewNode1.appendChild((oNewNode))

                    ' The three elements below are empty placeholders. Their values are set after
                    ' the batch loop, from the counters and sums gathered there.
                    oNewNode = oDomdoc.createElement("transactioncount")
                    oNewNode1.appendChild((oNewNode))

                    oNewNode = oDomdoc.createElement("batchcount")
                    oNewNode1.appendChild((oNewNode))

                    oNewNode = oDomdoc.createElement("sum")
                    oNewNode1.appendChild((oNewNode))

                    For Each oBatch In oBabelFile.Batches
                        ' This scan does not stop early. It only decides whether the batch gets a
                        ' bankbatch element, and the payment loop below filters payments one at a
                        ' time again.
                        bExportThisBatch = False
                        For Each oPayment In oBatch.Payments
                            If Not bMultiFiles Then
                                bExportThisBatch = True
                            Else
                                If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            'returns true if both are empty, or equal
                                            bExportThisBatch = True
                                        End If
                                    Else
                                        bExportThisBatch = True
                                    End If
                                End If
                            End If
                        Next oPayment
                        If bExportThisBatch Then
                            'Create the bankbatch node
                            oNewNode = oDomdoc.createElement("bankbatch")
                            oNewNode1.appendChild((oNewNode))
                            oNewNode2 = CType(oNewNode, MSXML2.IXMLDOMElement)

                            iBatchCounter = iBatchCounter + 1
                            iPaymentCounter = 0
                            dBatchSum = 0

                            oNewNode = oDomdoc.createElement("bankbatch_id")
                            ' Batch ids are 1, 2, 3 and so on within each bankfile, because
                            ' iBatchCounter is reset for every input file. Str adds a leading
                            ' space for positive numbers, which Trim$ removes.
                            oNewNode.nodeTypedValue = Trim$(Str(iBatchCounter))
                            oNewNode2.appendChild((oNewNode))

                            oNewNode = oDomdoc.createElement("bankaccount")
                            ' The account is taken from the batch's first payment, whether or not
                            ' that payment passes the filter.
                            oNewNode.nodeTypedValue = oBatch.Payments.Item(1).I_Account
                            oNewNode2.appendChild((oNewNode))

                            oNewNode = oDomdoc.createElement("ocr")
                            ' Val turns the pay code into a number, giving 0 for text that does
                            ' not start with digits. Only codes 510 to 517 give true. For example,
                            ' "510" gives true and "518" gives false.
                            If Val(oBatch.Payments.Item(1).PayCode) > 509 And Val(oBatch.Payments.Item(1).PayCode) < 518 Then
                                oNewNode.nodeTypedValue = "true"
                            Else
                                oNewNode.nodeTypedValue = "false"
                            End If
                            oNewNode2.appendChild((oNewNode))

                            oNewNode = oDomdoc.createElement("added")
                            oNewNode.nodeTypedValue = VB6.Format(Now, "YYYY-MM-DD") & "T" & VB6.Format(Now, "HH:MM:SS") & ".0000000+01:00"
                            oNewNode2.appendChild((oNewNode))

                            oNewNode = oDomdoc.createElement("addedby")
                            oNewNode.nodeTypedValue = "PelnoVik"
                            oNewNode2.appendChild((oNewNode))

                            oNewNode = oDomdoc.createElement("transactioncount")
                            oNewNode2.appendChild((oNewNode))

                            oNewNode = oDomdoc.createElement("sum")
                            oNewNode2.appendChild((oNewNode))

                            For Each oPayment In oBatch.Payments
                                bExportThisPayment = False
                                If Not bMultiFiles Then
                                    bExportThisPayment = True
                                Else
                                    If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                'returns true if both are empty, or equal
                                                bExportThisPayment = True
                                            End If
                                        Else
                                            bExportThisPayment = True
                                        End If
                                    End If
                                End If
                                If bExportThisPayment Then
                                    ' The error text is built before the payment is written. It
                                    ' feeds no element here.
                                    sErrorString = CreateStandardErrorText(oPayment, Nothing)
                                    oNewNode = oDomdoc.createElement("bankpayment")
                                    oNewNode2.appendChild((oNewNode))
                                    oNewNode3 = CType(oNewNode, MSXML2.IXMLDOMElement)

                                    iPaymentCounter = iPaymentCounter + 1
                                    ' The same invoice amount is added to both the file total and
                                    ' the batch total, so each bankfile sum equals the total of
                                    ' its batch sums.
                                    dTotalAmount = dTotalAmount + oPayment.MON_InvoiceAmount
                                    dBatchSum = dBatchSum + oPayment.MON_InvoiceAmount

                                    ' To minimize chances for error each payment will be assosiated with a client_no, fetched from Debitaccount
                                    If oPayment.I_Account <> sOldI_Account Then
                                        If oPayment.VB_ProfileInUse Then
                                            bAccountFound = False
                                            ' Find Client and Account
                                            For Each oFileSetup In oBabelFile.VB_Profile.FileSetups
                                                For Each oClient In oFileSetup.Clients
                                                    For Each oaccount In oClient.Accounts

                                                        ' The first matching account wins. The file setups
                                                        ' are searched in order, then the clients, then the
                                                        ' accounts.
                                                        If oPayment.I_Account = oaccount.Account Then
                                                            sGLAccount = Trim$(oaccount.GLAccount)
                                                            sOldI_Account = oPayment.I_Account
                                                            bAccountFound = True
                                                            Exit For
                                                        End If
                                                    Next oaccount
                                                    ' Each enclosing loop checks bAccountFound, because
                                                    ' Exit For only leaves the innermost loop.
                                                    If bAccountFound Then
                                                        Exit For
                                                    End If
                                                Next oClient
                                                If bAccountFound Then Exit For
                                            Next oFileSetup

                                        End If
                                    End If


                                    oNewNode = oDomdoc.createElement("bankpayment_id")
                                    ' The id is written first and then incremented. For example,
                                    ' with a stored SeqNoTotal of 1000 and three selected
                                    ' payments, the ids are 1000, 1001 and 1002, and 1003 is saved
                                    ' back to the profile.
                                    oNewNode.nodeTypedValue = Trim$(Str(iSeqNoTotal))
                                    iSeqNoTotal = iSeqNoTotal + 1
                                    oNewNode3.appendChild((oNewNode))

                                    oNewNode = oDomdoc.createElement("textcode")
                                    oNewNode.nodeTypedValue = oPayment.PayCode.Trim
                                    oNewNode3.appendChild((oNewNode))

                                    oNewNode = oDomdoc.createElement("amount")
                                    ' Amounts are converted with an empty string and "." as the
                                    ' separator arguments. The same conversion is used for every
                                    ' amount and sum in the file.
                                    oNewNode.nodeTypedValue = ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", ".")
                                    oNewNode3.appendChild((oNewNode))

                                    oNewNode = oDomdoc.createElement("currencycode")
                                    oNewNode.nodeTypedValue = oPayment.MON_InvoiceCurrency
                                    oNewNode3.appendChild((oNewNode))

                                    oNewNode = oDomdoc.createElement("originallypaidamount")
                                    oNewNode.nodeTypedValue = ConvertFromAmountToString(oPayment.MON_OriginallyPaidAmount, "", ".")
                                    oNewNode3.appendChild((oNewNode))

                                    oNewNode = oDomdoc.createElement("originallypaidcurrencycode")
                                    oNewNode.nodeTypedValue = oPayment.MON_OriginallyPaidCurrency
                                    oNewNode3.appendChild((oNewNode))

                                    oNewNode = oDomdoc.createElement("charges")
                                    oNewNode.nodeTypedValue = ConvertFromAmountToString(oPayment.MON_ChargesAmount, "", ".")
                                    oNewNode3.appendChild((oNewNode))

                                    ' The dates are YYYYMMDD strings, so comparing them as text
                                    ' follows date order. "20050415" is written, while an empty
                                    ' date or "19900101" itself leaves the element out.
                                    If oPayment.DATE_Value > "19900101" Then
                                        oNewNode = oDomdoc.createElement("valuedate")
                                        oNewNode.nodeTypedValue = VB6.Format(StringToDate(oPayment.DATE_Value), "YYYY-MM-DD") & "T" & "00:00:00" & ".0000000+01:00"
                                        oNewNode3.appendChild((oNewNode))
                                    End If

                                    ' The payment date uses the same rule and the same output
                                    ' format as valuedate, with the time always set to midnight.
                                    If oPayment.DATE_Payment > "19900101" Then
                                        oNewNode = oDomdoc.createElement("postdate")
                                        oNewNode.nodeTypedValue = VB6.Format(StringToDate(oPayment.DATE_Payment), "YYYY-MM-DD") & "T" & "00:00:00" & ".0000000+01:00"
                                        oNewNode3.appendChild((oNewNode))
                                    End If

                                    If Not EmptyString(oPayment.REF_Bank1) Then
                                        oNewNode = oDomdoc.createElement("bankref")
                                        oNewNode.nodeTypedValue = oPayment.REF_Bank1
                                        oNewNode3.appendChild((oNewNode))
                                    End If

                                    If Not EmptyString(oPayment.REF_Bank2) Then
                                        oNewNode = oDomdoc.createElement("archiveref")
                                        oNewNode.nodeTypedValue = oPayment.REF_Bank2
                                        oNewNode3.appendChild((oNewNode))
                                    End If

                                    If Not EmptyString(oPayment.E_Name) Then
                                        oNewNode = oDomdoc.createElement("payername")
                                        oNewNode.nodeTypedValue = oPayment.E_Name
                                        oNewNode3.appendChild((oNewNode))
                                    End If

                                    If Not EmptyString(oPayment.E_Adr1) Then
                                        oNewNode = oDomdoc.createElement("payeraddress1")
                                        oNewNode.nodeTypedValue = oPayment.E_Adr1
                                        oNewNode3.appendChild((oNewNode))
                                    End If

                                    ' Adr3 is used for payeraddress2 only when Adr2 is empty, so
                                    ' at most one of them is written.
                                    If Not EmptyString(oPayment.E_Adr2) Then
                                        oNewNode = oDomdoc.createElement("payeraddress2")
                                        oNewNode.nodeTypedValue = oPayment.E_Adr2
                                        oNewNode3.appendChild((oNewNode))
                                    ElseIf Not EmptyString(oPayment.E_Adr3) Then
                                        oNewNode = oDomdoc.createElement("payeraddress2")
                                        oNewNode.nodeTypedValue = oPayment.E_Adr3
                                        oNewNode3.appendChild((oNewNode))
                                    End If

                                    If Not EmptyString(oPayment.E_Zip) Then
                                        oNewNode = oDomdoc.createElement("payerzip")
                                        oNewNode.nodeTypedValue = oPayment.E_Zip
                                        oNewNode3.appendChild((oNewNode))
                                    End If

                                    If Not EmptyString(oPayment.E_City) Then
                                        oNewNode = oDomdoc.createElement("payerplace")
                                        oNewNode.nodeTypedValue = Trim$(oPayment.E_City)
                                        oNewNode3.appendChild((oNewNode))
                                    End If

                                    ' A payer account is written only when its trimmed length is
                                    ' 11 and its fifth character is not 9. For example,
                                    ' "12349012345" is left out. The value written is the
                                    ' original, untrimmed one.
                                    If Len(Trim$(oPayment.E_Account)) = 11 Then
                                        ' With Option Strict Off, the one-character string is
                                        ' converted to a number before it is compared with 9.
                                        If Not Mid$(Trim$(oPayment.E_Account), 5, 1) = 9 Then
                                            oNewNode = oDomdoc.createElement("payerbankaccount")
                                            oNewNode.nodeTypedValue = oPayment.E_Account
                                            oNewNode3.appendChild((oNewNode))
                                        End If
                                    End If

                                    'Store the Freetext, from invoice level, in sMessage
                                    sMessage = ""
                                    For Each oInvoice In oPayment.Invoices
                                        For Each oFreetext In oInvoice.Freetexts
                                            sMessage = sMessage & oFreetext.Text
                                        Next oFreetext
                                    Next oInvoice

                                    If Not EmptyString(sMessage) Then
                                        oNewNode = oDomdoc.createElement("payermessage")
                                        oNewNode.nodeTypedValue = Trim$(sMessage)
                                        oNewNode3.appendChild((oNewNode))
                                    End If

                                    ' Each invoice becomes a specification, even when the payment
                                    ' has only one invoice.
                                    For Each oInvoice In oPayment.Invoices

                                        oNewNode = oDomdoc.createElement("specification")
                                        oNewNode3.appendChild((oNewNode))
                                        oNewNode4 = CType(oNewNode, MSXML2.IXMLDOMElement)

                                        oNewNode = oDomdoc.createElement("amountdetail")
                                        oNewNode.nodeTypedValue = ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ".")
                                        oNewNode4.appendChild((oNewNode))

                                        oNewNode = oDomdoc.createElement("KID")
                                        oNewNode.nodeTypedValue = oInvoice.Unique_Id.Trim
                                        oNewNode4.appendChild((oNewNode))

                                        oNewNode = oDomdoc.createElement("invoiceno")
                                        ' A missing invoice number gives an empty invoiceno
                                        ' element rather than leaving it out.
                                        If oInvoice.InvoiceNo Is Nothing Then
                                            oNewNode.nodeTypedValue = ""
                                        Else
                                            oNewNode.nodeTypedValue = oInvoice.InvoiceNo.Trim
                                        End If
                                        oNewNode4.appendChild((oNewNode))

                                        sMessage = String.Empty

                                        oNewNode = oDomdoc.createElement("text")

                                        ' Unlike payermessage, the per-invoice text is not
                                        ' trimmed, and the element is written even when it is
                                        ' empty.
                                        For Each oFreetext In oInvoice.Freetexts
                                            sMessage = sMessage & oFreetext.Text
                                        Next oFreetext
                                        oNewNode.nodeTypedValue = sMessage
                                        oNewNode4.appendChild((oNewNode))

                                    Next oInvoice

                                    oNewNode = oDomdoc.createElement("added")
                                    oNewNode.nodeTypedValue = VB6.Format(Now, "YYYY-MM-DD") & "T" & VB6.Format(Now, "HH:MM:SS") & ".0000000+01:00"
                                    oNewNode3.appendChild((oNewNode))

                                    oNewNode = oDomdoc.createElement("addedby")
                                    oNewNode.nodeTypedValue = "PelnoVik"
                                    oNewNode3.appendChild((oNewNode))

                                    ' The payment is flagged as exported as soon as its XML is
                                    ' built. A later validation failure does not undo the flag.
                                    oPayment.Exported = True

                                End If
                            Next oPayment 'payment

                            ' Only batches that get a bankbatch element add to the file's
                            ' transaction count.
                            iTransactionCounter = iTransactionCounter + iPaymentCounter

                            ' Update the bankbatch_part
                            oXNode = CType(oNewNode2.selectSingleNode("child::*[name()='transactioncount']"), MSXML2.IXMLDOMElement)
                            oXNode.nodeTypedValue = Trim$(Str(iPaymentCounter))
                            oXNode = CType(oNewNode2.selectSingleNode("child::*[name()='sum']"), MSXML2.IXMLDOMElement)
                            oXNode.nodeTypedValue = ConvertFromAmountToString(dBatchSum, "", ".")

                        End If 'export this batch

                    Next oBatch 'batch

                    ' Update the bankfile_part
                    oXNode = CType(oNewNode1.selectSingleNode("child::*[name()='transactioncount']"), MSXML2.IXMLDOMElement)
                    ' The bankfile placeholders are filled the same way. The transactioncount
                    ' elements of the nested bankbatch elements are grandchildren, so this lookup
                    ' does not match them.
                    oXNode.nodeTypedValue = Trim$(Str(iTransactionCounter))
                    oXNode = CType(oNewNode1.selectSingleNode("child::*[name()='batchcount']"), MSXML2.IXMLDOMElement)
                    oXNode.nodeTypedValue = Trim$(Str(iBatchCounter))
                    oXNode = CType(oNewNode1.selectSingleNode("child::*[name()='sum']"), MSXML2.IXMLDOMElement)
                    oXNode.nodeTypedValue = ConvertFromAmountToString(dTotalAmount, "", ".")

                End If 'bExportBabel

            Next oBabelFile 'File

            ' Only save XML-file if we have XML content
            If CBool(oDomdoc.childNodes.Item(1).hasChildNodes) Then

                'Save to file 
                oDomdoc.save((sFilenameOut))
                ' The in-memory document is dropped, so the validation below checks the file
                ' exactly as it was written to disk.
                oDomdoc = Nothing

                ' Validation

                oDomdoc = New MSXML2.DOMDocument40Class
                'Now let´s set some properties of the DomDoc object
                oDomdoc.async = False
                oSchemaCache = New MSXML2.XMLSchemaCache40Class

                ' The schema is read from the Mapping folder under the application directory. It
                ' is registered in the cache under the given namespace URI.
                oSchemaCache.add("http://tempuri.org/Bankfile.xsd", My.Application.Info.DirectoryPath & "\Mapping\WelvaFen_Incoming.xsd")
                oDomdoc.schemas = oSchemaCache
                ' Loading with schemas attached makes parsing fail on schema violations, as well
                ' as on malformed XML. The result is then read from parseError.
                oDomdoc.load((sFilenameOut))

                'If an error occured within validation, presents it
                If oDomdoc.parseError.errorCode <> 0 Then
                    ' On a validation error the message is shown, the file deleted and an
                    ' exception raised.
                    MsgBox(CStr(oDomdoc.parseError.errorCode) & " " & oDomdoc.parseError.reason)
                    ' Delete the XML-file, ends up as empty
                    fs = New Scripting.FileSystemObject
                    ' Force is False, so the delete does not override a read-only file.
                    fs.DeleteFile((sFilenameOut), False)
                    bFileStart = False
                    ' This exception goes straight to the Catch below, which wraps it in a
                    ' PaymentException. Because of that, the sequence write-back further down is
                    ' skipped.
                    Throw New Exception("XML validation failed: " & CStr(oDomdoc.parseError.errorCode) & " " & oDomdoc.parseError.reason)
                Else
                    bFileStart = True
                End If

            End If

            oPI = Nothing

            If bUpdateSeqNoTotal Then
                ' This only runs when at least one file was exported. It does not run when validation
                ' failed, since that raises an exception before this point.
                oBabelFiles.VB_Profile.FileSetups(1).SeqNoTotal = iSeqNoTotal
                oBabelFiles.VB_Profile.Status = 2
                oBabelFiles.VB_Profile.FileSetups(1).Status = 1
            End If

            WriteMellaRio_XML = True

        Catch ex As Exception

            If Not fs Is Nothing Then
                fs = Nothing
            End If

            ' The wrapped exception carries the payment last assigned by any loop, which may be
            ' Nothing or may not be the payment that failed, together with the output file name.
            Throw New valdeNia.Payment.PaymentException("Function: WriteMellaRio_XML" & vbNewLine & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            If Not fs Is Nothing Then
                fs = Nothing
            End If

        End Try

    End Function
	
End Module
