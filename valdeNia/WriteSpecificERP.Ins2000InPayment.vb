' Turns the payments in a BabelFiles collection into one XML bank file saved at sFilenameOut, or
' deletes that file when no payment qualifies. A payment qualifies when bMultiFiles is False, or
' when its I_Account matches sI_Account and its VB_ClientNo is empty or equals sClientNo; the same
' test decides at file, batch and payment level. An XmlWriter opened on the inner bankfile element
' streams, for each exported BabelFile, a header, then one bankbatch per used batch with its count
' and sum, then one bankpayment per selected payment with its invoice specifications. Once the
' writer is closed, grand totals are inserted into the header through the DOM, the document is
' saved, and the running payment sequence number is written back to the profile. Any exception is
' rethrown as a PaymentException.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO
Imports System.Runtime.CompilerServices
Imports Microsoft.VisualBasic.Compatibility
Partial Module WriteSpecificERP
    ''' <summary>
    ''' bMultiFiles, sI_Account and sClientNo drive the selection. sI_Account is ByRef and may be
    ''' reassigned during the profile lookup below, so the caller sees that value afterwards. The
    ''' function returns True whenever it completes; failures reach the caller only as the
    ''' PaymentException thrown from the Catch.
    ''' </summary>
    Function WriteIns2000_InPayment(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String) As Boolean
        Dim oFs As Scripting.FileSystemObject
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bExportedPayment As Boolean
        Dim iNoOfPayments As Double
        Dim iNoOfBatches As Double
        Dim iNoOfPayments_zendelor As Double
        Dim dTotalAmount As Double
        Dim dTotalOmkostning As Double
        Dim sMessage As String
        Dim sLastAccount As String
        Dim sNhg As String
        Dim iNoOfBatchesInFile As Double
        Dim iNoOfBatchesTotal As Double
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim bAccountOK As Boolean
        Dim bUseThisPayment As Boolean
        Dim bUseThisBatch As Boolean
        Dim oXMLDoc As System.Xml.XmlDocument
        Dim oXMLDeclaration As XmlDeclaration
        Dim oXMLComment As XmlComment
        Dim oXMLElement, oChildXMLElement As XmlElement
        Dim oXMLNodelist As XmlNodeList
        ' UTF8Encoding(False) writes no byte-order mark, so the saved file begins directly with
        ' the XML declaration.
        Dim oEncoder As System.Text.Encoding = New System.Text.UTF8Encoding(False)
        Dim aAccountsToCheck As New System.Collections.ArrayList()
        Dim sNamespace As String
        Dim bAddOCRSpecification As Boolean
        Dim iFilesetup_ID As Integer
        Dim bDoExport As Boolean
        Dim bFoundAccount As Boolean
        Dim oXMLNewElement As Xml.XmlElement
        Dim oXMLNode_FirstAfter As Xml.XmlElement
        Dim bNoErrorsWhenOpeningFiles As Boolean
        Dim oXMLWriter As System.Xml.XmlWriter
        Dim bExportOpenPostsOnZENNORIO As Boolean

        Try
            bAccountOK = False
            bUseThisPayment = False
            bUseThisBatch = False
            bExportOpenPostsOnZENNORIO = True
            sLastAccount = ""
            ' Stays False until the first exported BabelFile supplies the starting sequence
            ' number. It then gates the write-back of that number and the status values at the
            ' end, so a run that exports nothing leaves the profile as it was.
            bNoErrorsWhenOpeningFiles = False

            ' For adding record we will use XML
            oXMLDoc = New System.Xml.XmlDocument()

            ' Whitespace nodes are kept as they are. OuterXml, which is used for saving, adds no
            ' indentation of its own.
            oXMLDoc.PreserveWhitespace = True
            ' XMLDeclaration
            oXMLDeclaration = oXMLDoc.CreateXmlDeclaration("1.0", "UTF-8", "yes")
            ' Add the rootelement
            oXMLElement = oXMLDoc.CreateElement("BankFile")
            ' DocumentElement is still Nothing here, so InsertBefore with a null reference node
            ' appends the declaration. It stays the first child once the root is appended next.
            oXMLDoc.InsertBefore(oXMLDeclaration, oXMLDoc.DocumentElement)
            oXMLDoc.AppendChild(oXMLElement)

            ' Add the bankfile element
            oChildXMLElement = oXMLDoc.CreateElement("bankfile")
            ' Everything the writer produces for every exported BabelFile lands inside this single
            ' bankfile element. Several exported BabelFiles therefore give repeated bankfile_id,
            ' filename, added and addedby children in the same element.
            oXMLElement.AppendChild(oChildXMLElement)

            ' Initialize some variables
            iNoOfBatchesInFile = 0
            iNoOfBatches = 0
            iNoOfPayments = 0

            ' New 24.02.2010
            dTotalOmkostning = 0
            dTotalAmount = 0
            ' End New

            oXMLWriter = oChildXMLElement.CreateNavigator().AppendChild

            ' The writer obtained from the navigator's AppendChild commits its nodes into the
            ' bankfile element only when it is closed, which End Using does. The SelectSingleNode
            ' query after the loop depends on that having happened.
            Using oXMLWriter

                For Each oBabelFile In oBabelFiles

                    ' bDoExport becomes True as soon as any payment in any batch passes the
                    ' selection test. Only then is anything written for this BabelFile.
                    bDoExport = False
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            If bMultiFiles = False Then
                                bDoExport = True
                            Else
                                ' Under Option Compare Text, this comparison and the client
                                ' comparison ignore case. An empty VB_ClientNo is accepted
                                ' whatever sClientNo holds.
                                If oPayment.I_Account = sI_Account Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bDoExport = True
                                        End If
                                    Else
                                        bDoExport = True
                                    End If
                                End If
                            End If
                            ' Leaves both loops at the first match, because one qualifying payment
                            ' is enough to export the file.
                            If bDoExport Then Exit For
                        Next oPayment
                        If bDoExport Then Exit For
                    Next oBatch

                    If bDoExport Then

                        ' Set up our filenumbering
                        If Not bNoErrorsWhenOpeningFiles Then
                            ' Read only once, from the first exported BabelFile's profile; later
                            ' BabelFiles continue the same counter. For example, SeqNoTotal 100
                            ' and three written payments give bankpayment_id 100, 101 and 102, and
                            ' 103 is stored back at the end.
                            iFilesetup_ID = oBabelFile.VB_Profile.FileSetups(1).SeqNoTotal
                            bNoErrorsWhenOpeningFiles = True
                        End If

                        ' These counters restart for every exported BabelFile. The header
                        ' totals after the loop keep running across all exported BabelFiles.
                        iNoOfBatches = 0
                        iNoOfPayments = 0
                        ' New 24.02.2010
                        dTotalAmount = 0
                        ' End New
                        iNoOfBatchesInFile = iNoOfBatchesInFile + 1

                        ' Create elements etc.
                        ' ++++++++++++++++++++++++++++++++++++++++++++++

                        oXMLWriter.WriteStartElement("bankfile_id")
                        ' CREMUL imports are identified by EDI_MessageNo; every other import
                        ' format uses File_id.
                        If oBabelFile.ImportFormat = BabelFiles.FileType.CREMUL Then
                            oXMLWriter.WriteString(Trim$(oBabelFile.EDI_MessageNo))
                        Else
                            oXMLWriter.WriteString(Trim$(oBabelFile.File_id))
                        End If
                        oXMLWriter.WriteEndElement()

                        oXMLWriter.WriteStartElement("filename")
                        oXMLWriter.WriteString(Trim$(oBabelFile.FilenameIn))
                        oXMLWriter.WriteEndElement()

                        oXMLWriter.WriteStartElement("added")
                        ' Built from two Now calls, the date and then the time in 24-hour form (in
                        ' VB6 Format, MM after HH means minutes). The offset is fixed at +01:00
                        ' and the fractional seconds at zero, whatever the machine's time zone,
                        ' giving the shape yyyy-mm-ddThh:mm:ss.0000000+01:00.
                        oXMLWriter.WriteString(VB6.Format(Now, "YYYY-MM-DD") & "T" & VB6.Format(Now, "HH:MM:SS") & ".0000000+01:00")
                        oXMLWriter.WriteEndElement()

                        ' The first addedby written here is the node the header totals are later
                        ' inserted after.
                        oXMLWriter.WriteStartElement("addedby")
                        oXMLWriter.WriteString("PelnoVik")
                        oXMLWriter.WriteEndElement()

                        For Each oBatch In oBabelFile.Batches
                            ' A batch is written when at least one of its payments passes the
                            ' selection test. This scan does not stop at the first hit, which
                            ' gives the same result.
                            bUseThisBatch = False
                            For Each oPayment In oBatch.Payments
                                If bMultiFiles = False Then
                                    bUseThisBatch = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bUseThisBatch = True
                                            End If
                                        Else
                                            bUseThisBatch = True
                                        End If
                                    End If
                                End If
                            Next oPayment

                            If bUseThisBatch = True Then

                                oXMLWriter.WriteStartElement("bankbatch")

                                ' bankbatch_id counts 1, 2, ... within the current BabelFile, so
                                ' two exported BabelFiles inside the one bankfile element both
                                ' start at 1. iNoOfBatchesTotal is never reset and becomes the
                                ' header batchcount.
                                iNoOfBatches = iNoOfBatches + 1
                                iNoOfBatchesTotal = iNoOfBatchesTotal + 1

                                ' New 24.02.2010
                                iNoOfPayments = 0
                                dTotalAmount = 0
                                ' End New

                                oXMLWriter.WriteStartElement("bankbatch_id")
                                oXMLWriter.WriteString(iNoOfBatches.ToString)
                                oXMLWriter.WriteEndElement()

                                oXMLWriter.WriteStartElement("bankaccount")
                                ' The account and the ocr flag are taken from the batch's first
                                ' payment (collection index 1), whether or not that payment is
                                ' itself selected.
                                oXMLWriter.WriteString(oBatch.Payments(1).I_Account)
                                oXMLWriter.WriteEndElement()

                                ' XOKNET 20.08.2012
                                oXMLWriter.WriteStartElement("ocr")
                                ' Val turns PayCode into a number, so codes 510 through 517 give
                                ' true. For example, "512" gives true, while "518" and a
                                ' non-numeric code (Val gives 0) give false.
                                If Val(oBatch.Payments(1).PayCode) > 509 And Val(oBatch.Payments(1).PayCode) < 518 Then
                                    oXMLWriter.WriteString("true")
                                Else
                                    oXMLWriter.WriteString("false")
                                End If
                                oXMLWriter.WriteEndElement()


                                oXMLWriter.WriteStartElement("added")
                                oXMLWriter.WriteString(VB6.Format(Now, "YYYY-MM-DD") & "T" & VB6.Format(Now, "HH:MM:SS") & ".0000000+01:00")
                                oXMLWriter.WriteEndElement()

                                oXMLWriter.WriteStartElement("addedby")
                                oXMLWriter.WriteString("PelnoVik")
                                oXMLWriter.WriteEndElement()

                                For Each oPayment In oBatch.Payments
                                    ' This first pass only counts and sums the selected payments.
                                    ' transactioncount and sum must be written before any
                                    ' bankpayment element, and the forward-only writer cannot go
                                    ' back to add them.
                                    bUseThisPayment = False
                                    If bMultiFiles = False Then
                                        bUseThisPayment = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bUseThisPayment = True
                                                End If
                                            Else
                                                bUseThisPayment = True
                                            End If
                                        End If
                                    End If
                                    If bUseThisPayment = True Then
                                        iNoOfPayments = iNoOfPayments + 1
                                        dTotalAmount = dTotalAmount + oPayment.MON_InvoiceAmount
                                    End If

                                Next oPayment

                                ' This pair is written once per batch with the totals of the
                                ' selected payments. Two selected payments of 100 and 50 give
                                ' transactioncount 2 with sum 150.
                                oXMLWriter.WriteStartElement("transactioncount")
                                oXMLWriter.WriteString(iNoOfPayments.ToString)
                                oXMLWriter.WriteEndElement()

                                oXMLWriter.WriteStartElement("sum")
                                ' Every amount in this file goes through ConvertFromAmountToString
                                ' with the same arguments, so batch, payment and header sums share
                                ' one format.
                                oXMLWriter.WriteString(ConvertFromAmountToString(dTotalAmount, "", "."))
                                oXMLWriter.WriteEndElement()

                                For Each oPayment In oBatch.Payments
                                    ' XNET 14.09.2012 - Add next IF, to check aginst sClientNo
                                    bUseThisPayment = False
                                    If bMultiFiles = False Then
                                        bUseThisPayment = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bUseThisPayment = True
                                                End If
                                            Else
                                                bUseThisPayment = True
                                            End If
                                        End If
                                    End If
                                    ' XNET 14.09.2012 - Add End If to if above
                                    If bUseThisPayment Then

                                        ' Any single written payment makes the function save the
                                        ' file with header totals instead of deleting it.
                                        bExportedPayment = True ' To get theBatch-exportrecord outside Payment

                                        oXMLWriter.WriteStartElement("bankpayment")

                                        ' Collects MON_InvoiceAmount of every written payment
                                        ' across all BabelFiles and becomes the header sum.
                                        ' Batches summing 150 and 70 give a header sum of 220.
                                        dTotalOmkostning = dTotalOmkostning + oPayment.MON_InvoiceAmount

                                        ' check if simulating, then correct accountnumber in header
                                        If Not oPayment.I_Account = sLastAccount Then
                                            If oPayment.VB_ProfileInUse Then
                                                ' Reassigning the ByRef sI_Account changes the value
                                                ' that later selection tests compare against, and
                                                ' also the caller's variable.
                                                sI_Account = oPayment.I_Account
                                                bAccountOK = False
                                                For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                                                    For Each oClient In oFilesetup.Clients
                                                        For Each oaccount In oClient.Accounts
                                                            ' The first matching account across all FileSetups
                                                            ' and Clients wins. The three Exit For statements
                                                            ' end the whole search there.
                                                            If sI_Account = oaccount.Account Then
                                                                sNhg = Trim$(oaccount.GLAccount)
                                                                sLastAccount = oPayment.I_Account
                                                                bAccountOK = True
                                                                Exit For
                                                            End If
                                                        Next oaccount
                                                        If bAccountOK Then
                                                            Exit For
                                                        End If
                                                    Next oClient
                                                    If bAccountOK Then
                                                        Exit For
                                                    End If
                                                Next oFilesetup
                                            End If
                                        End If ' If Not oPayment.I_Account = sLastAccount Then

                                        ' New 29.06.2018
                                        oXMLWriter.WriteStartElement("bankpayment_id")
                                        oXMLWriter.WriteString(iFilesetup_ID.ToString)
                                        ' Incremented after writing, so the value stored back at
                                        ' the end is the next unused number.
                                        iFilesetup_ID = iFilesetup_ID + 1
                                        oXMLWriter.WriteEndElement()

                                        oXMLWriter.WriteStartElement("textcode")
                                        oXMLWriter.WriteString(oPayment.PayCode.Trim)
                                        oXMLWriter.WriteEndElement()

                                        oXMLWriter.WriteStartElement("amount")
                                        oXMLWriter.WriteString(ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", "."))
                                        oXMLWriter.WriteEndElement()

                                        oXMLWriter.WriteStartElement("currencycode")
                                        oXMLWriter.WriteString(oPayment.MON_InvoiceCurrency)
                                        oXMLWriter.WriteEndElement()

                                        oXMLWriter.WriteStartElement("originallypaidamount")
                                        oXMLWriter.WriteString(ConvertFromAmountToString(oPayment.MON_OriginallyPaidAmount, "", "."))
                                        oXMLWriter.WriteEndElement()

                                        oXMLWriter.WriteStartElement("originallypaidcurrencycode")
                                        oXMLWriter.WriteString(oPayment.MON_OriginallyPaidCurrency)
                                        oXMLWriter.WriteEndElement()

                                        oXMLWriter.WriteStartElement("charges")
                                        oXMLWriter.WriteString(ConvertFromAmountToString(oPayment.MON_ChargesAmount, "", "."))
                                        oXMLWriter.WriteEndElement()

                                        ' This is a string comparison. An 8-digit yyyymmdd value
                                        ' sorts like the date it holds, so empty or all-zero
                                        ' dates, and 19900101 itself, produce no element.
                                        If oPayment.DATE_Value > "19900101" Then
                                            oXMLWriter.WriteStartElement("valuedate")
                                            ' Only the date part comes from StringToDate; the time
                                            ' is fixed at midnight with the same +01:00 offset.
                                            oXMLWriter.WriteString(VB6.Format(StringToDate(oPayment.DATE_Value), "YYYY-MM-DD") & "T00:00:00.0000000+01:00")
                                            oXMLWriter.WriteEndElement()
                                        End If

                                        If oPayment.DATE_Payment > "19900101" Then
                                            oXMLWriter.WriteStartElement("postdate")
                                            oXMLWriter.WriteString(VB6.Format(StringToDate(oPayment.DATE_Payment), "YYYY-MM-DD") & "T00:00:00.0000000+01:00")
                                            oXMLWriter.WriteEndElement()
                                        End If

                                        ' The optional payer and reference elements are written
                                        ' only when EmptyString does not report the value empty.
                                        ' Absent data therefore gives no element rather than an
                                        ' empty one.
                                        If Not EmptyString(oPayment.REF_Bank1) Then
                                            oXMLWriter.WriteStartElement("bankref")
                                            oXMLWriter.WriteString(oPayment.REF_Bank1)
                                            oXMLWriter.WriteEndElement()
                                        End If

                                        If Not EmptyString(oPayment.REF_Bank2) Then
                                            oXMLWriter.WriteStartElement("archiveref")
                                            oXMLWriter.WriteString(oPayment.REF_Bank2)
                                            oXMLWriter.WriteEndElement()
                                        End If

                                        If Not EmptyString(oPayment.E_Name) Then
                                            oXMLWriter.WriteStartElement("payername")
                                            oXMLWriter.WriteString(oPayment.E_Name)
                                            oXMLWriter.WriteEndElement()
                                        End If

                                        If Not EmptyString(oPayment.E_Adr1) Then
                                            oXMLWriter.WriteStartElement("payeraddress1")
                                            oXMLWriter.WriteString(oPayment.E_Adr1)
                                            oXMLWriter.WriteEndElement()
                                        End If

                                        If Not EmptyString(oPayment.E_Adr2) Then
                                            oXMLWriter.WriteStartElement("payeraddress2")
                                            oXMLWriter.WriteString(oPayment.E_Adr2)
                                            oXMLWriter.WriteEndElement()
                                        ElseIf Not EmptyString(oPayment.E_Adr3) Then
                                            oXMLWriter.WriteStartElement("payeraddress2")
                                            oXMLWriter.WriteString(oPayment.E_Adr3)
                                            oXMLWriter.WriteEndElement()
                                        End If

                                        If Not EmptyString(oPayment.E_Zip) Then
                                            oXMLWriter.WriteStartElement("payerzip")
                                            oXMLWriter.WriteString(oPayment.E_Zip)
                                            oXMLWriter.WriteEndElement()
                                        End If

                                        If Not EmptyString(oPayment.E_City) Then
                                            oXMLWriter.WriteStartElement("payerplace")
                                            oXMLWriter.WriteString(oPayment.E_City)
                                            oXMLWriter.WriteEndElement()
                                        End If

                                        ' Only an account whose trimmed length is exactly 11
                                        ' characters is written, and it is written as held,
                                        ' untrimmed.
                                        If Len(Trim$(oPayment.E_Account)) = 11 Then
                                            oXMLWriter.WriteStartElement("payerbankaccount")
                                            oXMLWriter.WriteString(oPayment.E_Account)
                                            oXMLWriter.WriteEndElement()
                                        End If

                                        ' payermessage joins the free texts of all invoices with
                                        ' no separator and trims only the ends. For example, "Inv
                                        ' 1 " and "paid" give "Inv 1 paid".
                                        sMessage = ""
                                        For Each oInvoice In oPayment.Invoices
                                            For Each oFreetext In oInvoice.Freetexts
                                                sMessage = sMessage & oFreetext.Text
                                            Next
                                        Next
                                        If Not EmptyString(sMessage) Then
                                            oXMLWriter.WriteStartElement("payermessage")
                                            oXMLWriter.WriteString(sMessage.Trim)
                                            oXMLWriter.WriteEndElement()
                                        End If

                                        ' Writes one specification per invoice. Unlike the
                                        ' optional payment fields above, its four children are
                                        ' always present, and a Nothing InvoiceNo becomes an empty
                                        ' element.
                                        For Each oInvoice In oPayment.Invoices

                                            oXMLWriter.WriteStartElement("specification")

                                            oXMLWriter.WriteStartElement("amountdetail")
                                            oXMLWriter.WriteString(ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", "."))
                                            oXMLWriter.WriteEndElement()

                                            oXMLWriter.WriteStartElement("KID")
                                            oXMLWriter.WriteString(oInvoice.Unique_Id.Trim)
                                            oXMLWriter.WriteEndElement()

                                            oXMLWriter.WriteStartElement("invoiceno")
                                            If oInvoice.InvoiceNo Is Nothing Then
                                                oXMLWriter.WriteString("")
                                            Else
                                                oXMLWriter.WriteString(CStr(oInvoice.InvoiceNo.Trim))
                                            End If
                                            oXMLWriter.WriteEndElement()

                                            ' The text element holds only this invoice's free
                                            ' texts, whereas payermessage above joins those of
                                            ' every invoice.
                                            sMessage = String.Empty
                                            oXMLWriter.WriteStartElement("text")
                                            For Each oFreetext In oInvoice.Freetexts
                                                sMessage = sMessage & oFreetext.Text
                                            Next
                                            oXMLWriter.WriteString(sMessage)
                                            oXMLWriter.WriteEndElement()

                                            oXMLWriter.WriteEndElement()

                                        Next oInvoice

                                        oXMLWriter.WriteStartElement("added")
                                        oXMLWriter.WriteString(VB6.Format(Now, "YYYY-MM-DD") & "T" & VB6.Format(Now, "HH:MM:SS") & ".0000000+01:00")
                                        oXMLWriter.WriteEndElement()

                                        oXMLWriter.WriteStartElement("addedby")
                                        oXMLWriter.WriteString("PelnoVik")
                                        oXMLWriter.WriteEndElement()

                                        ' Set for every payment written here, and only for those.
                                        oPayment.Exported = True

                                        oXMLWriter.WriteEndElement()
                                    End If  ' If bUseThisPayment Then
                                Next oPayment

                                ' skriv ut Batch oppsummering
                                iNoOfPayments_zendelor = iNoOfPayments_zendelor + iNoOfPayments

                                ' Closes the bankbatch element, whose children are the batch
                                ' fields, transactioncount, sum and then the bankpayment elements.
                                oXMLWriter.WriteEndElement()

                            End If  ' if bUseThisBatch = True Then
                        Next oBatch ' next batch
                    End If 'If bDoExport Then
                Next oBabelFile

            End Using

            ' ++++++++++++++++++++++++++++++

            ' Add totals to the file header
            If bExportedPayment Then
                ' SelectSingleNode returns the first addedby directly under bankfile, which is the
                ' one from the first exported BabelFile's header. The totals therefore appear only
                ' once, after that header.
                oXMLNode_FirstAfter = oXMLDoc.SelectSingleNode("BankFile/bankfile/addedby")

                ' Each InsertAfter uses the same reference node, so later inserts land before
                ' earlier ones. The final order is addedby, transactioncount, batchcount, sum.
                oXMLNewElement = oXMLDoc.CreateElement("sum")
                oXMLNewElement.InnerText = ConvertFromAmountToString(dTotalOmkostning, "", ".")
                oChildXMLElement.InsertAfter(oXMLNewElement, oXMLNode_FirstAfter)

                oXMLNewElement = oXMLDoc.CreateElement("batchcount")
                oXMLNewElement.InnerText = iNoOfBatchesTotal.ToString
                oChildXMLElement.InsertAfter(oXMLNewElement, oXMLNode_FirstAfter)

                oXMLNewElement = oXMLDoc.CreateElement("transactioncount")
                ' The header transactioncount is the sum of all per-batch counts; batches with 2
                ' and 3 selected payments give 5.
                oXMLNewElement.InnerText = iNoOfPayments_zendelor.ToString
                oChildXMLElement.InsertAfter(oXMLNewElement, oXMLNode_FirstAfter)

                ' This only declares the creno prefix on the root. No element here is created with
                ' it, so all elements stay in no namespace.
                oXMLElement.SetAttribute("xmlns:creno", "http://tempuri.org/Bankfile.xsd")

                ' Changed to savefile 24.02.2010
                Using sw As New IO.StreamWriter(sFilenameOut, False, oEncoder)
                    sw.Write(oXMLDoc.OuterXml)
                    sw.Close()
                End Using
            Else
                ' Delete file since no exports
                oFs = New Scripting.FileSystemObject
                ' With no written payment, nothing is saved and the file at sFilenameOut is
                ' removed. The True argument forces deletion of a read-only file.
                oFs.DeleteFile(sFilenameOut, True)
            End If

            ' Write back current depositnumbers etc.:
            ' Check for bNoErrorsWhenOpeningFiles
            If bNoErrorsWhenOpeningFiles Then
                ' Runs only when some BabelFile was exported. The next sequence number and the
                ' status values go to the first FileSetup of oBabelFiles' profile.
                oBabelFiles.VB_Profile.FileSetups(1).SeqNoTotal = iFilesetup_ID
                oBabelFiles.VB_Profile.Status = 2
                oBabelFiles.VB_Profile.FileSetups(1).Status = 1
            End If

        Catch ex As Exception
            ' Any failure, including one while saving or deleting, is wrapped with the function
            ' name, the payment variable as last iterated (Nothing if the failure came before any
            ' payment loop) and the output file name.
            Throw New Payment.PaymentException("Function: WriteINS2000_InPayment" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)
        Finally
            ' The FileSystemObject exists only when the delete branch ran; this releases the
            ' reference.
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try
        Return True

    End Function

End Module
