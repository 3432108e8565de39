' Turns a set of imported bank files into one XML document of incoming payments, writes it to disk
' and checks it against a schema file in the application's Mapping folder. Each imported file with
' at least one qualifying payment becomes a bankfile element, each batch with such a payment
' becomes a bankbatch, and each qualifying payment becomes a bankpayment with its invoice
' specifications. Count and sum elements are added empty before their children and filled in once
' those children are written. A running payment sequence number is read from the first file's
' profile, incremented per payment and written back to the profile at the end. Option Compare Text
' makes every string comparison below case-insensitive, including the account, client number and
' date checks.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text
Imports valdeNia.BabelFiles
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module WriteSpecificERP
    ''' <summary>
    ''' Returns True when the output was written and passed the schema check, or when no payment
    ''' qualified and no file was created; returns False only when the reloaded file fails to parse
    ''' or validate, after that file is deleted. With bMultiFiles False every payment is exported;
    ''' otherwise a payment qualifies when its I_Account equals sI_Account and its VB_ClientNo is
    ''' either empty or equal to sClientNo. Because sI_Account is ByRef and is reassigned inside the
    ''' loop, the caller sees the last matched account.
    ''' </summary>
    Public Function WriteIns2000_InPayment_DELETE(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String) As Boolean


        Dim fs As Scripting.FileSystemObject
        Dim oBabel As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim oFs As FileSetup
        Dim oClientX As Client
        Dim oAccount As Account

        Dim oBankFileDom As New MSXML2.DOMDocument40
        Dim oMainElement As MSXML2.IXMLDOMElement
        Dim oPI As MSXML2.IXMLDOMProcessingInstruction
        Dim oElement As MSXML2.IXMLDOMElement
        Dim oElement2 As MSXML2.IXMLDOMElement
        Dim oElement3 As MSXML2.IXMLDOMElement
        Dim oElement4 As MSXML2.IXMLDOMElement
        Dim oElement5 As MSXML2.IXMLDOMElement
        Dim oElement6 As MSXML2.IXMLDOMElement
        Dim oElement7 As MSXML2.IXMLDOMElement
        Dim oNode As MSXML2.IXMLDOMNode
        Dim oXMLSchema As MSXML2.XMLSchemaCache40
        Dim oXMLDoc As New MSXML2.DOMDocument40
        ' Per-batch payment count, reset for each bankbatch; nFileNoOfPayments collects these into
        ' the file-level total.
        Dim nNoOfPayments As Double
        Dim nNoOfBatches As Double
        Dim nNoOfFiles As Double
        Dim dFileTotalAmount As Double
        Dim dBatchTotalAmount As Double
        Dim nFileNoOfPayments As Double
        Dim bExportoPayment As Boolean
        Dim bWriteFile As Boolean
        Dim sTxt As String
        Dim bContinue As Boolean
        Dim bFirstAccount As Boolean
        Dim bProfileInUse As Boolean
        Dim sGLAccount As String
        Dim bExportBankFile As Boolean
        ' Next bankpayment_id; it carries on across every file and batch in this call rather than
        ' restarting.
        Dim nSeqNo As Integer
        ' Set once the starting sequence number has been read, so it is read a single time and the
        ' write-back at the end happens only if some file was exported.
        Dim bSeqNoTotal As Boolean
        Dim sOldI_Account As String

        Try

            ' Starts as True so that a run with no qualifying payments, which saves nothing, still
            ' reports success.
            WriteIns2000_InPayment_DELETE = True
            bFirstAccount = False
            bProfileInUse = False
            bWriteFile = True
            sOldI_Account = ""
            bSeqNoTotal = False

            ' NEW MARCH 06, Writing with MSXLM ->
            ' Create processing instruction node and append it.
            oBankFileDom.preserveWhiteSpace = True
            ' Synchronous mode makes save and Load complete before the next line runs, which the
            ' validation step relies on.
            oBankFileDom.async = False
            oElement5 = oBankFileDom.createNode(MSXML2.tagDOMNodeType.NODE_ELEMENT, "BankFile", "")
            oElement5.setAttribute("xmlns:creno", "http://tempuri.org/Bankfile.xsd")
            ' The single root element; every exported file is appended beneath it as a lowercase
            ' bankfile element.
            oBankFileDom.documentElement = oElement5
            oElement5 = Nothing

            oPI = oBankFileDom.createProcessingInstruction("xml", " version='1.0' encoding='utf-8'")
            ' Inserting the declaration before the root leaves the root at childNodes index 1,
            ' which the save check further down depends on.
            oBankFileDom.insertBefore(oPI, oBankFileDom.childNodes.item(0))

            nNoOfFiles = 0
            nNoOfBatches = 0
            nNoOfPayments = 0
            dFileTotalAmount = 0
            dBatchTotalAmount = 0


            ' Each imported file gets a first pass that only decides whether it holds any
            ' qualifying payment, exiting both loops at the first hit so that files without one
            ' produce no empty bankfile element.
            For Each oBabel In oBabelFiles
                bExportBankFile = False
                For Each oBatch In oBabel.Batches
                    For Each oPayment In oBatch.Payments
                        If bMultiFiles = False Then
                            bExportBankFile = True
                        Else
                            If oPayment.I_Account = sI_Account Then
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bExportBankFile = True
                                    End If
                                Else
                                    ' no clientno, used to be 100 always for all accounts
                                    bExportBankFile = True
                                End If
                            End If

                        End If
                        If bExportBankFile Then
                            Exit For
                        End If
                    Next oPayment
                    If bExportBankFile Then
                        Exit For
                    End If
                Next oBatch
                If bExportBankFile Then

                    If Not bSeqNoTotal Then
                        ' The starting number comes from the first file setup of the first
                        ' exported file's profile. For example, a SeqNoTotal of 500 makes the
                        ' first bankpayment_id 500.
                        nSeqNo = oBabel.VB_Profile.FileSetups(1).SeqNoTotal
                        bSeqNoTotal = True
                    End If

                    oNode = oBankFileDom.createNode(MSXML2.tagDOMNodeType.NODE_ELEMENT, "bankfile", "")
                    oBankFileDom.documentElement.appendChild(oNode)
                    oMainElement = oNode

                    ' File-level counters are reset for every exported file; nNoOfFiles is only
                    ' incremented and is not written anywhere.
                    nNoOfBatches = 0
                    nNoOfPayments = 0
                    nFileNoOfPayments = 0
                    dFileTotalAmount = 0
                    dBatchTotalAmount = 0
                    nNoOfFiles = nNoOfFiles + 1

                    oElement2 = oBankFileDom.createElement("bankfile_id")
                    ' CREMUL imports are identified by their EDI message number, all other formats
                    ' by the file id.
                    If oBabel.ImportFormat = BabelFiles.FileType.CREMUL Then
                        oElement2.nodeTypedValue = Trim$(oBabel.EDI_MessageNo)
                    Else
                        oElement2.nodeTypedValue = Trim$(oBabel.File_id)
                    End If
                    oMainElement.appendChild(oElement2)

                    oElement2 = oBankFileDom.createElement("filename")
                    oElement2.nodeTypedValue = oBabel.FilenameIn
                    oMainElement.appendChild(oElement2)

                    oElement2 = oBankFileDom.createElement("added")
                    ' Local clock time formatted as an ISO-style timestamp with a fixed +01:00
                    ' suffix, whatever the machine's actual time zone.
                    oElement2.nodeTypedValue = VB6.Format(Now(), "YYYY-MM-DD") & "T" & VB6.Format(Now(), "HH:MM:SS") & ".0000000+01:00"
                    oMainElement.appendChild(oElement2)

                    oElement2 = oBankFileDom.createElement("addedby")
                    ' The same fixed literal is written as the author of every bankfile, bankbatch
                    ' and bankpayment element.
                    oElement2.nodeTypedValue = "PelnoVik"
                    oMainElement.appendChild(oElement2)

                    ' These three elements are appended empty so they come before the bankbatch
                    ' children in document order; their values are set after the batch loop
                    ' through selectSingleNode.
                    oElement2 = oBankFileDom.createElement("transactioncount")
                    oMainElement.appendChild(oElement2)
                    oElement2 = oBankFileDom.createElement("batchcount")
                    oMainElement.appendChild(oElement2)
                    oElement2 = oBankFileDom.createElement("sum")
                    oMainElement.appendChild(oElement2)

                    ' Second pass: unlike the first, this scan does not stop early and a batch is
                    ' emitted when any one of its payments qualifies, while the inner loop further
                    ' down still skips the payments that do not.
                    For Each oBatch In oBabel.Batches
                        bExportoPayment = False
                        For Each oPayment In oBatch.Payments
                            If bMultiFiles = False Then
                                bExportoPayment = True
                            Else
                                If oPayment.I_Account = sI_Account Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bExportoPayment = True
                                        End If
                                    Else
                                        ' no clientno, used to be 100 always for all accounts
                                        bExportoPayment = True
                                    End If
                                End If
                            End If
                        Next oPayment

                        If bExportoPayment Then

                            oElement2 = oBankFileDom.createElement("bankbatch")
                            oMainElement.appendChild(oElement2)
                            oElement6 = oElement2


                            nNoOfBatches = nNoOfBatches + 1
                            ' Batch counters start again here, while dFileTotalAmount keeps
                            ' accumulating across all batches of the file.
                            nNoOfPayments = 0
                            dBatchTotalAmount = 0

                            oElement3 = oBankFileDom.createElement("bankbatch_id")
                            ' Batch ids are numbered 1, 2, 3 within each bankfile, counting only
                            ' exported batches.
                            oElement3.nodeTypedValue = Trim$(Str(nNoOfBatches))
                            oElement6.appendChild(oElement3)

                            oElement3 = oBankFileDom.createElement("bankaccount")
                            ' The account and the OCR flag come from the batch's first payment,
                            ' whether or not that payment itself qualifies.
                            oElement3.nodeTypedValue = oBatch.Payments(1).I_Account
                            oElement6.appendChild(oElement3)

                            oElement3 = oBankFileDom.createElement("ocr")
                            ' Val turns the pay code text into a number and the range is
                            ' exclusive, so codes 510 to 517 give true; 509, 518 and any
                            ' non-numeric code (Val gives 0) give false.
                            If Val(oBatch.Payments(1).PayCode) > 509 And Val(oBatch.Payments(1).PayCode) < 518 Then
                                oElement3.nodeTypedValue = "true"
                            Else
                                oElement3.nodeTypedValue = "false"
                            End If
                            oElement6.appendChild(oElement3)

                            oElement3 = oBankFileDom.createElement("added")
                            oElement3.nodeTypedValue = VB6.Format(Now(), "YYYY-MM-DD") & "T" & VB6.Format(Now(), "HH:MM:SS") & ".0000000+01:00"
                            oElement6.appendChild(oElement3)

                            oElement3 = oBankFileDom.createElement("addedby")
                            oElement3.nodeTypedValue = "PelnoVik"
                            oElement6.appendChild(oElement3)

                            ' Batch-level transactioncount and sum are also placeholders, filled
                            ' in after this batch's payments are written.
                            oElement3 = oBankFileDom.createElement("transactioncount")
                            oElement6.appendChild(oElement3)

                            oElement3 = oBankFileDom.createElement("sum")
                            oElement6.appendChild(oElement3)

                            For Each oPayment In oBatch.Payments
                                ' The same qualifying test as above is repeated per payment, so a
                                ' batch emitted for one matching payment still leaves out payments
                                ' for other accounts or clients.
                                bExportoPayment = False
                                If bMultiFiles = False Then
                                    bExportoPayment = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bExportoPayment = True
                                            End If
                                        Else
                                            ' no clientno, used to be 100 always for all accounts
                                            bExportoPayment = True
                                        End If
                                    End If
                                End If

                                If bExportoPayment Then
                                    oElement3 = oBankFileDom.createElement("bankpayment")
                                    oElement6.appendChild(oElement3)
                                    oElement7 = oElement3

                                    nNoOfPayments = nNoOfPayments + 1
                                    ' The invoice amount is added to both the file total and the
                                    ' batch total, which later feed the two sum elements.
                                    dFileTotalAmount = dFileTotalAmount + oPayment.MON_InvoiceAmount
                                    dBatchTotalAmount = dBatchTotalAmount + oPayment.MON_InvoiceAmount

                                    ' The profile lookup runs only when the account differs from
                                    ' the last matched one. sOldI_Account changes only on a match,
                                    ' so an account missing from the profile is looked up again
                                    ' for every one of its payments.
                                    If oPayment.I_Account <> sOldI_Account Then
                                        If oPayment.VB_ProfileInUse Then
                                            'Confirmed against one profile in the client's I_Account
                                            sI_Account = oPayment.I_Account
                                            bContinue = False

                                            ' Searches every file setup, client and account of the
                                            ' profile for the payment's account; the three
                                            ' bContinue checks stop all three loops at the first
                                            ' match.
                                            For Each oFs In oBabel.VB_Profile.FileSetups
                                                For Each oClientX In oFs.Clients
                                                    For Each oAccount In oClientX.Accounts
                                                        If sI_Account = oAccount.Account Then
                                                            sGLAccount = Trim$(oAccount.GLAccount)
                                                            'if we have one profile in use, we have to rewrite the variables
                                                            sOldI_Account = oPayment.I_Account
                                                            bContinue = True
                                                            Exit For
                                                        End If
                                                    Next oAccount
                                                    If bContinue Then
                                                        Exit For
                                                    End If
                                                Next oClientX
                                                If bContinue Then
                                                    Exit For
                                                End If
                                            Next oFs
                                        End If
                                    End If

                                    oElement3 = oBankFileDom.createElement("bankpayment_id")
                                    ' The id is written before the counter is incremented, so with
                                    ' a start of 500 and three exported payments the ids are 500,
                                    ' 501 and 502 and 503 is stored back at the end.
                                    oElement3.nodeTypedValue = Trim$(Str(nSeqNo))
                                    nSeqNo = nSeqNo + 1
                                    oElement7.appendChild(oElement3)

                                    oElement3 = oBankFileDom.createElement("textcode")
                                    oElement3.nodeTypedValue = oPayment.PayCode.Trim
                                    oElement7.appendChild(oElement3)

                                    oElement3 = oBankFileDom.createElement("amount")
                                    ' Amounts are turned into text by ConvertFromAmountToString
                                    ' with an empty first separator argument and "." as the
                                    ' second, so every amount element uses the same formatting.
                                    oElement3.nodeTypedValue = ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", ".")
                                    oElement7.appendChild(oElement3)

                                    oElement3 = oBankFileDom.createElement("currencycode")
                                    oElement3.nodeTypedValue = oPayment.MON_InvoiceCurrency
                                    oElement7.appendChild(oElement3)

                                    oElement3 = oBankFileDom.createElement("originallypaidamount")
                                    oElement3.nodeTypedValue = ConvertFromAmountToString(oPayment.MON_OriginallyPaidAmount, "", ".")
                                    oElement7.appendChild(oElement3)

                                    oElement3 = oBankFileDom.createElement("originallypaidcurrencycode")
                                    oElement3.nodeTypedValue = oPayment.MON_OriginallyPaidCurrency
                                    oElement7.appendChild(oElement3)

                                    oElement3 = oBankFileDom.createElement("charges")
                                    oElement3.nodeTypedValue = ConvertFromAmountToString(oPayment.MON_ChargesAmount, "", ".")
                                    oElement7.appendChild(oElement3)

                                    ' Dates are held as text and compared as strings against the
                                    ' literal; an empty date sorts below it and its valuedate
                                    ' element is left out. StringToDate then parses the accepted
                                    ' text, and midnight with the fixed offset is appended.
                                    If oPayment.DATE_Value > "19900101" Then
                                        oElement3 = oBankFileDom.createElement("valuedate")
                                        oElement3.nodeTypedValue = VB6.Format(StringToDate(oPayment.DATE_Value), "YYYY-MM-DD") & "T00:00:00.0000000+01:00"
                                        oElement7.appendChild(oElement3)
                                    End If


                                    If oPayment.DATE_Payment > "19900101" Then
                                        oElement3 = oBankFileDom.createElement("postdate")
                                        oElement3.nodeTypedValue = VB6.Format(StringToDate(oPayment.DATE_Payment), "YYYY-MM-DD") & "T00:00:00.0000000+01:00"
                                        oElement7.appendChild(oElement3)
                                    End If

                                    ' Optional text fields are written only when EmptyString
                                    ' reports them non-empty, so absent references, names and
                                    ' addresses produce no element at all rather than an empty
                                    ' one.
                                    If Not EmptyString(oPayment.REF_Bank1) Then
                                        oElement3 = oBankFileDom.createElement("bankref")
                                        oElement3.nodeTypedValue = oPayment.REF_Bank1
                                        oElement7.appendChild(oElement3)
                                    End If

                                    If Not EmptyString(oPayment.REF_Bank2) Then
                                        oElement3 = oBankFileDom.createElement("archiveref")
                                        oElement3.nodeTypedValue = oPayment.REF_Bank2
                                        oElement7.appendChild(oElement3)
                                    End If

                                    If Not EmptyString(oPayment.E_Name) Then
                                        oElement3 = oBankFileDom.createElement("payername")
                                        oElement3.nodeTypedValue = oPayment.E_Name
                                        oElement7.appendChild(oElement3)
                                    End If

                                    If Not EmptyString(oPayment.E_Adr1) Then
                                        oElement3 = oBankFileDom.createElement("payeraddress1")
                                        oElement3.nodeTypedValue = oPayment.E_Adr1
                                        oElement7.appendChild(oElement3)
                                    End If

                                    ' payeraddress2 takes E_Adr2 and falls back to E_Adr3 only
                                    ' when E_Adr2 is empty; when both have text, E_Adr3 is not
                                    ' written.
                                    If Not EmptyString(oPayment.E_Adr2) Then
                                        oElement3 = oBankFileDom.createElement("payeraddress2")
                                        oElement3.nodeTypedValue = oPayment.E_Adr2
                                        oElement7.appendChild(oElement3)
                                    Else
                                        If Not EmptyString(oPayment.E_Adr3) Then
                                            oElement3 = oBankFileDom.createElement("payeraddress2")
                                            oElement3.nodeTypedValue = oPayment.E_Adr3
                                            oElement7.appendChild(oElement3)
                                        End If
                                    End If

                                    If Not EmptyString(oPayment.E_Zip) Then
                                        oElement3 = oBankFileDom.createElement("payerzip")
                                        oElement3.nodeTypedValue = oPayment.E_Zip
                                        oElement7.appendChild(oElement3)
                                    End If
                                    If Not EmptyString(oPayment.E_City) Then
                                        oElement3 = oBankFileDom.createElement("payerplace")
                                        oElement3.nodeTypedValue = Trim(oPayment.E_City)
                                        oElement7.appendChild(oElement3)
                                    End If
                                    ' Only an account of exactly 11 characters after trimming is
                                    ' considered, and it is written unless its fifth character is
                                    ' 9. A fifth character that is not a digit makes CDbl throw,
                                    ' which ends the whole export through the Catch block.
                                    If Len(Trim(oPayment.E_Account)) = 11 Then
                                        If CDbl(Mid$(Trim$(oPayment.E_Account), 5, 1)) <> 9 Then
                                            oElement3 = oBankFileDom.createElement("payerbankaccount")
                                            oElement3.nodeTypedValue = oPayment.E_Account
                                            oElement7.appendChild(oElement3)
                                        End If
                                    End If

                                    'FREETEXT FIELD
                                    sTxt = ""
                                    ' The payer message joins the free texts of every invoice of
                                    ' the payment with no separator and trims the result; it is
                                    ' omitted when the joined text is empty.
                                    For Each oInvoice In oPayment.Invoices
                                        For Each oFreetext In oInvoice.Freetexts
                                            sTxt = sTxt & oFreetext.Text
                                        Next oFreetext
                                    Next oInvoice
                                    If Not EmptyString(sTxt) Then
                                        oElement3 = oBankFileDom.createElement("payermessage")
                                        oElement3.nodeTypedValue = Trim(sTxt)
                                        oElement7.appendChild(oElement3)
                                    End If

                                    'SPECIFICATION
                                    '----------------------
                                    For Each oInvoice In oPayment.Invoices
                                        oElement3 = oBankFileDom.createElement("specification")
                                        oElement7.appendChild(oElement3)
                                        oElement4 = oElement3

                                        oElement3 = oBankFileDom.createElement("amountdetail")
                                        oElement3.nodeTypedValue = ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ".")
                                        oElement4.appendChild(oElement3)

                                        oElement3 = oBankFileDom.createElement("KID")
                                        oElement3.nodeTypedValue = oInvoice.Unique_Id.Trim
                                        oElement4.appendChild(oElement3)

                                        oElement3 = oBankFileDom.createElement("invoiceno")
                                        ' A missing invoice number becomes an empty element
                                        ' instead of calling Trim on Nothing.
                                        If oInvoice.InvoiceNo Is Nothing Then
                                            oElement3.nodeTypedValue = ""
                                        Else
                                            oElement3.nodeTypedValue = oInvoice.InvoiceNo.Trim
                                        End If
                                        oElement4.appendChild(oElement3)

                                        ' Unlike the payer message, the per-invoice text is
                                        ' neither trimmed nor skipped when empty, so every
                                        ' specification carries a text element.
                                        sTxt = String.Empty
                                        oElement3 = oBankFileDom.createElement("text")
                                        For Each oFreetext In oInvoice.Freetexts
                                            sTxt = sTxt + oFreetext.Text
                                        Next oFreetext
                                        oElement3.nodeTypedValue = sTxt
                                        oElement4.appendChild(oElement3)
                                    Next oInvoice
                                    oElement3 = oBankFileDom.createElement("added")
                                    oElement3.nodeTypedValue = VB6.Format(Now(), "YYYY-MM-DD") & "T" & VB6.Format(Now(), "HH:MM:SS") & ".0000000+01:00"
                                    oElement7.appendChild(oElement3)

                                    oElement3 = oBankFileDom.createElement("addedby")
                                    oElement3.nodeTypedValue = "PelnoVik"
                                    oElement7.appendChild(oElement3)

                                    ' Flags the payment object as exported; this happens while
                                    ' building the document, before the file is saved or
                                    ' validated.
                                    oPayment.Exported = True
                                End If
                            Next oPayment
                            ' Adds this batch's count to the file-level count before the batch
                            ' counter is reset by the next exported batch.
                            nFileNoOfPayments = nFileNoOfPayments + nNoOfPayments

                            ' Fills the empty placeholders created when the batch element was
                            ' opened; selectSingleNode looks only at direct children named
                            ' transactioncount and sum.
                            oElement4 = oElement6.selectSingleNode("child::*[name()='transactioncount']")
                            oElement4.nodeTypedValue = Trim$(Str(nNoOfPayments))

                            oElement4 = oElement6.selectSingleNode("child::*[name()='sum']")
                            oElement4.nodeTypedValue = ConvertFromAmountToString(dBatchTotalAmount, "", ".")

                        End If
                    Next oBatch

                    'Write summarized information on file level

                    oElement4 = oMainElement.selectSingleNode("child::*[name()='transactioncount']")
                    ' File-level transactioncount is the total over all exported batches,
                    ' batchcount the number of bankbatch elements, and sum the total invoice
                    ' amount of every exported payment.
                    oElement4.nodeTypedValue = Trim$(Str(nFileNoOfPayments))

                    oElement4 = oMainElement.selectSingleNode("child::*[name()='batchcount']")
                    oElement4.nodeTypedValue = Trim$(Str(nNoOfBatches))

                    oElement4 = oMainElement.selectSingleNode("child::*[name()='sum']")
                    oElement4.nodeTypedValue = ConvertFromAmountToString(dFileTotalAmount, "", ".")


                End If

            Next oBabel

            ' Index 1 is the root element, which has children only if at least one file was
            ' exported; otherwise nothing is saved and no validation takes place.
            If oBankFileDom.childNodes.item(1).hasChildNodes Then
                oBankFileDom.save(sFilenameOut)
                oBankFileDom = Nothing
                ' The saved file is read back into a fresh document so the schema check works on
                ' exactly what was written to disk.
                oBankFileDom = New MSXML2.DOMDocument40Class
                'Load the Inntrekksfil
                oBankFileDom.async = False
                fs = New Scripting.FileSystemObject
                ' A missing schema file ends the run through an exception, leaving the saved
                ' output file in place.
                If Not fs.FileExists(My.Application.Info.DirectoryPath & "\Mapping\INS2000_Incoming.xsd") Then
                    Throw New Exception(LRS(15048, My.Application.Info.DirectoryPath & "\Mapping\INS2000_Incoming.xsd", Nothing, Nothing))
                End If
                oXMLSchema = New MSXML2.XMLSchemaCache40Class
                ' The schema is registered under the same namespace string that was declared on
                ' the root element, and attached before Load so that loading also checks against
                ' it.
                oXMLSchema.Add("http://tempuri.org/Bankfile.xsd", My.Application.Info.DirectoryPath & "\Mapping\INS2000_Incoming.xsd")
                oBankFileDom.schemas = oXMLSchema
                oBankFileDom.Load(sFilenameOut)

                'Check for errors
                If oBankFileDom.parseError.errorCode <> 0 Then
                    MsgBox(oBankFileDom.parseError.errorCode & " " & oBankFileDom.parseError.reason, MsgBoxStyle.OkOnly)
                    fs.DeleteFile(sFilenameOut, False)
                    WriteIns2000_InPayment_DELETE = False
                Else
                    WriteIns2000_InPayment_DELETE = True
                End If
            End If

            oPI = Nothing

            ' The sequence number is written back whether or not validation passed, and the fixed
            ' status values 2 on the profile and 1 on its first file setup are set at the same
            ' time.
            If bSeqNoTotal Then
                'Update the seqnototal in FileSetup()
                oBabelFiles.VB_Profile.FileSetups(1).SeqNoTotal = nSeqNo
                oBabelFiles.VB_Profile.Status = 2
                oBabelFiles.VB_Profile.FileSetups(1).Status = 1
            End If

        Catch ex As Exception

            ' Any failure is rethrown as a PaymentException carrying the original exception, the
            ' output filename and the payment last assigned to oPayment, which can be Nothing if
            ' the failure came before any payment was visited.
            Throw New Payment.PaymentException("Function: WriteINS2000_InPayment" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            If Not fs Is Nothing Then
                fs = Nothing
            End If

        End Try

        ' The returned value is True unless the validation branch set it to False.
        Return WriteIns2000_InPayment_DELETE

    End Function

End Module
