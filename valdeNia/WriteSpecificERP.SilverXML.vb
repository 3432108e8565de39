' Builds one XML file of incoming payments. The file has a SilverBabel root with a TotalLevel
' header, one Filelevel group per imported file that has matching payments, and one BankDetail
' element per invoice. The same account and client filter picks files, batches and payments, and
' every exported payment is flagged Exported. Counts and sums go into placeholder elements once
' the loops finish. The saved file is then reloaded against an XSD from the application folder. If
' validation fails, the file is deleted and the flags set in this call are cleared. Option Compare
' Text makes the account, client and date string comparisons below case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System
Imports System.Text
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module WriteSpecificERP

    ''' <summary>
    ''' Returns False only when the reloaded file fails schema validation, otherwise True; any other
    ''' error is rethrown as a PaymentException. With bMultiFiles False every payment is taken.
    ''' Otherwise a payment qualifies when its I_Account equals sI_Account (or sI_Account is empty)
    ''' and its VB_ClientNo is empty or equals sClientNo.
    ''' </summary>
    Function WriteSilver_XML(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String) As Boolean

        ' 06.08.2020
        ' Laget format for import av BanExp-filer i Silver

        Dim xml_DOMDocument As New MSXML2.DOMDocument40Class
        Dim xml_DOMProcessingInstruction As MSXML2.IXMLDOMProcessingInstruction
        Dim oXMLNode As MSXML2.IXMLDOMNode
        Dim oXMLElement As MSXML2.IXMLDOMElement
        Dim oXMLElement_Total As MSXML2.IXMLDOMElement
        Dim oXMLElement_File As MSXML2.IXMLDOMElement
        Dim oXMLElement_Batch As MSXML2.IXMLDOMElement
        Dim oXMLElement_Payment As MSXML2.IXMLDOMElement

        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim oFileSetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        ' Grand total of exported invoice amounts across all files, kept in hundredths and divided
        ' by 100 only when written out.
        Dim cAmount As Double
        ' Per-file invoice sum in hundredths, reset for each exported file and written to that
        ' file's sum element.
        Dim l As Double
        Dim sTmp As String
        Dim bExportoBatch As Boolean

        ' iCounter counts BankDetail elements in the current file; iTotalAmountCounter keeps
        ' counting across all files for the TotalLevel header.
        Dim iCounter As Double, iTotalAmountCounter As Double
        Dim bx As Boolean, cx As Boolean, dx As Boolean
        Dim sLine As String
        Dim oFs As Scripting.FileSystemObject
        Dim sPmtInf As String
        Dim sI_EnterpriseNo As String
        Dim bExportoFile As Boolean
        Dim bExportoPayment As Boolean
        Dim bFileIsExported As Boolean
        ' Holds only the payments this call switched from not exported to exported, so a failed
        ' validation can undo exactly those and leave earlier exports flagged.
        Dim oMarkedPayments As New System.Collections.Generic.List(Of Payment)

        Try

            oFs = New Scripting.FileSystemObject

            bFileIsExported = False

            bx = False
            cx = False
            dx = True
            sLine = ""

            xml_DOMDocument.preserveWhiteSpace = True
            xml_DOMDocument.async = False

            ' 30.07.2010 Bytter elementtype for å få med manglende celler i XML
            oXMLElement = CType(xml_DOMDocument.createNode(MSXML2.tagDOMNodeType.NODE_ELEMENT, "SilverBabel", ""), MSXML2.IXMLDOMElement)
            Call oXMLElement.setAttribute("xmlns:SilverBabel", "http://tempuri.org/Bankfile.xsd")
            ' Setting documentElement makes SilverBabel the root. The processing instruction
            ' inserted next goes to index 0, so the root becomes childNodes index 1, which the
            ' check before saving relies on.
            xml_DOMDocument.documentElement = oXMLElement
            oXMLElement = Nothing
            ' Create processing instruction with name and data
            xml_DOMProcessingInstruction = xml_DOMDocument.createProcessingInstruction("xml", " version='1.0' encoding='utf-8'")
            ' Insert the processing instruction before the root element.
            xml_DOMDocument.insertBefore(xml_DOMProcessingInstruction, xml_DOMDocument.childNodes.Item(0))

            l = 0
            cAmount = 0
            iTotalAmountCounter = 0
            iCounter = 0

            ' TotalLevel is the only child of the root, and every Filelevel group is appended
            ' under it rather than under the root.
            oXMLNode = xml_DOMDocument.createNode(MSXML2.tagDOMNodeType.NODE_ELEMENT, "TotalLevel", "")
            xml_DOMDocument.documentElement.appendChild(oXMLNode)
            oXMLElement_Total = oXMLNode

            ' LagTotalGroup
            oXMLElement = xml_DOMDocument.createElement("File_ID")
            ' Taken from the current clock as a two-digit year down to seconds, so two runs in the
            ' same second produce the same File_ID.
            oXMLElement.nodeTypedValue = VB6.Format(Now, "yymmddhhmmss")
            oXMLElement_Total.appendChild(oXMLElement)

            oXMLElement = xml_DOMDocument.createElement("Bookdate")
            oXMLElement.nodeTypedValue = VB6.Format(Now, "YYYY-MM-DD")
            oXMLElement_Total.appendChild(oXMLElement)

            ' Left empty here and filled after all files are processed. The later selectSingleNode
            ' lookup by name needs this element to exist, or the assignment there fails and the
            ' error is rethrown.
            oXMLElement = xml_DOMDocument.createElement("TotalTransactionCount")
            oXMLElement_Total.appendChild(oXMLElement)

            oXMLElement = xml_DOMDocument.createElement("TotalSum")
            oXMLElement_Total.appendChild(oXMLElement)

            For Each oBabelFile In oBabelFiles

                bExportoFile = False

                ' Pre-scan that stops at the first qualifying payment. A file with none gets no
                ' Filelevel group at all. Example with bMultiFiles True, sI_Account "123" and
                ' sClientNo "7": a payment with account "123" and an empty client number
                ' qualifies. One with "123" and client "8" does not. One with account "999"
                ' qualifies only when sI_Account is empty.
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If Not bMultiFiles Then
                            bExportoFile = True
                        Else
                            If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bExportoFile = True
                                    End If
                                Else
                                    bExportoFile = True
                                End If
                            End If
                        End If
                        If bExportoFile = True Then Exit For
                    Next oPayment
                    If bExportoFile = True Then Exit For
                Next oBatch

                ' 14.07.2010 - Flyttet dette opp fra Batch-loopen
                ' -----------------------------------------------
                If bExportoFile Then

                    ' Resettelling på klient-nivå?
                    iCounter = 0
                    ' Only the per-file counters restart; the grand totals keep accumulating over
                    ' all files.
                    l = 0


                    ' FileLevel
                    oXMLElement = xml_DOMDocument.createElement("Filelevel")
                    oXMLElement_Total.appendChild(oXMLElement)
                    oXMLElement_File = oXMLElement

                    oXMLElement = xml_DOMDocument.createElement("Filename")
                    oXMLElement.nodeTypedValue = oBabelFile.FilenameIn
                    oXMLElement_File.appendChild(oXMLElement)

                    oXMLElement = xml_DOMDocument.createElement("CremulFile_ID")
                    ' CREMUL imports are identified by their EDI message number, other formats by
                    ' File_id, both trimmed.
                    If oBabelFile.ImportFormat = BabelFiles.FileType.CREMUL Then
                        oXMLElement.nodeTypedValue = Trim(oBabelFile.EDI_MessageNo)
                    Else
                        oXMLElement.nodeTypedValue = Trim(oBabelFile.File_id)
                    End If
                    oXMLElement_File.appendChild(oXMLElement)

                    ' Empty placeholders for this file, filled after its batches are processed,
                    ' once iCounter and l are final.
                    oXMLElement = xml_DOMDocument.createElement("transactioncount")
                    oXMLElement_File.appendChild(oXMLElement)

                    oXMLElement = xml_DOMDocument.createElement("sum")
                    oXMLElement_File.appendChild(oXMLElement)

                    For Each oBatch In oBabelFile.Batches
                        ' Sjekk om vi skal ha med denne Batchen
                        bExportoBatch = False
                        ' Same rule as the file pre-scan but without an early exit. The batch is
                        ' kept if any one of its payments qualifies.
                        For Each oPayment In oBatch.Payments
                            If Not bMultiFiles Then
                                bExportoBatch = True
                            Else
                                If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bExportoBatch = True
                                        End If
                                    Else
                                        bExportoBatch = True
                                    End If
                                End If
                            End If
                        Next oPayment

                        If bExportoBatch Then

                            For Each oPayment In oBatch.Payments

                                bExportoPayment = False

                                ' The rule is checked again per payment because a kept batch can
                                ' still hold payments for other accounts or clients.
                                If Not bMultiFiles Then
                                    bExportoPayment = True
                                Else
                                    If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bExportoPayment = True
                                            End If
                                        Else
                                            bExportoPayment = True
                                        End If
                                    End If
                                End If

                                If bExportoPayment Then


                                    'For each invoice
                                    For Each oInvoice In oPayment.Invoices

                                        ' BankDetail
                                        oXMLElement = xml_DOMDocument.createElement("BankDetail")
                                        ' One BankDetail per invoice, not per payment, so the
                                        ' payment-level fields are repeated in each. A payment
                                        ' without invoices adds nothing to the XML but is still
                                        ' flagged Exported below.
                                        oXMLElement_File.appendChild(oXMLElement)
                                        oXMLElement_Payment = oXMLElement

                                        ' Økt antall transer:
                                        iTotalAmountCounter = iTotalAmountCounter + 1
                                        ' Both counters count invoices, matching the number of
                                        ' BankDetail elements written.
                                        iCounter = iCounter + 1

                                        ' Adder til sum
                                        l = l + oInvoice.MON_InvoiceAmount
                                        ' Raw amounts are summed; for invoices of 12345 and 655
                                        ' the file sum l becomes 13000 and is written as
                                        ' ConvertFromAmountToString(130).
                                        cAmount = cAmount + oInvoice.MON_InvoiceAmount


                                        oXMLElement = xml_DOMDocument.createElement("ToAccount")
                                        oXMLElement.nodeTypedValue = oPayment.I_Account
                                        oXMLElement_Payment.appendChild(oXMLElement)

                                        ' A lexical string comparison, not a date comparison. Only
                                        ' values sorting after the literal get a Bookdate element,
                                        ' and an empty DATE_Payment is skipped.
                                        If oPayment.DATE_Payment > "19900101" Then
                                            oXMLElement = xml_DOMDocument.createElement("Bookdate")
                                            oXMLElement.nodeTypedValue = VB6.Format(StringToDate(oPayment.DATE_Payment), "YYYY-MM-DD")
                                            oXMLElement_Payment.appendChild(oXMLElement)
                                        End If

                                        If oPayment.DATE_Value > "19900101" Then
                                            oXMLElement = xml_DOMDocument.createElement("Valuedate")
                                            oXMLElement.nodeTypedValue = VB6.Format(StringToDate(oPayment.DATE_Value), "YYYY-MM-DD")
                                            oXMLElement_Payment.appendChild(oXMLElement)
                                        End If

                                        oXMLElement = xml_DOMDocument.createElement("Amount")
                                        ' Amounts are stored in hundredths, so an invoice amount
                                        ' of 12345 is passed on as 123.45.
                                        oXMLElement.nodeTypedValue = ConvertFromAmountToString(oInvoice.MON_InvoiceAmount / 100, "", "")
                                        oXMLElement_Payment.appendChild(oXMLElement)


                                        oXMLElement = xml_DOMDocument.createElement("CurrencyCode")
                                        oXMLElement.nodeTypedValue = oPayment.MON_InvoiceCurrency
                                        oXMLElement_Payment.appendChild(oXMLElement)

                                        ' Credit reference / Cred
                                        If Not EmptyString(oInvoice.Unique_Id) Then
                                            ' Optional elements such as KID are omitted entirely
                                            ' rather than written empty when the source value is
                                            ' empty.
                                            oXMLElement = xml_DOMDocument.createElement("KID")
                                            oXMLElement.nodeTypedValue = oInvoice.Unique_Id
                                            oXMLElement_Payment.appendChild(oXMLElement)
                                        End If


                                        ' Bank Reference
                                        If Not EmptyString(oPayment.REF_Bank1) Then
                                            oXMLElement = xml_DOMDocument.createElement("Bankref")
                                            oXMLElement.nodeTypedValue = oPayment.REF_Bank1
                                            oXMLElement_Payment.appendChild(oXMLElement)
                                        End If

                                        If Not EmptyString(oPayment.REF_Bank2) Then
                                            oXMLElement = xml_DOMDocument.createElement("Archiveref")
                                            oXMLElement.nodeTypedValue = oPayment.REF_Bank2
                                            oXMLElement_Payment.appendChild(oXMLElement)
                                        End If

                                        oXMLElement = xml_DOMDocument.createElement("FromAccount")
                                        oXMLElement.nodeTypedValue = oPayment.E_Account
                                        oXMLElement_Payment.appendChild(oXMLElement)

                                        If Not EmptyString(oPayment.E_Name) Then
                                            oXMLElement = xml_DOMDocument.createElement("PayerName")
                                            oXMLElement.nodeTypedValue = oPayment.E_Name
                                            oXMLElement_Payment.appendChild(oXMLElement)
                                        End If

                                        If Not EmptyString(oPayment.E_Adr1) Then
                                            oXMLElement = xml_DOMDocument.createElement("PayerAddress1")
                                            oXMLElement.nodeTypedValue = oPayment.E_Adr1
                                            oXMLElement_Payment.appendChild(oXMLElement)
                                        End If

                                        ' At most one PayerAddress2 is written: E_Adr2 when
                                        ' present, otherwise E_Adr3.
                                        If Not EmptyString(oPayment.E_Adr2) Then
                                            oXMLElement = xml_DOMDocument.createElement("PayerAddress2")
                                            oXMLElement.nodeTypedValue = oPayment.E_Adr2
                                            oXMLElement_Payment.appendChild(oXMLElement)
                                        ElseIf Not EmptyString(oPayment.E_Adr3) Then
                                            oXMLElement = xml_DOMDocument.createElement("PayerAddress2")
                                            oXMLElement.nodeTypedValue = oPayment.E_Adr3
                                            oXMLElement_Payment.appendChild(oXMLElement)
                                        End If

                                        If Not EmptyString(oPayment.E_Zip) Then
                                            oXMLElement = xml_DOMDocument.createElement("PayerZip")
                                            oXMLElement.nodeTypedValue = oPayment.E_Zip
                                            oXMLElement_Payment.appendChild(oXMLElement)
                                        End If

                                        If Not EmptyString(oPayment.E_City) Then
                                            oXMLElement = xml_DOMDocument.createElement("PayerCity")
                                            oXMLElement.nodeTypedValue = Trim(oPayment.E_City)
                                            oXMLElement_Payment.appendChild(oXMLElement)
                                        End If

                                        ' Legger ut Freetext i Notification-node
                                        sTmp = ""
                                        ' Free-text lines are joined in collection order with no
                                        ' separator between them.
                                        For Each oFreetext In oInvoice.Freetexts
                                            sTmp = sTmp & oFreetext.Text
                                        Next oFreetext
                                        If Not EmptyString(sTmp) Then
                                            oXMLElement = xml_DOMDocument.createElement("Notification")
                                            oXMLElement.nodeTypedValue = sTmp
                                            oXMLElement_Payment.appendChild(oXMLElement)

                                        End If

                                        oXMLElement = xml_DOMDocument.createElement("BankTotalID")
                                        ' Written into every BankDetail so each invoice line can
                                        ' be tied back to its batch reference.
                                        oXMLElement.nodeTypedValue = oBatch.REF_Bank
                                        oXMLElement_Payment.appendChild(oXMLElement)

                                    Next oInvoice

                                    ' 26.02.2020 mark as exported
                                    If Not oPayment.Exported Then oMarkedPayments.Add(oPayment)
                                    ' Set only after all invoices are written. The check above
                                    ' keeps a payment that was already exported out of the
                                    ' rollback list.
                                    oPayment.Exported = True

                                End If
                            Next oPayment

                        End If

                    Next oBatch

                    ' 14.07.2010 - Flyttet dette opp fra Batch-loopen
                    ' -----------------------------------------------
                    oXMLElement = oXMLElement_File.selectSingleNode("child::*[name()='transactioncount']")
                    ' Str puts a leading space before a non-negative number (Str(5) gives " 5"),
                    ' and Trim removes it.
                    oXMLElement.nodeTypedValue = Trim(Str(iCounter))
                    ' Sum
                    oXMLElement = oXMLElement_File.selectSingleNode("child::*[name()='sum']")
                    oXMLElement.nodeTypedValue = ConvertFromAmountToString(l / 100, "", "")


                End If 'bExportoFile

            Next oBabelFile

            ' AddEndGroup
            oXMLElement = oXMLElement_Total.selectSingleNode("child::*[name()='TotalTransactionCount']")
            ' Grand totals cover every exported file in this run, not just the last one.
            oXMLElement.nodeTypedValue = Trim(Str(iTotalAmountCounter))
            ' TotalSum
            oXMLElement = oXMLElement_Total.selectSingleNode("child::*[name()='TotalSum']")
            oXMLElement.nodeTypedValue = ConvertFromAmountToString(cAmount / 100, "", "")


            ' Index 1 is the SilverBabel root, because the processing instruction sits at index 0.
            If xml_DOMDocument.childNodes.Item(1).hasChildNodes Then
                xml_DOMDocument.save(sFilenameOut)

                ' Make a new instance, we do not want to destroy XML-data:
                xml_DOMDocument = Nothing
                ' A fresh instance parses the saved file from disk with the schema attached. async
                ' False makes load finish before parseError is read.
                xml_DOMDocument = New MSXML2.DOMDocument40Class
                xml_DOMDocument.async = False
                ' Set a reference to the first Schema.
                Dim oSchema As New MSXML2.XMLSchemaCache40Class
                ' The XSD is expected in the folder the application runs from.
                Call oSchema.add("http://tempuri.org/SilverBabel.xsd", My.Application.Info.DirectoryPath & "\SilverBabel.xsd")
                xml_DOMDocument.schemas = oSchema

                ' Because schemas was set before load, parsing also validates against the cached
                ' XSD, and any violation shows up in parseError.
                xml_DOMDocument.load(sFilenameOut)
                ' A file that fails validation is reported and deleted. The payments marked in this
                ' run are unmarked again and the function returns False.
                If xml_DOMDocument.parseError.errorCode <> 0 Then
                    MsgBox(CStr(xml_DOMDocument.parseError.errorCode) & " " & xml_DOMDocument.parseError.reason)
                    ' The invalid file is removed so it is not picked up later.
                    oFs.DeleteFile(sFilenameOut, False)
                    bFileIsExported = False
                    For Each oPayment In oMarkedPayments
                        oPayment.Exported = False
                    Next oPayment
                    Return False
                Else
                    bFileIsExported = True
                End If

            End If


            WriteSilver_XML = True

        Catch ex As System.Exception
            ' oPayment is whichever payment a loop reached last, or Nothing if the error happened
            ' before any payment was visited.
            Throw New Payment.PaymentException("Function: WriteSilver_XML" & vbNewLine & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            ' Releases the COM references on every exit path, including the early Return False
            ' after a failed validation.
            xml_DOMProcessingInstruction = Nothing
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

    End Function


End Module
