' Builds an XML payment export from a BabelFiles collection, writing one ACCOUNT element per
' selected payment under a GJENESISEXPORT root when bThisIsPhilippines is set and under
' INS2000EXPORT otherwise. In the Philippines variant, a first pass scans every status code to
' decide whether the whole run is reported as rejected. Also in that variant, each payment's
' invoice amounts and texts are merged into a single PAYMENT element. Selection is done in three
' nested passes (BabelFile, Batch, Payment) that share one account and client-number filter, and
' payments that are written are flagged Exported. The document is built in memory through an
' XmlWriter and saved to sFilenameOut only if at least one ACCOUNT was written; it is then checked
' against an XSD schema when one can be found. Any failure is rethrown as a PaymentException
' naming the variant and the payment last reached.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Collections
Imports valdeNia.BabelFiles

Partial Module WriteSpecificERP

    ' Writes the INS2000 export, with a variant for the Philippines
    Public Function WriteINS2000(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByRef bThisIsPhilippines As Boolean) As Boolean
        Dim oFs As Scripting.FileSystemObject
        Dim sOldI_Account As String
        ' nAmountSum is reset for each payment and used only by the Philippines variant, where it
        ' holds the sum of that payment's invoice amounts.
        Dim nAmountSum As Double, nFeeSum As Double, nCount As Double
        Dim bExportoBabelFile As Boolean
        Dim bExportoBatch As Boolean
        Dim bExportoPayment As Boolean
        Dim nDelta As Double
        Dim lCounter As Double
        Dim bFirstTimeThroughHere As Boolean
        Dim bFirstBabel As Boolean
        Dim bReturnValue As Boolean
        Dim bDebitThisAccount As Boolean
        Dim sReportText As String
        Dim sTmp As String
        Dim bAccountFound As Boolean
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim iLedgerCode As Integer
        ' The whole export is assembled in this in-memory document and reaches disk only through
        ' the single Save call after the write loop.
        Dim oGARVETRA As New System.Xml.XmlDocument
        Dim xmlDeclarationToAdd As System.Xml.XmlDeclaration
        Dim xmlElementToAdd As System.Xml.XmlElement
        Dim bExported As Boolean
        Dim bAfterCancelledExport As Boolean
        Dim nTotalSeqNo As Integer
        Dim bFound As Boolean = False
        Dim bPreview As Boolean = True
        Dim iReportType As BabelFiles.ControlLevel
        Dim oXMLValidate As valdeNia.BBXML_Validate
        Dim colValidationErrors As New System.Collections.ArrayList
        Dim sValidationError As String
        Dim bValidationError As Boolean = False

        Try

            bExported = False
            bExportoBabelFile = False
            bExportoPayment = False
            bFirstTimeThroughHere = True
            ' Holds the last account that was matched in the profile, so the profile lookup is
            ' repeated only when the sending account changes. It starts empty, so the first
            ' payment with a non-empty account triggers a lookup.
            sOldI_Account = ""
            bAfterCancelledExport = False
            bValidationError = False

            ' Only "00", "01" and "02" count as acceptable at BabelFile, Batch, Payment and
            ' Invoice level. The Exit For statements only shorten the scan, because the flag stays
            ' set once raised. Example: a single invoice with status "12" among otherwise all-"00"
            ' data still marks every payment in the file with FILETYPE I.
            If bThisIsPhilippines Then
                For Each oBabelFile In oBabelFiles
                    If oBabelFile.StatusCode <> "00" And oBabelFile.StatusCode <> "01" And oBabelFile.StatusCode <> "02" Then
                        bValidationError = True
                        Exit For
                    End If
                    For Each oBatch In oBabelFile.Batches
                        If oBatch.StatusCode <> "00" And oBatch.StatusCode <> "01" And oBatch.StatusCode <> "02" Then
                            bValidationError = True
                            Exit For
                        End If
                        If bValidationError Then
                            Exit For
                        End If
                        For Each oPayment In oBatch.Payments
                            If oPayment.StatusCode <> "00" And oPayment.StatusCode <> "01" And oPayment.StatusCode <> "02" Then
                                bValidationError = True
                                Exit For
                            End If
                            For Each oInvoice In oPayment.Invoices
                                If oInvoice.StatusCode <> "00" And oInvoice.StatusCode <> "01" And oInvoice.StatusCode <> "02" Then
                                    bValidationError = True
                                    Exit For
                                End If
                            Next oInvoice
                        Next oPayment
                    Next oBatch
                Next oBabelFile
            End If

            'Create the XML document
            oGARVETRA.PreserveWhitespace = True
            ' DocumentElement is still Nothing here, so the declaration is inserted at the end of
            ' the empty document and becomes ChildNodes(0). The root element appended next becomes
            ' ChildNodes(1), which the save check after the loop relies on.
            xmlDeclarationToAdd = oGARVETRA.CreateXmlDeclaration("1.0", "UTF-8", "")
            oGARVETRA.InsertBefore(xmlDeclarationToAdd, oGARVETRA.DocumentElement)
            If bThisIsPhilippines Then
                xmlElementToAdd = oGARVETRA.CreateElement("GJENESISEXPORT")
            Else
                xmlElementToAdd = oGARVETRA.CreateElement("INS2000EXPORT")
            End If
            oGARVETRA.AppendChild(xmlElementToAdd)

            ' XPathNavigator.AppendChild returns a writer that adds content as children of the
            ' root element. The nodes are committed to the document when the writer is closed,
            ' which is why the HasChildNodes check and the Save come after End Using.
            Using oWriter As System.Xml.XmlWriter = oGARVETRA.DocumentElement.CreateNavigator().AppendChild

                For Each oBabelFile In oBabelFiles

                    'We will only record BabelFiles/profile with a clientnumber
                    bExportoBabelFile = False
                    ' This first pass only decides whether the BabelFile has any payment that
                    ' passes the filter. With bMultiFiles False, any file with at least one
                    ' payment qualifies. Otherwise a payment qualifies when its I_Account equals
                    ' sI_Account (or sI_Account is empty) and its VB_ClientNo is either empty or
                    ' equal to sClientNo. Example: with sClientNo "7", a payment with client "7"
                    ' or with no client number qualifies, and one with client "8" does not.
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            If bMultiFiles = False Then
                                bExportoBabelFile = True


                            ElseIf oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bExportoBabelFile = True

                                    End If
                                Else
                                    bExportoBabelFile = True

                                End If
                            End If
                            If bExportoBabelFile Then
                                Exit For
                            End If
                        Next oPayment
                        If bExportoBabelFile Then
                            Exit For
                        End If
                    Next oBatch

                    If bExportoBabelFile Then
                        ' The batches' country codes are transformed with last argument 2 before
                        ' any element of this file is written. The call after the batch loop
                        ' repeats the transformation with argument 1, so the two calls bracket the
                        ' write loop and should stay paired.
                        bReturnValue = bb_utils.TransformCountryCodes(oBabelFile.Batches, True, True, 2)
                        For Each oBatch In oBabelFile.Batches
                            ' Same filter at batch level: a batch is opened as soon as one of its
                            ' payments qualifies. A batch with no qualifying payment is skipped
                            ' entirely, so its cancelled payments are not flagged Exported either.
                            bExportoBatch = False
                            For Each oPayment In oBatch.Payments
                                If bMultiFiles = False Then
                                    ' one single file out
                                    bExportoBatch = True
                                    Exit For
                                ElseIf oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bExportoBatch = True
                                            Exit For
                                        End If
                                    Else
                                        bExportoBatch = True
                                        Exit For
                                    End If
                                End If
                            Next
                            If bExportoBatch Then
                                For Each oPayment In oBatch.Payments
                                    ' Every payment of an opened batch is revisited and filtered
                                    ' again individually, so non-qualifying payments inside a
                                    ' qualifying batch are passed over without output.
                                    bExportoPayment = False
                                    If bMultiFiles = False Then
                                        bExportoPayment = True
                                    ElseIf oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bExportoPayment = True
                                            End If
                                        Else
                                            bExportoPayment = True
                                        End If
                                    End If

                                    ' A cancelled payment is never written, even when it passes
                                    ' the filter, but it is still flagged Exported so it counts as
                                    ' handled.
                                    If oPayment.Cancel Then
                                        bExportoPayment = False
                                        oPayment.Exported = True
                                    End If

                                    If bExportoPayment Then
                                        oWriter.WriteStartElement("ACCOUNT")

                                        ' Because of Option Compare Text, this comparison is
                                        ' case-insensitive, as are the account and client-number
                                        ' filters. The profile search walks FileSetups, Clients
                                        ' and Accounts and leaves all three loops on the first
                                        ' Account equal to the payment's I_Account. sOldI_Account
                                        ' changes only on a match, so an account missing from the
                                        ' profile is searched again for each of its payments.
                                        If oPayment.I_Account <> sOldI_Account Then
                                            ' Ny regnskap. Denne fra profile.
                                            If oPayment.VB_ProfileInUse Then

                                                ' The lookup compares this payment's own account, so the
                                                ' ByRef sI_Account filter is left as the caller passed it.
                                                bAccountFound = False
                                                For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                                                    For Each oClient In oFilesetup.Clients
                                                        For Each oaccount In oClient.Accounts
                                                            If oPayment.I_Account = oaccount.Account Then
                                                                sTmp = Trim$(oaccount.GLAccount)
                                                                sOldI_Account = oPayment.I_Account
                                                                bAccountFound = True
                                                                Exit For
                                                            End If
                                                        Next oaccount
                                                        If bAccountFound Then
                                                            Exit For
                                                        End If
                                                    Next oClient
                                                    If bAccountFound Then
                                                        Exit For
                                                    End If
                                                Next oFilesetup
                                            End If

                                        End If

                                        oWriter.WriteStartElement("FILETYPE")
                                        ' Select Case True takes the first true case. In the
                                        ' Philippines variant with any bad status the type is "I",
                                        ' whatever the payment's own status. Otherwise status "00"
                                        ' gives "E", and every other status, including "01" and
                                        ' "02", gives "R".
                                        Select Case True
                                            Case bThisIsPhilippines And bValidationError
                                                oWriter.WriteString("I")
                                            Case (oPayment.StatusCode = "00") '-> OK
                                                oWriter.WriteString("E")
                                            Case Else
                                                oWriter.WriteString("R")
                                        End Select
                                        oWriter.WriteEndElement()

                                        oWriter.WriteStartElement("BANACCSENDER")
                                        oWriter.WriteString(oPayment.I_Account)
                                        oWriter.WriteEndElement()

                                        ' Optional elements are written only when their source
                                        ' field is not empty, so absent data is left out rather
                                        ' than written as an empty element. The element order
                                        ' stays fixed, and the schema check later sees exactly
                                        ' this order.
                                        If Not EmptyString(oPayment.MON_InvoiceCurrency) Then
                                            oWriter.WriteStartElement("CCYCODE")
                                            oWriter.WriteString(oPayment.MON_InvoiceCurrency)
                                            oWriter.WriteEndElement()
                                        End If

                                        If Not EmptyString(oPayment.E_Account) Then
                                            oWriter.WriteStartElement("BANACCRECEIVER")
                                            oWriter.WriteString(oPayment.E_Account)
                                            oWriter.WriteEndElement()
                                        End If

                                        If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                            oWriter.WriteStartElement("RECEIVERSWIFT")
                                            oWriter.WriteString(oPayment.BANK_SWIFTCode)
                                            oWriter.WriteEndElement()
                                        End If

                                        If Not EmptyString(oPayment.E_Name) Then
                                            oWriter.WriteStartElement("RECEIVERNAME")
                                            oWriter.WriteString(oPayment.E_Name)
                                            oWriter.WriteEndElement()
                                        End If

                                        If Not EmptyString(oPayment.E_Adr1) Then
                                            oWriter.WriteStartElement("RECEIVERADDRESS1")
                                            oWriter.WriteString(oPayment.E_Adr1)
                                            oWriter.WriteEndElement()
                                        End If

                                        If Not EmptyString(oPayment.E_Adr2) Then
                                            oWriter.WriteStartElement("RECEIVERADDRESS2")
                                            oWriter.WriteString(oPayment.E_Adr2)
                                            oWriter.WriteEndElement()
                                        End If

                                        ' Zip and city take precedence over E_Adr3. If either one
                                        ' is present, they are joined with a space, so a missing
                                        ' part leaves a leading or trailing space. E_Adr3 is used
                                        ' only when both zip and city are empty.
                                        If (Not EmptyString(oPayment.E_Zip)) Or (Not EmptyString(oPayment.E_City)) Then
                                            oWriter.WriteStartElement("RECEIVERADDRESS3")
                                            oWriter.WriteString(oPayment.E_Zip & " " & oPayment.E_City)
                                            oWriter.WriteEndElement()
                                        ElseIf Not EmptyString(oPayment.E_Adr3) Then
                                            oWriter.WriteStartElement("RECEIVERADDRESS3")
                                            oWriter.WriteString(oPayment.E_Adr3)
                                            oWriter.WriteEndElement()
                                        End If

                                        If Not EmptyString(oPayment.E_CountryCode) Then
                                            oWriter.WriteStartElement("RECEIVERCOUNTRY")
                                            oWriter.WriteString(oPayment.E_CountryCode)
                                            oWriter.WriteEndElement()
                                        End If

                                        If Not EmptyString(oPayment.BANK_Name) Then
                                            oWriter.WriteStartElement("RECEIVERBANKNAME")
                                            oWriter.WriteString(oPayment.BANK_Name)
                                            oWriter.WriteEndElement()
                                        End If

                                        If Not EmptyString(oPayment.BANK_Adr1) Then
                                            oWriter.WriteStartElement("RECEIVERBANKADDRESS1")
                                            oWriter.WriteString(oPayment.BANK_Adr1)
                                            oWriter.WriteEndElement()
                                        End If

                                        If Not EmptyString(oPayment.BANK_Adr2) Then
                                            oWriter.WriteStartElement("RECEIVERBANKADDRESS2")
                                            oWriter.WriteString(oPayment.BANK_Adr2)
                                            oWriter.WriteEndElement()
                                        End If

                                        If Not EmptyString(oPayment.BANK_Adr3) Then
                                            oWriter.WriteStartElement("RECEIVERBANKADDRESS3")
                                            oWriter.WriteString(oPayment.BANK_Adr3)
                                            oWriter.WriteEndElement()
                                        End If

                                        If Not EmptyString(oPayment.BANK_CountryCode) Then
                                            oWriter.WriteStartElement("RECEIVERBANKCOUNTRY")
                                            oWriter.WriteString(oPayment.BANK_CountryCode)
                                            oWriter.WriteEndElement()
                                        End If

                                        If Not EmptyString(oPayment.BANK_SWIFTCodeCorrBank) Then
                                            oWriter.WriteStartElement("RECEIVERCORRESPONDENCE")
                                            oWriter.WriteString(oPayment.BANK_SWIFTCodeCorrBank)
                                            oWriter.WriteEndElement()
                                        End If

                                        If Not EmptyString(oPayment.BANK_BranchNo) Then
                                            oWriter.WriteStartElement("RECEIVERBANKCODE")
                                            oWriter.WriteString(oPayment.BANK_BranchNo)
                                            oWriter.WriteEndElement()
                                        End If

                                        ' DATE_Payment is compared as a string against the
                                        ' threshold, which orders correctly because the value is
                                        ' held as eight digits, year then month then day. Empty or
                                        ' older values leave PAYDATE out. Characters 1-4, 5-6 and
                                        ' 7-8 are joined with hyphens, turning yyyyMMdd into
                                        ' yyyy-MM-dd.
                                        If oPayment.DATE_Payment > "19900101" Then
                                            oWriter.WriteStartElement("PAYDATE")
                                            oWriter.WriteString(VB.Left(oPayment.DATE_Payment, 4) & "-" & Mid(oPayment.DATE_Payment, 5, 2) & "-" & VB.Right(oPayment.DATE_Payment, 2))
                                            oWriter.WriteEndElement()
                                        End If

                                        ' VALUEDATE follows the same eight-digit comparison and
                                        ' reformatting as PAYDATE, applied to DATE_Value.
                                        If oPayment.DATE_Value > "19900101" Then
                                            oWriter.WriteStartElement("VALUEDATE")
                                            oWriter.WriteString(VB.Left(oPayment.DATE_Value, 4) & "-" & Mid(oPayment.DATE_Value, 5, 2) & "-" & VB.Right(oPayment.DATE_Value, 2))
                                            oWriter.WriteEndElement()
                                        End If

                                        ' The rejection fields carry each payment's own StatusCode
                                        ' and StatusText, so in a failed Philippines run payments
                                        ' whose status is "00" receive them as well.
                                        If bThisIsPhilippines And bValidationError Then
                                            oWriter.WriteStartElement("REJECTIONCODE")
                                            oWriter.WriteString(oPayment.StatusCode)
                                            oWriter.WriteEndElement()

                                            oWriter.WriteStartElement("REJECTIONREASON")
                                            oWriter.WriteString(oPayment.StatusText)
                                            oWriter.WriteEndElement()

                                        End If

                                        ' For the Philippines variant, all invoice amounts of the
                                        ' payment are summed and their texts merged before the
                                        ' PAYMENT loop, because only one PAYMENT element is
                                        ' written per payment. iLedgerCode acts only as a counter
                                        ' here, so "; " separates the entries from the second
                                        ' invoice on.
                                        sReportText = ""
                                        nAmountSum = 0
                                        iLedgerCode = 1
                                        If bThisIsPhilippines Then
                                            For Each oInvoice In oPayment.Invoices
                                                nAmountSum = nAmountSum + oInvoice.MON_InvoiceAmount
                                                If iLedgerCode > 1 Then
                                                    sReportText = sReportText & "; "
                                                End If
                                                ' Each entry is "Amount: " plus the invoice amount
                                                ' formatted by ConvertFromAmountToString with "." as
                                                ' separator, followed by the trimmed first Freetext
                                                ' line only. Example: invoices of 100 and 250 give
                                                ' nAmountSum 350, and the message holds two entries
                                                ' joined by "; ".
                                                sReportText = sReportText & "Amount: " & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, , ".")
                                                If oInvoice.Freetexts.Count > 0 Then
                                                    sReportText = sReportText & " " & oInvoice.Freetexts.Item(1).Text.Trim
                                                End If
                                                iLedgerCode = iLedgerCode + 1
                                            Next
                                            ' Every comma in the merged message becomes a period,
                                            ' including commas inside the freetext.
                                            sReportText = sReportText.Replace(",", ".")
                                        End If

                                        ' In the INS2000 variant each invoice becomes its own
                                        ' PAYMENT element. In the Philippines variant the loop
                                        ' exits after the first invoice, so that single element
                                        ' carries the summed amount and the first invoice's
                                        ' reference.
                                        For Each oInvoice In oPayment.Invoices
                                            oWriter.WriteStartElement("PAYMENT")
                                            oWriter.WriteStartElement("TRANSACTIONID")
                                            If bThisIsPhilippines Then
                                                oWriter.WriteString("")
                                            Else
                                                ' REF_Own is passed to xDelim with "-" and position
                                                ' 1 here, and with position 2 for OURREF below, so
                                                ' both elements come from the same reference. The
                                                ' Philippines variant writes an empty TRANSACTIONID
                                                ' and uses the whole trimmed REF_Own as OURREF.
                                                oWriter.WriteString(xDelim(oInvoice.REF_Own, "-", 1, "", "", ""))
                                            End If
                                            oWriter.WriteEndElement()


                                            oWriter.WriteStartElement("AMOUNT")
                                            If bThisIsPhilippines Then
                                                oWriter.WriteString(ConvertFromAmountToString(nAmountSum, , "."))
                                            Else
                                                oWriter.WriteString(ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, , "."))
                                            End If


                                            oWriter.WriteEndElement()

                                            ' INS2000 rebuilds the message for each invoice by
                                            ' concatenating all of that invoice's freetexts with
                                            ' no separator. The Philippines variant keeps the
                                            ' merged text built before the loop.
                                            If Not bThisIsPhilippines Then
                                                sReportText = ""
                                                For Each oFreetext In oInvoice.Freetexts
                                                    sReportText = sReportText & oFreetext.Text
                                                Next
                                            End If

                                            ' MESSAGE is omitted whenever the text is empty, so an
                                            ' invoice without freetext produces no MESSAGE
                                            ' element.
                                            If Not EmptyString(sReportText) Then
                                                oWriter.WriteStartElement("MESSAGE")
                                                oWriter.WriteString(sReportText)
                                                oWriter.WriteEndElement()
                                            End If
                                            ' Priority and both charge flags are read from the
                                            ' payment, so they repeat identically in every PAYMENT
                                            ' element under one ACCOUNT. For the charges, True
                                            ' gives "OUR" and False gives "BEN".
                                            oWriter.WriteStartElement("PRIORITY")
                                            If oPayment.Priority Then
                                                oWriter.WriteString("1")
                                            Else
                                                oWriter.WriteString("0")
                                            End If
                                            oWriter.WriteEndElement()

                                            oWriter.WriteStartElement("EXPENSESDOMESTIC")
                                            If oPayment.MON_ChargeMeDomestic Then
                                                oWriter.WriteString("OUR")
                                            Else
                                                oWriter.WriteString("BEN")
                                            End If
                                            oWriter.WriteEndElement()

                                            oWriter.WriteStartElement("EXPENSESFOREIGN")
                                            If oPayment.MON_ChargeMeAbroad Then
                                                oWriter.WriteString("OUR")
                                            Else
                                                oWriter.WriteString("BEN")
                                            End If
                                            oWriter.WriteEndElement()

                                            ' REF_Bank2 is used only when REF_Bank1 is empty, so
                                            ' at most one BANKREF element is written.
                                            If Not EmptyString(oPayment.REF_Bank1) Then
                                                oWriter.WriteStartElement("BANKREF")
                                                oWriter.WriteString(oPayment.REF_Bank1)
                                                oWriter.WriteEndElement()
                                            ElseIf Not EmptyString(oPayment.REF_Bank2) Then
                                                oWriter.WriteStartElement("BANKREF")
                                                oWriter.WriteString(oPayment.REF_Bank2)
                                                oWriter.WriteEndElement()
                                            End If


                                            ' IsEqualAmount against 0 leaves out CCYRATE and
                                            ' AMTLOCAL when their values are zero. CCYRATE is
                                            ' written with CStr, so its decimal separator follows
                                            ' the current culture, while the amounts are formatted
                                            ' with "." explicitly.
                                            If Not IsEqualAmount(oPayment.MON_AccountExchRate, 0) Then
                                                oWriter.WriteStartElement("CCYRATE")
                                                oWriter.WriteString(CStr(oPayment.MON_AccountExchRate))
                                                oWriter.WriteEndElement()
                                            End If

                                            If Not IsEqualAmount(oInvoice.MON_AccountAmount, 0) Then
                                                oWriter.WriteStartElement("AMTLOCAL")
                                                oWriter.WriteString(ConvertFromAmountToString(oInvoice.MON_AccountAmount, , "."))
                                                oWriter.WriteEndElement()
                                            End If

                                            oWriter.WriteStartElement("OURREF")
                                            If bThisIsPhilippines Then
                                                oWriter.WriteString(oInvoice.REF_Own.Trim)
                                            Else
                                                oWriter.WriteString(Trim(xDelim(oInvoice.REF_Own, "-", 2, "", "", "")))
                                            End If
                                            oWriter.WriteEndElement()

                                            oWriter.WriteEndElement() 'end of PAYMENT
                                            If bThisIsPhilippines Then
                                                'We only export one payment
                                                Exit For
                                            End If

                                        Next oInvoice
                                        ' Exported is set only after all PAYMENT elements of the
                                        ' payment are written, so an exception part-way through
                                        ' leaves the flag unset.
                                        oPayment.Exported = True
                                        oWriter.WriteEndElement() ' End account element.
                                    End If
                                Next oPayment

                            End If
                        Next
                        ' Repeats the country-code transformation with argument 1 once all batches
                        ' of this BabelFile have been written.
                        bReturnValue = bb_utils.TransformCountryCodes(oBabelFile.Batches, True, True, 1)
                    End If
                Next oBabelFile

            End Using

            ' The save is skipped when no ACCOUNT was written, because the root then has no
            ' children. An empty selection therefore creates no file and the function still
            ' returns True.
            If oGARVETRA.ChildNodes(1).HasChildNodes Then 'Only save if something is written to the file.
                oGARVETRA.Save(sFilenameOut)

                ' Validate final file against XML-schema
                oFs = New Scripting.FileSystemObject
                bFound = False
                ' The schema file is looked up in a fixed development folder when RunTime() is
                ' False and in the application folder otherwise. If it is absent, validation is
                ' skipped and the saved file stands as written.
                If RunTime() = False Then
                    ' first try to pick up xsd-file while running in VS
                    If oFs.FileExists("C:\Projects.net\PelnoVik\PelnoVikEXE\bin\x86\Release\ins2000export.xsd") = False Then
                        bFound = False
                    Else
                        bFound = True
                        oXMLValidate = New BBXML_Validate
                        oXMLValidate.SchemaFile = "C:\Projects.net\PelnoVik\PelnoVikEXE\bin\x86\Release\ins2000export.xsd"
                    End If
                Else
                    ' then try in application folder (PelnoVik-folder)
                    If oFs.FileExists(My.Application.Info.DirectoryPath & "\ins2000export.xsd") = False Then
                        bFound = False
                    Else
                        bFound = True
                        oXMLValidate = New BBXML_Validate
                        oXMLValidate.SchemaFile = My.Application.Info.DirectoryPath & "\ins2000export.xsd"
                    End If
                End If

                If bFound Then
                    oXMLValidate.XMLFileToValidate = sFilenameOut
                    oXMLValidate.TargetNameSpace = ""

                    ' Validation reads the file that was just saved, so a validation failure
                    ' leaves the written file on disk while the exception propagates.
                    oXMLValidate.Validate()
                    If oXMLValidate.ValidationErrorExists Then
                        colValidationErrors = oXMLValidate.ValidationErrorArray
                        sReportText = ""
                        ' Errors are joined one per line and raised through LRS message 35074, but
                        ' only when iReportType is above 0 or RunTime() is False; otherwise they
                        ' pass without effect. The exception is caught by the Catch below and
                        ' wrapped like any other failure.
                        If iReportType > 0 Or (RunTime() = False) Then
                            For Each sValidationError In colValidationErrors
                                sReportText = sReportText & sValidationError & vbCrLf
                            Next sValidationError
                            Throw New System.Exception(LRS(35074, sReportText, sFilenameOut, Nothing))
                        End If
                    ElseIf oXMLValidate.ValidationWarningExists Then
                        ' The warning branch builds and raises its report under the same condition
                        ' as the error branch.
                        colValidationErrors = oXMLValidate.ValidationErrorArray
                        sReportText = ""
                        If iReportType > 0 Or (RunTime() = False) Then
                            For Each sValidationError In colValidationErrors
                                sReportText = sReportText & sValidationError & vbCrLf
                            Next sValidationError
                            Throw New System.Exception(LRS(35074, sReportText, sFilenameOut, Nothing))
                        End If
                    End If

                End If
            End If
            If bAfterCancelledExport = True Then
                oBabelFiles.VB_Profile.FileSetups(1).SeqNoTotal = nTotalSeqNo
                oBabelFiles.VB_Profile.Status = 2
                oBabelFiles.VB_Profile.FileSetups(1).Status = 1
            End If

        Catch oERr As System.Exception

            ' Every failure, including schema validation, is rethrown as a PaymentException whose
            ' message begins with the function name of the active variant. oPayment is whichever
            ' payment the loops last assigned, or Nothing if the failure happened before the first
            ' loop.
            If bThisIsPhilippines Then
                Throw New Payment.PaymentException("Function: WriteGARVETRA_Philippines" & vbCrLf & oERr.Message, oERr, oPayment, "", sFilenameOut)
            Else
                Throw New Payment.PaymentException("Function: WriteINS2000" & vbCrLf & oERr.Message, oERr, oPayment, "", sFilenameOut)
            End If

        Finally
            ' These steps only drop references; the XmlWriter has already been closed by its Using
            ' block.
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

            If Not oGARVETRA Is Nothing Then
                oGARVETRA = Nothing
            End If

            If Not xmlDeclarationToAdd Is Nothing Then
                xmlDeclarationToAdd = Nothing
            End If
            If Not xmlElementToAdd Is Nothing Then
                xmlElementToAdd = Nothing
            End If


        End Try
        ' Success is always reported as True, so failures reach the caller only as exceptions.
        Return True

    End Function


End Module
