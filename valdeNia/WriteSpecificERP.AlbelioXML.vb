' Writes the payments of the imported bank files into one XML document. The document has a
' BankFile root, one bankfile element for each input file that holds a matching payment, one
' bankbatch for each batch with a match, and one bankpayment for each invoice of a matching
' payment. Every payment matches when bMultiFiles is False. Otherwise a payment matches when its
' I_Account equals sI_Account and its client number is empty or equals sClientNo. Counts and sums
' go into placeholder elements once their children are written. The saved file is then reloaded
' against Bankfile.xsd, and on a parse error it is deleted and this run's Exported flags are
' undone.
Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.DB
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module WriteSpecificERP

    ''' <summary>
    ''' Returns True when nothing matched or when the saved file parsed without error, and False
    ''' only after a failed reload. All other failures leave through the Catch as a
    ''' PaymentException. sI_Account is ByRef and may be reassigned in the invoice loop, so the
    ''' caller's variable can change.
    ''' </summary>
    Public Function WriteAlbelio_XML(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String) As Boolean

        Dim iFile As Double
        Dim oFs As Scripting.FileSystemObject
        Dim iBatch As Double
        Dim iPayment As Double
        Dim iTotalNoOfPayments As Double
        Dim nTotalAmount As Double
        Dim nAmountInBatch As Double
        Dim bFoundInBatch As Boolean
        Dim bFoundInFile As Boolean
        Dim bBatchIsOK As Boolean
        Dim sOldI_Account As String
        Dim sGLAccount As String
        ' Declared as String but used as a flag: with Option Strict Off the Boolean assignments
        ' are stored as text and converted back when tested in If.
        Dim bProfileInUse As String
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment = Nothing
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim oFileSetup As FileSetup
        Dim oClient As Client
        Dim oAccount As Account
        Dim sFreetext As String
        Dim bFoundClientInPayment As Boolean

        Dim oXMLDoc_Base As New MSXML2.DOMDocument40Class
        Dim oXMLDoc_SchemaCache As MSXML2.XMLSchemaCache40
        ' Builds the output. After saving it is replaced by a fresh document that is used only to
        ' reload and check the file.
        Dim oXMLDoc As New MSXML2.DOMDocument40Class
        Dim oXMLDOMPI As MSXML2.IXMLDOMProcessingInstruction
        Dim oNodeNode As MSXML2.IXMLDOMNode
        Dim oBaseNode As MSXML2.IXMLDOMElement
        Dim oBaseNode_File As MSXML2.IXMLDOMElement ' Hver fil
        Dim oBaseNode_Batch As MSXML2.IXMLDOMElement ' Hver batch (Statement)
        Dim oBaseNode_Payment As MSXML2.IXMLDOMElement 'Each Payment/Invoice
        Dim oNode As MSXML2.IXMLDOMElement
        Dim bOK As Boolean
        Dim bFound As Boolean
        ' Running id for bankpayment elements. It is seeded once, carries on across all bankfile
        ' elements and is stored back in the profile's SeqNoTotal at the end.
        Dim iPelnovikID As Integer
        Dim bSeqNoTotalSet As Boolean
        ' Holds only payments whose Exported flag was False before this run, so a failed check
        ' resets exactly those and leaves payments from earlier exports marked.
        Dim lstNewlyExported As New System.Collections.Generic.List(Of Payment)


        Try

            ' With no matching payment there is no file to validate, and the export stands.
            bOK = True

            bFound = False
            bFoundInFile = False
            bBatchIsOK = True
            sOldI_Account = ""
            bSeqNoTotalSet = False

            '18.10.2016 - changed the way the XMLWriter works, because of automatic indentation
            oXMLDoc.preserveWhiteSpace = True
            '-----------------

            oXMLDoc.async = False

            ' The root gets no namespace URI. The xmlns:albelio attribute only declares a prefix,
            ' and no element written here uses that prefix.
            oBaseNode = oXMLDoc.createNode(MSXML2.tagDOMNodeType.NODE_ELEMENT, "BankFile", "")

            oBaseNode.setAttribute("xmlns:albelio", "http://tempuri.org/Bankfile.xsd")
            ' ----- II ----

            ' Our node will be a base node;
            oXMLDoc.documentElement = oBaseNode
            ' Dropping the local reference does not detach the element, because the document keeps
            ' it as documentElement.
            oBaseNode = Nothing

            ' Inserted before child 0, the declaration becomes childNodes(0) and the root moves to
            ' childNodes(1), which the hasChildNodes test after the loops depends on.
            oXMLDOMPI = oXMLDoc.createProcessingInstruction("xml", " version='1.0' encoding='utf-8'")
            oXMLDoc.insertBefore(oXMLDOMPI, oXMLDoc.childNodes.Item(0))

            iFile = 0
            iBatch = 0
            iPayment = 0
            nTotalAmount = 0
            nAmountInBatch = 0

            ' First pass for each file: a scan of its payments decides whether the file gets a
            ' bankfile element at all, so files without a matching payment leave no empty element.
            For Each oBabelFile In oBabelFiles

                bFoundInFile = False

                For Each oBatch In oBabelFile.Batches
                    'An EDI-file could in theory have payments to more than 99 accounts...
                    For Each oPayment In oBatch.Payments
                        ' ----- IV ---- Treat only those payments that have the correct IDENT
                        If Not bMultiFiles Then
                            bFoundInFile = True
                        Else
                            ' Option Compare Text makes this test and the client number test
                            ' case-insensitive. A payment with no client number matches on the
                            ' account alone.
                            If oPayment.I_Account = sI_Account Then
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bFoundInFile = True
                                    End If
                                Else
                                    bFoundInFile = True
                                End If
                            End If
                        End If
                        ' Only the presence of a match matters here, so the scan stops at the
                        ' first one, and the batch loop below stops as well.
                        If bFoundInFile Then
                            Exit For
                        End If
                    Next oPayment
                    If bFoundInFile Then
                        Exit For
                    End If
                Next oBatch

                If bFoundInFile Then

                    If Not bSeqNoTotalSet Then
                        ' FileSetups is indexed from 1. The seed is read only from the first
                        ' matched file's profile; later files continue from the running value.
                        iPelnovikID = CInt(oBabelFile.VB_Profile.FileSetups(1).SeqNoTotal)
                        bSeqNoTotalSet = True
                    End If

                    oNodeNode = oXMLDoc.createNode(MSXML2.tagDOMNodeType.NODE_ELEMENT, "bankfile", "")

                    'Append the new node to the bottom of the nodes
                    oXMLDoc.documentElement.appendChild(oNodeNode)
                    ' Holds the current bankfile so later selectSingleNode calls can fill its
                    ' totals.
                    oBaseNode_File = oNodeNode

                    ' ----- CALC Batch-total
                    ' ----- VIII ----

                    iBatch = 0
                    ' Counters restart for each bankfile element. Only iFile and iPelnovikID run
                    ' across files.
                    iPayment = 0
                    ' Counts invoice lines across all batches of this file, for the file-level
                    ' transactioncount.
                    iTotalNoOfPayments = 0
                    nTotalAmount = 0
                    nAmountInBatch = 0

                    ' iFile counts bankfile elements but is not written to the output.
                    iFile = iFile + 1

                    'bbid
                    oNode = oXMLDoc.createElement("bankfile_id")
                    ' CREMUL input takes its EDI message number as the file id, and every other
                    ' format takes File_id.
                    If oBabelFile.ImportFormat = BabelFiles.FileType.CREMUL Then
                        oNode.nodeTypedValue = Trim(oBabelFile.EDI_MessageNo)
                    Else
                        oNode.nodeTypedValue = Trim(oBabelFile.File_id)
                    End If
                    oBaseNode_File.appendChild(oNode)

                    'filename
                    oNode = oXMLDoc.createElement("filename")
                    oNode.nodeTypedValue = oBabelFile.FilenameIn
                    oBaseNode_File.appendChild(oNode)

                    'added
                    oNode = oXMLDoc.createElement("added")
                    ' Built from local time with a fixed +01:00 offset and zero fractions,
                    ' whatever the machine's time zone. In VB6 Format, MM directly after HH means
                    ' minutes.
                    oNode.nodeTypedValue = VB6.Format(Now, "YYYY-MM-DD") & "T" & VB6.Format(Now, "HH:MM:SS") & ".0000000+01:00"
                    oBaseNode_File.appendChild(oNode)

                    'addedby
                    oNode = oXMLDoc.createElement("addedby")
                    oNode.nodeTypedValue = "PelnoVik"
                    oBaseNode_File.appendChild(oNode)

                    'transactioncount
                    oNode = oXMLDoc.createElement("transactioncount")
                    ' Empty placeholders. They are filled after every batch of this file is
                    ' written, which keeps them ahead of the bankbatch elements in document order.
                    oBaseNode_File.appendChild(oNode)

                    'batchcount
                    oNode = oXMLDoc.createElement("batchcount")
                    oBaseNode_File.appendChild(oNode)

                    'sum
                    oNode = oXMLDoc.createElement("sum")
                    oBaseNode_File.appendChild(oNode)

                    ' Second pass: the same match test is repeated per batch, so only batches
                    ' holding at least one matching payment get a bankbatch element.
                    For Each oBatch In oBabelFile.Batches

                        ' Reset for each batch; otherwise a batch following a matched one would
                        ' also be written.
                        bFoundInBatch = False

                        'An EDI-file could in theory have payments to more than 99 accounts...
                        For Each oPayment In oBatch.Payments
                            ' ----- IV ---- Treat only those payments that have the correct IDENT
                            If Not bMultiFiles Then
                                bFoundInBatch = True
                            Else
                                If oPayment.I_Account = sI_Account Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bFoundInBatch = True
                                        End If
                                    Else
                                        bFoundInBatch = True
                                    End If
                                End If
                            End If
                        Next oPayment

                        If bFoundInBatch Then

                            ' The batch number restarts at 1 in each bankfile and counts only
                            ' written batches.
                            oNode = oXMLDoc.createElement("bankbatch")
                            oBaseNode_File.appendChild(oNode)
                            oBaseNode_Batch = oNode
                            iBatch = iBatch + 1

                            ' ----- CALC Payment-total
                            ' ----- VI ----
                            iPayment = 0
                            nAmountInBatch = 0

                            'bbid
                            oNode = oXMLDoc.createElement("bankbatch_id")
                            ' Str puts a leading space before a non-negative number, for example
                            ' Str(3) gives " 3", which Trim turns into "3".
                            oNode.nodeTypedValue = Trim(Str(iBatch))
                            oBaseNode_Batch.appendChild(oNode)

                            'bankaccount
                            oNode = oXMLDoc.createElement("bankaccount")
                            ' Account and OCR flag come from the batch's first payment, Item(1),
                            ' even when that payment is not one of the matched ones.
                            oNode.nodeTypedValue = oBatch.Payments.Item(1).I_Account
                            oBaseNode_Batch.appendChild(oNode)

                            oNode = oXMLDoc.createElement("ocr")
                            ' Val reads the leading digits of PayCode, so codes 510 to 517
                            ' inclusive give true. For example 510 gives true and 518 gives false.
                            ' A code with no leading digits reads as 0 and gives false.
                            If Val(oBatch.Payments.Item(1).PayCode) > 509 And Val(oBatch.Payments.Item(1).PayCode) < 518 Then
                                oNode.nodeTypedValue = "true"
                            Else
                                oNode.nodeTypedValue = "false"
                            End If
                            oBaseNode_Batch.appendChild(oNode)

                            'added
                            oNode = oXMLDoc.createElement("added")
                            oNode.nodeTypedValue = VB6.Format(Now, "YYYY-MM-DD") & "T" & VB6.Format(Now, "HH:MM:SS") & ".0000000+01:00"
                            oBaseNode_Batch.appendChild(oNode)

                            'addedby
                            oNode = oXMLDoc.createElement("addedby")
                            oNode.nodeTypedValue = "PelnoVik"
                            oBaseNode_Batch.appendChild(oNode)

                            'transactioncount
                            oNode = oXMLDoc.createElement("transactioncount")
                            oBaseNode_Batch.appendChild(oNode)

                            'sum
                            oNode = oXMLDoc.createElement("sum")
                            oBaseNode_Batch.appendChild(oNode)

                            For Each oPayment In oBatch.Payments
                                ' The match test runs a third time here, per payment, since a
                                ' written batch can still contain payments for other accounts or
                                ' clients.
                                bFoundClientInPayment = False
                                ' ----- IV ---- Treat only those payments that have the correct IDENT
                                If Not bMultiFiles Then
                                    bFoundClientInPayment = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bFoundClientInPayment = True
                                            End If
                                        Else
                                            bFoundClientInPayment = True
                                        End If
                                    End If
                                End If

                                If bFoundClientInPayment Then

                                    ' Each invoice becomes its own bankpayment. A matching payment
                                    ' with no invoices adds no element but is still marked
                                    ' Exported below.
                                    For Each oInvoice In oPayment.Invoices

                                        ' Each invoice line
                                        oNode = oXMLDoc.createElement("bankpayment")
                                        oBaseNode_Batch.appendChild(oNode)
                                        oBaseNode_Payment = oNode
                                        iPayment = iPayment + 1

                                        ' added 29.09.09
                                        nAmountInBatch = nAmountInBatch + oInvoice.MON_InvoiceAmount
                                        nTotalAmount = nTotalAmount + oInvoice.MON_InvoiceAmount

                                        ' The lookup runs only when the account changes from the
                                        ' last one found. sOldI_Account is updated only on a hit,
                                        ' so an account missing from the profile is searched again
                                        ' for every invoice.
                                        If oPayment.I_Account <> sOldI_Account Then
                                            If oPayment.VB_ProfileInUse Then
                                                ' Because sI_Account is ByRef, this reaches the
                                                ' caller. In multi-file mode the payment has already
                                                ' matched on this value, so it stays the same.
                                                sI_Account = oPayment.I_Account

                                                bProfileInUse = False
                                                ' Walks setups, clients and accounts for the first
                                                ' account equal to the payment's account. The three
                                                ' Exit For checks pass the hit outward until all
                                                ' three loops are left.
                                                For Each oFileSetup In oBabelFile.VB_Profile.FileSetups
                                                    For Each oClient In oFileSetup.Clients
                                                        For Each oAccount In oClient.Accounts
                                                            If sI_Account = oAccount.Account Then
                                                                sGLAccount = Trim(oAccount.GLAccount)
                                                                sOldI_Account = oPayment.I_Account
                                                                bProfileInUse = True
                                                                Exit For
                                                            End If
                                                        Next oAccount
                                                        If bProfileInUse Then
                                                            Exit For
                                                        End If
                                                    Next oClient
                                                    If bProfileInUse Then
                                                        Exit For
                                                    End If
                                                Next oFileSetup

                                            End If
                                        End If


                                        'bankpaymentid
                                        oNode = oXMLDoc.createElement("bankpayment_id")
                                        ' Each invoice takes the current id and then the counter
                                        ' advances. A seed of 1000 and three invoices give 1000,
                                        ' 1001 and 1002, and 1003 is stored back.
                                        oNode.nodeTypedValue = Trim(Str(iPelnovikID))
                                        iPelnovikID = iPelnovikID + 1
                                        oBaseNode_Payment.appendChild(oNode)

                                        'KID
                                        If Not EmptyString(Trim(oInvoice.Unique_Id)) Then
                                            oNode = oXMLDoc.createElement("kid")
                                            oNode.nodeTypedValue = Trim(oInvoice.Unique_Id)
                                            oBaseNode_Payment.appendChild(oNode)
                                        End If

                                        'debtcase_id
                                        If Not EmptyString(oInvoice.MATCH_ID) Then
                                            oNode = oXMLDoc.createElement("debtcase_id")
                                            oNode.nodeTypedValue = oInvoice.MATCH_ID
                                            oBaseNode_Payment.appendChild(oNode)
                                        End If

                                        oNode = oXMLDoc.createElement("amount")
                                        oNode.nodeTypedValue = ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ".")
                                        oBaseNode_Payment.appendChild(oNode)

                                        'currencycode
                                        oNode = oXMLDoc.createElement("currencycode")
                                        oNode.nodeTypedValue = oPayment.MON_InvoiceCurrency
                                        oBaseNode_Payment.appendChild(oNode)

                                        'valuedate
                                        If oPayment.DATE_Value > "19900101" Then
                                            oNode = oXMLDoc.createElement("valuedate")
                                            oNode.nodeTypedValue = VB6.Format(StringToDate(oPayment.DATE_Value), "YYYY-MM-DD") & "T00:00:00.0000000+01:00"
                                            oBaseNode_Payment.appendChild(oNode)
                                        End If

                                        'postdate
                                        If oPayment.DATE_Payment > "19900101" Then
                                            oNode = oXMLDoc.createElement("postdate")
                                            oNode.nodeTypedValue = VB6.Format(StringToDate(oPayment.DATE_Payment), "YYYY-MM-DD") & "T00:00:00.0000000+01:00"
                                            oBaseNode_Payment.appendChild(oNode)
                                        End If

                                        'bankref
                                        If Not EmptyString(oPayment.REF_Bank1) Then
                                            oNode = oXMLDoc.createElement("bankref")
                                            oNode.nodeTypedValue = oPayment.REF_Bank1
                                            oBaseNode_Payment.appendChild(oNode)
                                        End If

                                        'archiveref
                                        If Not EmptyString(oPayment.REF_Bank2) Then
                                            oNode = oXMLDoc.createElement("archiveref")
                                            oNode.nodeTypedValue = oPayment.REF_Bank2
                                            oBaseNode_Payment.appendChild(oNode)
                                        End If

                                        If Not EmptyString(oPayment.E_Name) Then
                                            oNode = oXMLDoc.createElement("payername")
                                            oNode.nodeTypedValue = oPayment.E_Name
                                            oBaseNode_Payment.appendChild(oNode)
                                        End If

                                        If Not EmptyString(oPayment.E_Adr1) Then
                                            oNode = oXMLDoc.createElement("payeraddress1")
                                            oNode.nodeTypedValue = oPayment.E_Adr1
                                            oBaseNode_Payment.appendChild(oNode)
                                        End If

                                        ' Only one payeraddress2 is ever written: E_Adr2 when
                                        ' present, otherwise E_Adr3.
                                        If Not EmptyString(oPayment.E_Adr2) Then
                                            oNode = oXMLDoc.createElement("payeraddress2")
                                            oNode.nodeTypedValue = oPayment.E_Adr2
                                            oBaseNode_Payment.appendChild(oNode)
                                        ElseIf Not EmptyString(oPayment.E_Adr3) Then
                                            oNode = oXMLDoc.createElement("payeraddress2")
                                            oNode.nodeTypedValue = oPayment.E_Adr3
                                            oBaseNode_Payment.appendChild(oNode)
                                        End If

                                        If Not EmptyString(oPayment.E_Zip) Then
                                            oNode = oXMLDoc.createElement("payerzip")
                                            oNode.nodeTypedValue = oPayment.E_Zip
                                            oBaseNode_Payment.appendChild(oNode)
                                        End If

                                        If Not EmptyString(oPayment.E_City) Then
                                            oNode = oXMLDoc.createElement("payerplace")
                                            ' Only the city is trimmed before writing, and the
                                            ' other payer fields go out as stored.
                                            oNode.nodeTypedValue = Trim(oPayment.E_City)
                                            oBaseNode_Payment.appendChild(oNode)
                                        End If

                                        ' 30.11.2007 - added sjekk on length of E_Account
                                        If Len(Trim(oPayment.E_Account)) = 11 Then
                                            If CDbl(Mid(Trim(oPayment.E_Account), 5, 1)) <> 9 Then
                                                oNode = oXMLDoc.createElement("payerbankaccount")
                                                oNode.nodeTypedValue = oPayment.E_Account
                                                oBaseNode_Payment.appendChild(oNode)
                                            End If
                                        End If

                                        '18.10.2016 - A small change into the code, because the writer changed
                                        sFreetext = ""
                                        ' The invoice's free-text lines are joined with no
                                        ' separator. Trim then removes spaces only at the two ends
                                        ' of the joined text.
                                        For Each oFreetext In oInvoice.Freetexts
                                            sFreetext = sFreetext & oFreetext.Text
                                        Next oFreetext
                                        'payermessage
                                        If Not EmptyString(sFreetext) Then
                                            oNode = oXMLDoc.createElement("payermessage")
                                            oNode.nodeTypedValue = Trim(sFreetext)
                                            oBaseNode_Payment.appendChild(oNode)
                                        End If

                                        'added
                                        oNode = oXMLDoc.createElement("added")
                                        ' Every bankpayment gets its own call to Now, so its
                                        ' timestamp can differ from the batch and file timestamps.
                                        oNode.nodeTypedValue = VB6.Format(Now, "YYYY-MM-DD") & "T" & VB6.Format(Now, "HH:MM:SS") & ".0000000+01:00"
                                        oBaseNode_Payment.appendChild(oNode)

                                        'addedby
                                        oNode = oXMLDoc.createElement("addedby")
                                        oNode.nodeTypedValue = "PelnoVik"
                                        oBaseNode_Payment.appendChild(oNode)

                                    Next oInvoice

                                    ' The flag is set as soon as the payment's lines are built,
                                    ' before the file is saved or validated. It is cleared again
                                    ' if validation later deletes the file.
                                    If Not oPayment.Exported Then
                                        lstNewlyExported.Add(oPayment)
                                    End If
                                    oPayment.Exported = True
                                End If
                            Next oPayment

                            ' iPayment counts invoice lines, not payments, so a payment with three
                            ' invoices adds 3 to the file's transactioncount.
                            iTotalNoOfPayments = iTotalNoOfPayments + iPayment

                            ' The name() test picks the placeholder created for this batch. It is
                            ' the only child with that name because the payment details sit one
                            ' level lower.
                            oNode = oBaseNode_Batch.selectSingleNode("child::*[name()='transactioncount']")
                            oNode.nodeTypedValue = Trim(Str(iPayment))

                            ' Skrive sum i payment
                            oNode = oBaseNode_Batch.selectSingleNode("child::*[name()='sum']")
                            oNode.nodeTypedValue = ConvertFromAmountToString(nAmountInBatch, "", ".")

                        End If
                    Next oBatch
                    ' ----- Write filetotals , at end of (each) Payment
                    ' ----- X ----
                    'Write file (foot) transaction count
                    oNode = oBaseNode_File.selectSingleNode("child::*[name()='transactioncount']")
                    ' The file totals are written after all its batches, into the placeholders
                    ' created before the first bankbatch.
                    oNode.nodeTypedValue = Trim(Str(iTotalNoOfPayments))

                    'Write file (Batches) Count
                    oNode = oBaseNode_File.selectSingleNode("child::*[name()='batchcount']")
                    oNode.nodeTypedValue = Trim(Str(iBatch))

                    'Write file total amount
                    oNode = oBaseNode_File.selectSingleNode("child::*[name()='sum']")
                    oNode.nodeTypedValue = ConvertFromAmountToString(nTotalAmount, "", ".")

                End If ' bFoundInFile

            Next oBabelFile

            ' childNodes(1) is the root because the declaration sits at index 0. Without any
            ' bankfile element nothing is saved, and bOK keeps its initial True.
            If oXMLDoc.childNodes.Item(1).hasChildNodes() Then

                oXMLDoc.save(sFilenameOut)

                ' The check reloads the saved file from disk into a new document, so what gets
                ' checked is the written file, not the in-memory tree.
                oXMLDoc = Nothing

                ' XML document
                oXMLDoc = New MSXML2.DOMDocument40Class
                oXMLDoc.async = False
                ' Load XML-schema

                'add the schema to the collection
                oXMLDoc_SchemaCache = New MSXML2.XMLSchemaCache40Class
                ' The schema is read from a Mapping folder under the application directory and
                ' keyed by the same URI as the root's xmlns:albelio attribute.
                oXMLDoc_SchemaCache.add("http://tempuri.org/Bankfile.xsd", My.Application.Info.DirectoryPath & "\Mapping\Bankfile.xsd")

                'add the schemacollection to the document
                oXMLDoc.schemas = oXMLDoc_SchemaCache

                ' Read and load the XML
                oXMLDoc.load(sFilenameOut)
                ' Are we OK?
                If oXMLDoc.parseError.errorCode <> 0 Then
                    ' On a parse error the user sees its code and reason, the output file is
                    ' removed and the Exported flags set in this run are reset, so those payments
                    ' can be exported again.
                    MsgBox(oXMLDoc.parseError.errorCode & " " & oXMLDoc.parseError.reason)
                    oFs = New Scripting.FileSystemObject
                    oFs.DeleteFile(sFilenameOut, False)
                    For Each oNewlyExported As Payment In lstNewlyExported
                        oNewlyExported.Exported = False
                    Next oNewlyExported
                    bOK = False
                Else
                    bOK = True
                End If

            End If

            oXMLDOMPI = Nothing

            ' Runs whenever any file matched, also after a failed check, so the ids handed out
            ' stay used. The seed came from the first matched BabelFile's profile, but the result
            ' is stored on oBabelFiles.VB_Profile.
            If bSeqNoTotalSet Then
                oBabelFiles.VB_Profile.FileSetups(1).SeqNoTotal = iPelnovikID
                oBabelFiles.VB_Profile.Status = 2
                oBabelFiles.VB_Profile.FileSetups(1).Status = 1
            End If

        Catch ex As Exception

            ' oPayment is whichever payment the loops last reached, so the exception carries that
            ' payment along with the output file name.
            Throw New Payment.PaymentException("Function: WriteAlbelio_XML" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' oFs is created only on the failed-check path, so on every other path there is
            ' nothing to release.
            If Not oFs Is Nothing Then
                'UPGRADE_NOTE: Object oFs may not be destroyed until it is garbage collected.
                oFs = Nothing
            End If

        End Try

        ' bOK is True unless the reload reported a parse error. An exception never reaches this
        ' line because the Catch rethrows.
        WriteAlbelio_XML = bOK

    End Function

End Module
